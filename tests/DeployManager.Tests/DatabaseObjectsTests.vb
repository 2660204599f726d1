Imports System.IO
Imports DeployManager
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' Most tests build DEV and TEST through Start and drive the main form through its controls.
''' Results are then checked straight in the databases and the repository through
''' ProgramHarness.Query. The last test uses no form and works on DEV alone.
''' </summary>
Public Class DatabaseObjectsTests

    Private Const Repo As String = ProgramHarness.RepoConnection
    Private Const Dev As String = "Data Source=DEV;User ID=APP;Password=app"
    Private Const Tst As String = "Data Source=TEST;User ID=APP;Password=app"
    ''' <summary>
    ''' The statement constants carry no "/" terminator line, because Run sends each one whole
    ''' through execute immediate. The script test adds the "/" lines itself when it joins them.
    ''' </summary>
    Private Const ProcB As String = "CREATE OR REPLACE PROCEDURE PROC_B IS" & vbLf & "BEGIN" & vbLf & "  NULL;" & vbLf & "END;"
    Private Const PkgA As String = "CREATE OR REPLACE PACKAGE PKG_A AS" & vbLf & "  PROCEDURE P1;" & vbLf & "END PKG_A;"
    ''' <summary>
    ''' The body calls PROC_B, so it compiles only where PROC_B already exists. The deploy test
    ''' relies on this to leave the body invalid on TEST.
    ''' </summary>
    Private Const PkgABody As String = "CREATE OR REPLACE PACKAGE BODY PKG_A AS" & vbLf & "  PROCEDURE P1 IS" & vbLf & "  BEGIN" & vbLf & "    PROC_B;" & vbLf & "  END;" & vbLf & "END PKG_A;"
    ''' <summary>
    ''' "4 / 2" puts a slash inside a statement, so splitting a script on every slash would break
    ''' the view. Selecting X gives 2 only when the view arrives whole.
    ''' </summary>
    Private Const ViewC As String = "CREATE OR REPLACE VIEW V_C AS SELECT 4 / 2 AS X FROM DUAL"
    ''' <summary>
    ''' Tests overwrite this file with their own script, or delete it, to replace or remove the
    ''' compare tool the program starts.
    ''' </summary>
    Private Shared ReadOnly Tool As String = FileIO.SpecialDirectories.MyDocuments & "/DeployManager/WinMergePortable/App/WinMerge/WinMergeU.exe"

    ' Runs statements as the program deploys them.
    Private Shared Sub Run(ByVal connection As String, ParamArray statements() As String)
        ' An anonymous block with one CLOB bind runs each statement through execute immediate, so
        ' a statement of any length goes in as a single unsplit text.
        Using con As New OracleConnection(connection), cmd As New OracleCommand("begin execute immediate :x; END;", con)
            con.Open()
            ' The bind is added once and only its value changes per statement. An empty statements
            ' array opens the connection and runs nothing, as Start(h) does.
            cmd.Parameters.Add("x", OracleDbType.Clob)
            For Each s In statements
                cmd.Parameters(0).Value = s
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ' DEV (source) and TEST environments, the compare tool where the program looks for it (its diff
    ' goes to diff.txt), a project file folder, and the given objects in DEV.
    Private Shared Function Start(ByVal h As ProgramHarness, ParamArray devObjects() As String) As Form1
        Dim main As Form1 = h.StartProgram()
        ' Environment 1 is DEV and 2 is TEST. The later tests read these ids back, for example the
        ' "2" that opens an edited environment's text.
        h.AddEnvironment(1, "DEV", 1)
        h.AddEnvironment(2, "TEST", 2)
        Directory.CreateDirectory(h.Root & "/archive")
        ' Pointing every project's file repository at Root/archive makes deploys archive their
        ' scripts where the tests can look for them.
        h.Query(Repo, "UPDATE DBMAN_PROJECTS SET PROJECT_FILE_REPO = :1", h.Root & "/archive")
        Dim tool = Directory.CreateDirectory(FileIO.SpecialDirectories.MyDocuments & "/DeployManager/WinMergePortable/App/WinMerge").FullName
        ' The stub is taken from the stubs folder five levels above the test output and overwrites
        ' any earlier copy, so a test that replaced or deleted Tool does not affect the next test.
        File.Copy(AppDomain.CurrentDomain.BaseDirectory & "/../../../../../stubs/WinMerge/WinMergeU.exe", tool & "/WinMergeU.exe", True)
        Environment.SetEnvironmentVariable("WINMERGE_DIFF", Path.Combine(h.Root, "diff.txt"))
        Run(Dev, devObjects)
        h.Query(Tst, "SELECT 1 FROM DUAL")
        ' Refresh runs after the DEV objects exist, so the tree loads them.
        h.ClickAndLoad(main, main.imDeployManagerButtonRefresh)
        Return main
    End Function

    ' Checks or unchecks a type node as a mouse click does, with its objects.
    Private Shared Sub Check(ByVal node As TreeNode, Optional ByVal value As Boolean = True)
        ' Setting Checked alone raises AfterCheck with TreeViewAction.Unknown. Raising
        ' OnAfterCheck again with ByMouse lets the form's handler run as it does for a real click.
        node.Checked = value
        ProgramHarness.Raise(node.TreeView, "OnAfterCheck", New TreeViewEventArgs(node, TreeViewAction.ByMouse))
    End Sub

    Private Shared Function Rows(ByVal h As ProgramHarness, ByVal connection As String, ByVal sql As String, ParamArray values() As Object) As String
        ' Cells are joined with spaces and rows with semicolons. For example, rows (PKG_A, VALID)
        ' and (V_C, VALID) give "PKG_A VALID;V_C VALID", and no rows give "". A DBNull joins as an
        ' empty cell, which is why "PROC_B  w" has two spaces.
        Return String.Join(";", h.Query(connection, sql, values).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
    End Function

    Private Shared Sub AddWorkItem(ByVal h As ProgramHarness, ByVal main As Form1, ByVal scripts As Object)
        ' Work item 7 names PKG_A as its related object. The scripts argument, a file path or
        ' DBNull, is bound as :1 into ASSOCIATED_SCRIPTS.
        h.Query(Repo, "INSERT INTO DBMAN_WORKLIST (WORK_ID, PROJECT_ID, CONTRIBUTOR_ID, WORK_TYPE_ID, PROJECT_MODULE_ID, PRIORITY, PERCENT_COMPLETE, DESCRIPTION, ASSOCIATED_SCRIPTS, RELATED_DB_OBJECT) VALUES (7, 1, 1, 1, 1, 3, 50, 'w', :1, 'PKG_A')", scripts)
        main.fnDataGridWorklist_Refresh()
    End Sub

    <Fact>
    Public Sub ObjectTreeListsSourceObjectsCountsCheckedAndOffersOthersAsTarget()
        Using h As New ProgramHarness
            Dim main = Start(h, ProcB, PkgA, PkgABody, ViewC)
            Dim tree = main.TreeViewDatabase
            ' Node text is "TYPE:children" per top node. PKG_A appears once under PACKAGE although
            ' both its spec and its body exist in DEV.
            Assert.Equal("PACKAGE:PKG_A PROCEDURE:PROC_B VIEW:V_C", String.Join(" ", tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text & ":" & String.Join(",", n.Nodes.Cast(Of TreeNode).Select(Function(c) c.Text)))))
            ' With DEV as the source, the target is set to the other environment.
            Assert.Equal("TEST", main.cbDeployManagerTargetDatabaseEnvironment.Text)
            Check(tree.Nodes(0))
            Check(tree.Nodes(2))
            ' Checking two type nodes, each with one object, counts 2 objects.
            Assert.Equal("2 objects selected", main.GroupBoxDatabase.Text)
            ' Switching the source to TEST, which holds no objects, empties the tree. It also
            ' moves the target over to DEV.
            main.cbDeployManagerSourceDatabaseEnvironment.SelectedIndex = 1
            Assert.Equal(0, tree.Nodes.Count)
            Assert.Equal("DEV", main.cbDeployManagerTargetDatabaseEnvironment.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CompareShowsEachCheckedObjectInItsOwnCompareTool()
        Using h As New ProgramHarness
            Dim main = Start(h, ProcB, PkgA)
            ' TEST gets versions that differ in one line each, so each diff has exactly one
            ' changed line to assert.
            Run(Tst, ProcB.Replace("NULL", "RETURN"), PkgA.Replace("P1", "P2"))
            Check(main.TreeViewDatabase.Nodes(0))
            Check(main.TreeViewDatabase.Nodes(1))
            ' Without a display each compare tool writes its diff beside its target file.
            Dim display = Environment.GetEnvironmentVariable("DISPLAY")
            Environment.SetEnvironmentVariable("WINMERGE_DIFF", Nothing)
            Environment.SetEnvironmentVariable("DISPLAY", Nothing)
            h.ClickAndLoad(main, main.btDeployManagerScriptCompare)
            ' DISPLAY is restored right after the click, so only this compare runs without a
            ' display.
            Environment.SetEnvironmentVariable("DISPLAY", display)
            Dim diff = Function(name As String) FileIO.SpecialDirectories.MyDocuments & "/DeployManager/Scripts/" & name & "_COMPARE_CODE_TARGET.sql.diff"
            ' The compare tools finish on their own after the click returns, so the test polls
            ' until both diff files exist.
            h.WaitFor(Function() File.Exists(diff("PROC_B")) AndAlso File.Exists(diff("PKG_A")))
            ' The diff headers name OWNER.OBJECT and the environment, with the source on the minus
            ' side and the target on the plus side.
            Assert.Contains("--- APP.PROC_B on DEV" & vbLf & "+++ APP.PROC_B on TEST", File.ReadAllText(diff("PROC_B")))
            Assert.Contains("-NULL;" & vbLf & "+RETURN;", File.ReadAllText(diff("PROC_B")))
            Assert.Contains("-PROCEDURE P1;" & vbLf & "+PROCEDURE P2;", File.ReadAllText(diff("PKG_A")))
        End Using
    End Sub

    <Fact>
    Public Sub DeployRunsCheckedObjectsOnTargetRecordsTasksAndReportsInvalidBody()
        Using h As New ProgramHarness
            Dim main = Start(h, ProcB, PkgA, PkgABody, ViewC)
            Dim tree = main.TreeViewDatabase
            ' In the compare tool the user copies the source onto the target script, which Yes then runs.
            Environment.SetEnvironmentVariable("WINMERGE_COPY_TO_RIGHT", "1")
            ' Work item 100 is already deployed to DEV for PROC_B. The PROC_B deploy stamps its
            ' TEST date too, which is why it shows up as the third asserted row with an empty
            ' version.
            h.Query(Repo, "INSERT INTO DBMAN_WORKLIST (WORK_ID, PROJECT_ID, CONTRIBUTOR_ID, WORK_TYPE_ID, PERCENT_COMPLETE, DESCRIPTION, RELATED_DB_OBJECT, DATE_DEPLOY_DEV) VALUES (100, 1, 1, 1, 100, 'w', 'PROC_B', SYSDATE)")
            ' The body calls PROC_B, which TEST lacks: reported after the recompile, nothing recorded.
            Check(tree.Nodes(0))
            h.ClickAndLoad(main, main.btDeployManagerDatabase)
            Assert.Contains(h.Messages, Function(m) m = "Object APP.PKG_A remained invalid and should be recompiled manually.")
            ' Only the spec compiled on TEST. The body stays invalid because PROC_B is missing
            ' there.
            Assert.Equal("PACKAGE VALID;PACKAGE BODY INVALID", Rows(h, Tst, "SELECT OBJECT_TYPE, STATUS FROM ALL_OBJECTS WHERE OWNER = 'APP' ORDER BY 1"))
            ' The worklist still holds only item 100, so the failed package deploy recorded
            ' nothing.
            Assert.Equal("1", Rows(h, Repo, "SELECT COUNT(*) FROM DBMAN_WORKLIST"))

            ' The package node is unchecked so that the second deploy covers only PROC_B and V_C.
            Check(tree.Nodes(0), False)
            Check(tree.Nodes(1))
            Check(tree.Nodes(2))
            h.ClickAndLoad(main, main.btDeployManagerDatabase)
            Dim source = "SELECT TRIM(TEXT) FROM ALL_SOURCE WHERE OWNER = 'APP' AND NAME = 'PROC_B' ORDER BY LINE"
            ' The TEST source must match DEV line for line, which shows the copied script was run.
            Assert.Equal(Rows(h, Dev, source), Rows(h, Tst, source))
            Assert.Equal("2", Rows(h, Tst, "SELECT X FROM V_C"))
            ' Rows are ordered by WORK_ID: the two new records for this deploy, then item 100.
            Assert.Equal("PROC_B 0.1.1 Manual deployment from DEV to TEST;V_C 0.3.1 Manual deployment from DEV to TEST;PROC_B  w",
                         Rows(h, Repo, "SELECT RELATED_DB_OBJECT, DEPLOY_VERSION_NUMBER, DESCRIPTION FROM DBMAN_WORKLIST WHERE DATE_DEPLOY_TEST IS NOT NULL ORDER BY WORK_ID"))
            ' Exactly one PROC_B TEST script lands in the archive folder.
            Assert.Single(Directory.GetFiles(h.Root & "/archive", "PROC_B_*_TEST.sql"))
            ' The copy flag is cleared so that later tests' stubs do not copy.
            Environment.SetEnvironmentVariable("WINMERGE_COPY_TO_RIGHT", Nothing)
        End Using
    End Sub

    ' In the compare tool the user edits the target script, which it saves in UTF-8: Yes runs it as
    ' saved. Without the compare tool the deploy reports the error and its buttons work again.
    <Fact>
    Public Sub DeployRunsEditedScriptWithItsAccentsAndReportsMissingCompareTool()
        Using h As New ProgramHarness
            Dim main = Start(h, ProcB)
            ' The replacement tool is a bash script that writes a fixed procedure with an accented
            ' comment into the path given as its second argument, with backslashes turned into
            ' slashes.
            File.WriteAllText(Tool, "#!/bin/bash" & vbLf & "printf 'CREATE OR REPLACE PROCEDURE PROC_B IS\nBEGIN\n  NULL; -- café\nEND;\n/\n' > ""${2//\\//}""" & vbLf)
            Check(main.TreeViewDatabase.Nodes(0))
            h.ClickAndLoad(main, main.btDeployManagerDatabase)
            ' The é survives into the TEST source, so the deploy read the saved script as UTF-8.
            Assert.Contains("NULL; -- café", Rows(h, Tst, "SELECT TEXT FROM ALL_SOURCE WHERE NAME = 'PROC_B' AND LINE = 3"))

            File.Delete(Tool)
            Check(main.TreeViewDatabase.Nodes(0))
            h.ClickAndLoad(main, main.btDeployManagerDatabase)
            Assert.Contains(h.Messages, Function(m) m.StartsWith("Error while deploying: "))
            ' After the failed deploy all three buttons are enabled again.
            Assert.True(main.btDeployManagerDatabase.Enabled AndAlso main.btDeployManagerScriptCompare.Enabled AndAlso main.btDeployManagerCreateTest.Enabled)
        End Using
    End Sub

    ' An object dropped from the source since the tree was loaded starts no compare tool. Without the
    ' compare tool the compare reports the error and the form works again.
    <Fact>
    Public Sub CompareSkipsObjectWithoutSourceAndReportsMissingCompareTool()
        Using h As New ProgramHarness
            Dim main = Start(h, ProcB)
            Check(main.TreeViewDatabase.Nodes(0))
            ' PROC_B is dropped after the tree loaded it, so the checked node points at a missing
            ' source.
            Run(Dev, "DROP PROCEDURE PROC_B")
            h.ClickAndLoad(main, main.btDeployManagerScriptCompare)
            ' No compare tool starts here, so there is nothing to wait for. A fixed two seconds
            ' gives any tool that did start time to write diff.txt.
            Threading.Thread.Sleep(2000)
            Assert.False(File.Exists(Path.Combine(h.Root, "diff.txt")))

            ' PROC_B is recreated so that only the missing tool causes the next error.
            Run(Dev, ProcB)
            File.Delete(Tool)
            h.ClickAndLoad(main, main.btDeployManagerScriptCompare)
            Assert.Contains(h.Messages, Function(m) m.StartsWith("Error while comparing: "))
            Assert.True(main.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DateCellDeploysWorkItemScriptsOrArchivesThem()
        Using h As New ProgramHarness
            Dim main = Start(h)
            ' CRLF lines: only a line holding just "/" ends a statement ("4 / 2" stays in the view); a non-ASCII character arrives as written.
            Dim script = h.Root & "/w1.sql"
            ' The empty last element adds a closing "/" line. Every LF then becomes CRLF, so the
            ' text reads "END;\r\n/\r\nCREATE OR REPLACE PACKAGE ...".
            File.WriteAllText(script, String.Join(vbLf & "/" & vbLf, {ProcB, PkgA, PkgABody.Replace("P1 IS", "P1 IS -- caf" & ChrW(233)), ViewC, ""}).Replace(vbLf, vbCrLf))
            AddWorkItem(h, main, script)
            ' Double-clicking the DEV date cell deploys the work item's scripts to DEV.
            ProgramHarness.DoubleClickCell(main.DataGridViewScripts, "DATE_DEPLOY_DEV", 0)
            Assert.DoesNotContain(h.Messages, Function(m) m.StartsWith("Query not executed") OrElse m.Contains("remained invalid"))
            ' Every object is VALID, which shows the statements ran in script order: PROC_B first,
            ' then the spec, then the body.
            Assert.Equal("PKG_A PACKAGE VALID;PKG_A PACKAGE BODY VALID;PROC_B PROCEDURE VALID;V_C VIEW VALID", Rows(h, Dev, "SELECT OBJECT_NAME, OBJECT_TYPE, STATUS FROM ALL_OBJECTS WHERE OWNER = 'APP' ORDER BY 1, 2"))
            Assert.Equal("2", Rows(h, Dev, "SELECT X FROM V_C"))
            Assert.Equal("1", Rows(h, Dev, "SELECT COUNT(*) FROM ALL_SOURCE WHERE NAME = 'PKG_A' AND TEXT LIKE :1", "%caf" & ChrW(233) & "%"))
            Dim archived = h.Root & "/archive/w1.sql"
            Assert.True(File.Exists(archived))
            ' The DEV deploy records version 0.0.1.
            Assert.Equal("0.0.1", Rows(h, Repo, "SELECT DEPLOY_VERSION_NUMBER FROM DBMAN_WORKLIST WHERE DATE_DEPLOY_DEV IS NOT NULL"))
            ' The clicked cell now holds a DateTime.
            Assert.IsType(Of DateTime)(main.DataGridViewScripts("DATE_DEPLOY_DEV", 0).Value)

            ' No: the user deploys by hand; the script is archived and the TEST date stamped.
            File.Delete(archived)
            ' The queued No answers the deploy question, so nothing runs on TEST.
            h.Answers.Enqueue(DialogResult.No)
            ProgramHarness.DoubleClickCell(main.DataGridViewScripts, "DATE_DEPLOY_TEST", 0)
            Assert.Equal("0", Rows(h, Tst, "SELECT COUNT(*) FROM ALL_OBJECTS WHERE OWNER = 'APP'"))
            ' The archive file was deleted beforehand, so its presence now proves the No path
            ' archives the script again.
            Assert.True(File.Exists(archived))
            Assert.Equal("0.1.1", Rows(h, Repo, "SELECT DEPLOY_VERSION_NUMBER FROM DBMAN_WORKLIST WHERE DATE_DEPLOY_TEST IS NOT NULL"))
        End Using
    End Sub

    <Fact>
    Public Sub FetchAddsRelatedObjectSourceFileToWorkItemScripts()
        Using h As New ProgramHarness
            ' A non-ASCII character in the source reaches the file as it is.
            Dim body = PkgABody.Replace("P1 IS", "P1 IS -- caf" & ChrW(233))
            Dim main = Start(h, ProcB, PkgA, body)
            AddWorkItem(h, main, DBNull.Value)
            ' The dialog handler is registered before the double-click opens the dialog. It turns
            ' the related object into a script and saves.
            h.OnDialog(Of DeployManagerScriptWorkNew)(Sub(d)
                                                          ProgramHarness.Click(d.btScriptWorkDBObject2Script)
                                                          ProgramHarness.Click(d.btnDeployScriptSave)
                                                      End Sub)
            ProgramHarness.DoubleClickCell(main.DataGridViewScripts, "DESCRIPTION", 0)
            Dim scripts = Rows(h, Repo, "SELECT ASSOCIATED_SCRIPTS FROM DBMAN_WORKLIST WHERE WORK_ID = 7")
            ' The new script file is named after the object, a date and time of digits, and DEV.
            Assert.Matches("PKG_A_\d{8}_\d{6}_DEV\.sql$", scripts)
            ' The expected content is the spec and body joined by a "/" line and two empty lines,
            ' with all double spaces removed. StartsWith allows any text after the body.
            Assert.StartsWith(String.Join(vbLf & "/" & vbLf & vbLf & vbLf, {PkgA, body}).Replace("  ", ""), File.ReadAllText(scripts))
        End Using
    End Sub

    <Fact>
    Public Sub DdlKeepsDictionaryTrueAndSchemaSwitchTakesOnlySimpleNames()
        Using h As New ProgramHarness
            Run(Dev, ProcB)
            Dim ddlTime = "SELECT OBJECT_TYPE, STATUS, LAST_DDL_TIME FROM ALL_OBJECTS WHERE OWNER = 'APP' AND OBJECT_NAME = 'PROC_B'"
            Dim first As DataRow = h.Query(Dev, ddlTime).Rows(0)
            Assert.Equal("PROCEDURE VALID", first(0) & " " & first(1))
            ' ALL_SOURCE stores the text without "CREATE OR REPLACE", one row per line. Line ends
            ' are stripped before comparing.
            Assert.Equal("PROCEDURE PROC_B IS;BEGIN;  NULL;;END;", Rows(h, Dev, "SELECT TEXT FROM ALL_SOURCE WHERE NAME = 'PROC_B' ORDER BY LINE").Replace(vbLf, ""))
            ' LAST_DDL_TIME is compared as a date, so waiting over a second lets the replace show
            ' a later time.
            Threading.Thread.Sleep(1100)
            Run(Dev, ProcB.Replace("NULL", "RETURN"))
            Assert.True(CDate(h.Query(Dev, ddlTime).Rows(0)(2)) > CDate(first(2)))
            Assert.Contains("RETURN", Rows(h, Dev, "SELECT TEXT FROM ALL_SOURCE WHERE LINE = 3"))

            ' The harness connects as OTHER once before the session switches its schema to OTHER.
            h.Query("Data Source=DEV;User ID=OTHER;Password=o", "SELECT 1 FROM DUAL")
            ' dbms_assert.simple_sql_name raises an error for any input that is not a simple SQL
            ' name, so the concatenated ALTER SESSION can only receive a plain name.
            Using con As New OracleConnection(Dev), cmd As New OracleCommand("begin execute immediate 'ALTER SESSION SET CURRENT_SCHEMA = ' || sys.dbms_assert.simple_sql_name(:schema_name); end;", con)
                con.Open()
                cmd.Parameters.Add("schema_name", OracleDbType.Varchar2).Value = "OTHER; DROP TABLE X"
                Assert.Throws(Of OracleException)(Sub() cmd.ExecuteNonQuery())
                cmd.Parameters(0).Value = "OTHER"
                cmd.ExecuteNonQuery()
                ' The same session now runs the unqualified view statement, which creates V_C in
                ' OTHER.
                cmd.CommandText = "begin execute immediate :x; END;"
                cmd.Parameters(0).Value = ViewC
                cmd.ExecuteNonQuery()
            End Using
            Assert.Equal("OTHER", Rows(h, Dev, "SELECT OWNER FROM ALL_OBJECTS WHERE OBJECT_NAME = 'V_C'"))
        End Using
    End Sub

End Class
