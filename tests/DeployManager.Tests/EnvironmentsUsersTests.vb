Imports DeployManager

''' <summary>
''' Each test starts the program and drives the Environments and Users tabs. The results are then
''' checked in the repository.
''' </summary>
Public Class EnvironmentsUsersTests

    Private Const Repo As String = ProgramHarness.RepoConnection

    ' Fills the environment dialog when it shows, presses VERIFY and, if it stays open (refused), CLOSE.
    Private Shared Sub OnEnvironmentDialog(ByVal h As ProgramHarness, ByVal name As String, ByVal password As String, ByVal fill As Action(Of DeployManagerEnvironmentManagement))
        h.OnDialog(Of DeployManagerEnvironmentManagement)(Sub(d)
                                                               fill(d)
                                                               d.txEnvironmentName.Text = name
                                                               d.txUserName.Text = "APP"
                                                               d.txEnvironmentSchema.Text = "APP"
                                                               d.txPassword.Text = password
                                                               d.btnSave.PerformClick()
                                                               If d.Visible Then d.Button1.PerformClick()
                                                           End Sub)
    End Sub

    Private Shared Function Names(ByVal grid As DataGridView, ByVal column As String) As String()
        ' Values come back in grid row order, with CStr turning each cell into text.
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(column).Value)).ToArray()
    End Function

    <Fact>
    Public Sub EnvironmentsTabCreatesEditsDuplicatesAndCopiesToNewProject()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            main.TabControl1.SelectedTab = main.TabEnvironments
            ' DEV is taken from the alias list, and the asserted connection string becomes "Data
            ' Source=DEV".
            OnEnvironmentDialog(h, "DEV", "app", Sub(d) d.cbTNSNames.SelectedIndex = d.cbTNSNames.FindString("DEV"))
            ProgramHarness.Click(main.btNewEnvironment)
            ' Without an alias: host, port and service name build the DESCRIPTION.
            OnEnvironmentDialog(h, "TEST", "app", Sub(d)
                                                      ' Choosing the TEST type stores environment type 2,
                                                      ' as the edited row's "2 TEST1 1 2" shows.
                                                      d.rbTEST.Checked = True
                                                      d.cbUseTNSNames.Checked = False
                                                      d.txHostName.Text = "localhost"
                                                      d.txServiceSID.Text = "TEST"
                                                      d.txPort.Value = 1522
                                                  End Sub)
            ProgramHarness.Click(main.btNewEnvironment)
            Assert.Equal({"DEV", "TEST"}, Names(main.sDataGridEnvironments, "ENVIRONMENT_NAME"))
            ' The stored strings are trimmed before comparing, so surrounding whitespace does not
            ' matter.
            Assert.Equal({"Data Source=DEV", "Data Source=(DESCRIPTION =(ADDRESS = (PROTOCOL = TCP)(HOST = localhost)(PORT = 1522))(CONNECT_DATA =(SERVER = DEDICATED)(SERVICE_NAME = TEST)))"}, Names(main.sDataGridEnvironments, "ENVIRONMENT_CONNECTION_STRING").Select(Function(c) c.Trim()))
            ' The password is stored encrypted, and Encrypt.decrypt must return the typed text.
            Assert.Equal("app", New Encrypt().decrypt(h.Query(Repo, "SELECT ENVIRONMENT_PASSWORD FROM DBMAN_ENVIRONMENTS WHERE ENVIRONMENT_NAME = 'TEST'").Rows(0)(0)))

            ' After a refresh both environments fill the source list, and the target defaults to
            ' TEST.
            h.ClickAndLoad(main, main.imDeployManagerButtonRefresh)
            Assert.Equal({"DEV", "TEST"}, CType(main.cbDeployManagerSourceDatabaseEnvironment.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ENVIRONMENT_NAME"))))
            Assert.Equal("TEST", main.cbDeployManagerTargetDatabaseEnvironment.Text)

            ' Edit: the dialog opens on the row and its MERGE updates that row.
            main.TabControl1.SelectedTab = main.TabEnvironments
            Dim opened As String = Nothing
            ' fill runs before the helper overwrites the fields, so opened captures the row as
            ' loaded: id 2, its connection string and its decrypted password.
            OnEnvironmentDialog(h, "TEST1", "app", Sub(d) opened = d.txEnvironmentID.Text & d.txtConnString.Text & d.txPassword.Text)
            ProgramHarness.DoubleClickCell(main.sDataGridEnvironments, "ENVIRONMENT_NAME", 1)
            Assert.StartsWith("2Data Source=(DESCRIPTION", opened)
            Assert.EndsWith("app", opened)
            Dim rows = h.Query(Repo, "SELECT ENVIRONMENT_ID, ENVIRONMENT_NAME, PROJECT_ID, ENVIRONMENT_TYPE FROM DBMAN_ENVIRONMENTS ORDER BY 1")
            ' The row keeps id 2 under the new name, and the count stays at 2, so the save updated
            ' the row rather than adding one.
            Assert.Equal("2 TEST1 1 2", String.Join(" ", rows.Rows(1).ItemArray))
            Assert.Equal(2, rows.Rows.Count)

            ' With only that row's cell current, the copy duplicates just that row.
            main.sDataGridEnvironments.CurrentCell = main.sDataGridEnvironments(2, 1)
            ProgramHarness.Click(main.pbCopy)
            Assert.Equal({"DEV", "TEST1", "TEST1"}, Names(main.sDataGridEnvironments, "ENVIRONMENT_NAME"))

            ' The copy-all option takes every environment into the newly named project.
            main.rbCopyAllEnvironments.Checked = True
            main.txCopyProjectName.Text = "PROJECT-X"
            ProgramHarness.Click(main.pbCopy)
            h.WaitForLoad(main)
            Assert.Equal("DEV TEST1 TEST1", String.Join(" ", h.Query(Repo, "SELECT e.ENVIRONMENT_NAME FROM DBMAN_ENVIRONMENTS e JOIN DBMAN_PROJECTS p ON p.PROJECT_ID = e.PROJECT_ID WHERE p.PROJECT_NAME = 'PROJECT-X' ORDER BY 1").Rows.Cast(Of DataRow).Select(Function(r) r(0))))
            Assert.Contains("PROJECT-X", CType(main.cbDeployManagerProject.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("PROJECT_NAME"))))
            ' The copying administrator keeps the rights in the new project.
            Assert.Equal(1, CInt(h.Query(Repo, "SELECT c.IS_ADMIN FROM DBMAN_PROJECT_CONTRIBUTORS c JOIN DBMAN_PROJECTS p ON p.PROJECT_ID = c.PROJECT_ID WHERE p.PROJECT_NAME = 'PROJECT-X'").Rows(0)(0)))
        End Using
    End Sub

    <Fact>
    Public Sub UsersTabAddsUserAndContributorAndSavesRights()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            main.TabControl1.SelectedTab = main.TabAppUsers
            ' The login is asked for in a plain input box.
            h.OnDialog(Of Form)(Sub(f)
                                    ' The input box is found by its only TextBox and its OK
                                    ' button.
                                    f.Controls.OfType(Of TextBox).Single().Text = "CORP\jdoe"
                                    f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                End Sub)
            ProgramHarness.Click(main.btUserAdminAddNew)
            Dim users = Names(main.sDataGridUsers, "LOGIN")
            Assert.Contains("CORP\jdoe", users)
            ' The new login gets a contributor row with initials "jd".
            Assert.Equal("jd", h.Query(Repo, "SELECT CONTRIBUTOR_INITIALS FROM DBMAN_CONTRIBUTORS WHERE LOGIN = 'CORP\jdoe'").Rows(0)(0))

            ' The current cell picks the new login's row as the user to add as a contributor.
            main.sDataGridUsers.CurrentCell = main.sDataGridUsers(1, Array.IndexOf(users, "CORP\jdoe"))
            ProgramHarness.Click(main.btUserAdminAddNewProjContributor)
            ' A second click with the same row selected adds no duplicate, so the login appears
            ' once.
            ProgramHarness.Click(main.btUserAdminAddNewProjContributor)
            Dim logins = Names(main.sDataGridContributingUsers, "LOGIN")
            Assert.Equal(1, logins.Count(Function(l) l = "CORP\jdoe"))

            Dim grid = main.sDataGridContributingUsers
            grid.CurrentCell = grid("IS_WRITER", Array.IndexOf(logins, "CORP\jdoe"))
            grid.CurrentCell.Value = 1
            ' The repository path is edited in the same row as IS_WRITER.
            grid("PROJECT_CONTRIBUTOR_FILE_REPO", grid.CurrentCell.RowIndex).Value = "/tmp/jdoe"
            ' Initials of two users in the all-users grid, the second still in edit.
            Dim all = main.sDataGridUsers
            all.CurrentCell = all("CONTRIBUTOR_INITIALS", Array.IndexOf(users, "CORP\jdoe"))
            all.CurrentCell.Value = "JX"
            all.CurrentCell = all("CONTRIBUTOR_INITIALS", Array.IndexOf(users, My.User.Name))
            ' The second initials edit is left uncommitted in the cell when the focus moves.
            all.CurrentCell.Value = "ME"
            ' Moving the focus inside the tab keeps the unsaved edits and the hidden key columns.
            main.btUserAdminAddNewUserContributorSave.Focus()
            grid.Focus()
            Assert.False(grid.Columns("PROJECT_CONTRIBUTOR_ID").Visible)
            ProgramHarness.Click(main.btUserAdminAddNewUserContributorSave)
            ' The row saves as reader 1, writer 1, admin 0 with the edited repository path.
            Assert.Equal("1 1 0 /tmp/jdoe", String.Join(" ", h.Query(Repo, "SELECT pc.IS_READER, pc.IS_WRITER, pc.IS_ADMIN, pc.PROJECT_CONTRIBUTOR_FILE_REPO FROM DBMAN_PROJECT_CONTRIBUTORS pc JOIN DBMAN_CONTRIBUTORS c ON c.CONTRIBUTOR_ID = pc.CONTRIBUTOR_ID WHERE c.LOGIN = 'CORP\jdoe'").Rows(0).ItemArray))
            ' Leaving the tab and returning reloads the grid, so both initials must have been
            ' saved.
            main.TabControl1.SelectedTab = main.TabEnvironments
            main.TabControl1.SelectedTab = main.TabAppUsers
            Assert.Equal({"ME", "JX"}, {My.User.Name, "CORP\jdoe"}.Select(Function(u) main.sDataGridUsers("CONTRIBUTOR_INITIALS", Array.IndexOf(Names(main.sDataGridUsers, "LOGIN"), u)).Value))
            ' All initials sorted give exactly "JX ME", so the repository holds only these two
            ' contributors.
            Assert.Equal("JX ME", String.Join(" ", h.Query(Repo, "SELECT CONTRIBUTOR_INITIALS FROM DBMAN_CONTRIBUTORS ORDER BY 1").Rows.Cast(Of DataRow).Select(Function(r) r(0))))
        End Using
    End Sub

    <Fact>
    Public Sub RefusedConnectionIsNotSaved()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            h.AddEnvironment(1, "DEV", 1)
            h.Query("Data Source=DEV;User ID=APP;Password=app", "SELECT 1 FROM DUAL")
            main.TabControl1.SelectedTab = main.TabEnvironments
            ' The wrong password makes VERIFY fail with ORA-01017. The dialog stays visible and
            ' the helper closes it.
            OnEnvironmentDialog(h, "DEV2", "wrong", Sub(d) Return)
            ProgramHarness.DoubleClickCell(main.sDataGridEnvironments, "ENVIRONMENT_NAME", 0)
            ' An unknown alias fails with ORA-12154, so neither refused environment reaches the
            ' grid.
            OnEnvironmentDialog(h, "NOPE", "app", Sub(d) d.txtConnString.Text = "Data Source=NOPE")
            ProgramHarness.Click(main.btNewEnvironment)
            Assert.Contains(h.Messages, Function(m) m.Contains("ORA-01017"))
            Assert.Contains(h.Messages, Function(m) m.Contains("ORA-12154"))
            Assert.Equal({"DEV"}, Names(main.sDataGridEnvironments, "ENVIRONMENT_NAME"))
        End Using
    End Sub

    <Fact>
    Public Sub NonAdministratorIsRefusedAndLimitedToOwnRowFileRepository()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            h.AddEnvironment(1, "DEV", 1)
            ' Clearing IS_ADMIN for every contributor makes the current user a non-administrator.
            h.Query(Repo, "UPDATE DBMAN_PROJECT_CONTRIBUTORS SET IS_ADMIN = 0")
            ' A second contributor gives the grid a row that belongs to another user.
            h.Query(Repo, "INSERT INTO DBMAN_CONTRIBUTORS (CONTRIBUTOR_ID, LOGIN, IS_ACTIVE, WIN_MERGE_CMD_PATH) VALUES (9, 'CORP\other', 1, 'x')")
            h.Query(Repo, "INSERT INTO DBMAN_PROJECT_CONTRIBUTORS (PROJECT_CONTRIBUTOR_ID, PROJECT_ID, CONTRIBUTOR_ID) VALUES (9, 1, 9)")
            h.ClickAndLoad(main, main.imDeployManagerButtonRefresh)
            main.TabControl1.SelectedTab = main.TabEnvironments
            ' The counter proves that none of the actions below opens the environment dialog.
            Dim dialogs As Integer = 0
            h.OnDialog(Of DeployManagerEnvironmentManagement)(Sub(d)
                                                               dialogs += 1
                                                               d.Close()
                                                           End Sub)
            ProgramHarness.Click(main.btNewEnvironment)
            ProgramHarness.DoubleClickCell(main.sDataGridEnvironments, "ENVIRONMENT_NAME", 0)
            main.sDataGridEnvironments.CurrentCell = main.sDataGridEnvironments(2, 0)
            ProgramHarness.Click(main.pbCopy)
            main.TabControl1.SelectedTab = main.TabAppUsers
            main.sDataGridUsers.CurrentCell = main.sDataGridUsers(1, 0)
            ProgramHarness.Click(main.btUserAdminAddNew)
            ProgramHarness.Click(main.btUserAdminAddNewProjContributor)
            Assert.Equal(0, dialogs)
            Assert.Equal(4, h.Messages.Where(Function(m) m.StartsWith("You are not authorized to")).Count())
            ' The counts are one environment, two contributors and two project contributors, the
            ' same as before the refused actions.
            Assert.Equal("1 2 2", String.Join(" ", h.Query(Repo, "SELECT (SELECT COUNT(*) FROM DBMAN_ENVIRONMENTS), (SELECT COUNT(*) FROM DBMAN_CONTRIBUTORS), (SELECT COUNT(*) FROM DBMAN_PROJECT_CONTRIBUTORS) FROM DUAL").Rows(0).ItemArray))

            ' Own row: rights and active flag locked, file repository open; another's row: read-only.
            Dim grid = main.sDataGridContributingUsers
            ' The grid holds two rows, so 1 - own is the index of the other user's row.
            Dim own As Integer = Array.IndexOf(Names(grid, "LOGIN"), My.User.Name)
            grid.CurrentCell = grid("LOGIN", own)
            Assert.True({"IS_ADMIN", "IS_READER", "IS_WRITER", "IS_TESTER", "IS_ACTIVE"}.All(Function(c) grid(c, own).ReadOnly))
            Assert.False(grid("PROJECT_CONTRIBUTOR_FILE_REPO", own).ReadOnly)
            grid.CurrentCell = grid("LOGIN", 1 - own)
            Assert.True(grid.Rows(1 - own).ReadOnly)
            ' Moving to the other user's row shows the refusal text in the tab's message box.
            Assert.Equal("You cannot edit other users without administrator privilege.", main.txUserAdminErorMsg.Text)
        End Using
    End Sub

End Class
