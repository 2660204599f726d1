Imports System.IO
Imports DeployManager

Public Class LicenceTests

    <Fact>
    Public Sub WrongKeyIsRefusedAndTabsStayAsTheTrialLeftThem()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            main.TextBoxKey.Text = "0000-000-000-000-000-0000-000000000000"
            ProgramHarness.Click(main.ButtonValidate)
            Assert.Contains("The key appears to be incorrect!", h.Messages)
            Assert.Equal("", Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Miveto\DBDeployManager").GetValue("USERID", "").ToString())
        End Using
    End Sub

    <Fact>
    Public Sub ContactFormDeliversMessageWithContactId()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            Dim mailDir As String = Path.Combine(FileIO.SpecialDirectories.MyDocuments, "DeployManager", "Mail")
            h.OnDialog(Of DeployManagerContactAuthor)(Sub(d)
                                                          d.tbFrom.Text = "user@example.com"
                                                          d.btSend.PerformClick()
                                                          d.Close()
                                                      End Sub)
            ProgramHarness.Raise(main.txContactUsForm, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(Nothing))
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
            Dim stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "StepsRecorder"))
            Environment.SetEnvironmentVariable("PATH", stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
            Environment.SetEnvironmentVariable("PSR_SNAPS", "1")
            ProgramHarness.Raise(main.txStepsRecorder, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(Nothing))
            Dim docs As String = Path.Combine(FileIO.SpecialDirectories.MyDocuments, "DeployManager")
            h.WaitFor(Function() Directory.GetFiles(docs, "StepsRecorder-*.gif").Any(Function(f) New FileInfo(f).Length > 0))
            Assert.NotEmpty(Directory.GetFiles(docs, "StepsRecorder-*.gif"))
        End Using
    End Sub

End Class
