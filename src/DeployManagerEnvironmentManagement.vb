' Lets a user define a database environment for a deployment repository: pick a TNS alias or enter
' host, port and service details, give credentials, a project and a DEV/TEST/PROD type, then save.
' LoadTNSNames fills the alias list from a tnsnames.ora found through the Oracle home in the
' registry, the ORACLE_HOME variable or TNS_ADMIN, and fills the project list from the repository.
' Control and text handlers rebuild txtConnString through loadConnectionString, but only after
' LoadTNSNames clears formLoading at its end. btnSave_Click test-connects with the typed
' credentials, then reopens against the repository and upserts the environment row with an
' encrypted password.
Imports Oracle.ManagedDataAccess.Client
Imports System.DateTime
Imports System.Text.RegularExpressions
Public Class DeployManagerEnvironmentManagement
    Private iOriginalHeight As Integer = 0
    Private iOriginalWidth As Integer = 0
    ''' <summary>
    ''' Active projects from the repository, bound to cbEnvironmentProject with PROJECT_ID as the
    ''' value used on save.
    ''' </summary>
    Private g_projectsMasterList As DataTable
    ''' <summary>
    ''' Created in LoadTNSNames, or on demand in btnSave_Click. It decrypts the repository
    ''' connection string and encrypts the stored password.
    ''' </summary>
    Private encrypter As Encrypt
    Public strOracleHome As String = ""
    Public strTNSNAMESORAFilePath As String = ""
    ''' <summary>
    ''' Holds 1 while the form is being filled; LoadTNSNames sets it to 0 at its end. Every handler
    ''' that rebuilds the connection string checks for 0, so binding the combo boxes does not
    ''' overwrite txtConnString.
    ''' </summary>
    Public formLoading As Short = 1
    Dim logWriter As IO.StreamWriter
    ''' <summary>
    ''' Reads LAST_HOME under ALL_HOMES and opens the matching HOME key, so a LAST_HOME of "0" leads
    ''' to SOFTWARE\ORACLE\HOME0 and its ORACLE_HOME value. Without the ALL_HOMES key it falls back
    ''' to the ORACLE_HOME environment variable, which yields Nothing when unset. Either way the
    ''' result is also stored in strOracleHome, which GetTNSNAMESORAFilePath reads.
    ''' </summary>
    Private Function GetOracleHome() As String
        DeployManagerService.Log("GetOracleHome Getting Oracle Homes", logWriter)
        Dim regMain As Microsoft.Win32.RegistryKey
        regMain = Microsoft.Win32.Registry.LocalMachine
        Dim regHomes As Microsoft.Win32.RegistryKey
        DeployManagerService.Log("GetOracleHome Open reg key all_homes", logWriter)
        regHomes = regMain.OpenSubKey("SOFTWARE\ORACLE\ALL_HOMES")
        Dim realHome As Microsoft.Win32.RegistryKey
        If Not IsNothing(regHomes) AndAlso Not regHomes.Equals("") Then
            Dim strLastHome As String = ""
            Dim oracleHomePath As String
            DeployManagerService.Log("GetOracleHome get LAST_HOME", logWriter)
            strLastHome = regHomes.GetValue("LAST_HOME").ToString
            DeployManagerService.Log("GetOracleHome OpenSubKey home", logWriter)
            realHome = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\ORACLE\HOME" + strLastHome)
            oracleHomePath = realHome.GetValue("ORACLE_HOME").ToString
            strOracleHome = oracleHomePath
            Return oracleHomePath
        Else
            DeployManagerService.Log("GetOracleHome get env var ORACLE_HOME", logWriter)
            Dim oracleHomePath As String
            Try
                oracleHomePath = System.Environment.GetEnvironmentVariable("ORACLE_HOME")
            Catch ex As Exception
                oracleHomePath = ""
            End Try
            DeployManagerService.Log("GetOracleHome get env var ORACLE_HOME done!", logWriter)
            strOracleHome = oracleHomePath
            Return oracleHomePath
        End If

    End Function
    Private Function GetTNSNAMESORAFilePath() As String
        ' GetOracleHome runs for each test here, and the path below is built from the
        ' strOracleHome it leaves behind rather than from a returned value.
        If Not IsNothing(GetOracleHome) AndAlso Not GetOracleHome.Equals("") Then
            DeployManagerService.Log("GetTNSNAMESORAFilePath equals blank", logWriter)
            strTNSNAMESORAFilePath = strOracleHome & "\" & "NETWORK\ADMIN" & "\TNSNAMES.ORA"
            ' When the NETWORK\ADMIN file is absent, the NET80\ADMIN path is returned without
            ' checking that it exists; LoadTNSNames makes that check.
            If System.IO.File.Exists(strTNSNAMESORAFilePath) = False Then
                DeployManagerService.Log("GetTNSNAMESORAFilePath NET80\ADMIN\TNSNAMES", logWriter)
                strTNSNAMESORAFilePath = strOracleHome & "\" & "NET80\ADMIN" & "\TNSNAMES.ORA"
                Return strTNSNAMESORAFilePath
            Else
                Return strTNSNAMESORAFilePath
            End If
        Else
            ' With no Oracle home, strTNSNAMESORAFilePath keeps whatever it held before, and that
            ' field is what LoadTNSNames reads instead of this return value.
            Return ""
        End If


    End Function
    ''' <summary>
    ''' Fills cbTNSNames with the aliases found in the names file and cbEnvironmentProject with
    ''' active repository projects. It then clears formLoading so change handlers start building
    ''' connection strings. The form's handlers stay inert until this has run. The alias collection
    ''' is also returned.
    ''' </summary>
    Public Function LoadTNSNames() As Collection
        Dim DBNamesCollection As New Collection
        ' Matches an alias followed by "=" and an opening parenthesis with DESCRIPTION, allowing
        ' spaces between them; the text before "=" becomes the alias.
        Dim reg_expression_tns As String = "[\s]*[^\(][a-zA-Z0-9_.]+[\s]*=[\s]*\([\s]*DESCRIPTION"
        GetTNSNAMESORAFilePath()
        If strTNSNAMESORAFilePath.Equals("") OrElse Not System.IO.File.Exists(strTNSNAMESORAFilePath) Then
            DeployManagerService.Log("LoadTNSNames TNS_ADMIN environment variable", logWriter)
            ' TNS_ADMIN is consulted when no names file was found under an Oracle home. If the
            ' variable is unset, the path stays Nothing and the message below is shown.
            strTNSNAMESORAFilePath = System.Environment.GetEnvironmentVariable("TNS_ADMIN")
            If Not IsNothing(strTNSNAMESORAFilePath) Then
                strTNSNAMESORAFilePath = IO.Path.Combine(strTNSNAMESORAFilePath, "tnsnames.ora")
            End If
        End If
        DeployManagerService.Log("LoadTNSNames DBNamesCollection", logWriter)
        ' A blank first entry lets the combo start with no alias chosen.
        DBNamesCollection.Add("")
        If Not IsNothing(strTNSNAMESORAFilePath) AndAlso Not strTNSNAMESORAFilePath.Equals("") Then
            Try

                Dim fiTNS As New IO.FileInfo(strTNSNAMESORAFilePath)
                DeployManagerService.Log("LoadTNSNames fiTNS", logWriter)
                If fiTNS.Exists Then
                    DeployManagerService.Log("LoadTNSNames txTNS_NAMES_PATH", logWriter)
                    ' Shows the path actually used, whichever of the Oracle home or TNS_ADMIN
                    ' lookups produced it.
                    txTNS_NAMES_PATH.Text = strTNSNAMESORAFilePath

                    If fiTNS.Length > 0 Then
                        Try
                            DeployManagerService.Log("LoadTNSNames Regex", logWriter)
                            Dim matchIndex As Integer
                            ' The match count bounds the loop. Each pass takes the trimmed text of
                            ' one match up to its first "=", so a line "ORCL=(DESCRIPTION" adds
                            ' "ORCL". Inner entries such as "(ADDRESS=" do not match, because
                            ' DESCRIPTION must follow the parenthesis.
                            For matchIndex = 0 To System.Text.RegularExpressions.Regex.Matches(My.Computer.FileSystem.ReadAllText(fiTNS.FullName), reg_expression_tns).Count - 1
                                DBNamesCollection.Add(System.Text.RegularExpressions.Regex.Matches(My.Computer.FileSystem.ReadAllText(fiTNS.FullName), reg_expression_tns)(matchIndex).Value.Trim.Substring(0, System.Text.RegularExpressions.Regex.Matches(My.Computer.FileSystem.ReadAllText(fiTNS.FullName), reg_expression_tns)(matchIndex).Value.Trim.IndexOf("=")))
                            Next
                        Catch ex As Exception
                            ' Callers receive a plain Exception carrying only the original
                            ' message.
                            Throw New Exception(ex.Message)
                        End Try
                    End If

                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        Else
            MsgBox("TNS_ADMIN environment variable not found, enter connection manually.")
        End If
        ' Binding happens while formLoading is still 1, so the SelectedIndexChanged it raises
        ' leaves txtConnString untouched.
        cbTNSNames.DataSource = DBNamesCollection
        encrypter = New Encrypt()
        Using repoConnection As OracleConnection = New OracleConnection()
            Try
                ' The repository connection string is kept encrypted in settings and decrypted
                ' here; a decryption failure propagates as a plain Exception.
                repoConnection.ConnectionString = encrypter.decrypt(Global.Deployment.SettingsAccess.Settings.envRepoConnString)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

            Using projectsCommand As OracleCommand = New OracleCommand()
                projectsCommand.Connection = repoConnection
                projectsCommand.CommandType = CommandType.Text
                projectsCommand.CommandText = "SELECT * FROM DBMAN_PROJECTS where IS_ACTIVE = 1 ORDER BY PROJECT_ID"
                Using projectsAdapter As OracleDataAdapter = New OracleDataAdapter(projectsCommand)
                    'create the DataSet
                    Using projectsDataSet As DataSet = New DataSet()
                        Try
                            ' Fill opens and closes the connection itself, so no explicit Open is
                            ' needed. A query failure is shown in a message box rather than
                            ' thrown, so the project combo stays unbound and formLoading is still
                            ' cleared below.
                            projectsAdapter.Fill(projectsDataSet)
                            g_projectsMasterList = projectsDataSet.Tables(0)
                            With cbEnvironmentProject
                                .DataSource = g_projectsMasterList
                                .ValueMember = "PROJECT_ID"
                                .DisplayMember = "PROJECT_NAME"
                            End With
                        Catch ex As Exception
                            MsgBox("Error in getting TNS names collection: " & ex.Message, MsgBoxStyle.Information)
                        End Try

                    End Using
                End Using
            End Using
        End Using
        formLoading = 0
        Return DBNamesCollection
    End Function
    ''' <summary>
    ''' loadConnectionString checks formLoading itself, so this handler needs no guard of its own.
    ''' </summary>
    Private Sub cbTNSNames_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbTNSNames.SelectedIndexChanged
        loadConnectionString()
    End Sub

    Private Sub CloseButton_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub cbUseTNSNames_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbUseTNSNames.CheckedChanged
        ' Switches between alias mode and manual host entry; only one of the two inputs is enabled
        ' at a time.
        PanelNonTNS.Enabled = Not cbUseTNSNames.Checked
        cbTNSNames.Enabled = cbUseTNSNames.Checked
    End Sub

    Private Sub txUserName_LostFocus(sender As Object, e As System.EventArgs) Handles txUserName.LostFocus
        If (formLoading = 0) Then
            ' Copies the user name into the schema box only when the schema holds fewer than two
            ' characters, so a schema already typed is kept.
            If Len(txEnvironmentSchema.Text) < 2 Then
                txEnvironmentSchema.Text = txUserName.Text
            End If
            loadConnectionString()
        End If
    End Sub
    ''' <summary>
    ''' In alias mode the string is "Data Source=" plus the alias, but only for alias text longer
    ''' than two characters; otherwise txtConnString is left as it was. In manual mode it builds a
    ''' full descriptor, using the checked radio button's caption as the CONNECT_DATA keyword: host
    ''' h1, port 1521, caption X and value Y give "Data Source=(DESCRIPTION =(ADDRESS = (PROTOCOL =
    ''' TCP)(HOST = h1)(PORT = 1521))(CONNECT_DATA =(SERVER = DEDICATED)(X = Y)))". Credentials are
    ''' never part of it; btnSave_Click appends them.
    ''' </summary>
    Private Sub loadConnectionString()
        If (formLoading = 0) Then
            If cbUseTNSNames.Checked = True AndAlso Len(cbTNSNames.Text) > 2 Then
                txtConnString.Text = "Data Source=" + cbTNSNames.Text
            ElseIf cbUseTNSNames.Checked = False Then
                'non tns name
                txtConnString.Text = "Data Source=" & _
                                    "(DESCRIPTION =" & _
                                    "(ADDRESS = (PROTOCOL = TCP)(HOST = " & txHostName.Text & ")(PORT = " & txPort.Value.ToString & "))" & _
                                    "(CONNECT_DATA =" & _
                                    "(SERVER = DEDICATED)(" & IIf(rbServiceName.Checked, rbServiceName.Text, rbSID.Text) & " = " & txServiceSID.Text & ")))"
            End If
        End If
    End Sub

    Private Sub rbSID_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSID.CheckedChanged

    End Sub

    Private Sub txPort_ValueChanged(sender As System.Object, e As System.EventArgs) Handles txPort.ValueChanged
        If (formLoading = 0) Then
            loadConnectionString()
        End If
    End Sub

    Private Sub txServiceSID_LostFocus(sender As Object, e As System.EventArgs) Handles txServiceSID.LostFocus
        If (formLoading = 0) Then
            loadConnectionString()
        End If
    End Sub

    Private Sub txPassword_LostFocus(sender As Object, e As System.EventArgs) Handles txPassword.LostFocus
        If (formLoading = 0) Then
            loadConnectionString()
        End If
    End Sub

    ''' <summary>
    ''' Checks the environment by opening a connection with the typed credentials. It then reuses
    ''' the same connection object for the repository and writes the row with a MERGE. The form
    ''' closes only after the MERGE succeeds; any failure leaves it open with the error shown.
    ''' </summary>
    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click
        If IsNothing(encrypter) Then
            encrypter = New Encrypt()
        End If
        Dim currMessage As New MyMessageBox()
        Dim environmentType As Short
        ' The type code comes from the checked radio button's Tag, parsed as an integer; PROD is
        ' used whenever neither DEV nor TEST is checked.
        If rbDEV.Checked Then
            environmentType = CShort(Integer.Parse(CStr(rbDEV.Tag)))
        ElseIf rbTEST.Checked Then
            environmentType = CShort(Integer.Parse(CStr(rbTEST.Tag)))
        Else
            environmentType = CShort(Integer.Parse(CStr(rbPROD.Tag)))
        End If
        Using connection As OracleConnection = New OracleConnection()
            ' User ID and Password are appended to the alias or descriptor only for this test
            ' connection; the connection string saved below holds no credentials.
            connection.ConnectionString = txtConnString.Text & ";User ID=" & txUserName.Text & ";Password=" & txPassword.Text
            Try
                currMessage.fnShowMessage("Trying to connect to environment...", 0)
                connection.Open()
                If connection.State = ConnectionState.Open Then
                    'SAVE ENV
                    currMessage.fnShowMessageNoSleep("OK! Trying to connect to repository...", 0)
                    currMessage.label.Refresh()
                    ' The environment connection is closed before its connection string is
                    ' replaced, since ADO.NET does not allow changing it on an open connection.
                    connection.Close()
                    connection.ConnectionString = encrypter.decrypt(Global.Deployment.SettingsAccess.Settings.envRepoConnString)
                    Try
                        connection.Open()
                    Catch ex As Exception
                        MsgBox("Failed connecting to repository connection string, with error:" & ex.Message, MsgBoxStyle.SystemModal)

                    End Try
                    If connection.State = ConnectionState.Open Then
                        Using mergeCommand As OracleCommand = New OracleCommand()
                            mergeCommand.Connection = connection
                            ' Parameters bind by name, so the ones added below match their
                            ' placeholders regardless of order; ODP.NET otherwise binds by
                            ' position.
                            mergeCommand.BindByName = True
                            mergeCommand.CommandType = CommandType.Text
                            ' An ENVIRONMENT_ID that matches no row, including a null one, inserts
                            ' a new row numbered by SEQ_DBMAN_ENVIRONMENTS; a match updates that
                            ' row. On update, NVL keeps the stored connection string, password,
                            ' project and type when the new value is null. Name, user, active flag
                            ' and schema are always overwritten.
                            mergeCommand.CommandText = _
    "
MERGE INTO DBMAN_ENVIRONMENTS e
USING ( SELECT :ENVIRONMENT_ID AS ENVIRONMENT_ID, :ENVIRONMENT_NAME AS ENVIRONMENT_NAME, :ENVIRONMENT_CONNECTION_STRING AS ENVIRONMENT_CONNECTION_STRING, :ENVIRONMENT_USER AS ENVIRONMENT_USER, :ENVIRONMENT_PASSWORD AS ENVIRONMENT_PASSWORD, :IS_ACTIVE AS IS_ACTIVE, :PROJECT_ID as PROJECT_ID, :ENVIRONMENT_TYPE as ENVIRONMENT_TYPE, :SCHEMA_NAME AS SCHEMA_NAME FROM DUAL )rs 
ON (rs.ENVIRONMENT_ID = e.ENVIRONMENT_ID )
WHEN NOT MATCHED THEN INSERT 
(ENVIRONMENT_ID, ENVIRONMENT_NAME, ENVIRONMENT_CONNECTION_STRING, ENVIRONMENT_USER, ENVIRONMENT_PASSWORD, IS_ACTIVE, PROJECT_ID, ENVIRONMENT_TYPE, SCHEMA_NAME)
VALUES (SEQ_DBMAN_ENVIRONMENTS.NEXTVAL, rs.ENVIRONMENT_NAME, rs.ENVIRONMENT_CONNECTION_STRING, rs.ENVIRONMENT_USER, rs.ENVIRONMENT_PASSWORD, rs.IS_ACTIVE, rs.PROJECT_ID, rs.ENVIRONMENT_TYPE, rs.SCHEMA_NAME)
WHEN MATCHED THEN UPDATE SET 
e.ENVIRONMENT_NAME = rs.ENVIRONMENT_NAME,
e.ENVIRONMENT_CONNECTION_STRING=NVL(rs.ENVIRONMENT_CONNECTION_STRING,e.ENVIRONMENT_CONNECTION_STRING),
e.ENVIRONMENT_USER=rs.ENVIRONMENT_USER,
e.ENVIRONMENT_PASSWORD=NVL(rs.ENVIRONMENT_PASSWORD,e.ENVIRONMENT_PASSWORD),
e.IS_ACTIVE = rs.IS_ACTIVE,
e.PROJECT_ID=NVL(rs.PROJECT_ID,e.PROJECT_ID),
e.ENVIRONMENT_TYPE=NVL(rs.ENVIRONMENT_TYPE,e.ENVIRONMENT_TYPE),
e.SCHEMA_NAME=rs.SCHEMA_NAME"
                            With mergeCommand.Parameters
                                .Add("ENVIRONMENT_ID", Oracle.ManagedDataAccess.Client.OracleDbType.Int32).Direction = ParameterDirection.Input
                                ' An ID of -1 marks a new environment and is sent as null, which
                                ' the ON clause never matches, so the MERGE inserts. Non-numeric
                                ' text makes Integer.Parse throw into the outer handler.
                                mergeCommand.Parameters("ENVIRONMENT_ID").Value = IIf(Integer.Parse(txEnvironmentID.Text) = -1, System.DBNull.Value, Integer.Parse(txEnvironmentID.Text))
                                .Add("ENVIRONMENT_NAME", Oracle.ManagedDataAccess.Client.OracleDbType.Varchar2, 100).Direction = ParameterDirection.Input

                                mergeCommand.Parameters("ENVIRONMENT_NAME").Value = txEnvironmentName.Text
                                .Add("ENVIRONMENT_CONNECTION_STRING", Oracle.ManagedDataAccess.Client.OracleDbType.Varchar2, 1000).Direction = ParameterDirection.Input
                                mergeCommand.Parameters("ENVIRONMENT_CONNECTION_STRING").Value = txtConnString.Text
                                .Add("ENVIRONMENT_USER", Oracle.ManagedDataAccess.Client.OracleDbType.Varchar2, 100).Direction = ParameterDirection.Input

                                mergeCommand.Parameters("ENVIRONMENT_USER").Value = txUserName.Text
                                .Add("ENVIRONMENT_PASSWORD", Oracle.ManagedDataAccess.Client.OracleDbType.Varchar2, 250).Direction = ParameterDirection.Input
                                ' Only the encrypted form of the password is sent to the
                                ' repository.
                                mergeCommand.Parameters("ENVIRONMENT_PASSWORD").Value = encrypter.encrypt(txPassword.Text)
                                .Add("IS_ACTIVE", Oracle.ManagedDataAccess.Client.OracleDbType.Int32).Direction = ParameterDirection.Input
                                mergeCommand.Parameters("IS_ACTIVE").Value = IIf(chkEnvironmentActive.Checked, 1, 0)
                                .Add("PROJECT_ID", Oracle.ManagedDataAccess.Client.OracleDbType.Int32).Direction = ParameterDirection.Input
                                ' SelectedValue is the PROJECT_ID of the chosen row from
                                ' g_projectsMasterList.
                                mergeCommand.Parameters("PROJECT_ID").Value = Integer.Parse(CStr(cbEnvironmentProject.SelectedValue))
                                .Add("ENVIRONMENT_TYPE", Oracle.ManagedDataAccess.Client.OracleDbType.Int32).Direction = ParameterDirection.Input
                                mergeCommand.Parameters("ENVIRONMENT_TYPE").Value = environmentType
                                .Add("SCHEMA_NAME", Oracle.ManagedDataAccess.Client.OracleDbType.Varchar2, 50).Direction = ParameterDirection.Input
                                mergeCommand.Parameters("SCHEMA_NAME").Value = txEnvironmentSchema.Text
                                Try
                                    mergeCommand.ExecuteNonQuery()
                                    currMessage.fnShowMessage("Saved!", 1)
                                    Me.Close()
                                Catch ex As Exception
                                    MsgBox("Failed inserting environment, with error:" & ex.Message, MsgBoxStyle.Critical)
                                End Try
                            End With


                        End Using

                    End If

                End If

            Catch ex As Exception
                ' Reached by a failed environment connection and also by any other exception in
                ' the Try that no closer handler catches, such as a parse error.
                MsgBox("Failed connecting to environment, with error:" & ex.Message, MsgBoxStyle.Critical)
            End Try
        End Using
    End Sub

    Private Sub DeployManagerEnvironmentManagement_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub txHostName_LostFocus(sender As System.Object, e As System.EventArgs) Handles txHostName.LostFocus
        If (formLoading = 0) Then
            loadConnectionString()
        End If
    End Sub

    Private Sub rbServiceName_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbServiceName.CheckedChanged
        If (formLoading = 0) Then
            loadConnectionString()
        End If
    End Sub

    Private Sub txServiceSID_LostFocus_1(sender As System.Object, e As System.EventArgs) Handles txServiceSID.LostFocus
        If (formLoading = 0) Then
            loadConnectionString()
        End If
    End Sub

    Private Sub rbTEST_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbTEST.CheckedChanged
        If rbTEST.Checked Then
            ' Rewrites the environment name for the new type, so "APP_DEV" becomes "APP_TEST".
            ' Replace compares case-sensitively by default, so "app_dev" is left alone; unchecking
            ' changes nothing.
            txEnvironmentName.Text = Replace(txEnvironmentName.Text, "DEV", "TEST")
        End If
    End Sub

    Private Sub rbPROD_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbPROD.CheckedChanged
        If rbPROD.Checked Then
            ' As for TEST: "APP_DEV" becomes "APP_PROD", and only an upper-case "DEV" is replaced.
            txEnvironmentName.Text = Replace(txEnvironmentName.Text, "DEV", "PROD")
        End If
    End Sub
End Class
