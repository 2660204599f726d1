Imports System.IO
Imports DeployManager

Public Class StartTests

    <Fact>
    Public Sub FirstStartCreatesRepositoryAndLoadsDefaultProject()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            Assert.Contains("Application started", File.ReadAllText(Path.Combine(FileIO.SpecialDirectories.MyDocuments, "DeployManager", "log.txt")))
            Assert.Equal(ProgramHarness.RepoConnection, New Encrypt().decrypt(Global.Deployment.SettingsAccess.Settings.envRepoConnString))
            Assert.Equal(1, h.Query(ProgramHarness.RepoConnection, "SELECT * FROM DBMAN_CONTRIBUTORS WHERE LOGIN = :1", My.User.Name).Rows.Count)
            Assert.NotNull(main.cbDeployManagerProject.SelectedValue)
        End Using
    End Sub

End Class
