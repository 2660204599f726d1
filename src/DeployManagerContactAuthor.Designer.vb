<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeployManagerContactAuthor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbFrom = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbSubject = New System.Windows.Forms.ComboBox()
        Me.tbMailBody = New System.Windows.Forms.TextBox()
        Me.btSend = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 18)
        Me.Label1.Text = "Your e-mail:"
        '
        'tbFrom
        '
        Me.tbFrom.Location = New System.Drawing.Point(95, 12)
        Me.tbFrom.Name = "tbFrom"
        Me.tbFrom.Size = New System.Drawing.Size(377, 20)
        Me.tbFrom.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 18)
        Me.Label2.Text = "Subject:"
        '
        'cbSubject
        '
        Me.cbSubject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSubject.Items.AddRange(New Object() {"Question", "License request", "Problem report", "Suggestion"})
        Me.cbSubject.SelectedIndex = 0
        Me.cbSubject.Location = New System.Drawing.Point(95, 39)
        Me.cbSubject.Name = "cbSubject"
        Me.cbSubject.Size = New System.Drawing.Size(377, 21)
        Me.cbSubject.TabIndex = 1
        '
        'tbMailBody
        '
        Me.tbMailBody.Location = New System.Drawing.Point(12, 68)
        Me.tbMailBody.Multiline = True
        Me.tbMailBody.Name = "tbMailBody"
        Me.tbMailBody.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbMailBody.Size = New System.Drawing.Size(460, 250)
        Me.tbMailBody.TabIndex = 2
        '
        'btSend
        '
        Me.btSend.Location = New System.Drawing.Point(397, 326)
        Me.btSend.Name = "btSend"
        Me.btSend.Size = New System.Drawing.Size(75, 25)
        Me.btSend.TabIndex = 3
        Me.btSend.Text = "Send"
        '
        'DeployManagerContactAuthor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 361)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbFrom)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbSubject)
        Me.Controls.Add(Me.tbMailBody)
        Me.Controls.Add(Me.btSend)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "DeployManagerContactAuthor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Questions and license info"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbFrom As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbSubject As System.Windows.Forms.ComboBox
    Friend WithEvents tbMailBody As System.Windows.Forms.TextBox
    Friend WithEvents btSend As System.Windows.Forms.Button
End Class
