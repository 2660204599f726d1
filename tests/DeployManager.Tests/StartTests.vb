Imports System.IO
Imports DeployManager

''' <summary>
''' Each case opens a ProgramHarness in a Using block, so whatever the harness sets up for a start
''' is disposed when the case ends, even if an assertion fails.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub FirstStartCreatesRepositoryAndLoadsDefaultProject()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            Assert.Contains("Application started", File.ReadAllText(Path.Combine(FileIO.SpecialDirectories.MyDocuments, "DeployManager", "log.txt")))
            ' The repository connection string is kept encrypted in the settings, and decrypting
            ' it must give back the harness connection.
            Assert.Equal(ProgramHarness.RepoConnection, New Encrypt().decrypt(Global.Deployment.SettingsAccess.Settings.envRepoConnString))
            ' A count of exactly one means the first start registers the current Windows user as a
            ' contributor a single time.
            Assert.Equal(1, h.Query(ProgramHarness.RepoConnection, "SELECT * FROM DBMAN_CONTRIBUTORS WHERE LOGIN = :1", My.User.Name).Rows.Count)
            Assert.NotNull(main.cbDeployManagerProject.SelectedValue)
        End Using
    End Sub

    <Fact>
    Public Sub StartWhoseProjectQueryFailsShowsAUsableFormWithoutProject()
        Using h As New ProgramHarness
            h.StartProgram()
            ' Dropping this table makes the project query fail when the program is started again
            ' on the same repository.
            h.Query(ProgramHarness.RepoConnection, "DROP TABLE DBMAN_PROJECT_CONTRIBUTORS")
            Dim main As Form1 = h.StartProgramAgain()
            Assert.Contains(h.Messages, Function(m) m.StartsWith("Could not connect to repository."))
            ' The failure shows up as a message, and the form is still enabled.
            Assert.True(main.Enabled)
            ' A new work item needs a project (the button of a licensed user; the trial, without project data, is expired).
            ProgramHarness.Click(main.btnNewScriptWork)
            Assert.Contains("Please select a project first.", h.Messages)
        End Using
    End Sub

End Class
