<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeployManagerNewRepo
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
        Me.txDataSource = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txUserName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txPassword = New System.Windows.Forms.TextBox()
        Me.btTestConnection = New System.Windows.Forms.Button()
        Me.btCreateRepository = New System.Windows.Forms.Button()
        Me.btSave = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 18)
        Me.Label1.Text = "Data source:"
        '
        'txDataSource
        '
        Me.txDataSource.Location = New System.Drawing.Point(95, 12)
        Me.txDataSource.Name = "txDataSource"
        Me.txDataSource.Size = New System.Drawing.Size(377, 20)
        Me.txDataSource.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 18)
        Me.Label2.Text = "User:"
        '
        'txUserName
        '
        Me.txUserName.Location = New System.Drawing.Point(95, 38)
        Me.txUserName.Name = "txUserName"
        Me.txUserName.Size = New System.Drawing.Size(180, 20)
        Me.txUserName.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 18)
        Me.Label3.Text = "Password:"
        '
        'txPassword
        '
        Me.txPassword.Location = New System.Drawing.Point(95, 64)
        Me.txPassword.Name = "txPassword"
        Me.txPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txPassword.Size = New System.Drawing.Size(180, 20)
        Me.txPassword.TabIndex = 2
        '
        'btTestConnection
        '
        Me.btTestConnection.Location = New System.Drawing.Point(95, 98)
        Me.btTestConnection.Name = "btTestConnection"
        Me.btTestConnection.Size = New System.Drawing.Size(120, 25)
        Me.btTestConnection.TabIndex = 3
        Me.btTestConnection.Text = "Test connection"
        Me.btTestConnection.UseVisualStyleBackColor = True
        '
        'btCreateRepository
        '
        Me.btCreateRepository.Location = New System.Drawing.Point(224, 98)
        Me.btCreateRepository.Name = "btCreateRepository"
        Me.btCreateRepository.Size = New System.Drawing.Size(120, 25)
        Me.btCreateRepository.TabIndex = 4
        Me.btCreateRepository.Text = "Create repository"
        Me.btCreateRepository.UseVisualStyleBackColor = True
        '
        'btSave
        '
        Me.btSave.Location = New System.Drawing.Point(352, 98)
        Me.btSave.Name = "btSave"
        Me.btSave.Size = New System.Drawing.Size(120, 25)
        Me.btSave.TabIndex = 5
        Me.btSave.Text = "Save"
        Me.btSave.UseVisualStyleBackColor = True
        '
        'DeployManagerNewRepo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 135)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txDataSource)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txUserName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txPassword)
        Me.Controls.Add(Me.btTestConnection)
        Me.Controls.Add(Me.btCreateRepository)
        Me.Controls.Add(Me.btSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DeployManagerNewRepo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DeployManager repository"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txDataSource As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txPassword As System.Windows.Forms.TextBox
    Friend WithEvents btTestConnection As System.Windows.Forms.Button
    Friend WithEvents btCreateRepository As System.Windows.Forms.Button
    Friend WithEvents btSave As System.Windows.Forms.Button
End Class
