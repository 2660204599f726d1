' Handles the events of Form1's tabs and links: creating procedure performance tests from checked
' tree nodes, administering environments and project users in the Oracle repository, date-filter
' shortcuts, license key entry, the about and contact links, and the object-type filter list. Most
' handlers first test the role flags _isAdmin, _isTester or _isReader, where 1 grants the action.
' The environment and user grids are keyed by the selected value of cbDeployManagerProject.
' LoadProjectUsers keeps its adapters and datasets in fields so that SaveContributors can write
' grid edits back later, and each insert through ExecuteUserAdmin reloads those grids. Timer1 and
' _blinkCount drive a short blink after a test is created, and the object list's check states are
' persisted to _configStore through _objectTypesIncluded.
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens one test-list dialog for each checked node that sits under a PACKAGE or PROCEDURE
    ''' group node. The node's FullPath is split on backslashes, and the first two segments are
    ''' passed as the last two constructor arguments. For a path A\B those arguments are A and B.
    ''' </summary>
    Private Sub CreateProcedureTests(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btDeployManagerCreateTest.Click

        Dim nodeList As List(Of TreeNode)

        ' Both operands are integer flags, so the non-short-circuit Or is harmless here. Users who
        ' are neither tester nor admin see the message once, and no node is processed.
        If _isTester = 1 Or _isAdmin = 1 Then

            ' Nodes are handled in the order of the returned list, and each qualifying node shows
            ' its own modal dialog before the next one is handled.
            nodeList = GetCheckedNodes(TreeViewDatabase)

            For Each mainTreeNode As TreeNode In nodeList

                ' AndAlso keeps Parent.Text from being read on a root node. Root nodes are skipped
                ' silently in the Else branch, while any other non-procedure child shows a
                ' message.
                If Not IsNothing(mainTreeNode.Parent) AndAlso (mainTreeNode.Parent.Text = "PACKAGE" Or mainTreeNode.Parent.Text = "PROCEDURE") Then

                    Dim procedureArray = mainTreeNode.FullPath.Split("\")

                    ' The Using block disposes each dialog before the next node is handled. The
                    ' source environment comes from the combo's SelectedValue through CStr and
                    ' Integer.Parse, so an empty or non-numeric selection throws here.
                    Using DeployProcedureListForm As DeployManagerNewTestProcedureList = New DeployManagerNewTestProcedureList(Integer.Parse(CStr(cbDeployManagerSourceDatabaseEnvironment.SelectedValue)), _percentOfTestArgs, _executionRuns, _abortTestAfterSec, conConnectionString, conSourceConnectionString, _sourceSchemaName, procedureArray(0), procedureArray(1))

                        ' A result of 0 skips the dialog entirely. Any other result shows the
                        ' dialog and then starts the blink on the test configuration grid.
                        If DeployProcedureListForm.fnGetProcedureList(1) = 0 Then
                        Else
                            DeployProcedureListForm.ShowDialog()
                            rbProcedureTester.BackColor = Color.Transparent
                            ' At 400 ms per tick, BlinkTimerTick alternates the first config row's
                            ' colours for seven ticks, which is about 2.8 seconds.
                            Timer1.Interval = (400) ''' <-- timer interval in milliseconds

                            Timer1.Enabled = True ''' <-- enable timer (its counting now)
                            Timer1.Start()
                            rbProcedureTester.Checked = True
                        End If
                    End Using
                Else
                    If IsNothing(mainTreeNode.Parent) Then '' do nothing selected object is table
                    Else
                        MsgBox("Only procedures / packages can be selected to create performance tests", MsgBoxStyle.Information)
                    End If

                End If

            Next
        Else
            MsgBox("You are not authorized to perform deploy actions. Please contact your repository administrator.", MsgBoxStyle.Information)
            Exit Sub
        End If

    End Sub


    ''' <summary>
    ''' Timer1.Tag holds the blink phase. Each tick paints cells 0 and 2 of row 0 red or black to
    ''' match the phase, then flips it. The grid must have at least one row, or Rows(0) throws.
    ''' </summary>
    Private Sub BlinkTimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '''''''''' blink red
        If Timer1.Tag = True Then
            sDataGridTestConfig.Rows(0).Cells(2).Style.ForeColor = Color.Red
            sDataGridTestConfig.Rows(0).Cells(0).Style.ForeColor = Color.Red
        Else
            sDataGridTestConfig.Rows(0).Cells(2).Style.ForeColor = Color.Black
            sDataGridTestConfig.Rows(0).Cells(0).Style.ForeColor = Color.Black
        End If
        ' Forces an immediate repaint so that each colour change is visible between ticks.
        sDataGridTestConfig.Refresh()
        Timer1.Tag = Not (Timer1.Tag)
        ' _blinkCount counts ticks across calls and is shared only with this handler.
        _blinkCount += 1
        ' Starting from 0, the seventh tick brings the count to 7 and stops the timer. The cells
        ' are set back to black in the same tick, so every blink sequence ends black, and the
        ' counter reset makes the next sequence run seven ticks again.
        If _blinkCount > 6 Then
            Timer1.Enabled = False ''' if the interval has been reached disable the timer. 
            _blinkCount = 0 ''' reset the counter
            sDataGridTestConfig.Rows(0).Cells(2).Style.ForeColor = Color.Black
            sDataGridTestConfig.Rows(0).Cells(0).Style.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' For status 1, hides the three deploy-date columns; for any other status, shows them. The
    ''' worklist is reloaded in both cases, and only after the column visibility has been set.
    ''' </summary>
    Private Sub FilterStatusChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles filterStatus.SelectedIndexChanged
        If filterStatus.Tag = True Then ''' flag set to avoid cascade loading on form load
            ' The status combo's value is parsed from its string form, so a non-numeric value
            ' throws.
            If Integer.Parse(CStr(filterStatus.SelectedValue)) = 1 Then '''''' newly created scripts
                DataGridViewScripts.Columns("DATE_DEPLOY_DEV").Visible = False
                DataGridViewScripts.Columns("DATE_DEPLOY_TEST").Visible = False
                DataGridViewScripts.Columns("DATE_DEPLOY_PROD").Visible = False

            Else
                DataGridViewScripts.Columns("DATE_DEPLOY_DEV").Visible = True
                DataGridViewScripts.Columns("DATE_DEPLOY_TEST").Visible = True
                DataGridViewScripts.Columns("DATE_DEPLOY_PROD").Visible = True
            End If
            fnDataGridWorklist_Refresh()
        End If
    End Sub


    ''' <summary>
    ''' The body is empty, so changing the module filter does not reload the worklist on its own.
    ''' </summary>
    Private Sub IgnoreModuleFilterChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles filterModule.SelectedIndexChanged

    End Sub


    Private Sub ToggleWebBrowser(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Each click flips the browser's visibility; Refresh repaints it in its new state.
        WebBrowser1.Visible = Not WebBrowser1.Visible
        WebBrowser1.Refresh()
    End Sub


    ''' <summary>
    ''' Admins only. Copies the double-clicked row into a management dialog, shows it modally,
    ''' disposes it and reloads the grid so saved changes appear. Double-clicks on header cells
    ''' (index -1) are ignored.
    ''' </summary>
    Private Sub EditEnvironmentOnDoubleClick(ByVal sender As Object, e As DataGridViewCellMouseEventArgs) Handles sDataGridEnvironments.CellMouseDoubleClick
        Dim infoForm As New MyMessageBox
        If _isAdmin = 1 Then

            If (e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0) Then
                Dim environmentDetailsForm As DeployManagerEnvironmentManagement = New DeployManagerEnvironmentManagement()
                ' The dialog loads its connection names before any of its fields are filled from
                ' the row.
                environmentDetailsForm.LoadTNSNames()

                environmentDetailsForm.txEnvironmentID.Text = sDataGridEnvironments.Item("ENVIRONMENT_ID", e.RowIndex).Value
                ' IS_ACTIVE equal to 1 ticks the box; any other value leaves it unticked.
                environmentDetailsForm.chkEnvironmentActive.Checked = IIf(sDataGridEnvironments.Item("IS_ACTIVE", e.RowIndex).Value = 1, True, False)

                environmentDetailsForm.txEnvironmentName.Text = sDataGridEnvironments.Item("ENVIRONMENT_NAME", e.RowIndex).Value
                ' Type codes 1, 2 and 3 select DEV, TEST and PROD, the same codes that the CASE in
                ' LoadEnvironments turns into names. A code outside 1–3 leaves all three buttons
                ' unchecked.
                environmentDetailsForm.rbDEV.Checked = IIf(sDataGridEnvironments.Item("ENVIRONMENT_TYPE", e.RowIndex).Value = 1, True, False)
                environmentDetailsForm.rbTEST.Checked = IIf(sDataGridEnvironments.Item("ENVIRONMENT_TYPE", e.RowIndex).Value = 2, True, False)
                environmentDetailsForm.rbPROD.Checked = IIf(sDataGridEnvironments.Item("ENVIRONMENT_TYPE", e.RowIndex).Value = 3, True, False)


                ' Selects the project item whose value equals the row's PROJECT_ID.
                environmentDetailsForm.cbEnvironmentProject.SelectedValue = sDataGridEnvironments.Item("PROJECT_ID", e.RowIndex).Value

                environmentDetailsForm.txUserName.Text = sDataGridEnvironments.Item("ENVIRONMENT_USER", e.RowIndex).Value
                environmentDetailsForm.txEnvironmentSchema.Text = sDataGridEnvironments.Item("SCHEMA_NAME", e.RowIndex).Value


                ' The password column stays hidden in the grid and holds encrypted text, which is
                ' decrypted here for editing.
                environmentDetailsForm.txPassword.Text = _encryptor.decrypt(sDataGridEnvironments.Item("ENVIRONMENT_PASSWORD", e.RowIndex).Value)

                environmentDetailsForm.txtConnString.Text = sDataGridEnvironments.Item("ENVIRONMENT_CONNECTION_STRING", e.RowIndex).Value
                environmentDetailsForm.txtConnString.Refresh()
                environmentDetailsForm.ShowDialog()
                environmentDetailsForm.Dispose()

                ' The reload runs however the dialog was closed, so the grid always matches the
                ' repository afterwards.
                LoadEnvironments()
            End If
        Else
            Me.Focus()
            infoForm.fnShowMessage("You have read-only privileges for this module", 1)
            infoForm.Dispose()
            Exit Sub
        End If
    End Sub


    Private Sub CreateEnvironment(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNewEnvironment.Click
        ' Non-admins get a message. Admins get an empty management dialog, and the environment
        ' grid is reloaded after it closes.
        If _isAdmin = 1 Then
            Dim environmentDetailsForm As DeployManagerEnvironmentManagement = New DeployManagerEnvironmentManagement()
            environmentDetailsForm.LoadTNSNames()
            environmentDetailsForm.ShowDialog()
            LoadEnvironments()
        Else
            MsgBox("You are not authorized to create new environments. Please contact your repository administrator.", MsgBoxStyle.Information)
            Exit Sub
        End If
    End Sub

    ' Duplicates the selected environment into the current project, or creates the project named in
    ' txCopyProjectName with all the current project's environments and the current user's rights.
    Private Sub CopyEnvironments(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbCopy.Click
        If _isAdmin <> 1 Then
            MsgBox("You are not authorized to copy environments. Please contact your repository administrator.", MsgBoxStyle.Information)
            Exit Sub
        End If
        ' Both INSERT … SELECT statements use this column list, so copied environments keep the
        ' same name, connection string, user, encrypted password, state, type and schema. Only
        ' their id and project change.
        Dim columns As String = "ENVIRONMENT_NAME, ENVIRONMENT_CONNECTION_STRING, ENVIRONMENT_USER, ENVIRONMENT_PASSWORD, IS_ACTIVE, ENVIRONMENT_TYPE, SCHEMA_NAME"
        Try
            Using conCentral = New OracleConnection(conConnectionString)
                conCentral.Open()
                Using cmd = New OracleCommand("", conCentral)
                    ' Binding by name lets one parameter fill a name that appears twice in a
                    ' statement. Because parameters accumulate on this one command, each statement
                    ' below runs with exactly the set of names it uses.
                    cmd.BindByName = True
                    If rbCopyAllEnvironments.Checked Then
                        ' Copy-all mode draws the new project id from the sequence before anything
                        ' is inserted and binds it as NEW_PROJECT_ID for all three statements.
                        cmd.CommandText = "SELECT SEQ_DBMAN_PROJECTS.NEXTVAL FROM DUAL"
                        cmd.Parameters.Add("NEW_PROJECT_ID", OracleDbType.Int64).Value = cmd.ExecuteScalar()
                    ElseIf IsNothing(sDataGridEnvironments.CurrentRow) Then
                        Exit Sub
                    Else
                        cmd.Parameters.Add("ENVIRONMENT_ID", OracleDbType.Int64).Value = sDataGridEnvironments.Item("ENVIRONMENT_ID", sDataGridEnvironments.CurrentRow.Index).Value
                    End If
                    ' PROJECT_ID is the project currently selected in the combo: it is the target
                    ' in copy-one mode and the source in copy-all mode.
                    cmd.Parameters.Add("PROJECT_ID", OracleDbType.Int64).Value = Integer.Parse(CStr(cbDeployManagerProject.SelectedValue))
                    If rbCopyOneEnvironment.Checked Then
                        ' For example, if environment 42 is selected while project 7 is chosen, a
                        ' new row with the next sequence id is written into project 7 with
                        ' environment 42's values. This single statement runs without an explicit
                        ' transaction.
                        cmd.CommandText = "INSERT INTO DBMAN_ENVIRONMENTS (ENVIRONMENT_ID, PROJECT_ID, " & columns & ") SELECT SEQ_DBMAN_ENVIRONMENTS.NEXTVAL, :PROJECT_ID, " & columns & " FROM DBMAN_ENVIRONMENTS WHERE ENVIRONMENT_ID = :ENVIRONMENT_ID"
                        cmd.ExecuteNonQuery()
                        LoadEnvironments()
                    Else
                        ' The three inserts share one transaction. If any of them throws, control
                        ' reaches Catch without Commit, and disposing the transaction rolls back
                        ' the project, its environments and the contributor row together.
                        Using tr = conCentral.BeginTransaction()
                            ' The trimmed box text becomes the new project's name, bound with a
                            ' size of 100 characters.
                            cmd.Parameters.Add("PROJECT_NAME", OracleDbType.Varchar2, 100).Value = txCopyProjectName.Text.Trim
                            ' The new project copies its file repository from the source project
                            ' and starts active (1).
                            cmd.CommandText = "INSERT INTO DBMAN_PROJECTS (PROJECT_ID, PROJECT_NAME, PROJECT_FILE_REPO, IS_ACTIVE) SELECT :NEW_PROJECT_ID, :PROJECT_NAME, PROJECT_FILE_REPO, 1 FROM DBMAN_PROJECTS WHERE PROJECT_ID = :PROJECT_ID"
                            cmd.ExecuteNonQuery()
                            ' PROJECT_NAME is removed so that the command's parameters match the
                            ' placeholders of the next statement.
                            cmd.Parameters.RemoveAt("PROJECT_NAME")
                            ' Every environment of the source project is copied, and each receives
                            ' a fresh id from the sequence.
                            cmd.CommandText = "INSERT INTO DBMAN_ENVIRONMENTS (ENVIRONMENT_ID, PROJECT_ID, " & columns & ") SELECT SEQ_DBMAN_ENVIRONMENTS.NEXTVAL, :NEW_PROJECT_ID, " & columns & " FROM DBMAN_ENVIRONMENTS WHERE PROJECT_ID = :PROJECT_ID"
                            cmd.ExecuteNonQuery()
                            ' Only the current user's membership is copied, with the same rights
                            ' flags, so the creator can work in the new project.
                            cmd.Parameters.Add("CONTRIBUTOR_ID", OracleDbType.Int64).Value = _contributorId
                            cmd.CommandText = "INSERT INTO DBMAN_PROJECT_CONTRIBUTORS (PROJECT_CONTRIBUTOR_ID, PROJECT_ID, CONTRIBUTOR_ID, PROJECT_CONTRIBUTOR_FILE_REPO, IS_ACTIVE, IS_ADMIN, IS_READER, IS_WRITER, IS_TESTER) SELECT SEQ_DBMAN_PROJECT_CONTRIBUTORS.NEXTVAL, :NEW_PROJECT_ID, CONTRIBUTOR_ID, PROJECT_CONTRIBUTOR_FILE_REPO, IS_ACTIVE, IS_ADMIN, IS_READER, IS_WRITER, IS_TESTER FROM DBMAN_PROJECT_CONTRIBUTORS WHERE PROJECT_ID = :PROJECT_ID AND CONTRIBUTOR_ID = :CONTRIBUTOR_ID"
                            cmd.ExecuteNonQuery()
                            tr.Commit()
                        End Using
                        ' The new project joins the project list the way the start loads it.
                        RefreshProject(sender, e)
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Any failure is reported in a message box, including a failure to open the
            ' connection.
            MsgBox("Failed copying environments, with error:" & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ' Selected tab, not Enter: see ShowProjectUsers.
    Private Sub ShowEnvironments(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' This handler and ShowProjectUsers both handle the same tab-change event; each does
        ' nothing unless its own tab is now selected.
        If TabControl1.SelectedTab IsNot TabEnvironments Then
        ElseIf _isReader = 1 Then
            ' Reading requires the reader flag; without it the grid is not loaded and a message is
            ' shown.
            LoadEnvironments()
        Else
            MsgBox("You are not authorized to view project environments. Please contact your repository administrator.", MsgBoxStyle.Information)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Fills a new DataTable with the selected project's environments and binds it to the grid.
    ''' Fill opens and closes the connection itself. Column visibility and header texts are set
    ''' again on every load, because rebinding regenerates the grid's columns.
    ''' </summary>
    Private Sub LoadEnvironments()
        Dim environmentsTable As DataTable = New DataTable
        Using conCentral = New OracleConnection(conConnectionString)
            Using cmd = New OracleCommand()
                cmd.Connection = conCentral
                cmd.CommandType = CommandType.Text
                ' The CASE turns type codes 1–3 into DEV, TEST and PROD; any other code yields a
                ' null type name.
                cmd.CommandText = "SELECT p.PROJECT_NAME, e.ENVIRONMENT_ID, e.ENVIRONMENT_NAME, e.ENVIRONMENT_TYPE, case e.ENVIRONMENT_TYPE WHEN 1 then 'DEV' WHEN 2 then 'TEST' WHEN 3 then 'PROD' END as ENVIRONMENT_TYPE_NAME, e.ENVIRONMENT_CONNECTION_STRING, e.SCHEMA_NAME, e.ENVIRONMENT_USER, e.ENVIRONMENT_PASSWORD, e.IS_ACTIVE, e.PROJECT_ID " +
                    "FROM DBMAN_ENVIRONMENTS e " +
                    "inner join DBMAN_PROJECTS p on p.PROJECT_ID = e.PROJECT_ID " +
                    "WHERE p.PROJECT_ID = :PROJECT_ID"
                cmd.Parameters.Add("PROJECT_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                ' Parsed from the combo's value, so the call throws if no project is selected.
                cmd.Parameters("PROJECT_ID").Value = Integer.Parse(CStr(cbDeployManagerProject.SelectedValue))
                Using adapter = New OracleDataAdapter(cmd)
                    Using ds = New DataSet
                        adapter.Fill(environmentsTable)
                    End Using
                End Using
            End Using
            ' Replacing the DataSource discards the previous table along with any unsaved edits in
            ' it.
            sDataGridEnvironments.DataSource = environmentsTable
            sDataGridEnvironments.RowsDefaultCellStyle.BackColor = Color.WhiteSmoke
            sDataGridEnvironments.AlternatingRowsDefaultCellStyle.BackColor = Color.Beige
            ''''' column management'
            sDataGridEnvironments.Columns("PROJECT_ID").Visible = False

            sDataGridEnvironments.Columns("ENVIRONMENT_TYPE").Visible = False

            ' The password stays in the bound table even though its column is hidden, because
            ' EditEnvironmentOnDoubleClick reads it from there.
            sDataGridEnvironments.Columns("ENVIRONMENT_PASSWORD").Visible = False


            sDataGridEnvironments.Columns("PROJECT_NAME").HeaderText = "Parent Project"
            sDataGridEnvironments.Columns("ENVIRONMENT_ID").HeaderText = "ID"
            sDataGridEnvironments.Columns("ENVIRONMENT_NAME").HeaderText = "Name"
            sDataGridEnvironments.Columns("ENVIRONMENT_TYPE_NAME").HeaderText = "Dev/Test/Prod"
            sDataGridEnvironments.Columns("ENVIRONMENT_CONNECTION_STRING").HeaderText = "Connection string"
            sDataGridEnvironments.Columns("SCHEMA_NAME").HeaderText = "Schema"
            sDataGridEnvironments.Columns("ENVIRONMENT_USER").HeaderText = "Username"
            sDataGridEnvironments.Columns("IS_ACTIVE").HeaderText = "Active?"
            sDataGridEnvironments.Refresh()
        End Using
    End Sub

    ' Reloads when the tab is selected and shown; Mono raises the page's Enter before the grid is
    ' shown (the column settings were lost) and at every focus move inside it (unsaved edits were lost).
    Private Sub ShowProjectUsers(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        If TabControl1.SelectedTab IsNot TabAppUsers Then
        ElseIf _isReader = 1 Then
            LoadProjectUsers()
        Else
            MsgBox("You are not authorized to view project users. Please contact your repository administrator.", MsgBoxStyle.Information)
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Loads two grids: the selected project's contributors, whose adapter can write rights changes
    ''' back, and all contributors, whose adapter can write logins and initials back. The adapters
    ''' and datasets are stored in fields for SaveContributors. Their update commands are bound to
    ''' _databaseConnection rather than the local connection, so they stay usable after this
    ''' method's Using blocks close.
    ''' </summary>
    Private Sub LoadProjectUsers()
        Using conCentral = New OracleConnection(conConnectionString)
            Using cmd = New OracleCommand()
                cmd.Connection = conCentral
                cmd.CommandType = CommandType.Text
                ' ORDER BY 4 DESC, 2 sorts by e.IS_ACTIVE with active members first, then by
                ' c.LOGIN.
                cmd.CommandText = "SELECT p.PROJECT_NAME, c.LOGIN,  e.PROJECT_CONTRIBUTOR_FILE_REPO, e.IS_ACTIVE, e.IS_ADMIN, e.IS_READER, e.IS_WRITER, e.IS_TESTER, e.PROJECT_ID,e.PROJECT_CONTRIBUTOR_ID, e.CONTRIBUTOR_ID FROM DBMAN_PROJECT_CONTRIBUTORS e " & vbCrLf &
                    "inner join DBMAN_PROJECTS p on p.PROJECT_ID = e.PROJECT_ID AND p.PROJECT_ID = :PROJECT_ID" & vbCrLf &
                    "inner join DBMAN_CONTRIBUTORS c on c.CONTRIBUTOR_ID = e.CONTRIBUTOR_ID AND c.CONTRIBUTOR_ID = e.CONTRIBUTOR_ID " & vbCrLf &
                    "ORDER BY 4 DESC, 2"
                cmd.Parameters.Add("PROJECT_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                ' As in LoadEnvironments, a missing project selection makes Integer.Parse throw.
                cmd.Parameters("PROJECT_ID").Value = Integer.Parse(CStr(cbDeployManagerProject.SelectedValue))
                '''''''''''''''''' grid 1 users by project'''''''''''''''''''''
                _contributorsDataSet = New DataSet
                ' Only an UpdateCommand is set, so this adapter writes back edited rows; new
                ' memberships are added through AddProjectContributor instead.
                _contributorsAdapter = New OracleDataAdapter(cmd)
                _contributorsAdapter.UpdateCommand = New OracleCommand("update DBMAN_PROJECT_CONTRIBUTORS set PROJECT_CONTRIBUTOR_FILE_REPO=:PROJECT_CONTRIBUTOR_FILE_REPO,IS_ACTIVE=:IS_ACTIVE, IS_ADMIN=:IS_ADMIN, IS_READER=:IS_READER, IS_WRITER=:IS_WRITER, IS_TESTER=:IS_TESTER where PROJECT_CONTRIBUTOR_ID=:PROJECT_CONTRIBUTOR_ID", Me._databaseConnection)
                _contributorsAdapter.UpdateCommand.BindByName = True
                ' Each parameter's source column ties it to the DataTable column of the same name,
                ' so Update reads the values from each changed row. PROJECT_CONTRIBUTOR_ID is the
                ' key that selects the row to change.
                _contributorsAdapter.UpdateCommand.Parameters.Add("PROJECT_CONTRIBUTOR_ID", OracleDbType.Int64, 10, "PROJECT_CONTRIBUTOR_ID")
                _contributorsAdapter.UpdateCommand.Parameters.Add("PROJECT_CONTRIBUTOR_FILE_REPO", OracleDbType.Varchar2, 1000, "PROJECT_CONTRIBUTOR_FILE_REPO")
                _contributorsAdapter.UpdateCommand.Parameters.Add("IS_ACTIVE", OracleDbType.Int16, 1, "IS_ACTIVE")
                _contributorsAdapter.UpdateCommand.Parameters.Add("IS_ADMIN", OracleDbType.Int16, 1, "IS_ADMIN")
                _contributorsAdapter.UpdateCommand.Parameters.Add("IS_READER", OracleDbType.Int16, 1, "IS_READER")
                _contributorsAdapter.UpdateCommand.Parameters.Add("IS_WRITER", OracleDbType.Int16, 1, "IS_WRITER")
                _contributorsAdapter.UpdateCommand.Parameters.Add("IS_TESTER", OracleDbType.Int16, 1, "IS_TESTER")
                ' The table name "Table1" must match the name used by _contributorsAdapter.Update in
                ' SaveContributors.
                _contributorsAdapter.Fill(_contributorsDataSet, "Table1")
                ' The grid is bound to the table inside the stored dataset, so cell edits land in
                ' the same table that SaveContributors passes to Update.
                sDataGridContributingUsers.DataSource = _contributorsDataSet.Tables("Table1")

                sDataGridContributingUsers.RowsDefaultCellStyle.BackColor = Color.WhiteSmoke
                sDataGridContributingUsers.AlternatingRowsDefaultCellStyle.BackColor = Color.Beige
                ''''''''''''''' hide columns'''''''''
                sDataGridContributingUsers.Columns("PROJECT_ID").Visible = False

                sDataGridContributingUsers.Columns("PROJECT_CONTRIBUTOR_ID").Visible = False
                sDataGridContributingUsers.Columns("CONTRIBUTOR_ID").Visible = False
                ' LOGIN and PROJECT_NAME come from joined tables and are not part of the update
                ' statement, so they are made read-only.
                sDataGridContributingUsers.Columns("LOGIN").ReadOnly = True
                sDataGridContributingUsers.Columns("PROJECT_NAME").ReadOnly = True

                ''''' end USERS of currentproject ''''
            End Using
            '''''''''''''''''''''''''''''''''''''' GRID 2 ALL USERS
            _usersDataSet = New DataSet()
            Using cmd = New OracleCommand()
                cmd.Connection = conCentral
                cmd.CommandType = CommandType.Text
                ' Every contributor is listed, with active ones first and then sorted by login.
                cmd.CommandText = "SELECT CONTRIBUTOR_ID, LOGIN, CONTRIBUTOR_INITIALS, IS_ACTIVE, DEFAULT_PROJECT_ID, WIN_MERGE_CMD_PATH from DBMAN_CONTRIBUTORS ORDER BY 4 DESC,2"
                _usersDataAdapter = New OracleDataAdapter(cmd)
                With _usersDataAdapter
                    ' The update writes only LOGIN and CONTRIBUTOR_INITIALS, keyed by
                    ' CONTRIBUTOR_ID.
                    .UpdateCommand = New OracleCommand("update DBMAN_CONTRIBUTORS set LOGIN=:LOGIN, CONTRIBUTOR_INITIALS=:CONTRIBUTOR_INITIALS where CONTRIBUTOR_ID=:CONTRIBUTOR_ID", Me._databaseConnection)
                    .UpdateCommand.BindByName = True
                    .UpdateCommand.Parameters.Add("CONTRIBUTOR_ID", OracleDbType.Int64, 10, "CONTRIBUTOR_ID")
                    .UpdateCommand.Parameters.Add("LOGIN", OracleDbType.Varchar2, 100, "LOGIN")
                    .UpdateCommand.Parameters.Add("CONTRIBUTOR_INITIALS", OracleDbType.Varchar2, 5, "CONTRIBUTOR_INITIALS")
                    ' This fill also uses the name "Table1", but it lives in a separate dataset,
                    ' so the two tables do not clash. SaveContributors updates both tables by that
                    ' name.
                    .Fill(_usersDataSet, "Table1")
                End With
            End Using
            '''this is all users''''
            sDataGridUsers.DataSource = _usersDataSet.Tables(0)


            sDataGridUsers.RowsDefaultCellStyle.BackColor = Color.WhiteSmoke
            sDataGridUsers.AlternatingRowsDefaultCellStyle.BackColor = Color.Beige


        End Using
    End Sub


    ''''USER ADMIN
    Private Sub SaveContributors(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btUserAdminAddNewUserContributorSave.Click
        ' Saves only when a cell is current and its row has a PROJECT_CONTRIBUTOR_ID value. Both
        ' adapters must already exist from an earlier LoadProjectUsers call.
        If Not IsNothing(sDataGridContributingUsers.CurrentCell) AndAlso Not IsNothing(sDataGridContributingUsers.Item("PROJECT_CONTRIBUTOR_ID", sDataGridContributingUsers.CurrentCell.RowIndex).Value) Then
            'selected cell not empty 
            Using waitBox As MyMessageBox = New MyMessageBox()
                Me.Validate() 'ends editing mode (works better than endedit() method)
                ' Mono's Validate does nothing; this ends the current row's edit so Update sees it.
                Me.BindingContext(_contributorsDataSet.Tables("Table1")).EndCurrentEdit()
                Me.BindingContext(_usersDataSet.Tables("Table1")).EndCurrentEdit()
                ' The shared connection is opened once so that both Update calls run on it, and it
                ' is closed again after them.
                If _databaseConnection.State = ConnectionState.Closed Then
                    _databaseConnection.Open()
                End If
                ' The contributors' rights are written first, then the logins and initials from
                ' the all-users grid; only changed rows are sent.
                _contributorsAdapter.Update(_contributorsDataSet, "Table1")
                _usersDataAdapter.Update(_usersDataSet, "Table1")
                _databaseConnection.Close()
                waitBox.fnShowMessage("Saved!", 1)
                ' Blocks the UI thread for half a second while "Saved!" is shown; disposing the
                ' box at the end of Using then removes it.
                System.Threading.Thread.Sleep(500)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Runs on entering a row. Admins get the whole row editable and the error text cleared. A
    ''' non-admin on their own row gets the five rights cells made read-only, leaving the file
    ''' repository column editable. A non-admin on any other row gets the whole row locked and a
    ''' message.
    ''' </summary>
    Private Sub ApplyContributorRowAccess(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles sDataGridContributingUsers.RowEnter
        Using infoForm As New MyMessageBox


            ' CONTRIBUTOR_ID is compared with _contributorId through a loose equality test on the
            ' cell's object value.
            If _isAdmin = 1 Or sDataGridContributingUsers.Item("CONTRIBUTOR_ID", e.RowIndex).Value = _contributorId Then
                ' username cannot change admin privileges for other usernames regardless of higher datalvl the higher datalvl can change their own priviliges 
                If _isAdmin <> 1 Then
                    sDataGridContributingUsers.Item("IS_ADMIN", e.RowIndex).ReadOnly = True
                    sDataGridContributingUsers.Item("IS_READER", e.RowIndex).ReadOnly = True
                    sDataGridContributingUsers.Item("IS_WRITER", e.RowIndex).ReadOnly = True
                    sDataGridContributingUsers.Item("IS_TESTER", e.RowIndex).ReadOnly = True
                    sDataGridContributingUsers.Item("IS_ACTIVE", e.RowIndex).ReadOnly = True

                Else
                    'all good
                    sDataGridContributingUsers.Rows(e.RowIndex).ReadOnly = False
                    txUserAdminErorMsg.Text = ""
                End If

            Else
                '''level = 1 can do anything
                '' owner can edit their own privileges

                sDataGridContributingUsers.Rows(e.RowIndex).ReadOnly = True
                txUserAdminErorMsg.Text = "You cannot edit other users without administrator privilege."
                txUserAdminErorMsg.Invalidate()
            End If
        End Using

    End Sub

    ' Runs one statement on the repository with the named values, then reloads both user grids.
    Private Sub ExecuteUserAdmin(ByVal sql As String, ByVal ParamArray values() As Object)
        Try
            Using conCentral = New OracleConnection(conConnectionString)
                conCentral.Open()
                Using cmd = New OracleCommand(sql, conCentral)
                    ' Named binding lets one parameter fill a name used twice, as PROJECT_ID and
                    ' CONTRIBUTOR_ID are in the insert issued by AddProjectContributor.
                    cmd.BindByName = True
                    For i As Integer = 0 To values.Length - 1 Step 2
                        ' No type is given, so each parameter's database type is inferred from the
                        ' .NET type of its value.
                        cmd.Parameters.Add(New OracleParameter With {.ParameterName = values(i), .Value = values(i + 1)})
                    Next
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            MsgBox("Failed saving user, with error:" & ex.Message, MsgBoxStyle.Critical)
        End Try
        ' The reload runs after a failure as well, so both grids always show the repository's
        ' current state.
        LoadProjectUsers()
    End Sub

    Private Sub AddProjectContributor(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btUserAdminAddNewProjContributor.Click
        If _isAdmin <> 1 Then
            ' Non-admins get a message. If the all-users grid has no current row, the click does
            ' nothing.
            MsgBox("You are not authorized to add project contributors. Please contact your repository administrator.", MsgBoxStyle.Information)
        ElseIf Not IsNothing(sDataGridUsers.CurrentRow) Then
            ' The rights start from the table defaults (active reader); a user already on the project is not added twice.
            ExecuteUserAdmin("INSERT INTO DBMAN_PROJECT_CONTRIBUTORS (PROJECT_CONTRIBUTOR_ID, PROJECT_ID, CONTRIBUTOR_ID) SELECT SEQ_DBMAN_PROJECT_CONTRIBUTORS.NEXTVAL, :PROJECT_ID, :CONTRIBUTOR_ID FROM DUAL " &
                "WHERE NOT EXISTS (SELECT 1 FROM DBMAN_PROJECT_CONTRIBUTORS WHERE PROJECT_ID = :PROJECT_ID AND CONTRIBUTOR_ID = :CONTRIBUTOR_ID)",
                "PROJECT_ID", Integer.Parse(CStr(cbDeployManagerProject.SelectedValue)), "CONTRIBUTOR_ID", sDataGridUsers.Item("CONTRIBUTOR_ID", sDataGridUsers.CurrentRow.Index).Value)
        End If
    End Sub

    Private Sub AddNewUser(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btUserAdminAddNew.Click
        If _isAdmin <> 1 Then
            MsgBox("You are not authorized to add users. Please contact your repository administrator.", MsgBoxStyle.Information)
            Exit Sub
        End If
        ' The tab has no box for the login, so it is asked for; initials and compare tool path as at registration.
        Dim login As String = InputBox("Login of the new user (DOMAIN\user):", "Add new user").Trim
        ' InputBox returns an empty string on Cancel, so cancelling, like a blank entry, adds
        ' nothing.
        If login = "" Then Exit Sub
        ExecuteUserAdmin("INSERT INTO DBMAN_CONTRIBUTORS (CONTRIBUTOR_ID, LOGIN, CONTRIBUTOR_INITIALS, IS_ACTIVE, DEFAULT_PROJECT_ID, WIN_MERGE_CMD_PATH) " &
            "VALUES (SEQ_DBMAN_CONTRIBUTORS.NEXTVAL, :LOGIN, SUBSTR(NVL(REGEXP_SUBSTR(:LOGIN, '[^\]+', 1, 2), :LOGIN), 1, 2), 1, 0, :WIN_MERGE_CMD_PATH)",
            "LOGIN", login, "WIN_MERGE_CMD_PATH", FileIO.SpecialDirectories.MyDocuments + "\DeployManager\WinMergePortable\App\WinMerge\WinMergeU.exe")
    End Sub


    Private Sub FilterLastThreeDays(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles filterLastUpd3.Click
        ' Sets the from-date to now minus three days, keeping the current time of day. Setting
        ' Checked switches on the date picker's optional value.
        filterLastUpdDateFrom.Value = System.DateTime.Now.AddDays(-3)
        filterLastUpdDateFrom.Checked = True
    End Sub

    Private Sub FilterLastSevenDays(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles filterLastUpd7.Click
        ' Sets the same from-date to seven days before now.
        filterLastUpdDateFrom.Value = System.DateTime.Now.AddDays(-7)
        filterLastUpdDateFrom.Checked = True
    End Sub

    Private Sub FilterLastFifteenDays(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles filterLastUpd15.Click
        ' Sets the same from-date to fifteen days before now.
        filterLastUpdDateFrom.Value = System.DateTime.Now.AddDays(-15)
        filterLastUpdDateFrom.Checked = True
    End Sub



    Private Sub ValidateLicenseKey(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonValidate.Click
        ' The typed key is uppercased and its dashes are removed before it is compared.
        Dim myKey As String = TextBoxKey.Text.ToUpper
        ' The first four characters of the uppercased client name are dropped before encoding, so
        ' a name shorter than four characters throws here.
        Dim clName As String = EncryptToHex(TextBoxClientName.Text.ToUpper.Substring(4))
        ' For example, a 48-character hex string loses 16 characters and keeps its first 32. A
        ' result shorter than 32 characters makes Remove throw.
        clName = clName.Remove(32, clName.Length - 32) ''''keep only the first 32 characters

        myKey = myKey.Replace("-", "")
        ' On a match, the name and key are saved, the three work tabs are enabled, the license
        ' panel is locked, and CheckLicense and a project reload follow.
        If clName = myKey Then
            TextBlockStatus.Text = ""
            SaveLicenseRegistry(TextBoxClientName.Text.ToUpper.Substring(4), myKey)
            TabDeploy.Enabled = True
            TabEnvironments.Enabled = True
            TabAppUsers.Enabled = True
            panelLicense.Enabled = False
            CheckLicense()
            MsgBox("Registration is valid!", MsgBoxStyle.Exclamation, Me.Text)
            RefreshProject(Me, New EventArgs())
        Else
            MsgBox("The key appears to be incorrect!", MsgBoxStyle.Exclamation, Me.Text)
        End If


    End Sub

    Private Sub OpenYoutubeLink(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles aboutYoutubeLink.LinkClicked
        ' The link's target is kept in its Tag, and the shell opens it with the default handler.
        Process.Start(aboutYoutubeLink.Tag)
    End Sub

    Public Sub OpenContactForm(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles txContactUsForm.LinkClicked
        Dim contactForm As DeployManagerContactAuthor = New DeployManagerContactAuthor()
        ' The body ends with a block that holds the app name and version, the current subject
        ' index and an encrypted contact id. The id joins the client name without its first four
        ' characters, the repository id, the OS name, license data item 1 or "-", the contact
        ' reference and both schema names, separated by "||".
        Dim body As String = vbCrLf & vbCrLf & "********************* PLEASE INCLUDE THIS INFO ************************" & vbCrLf & _appName & "," & _appVersion & vbCrLf &
            "Subject: " & contactForm.cbSubject.SelectedIndex.ToString() & vbCrLf &
            "Contact id: " & _encryptor.encrypt(TextBoxClientName.Text.Substring(4) & "||" & Global.Deployment.SettingsAccess.Settings.envRepoID.ToString & "||" & My.Computer.Info.OSFullName & "||" & IIf(_licenseData.Count() > 0, _licenseData(1), "-") & "||" & _contactReference & "||" & _targetSchemaName & "||" & _sourceSchemaName) &
            vbCrLf & "****************************************** "
        contactForm.tbMailBody.Text = body
        ' The subject is chosen in the dialog; its index in the body follows the choice.
        AddHandler contactForm.cbSubject.SelectedIndexChanged, Sub() contactForm.tbMailBody.Text = System.Text.RegularExpressions.Regex.Replace(contactForm.tbMailBody.Text, "Subject: \d+(?=\r?\nContact id: )", "Subject: " & contactForm.cbSubject.SelectedIndex.ToString())
        contactForm.ShowDialog()
    End Sub

    Private Sub StartStepsRecorder(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles txStepsRecorder.LinkClicked
        ' Starts psr.exe, which is found through the system search path.
        Process.Start("psr.exe")
    End Sub

    Private Sub OpenWinmergeLink(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles aboutWinmergeLink.LinkClicked
        ' Works like the other about link, using its own Tag as the target.
        Process.Start(aboutWinmergeLink.Tag)
    End Sub

    ''' <summary>
    ''' The body is empty; check changes are persisted in SaveObjectInclusion, which handles
    ''' ItemCheck.
    ''' </summary>
    Private Sub OnObjectsListItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles lvList.ItemChecked
    End Sub

    Private Shared Sub ExpandList(ByVal list As ListView)
        ' Allows 20 pixels for the header plus 15 per item and one spare row. For example, 10
        ' items give 20 + 15 × 11 = 185.
        list.Height = 20 + 15 * (list.Items.Count + 1)
        ' The header text doubles as the expanded/collapsed state that ToggleListExpansion reads.
        list.Columns(0).Text = "Click to Hide"
        list.Refresh()
    End Sub

    Private Shared Sub CollapseList(ByVal list As ListView)
        ' A height of 20 leaves only the header visible.
        list.Height = 20 'minval
        list.Columns(0).Text = "Click to Filter"
        list.Refresh()
    End Sub

    Private Sub ToggleListExpansion(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvList.ColumnClick
        ' Any header text other than "Click to Hide" counts as collapsed, so the first click
        ' expands the list.
        If lvList.Columns(0).Text = "Click to Hide" Then
            CollapseList(lvList)
        Else
            'resize
            ExpandList(lvList)
        End If
    End Sub

    Private Sub SaveObjectInclusion(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lvList.ItemCheck
        ' While the comparison worker runs, the check still changes on screen but is not saved.
        If loadRunWorkerObjectsComparison.IsBusy Then
            Exit Sub
        Else
            ' _objectTypesIncluded is indexed by list position, so it must have the same length and order
            ' as lvList.Items. Flags are stored as the strings "True" or "False".
            _objectTypesIncluded(e.Index) = CStr(Not lvList.Items(e.Index).Checked)
            ' The whole list is written and saved on each change, so the stored configuration
            ' always matches the checkboxes.
            _configStore.SetList("DDL_OBJECTS_INCLUDED", _objectTypesIncluded.ToArray)
            _configStore.UpdateConfig()
        End If
    End Sub

    Private Sub RunObjectsComparison(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imDDLObjectRefresh.Click
        ' A BackgroundWorker throws if RunWorkerAsync is called while it is busy, so clicks during
        ' a running comparison are ignored.
        If Not Me.loadRunWorkerObjectsComparison.IsBusy Then
            Me.loadRunWorkerObjectsComparison.RunWorkerAsync()
        End If
    End Sub

End Class
