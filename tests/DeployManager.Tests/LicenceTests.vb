Imports System.IO
Imports DeployManager

Public Class LicenceTests

    <Fact>
    Public Sub EmptyAndWrongKeysAreRefusedAndTheTrialLimitsStay()
        ' Each ProgramHarness begins as a first run, with settings reset, the program's registry
        ' tree deleted and a repository created through its dialog, so the status checked below is
        ' that of a fresh trial.
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            ' Both keys go through the same validate click, and each refusal raises one message
            ' box that the harness records and closes, which gives the count of 2 below.
            For Each key In {"", "0000-000-000-000-000-0000-000000000000"}
                main.TextBoxKey.Text = key
                ProgramHarness.Click(main.ButtonValidate)
            Next
            Assert.Equal(2, h.Messages.Where(Function(m) m = "The key appears to be incorrect!").Count())
            ' OpenSubKey returns Nothing for a missing key, so the program must have created the
            ' key by now, while GetValue's default makes this pass whether USERID is absent or
            ' stored blank.
            Assert.Equal("", Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Miveto\DBDeployManager").GetValue("USERID", "").ToString())
            ' Every trial row limit reads this status.
            Assert.Equal("You have 25 days remaining in your free trial period.", main.TextBlockStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TrialStartedTwentyFiveDaysAgoHasExpired()
        Using h As New ProgramHarness
            h.StartProgram()
            ' Writes today minus 25 days, encrypted in yyyyMMdd form, into the setting that the
            ' restart reads; since a fresh start shows 25 days remaining, 25 elapsed days leave
            ' none.
            Global.Deployment.SettingsAccess.Settings.envRepoID = New Encrypt().encrypt(Date.Today.AddDays(-25).ToString("yyyyMMdd"))
            ' Clearing the default Form1 makes a new instance load, on the same settings and
            ' repository.
            Dim main As Form1 = h.StartProgramAgain()
            Assert.Equal("Your trial has expired.", main.TextBlockStatus.Text)
            ' An expired trial also disables the deploy tab, not just the status text.
            Assert.False(main.TabDeploy.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub FirstLoadOfATrialRunIsLimited()
        Using h As New ProgramHarness
            h.StartProgram()
            h.AddEnvironment(1, "DEV", 1)
            ' The 44 views are created directly in the DEV schema, after the first start, so only
            ' the restart below loads them.
            For i = 1 To 44
                h.Query("Data Source=DEV;User ID=APP;Password=app", "CREATE OR REPLACE VIEW V_" & i & " AS SELECT 1 AS X FROM DUAL")
            Next
            Dim main As Form1 = h.StartProgramAgain()
            ' Only 29 of the 44 views reach the tree and the comparison grid, because the trial
            ' limits the first load; both counts must equal that limit rather than the number
            ' created.
            Assert.Equal(29, main.TreeViewDatabase.Nodes(0).Nodes.Count)
            Assert.Equal(29, main.sDataGridEnvironmentsComparison.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ContactFormDeliversMessageWithContactId()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            Dim mailDir As String = Path.Combine(FileIO.SpecialDirectories.MyDocuments, "DeployManager", "Mail")
            ' The handler runs when the contact dialog shows, through BeginInvoke from the harness
            ' timer, so message boxes raised by Send are still answered.
            h.OnDialog(Of DeployManagerContactAuthor)(Sub(d)
                                                          d.tbFrom.Text = "user@example.com"
                                                          d.btSend.PerformClick()
                                                          d.Close()
                                                      End Sub)
            ' LinkLabelLinkClickedEventArgs(Nothing) stands for a click on the label as a whole,
            ' with no particular link.
            ProgramHarness.Raise(main.txContactUsForm, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(Nothing))
            ' The failure text joins every recorded message, so an error box raised during sending
            ' shows in the report.
            Assert.True(Directory.Exists(mailDir), String.Join("|", h.Messages))
            Dim mail As String = File.ReadAllText(Directory.GetFiles(mailDir).Last())
            Assert.Contains("author@deploymanager.example", mail)
            Assert.Contains("Contact id: ", mail)
        End Using
    End Sub

    <Fact>
    Public Sub StepsRecorderLinkRecordsTheScreen()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            ' The stubs folder lies five levels above the test binaries, and it is put first on a
            ' ':'-separated PATH so its steps recorder is found before any other.
            Dim stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "StepsRecorder"))
            Environment.SetEnvironmentVariable("PATH", stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
            Environment.SetEnvironmentVariable("PSR_SNAPS", "1")
            ProgramHarness.Raise(main.txStepsRecorder, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(Nothing))
            Dim docs As String = Path.Combine(FileIO.SpecialDirectories.MyDocuments, "DeployManager")
            ' Recording runs outside the test's thread, and a gif can exist before it is written,
            ' so the wait is for a non-empty file, for at most 60 seconds.
            h.WaitFor(Function() Directory.GetFiles(docs, "StepsRecorder-*.gif").Any(Function(f) New FileInfo(f).Length > 0))
            Assert.NotEmpty(Directory.GetFiles(docs, "StepsRecorder-*.gif"))
        End Using
    End Sub

End Class
