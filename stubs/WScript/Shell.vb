' Stand-in for the WScript.Shell COM object of Windows Script Host: Popup only.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace WScript
    <ComVisible(True), ProgId("WScript.Shell")>
    Public Class Shell
        ' Shows text with the buttons of type's low bits (0 OK, 1 OK/Cancel, 2 Abort/Retry/Ignore, 3 Yes/No/Cancel,
        ' 4 Yes/No, 5 Retry/Cancel) and returns the button's code (OK 1 ... No 7, as DialogResult), or -1 when
        ' secondsToWait (0 = no limit) ran out.
        Public Function Popup(text As String, Optional secondsToWait As Integer = 0, Optional title As String = "Windows Script Host", Optional type As Integer = 0) As Integer
            ' Only the low four bits of type are read, so the real Popup's icon flags (16 to 64)
            ' and default-button flags (256, 512) have no effect here; the first button is always
            ' the default.
            Dim buttons = {"OK", "OK Cancel", "Abort Retry Ignore", "Yes No Cancel", "Yes No", "Retry Cancel"}((type And 15) Mod 6).Split(" "c)
            Dim timedOut = False
            Using f As New Form With {.Text = title, .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False,
                                      .StartPosition = FormStartPosition.CenterScreen, .TopMost = True, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink},
                  timer As New Timer With {.Interval = Math.Max(1, secondsToWait) * 1000}
                Dim layout As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .Padding = New Padding(10)}
                layout.Controls.Add(New Label With {.Text = text, .AutoSize = True, .MaximumSize = New Size(480, 0), .Margin = New Padding(3, 3, 3, 12)})
                Dim row As New FlowLayoutPanel With {.AutoSize = True}
                For Each name In buttons
                    row.Controls.Add(New Button With {.Text = name, .DialogResult = [Enum].Parse(GetType(DialogResult), name)})
                Next
                layout.Controls.Add(row)
                f.Controls.Add(layout)
                f.AcceptButton = row.Controls(0)
                AddHandler timer.Tick, Sub()
                                           timedOut = True
                                           f.Close()
                                       End Sub
                timer.Enabled = secondsToWait > 0
                Dim result = f.ShowDialog()
                Return If(timedOut, -1, CInt(result))
            End Using
        End Function
    End Class
End Namespace
