' Handles double-clicks in the scripts grid of the main form. Depending on the cell, a
' double-click opens the item editor, opens an associated file or link, or deploys the item's
' scripts to the DEV, TEST or PROD environment that the column names. Deployment reads the
' project's active environment rows from the repository and builds a target connection string from
' them. It then shows each script beside the object's current source in an external compare tool
' and runs the script statement by statement. Both the manual and the automatic deploy paths copy
' scripts into the project folder and then call a repository stored procedure to record the
' deployment. A separate handler keeps the target connection fields in step with the chosen
' environment, guarded by a flag that is set while the environment list is filled.
Imports System.ComponentModel
Imports Oracle.ManagedDataAccess.Client
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only users flagged as writer or admin get past the first check. Header cells, where the row
    ''' or column index is -1, are ignored. The column's DataPropertyName, not its header text,
    ''' picks the action.
    ''' </summary>
    Private Sub HandleScriptCellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles DataGridViewScripts.CellMouseDoubleClick
        'only super user 
        If _isWriter = 1 Or _isAdmin = 1 Then
            'Deploy
            Dim conDbDeploy As New Oracle.ManagedDataAccess.Client.OracleConnection()
            ' Holds the environment query text first and is later reused for the target connection
            ' string built from the environment rows.
            Dim deployEnvironmentSelect As String
            Dim schemaName, environmentUser As String
            Dim databaseObjectWithoutSchema As String
            ' Holds the file paths or link taken from a grid cell, one entry per line of the cell
            ' text.
            Dim values As String()
            Dim columnIndex As Integer
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
                Dim row As DataGridViewRow = Me.DataGridViewScripts.Rows(e.RowIndex)
                Dim col As String = DataGridViewScripts.Columns(e.ColumnIndex).DataPropertyName
                Dim deployEnvironmentName As String
                Dim deployEnvironmentType As Integer = 0
                ' Maps the clicked column to an environment type. The three deploy-date columns
                ' give 1 (DEV), 2 (TEST) and 3 (PROD). The script and link columns give 0, which
                ' opens the cell content. Any other column gives -1, which edits the item. For
                ' example, DATE_DEPLOY_TEST sets type 2 and name TEST, and the type then goes both
                ' into the environment query and into the revision update.
                Select Case col
                    Case "DATE_DEPLOY_DEV"
                        deployEnvironmentType = 1
                        deployEnvironmentName = "DEV"
                    Case "DATE_DEPLOY_TEST"
                        deployEnvironmentType = 2
                        deployEnvironmentName = "TEST"
                    Case "DATE_DEPLOY_PROD"
                        deployEnvironmentType = 3
                        deployEnvironmentName = "PROD"
                    Case "ASSOCIATED_SCRIPTS"
                        deployEnvironmentType = 0
                    Case "LINK"
                        deployEnvironmentType = 0
                    Case Else
                        deployEnvironmentType = -1
                End Select

                If deployEnvironmentType = -1 Then
                    ' Column 0 holds the work id. LoadScriptDetails fills the shared edit form
                    ' before it is shown modally.
                    Call LoadScriptDetails(DataGridViewScripts(0, e.RowIndex).Value, Integer.Parse(cbDeployManagerProject.SelectedValue), e.RowIndex)
                    _scriptWorkForm.ShowDialog()
                ElseIf deployEnvironmentType = 0 Then
                    Try
                        ' Only the first line of the cell is opened. A DBNull or empty cell throws
                        ' here or at Start and ends in the information message below.
                        values = DataGridViewScripts(e.ColumnIndex, e.RowIndex).Value.Split(New String() {System.Environment.NewLine}, StringSplitOptions.None)
                        'use this code instead of Process.Start to avoid problems when default "open file" program on returns an error when opening SVN files.
                        Dim openFile As Process = New Process()
                        Dim openFileInfo As ProcessStartInfo = New ProcessStartInfo(values(0).Replace(Environment.NewLine, ""))
                        ' With shell execute on, Windows picks the handler, so a URL opens in the
                        ' browser and a file opens in its associated program.
                        openFileInfo.UseShellExecute = True
                        openFileInfo.WindowStyle = ProcessWindowStyle.Normal
                        openFile.StartInfo = openFileInfo
                        openFile.Start()
                    Catch ex As Exception
                        MsgBox("No data to read. When not empty, link or file can be opened. ", MsgBoxStyle.Information, Me.Text)
                    End Try
                Else
                    Dim answer As Integer
                    ' Yes runs the automatic deploy. No records a manual deploy once the user
                    ' confirms. Cancel returns without touching the repository.
                    answer = MessageBox.Show("Try to deploy this script to " & deployEnvironmentName & " automatically ? " & vbNewLine &
                                                   "Use with caution if deploying a DML script. " & vbNewLine & vbNewLine &
                                                   "If pressed No, you will have to deploy the script manually.", "Deploy options",
                                                   MessageBoxButtons.YesNoCancel)
                    If answer = DialogResult.Cancel Then
                        Return
                    ElseIf answer = DialogResult.No Then
                        'No
                        Dim manualDeployAnswer As Integer
                        ' Cancel here also returns before the revision number is updated.
                        manualDeployAnswer = MessageBox.Show("Deploy target script manually, return to this window and press OK", "caption", MessageBoxButtons.OKCancel)
                        If manualDeployAnswer = DialogResult.Cancel Then
                            MessageBox.Show("Execution aborted!")
                            Return
                        End If
                        Dim columnObject
                        ' Finds the ASSOCIATED_SCRIPTS column by data property name, so its
                        ' position in the grid does not matter. A DBNull cell becomes a single
                        ' empty path.
                        For Each columnObject In DataGridViewScripts.Columns
                            If columnObject.DataPropertyName = "ASSOCIATED_SCRIPTS" Then
                                columnIndex = DataGridViewScripts.Columns.IndexOf(columnObject)
                                If IsDBNull(DataGridViewScripts(columnIndex, e.RowIndex).Value) Then
                                    ReDim values(0)
                                    values(0) = ""
                                Else
                                    values = DataGridViewScripts(columnIndex, e.RowIndex).Value.Split(New String() {System.Environment.NewLine}, StringSplitOptions.None)
                                End If
                                Exit For
                            End If
                        Next
                        For scriptCount As Integer = 0 To values.Length - 1
                            Try
                                ' Entries of five characters or fewer, such as the empty piece
                                ' after a trailing line break, are skipped. Each copy overwrites a
                                ' file of the same name in the project folder, and a failure on
                                ' one file is reported while the loop goes on.
                                If values(scriptCount).Length > 5 Then
                                    My.Computer.FileSystem.CopyFile(values(scriptCount).Replace(Environment.NewLine, ""),
                                                                        Me._projectFileRepo & "\" & Path.GetFileName(values(scriptCount).Replace(Environment.NewLine, "")), True)
                                    ' The shell popup closes itself after two seconds.
                                    CreateObject("WScript.Shell").Popup("Successfully copied to " & Me._projectFileRepo, 2, "Script archiving")
                                End If
                            Catch ex As Exception
                                MsgBox("File not copied to project folder due to error: " & ex.Message, MsgBoxStyle.Critical, Me.Text)
                            End Try
                        Next
                    Else
                        'Yes
                        deployEnvironmentSelect = "select ENVIRONMENT_ID, ENVIRONMENT_CONNECTION_STRING, ENVIRONMENT_USER, ENVIRONMENT_PASSWORD,SCHEMA_NAME " &
                            "from DBMAN_ENVIRONMENTS o WHERE o.PROJECT_ID = :PROJECT_ID AND o.IS_ACTIVE = 1 and ENVIRONMENT_TYPE = :ENVIRONMENT_TYPE order by 1"

                        ' Reads the active environments of the clicked type for the selected
                        ' project. BindByName makes the two parameters bind by name rather than by
                        ' position.
                        Using repositoryConnection As New OracleConnection()
                            repositoryConnection.ConnectionString = Me.conConnectionString
                            repositoryConnection.Open()
                            Dim environmentCommand As OracleCommand

                            environmentCommand = New OracleCommand()
                            environmentCommand.BindByName = True
                            environmentCommand.Connection = repositoryConnection
                            environmentCommand.CommandText = deployEnvironmentSelect
                            environmentCommand.CommandType = CommandType.Text
                            environmentCommand.Parameters.Add(":PROJECT_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                            environmentCommand.Parameters(":PROJECT_ID").Value = Integer.Parse(cbDeployManagerProject.SelectedValue)
                            environmentCommand.Parameters.Add(":ENVIRONMENT_TYPE", OracleDbType.Int16).Direction = ParameterDirection.Input
                            environmentCommand.Parameters(":ENVIRONMENT_TYPE").Value = deployEnvironmentType

                            Dim adapter As OracleDataAdapter = New OracleDataAdapter(environmentCommand)
                            _deployEnvironmentDataSet = New DataSet
                            adapter.Fill(_deployEnvironmentDataSet)
                            _dataTable = _deployEnvironmentDataSet.Tables(0)
                            repositoryConnection.Close()
                        End Using 'get environment for schema/user selection

                        ' Each row overwrites the connection string, schema and user. If several
                        ' active environments match, the last row in ENVIRONMENT_ID order is the
                        ' one used.
                        For Each drow In _dataTable.Rows
                            deployEnvironmentSelect = drow.Item("ENVIRONMENT_CONNECTION_STRING") + ";User ID=" + drow.Item("ENVIRONMENT_USER") +
                                ";Password=" + _encryptor.decrypt(drow.Item("ENVIRONMENT_PASSWORD")) + ";"
                            '1. Find selected column index for DB OBJECT NAME, USER, PASSWORD.
                            schemaName = drow.Item("SCHEMA_NAME")
                            environmentUser = drow.Item("ENVIRONMENT_USER")
                        Next
                        conDbDeploy.ConnectionString = deployEnvironmentSelect

                        ' Reads the script paths and the related database object name of the
                        ' clicked row, again finding both columns by data property name. A null
                        ' cell leaves its variable unchanged.
                        For Each columnObject In DataGridViewScripts.Columns
                            If (columnObject.DataPropertyName = "ASSOCIATED_SCRIPTS" AndAlso Not IsDBNull(DataGridViewScripts(DataGridViewScripts.Columns.IndexOf(columnObject), e.RowIndex).Value)) Then
                                columnIndex = DataGridViewScripts.Columns.IndexOf(columnObject)
                                If IsDBNull(DataGridViewScripts(columnIndex, e.RowIndex).Value) Then
                                    ReDim values(0)
                                    values(0) = ""
                                Else
                                    values = DataGridViewScripts(columnIndex, e.RowIndex).Value.Split(New String() {System.Environment.NewLine}, StringSplitOptions.None)
                                End If
                            ElseIf columnObject.DataPropertyName = "RELATED_DB_OBJECT" AndAlso Not IsDBNull(DataGridViewScripts(DataGridViewScripts.Columns.IndexOf(columnObject), e.RowIndex).Value) Then
                                databaseObjectWithoutSchema = DataGridViewScripts(DataGridViewScripts.Columns.IndexOf(columnObject), e.RowIndex).Value
                            End If
                        Next

                        ' A DBNull cell converts to an empty string here, which skips the deploy
                        ' loop, but the revision update below still runs.
                        If DataGridViewScripts("ASSOCIATED_SCRIPTS", e.RowIndex).Value.ToString.Length = 0 Then
                        Else
                            'open file diff, start deploy when closed.
                            'Deploy script
                            Dim filestring As String
                            ' Handles each script in turn. The target's current object source is
                            ' fetched and written to a temp file, the compare tool shows it beside
                            ' the script, and the user must confirm before anything runs.
                            For fileCount As Integer = 0 To values.Length - 1
                                filestring = File.ReadAllText(values(fileCount).Replace(Environment.NewLine, ""), Encoding.UTF8)
                                _dataTable = DeployManagerService.fnGetObjectSourceTextFromDB(deployEnvironmentSelect, Nothing, databaseObjectWithoutSchema, schemaName)
                                ' The temp file name is fixed, so each script's comparison
                                ' overwrites the previous one.
                                _sourceScriptFile = String.Concat(sDataProjectContributorFileRepo, "\TMP_CURRENT_OBJECT_CODE.sql")
                                DeployManagerService.fnFormatSQLOrWriteToFile(_dataTable, _sourceScriptFile)
                                System.Diagnostics.Process.Start(Me._compareToolPath, """" & _sourceScriptFile & """ """ & values(fileCount).Replace(Environment.NewLine, "") & """ /s /e /x /wl /maximize ")
                                ' The two-second pause gives the compare tool time to appear
                                ' before the confirmation box.
                                Thread.Sleep(2000)
                                answer = MessageBox.Show("Compare deployment script with existing target object And press OK when you're done.", "Compare and continue", MessageBoxButtons.OKCancel)
                                ' Cancel returns at once. Scripts deployed in earlier passes stay
                                ' deployed, and the revision number is not updated.
                                If answer = DialogResult.Cancel Then
                                    Return
                                End If
                                ' The target connection is opened and closed once per script file.
                                conDbDeploy.Open()
                                Dim cmdDBApply = New OracleCommand
                                cmdDBApply.Connection = conDbDeploy
                                cmdDBApply.CommandType = CommandType.Text
                                ' String.Compare returns zero for equal names, which converts to
                                ' False, so the schema switch runs only when the login user
                                ' differs from the target schema. For example, user DEPLOYER with
                                ' schema APP triggers the switch. The comparison is
                                ' case-sensitive. dbms_assert.simple_sql_name checks that the
                                ' bound value is a plain SQL name before it is joined into the
                                ' ALTER SESSION text.
                                If String.Compare(environmentUser, schemaName) Then
                                    cmdDBApply.CommandText = "begin execute immediate 'ALTER SESSION SET CURRENT_SCHEMA = ' || sys.dbms_assert.simple_sql_name(:schema_name); end;"
                                    cmdDBApply.Parameters.Add("schema_name", OracleDbType.Varchar2).Value = schemaName
                                    Try
                                        cmdDBApply.ExecuteNonQuery()
                                    Catch ex As Exception
                                        ' A failed switch is only shown, and the statements then
                                        ' run under the login user's default schema.
                                        MsgBox(ex.Message, MsgBoxStyle.SystemModal, Nothing)
                                    End Try
                                End If
                                ' Splits the script on a line holding only "/", whether the line
                                ' ends in LF or CRLF, so each PL/SQL block or statement runs on
                                ' its own. For example "CREATE ... END;\r\n/\r\nGRANT
                                ' ...\r\n/\r\n" gives two statements and a trailing empty piece.
                                Dim statements() As String = System.Text.RegularExpressions.Regex.Split(File.ReadAllText(values(fileCount).Replace(Environment.NewLine, ""), Encoding.UTF8), "" & vbLf & "/" & vbLf & "|" & vbCrLf & "/" & vbCrLf)
                                For queryCount As Integer = 0 To statements.Length - 1
                                    ' Pieces with no word character, such as the empty tail after
                                    ' the last slash, are not executed.
                                    If Regex.Match(statements(queryCount), "\w").Success Then
                                        cmdDBApply.Parameters.Clear()
                                        cmdDBApply.Parameters.Add("x", OracleDbType.Clob).Value = " "
                                        cmdDBApply.CommandText = "begin execute immediate :x; END;"
                                        ' Each statement is bound as a CLOB and run through
                                        ' execute immediate. Leftover slash lines and all carriage
                                        ' returns are removed first, so CRLF files reach the
                                        ' database with LF line ends.
                                        cmdDBApply.Parameters("x").Value = statements(queryCount).Replace("" & vbLf & "/" & vbLf, "").Replace("" & Environment.NewLine & "/" & Environment.NewLine, "").Replace(Chr(13), "")
                                        Try
                                            cmdDBApply.ExecuteNonQuery()
                                        Catch ex As Exception
                                            ' A failing statement is shown with its text, and the
                                            ' loop moves on to the next one.
                                            MsgBox("Query not executed!" & vbNewLine & statements(queryCount).Replace(Chr(13), ""), MsgBoxStyle.SystemModal, Nothing)
                                        End Try
                                    End If
                                    ' Runs after every piece of the split script, including pieces
                                    ' skipped as empty, whenever the related object name is longer
                                    ' than two characters.
                                    If Len(databaseObjectWithoutSchema) > 2 Then
                                        Me.RecompileInvalidObjects(conDbDeploy, schemaName, databaseObjectWithoutSchema)
                                    End If
                                Next
                                conDbDeploy.Close()
                                'Copy all files to project folder
                                Try
                                    ' After the script has run, it is copied into the project
                                    ' folder, replacing any file of the same name.
                                    My.Computer.FileSystem.CopyFile(values(fileCount).Replace(Environment.NewLine, ""),
                                                                                   Me._projectFileRepo & "\" & Path.GetFileName(values(fileCount).Replace(Environment.NewLine, "")), True)
                                    CreateObject("WScript.Shell").Popup("Successfully copied to " & Me._projectFileRepo, 2, "Script archiving")
                                Catch ex As Exception
                                    MsgBox("File not copied to project folder due to error: " & ex.Message, MsgBoxStyle.Critical, Me.Text)
                                End Try
                            Next
                        End If
                        _targetConnection.Close()
                    End If
                    'Update database revision number
                    Using con As New OracleConnection
                        ' Records the deployment for the clicked work id and environment type
                        ' through DBMAN_UPDATE_REVISION_NUMBER, on its own repository connection,
                        ' for both the manual and the automatic path. BindByName is not set on
                        ' this command, so the order in which the three parameters are added
                        ' matters.
                        con.ConnectionString = conConnectionString
                        con.Open()
                        ' _repositoryCommand is a form field, so this replaces whatever command it
                        ' held before.
                        _repositoryCommand = con.CreateCommand
                        _repositoryCommand.Parameters.Add("P_PROJECT_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                        _repositoryCommand.Parameters("P_PROJECT_ID").Value = Integer.Parse(cbDeployManagerProject.SelectedValue)
                        _repositoryCommand.Parameters.Add("P_WORK_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                        _repositoryCommand.Parameters("P_WORK_ID").Value = DataGridViewScripts(0, e.RowIndex).Value
                        _repositoryCommand.Parameters.Add("P_ENVIRONMENT_TYPE_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                        _repositoryCommand.Parameters("P_ENVIRONMENT_TYPE_ID").Value = deployEnvironmentType
                        _repositoryCommand.CommandText = "DBMAN_UPDATE_REVISION_NUMBER"
                        _repositoryCommand.CommandType = CommandType.StoredProcedure
                        _repositoryCommand.ExecuteNonQuery()
                        con.Close()
                    End Using 'deploy status - revision number
                    Call fnDataGridWorklist_Refresh()
                End If
            End If
        Else
            MsgBox("You are not authorized to perform deploy actions. Please contact your repository administrator.", MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Fills the shared _scriptWorkForm for one grid row before it is shown. Work id 0 prepares a
    ''' new item with the current contributor, zero completion and the selected module's database
    ''' object. Any other id copies the row's columns into the form. The associated-scripts list is
    ''' cleared first in both cases, so entries from an earlier row never remain.
    ''' </summary>
    Private Sub LoadScriptDetails(iDeployScriptWorkId As Integer, iProjectId As Integer, iRowIndex As Integer)
        _scriptWorkForm.txtDeployScriptProjectID.Text = iProjectId
        _scriptWorkForm.DeployScriptAssociatedCheckedList.Items.Clear()
        If iDeployScriptWorkId = 0 Then
            _scriptWorkForm.txtDeployScriptWorkID.Text = 0
            _scriptWorkForm.scriptWorkPercOfCompletion.Value = 0
            _scriptWorkForm.cbScriptWorkContributor.SelectedValue = CDec(_contributorId)
            ' The last-change date is set to now, formatted with the form's date and time formats
            ' under the invariant culture.
            _scriptWorkForm.txScriptWorkLastChangeDate.Text = Date.Now.ToString(_dateFormat & " " & _timeFormat, CultureInfo.InvariantCulture)
            _scriptWorkForm.btScriptWorkRemoveSelected.Visible = False
            _scriptWorkForm.scriptWorkLink.Tag = DBNull.Value
            _scriptWorkForm.tbScriptWorkDescription.Text = ""
            ' Expects a module to be selected in the form. The matching module row supplies
            ' DB_OBJECT_NAME, and a DBNull value clears the field.
            For Each moduleRow As DataRow In sDataProjectModules.Rows
                If moduleRow("PROJECT_MODULE_ID") = Integer.Parse(_scriptWorkForm.cbScriptWorkProjectModule.SelectedValue.ToString) Then
                    If IsDBNull(moduleRow("DB_OBJECT_NAME")) Then
                        _scriptWorkForm.txScriptWorkDBPackageProcedure.Text = Nothing
                    Else
                        _scriptWorkForm.txScriptWorkDBPackageProcedure.Text = moduleRow("DB_OBJECT_NAME")
                    End If
                End If
            Next
        Else
            '1. Fill revision data in ScriptWork form
            _scriptWorkForm.cbScriptWorkContributor.SelectedValue = CDec(Me.DataGridViewScripts("CONTRIBUTOR_ID", iRowIndex).Value)
            _scriptWorkForm.txtDeployScriptWorkID.Text = Me.DataGridViewScripts("WORK_ID", iRowIndex).Value
            _scriptWorkForm.cbScriptWorkWorkType.SelectedValue = CDec(Me.DataGridViewScripts("WORK_TYPE_ID", iRowIndex).Value)
            _scriptWorkForm.cbScriptWorkProjectModule.SelectedValue = CDec(Me.DataGridViewScripts("PROJECT_MODULE_ID", iRowIndex).Value)
            ' PERCENT_COMPLETE is stored as a fraction, so 0.75 shows as 75.
            _scriptWorkForm.scriptWorkPercOfCompletion.Value = Me.DataGridViewScripts("PERCENT_COMPLETE", iRowIndex).Value * 100
            _scriptWorkForm.tbScriptWorkDescription.Text = Me.DataGridViewScripts("DESCRIPTION", iRowIndex).Value
            ' An item without a priority shows the lowest one, whose colour it has in the grid.
            _scriptWorkForm.scriptWorkPriority.Value = If(IsDBNull(Me.DataGridViewScripts("PRIORITY", iRowIndex).Value), _scriptWorkForm.scriptWorkPriority.Maximum, Me.DataGridViewScripts("PRIORITY", iRowIndex).Value)
            ' The link is kept in the control's Tag, DBNull included, rather than shown as text.
            _scriptWorkForm.scriptWorkLink.Tag = Me.DataGridViewScripts("LINK", iRowIndex).Value
            _scriptWorkForm.txScriptWorkLastChangeDate.Text = Date.Now.ToString(_dateFormat & " " & _timeFormat, CultureInfo.InvariantCulture)
            If IsDBNull(Me.DataGridViewScripts("RELATED_DB_OBJECT", iRowIndex).Value) Then
                _scriptWorkForm.txScriptWorkDBPackageProcedure.Text = ""
            Else
                _scriptWorkForm.txScriptWorkDBPackageProcedure.Text = Me.DataGridViewScripts("RELATED_DB_OBJECT", iRowIndex).Value
            End If
            Dim oSvnFileList As String()
            Try
                ' Each line of the script cell becomes an unchecked list entry. A DBNull cell
                ' throws on Split, and the list is left empty.
                oSvnFileList = Me.DataGridViewScripts("ASSOCIATED_SCRIPTS", iRowIndex).Value.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
                For svnBrowseCount As Integer = 0 To oSvnFileList.Length - 1
                    _scriptWorkForm.DeployScriptAssociatedCheckedList.Items.Add(oSvnFileList(svnBrowseCount).Replace(Environment.NewLine, ""), False)
                Next
            Catch ex As Exception
            End Try
        End If
        ' Forces the list to repaint with its new contents.
        _scriptWorkForm.DeployScriptAssociatedCheckedList.Invalidate()
    End Sub

    ''' <summary>
    ''' Rebuilds the target connection string, schema and user when another environment is picked.
    ''' The handler returns at once while _fillingTargetEnvironments is set, so selection events
    ''' raised while the list is being filled do not read a half-loaded table.
    ''' </summary>
    Private Sub OnTargetEnvironmentChanged(sender As Object, e As EventArgs) Handles cbDeployManagerTargetDatabaseEnvironment.SelectedIndexChanged
        If _fillingTargetEnvironments = True Then
            Return
        End If
        Try
            ' Matches the selected value against ENVIRONMENT_ID. If nothing matches, the previous
            ' target values stay and are copied again below.
            For Each drow In _targetEnvironmentsTable.Rows
                If cbDeployManagerTargetDatabaseEnvironment.SelectedValue = drow.Item("ENVIRONMENT_ID") Then
                    _targetEnvironmentConnectionString = drow.Item("ENVIRONMENT_CONNECTION_STRING") + ";User ID=" + drow.Item("ENVIRONMENT_USER") +
                        ";Password=" + _encryptor.decrypt(drow.Item("ENVIRONMENT_PASSWORD")) + ";"
                    _targetSchemaName = drow.Item("SCHEMA_NAME")
                    _targetEnvironmentUser = drow.Item("ENVIRONMENT_USER")
                End If
            Next
            ' Both connection-string fields are given the same value, so they describe one
            ' environment.
            conTargetConnectionString = _targetEnvironmentConnectionString
        Catch ex As Exception
            MsgBox("Error while switching target environment." & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub
End Class
