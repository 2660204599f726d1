Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports DeployManager

Public Class ComparisonDependencyTests

    ''' <summary>
    ''' All three schemas are named APP on separate data sources; Start registers and fills only DEV
    ''' and TEST, so PROD begins empty and the DDL test can build ORDERS there from nothing.
    ''' </summary>
    Private Const Dev As String = "Data Source=DEV;User ID=APP;Password=app"
    Private Const Test As String = "Data Source=TEST;User ID=APP;Password=app"
    Private Const Prod As String = "Data Source=PROD;User ID=APP;Password=app"

    ' DEV: a package that reads a table and calls a procedure, an invalid procedure and a view changed
    ' after its TEST deployment; TEST: the table, the package (deployed after DEV's) and the old view.
    Private Shared Function Start(ByVal h As ProgramHarness) As Form1
        Dim main As Form1 = h.StartProgram()
        h.AddEnvironment(1, "DEV", 1)
        h.AddEnvironment(2, "TEST", 2)
        For Each db In {Dev, Test}
            h.Query(db, "CREATE TABLE ORDERS (ID NUMBER(10) CONSTRAINT ORDERS_PK PRIMARY KEY, AMOUNT NUMBER(12,2), TOKEN RAW(16))")
            h.Query(db, "CREATE OR REPLACE VIEW V_ORDERS AS SELECT ID FROM ORDERS")
        Next
        h.Query(Dev, "CREATE OR REPLACE PROCEDURE LOG_ORDER(p_id NUMBER) IS BEGIN UPDATE ORDERS SET AMOUNT = 0 WHERE ID = p_id; END;")
        ' The exception is expected: the procedure is still created, only INVALID, and swallowing
        ' the error lets Start go on to give the comparison an invalid object to mark.
        Try
            h.Query(Dev, "CREATE OR REPLACE PROCEDURE P_BROKEN IS BEGIN MISSING_PROC(1); END;")
        Catch ex As Exception ' ORA-24344: stored INVALID
        End Try
        For Each db In {Dev, Test}
            h.Query(db, "CREATE OR REPLACE PACKAGE PKG_ORDERS IS PROCEDURE ADD_ORDER(p_id NUMBER); END PKG_ORDERS;")
            ' Only DEV's body calls LOG_ORDER, so a dependency walk from PKG_ORDERS finds that
            ' procedure in the source but has no TEST counterpart for it.
            h.Query(db, "CREATE OR REPLACE PACKAGE BODY PKG_ORDERS IS PROCEDURE ADD_ORDER(p_id NUMBER) IS n NUMBER; BEGIN SELECT COUNT(*) INTO n FROM ORDERS; " & If(db = Dev, "LOG_ORDER(p_id); ", "") & "END; END PKG_ORDERS;")
        Next
        ' LAST_DDL_TIME has one-second resolution, so waiting over a second before recreating the
        ' view makes DEV's time strictly later than TEST's, which the comparison test relies on.
        Threading.Thread.Sleep(1100)
        h.Query(Dev, "CREATE OR REPLACE VIEW V_ORDERS AS SELECT ID, AMOUNT FROM ORDERS")
        h.ClickAndLoad(main, main.imDeployManagerButtonRefresh)
        Return main
    End Function

    ''' <summary>
    ''' Single throws when the type folder or the named child is missing or duplicated, so each
    ''' lookup also proves the node exists exactly once.
    ''' </summary>
    Private Shared Function Node(ByVal main As Form1, ByVal type As String, ByVal name As String) As TreeNode
        Return main.TreeViewDatabase.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = type).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = name)
    End Function

    ''' <summary>
    ''' Each row becomes its first two cells joined by a space, type then name, for example "PACKAGE
    ''' BODY PKG_ORDERS".
    ''' </summary>
    Private Shared Function Rows(ByVal grid As DataGridView) As String()
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(" ", r.Cells.Cast(Of DataGridViewCell).Take(2).Select(Function(c) c.Value))).ToArray()
    End Function

    <Fact>
    Public Sub ComparisonGridMarksTreeAndKeepsTypeFilterAfterRestart()
        ' The test unchecks a type filter that is written to this file and read back on the next
        ' start, so the file is saved here and restored in Finally whatever the outcome.
        Dim cfg As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DeployManager.cfg")
        Dim saved As String = File.ReadAllText(cfg)
        Try
            Using h As New ProgramHarness
                Dim main As Form1 = Start(h)
                Dim grid = main.sDataGridEnvironmentsComparison
                ' The expected order is by type and then by name, with one row per object however
                ' many environments list it.
                Assert.Equal({"PACKAGE PKG_ORDERS", "PACKAGE BODY PKG_ORDERS", "PROCEDURE LOG_ORDER", "PROCEDURE P_BROKEN", "TABLE ORDERS", "VIEW V_ORDERS"}, Rows(grid))
                Dim view = grid.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells("ObjectName").Value = "V_ORDERS")
                ' Both cells hold dates, so this checks that DEV's copy of the view is the newer
                ' one, as set up by the pause in Start.
                Assert.True(view.Cells("DEV").Value > view.Cells("TEST").Value)
                ' No PROD environment is registered, so that column holds DBNull rather than a
                ' date.
                Assert.True(IsDBNull(view.Cells("PROD").Value))
                ' Yellow goes with the source being newer than the target, MistyRose with the
                ' invalid procedure; PKG_ORDERS was created in TEST after DEV, so its node stays
                ' uncoloured.
                Assert.Equal(Color.Yellow, Node(main, "VIEW", "V_ORDERS").BackColor)
                Assert.Equal(Color.MistyRose, Node(main, "PROCEDURE", "P_BROKEN").BackColor)
                Assert.Equal(Color.Empty, Node(main, "PACKAGE", "PKG_ORDERS").BackColor)
                Assert.Equal(100, main.ProgressBarObjectComp.Value)
                ' An object of the source tree that only the target lists keeps its colour.
                Dim t As New DataTable
                For Each c In {"ENVIRONMENT_TYPE", "OBJECT_TYPE", "OBJECT_NAME", "LAST_DDL_TIME", "STATUS"}
                    t.Columns.Add(c, If(c = "LAST_DDL_TIME", GetType(DateTime), GetType(String)))
                Next
                t.Rows.Add("2", "PROCEDURE", "LOG_ORDER", DateTime.Now, "VALID")
                ' Both members are private and reached by reflection; LoadEnvironmentComparison
                ' takes the table as its one argument and ColorComparisonRows none, hence the If
                ' that picks the argument array.
                For Each m In {"LoadEnvironmentComparison", "ColorComparisonRows"}
                    GetType(Form1).GetMethod(m, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(main, If(m.StartsWith("Load"), {t}, Nothing))
                Next
                ' The hand-made table lists LOG_ORDER only for environment type 2, with no source
                ' row to compare against, and the node must not pick up a colour from that.
                Assert.Equal(Color.Empty, Node(main, "PROCEDURE", "LOG_ORDER").BackColor)

                ' The user unchecks Views and refreshes; the flag is kept for the next start.
                main.lvList.Items(2).Checked = False
                h.ClickAndLoad(main, main.imDDLObjectRefresh)
                Assert.DoesNotContain(Rows(grid), Function(r) r.StartsWith("VIEW"))
                main.Dispose()
                ' A fresh program instance reads the filter back from the config file, so the
                ' Views flag and the filtered grid must survive the restart.
                main = h.StartProgram()
                Assert.False(main.lvList.Items(2).Checked)
                Assert.DoesNotContain(Rows(main.sDataGridEnvironmentsComparison), Function(r) r.StartsWith("VIEW"))
                Assert.Contains("TABLE ORDERS", Rows(main.sDataGridEnvironmentsComparison))
            End Using
        Finally
            File.WriteAllText(cfg, saved)
        End Try
    End Sub

    <Fact>
    Public Sub DependencyWindowListsTargetStatusAndFetchesDdlForWriterOnly()
        Using h As New ProgramHarness
            Dim main As Form1 = Start(h)
            ' Checking the package node makes it the starting object for the dependency analysis
            ' opened by the button.
            Node(main, "PACKAGE", "PKG_ORDERS").Checked = True
            main.btDependencyManagerDatabase.PerformClick()
            ' Single requires exactly one analysis window; the second analysis below uses Last
            ' because this window stays open.
            Dim window = Application.OpenForms.OfType(Of DeployManagerDependencyAnalysis).Single()
            Dim grid = window.sDataGridDependencyComparison
            ' Every cell of a row is joined in column order; LOG_ORDER has an empty status because
            ' TEST has no such procedure, while both other objects exist there.
            Assert.Equal({"PACKAGE APP PKG_ORDERS OK VALID", "PROCEDURE APP LOG_ORDER OK ", "TABLE APP ORDERS OK VALID"},
                         grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(" ", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))
            ' The status headers carry the names of the source and target environments.
            Assert.Equal({"DEV", "TEST"}, {grid.Columns("SOURCE_STATUS").HeaderText, grid.Columns("TARGET_STATUS").HeaderText})

            ' Status cells the user clears hold database nulls: the missing target is marked, the source is not.
            grid("SOURCE_STATUS", 1).Value = DBNull.Value
            grid("TARGET_STATUS", 1).Value = DBNull.Value
            ' The colours are read only after a repaint, so the grid's styling of the cleared
            ' cells has run.
            grid.Refresh()
            Assert.Equal({Color.Empty, Color.MistyRose}, {grid("SOURCE_STATUS", 1).Style.BackColor, grid("TARGET_STATUS", 1).Style.BackColor})

            ' Column 2 holds the object name; double-clicking row 1, LOG_ORDER, loads its source
            ' DDL into the editor.
            ProgramHarness.DoubleClickCell(grid, grid.Columns(2).Name, 1)
            Assert.StartsWith("CREATE OR REPLACE PROCEDURE LOG_ORDER(p_id NUMBER)", window.TextArea.Text)
            ' A non-writer gets the read-only message and the editor keeps its text.
            window.sDataProjectContributorIsWriter = 0
            ' With the writer flag at 0, double-clicking ORDERS must leave the procedure's text in
            ' the editor.
            ProgramHarness.DoubleClickCell(grid, grid.Columns(2).Name, 2)
            Assert.StartsWith("CREATE OR REPLACE PROCEDURE LOG_ORDER", window.TextArea.Text)

            ' The table's DDL, run as the program runs a script (each statement before a "/" line), makes the same columns.
            window.sDataProjectContributorIsWriter = 1
            ProgramHarness.DoubleClickCell(grid, grid.Columns(2).Name, 2)
            ' Each statement is passed as a bind value to an anonymous PL/SQL block that runs it
            ' with execute immediate on PROD.
            For Each statement In window.TextArea.Text.Split({vbLf & "/" & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                h.Query(Prod, "begin execute immediate :1; end;", statement)
            Next
            ' Name, type, length, precision, scale and nullability of each column in column order
            ' are compared, so equal lists mean the fetched DDL rebuilds the table's shape.
            Dim columns = Function(db As String) h.Query(db, "SELECT COLUMN_NAME, DATA_TYPE, DATA_LENGTH, DATA_PRECISION, DATA_SCALE, NULLABLE FROM ALL_TAB_COLS WHERE TABLE_NAME = 'ORDERS' ORDER BY COLUMN_ID").Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray()
            Assert.Equal(columns(Dev), columns(Prod))

            ' A target schema of another name: its objects pair with the source rows.
            h.Query(Test.Replace("APP;", "APP2;"), "CREATE TABLE ORDERS (ID NUMBER)")
            ' The repository row of environment 2 is switched to APP2, so the next refresh
            ' compares DEV's APP objects against that schema.
            h.Query(ProgramHarness.RepoConnection, "UPDATE DBMAN_ENVIRONMENTS SET SCHEMA_NAME = 'APP2' WHERE ENVIRONMENT_ID = 2")
            h.ClickAndLoad(main, main.imDeployManagerButtonRefresh)
            Node(main, "PACKAGE", "PKG_ORDERS").Checked = True
            main.btDependencyManagerDatabase.PerformClick()
            grid = Application.OpenForms.OfType(Of DeployManagerDependencyAnalysis).Last().sDataGridDependencyComparison
            ' APP2 has only ORDERS, so PKG_ORDERS now has an empty target status while the table
            ' is VALID, and rows keep the source owner APP.
            Assert.Equal({"PACKAGE APP PKG_ORDERS OK ", "PROCEDURE APP LOG_ORDER OK ", "TABLE APP ORDERS OK VALID"},
                         grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(" ", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))))
        End Using
    End Sub

    ' Rows of all environments grouped per object: ENVIRONMENT_TYPE + 1 is its time column, + 4 its
    ' invalid flag; the date filter keeps an object changed on or after the date in any environment.
    <Fact>
    Public Sub ComparisonGroupsRowsPerObjectByEnvironmentTypeAndFiltersByDate()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            Dim t As New DataTable
            For Each c In {"ENVIRONMENT_TYPE", "OBJECT_TYPE", "OBJECT_NAME", "LAST_DDL_TIME", "STATUS"}
                t.Columns.Add(c, If(c = "LAST_DDL_TIME", GetType(DateTime), GetType(String)))
            Next
            ' Rows come in environment order 1, 3, 2 so that the grouping cannot rely on input
            ' order.
            t.Rows.Add("1", "PACKAGE", "P", #3/1/2021#, "VALID")
            t.Rows.Add("3", "PACKAGE", "P", #1/1/2021#, "INVALID")
            t.Rows.Add("2", "PACKAGE", "P", #2/1/2021#, "VALID")
            t.Rows.Add("1", "PACKAGE BODY", "P", #3/1/2021#, "VALID")
            t.Rows.Add("2", "VIEW", "OLD", #1/1/2020#, "INVALID")
            ' The loader is kept as a lambda so that it can be run again after each change of the
            ' date filter.
            Dim load = Sub() GetType(Form1).GetMethod("LoadEnvironmentComparison", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(main, {t})
            load()
            Dim grid = main.sDataGridEnvironmentsComparison
            Assert.Equal({"PACKAGE P", "PACKAGE BODY P", "VIEW OLD"}, Rows(grid))
            Dim cells = Function(r As Integer) String.Join("|", grid.Rows(r).Cells.Cast(Of DataGridViewCell).Skip(2).Select(Function(c) If(IsDBNull(c.Value), "", If(TypeOf c.Value Is Date, CDate(c.Value).ToString("yyyy-MM"), c.Value))))
            ' For PACKAGE P: types 1, 2 and 3 fill the time columns with 2021-03, 2021-02 and
            ' 2021-01; only type 3 is INVALID, so of the three flag columns only the last holds 1.
            Assert.Equal("2021-03|2021-02|2021-01|||1", cells(0))
            ' VIEW OLD exists only in type 2, so just its time column (2020-01) and its invalid
            ' flag, the fifth value, are filled.
            Assert.Equal("|2020-01|||1|", cells(2))

            main.dtDDLDevChgDate.Checked = True
            ' P was changed on 1 March 2021 in environment 1, which is after 15 February, so both
            ' P rows stay while the 2020 view is dropped.
            main.dtDDLDevChgDate.Value = #2/15/2021#
            load()
            Assert.Equal({"PACKAGE P", "PACKAGE BODY P"}, Rows(grid))
            ' 2 March 2021 is later than every time in the table, so no object qualifies and the
            ' grid is empty.
            main.dtDDLDevChgDate.Value = #3/2/2021#
            load()
            Assert.Empty(Rows(grid))
        End Using
    End Sub

End Class
