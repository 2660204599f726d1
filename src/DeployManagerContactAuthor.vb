Imports System.Configuration
Imports System.IO
Imports System.Net.Mail

''' <summary>
''' Questions and license info: sends the message to the author. The author's address is the
''' ContactAuthorEmail app setting and the delivery the smtp settings of DeployManager.exe.config;
''' the pickup folder lies under Documents\DeployManager.
''' </summary>
Public Class DeployManagerContactAuthor

    Private Sub btSend_Click(sender As Object, e As EventArgs) Handles btSend.Click
        Try
            Dim settings = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), System.Net.Configuration.SmtpSection)
            Using client As New SmtpClient()
                client.DeliveryMethod = settings.DeliveryMethod
                If client.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory Then
                    client.PickupDirectoryLocation = Path.Combine(FileIO.SpecialDirectories.MyDocuments, "DeployManager", settings.SpecifiedPickupDirectory.PickupDirectoryLocation)
                    Directory.CreateDirectory(client.PickupDirectoryLocation)
                End If
                Using message As New MailMessage(tbFrom.Text, ConfigurationManager.AppSettings("ContactAuthorEmail"), cbSubject.Text, tbMailBody.Text)
                    client.Send(message)
                End Using
            End Using
            MsgBox("Your message has been sent.", MsgBoxStyle.Information, Me.Text)
            Me.Close()
        Catch ex As Exception
            MsgBox("Sending failed: " & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

End Class
