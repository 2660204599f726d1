<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeployManagerEnvironmentManagement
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cbEnvironmentProject = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.chkEnvironmentActive = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txEnvironmentSchema = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txEnvironmentID = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rbPROD = New System.Windows.Forms.RadioButton()
        Me.rbTEST = New System.Windows.Forms.RadioButton()
        Me.rbDEV = New System.Windows.Forms.RadioButton()
        Me.txEnvironmentName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txPassword = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txUserName = New System.Windows.Forms.TextBox()
        Me.txTNS_NAMES_PATH = New System.Windows.Forms.Label()
        Me.cbUseTNSNames = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.cbTNSNames = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.txEnterConnString = New System.Windows.Forms.Label()
        Me.txtConnString = New System.Windows.Forms.TextBox()
        Me.PanelNonTNS = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txServiceSID = New System.Windows.Forms.TextBox()
        Me.txPort = New System.Windows.Forms.NumericUpDown()
        Me.rbServiceName = New System.Windows.Forms.RadioButton()
        Me.rbSID = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txHostName = New System.Windows.Forms.TextBox()
        Me.Panel1.SuspendLayout()
        Me.PanelNonTNS.SuspendLayout()
        CType(Me.txPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cbEnvironmentProject)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.chkEnvironmentActive)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.txEnvironmentSchema)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.txEnvironmentID)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.rbPROD)
        Me.Panel1.Controls.Add(Me.rbTEST)
        Me.Panel1.Controls.Add(Me.rbDEV)
        Me.Panel1.Controls.Add(Me.txEnvironmentName)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txPassword)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.txUserName)
        Me.Panel1.Controls.Add(Me.txTNS_NAMES_PATH)
        Me.Panel1.Controls.Add(Me.cbUseTNSNames)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.cbTNSNames)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.btnSave)
        Me.Panel1.Controls.Add(Me.txEnterConnString)
        Me.Panel1.Controls.Add(Me.txtConnString)
        Me.Panel1.Controls.Add(Me.PanelNonTNS)
        Me.Panel1.Location = New System.Drawing.Point(4, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(507, 329)
        Me.Panel1.TabIndex = 4
        '
        'cbEnvironmentProject
        '
        Me.cbEnvironmentProject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEnvironmentProject.FormattingEnabled = True
        Me.cbEnvironmentProject.Location = New System.Drawing.Point(126, 39)
        Me.cbEnvironmentProject.Name = "cbEnvironmentProject"
        Me.cbEnvironmentProject.Size = New System.Drawing.Size(135, 21)
        Me.cbEnvironmentProject.TabIndex = 41
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(5, 40)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(97, 15)
        Me.Label12.TabIndex = 40
        Me.Label12.Text = "Parent project"
        '
        'chkEnvironmentActive
        '
        Me.chkEnvironmentActive.AutoSize = True
        Me.chkEnvironmentActive.Checked = True
        Me.chkEnvironmentActive.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEnvironmentActive.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEnvironmentActive.Location = New System.Drawing.Point(435, 6)
        Me.chkEnvironmentActive.Name = "chkEnvironmentActive"
        Me.chkEnvironmentActive.Size = New System.Drawing.Size(67, 19)
        Me.chkEnvironmentActive.TabIndex = 39
        Me.chkEnvironmentActive.Text = "Active ?"
        Me.chkEnvironmentActive.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(265, 201)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(53, 15)
        Me.Label11.TabIndex = 38
        Me.Label11.Text = "Schema"
        '
        'txEnvironmentSchema
        '
        Me.txEnvironmentSchema.Location = New System.Drawing.Point(333, 198)
        Me.txEnvironmentSchema.Name = "txEnvironmentSchema"
        Me.txEnvironmentSchema.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txEnvironmentSchema.Size = New System.Drawing.Size(150, 20)
        Me.txEnvironmentSchema.TabIndex = 37
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(267, 40)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(35, 13)
        Me.Label10.TabIndex = 36
        Me.Label10.Text = "Type"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(267, 7)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(20, 13)
        Me.Label9.TabIndex = 35
        Me.Label9.Text = "ID"
        '
        'txEnvironmentID
        '
        Me.txEnvironmentID.Location = New System.Drawing.Point(306, 3)
        Me.txEnvironmentID.Name = "txEnvironmentID"
        Me.txEnvironmentID.ReadOnly = True
        Me.txEnvironmentID.Size = New System.Drawing.Size(112, 20)
        Me.txEnvironmentID.TabIndex = 34
        Me.txEnvironmentID.Text = "-1"
        Me.txEnvironmentID.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(5, 69)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(126, 15)
        Me.Label2.TabIndex = 33
        Me.Label2.Text = "Connection details"
        '
        'rbPROD
        '
        Me.rbPROD.AutoSize = True
        Me.rbPROD.Location = New System.Drawing.Point(443, 39)
        Me.rbPROD.Name = "rbPROD"
        Me.rbPROD.Size = New System.Drawing.Size(56, 17)
        Me.rbPROD.TabIndex = 32
        Me.rbPROD.Tag = "3"
        Me.rbPROD.Text = "PROD"
        Me.rbPROD.UseVisualStyleBackColor = True
        '
        'rbTEST
        '
        Me.rbTEST.AutoSize = True
        Me.rbTEST.Location = New System.Drawing.Point(371, 38)
        Me.rbTEST.Name = "rbTEST"
        Me.rbTEST.Size = New System.Drawing.Size(53, 17)
        Me.rbTEST.TabIndex = 32
        Me.rbTEST.Tag = "2"
        Me.rbTEST.Text = "TEST"
        Me.rbTEST.UseVisualStyleBackColor = True
        '
        'rbDEV
        '
        Me.rbDEV.AutoSize = True
        Me.rbDEV.Checked = True
        Me.rbDEV.Location = New System.Drawing.Point(306, 38)
        Me.rbDEV.Name = "rbDEV"
        Me.rbDEV.Size = New System.Drawing.Size(47, 17)
        Me.rbDEV.TabIndex = 31
        Me.rbDEV.TabStop = True
        Me.rbDEV.Tag = "1"
        Me.rbDEV.Text = "DEV"
        Me.rbDEV.UseVisualStyleBackColor = True
        '
        'txEnvironmentName
        '
        Me.txEnvironmentName.Location = New System.Drawing.Point(126, 4)
        Me.txEnvironmentName.Name = "txEnvironmentName"
        Me.txEnvironmentName.Size = New System.Drawing.Size(135, 20)
        Me.txEnvironmentName.TabIndex = 30
        Me.txEnvironmentName.Text = "CONN1-DEV"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(5, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(119, 15)
        Me.Label1.TabIndex = 29
        Me.Label1.Text = "Connection name"
        '
        'txPassword
        '
        Me.txPassword.Location = New System.Drawing.Point(333, 170)
        Me.txPassword.Name = "txPassword"
        Me.txPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txPassword.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txPassword.Size = New System.Drawing.Size(150, 20)
        Me.txPassword.TabIndex = 28
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(265, 173)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 15)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Password"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(265, 144)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(33, 15)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "User"
        '
        'txUserName
        '
        Me.txUserName.Location = New System.Drawing.Point(333, 141)
        Me.txUserName.Name = "txUserName"
        Me.txUserName.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txUserName.Size = New System.Drawing.Size(150, 20)
        Me.txUserName.TabIndex = 11
        '
        'txTNS_NAMES_PATH
        '
        Me.txTNS_NAMES_PATH.AutoSize = True
        Me.txTNS_NAMES_PATH.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txTNS_NAMES_PATH.Location = New System.Drawing.Point(8, 117)
        Me.txTNS_NAMES_PATH.Name = "txTNS_NAMES_PATH"
        Me.txTNS_NAMES_PATH.Size = New System.Drawing.Size(10, 13)
        Me.txTNS_NAMES_PATH.TabIndex = 10
        Me.txTNS_NAMES_PATH.Text = "-"
        '
        'cbUseTNSNames
        '
        Me.cbUseTNSNames.AutoSize = True
        Me.cbUseTNSNames.Checked = True
        Me.cbUseTNSNames.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbUseTNSNames.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbUseTNSNames.Location = New System.Drawing.Point(17, 94)
        Me.cbUseTNSNames.Name = "cbUseTNSNames"
        Me.cbUseTNSNames.Size = New System.Drawing.Size(93, 19)
        Me.cbUseTNSNames.TabIndex = 6
        Me.cbUseTNSNames.Text = "TNS Names"
        Me.cbUseTNSNames.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Image = Global.Deployment.LocalizedResources.exit1
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.Location = New System.Drawing.Point(268, 292)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(96, 34)
        Me.Button1.TabIndex = 8
        Me.Button1.Text = "        CLOSE"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'cbTNSNames
        '
        Me.cbTNSNames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTNSNames.FormattingEnabled = True
        Me.cbTNSNames.Location = New System.Drawing.Point(247, 91)
        Me.cbTNSNames.Name = "cbTNSNames"
        Me.cbTNSNames.Size = New System.Drawing.Size(221, 21)
        Me.cbTNSNames.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(133, 95)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(112, 15)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Connection entries:"
        '
        'btnSave
        '
        Me.btnSave.Image = Global.Deployment.LocalizedResources.verify
        Me.btnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSave.Location = New System.Drawing.Point(137, 292)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(96, 35)
        Me.btnSave.TabIndex = 6
        Me.btnSave.Text = "     VERIFY"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'txEnterConnString
        '
        Me.txEnterConnString.AutoSize = True
        Me.txEnterConnString.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txEnterConnString.Location = New System.Drawing.Point(3, 231)
        Me.txEnterConnString.Name = "txEnterConnString"
        Me.txEnterConnString.Size = New System.Drawing.Size(154, 15)
        Me.txEnterConnString.TabIndex = 5
        Me.txEnterConnString.Text = "Generated conection string"
        '
        'txtConnString
        '
        Me.txtConnString.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtConnString.Location = New System.Drawing.Point(4, 249)
        Me.txtConnString.Multiline = True
        Me.txtConnString.Name = "txtConnString"
        Me.txtConnString.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtConnString.Size = New System.Drawing.Size(489, 37)
        Me.txtConnString.TabIndex = 0
        '
        'PanelNonTNS
        '
        Me.PanelNonTNS.Controls.Add(Me.Label8)
        Me.PanelNonTNS.Controls.Add(Me.txServiceSID)
        Me.PanelNonTNS.Controls.Add(Me.txPort)
        Me.PanelNonTNS.Controls.Add(Me.rbServiceName)
        Me.PanelNonTNS.Controls.Add(Me.rbSID)
        Me.PanelNonTNS.Controls.Add(Me.Label7)
        Me.PanelNonTNS.Controls.Add(Me.Label6)
        Me.PanelNonTNS.Controls.Add(Me.txHostName)
        Me.PanelNonTNS.Enabled = False
        Me.PanelNonTNS.Location = New System.Drawing.Point(6, 134)
        Me.PanelNonTNS.Name = "PanelNonTNS"
        Me.PanelNonTNS.Size = New System.Drawing.Size(253, 87)
        Me.PanelNonTNS.TabIndex = 27
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.7!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(8, 60)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(79, 15)
        Me.Label8.TabIndex = 31
        Me.Label8.Text = "Service / SID:"
        '
        'txServiceSID
        '
        Me.txServiceSID.Location = New System.Drawing.Point(94, 59)
        Me.txServiceSID.Name = "txServiceSID"
        Me.txServiceSID.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txServiceSID.Size = New System.Drawing.Size(147, 20)
        Me.txServiceSID.TabIndex = 30
        Me.txServiceSID.Tag = "SERVICE_NAME"
        '
        'txPort
        '
        Me.txPort.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.txPort.Location = New System.Drawing.Point(39, 34)
        Me.txPort.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.txPort.Minimum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txPort.Name = "txPort"
        Me.txPort.Size = New System.Drawing.Size(49, 20)
        Me.txPort.TabIndex = 24
        Me.txPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txPort.Value = New Decimal(New Integer() {1521, 0, 0, 0})
        '
        'rbServiceName
        '
        Me.rbServiceName.AutoSize = True
        Me.rbServiceName.Checked = True
        Me.rbServiceName.Location = New System.Drawing.Point(94, 35)
        Me.rbServiceName.Name = "rbServiceName"
        Me.rbServiceName.Size = New System.Drawing.Size(108, 17)
        Me.rbServiceName.TabIndex = 25
        Me.rbServiceName.TabStop = True
        Me.rbServiceName.Tag = "SERVICE_NAME"
        Me.rbServiceName.Text = "SERVICE_NAME"
        Me.rbServiceName.UseVisualStyleBackColor = True
        '
        'rbSID
        '
        Me.rbSID.AutoSize = True
        Me.rbSID.Location = New System.Drawing.Point(204, 34)
        Me.rbSID.Name = "rbSID"
        Me.rbSID.Size = New System.Drawing.Size(43, 17)
        Me.rbSID.TabIndex = 26
        Me.rbSID.Tag = "SID"
        Me.rbSID.Text = "SID"
        Me.rbSID.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.7!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(7, 34)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 15)
        Me.Label7.TabIndex = 29
        Me.Label7.Text = "Port:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.7!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(7, 9)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(35, 15)
        Me.Label6.TabIndex = 28
        Me.Label6.Text = "Host:"
        '
        'txHostName
        '
        Me.txHostName.Location = New System.Drawing.Point(44, 8)
        Me.txHostName.Name = "txHostName"
        Me.txHostName.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txHostName.Size = New System.Drawing.Size(197, 20)
        Me.txHostName.TabIndex = 28
        '
        'DeployManagerEnvironmentManagement
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(514, 345)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Name = "DeployManagerEnvironmentManagement"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Create / Edit environment"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelNonTNS.ResumeLayout(False)
        Me.PanelNonTNS.PerformLayout()
        CType(Me.txPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txEnvironmentSchema As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txEnvironmentID As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rbPROD As System.Windows.Forms.RadioButton
    Friend WithEvents rbTEST As System.Windows.Forms.RadioButton
    Friend WithEvents rbDEV As System.Windows.Forms.RadioButton
    Friend WithEvents txEnvironmentName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txUserName As System.Windows.Forms.TextBox
    Friend WithEvents txTNS_NAMES_PATH As System.Windows.Forms.Label
    Friend WithEvents cbUseTNSNames As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents cbTNSNames As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents txEnterConnString As System.Windows.Forms.Label
    Friend WithEvents txtConnString As System.Windows.Forms.TextBox
    Friend WithEvents PanelNonTNS As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txServiceSID As System.Windows.Forms.TextBox
    Friend WithEvents txPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents rbServiceName As System.Windows.Forms.RadioButton
    Friend WithEvents rbSID As System.Windows.Forms.RadioButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txHostName As System.Windows.Forms.TextBox
    Friend WithEvents chkEnvironmentActive As System.Windows.Forms.CheckBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cbEnvironmentProject As System.Windows.Forms.ComboBox
End Class
