Imports Oracle.ManagedDataAccess.Client
Imports System.ComponentModel
Imports System.Threading


Partial Public Class Form1
    Inherits Form


    ' One window per checked object; type nodes are skipped.
    Private Sub RunDependencyAnalysis(sender As Object, e As EventArgs) Handles btDependencyManagerDatabase.Click
        For Each node As TreeNode In GetCheckedNodes(TreeViewDatabase)
            If Not IsNothing(node.Parent) Then DependencyAnalysis(_sourceSchemaName, node.Parent.Text, node.Text)
        Next
    End Sub

    'Connect to database and run dependency analysis.
    Private Sub DependencyAnalysis(Optional ownerToSearch As String = "", Optional objectTypeToSearch As String = "", Optional objectNameToSearch As String = "")
        Dim dependencyForm As New DeployManagerDependencyAnalysis
        dependencyForm.Show()
        dependencyForm.TextArea.ClearAll()
        dependencyForm.TextArea.AppendText("--Fetching dependencies for " & objectTypeToSearch & " " & ownerToSearch & "." & objectNameToSearch & vbNewLine & "--Please wait")

        'combinedResults will hold the harmonized dataset obtained from both the source and target environments.
        Dim combinedResults As New DataSet()

        'Will hold temporary results from an active commend.
        Using sourceResults As New DataSet

            'Query the database to get all dependant objects in the Source environment.
            For Each row In _environmentTable.Rows

                If cbDeployManagerSourceDatabaseEnvironment.SelectedValue = row("ENVIRONMENT_ID") Then

                    Using connection As New OracleConnection()
                        connection.ConnectionString = row("ENVIRONMENT_CONNECTION_STRING") + ";User ID=" + row("ENVIRONMENT_USER") + ";Password=" + _encryptor.decrypt(row("ENVIRONMENT_PASSWORD")) + ";"


                        Using dbCommand = New OracleCommand
                            dbCommand.Connection = connection
                            ' Binding by name is required because the parameters are added in a
                            ' different order than they appear in the SQL; positional binding
                            ' would mix up OWNER, OBJECT_NAME and OBJECT_TYPE.
                            dbCommand.BindByName = True
                            dbCommand.CommandType = CommandType.Text
                            ' SOURCE 1 marks source rows and 2 marks target rows; the comparison
                            ' grid uses this value to pick the status column. ALL_DEPENDENCIES has
                            ' no status, so source rows get the constant 'OK'.
                            dbCommand.CommandText = ("select 1 as SOURCE," & vbNewLine &
                                                        ":ENVIRONMENT_TYPE as ENVIRONMENT_TYPE, d.REFERENCED_OWNER as OWNER, d.REFERENCED_NAME || case when d.REFERENCED_LINK_NAME is not null then '@'||d.REFERENCED_LINK_NAME else '' end as NAME, d.REFERENCED_TYPE as TYPE ,'OK' as STATUS" & vbNewLine &
                                                        "from" & vbNewLine &
                                                        "ALL_DEPENDENCIES d" & vbNewLine &
                                                        "WHERE " & vbNewLine &
                                                        vbTab & "d.OWNER = :OWNER" & vbNewLine &
                                                        vbTab & "AND REFERENCED_OWNER NOT IN ('SYS','PUBLIC')" & vbNewLine &
                                                        vbTab & "AND d.NAME = :OBJECT_NAME" & vbNewLine &
                                                        vbTab & "AND d.TYPE like :OBJECT_TYPE" & vbNewLine)


                            dbCommand.Parameters.Add("ENVIRONMENT_TYPE", OracleDbType.Int16).Value = row("ENVIRONMENT_TYPE")
                            ' A LIKE prefix match. For example, "PACKAGE%" matches both PACKAGE
                            ' and PACKAGE BODY, and an empty type matches every type.
                            dbCommand.Parameters.Add("OBJECT_TYPE", OracleDbType.Varchar2).Value = objectTypeToSearch & "%"
                            dbCommand.Parameters.Add("OBJECT_NAME", OracleDbType.Varchar2).Value = objectNameToSearch
                            dbCommand.Parameters.Add("OWNER", OracleDbType.Varchar2, 30).Value = ownerToSearch
                            ' The connection is never opened explicitly; Fill opens a closed
                            ' connection and closes it again afterwards.
                            Using dbAdapter = New OracleDataAdapter(dbCommand)
                                Try
                                    dbAdapter.Fill(sourceResults) ' getting all results .NET 4.5 and above.
                                    'And put it in main data set
                                    combinedResults = sourceResults.Copy

                                    dependencyForm.TextArea.AppendText(".......")
                                Catch ex As Exception
                                    ' The message shows the connection string only up to the
                                    ' character before "Password", or up to the first ';' if there
                                    ' is none. For example, "Data Source=db;User ID=u;Password=p;"
                                    ' is shown as "Data Source=db;User ID=u".
                                    MsgBox("Error executing query on: " & connection.ConnectionString.Substring(0, IIf(connection.ConnectionString.IndexOf("Password") = -1, connection.ConnectionString.IndexOf(";") + 1, connection.ConnectionString.IndexOf("Password")) - 1) & "..." & vbNewLine & ex.Message, MsgBoxStyle.Critical)
                                    ' Leaving here keeps the dependency form open with its "Please
                                    ' wait" text, because the final text is written only at the
                                    ' end.
                                    Exit Sub
                                End Try
                            End Using
                        End Using
                        connection.Close()
                    End Using
                End If

            Next row

            'Query the database to get all dependant objects in the Target environment, add them into the data set from previous step.
            For Each row In _environmentTable.Rows
                If cbDeployManagerTargetDatabaseEnvironment.SelectedValue = row("ENVIRONMENT_ID") Then

                    Using connection As New OracleConnection()
                        connection.ConnectionString = row("ENVIRONMENT_CONNECTION_STRING") + ";User ID=" + row("ENVIRONMENT_USER") + ";Password=" + _encryptor.decrypt(row("ENVIRONMENT_PASSWORD")) + ";"

                        ' This iterates only the source result, so each source dependency causes
                        ' one separate query on the target.
                        For Each rowToCheckOnTarget As DataRow In sourceResults.Tables(0).Rows

                            Using dbCommand = New OracleCommand
                                dbCommand.Connection = connection
                                dbCommand.BindByName = True
                                dbCommand.CommandType = CommandType.Text
                                dbCommand.CommandText = ("Select 2 as SOURCE, " & vbNewLine &
                                                            ":ENVIRONMENT_TYPE as ENVIRONMENT_TYPE, OWNER as OWNER, OBJECT_NAME as NAME, OBJECT_TYPE as TYPE,STATUS from all_objects o WHERE o.OWNER = :OWNER AND OBJECT_TYPE = :OBJECT_TYPE and OBJECT_NAME = :OBJECT_NAME")
                                dbCommand.Parameters.Add("ENVIRONMENT_TYPE", OracleDbType.Int16).Value = row("ENVIRONMENT_TYPE")
                                dbCommand.Parameters.Add("OBJECT_TYPE", OracleDbType.Varchar2).Value = rowToCheckOnTarget("TYPE")
                                dbCommand.Parameters.Add("OBJECT_NAME", OracleDbType.Varchar2).Value = rowToCheckOnTarget("NAME")
                                ' When the dependency's owner equals _sourceSchemaName and differs from
                                ' _targetSchemaName, the object is looked up under
                                ' _targetSchemaName on the target.
                                dbCommand.Parameters.Add("OWNER", OracleDbType.Varchar2, 30).Value = IIf(CBool(rowToCheckOnTarget("OWNER") = _sourceSchemaName) AndAlso _sourceSchemaName <> _targetSchemaName, _targetSchemaName, rowToCheckOnTarget("OWNER"))
                                Using dbAdapter = New OracleDataAdapter(dbCommand)
                                    Try
                                        Dim firstTargetRow As Integer = combinedResults.Tables(0).Rows.Count
                                        ' Fill(DataSet) writes to the default table, the same one
                                        ' the copied source rows sit in, so target rows are
                                        ' appended to Tables(0) rather than creating a new table.
                                        dbAdapter.Fill(combinedResults) ' getting all results .NET 4.5 and above.
                                        ' Target rows take the source owner, so a remapped schema still groups with its source row.
                                        For Each targetRow As DataRow In combinedResults.Tables(0).Rows.Cast(Of DataRow).Skip(firstTargetRow)
                                            targetRow("OWNER") = rowToCheckOnTarget("OWNER")
                                        Next
                                        dependencyForm.TextArea.AppendText(".......")
                                    Catch ex As Exception
                                        MsgBox("Error executing query on: " & connection.ConnectionString.Substring(0, IIf(connection.ConnectionString.IndexOf("Password") = -1, connection.ConnectionString.IndexOf(";") + 1, connection.ConnectionString.IndexOf("Password")) - 1) & "..." & vbNewLine & ex.Message, MsgBoxStyle.Critical)
                                        Exit Sub
                                    End Try
                                End Using
                            End Using

                        Next rowToCheckOnTarget

                    End Using

                End If

            Next row
        End Using

        dependencyForm.txObjectToAnalyze.Text = objectTypeToSearch & "   " & ownerToSearch & "." & objectNameToSearch
        dependencyForm.conSourceConnectionString = conSourceConnectionString
        dependencyForm.conTargetConnectionString = conTargetConnectionString
        dependencyForm.sDataProjectContributorIsWriter = _isWriter

        dependencyForm.sDataGridDependencyComparison.ScrollBars = ScrollBars.Both
        dependencyForm.sDataGridDependencyComparison.Enabled = True

        'At this point we have a dataset with the rows from the source environment and the target environment.
        'Now we create a new data table and make a selection of the rows we need to populate the data grid that holds the comparison results.
        If combinedResults.Tables.Count > 0 Then

            ' Source rows and target rows land in one group only when TYPE, NAME and OWNER are all
            ' equal (target rows carry the source owner). A group with only a source row leaves
            ' TARGET_STATUS empty.
            Dim dependencyGroups = (From r In combinedResults.Tables(0)
                             Group r By REFERENCED_TYPE = r("TYPE"), REFERENCED_NAME = r("NAME"),
                                        REFERENCED_OWNER = r("OWNER") Into Groups = Group).ToList

            Dim rowCounter As Integer = 0
            Dim dtComparisonResult As New DataTable

            'Columns: type, owner, name, status on source and status on target.

            dtComparisonResult.Columns.Add("TYPE", GetType([String]))
            ' Keep TYPE, OWNER, NAME in the first three positions; the status loop addresses the
            ' two status columns by index 3 and 4, not by name.
            dtComparisonResult.Columns.Add("OWNER", GetType([String]))
            dtComparisonResult.Columns.Add("NAME", GetType([String]))
            dtComparisonResult.Columns.Add("SOURCE_STATUS", GetType([String]))
            dtComparisonResult.Columns.Add("TARGET_STATUS", GetType([String]))

            dependencyForm.TextArea.AppendText(".......")

            ' Starting at -1 and incrementing before the Add keeps iRows equal to the index of the
            ' row just added.
            Dim iRows As Integer = -1
            For Each dependencyGroup In dependencyGroups
                iRows = iRows + 1
                dtComparisonResult.Rows.Add(dependencyGroup.REFERENCED_TYPE.ToString, dependencyGroup.REFERENCED_OWNER.ToString, dependencyGroup.REFERENCED_NAME.ToString, "", "")
                ' Reset for each group, so Groups(rowCounter) is the same row as the loop
                ' variable.
                rowCounter = 0

                ' The column index comes from the SOURCE marker: 1 + 2 = 3 writes SOURCE_STATUS, 2
                ' + 2 = 4 writes TARGET_STATUS. This depends on the column order set above, so
                ' adding or reordering columns shifts which status lands where.
                For Each row As DataRow In dependencyGroup.Groups

                    'Setting value of the column as long as result set for current object group recordset has rows.
                    dtComparisonResult.Rows(iRows)(Short.Parse(dependencyGroup.Groups(rowCounter)("SOURCE")) + 2) = dependencyGroup.Groups(rowCounter)("STATUS")
                    rowCounter = rowCounter + 1
                Next row
            Next dependencyGroup

            ' The "1 = 1" filter keeps every row; the view only adds the TYPE, NAME sort.
            Dim sortedView As New DataView(dtComparisonResult, "1 = 1 ", "TYPE Asc, NAME Asc", DataViewRowState.CurrentRows)

            'Asign data source to the datagrid view.
            dependencyForm.sDataGridDependencyComparison.DataSource = sortedView

            ' Columns exist only after DataSource is assigned, so the headers must be renamed
            ' after binding.
            dependencyForm.sDataGridDependencyComparison.Columns("SOURCE_STATUS").HeaderText = cbDeployManagerSourceDatabaseEnvironment.Text
            dependencyForm.sDataGridDependencyComparison.Columns("TARGET_STATUS").HeaderText = cbDeployManagerTargetDatabaseEnvironment.Text
            ' Mono sizes the AllCells columns at binding from the headers alone.
            dependencyForm.sDataGridDependencyComparison.AutoResizeColumns()

        End If

        dependencyForm.TextArea.ClearAll()
        dependencyForm.TextArea.AppendText("--Double click on an object to fetch DDL")

    End Sub

    'Hide loadSplash after 100% is reched.
    Private Sub loadRunSplash_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles loadRunSplash.RunWorkerCompleted
        _loadingForm.Hide()
    End Sub

    'This will be shown while system loads.
    Private Sub loadRunSplash_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles loadRunSplash.DoWork
        While _loadingForm.ProgressBar1.Value < 100
            Dim updatedProgress As Short

            If loadRunSplash.CancellationPending Then
                e.Cancel = True
                ' 101 is clamped to 100 below, which ends the loop on cancellation.
                updatedProgress = 101
            Else

                ' Waits 50 to 100 ms per step.
                Thread.Sleep(CInt(Math.Ceiling(Rnd() * 50)) + 50)

                ' Rnd() is below 1, so the ceiling is 1 except when Rnd() returns exactly 0. Each
                ' step therefore adds 3 (rarely 2), which reaches 100 in about 34 steps.
                updatedProgress = CShort(_loadingForm.ProgressBar1.Value + CInt(Math.Ceiling(Rnd() * 1)) + 2)
            End If

            Invoke(New MethodInvoker(Sub()
            If updatedProgress > 100 Then
                _loadingForm.ProgressBar1.Value = 100
            Else
                _loadingForm.ProgressBar1.Value = updatedProgress
            End If
            End Sub))
        End While
    End Sub

    'Update progress bar while objects comparison is loading.
    Private Sub loadRunWorkerObjectsComparison_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles loadRunWorkerObjectsComparison.ProgressChanged
        ProgressBarObjectComp.Value = e.ProgressPercentage
        ProgressBarObjectComp.Refresh()
    End Sub

    'Update progress bar while project data is loading.
    Private Sub loadRunWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles loadRunWorker.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
        ProgressBar1.Refresh()
    End Sub

    'App main loader
    Private Sub loadRunWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles loadRunWorker.DoWork
        ' The controls are read and bound on the UI thread.
        Invoke(New MethodInvoker(Sub()
        'If a project is selected at all.
        If Not IsNothing(cbDeployManagerProject.SelectedValue) Then
            Using connection = New OracleConnection()
                connection.ConnectionString = conConnectionString
                connection.Open()

                DataGridViewScripts.RowsDefaultCellStyle.BackColor = Color.WhiteSmoke
                DataGridViewScripts.AlternatingRowsDefaultCellStyle.BackColor = Color.Beige

                'Filling work type listings from database
                Using dataAdapter As New OracleDataAdapter("SELECT WORK_TYPE_ID, WORK_TYPE_NAME || ' - ' || SUBSTR(WORK_TYPE_SEQUENCE,1,3) as WORK_TYPE_NAME FROM DBMAN_WORK_TYPE where IS_ACTIVE = 1 ORDER BY 1", connection)
                    'Creating the data set
                    Using CurrentDataSet As New DataSet
                        'filling the data set
                        dataAdapter.Fill(CurrentDataSet)
                        _scriptWorkForm.cbScriptWorkWorkType.DataSource = CurrentDataSet.Tables(0)
                        _scriptWorkForm.cbScriptWorkWorkType.ValueMember = "WORK_TYPE_ID"
                        _scriptWorkForm.cbScriptWorkWorkType.DisplayMember = "WORK_TYPE_NAME"
                    End Using
                End Using
                'We add attribute TAG to filterStatus to use it as a flag
                'Tag = Static : if true, we are not filtering, we set it once filter is set as above and below, otherwise we do filter.
                'we need this to avoid the fact that filter_change  events fires until all new filter values are shoot. #Meeh
                'So when filterStatus is has tag.Value = "Static" filtering action is ommited.
                filterStatus.Tag = False

                'Filling Status filter
                Using dbCommand = New OracleCommand
                    dbCommand.Connection = connection
                    dbCommand.CommandType = CommandType.Text
                    dbCommand.CommandText = "SELECT * FROM DBMAN_WORKLIST_STATUS ORDER BY ORDER_NUM"

                    Using dataAdapter As New OracleDataAdapter(dbCommand)
                        Using CurrentDataSet As New DataSet
                            dataAdapter.Fill(CurrentDataSet)
                            'Statuses
                            filterStatus.DataSource = CurrentDataSet.Tables(0)

                        End Using
                        'Putting statuses in the filter control
                        filterStatus.ValueMember = "WORK_STATUS_ID"
                        filterStatus.DisplayMember = "WORK_STATUS"
                    End Using
                End Using
                ' Tag stays False for the whole rebinding and returns to True only after
                ' DataSource, ValueMember and DisplayMember are all set.
                filterStatus.Tag = True

                'Fill scripts data grid configuration
                ConfigureScriptsGrid()

                'Filling work contributor listings from database
                Using dbCommand = New OracleCommand
                    dbCommand.Connection = connection
                    dbCommand.CommandType = CommandType.Text
                    ' When TextBlockStatus holds more than 3 characters, ROWNUM < 3 limits the
                    ' result to two rows. REGEXP_SUBSTR takes the second backslash-separated part
                    ' of LOGIN, e.g. "CORP\jdoe" gives "jdoe", and returns NULL when there is no
                    ' backslash.
                    dbCommand.CommandText = ("SELECT
	w.PROJECT_ID, w.PROJECT_NAME,
	w.PROJECT_FILE_REPO AS PROJECT_FILE_REPO,
	pm.CONTRIBUTOR_ID,
	con.LOGIN,
	REGEXP_SUBSTR (con.LOGIN, '[^\]+', 1, 2) AS CONTRIBUTOR_NAME,
	pm.PROJECT_CONTRIBUTOR_FILE_REPO,
	con.WIN_MERGE_CMD_PATH,
	pm.IS_ADMIN,
	pm.IS_READER, 
	pm.IS_WRITER, 
	pm.IS_TESTER,
	con.REPO_ID
from
DBMAN_PROJECTS w
inner JOIN DBMAN_PROJECT_CONTRIBUTORS pm ON pm.PROJECT_ID = w.PROJECT_ID AND pm.IS_ACTIVE = 1
inner JOIN DBMAN_CONTRIBUTORS con ON con.CONTRIBUTOR_ID = pm.CONTRIBUTOR_ID
WHERE
	w.IS_ACTIVE = 1 and w.PROJECT_ID = :x " & IIf(Len(TextBlockStatus.Text) > 3, " AND ROWNUM < 3", "") & " ORDER BY 1")

                    ' BindByName is not set, so ":x" is bound by position, and the parameter's own
                    ' name does not have to match.
                    dbCommand.Parameters.Add("@PROJECT_ID", OracleDbType.Int64).Value = Integer.Parse(cbDeployManagerProject.SelectedValue)
                    Using dataAdapter As New OracleDataAdapter(dbCommand)
                        Using CurrentDataSet As New DataSet
                            dataAdapter.Fill(CurrentDataSet)
                            _scriptWorkForm.cbScriptWorkContributor.DataSource = CurrentDataSet.Tables(0)
                            _scriptWorkForm.cbScriptWorkContributor.ValueMember = "CONTRIBUTOR_ID"
                            _scriptWorkForm.cbScriptWorkContributor.DisplayMember = "CONTRIBUTOR_NAME"

                            filterContributor.DataSource = CurrentDataSet.Tables(0)
                            filterContributor.ValueMember = "CONTRIBUTOR_ID"
                            filterContributor.DisplayMember = "CONTRIBUTOR_NAME"

                            If filterContributor.Items.Count > 0 Then
                                'search for a contributor that is logged in and apply filter
                                For itemIndex As Integer = 0 To filterContributor.Items.Count - 1
                                    Dim oRowView As DataRowView = CType(filterContributor.Items(itemIndex), DataRowView)

                                    ' There is no exit after a match, so the last matching item is
                                    ' selected. If nothing matches, the default selection stays.
                                    If oRowView("CONTRIBUTOR_ID") = _contributorId Then
                                        filterContributor.SelectedIndex = itemIndex
                                    End If
                                Next
                            End If
                        End Using
                    End Using
                End Using
            End Using
            ' Called after the Using block has closed the connection.
            fnDataGridWorklist_Refresh()
        End If
        End Sub))
    End Sub

    'Checking correct connection to db and makes sure that user is registered as contributor.
    Private Sub CheckRepositoryConnection()


' Each failed check shows the repository dialog and jumps back here, so the method returns only
' after the checks pass or the process is killed.
Retry:
        Dim rRepoCheckFailed As Short = 0

        Using connection = New OracleConnection()
            ' The one-character placeholder fails the length check below, which routes a failed
            ' decrypt to the repository dialog.
            Dim vRepoConnString As String = "x"

            Try
                vRepoConnString = _encryptor.decrypt(Global.Deployment.SettingsAccess.Settings.envRepoConnString)
                connection.ConnectionString = vRepoConnString
            Catch
                rRepoCheckFailed = 1

                vRepoConnString = "x"

            End Try

            If vRepoConnString.Length > 10 Then
                Try
                    connection.Open()
                    ' The connection string is stored for the rest of the app only after Open
                    ' succeeds.
                    conConnectionString = vRepoConnString

                    If connection.State = ConnectionState.Open Then
                        Using dbCommand = New OracleCommand

                            dbCommand.Connection = connection
                            dbCommand.BindByName = True
                            dbCommand.CommandType = CommandType.Text
                            ' Inserts the contributor on first login. An existing row only gets
                            ' REPO_ID when it is null, so a stored REPO_ID is never overwritten.
                            ' CONTRIBUTOR_ID 0 is ignored, since new keys come from the sequence.
                            ' Initials are the first two characters of the name after the
                            ' backslash, or of the whole login, e.g. "CORP\jdoe" gives "jd".
                            dbCommand.CommandText =
                                 ("
MERGE INTO DBMAN_CONTRIBUTORS e
USING ( SELECT 0 AS CONTRIBUTOR_ID, :P_LOGIN as LOGIN, SUBSTR( NVL( REGEXP_SUBSTR (:P_LOGIN, '[^\]+', 1, 2),:P_LOGIN), 1, 2) as CONTRIBUTOR_INITIALS, 1 AS IS_ACTIVE, 0 AS DEFAULT_PROJECT_ID, :VWINMERGEPATH AS WIN_MERGE_CMD_PATH,:REPO_ID as REPO_ID FROM DUAL )rs 
ON (rs.LOGIN = e.LOGIN)
WHEN NOT MATCHED THEN INSERT 
(CONTRIBUTOR_ID, LOGIN, CONTRIBUTOR_INITIALS, IS_ACTIVE, DEFAULT_PROJECT_ID, WIN_MERGE_CMD_PATH,REPO_ID)
VALUES (SEQ_DBMAN_CONTRIBUTORS.NEXTVAL, rs.LOGIN, rs.CONTRIBUTOR_INITIALS, rs.IS_ACTIVE, rs.DEFAULT_PROJECT_ID, rs.WIN_MERGE_CMD_PATH,rs.REPO_ID)
WHEN MATCHED THEN UPDATE
set e.REPO_ID = rs.REPO_ID
WHERE e.REPO_ID is null")

                            ' P_LOGIN appears three times in the statement; with binding by name,
                            ' this one parameter serves all of them.
                            dbCommand.Parameters.Add("P_LOGIN", OracleDbType.Varchar2, 100).Direction = ParameterDirection.Input
                            dbCommand.Parameters("P_LOGIN").Value = My.User.Name
                            dbCommand.Parameters.Add("VWINMERGEPATH", OracleDbType.Varchar2, 1000).Direction = ParameterDirection.Input
                            dbCommand.Parameters("VWINMERGEPATH").Value = FileIO.SpecialDirectories.MyDocuments + "\DeployManager\WinMergePortable\App\WinMerge\WinMergeU.exe"
                            dbCommand.Parameters.Add("REPO_ID", OracleDbType.Varchar2, 500).Direction = ParameterDirection.Input
                            ' Encrypts the login and today's date as "login;yyyyMMdd".
                            dbCommand.Parameters("REPO_ID").Value = _encryptor.encrypt(My.User.Name & ";" & Date.Now.ToString("yyyyMMdd"))

                            Try
                                dbCommand.ExecuteNonQuery()

                                'Now lets see if we have a project
                                dbCommand.CommandText = "select COUNT(1) as NUM_OF_PROJS from DBMAN_PROJECTS WHERE IS_ACTIVE = 1 "
                                dbCommand.Parameters.Add("NUM_OF_PROJS", OracleDbType.Int64).Direction = ParameterDirection.Output

                                Try
                                    ' Zero active projects is handled like a failed connection and
                                    ' leads to the repository dialog. Errors from the count are
                                    ' swallowed, which leaves the check passed.
                                    If Convert.ToInt64((dbCommand.ExecuteScalar).ToString) = 0 Then
                                        rRepoCheckFailed = 1
                                    End If
                                Catch ex As Exception

                                End Try
                            Catch ex As Exception
                                ' A failed MERGE only shows a message; rRepoCheckFailed stays 0,
                                ' so there is no retry.
                                MsgBox("Failed loading contributor with error " & ex.Message, MsgBoxStyle.SystemModal)
                            End Try

                        End Using

                    End If
                Catch ex As Exception
                    MsgBox("Cannot establish connection to repository, please check it's connection string. " & ex.Message, MsgBoxStyle.SystemModal, Text)
                    rRepoCheckFailed = 1
                    'Close user connection to be reinitiated.
                    connection.Close()
                End Try

            Else
                rRepoCheckFailed = 1
            End If

            If rRepoCheckFailed = 1 Then
                Using dmNewRepo As New DeployManagerNewRepo
                    'Disposing the ProgressBar as this is done by thread when load is finished.
                    loadRunSplash.CancelAsync()
                    loadRunSplash.Dispose()

                    dmNewRepo.ShowDialog()

                    'Creating assembly local registry keys to store app configuration.
                    Dim rkApp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                    ' CreateSubKey opens the key if it exists and creates it otherwise.
                    rkApp = rkApp.CreateSubKey(RegistryKeyPath)
                    SaveTrialRegistry()
                    rkApp.Close()
                    'We close the only way...
                    If Me.IsDisposed Then
                        ' If the form was disposed while the dialog was open, the process ends
                        ' here instead of retrying.
                        Process.GetCurrentProcess.Kill()
                    End If

                End Using
                ' Re-reads the repository setting from the top.
                GoTo Retry

            End If
        End Using


    End Sub

End Class
