' Loads a source Oracle schema's packages, procedures, functions and views into a tree, lets the
' user check objects, and copies each checked object from a source environment to a target
' environment. SwitchEnvironment runs whenever the source environment changes. It builds the
' source connection string, fills the tree and rebinds the target list to every other environment.
' The check handlers cascade a type node's state to its objects and keep a count in the group box
' caption. DeployToTarget then takes each checked object through several steps: script extraction
' from both schemas, a comparison, optional execution on the target, and task-history and
' deployment-date records in the repository database. It reads conSourceConnectionString and
' _sourceSchemaName, which SwitchEnvironment writes, so a source must be selected before
' deploying.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the object tree and the target environment list each time the source selection
    ''' changes. Any error from the connection, the query or the binding is caught at the end and
    ''' shown in one message, and the tree may then be only partly filled.
    ''' </summary>
    Private Sub SwitchEnvironment(sender As System.Object, e As System.EventArgs) Handles cbDeployManagerSourceDatabaseEnvironment.SelectedIndexChanged

        Dim strObjectType, strObjectSourceName, strPreviousObjectType As String
        Dim objectNode As System.Windows.Forms.TreeNode
        Dim typeNode As System.Windows.Forms.TreeNode
        Dim iSourceMatched As Integer = 0
        Dim imlList As New ImageList
        Me.TreeViewDatabase.Nodes.Clear()
        ' Index 0 is a blank 1x1 bitmap, which object nodes use through ImageIndex 0. Type nodes
        ' pick their image by a key equal to OBJECT_TYPE, and no "VIEW" key is added.
        imlList.Images.Add("DEFAULT", New Bitmap(1, 1))
        imlList.Images.Add("PACKAGE", Global.Deployment.LocalizedResources.package)
        imlList.Images.Add("PROCEDURE", Global.Deployment.LocalizedResources.procedure)
        imlList.Images.Add("FUNCTION", Global.Deployment.LocalizedResources._function)
        ' A new image list is created on every call, so the one already attached to the tree is
        ' disposed before the replacement is assigned.
        If Not IsNothing(TreeViewDatabase.ImageList) Then TreeViewDatabase.ImageList.Dispose()
        TreeViewDatabase.ImageList = imlList

        ' Exits only after the tree is already cleared, so a call made while _fillingTargetEnvironments is True
        ' leaves the tree empty.
        If _fillingTargetEnvironments = True Then
            Exit Sub
        End If

        Try
            Using conOracle As New OracleConnection
                Dim row As Object

                'Get source environment
                For Each row In _environmentTable.Rows
                    ' The loop does not stop on a match, so with duplicate ENVIRONMENT_IDs the
                    ' last matching row sets the connection string and schema. iSourceMatched only records
                    ' that some row matched.
                    If cbDeployManagerSourceDatabaseEnvironment.SelectedValue = row("ENVIRONMENT_ID") Then
                        ' The connection string is the stored base string with User ID and
                        ' Password appended. Only the password column passes through
                        ' _encryptor.decrypt.
                        sDataSourceEnvironmentConnString = row("ENVIRONMENT_CONNECTION_STRING") + ";User ID=" + row("ENVIRONMENT_USER") + ";Password=" + _encryptor.decrypt(row("ENVIRONMENT_PASSWORD")) + ";"
                        _sourceSchemaName = row("SCHEMA_NAME")
                        iSourceMatched = 1
                    End If
                Next

                ' When no row matched, the source connection string is cleared and the tree stays
                ' empty. The target list below is still rebuilt, and it then holds every
                ' environment.
                If iSourceMatched = 1 Then
                    conOracle.ConnectionString = sDataSourceEnvironmentConnString
                    ' conSourceConnectionString keeps this value for DeployToTarget, which reads
                    ' source scripts through it.
                    conSourceConnectionString = sDataSourceEnvironmentConnString
                    conOracle.Open()
                    'Get all porgrams
                    Using ocmdObjects As New OracleCommand
                        ocmdObjects.Connection = conOracle
                        ocmdObjects.CommandType = CommandType.Text
                        'All these types
                        ocmdObjects.CommandText = "select OWNER, OBJECT_TYPE, OBJECT_ID, OBJECT_NAME from all_objects o WHERE o.OWNER = :x AND OBJECT_TYPE IN ('PACKAGE','PROCEDURE','FUNCTION', 'VIEW') " & IIf(Len(TextBlockStatus.Text) > 3, " AND ROWNUM < 30 ", "") & " order by 1, 2,4"

                        ' BindByName is left at its default, so ODP.NET binds by position and this
                        ' single parameter fills :x despite being named "@OWNER".
                        ocmdObjects.Parameters.Add("@OWNER", OracleDbType.Char).Value = _sourceSchemaName
                        Using dadapterObjects As New OracleDataAdapter(ocmdObjects)
                            Using dsetObjects As New DataSet
                                ' Fill puts the rows, sorted by owner, type and name, into
                                ' Tables(0), and the grouping into type nodes below depends on
                                ' that order.
                                dadapterObjects.Fill(dsetObjects)

                                For Each objectRow As DataRow In dsetObjects.Tables(0).Rows
                                    strObjectType = objectRow("OBJECT_TYPE")
                                    strObjectSourceName = objectRow("OBJECT_NAME")

                                    ' Type nodes are built by watching OBJECT_TYPE change from one
                                    ' row to the next. This relies on the query's "order by 1,
                                    ' 2,4"; without it the same type would get several parent
                                    ' nodes. strPreviousObjectType starts as Nothing, which compares
                                    ' equal to "", so the first row always opens a node.
                                    If Not strPreviousObjectType = strObjectType Then
                                        'check if object_type already exists
                                        typeNode = Me.TreeViewDatabase.Nodes.Add(strObjectType)
                                        ' Type nodes use the object type as their image key for
                                        ' both states, so PACKAGE, PROCEDURE and FUNCTION get
                                        ' their icons.
                                        typeNode.ImageKey = objectRow("OBJECT_TYPE")
                                        typeNode.SelectedImageKey = objectRow("OBJECT_TYPE")
                                    End If
                                    strPreviousObjectType = strObjectType
                                    'add to subnode
                                    objectNode = typeNode.Nodes.Add(strObjectSourceName)
                                    ' Tag carries the object's name and type as a dictionary next
                                    ' to the node text.
                                    objectNode.Tag = New Dictionary(Of String, String) From {{"NAME", strObjectSourceName}, {"TYPE", strObjectType}}
                                    objectNode.ImageIndex = 0
                                    objectNode.SelectedImageIndex = 0
                                Next
                            End Using
                        End Using
                    End Using
                Else
                    sDataSourceEnvironmentConnString = Nothing
                End If
            End Using

            ' The flag stays True while the target combo is rebound. SwitchEnvironment exits early
            ' while it is set, so a change raised during the rebinding does not reload the tree.
            _fillingTargetEnvironments = True
            If Not IsNothing(_targetEnvironmentsTable) Then _targetEnvironmentsTable.Dispose()
            _targetEnvironmentsTable = New System.Data.DataTable
            ' DataTable.Clone copies only the columns, so the table starts empty and ImportRow
            ' adds the kept rows one at a time.
            _targetEnvironmentsTable = _environmentTable.Clone()

            'Loop source dataGridTarget and filter environment from datagrid
            For i As Integer = 0 To (_environmentTable.Rows.Count - 1)
                ' Rows matching the selected source ID are left out, so an environment is never
                ' offered as its own target. Example: with environments 1, 2 and 3 and source 2,
                ' the target list holds 1 and 3.
                If cbDeployManagerSourceDatabaseEnvironment.SelectedValue = _environmentTable.Rows(i)("ENVIRONMENT_ID") Then

                Else
                    _targetEnvironmentsTable.ImportRow(_environmentTable.Rows(i))
                End If
            Next

            'Load target dataGridTarget into combobox
            cbDeployManagerTargetDatabaseEnvironment.DataSource = Nothing
            cbDeployManagerTargetDatabaseEnvironment.DataSource = _targetEnvironmentsTable
            cbDeployManagerTargetDatabaseEnvironment.ValueMember = "ENVIRONMENT_ID"
            cbDeployManagerTargetDatabaseEnvironment.DisplayMember = "ENVIRONMENT_NAME"
            _fillingTargetEnvironments = False

            ' The handler is called directly after the new target list is bound and the flag is
            ' cleared, so it runs once against the new list.
            OnTargetEnvironmentChanged(cbDeployManagerProject, New System.EventArgs)
        Catch ex As Exception
            MsgBox("Error while switching environment." & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the whole project while keeping the project the user had selected. The id is saved
    ''' before InitializeMainForm rebinds the project combo, and the form stays disabled until that
    ''' saved value is selected again.
    ''' </summary>
    Private Sub RefreshProject(sender As System.Object, e As System.EventArgs) Handles imDeployManagerButtonRefresh.Click
        Using pForm As New MyMessageBox
            _selectedProjectId = cbDeployManagerProject.SelectedValue
            Me.Enabled = False
            pForm.fnShowMessageNoSleep("Refreshing entire project", 0)
            InitializeMainForm(cbDeployManagerProject, New System.EventArgs)
            ' The binding above loads the first project; its workers must end before the stored one is selected.
            WaitForProjectLoads()
            ' CDec converts the saved value to a Decimal before it is assigned as the combo's
            ' SelectedValue.
            cbDeployManagerProject.SelectedValue = CDec(_selectedProjectId)
            Me.Enabled = True
        End Using
    End Sub

    ''' <summary>
    ''' e.Action is Unknown when Checked is set in code, so only user clicks or keys cascade to
    ''' children. The child changes made by SetCheckedRecursive raise this event again with Unknown
    ''' and only refresh the count.
    ''' </summary>
    Private Sub OnTreeViewDatabaseAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewDatabase.AfterCheck
        If e.Action <> TreeViewAction.Unknown Then
            If e.Node.Nodes.Count > 0 Then
                'This node has child nodes. Check or uncheck them depending on the parent node checked state.
                e.Node.Expand()
                Call SetCheckedRecursive(e.Node, e.Node.Checked)

                ' The deploy and compare buttons become visible only after the user toggles a node
                ' that has children. Checking a single object node does not show them.
                btDeployManagerDatabase.Visible = True
                btDeployManagerScriptCompare.Visible = True
            End If
        End If

        UpdateSelectedCount()
    End Sub

    ''' <summary>
    ''' Sets every descendant to the parent's state, depth first. The tree built by
    ''' SwitchEnvironment has two levels, so there the recursion goes one level deep.
    ''' </summary>
    Private Sub SetCheckedRecursive(ByVal treeNode As TreeNode, ByVal nodeChecked As Boolean)
        Dim node As TreeNode
        For Each node In treeNode.Nodes
            node.Checked = nodeChecked
            If node.Nodes.Count > 0 Then
                Me.SetCheckedRecursive(node, nodeChecked)
            End If
        Next node
    End Sub

    'Procedure to count the selected objects to be deployed
    Private Function UpdateSelectedCount()
        ' Counts checked children of type nodes plus checked top-level nodes that have no
        ' children, and a checked type node is not itself counted. Example: PACKAGE checked with
        ' its 3 children plus one checked FUNCTION child gives "4 objects selected". The caption
        ' is the only output.
        Dim iCount As Integer = 0
        For Each node As TreeNode In TreeViewDatabase.Nodes
            If node.Nodes.Count > 0 Then 'if parent of tree
                For Each child As TreeNode In node.Nodes
                    If child.Checked = True Then
                        iCount = iCount + 1
                    Else

                    End If
                Next
            Else
                If node.Checked = True Then
                    iCount = iCount + 1
                Else
                End If
            End If
        Next
        ' Exactly one gives the singular text, and any other count uses the number, so 0 gives "0
        ' objects selected".
        GroupBoxDatabase.Text = IIf(iCount = 1, "1 object selected", iCount.ToString & " objects selected")
    End Function

    ''' <summary>
    ''' Deploys checked objects one at a time from the source schema to the target schema. The user
    ''' must have _isAdmin or _isWriter equal to 1, and both schema names must be set. Otherwise a
    ''' message is shown and control falls through to Restore_Buttons.
    ''' </summary>
    Private Sub DeployToTarget(sender As System.Object, e As System.EventArgs) Handles btDeployManagerDatabase.Click
        If _isAdmin = 1 Or _isWriter = 1 Then
            If Not (IsNothing(_targetSchemaName) Or IsNothing(_sourceSchemaName)) Then

                ' These buttons are re-enabled at Restore_Buttons. Every exit path, the GoTo jumps
                ' included, ends there.
                btDeployManagerScriptCompare.Enabled = False
                btDeployManagerDatabase.Enabled = False
                btDeployManagerCreateTest.Enabled = False
                Dim sScriptCurrent As String

                Try
                Using pForm As New MyMessageBox
                    Dim lstSelectedNodes As List(Of TreeNode) = GetCheckedNodes(TreeViewDatabase)

                    For Each selectedNode In lstSelectedNodes

                        ' FullPath uses the TreeView's default "\" separator. For a child node,
                        ' words(0) is the type node text and words(1) the object name. Type nodes
                        ' are skipped.
                        If IsNothing(selectedNode.Parent) Then Continue For
                        Dim words As String() = selectedNode.FullPath.Split("\")

                        'Connect to source and get script of selected object
                        _dataTable = DeployManagerService.fnGetObjectSourceTextFromDB(conSourceConnectionString, words(0), words(1), _sourceSchemaName)

                        ' If the source returns no rows, no files are written and nothing is
                        ' compared or deployed. The node is still unchecked and a task-history row
                        ' is still written below.
                        If _dataTable.Rows.Count > 0 Then
                            'write script to file
                            _sourceScriptFile = sDataProjectContributorFileRepo & "\" & words(1) & "_" & DateTime.Now.ToString("yyyyMMdd_HHmmss_") & cbDeployManagerSourceDatabaseEnvironment.Text & ".sql"
                            DeployManagerService.fnFormatSQLOrWriteToFile(_dataTable, _sourceScriptFile)

                            'Connect to target and get script of selected object & create file
                            _dataTable = DeployManagerService.fnGetObjectSourceTextFromDB(conTargetConnectionString, words(0), words(1), _targetSchemaName)

                            ' The target file uses the same pattern with the target environment's
                            ' text. The two files for one object differ only in that suffix unless
                            ' the clock passes a second between the two calls.
                            _targetScriptFile = sDataProjectContributorFileRepo & "\" & words(1) & "_" & DateTime.Now.ToString("yyyyMMdd_HHmmss_") & cbDeployManagerTargetDatabaseEnvironment.Text & ".sql"
                            DeployManagerService.fnFormatSQLOrWriteToFile(_dataTable, _targetScriptFile)

                            ' Both paths are passed in quotes, source first, followed by fixed
                            ' switches. Process.Start does not wait for the compare tool to close.
                            Process.Start(_compareToolPath, """" & _sourceScriptFile & """ """ & _targetScriptFile & """ /s /e /x /wl /maximize")
                            ' Blocks the UI thread for two seconds before the prompt appears while
                            ' the compare tool opens.
                            System.Threading.Thread.Sleep(2000)
                            Dim deployChoice As DialogResult = MessageBox.Show("Try to deploy target object automatically ? ", "Check", MessageBoxButtons.YesNoCancel)
                            ' Abort_Deploy lies after the For loop. Cancel here abandons every
                            ' remaining selected object and skips "Finished deploying".
                            If deployChoice = DialogResult.Cancel Then
                                MessageBox.Show("Execution aborted!")
                                GoTo Abort_Deploy
                            ElseIf deployChoice = DialogResult.No Then
                                Dim manualChoice As DialogResult = MessageBox.Show("Deploy target script manually, return to this window and then press OK", "Information", MessageBoxButtons.OKCancel)
                                If manualChoice = DialogResult.Cancel Then
                                    MessageBox.Show("Execution aborted!")
                                    GoTo Abort_Deploy
                                End If
                            ElseIf deployChoice = DialogResult.Yes Then
                                ' The target file is read back from disk at this point, so what
                                ' runs is the file's content when Yes is chosen, including any
                                ' changes saved into it from the compare tool.
                                sScriptCurrent = System.IO.File.ReadAllText(_targetScriptFile, System.Text.Encoding.UTF8)
                                ' Splits at any line holding only "/", in LF or CRLF form.
                                ' Example: "CREATE ... END;" LF "/" LF "GRANT ..." gives two
                                ' statements.
                                Dim scriptStatements As String() = Regex.Split(sScriptCurrent, vbLf & "/" & vbLf & "|" & Environment.NewLine & "/" & Environment.NewLine)

                                Using ocmdDeploy As New OracleCommand
                                    Using oconnTarget As New OracleConnection
                                        oconnTarget.ConnectionString = conTargetConnectionString
                                        oconnTarget.Open()

                                        pForm.fnShowMessageNoSleep("Deploying to target environment", 0)
                                        ocmdDeploy.Connection = oconnTarget
                                        ocmdDeploy.CommandType = CommandType.Text

                                        ' Switches schema only when _targetEnvironmentUser differs from the
                                        ' target schema. dbms_assert.simple_sql_name rejects
                                        ' anything but a simple identifier before it is
                                        ' concatenated into the DDL. A failure is only shown, and
                                        ' deployment continues in the login schema.
                                        If String.Compare(_targetEnvironmentUser, _targetSchemaName) <> 0 Then
                                            ocmdDeploy.CommandText = "begin execute immediate 'ALTER SESSION SET CURRENT_SCHEMA = ' || sys.dbms_assert.simple_sql_name(:schemaName); end;"
                                            ocmdDeploy.Parameters.Add("schemaName", OracleDbType.Varchar2).Value = _targetSchemaName
                                            Try
                                                ocmdDeploy.ExecuteNonQuery()
                                            Catch ex As Exception
                                                MsgBox(ex.Message, MsgBoxStyle.SystemModal)
                                            End Try
                                            ' Clearing removes the schema bind, so the statements
                                            ' below carry only the x parameter.
                                            ocmdDeploy.Parameters.Clear()
                                        End If

                                        ' The parameter is added once with a placeholder, and each
                                        ' statement replaces its value.
                                        ocmdDeploy.Parameters.Add("x", OracleDbType.Clob).Value = " "

                                        For i As Integer = 0 To scriptStatements.Length - 1
                                            ' Fragments of three characters or fewer, such as the
                                            ' empty text after a final "/" line, are not executed.
                                            If (scriptStatements(i).Length > 3) Then
                                                Try
                                                    ' Removes any separator left in the fragment and
                                                    ' every carriage return, then binds the text as a
                                                    ' CLOB for execute immediate.
                                                    ocmdDeploy.Parameters("x").Value = scriptStatements(i).Replace(vbLf + "/" + vbLf, "").Replace(Environment.NewLine & "/" & Environment.NewLine, "").Replace(vbCr, "")
                                                    ocmdDeploy.CommandText = "begin execute immediate :x; END;"
                                                    ocmdDeploy.ExecuteNonQuery()
                                                Catch ex As Exception
                                                    ' The first failing statement ends this object's
                                                    ' deployment. After the recompile, Restore_Buttons
                                                    ' also skips the remaining objects, the backup copy,
                                                    ' the task history and the date updates.
                                                    MsgBox("Error while deploying: " & ex.Message & vbCrLf & "Trying to recompile object...", MsgBoxStyle.SystemModal)
                                                    RecompileInvalidObjects(oconnTarget, _targetSchemaName, words(1))
                                                    GoTo Restore_Buttons
                                                End Try
                                            End If
                                        Next

                                        ' Runs after every statement has succeeded. The failure
                                        ' path above calls it too, with the same schema and object
                                        ' name.
                                        RecompileInvalidObjects(oconnTarget, _targetSchemaName, words(1))
                                        oconnTarget.Close()

                                        pForm.fnShowMessageNoSleep("Copying to project file repo", 0)
                                        Try
                                            ' Copies the target script into _projectFileRepo,
                                            ' overwriting any file of the same name. A copy
                                            ' failure is reported but does not stop the history
                                            ' steps.
                                            My.Computer.FileSystem.CopyFile(_targetScriptFile, _projectFileRepo & "\" & System.IO.Path.GetFileName(_targetScriptFile), True)
                                        Catch ex As Exception
                                            MsgBox("Could not copy backup script to project file repo due to error: " & vbCrLf & ex.Message, MsgBoxStyle.Information)
                                        End Try
                                    End Using
                                End Using
                            End If
                        End If

                        'Uncheck TreeView Item
                        selectedNode.Checked = False

                        'Get Selected value of Target Rows
                        Dim envRow As DataRow
                        Dim strTargetType, strSourceType As String
                        Dim iDataTargetEnvironmentType As Short

                        ' The target type is read from _targetEnvironmentsTable and the source type from
                        ' _environmentTable. Only types 1, 2 and 3 map to DEV, TEST and PROD.
                        For Each envRow In _targetEnvironmentsTable.Rows
                            If envRow("ENVIRONMENT_ID") = cbDeployManagerTargetDatabaseEnvironment.SelectedValue Then
                                ' The numeric type is kept for the revision procedure, separate
                                ' from the label used in the date column name.
                                iDataTargetEnvironmentType = envRow("ENVIRONMENT_TYPE")
                                Select Case envRow("ENVIRONMENT_TYPE")
                                    Case 1
                                        strTargetType = "DEV"
                                    Case 2
                                        strTargetType = "TEST"
                                    Case 3
                                        strTargetType = "PROD"
                                End Select
                                Exit For
                            End If
                        Next

                        For Each envRow In _environmentTable.Rows
                            If envRow("ENVIRONMENT_ID") = cbDeployManagerSourceDatabaseEnvironment.SelectedValue Then
                                Select Case envRow("ENVIRONMENT_TYPE")
                                    Case 1
                                        strSourceType = "DEV"
                                    Case 2
                                        strSourceType = "TEST"
                                    Case 3
                                        strSourceType = "PROD"
                                End Select
                                Exit For
                            End If
                        Next

                        pForm.fnShowMessageNoSleep("Generating task history", 0)

                        Dim lngNextWorkId As Long

                        Using oconn As New OracleConnection
                            'Get Next Work ID Number
                            oconn.ConnectionString = conConnectionString
                            oconn.Open()

                            Using ocmdNextWorkId As New OracleCommand
                                ocmdNextWorkId.Connection = oconn
                                ocmdNextWorkId.CommandType = CommandType.Text
                                ' NEXTVAL gives one fresh work id, which both the new task row and
                                ' the revision procedure use.
                                ocmdNextWorkId.CommandText = "select SEQ_DBMAN_WORKLIST.NEXTVAL as VWORKID from dual "
                                Try
                                    lngNextWorkId = Convert.ToInt64((ocmdNextWorkId.ExecuteScalar.ToString))
                                Catch ex As Exception
                                    MessageBox.Show("Error while getting the next work id with exception:" & ex.ToString)
                                    ' A failure here or at the insert jumps to Abort_Deploy. That
                                    ' skips the remaining objects and "Finished deploying", but
                                    ' the Using blocks are still left and the buttons are
                                    ' re-enabled.
                                    GoTo Abort_Deploy
                                End Try
                            End Using

                            'Insert Description and Work ID into DBMAN_WORKLIST
                            Using ocmdInsertTask As New OracleCommand
                                ocmdInsertTask.Connection = oconn
                                ocmdInsertTask.CommandType = CommandType.Text
                                ' Name binding is needed because :PROJECT_ID and :DB_OBJECT_NAME
                                ' each appear twice in the text. Bound by name, each is supplied
                                ' once.
                                ocmdInsertTask.BindByName = True
                                ' Selecting from DUAL with a LEFT JOIN yields at least one row,
                                ' and row_number over SUBMODULE keeps one, so exactly one task is
                                ' inserted. With no active module for the object,
                                ' PROJECT_MODULE_ID is null. With several, the lowest SUBMODULE
                                ' wins.
                                ocmdInsertTask.CommandText =
                                "INSERT INTO DBMAN_WORKLIST(WORK_ID, PROJECT_ID, CONTRIBUTOR_ID, DISCONTINUED, WORK_TYPE_ID, PROJECT_MODULE_ID, PRIORITY, PERCENT_COMPLETE, DESCRIPTION, CREATED_DATE, UPDATED_DATE, RELATED_DB_OBJECT)
select WORK_ID, PROJECT_ID, CONTRIBUTOR_ID, DISCONTINUED, WORK_TYPE_ID, PROJECT_MODULE_ID, PRIORITY, PERCENT_COMPLETE, DESCRIPTION, CREATED_DATE, UPDATED_DATE, RELATED_DB_OBJECT
from ( 
Select :WORK_ID as WORK_ID, :PROJECT_ID AS PROJECT_ID, :CONTRIBUTOR_ID AS CONTRIBUTOR_ID, 0 As DISCONTINUED, 0 As WORK_TYPE_ID, pm.PROJECT_MODULE_ID, 3 As PRIORITY, 100 As PERCENT_COMPLETE, :DESCRIPTION as DESCRIPTION,
SYSDATE CREATED_DATE, SYSDATE UPDATED_DATE, :DB_OBJECT_NAME AS RELATED_DB_OBJECT, row_number() over (order by pm.SUBMODULE ASC) as rown
from DUAL d Left Join DBMAN_PROJECT_MODULES pm ON pm.PROJECT_ID = :PROJECT_ID And pm.DB_OBJECT_NAME = :DB_OBJECT_NAME AND pm.IS_ACTIVE = 1) where rown = 1"

                                ocmdInsertTask.Parameters.Add("WORK_ID", OracleDbType.Int64).Value = lngNextWorkId
                                ocmdInsertTask.Parameters.Add("PROJECT_ID", OracleDbType.Int64).Value = Integer.Parse(cbDeployManagerProject.SelectedValue)
                                ocmdInsertTask.Parameters.Add("CONTRIBUTOR_ID", OracleDbType.Int64).Value = _contributorId
                                ' The description names both environments by their displayed combo
                                ' text.
                                ocmdInsertTask.Parameters.Add("DESCRIPTION", OracleDbType.Varchar2, 1000).Value = "Manual deployment from " & cbDeployManagerSourceDatabaseEnvironment.Text & " to " & cbDeployManagerTargetDatabaseEnvironment.Text
                                ocmdInsertTask.Parameters.Add("DB_OBJECT_NAME", OracleDbType.Varchar2, 150).Value = words(1)
                                Try
                                    ocmdInsertTask.ExecuteNonQuery()
                                Catch ex As Exception
                                    MessageBox.Show("Error while inserting deplyoment task with exception:" & ex.ToString)
                                    GoTo Abort_Deploy
                                End Try
                            End Using


                            pForm.fnShowMessageNoSleep("Updating deployment dates", 0)


                            'Update Revision Number
                            Using ocmdRevision As New OracleCommand
                                ocmdRevision.Connection = oconn
                                ' BindByName is not set, so these three parameters bind by
                                ' position and must stay in the procedure's parameter order.
                                ocmdRevision.Parameters.Add("P_PROJECT_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                                ocmdRevision.Parameters("P_PROJECT_ID").Value = Integer.Parse(cbDeployManagerProject.SelectedValue)
                                ocmdRevision.Parameters.Add("P_WORK_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                                ocmdRevision.Parameters("P_WORK_ID").Value = lngNextWorkId
                                ocmdRevision.Parameters.Add("P_ENVIRONMENT_TYPE_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                                ocmdRevision.Parameters("P_ENVIRONMENT_TYPE_ID").Value = iDataTargetEnvironmentType
                                ocmdRevision.CommandText = "DBMAN_UPDATE_REVISION_NUMBER"
                                ocmdRevision.CommandType = CommandType.StoredProcedure
                                ' This call and the date update have no Try of their own. An error
                                ' goes to the outer Catch, which reports it, skips the remaining
                                ' objects and continues at Restore_Buttons.
                                ocmdRevision.ExecuteNonQuery()
                            End Using

                            pForm.fnShowMessageNoSleep("Updating tasks that relate to the same object", 0)

                            Using ocmdUpdateDates As New OracleCommand
                                ocmdUpdateDates.Connection = oconn
                                ocmdUpdateDates.CommandType = CommandType.Text
                                ocmdUpdateDates.BindByName = True
                                ' The column names are built from the type labels. Example: with
                                ' source TEST and target PROD, DATE_DEPLOY_PROD is set on
                                ' completed tasks for this project and object whose PROD date is
                                ' empty and whose TEST date is set.
                                ocmdUpdateDates.CommandText = "update DBMAN_WORKLIST Set DATE_DEPLOY_" & strTargetType & "= SYSDATE where PROJECT_ID = :PROJECT_ID and PERCENT_COMPLETE = 100 AND RELATED_DB_OBJECT = :RELATED_DB_OBJECT and DATE_DEPLOY_" & strTargetType & " is null and DATE_DEPLOY_" & strSourceType & " is NOT null"
                                ocmdUpdateDates.Parameters.Add("PROJECT_ID", OracleDbType.Int64).Value = Integer.Parse(cbDeployManagerProject.SelectedValue)
                                ocmdUpdateDates.Parameters.Add("RELATED_DB_OBJECT", OracleDbType.Varchar2).Value = words(1)

                                ocmdUpdateDates.ExecuteNonQuery()

                                oconn.Close()

                            End Using

                        End Using

                    Next
                    ' Reached only when every selected node has finished without a jump.
                    pForm.fnShowMessage("Finished deploying", 1)
Abort_Deploy:

                End Using
                Catch ex As Exception
                    MsgBox("Error while deploying: " & ex.Message, MsgBoxStyle.Critical)
                End Try
            Else
                MsgBox("You need to have both active source and target environments configured in order to deploy. Check the Environments tab.", MsgBoxStyle.Information)
            End If
        Else
            MsgBox("You are not authorized to perform deploy actions. Please contact your repository administrator.", MsgBoxStyle.Information)
        End If


' Every path of the method ends here, including the unauthorized and missing-schema messages, so
' the buttons end enabled even when they were never disabled.
Restore_Buttons:
        btDeployManagerScriptCompare.Enabled = True
        btDeployManagerDatabase.Enabled = True
        btDeployManagerCreateTest.Enabled = True

        ' RunWorkerAsync throws if the worker is still busy, so the comparison is started only
        ' when the worker is idle, and a running one is left to finish.
        If loadRunWorkerObjectsComparison.IsBusy Then

        Else

            loadRunWorkerObjectsComparison.RunWorkerAsync()

        End If
    End Sub

End Class
