' Sets up the main form on load and reloads its data whenever the user picks another project. The
' load handler resets the log and working folders, reads display and test settings, and starts the
' splash worker. It then builds the repository connection string, queries the active projects
' together with the current Windows user's rights, and binds them to the project combo. The
' project handler reads the chosen row's paths and rights into fields, enables or strikes out
' controls, and checks the repository info. It then loads environments and modules, waits for
' earlier loaders to end, and starts them again, with _fillingTargetEnvironments set while the
' switch runs.
Imports System.IO
Imports Oracle.ManagedDataAccess.Client


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private _strikeoutFont As Font


    ''' <summary>
    ''' Runs once on Form.Load: the form stays hidden and disabled behind the loading form until the
    ''' repository query, licence check and compare-tool lookup are done, and is shown at the end
    ''' even if the query failed.
    ''' </summary>
    Private Sub InitializeMainForm(sender As Object, e As System.EventArgs) Handles MyBase.Load

        'WRITING LOG FILE

        Directory.CreateDirectory(FileIO.SpecialDirectories.MyDocuments & "\DeployManager")
        ' Writing an empty string truncates any log left by a previous run, so the log only ever
        ' holds the current session; the folder must exist first or WriteAllText throws.
        System.IO.File.WriteAllText(FileIO.SpecialDirectories.MyDocuments & "\DeployManager\log.txt", "")

        Directory.CreateDirectory(FileIO.SpecialDirectories.MyDocuments & "\DeployManager\Scripts")

        DeployManagerService.Log("Application started", _logWriter)

        'PAYPAL BUTTON FOR DONATIONS IN ABOUT TAB
        WebBrowser1.DocumentText =
                "<form action =""https://www.paypal.com/cgi-bin/webscr"" method=""post"" target=""_blank""><input type = ""hidden"" name=""cmd"" value=""_s-xclick""><input type = ""hidden"" name=""hosted_button_id"" value=""YOUR_HOSTED_BUTTON_ID""><table><tr><td><input type = ""hidden"" name=""on0"" value=""Deploy Manager Is"">Deploy Manager Is: </td></tr><tr><td><Select name=""os0""><Option value = ""OK"" > OK&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;€5.00 EUR</Option><Option value = ""Cool"" > Cool&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;€10.00 EUR</Option><Option value=""Amazing""> Amazing&nbsp;&nbsp;&nbsp;€20.00 EUR</Option></Select> </td></tr></table><input type = ""hidden"" name=""currency_code"" value=""EUR""><input type = ""image"" src=""https://www.paypalobjects.com/en_US/i/btn/btn_buynowCC_LG.gif"" border=""0"" name=""submit"" alt=""PayPal - The safer, easier way to pay online!""><img alt = """" border=""0"" src=""https://www.paypalobjects.com/en_US/i/scr/pixel.gif"" width=""1"" height=""1""></form>"

        DeployManagerService.Log("Application dir checked", _logWriter)

        Control.CheckForIllegalCrossThreadCalls = False

        'set splash loader config
        loadRunSplash.WorkerSupportsCancellation = True

        'set lvList filter column text
        lvList.Columns.Item(0).Text = "Click To Filter"

        CollapseList(lvList)

        ' DoubleBuffered is a protected property of DataGridView, so it can only be set from
        ' outside through reflection with NonPublic and Instance flags; double buffering reduces
        ' flicker when the comparison grid repaints.
        sDataGridEnvironmentsComparison.GetType().InvokeMember("DoubleBuffered", Reflection.BindingFlags.SetProperty Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, sDataGridEnvironmentsComparison, New Object() {True})

        'set app version
        txAppVersion.Text = _appVersion

        'set app name
        txAppName.Text = _appName

        'set username
        TextBoxClientName.Text = _encryptor.encrypt(My.User.Name).Substring(0, 4).ToUpper & BuildComputerId()
        TextBoxClientName.ReadOnly = True

        '.hide form controls until loading ends
        Me.Visible = False
        Me.Enabled = False

        '.show loading screen
        _loadingForm.Visible = True
        txProgressBarObjectCompLabel.Visible = False

        DeployManagerService.Log("Loading configs", _logWriter)
        'load configs
        _dateFormat = _configStore.GetValue("date_format")
        ' The same configured date format is applied to every date picker so filters and change
        ' dates display consistently.
        filterLastUpdDateFrom.CustomFormat = _dateFormat
        filterLastUpdDateTo.CustomFormat = _dateFormat
        filterDEVDeployDateFrom.CustomFormat = _dateFormat
        filterDEVDeployDateTo.CustomFormat = _dateFormat
        dtDDLDevChgDate.CustomFormat = _dateFormat
        _timeFormat = _configStore.GetValue("time_format")

        _percentOfTestArgs = _configStore.GetValue("PERC_OF_TEST_ARGS")
        _executionRuns = _configStore.GetValue("NUM_OF_EXECUTION_RUNS")
        _abortTestAfterSec = _configStore.GetValue("ABORT_TEST_AFTER_SEC")

        CenterForm(_scriptWorkForm, Me)

        'start loading splash
        DeployManagerService.Log("Loading splash", _logWriter)
        loadRunSplash.RunWorkerAsync()

        DeployManagerService.Log("Checking repo conn string", _logWriter)

        CheckRepositoryConnection()

        Try

            'set welcome name
            TabDeployManagerCurrUser.Text = My.User.Name

            'set the connection string
            conConnectionString = _encryptor.decrypt(Global.Deployment.SettingsAccess.Settings.envRepoConnString) & ";Validate Connection=True"
            _databaseConnection.ConnectionString = conConnectionString
            _scriptWorkForm.conConnectionString = conConnectionString


            DeployManagerService.Log("Opening repo conn string", _logWriter)

            Try

                _databaseConnection.Open()

                Dim sql As String = "SELECT
	w.PROJECT_ID, w.PROJECT_NAME,
	w.PROJECT_FILE_REPO AS PROJECT_FILE_REPO,
	con.CONTRIBUTOR_ID,
	con.LOGIN,
	REGEXP_SUBSTR (con.LOGIN, '[^\]+', 1, 2) AS CONTRIBUTOR_NAME,
	NVL(pm.PROJECT_CONTRIBUTOR_FILE_REPO, :PROJECT_CONTRIBUTOR_FILE_REPO) as PROJECT_CONTRIBUTOR_FILE_REPO,
	con.WIN_MERGE_CMD_PATH,
	NVL(pm.IS_ADMIN,0) AS IS_ADMIN,
	NVL(pm.IS_READER,0) AS IS_READER, 
	NVL(pm.IS_WRITER,0) AS IS_WRITER, 
	NVL(pm.IS_TESTER,0) AS IS_TESTER,
	con.REPO_ID
from
DBMAN_PROJECTS w
inner JOIN DBMAN_CONTRIBUTORS con ON con.LOGIN = :LOGIN 
left JOIN DBMAN_PROJECT_CONTRIBUTORS pm ON pm.PROJECT_ID = w.PROJECT_ID AND con.CONTRIBUTOR_ID = pm.CONTRIBUTOR_ID AND pm.IS_ACTIVE = 1
WHERE
	w.IS_ACTIVE = 1 ORDER BY 1"

                Using cmd As New OracleCommand
                    With cmd
                        .Connection = _databaseConnection
                        ' Parameters are matched by their names rather than by the order in which
                        ' they are added.
                        .BindByName = True
                        .CommandType = CommandType.Text
                        .CommandText = sql

                        .Parameters.Add("PROJECT_CONTRIBUTOR_FILE_REPO", OracleDbType.Varchar2, 1000).Value = FileIO.SpecialDirectories.MyDocuments & "\DeployManager\Scripts"
                        .Parameters.Add("LOGIN", OracleDbType.Varchar2, 100).Value = My.User.Name

                        Using adapter As New OracleDataAdapter(cmd)
                            Using ds = New DataSet
                                adapter.Fill(ds)
                                _projectsTable = ds.Tables(0)
                            End Using
                        End Using
                    End With
                End Using

                _fillingTargetEnvironments = False

                'BindProjects
                With cbDeployManagerProject
                    ' Binding the table selects its first row, which raises SelectedIndexChanged
                    ' and so runs OnProjectChanged during load; that run fills _licenseData before
                    ' the check below.
                    .DataSource = _projectsTable
                End With

                'close the connection
                _databaseConnection.Close()

            Catch ex As Exception

                ' The connection is closed before the repository check opens again, so a
                ' half-opened connection is not left behind.
                _databaseConnection.Close()
                MsgBox("Could not connect to repository. Next window will help you check the validity of its connection string.", MsgBoxStyle.Critical, Me.Text)

                CheckRepositoryConnection()

            End Try

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try

        DeployManagerService.Log("Configuring", _logWriter)
        'configure application (a loaded project has already done so)
        If IsNothing(_licenseData) Then CheckLicense()

        DeployManagerService.Log("Winmerge link", _logWriter)

        ' Or evaluates both sides; an empty path simply fails FileExists as well. When the
        ' repository path is unusable, the portable WinMerge under the user's DeployManager folder
        ' is used if present; otherwise the path is left as it was and the user is told.
        If String.IsNullOrWhiteSpace(_compareToolPath) Or Not My.Computer.FileSystem.FileExists(_compareToolPath) Then

            If My.Computer.FileSystem.FileExists(FileIO.SpecialDirectories.MyDocuments & "\DeployManager\WinMergePortable\App\WinMerge\WinMergeU.exe") Then

                _compareToolPath = FileIO.SpecialDirectories.MyDocuments & "\DeployManager\WinMergePortable\App\WinMerge\WinMergeU.exe"
            Else
                MsgBox("The WinMerge path written in repository could not be reached. This indicates Application has been moved without updating the repository info." & vbCrLf & "Please contact your DeployManager repo admin.", MsgBoxStyle.Information, Me.Text)
            End If

        End If

        'setup finished - show the app, enabled also when no project was loaded
        Me.Enabled = True
        MyBase.Show()

    End Sub

    ''' <summary>
    ''' Any failure from here through the loaders' start is reported in one message box, and the
    ''' form is re-enabled afterwards either way.
    ''' </summary>
    Private Sub OnProjectChanged(sender As System.Object, e As System.EventArgs) Handles cbDeployManagerProject.SelectedIndexChanged

        _fillingTargetEnvironments = True

        'disable form during loading
        Me.Enabled = False

        Try
            For Each row As DataRow In _projectsTable.Rows
                ' SelectedValue is parsed as an integer and compared with each row's PROJECT_ID; a
                ' value that does not parse throws and ends the switch in the outer Catch.
                If row("PROJECT_ID") = Integer.Parse(cbDeployManagerProject.SelectedValue) Then

                    ' Trailing backslashes are removed so later code can join this path with its
                    ' own separator.
                    _projectFileRepo = row("PROJECT_FILE_REPO").ToString.TrimEnd("\"c)
                    sDataProjectContributorFileRepo = row("PROJECT_CONTRIBUTOR_FILE_REPO")
                    _compareToolPath = row("WIN_MERGE_CMD_PATH")
                    _contributorId = row("CONTRIBUTOR_ID")
                    _isAdmin = row("IS_ADMIN")
                    _isReader = row("IS_READER")
                    _isWriter = row("IS_WRITER")
                    _isTester = row("IS_TESTER")

                    ' Reader rights gate every browsing control, while tester rights gate only the
                    ' procedure tester option; a 0 flag disables the control.
                    rbScripts.Enabled = IIf(_isReader = 0, False, True)
                    rbProcedureTester.Enabled = IIf(_isTester = 0, False, True)
                    TreeViewDatabase.Enabled = IIf(_isReader = 0, False, True)
                    targetPanel.Enabled = IIf(_isReader = 0, False, True)
                    TabAppUsers.Enabled = IIf(_isReader = 0, False, True)
                    TabEnvironments.Enabled = IIf(_isReader = 0, False, True)

                    ' A struck-out copy of rbDatabase's font, made once, marks an option that is
                    ' disabled for lack of rights.
                    _strikeoutFont = If(_strikeoutFont, New Font(rbDatabase.Font, FontStyle.Strikeout))
                    rbScripts.Font = IIf(_isReader = 0, _strikeoutFont, rbDatabase.Font)
                    rbProcedureTester.Font = IIf(_isTester = 0, _strikeoutFont, rbDatabase.Font)

                    txPersonalScriptFolder.Text = "Personal script folder: " & sDataProjectContributorFileRepo
                    txPersonalScriptFolder.Refresh()

                    Try
                        ' REPO_ID is decrypted and split on semicolons; a first field shorter than
                        ' two characters raises an error on purpose, so both that case and a
                        ' failed decrypt land in the Catch below.
                        _licenseData = _encryptor.decrypt(row("REPO_ID")).Split(";"c)
                        If Len(_licenseData(0)) < 2 Then Err.Raise(vbObjectError + 1, "DeployManager.ProjectIndexChanged.REPO", "Repository connection info will be deleted.", "HelpFile.hlp", 1)
                    Catch ex As Exception
                        MsgBox("Error fetching repository info for user! " & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)

                        ' Overwrites the saved repository connection string and kills the process
                        ' at once; Kill ends it without running any further Using or Finally
                        ' cleanup.
                        Global.Deployment.SettingsAccess.Settings.envRepoConnString = "x"
                        Global.Deployment.SettingsAccess.Settings.Save()
                        Process.GetCurrentProcess.Kill()
                    End Try


                End If
            Next

            ' The licence state is set from this repository's data before anything loads, so a
            ' trial's first load is limited as every later one is.
            CheckLicense()

            ' A separate connection is opened here, so _databaseConnection stays closed; both
            ' queries below run on it and it is disposed at End Using.
            Using con As New OracleConnection
                con.ConnectionString = conConnectionString
                con.Open()

                'Load environment list
                LoadSourceEnvironments(con)

                Using cmd As New OracleCommand
                    'bind modules
                    With cmd
                        .Connection = con
                        .CommandType = CommandType.Text
                        ' The :x placeholder is bound by position, since BindByName is not set on
                        ' this command, so the "@PROJECT_ID" name does not matter. When
                        ' TextBlockStatus holds more than three characters, ROWNUM < 5 limits the
                        ' result to at most four modules.
                        .CommandText = "SELECT PROJECT_MODULE_ID, MODULE || ' - ' || SUBMODULE as MODULE,DB_OBJECT_NAME FROM DBMAN_PROJECT_MODULES where IS_ACTIVE = 1 and PROJECT_ID = :x " & IIf(Len(TextBlockStatus.Text) > 3, " AND ROWNUM < 5", "") & " ORDER BY 2"
                        .Parameters.Add("@PROJECT_ID", OracleDbType.Int64).Value = Integer.Parse(cbDeployManagerProject.SelectedValue)

                        Using adapter As New OracleDataAdapter(cmd)
                            Using ds = New DataSet
                                adapter.Fill(ds)
                                sDataProjectModules = ds.Tables(0)
                            End Using
                            ' Clearing DataSource first detaches the previous table before the new
                            ' one is bound to both combos, which share the same DataTable.
                            _scriptWorkForm.cbScriptWorkProjectModule.DataSource = Nothing
                            _scriptWorkForm.cbScriptWorkProjectModule.DataSource = sDataProjectModules
                            _scriptWorkForm.cbScriptWorkProjectModule.ValueMember = "PROJECT_MODULE_ID"
                            _scriptWorkForm.cbScriptWorkProjectModule.DisplayMember = "MODULE"
                            filterModule.DataSource = Nothing
                            filterModule.DataSource = sDataProjectModules
                            filterModule.ValueMember = "PROJECT_MODULE_ID"
                            filterModule.DisplayMember = "MODULE"
                            ' Selects the last module in the list; with an empty table Count - 1
                            ' is -1, which clears the selection.
                            filterModule.SelectedIndex = filterModule.Items.Count - 1
                        End Using
                    End With
                End Using
                con.Close()
            End Using

            'start repo load, once the previous project's loads have ended (a busy worker throws)
            WaitForProjectLoads()
            ' loadRunWorkerObjectsComparison is started below as well, and the wait above covers
            ' both workers, since either one throws if started while busy.
            loadRunWorker.RunWorkerAsync()

            'reset load flag
            _fillingTargetEnvironments = False

            ' The environment switch handler is called directly with the project combo as sender,
            ' so it runs after the flag is cleared.
            SwitchEnvironment(cbDeployManagerProject, New System.EventArgs)
            sDataGridEnvironmentsComparison.Enabled = False

            ' Alternating row colours are set before the comparison loader fills the grid, which
            ' stays disabled and without scroll bars here.
            sDataGridEnvironmentsComparison.RowsDefaultCellStyle.BackColor = Color.WhiteSmoke
            sDataGridEnvironmentsComparison.AlternatingRowsDefaultCellStyle.BackColor = Color.Beige

            sDataGridEnvironmentsComparison.ScrollBars = ScrollBars.None

            loadRunWorkerObjectsComparison.RunWorkerAsync()
        Catch ex As Exception
            MsgBox("Error while switching projects: " & " " & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try

        'enable form after loading
        Me.Enabled = True
        cbDeployManagerProject.Invalidate()

        ' Like treats the backslashes literally, so this matches only a repository path that still
        ' begins with the placeholder share name.
        If _projectFileRepo Like "\\some_network_path*" Then
            MsgBox("You may want to change the default project network path (PROJECT_FILE_REPO). Currently, after deploy, scripts will be copied to the dummy non-existant path: " & _projectFileRepo, MsgBoxStyle.Exclamation, Me.Text)
        End If
    End Sub

    ' Keeps the form responsive until the project loader and the comparison loader have ended.
    Private Sub WaitForProjectLoads()
        ' Or checks both workers each pass. DoEvents lets the UI thread process each worker's
        ' completion, and IsBusy stays true until that completion is handled, so a loop without it
        ' would never end.
        Do While loadRunWorker.IsBusy Or loadRunWorkerObjectsComparison.IsBusy
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Uses the caller's already open connection and binds the project id by position. An empty
    ''' result is still bound after the warning, which leaves the source combo empty.
    ''' </summary>
    Private Sub LoadSourceEnvironments(con As OracleConnection)
        Using cmd As New OracleCommand
            With cmd
                .Connection = con
                .CommandType = CommandType.Text
                .CommandText = "SELECT ENVIRONMENT_ID, ENVIRONMENT_NAME, ENVIRONMENT_CONNECTION_STRING, ENVIRONMENT_USER, ENVIRONMENT_PASSWORD, ENVIRONMENT_TYPE, SCHEMA_NAME FROM DBMAN_ENVIRONMENTS where IS_ACTIVE = 1 And PROJECT_ID = :x ORDER BY 1"
                .Parameters.Add("@PROJECT_ID", OracleDbType.Int64).Value = Integer.Parse(cbDeployManagerProject.SelectedValue)
                Using adapter As New OracleDataAdapter(cmd)
                    Using ds = New DataSet
                        adapter.Fill(ds)
                        _environmentTable = ds.Tables(0)
                        If _environmentTable.Rows.Count = 0 Then
                            MsgBox("No environments found for this project (DEV / TEST / PROD). Please add one and refresh.", MsgBoxStyle.Critical)
                        End If
                    End Using
                End Using
            End With
        End Using
        ' Clearing DataSource first releases the old table so the new ValueMember and
        ' DisplayMember apply to the freshly loaded one.
        cbDeployManagerSourceDatabaseEnvironment.DataSource = Nothing
        cbDeployManagerSourceDatabaseEnvironment.DataSource = _environmentTable
        cbDeployManagerSourceDatabaseEnvironment.ValueMember = "ENVIRONMENT_ID"
        cbDeployManagerSourceDatabaseEnvironment.DisplayMember = "ENVIRONMENT_NAME"
    End Sub

End Class
