''' <summary>
''' A small status window. fnShowMessage shows the text and, for a number of seconds above 0,
''' keeps it that long and then hides it; fnShowMessageNoSleep shows the text and returns at once.
''' </summary>
Public Class MyMessageBox

    Public Sub fnShowMessage(ByVal message As String, ByVal seconds As Integer)
        fnShowMessageNoSleep(message, seconds)
        If seconds > 0 Then
            System.Threading.Thread.Sleep(seconds * 1000)
            Me.Hide()
        End If
    End Sub

    Public Sub fnShowMessageNoSleep(ByVal message As String, ByVal seconds As Integer)
        label.Text = message
        Me.Show()
        Application.DoEvents()
        Me.Refresh()
    End Sub

End Class
