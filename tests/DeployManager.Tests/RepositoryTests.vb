Imports DeployManager

Public Class RepositoryTests

    Private Shared Function Repo(ByVal h As ProgramHarness, ByVal sql As String, ParamArray values() As Object) As DataTable
        Return h.Query(ProgramHarness.RepoConnection, sql, values)
    End Function

    <Fact>
    Public Sub SecondStartOpensTheSameProjectWithoutTheDialogAndKeepsRepoId()
        Using h As New ProgramHarness
            h.StartProgram()
            ' The first start stores a REPO_ID for the current Windows user, and it is kept for
            ' comparison after the restart.
            Dim repoId As String = Repo(h, "SELECT REPO_ID FROM DBMAN_CONTRIBUTORS WHERE LOGIN = :1", My.User.Name).Rows(0)(0)
            Dim main As Form1 = h.StartProgramAgain()
            ' One "Repository created" message across both starts shows that the restart did not
            ' show the repository dialog again.
            Assert.Equal(1, h.Messages.Where(Function(m) m.StartsWith("Repository created")).Count())
            Assert.Equal("Default project", main.cbDeployManagerProject.Text)
            ' The contributor MERGE matched: no second row, and the stored REPO_ID is kept.
            Dim rows As DataTable = Repo(h, "SELECT REPO_ID FROM DBMAN_CONTRIBUTORS WHERE LOGIN = :1", My.User.Name)
            Assert.Equal(1, rows.Rows.Count)
            Assert.Equal(repoId, rows.Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub SwitchingAndRefreshingProjectsReloadRightsAndModules()
        Using h As New ProgramHarness
            h.StartProgram()
            Repo(h, "INSERT INTO DBMAN_PROJECTS (PROJECT_ID, PROJECT_NAME, PROJECT_FILE_REPO, IS_ACTIVE) VALUES (SEQ_DBMAN_PROJECTS.NEXTVAL, 'Second', '/tmp', 1)")
            Dim second As Integer = CInt(Repo(h, "SELECT MAX(PROJECT_ID) FROM DBMAN_PROJECTS").Rows(0)(0))
            ' Every contributor is made a reader only of the second project, without tester
            ' rights, which disables the procedure tester there.
            Repo(h, "INSERT INTO DBMAN_PROJECT_CONTRIBUTORS (PROJECT_CONTRIBUTOR_ID, PROJECT_ID, CONTRIBUTOR_ID, IS_ACTIVE, IS_ADMIN, IS_READER, IS_WRITER, IS_TESTER) SELECT SEQ_DBMAN_PROJECT_CONTRIBUTORS.NEXTVAL, :1, CONTRIBUTOR_ID, 1, 0, 1, 0, 0 FROM DBMAN_CONTRIBUTORS", second)
            For Each m In {"A", "B", "C", "D", "E", "F"}
                ' Six modules, numbered from the current maximum id plus one, so that the cap of
                ' four below is actually reached.
                Repo(h, "INSERT INTO DBMAN_PROJECT_MODULES (PROJECT_MODULE_ID, PROJECT_ID, MODULE, SUBMODULE, IS_ACTIVE) VALUES ((SELECT MAX(PROJECT_MODULE_ID) + 1 FROM DBMAN_PROJECT_MODULES), :1, :2, 'x', 1)", second, m)
            Next
            ' TEST (type 1) and PROD (type 2) belong to the second project, and DEV to the default
            ' one; only the TEST schema gets V_SECOND.
            h.AddEnvironment(1, "TEST", 1, second)
            h.AddEnvironment(2, "PROD", 2, second)
            h.AddEnvironment(3, "DEV", 1)
            h.Query("Data Source=TEST;User ID=APP;Password=app", "CREATE OR REPLACE VIEW V_SECOND AS SELECT 1 AS X FROM DUAL")
            ' Set up as in use: no message box about the paths, whose wait would let the first project's load end in time.
            Repo(h, "UPDATE DBMAN_PROJECTS SET PROJECT_FILE_REPO = '/tmp'")
            Repo(h, "UPDATE DBMAN_CONTRIBUTORS SET WIN_MERGE_CMD_PATH = '/bin/sh'")
            Dim main As Form1 = h.StartProgramAgain()
            ' Switched again while the previous project still loads.
            main.cbDeployManagerProject.SelectedValue = CDec(second)
            main.cbDeployManagerProject.SelectedValue = CDec(1)
            main.cbDeployManagerProject.SelectedValue = CDec(second)
            h.WaitForLoad(main)
            Assert.False(main.rbProcedureTester.Enabled)
            ' Trial mode: the module list of the project is capped by ROWNUM < 5.
            Assert.Equal(4, main.filterModule.Items.Count)
            h.ClickAndLoad(main, main.imDeployManagerButtonRefresh)
            ' Refresh reloads the selected project rather than going back to the default one.
            Assert.Equal(second, CInt(main.cbDeployManagerProject.SelectedValue))
            Assert.Equal(4, main.filterModule.Items.Count)
            ' The second project's environments and objects, reloaded without an error.
            Assert.DoesNotContain(h.Messages, Function(m) m.StartsWith("Error"))
            ' The target is the type 2 environment of the second project, and the tree shows the
            ' view from its TEST source.
            Assert.Equal("PROD", main.cbDeployManagerTargetDatabaseEnvironment.Text)
            Assert.Equal("V_SECOND", main.TreeViewDatabase.Nodes(0).Nodes(0).Text)
        End Using
    End Sub

End Class
