Imports System.Text.RegularExpressions
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' Repository connection dialog shown by CheckConnection: tests a connection, creates the
''' repository on it (db_man_create_tables, then the current login as administrator of the active
''' projects) and saves the encrypted connection string in the user settings.
''' </summary>
Public Class DeployManagerNewRepo

    ''' <summary>
    ''' The data source and user are trimmed, but the password is kept exactly as typed. Test,
    ''' create and save each rebuild the string from the boxes as they stand at the moment of the
    ''' click.
    ''' </summary>
    Private Function ConnectionString() As String
        Return "Data Source=" & txDataSource.Text.Trim & ";User ID=" & txUserName.Text.Trim & ";Password=" & txPassword.Text
    End Function

    ''' <summary>
    ''' Opening the connection is the whole test. Using closes it again at once.
    ''' </summary>
    Private Sub btTestConnection_Click(sender As Object, e As EventArgs) Handles btTestConnection.Click
        Try
            Using con As New OracleConnection(ConnectionString())
                con.Open()
            End Using
            MsgBox("Connection succeeded.", MsgBoxStyle.Information, Me.Text)
        Catch ex As Exception
            MsgBox("Connection failed: " & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    Private Sub btCreateRepository_Click(sender As Object, e As EventArgs) Handles btCreateRepository.Click
        ' The variable holds the SQL being run, so the failure message can show the first 300
        ' characters of the statement that failed.
        Dim statement As String = ""
        Try
            Using con As New OracleConnection(ConnectionString())
                con.Open()
                Using cmd As OracleCommand = con.CreateCommand()
                    ' The script separates its statements with lines holding only "/".
                    For Each part As String In Regex.Split(Global.Deployment.LocalizedResources.db_man_create_tables, "^\s*/\s*$", RegexOptions.Multiline)
                        ' Carriage returns are removed from the script text. Parts that are blank
                        ' after trimming, such as text after the last "/", are not executed.
                        statement = part.Replace(vbCr, "").Trim
                        If statement.Length > 0 Then
                            cmd.CommandText = statement
                            cmd.ExecuteNonQuery()
                        End If
                    Next
                    ' The current login becomes an active administrator with every right in the
                    ' active projects. REPO_ID stays null; CheckConnection fills it.
                    cmd.BindByName = True
                    ' With binding by name, this one LOGIN parameter serves all three :LOGIN
                    ' placeholders. The initials come from the part after the backslash, so
                    ' "CORP\jdoe" gives "jd"; a login without a backslash uses its own first two
                    ' characters.
                    cmd.Parameters.Add("LOGIN", OracleDbType.Varchar2, 100).Value = My.User.Name
                    cmd.Parameters.Add("WIN_MERGE_CMD_PATH", OracleDbType.Varchar2, 1000).Value = FileIO.SpecialDirectories.MyDocuments + "\DeployManager\WinMergePortable\App\WinMerge\WinMergeU.exe"
                    ' DEFAULT_PROJECT_ID takes the lowest active project id. It stays null when
                    ' there are no active projects.
                    statement = "INSERT INTO DBMAN_CONTRIBUTORS (CONTRIBUTOR_ID, LOGIN, CONTRIBUTOR_INITIALS, IS_ACTIVE, DEFAULT_PROJECT_ID, WIN_MERGE_CMD_PATH) " &
                        "VALUES (SEQ_DBMAN_CONTRIBUTORS.NEXTVAL, :LOGIN, SUBSTR(NVL(REGEXP_SUBSTR(:LOGIN, '[^\]+', 1, 2), :LOGIN), 1, 2), 1, " &
                        "(SELECT MIN(PROJECT_ID) FROM DBMAN_PROJECTS WHERE IS_ACTIVE = 1), :WIN_MERGE_CMD_PATH)"
                    cmd.CommandText = statement
                    cmd.ExecuteNonQuery()
                    ' The parameters are cleared so the next statement is bound with only the
                    ' LOGIN it uses.
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("LOGIN", OracleDbType.Varchar2, 100).Value = My.User.Name
                    ' This joins every active project with this login's contributor row, giving
                    ' one fully privileged row per active project.
                    statement = "INSERT INTO DBMAN_PROJECT_CONTRIBUTORS (PROJECT_CONTRIBUTOR_ID, PROJECT_ID, CONTRIBUTOR_ID, IS_ACTIVE, IS_ADMIN, IS_READER, IS_WRITER, IS_TESTER) " &
                        "SELECT SEQ_DBMAN_PROJECT_CONTRIBUTORS.NEXTVAL, p.PROJECT_ID, c.CONTRIBUTOR_ID, 1, 1, 1, 1, 1 " &
                        "FROM DBMAN_PROJECTS p, DBMAN_CONTRIBUTORS c WHERE p.IS_ACTIVE = 1 AND c.LOGIN = :LOGIN"
                    cmd.CommandText = statement
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ' Nothing is saved at this point. The connection takes effect only after Save stores
            ' it.
            MsgBox("Repository created. Save the connection to use it.", MsgBoxStyle.Information, Me.Text)
        Catch ex As Exception
            ' Statements that ran before the failing one stay executed.
            MsgBox("Creating the repository failed: " & ex.Message & vbNewLine & vbNewLine & Strings.Left(statement, 300), MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    Private Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click
        ' The encryptor generates a new IV on each call, so saving the same connection twice
        ' stores different text. CheckRepositoryConnection decrypts this setting at startup.
        Global.Deployment.SettingsAccess.Settings.envRepoConnString = New Encrypt().encrypt(ConnectionString())
        Global.Deployment.SettingsAccess.Settings.Save()
        Me.Close()
    End Sub

End Class
