<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeployManagerScriptWorkNew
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeployManagerScriptWorkNew))
        Me.GroupBoxDeployScriptNew = New System.Windows.Forms.GroupBox()
        Me.btScriptWorkDBObject2Script = New System.Windows.Forms.Button()
        Me.scriptWorkPriority = New System.Windows.Forms.NumericUpDown()
        Me.txtDeployScriptWorkID = New System.Windows.Forms.TextBox()
        Me.btNewScriptWorkEditLink = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txScriptWorkDBPackageProcedure = New System.Windows.Forms.TextBox()
        Me.scriptWorkLink = New System.Windows.Forms.LinkLabel()
        Me.cbScriptWorkContributor = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDeployScriptProjectID = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.scriptWorkPercOfCompletion = New System.Windows.Forms.NumericUpDown()
        Me.btScriptWorkRemoveSelected = New System.Windows.Forms.Button()
        Me.btScriptWorkClearAll = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.DeployScriptAssociatedCheckedList = New System.Windows.Forms.CheckedListBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cbScriptWorkProjectModule = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cbScriptWorkWorkType = New System.Windows.Forms.ComboBox()
        Me.txScriptWorkLastChangeDate = New System.Windows.Forms.TextBox()
        Me.btnDeployScriptDiscontinue = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnDeployScriptSave = New System.Windows.Forms.Button()
        Me.btnDeployScriptClose = New System.Windows.Forms.Button()
        Me.tbScriptWorkDescription = New System.Windows.Forms.RichTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBoxDeployScriptNew.SuspendLayout()
        CType(Me.scriptWorkPriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.scriptWorkPercOfCompletion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBoxDeployScriptNew
        '
        Me.GroupBoxDeployScriptNew.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.GroupBoxDeployScriptNew.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxDeployScriptNew.BackColor = System.Drawing.Color.Transparent
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.btScriptWorkDBObject2Script)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.scriptWorkPriority)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.txtDeployScriptWorkID)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.btNewScriptWorkEditLink)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Label11)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.txScriptWorkDBPackageProcedure)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.scriptWorkLink)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.cbScriptWorkContributor)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Label2)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.txtDeployScriptProjectID)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Label1)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.scriptWorkPercOfCompletion)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.btScriptWorkRemoveSelected)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.btScriptWorkClearAll)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Label10)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.DeployScriptAssociatedCheckedList)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Label9)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.cbScriptWorkProjectModule)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Label8)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.cbScriptWorkWorkType)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.txScriptWorkLastChangeDate)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.btnDeployScriptDiscontinue)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Label7)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Label6)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Button3)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Label5)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.btnDeployScriptSave)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.btnDeployScriptClose)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.tbScriptWorkDescription)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Label4)
        Me.GroupBoxDeployScriptNew.Controls.Add(Me.Label3)
        Me.GroupBoxDeployScriptNew.Location = New System.Drawing.Point(16, 15)
        Me.GroupBoxDeployScriptNew.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBoxDeployScriptNew.Name = "GroupBoxDeployScriptNew"
        Me.GroupBoxDeployScriptNew.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBoxDeployScriptNew.Size = New System.Drawing.Size(855, 449)
        Me.GroupBoxDeployScriptNew.TabIndex = 8
        Me.GroupBoxDeployScriptNew.TabStop = False
        Me.GroupBoxDeployScriptNew.Text = "Script work "
        '
        'btScriptWorkDBObject2Script
        '
        Me.btScriptWorkDBObject2Script.Location = New System.Drawing.Point(693, 122)
        Me.btScriptWorkDBObject2Script.Margin = New System.Windows.Forms.Padding(4)
        Me.btScriptWorkDBObject2Script.Name = "btScriptWorkDBObject2Script"
        Me.btScriptWorkDBObject2Script.Size = New System.Drawing.Size(145, 25)
        Me.btScriptWorkDBObject2Script.TabIndex = 33
        Me.btScriptWorkDBObject2Script.Text = "Add code to script"
        Me.btScriptWorkDBObject2Script.UseVisualStyleBackColor = True
        '
        'scriptWorkPriority
        '
        Me.scriptWorkPriority.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.scriptWorkPriority.Location = New System.Drawing.Point(641, 38)
        Me.scriptWorkPriority.Margin = New System.Windows.Forms.Padding(4)
        Me.scriptWorkPriority.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.scriptWorkPriority.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.scriptWorkPriority.Name = "scriptWorkPriority"
        Me.scriptWorkPriority.Size = New System.Drawing.Size(65, 22)
        Me.scriptWorkPriority.TabIndex = 26
        Me.scriptWorkPriority.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.scriptWorkPriority.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'txtDeployScriptWorkID
        '
        Me.txtDeployScriptWorkID.Location = New System.Drawing.Point(729, 37)
        Me.txtDeployScriptWorkID.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDeployScriptWorkID.Name = "txtDeployScriptWorkID"
        Me.txtDeployScriptWorkID.ReadOnly = True
        Me.txtDeployScriptWorkID.Size = New System.Drawing.Size(108, 22)
        Me.txtDeployScriptWorkID.TabIndex = 7
        Me.txtDeployScriptWorkID.Text = "0"
        Me.txtDeployScriptWorkID.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btNewScriptWorkEditLink
        '
        Me.btNewScriptWorkEditLink.Location = New System.Drawing.Point(25, 124)
        Me.btNewScriptWorkEditLink.Margin = New System.Windows.Forms.Padding(4)
        Me.btNewScriptWorkEditLink.Name = "btNewScriptWorkEditLink"
        Me.btNewScriptWorkEditLink.Size = New System.Drawing.Size(72, 23)
        Me.btNewScriptWorkEditLink.TabIndex = 32
        Me.btNewScriptWorkEditLink.Text = "Edit link"
        Me.btNewScriptWorkEditLink.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(224, 126)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(179, 17)
        Me.Label11.TabIndex = 31
        Me.Label11.Text = "DB procedure or package :"
        '
        'txScriptWorkDBPackageProcedure
        '
        Me.txScriptWorkDBPackageProcedure.Location = New System.Drawing.Point(412, 122)
        Me.txScriptWorkDBPackageProcedure.Margin = New System.Windows.Forms.Padding(4)
        Me.txScriptWorkDBPackageProcedure.Name = "txScriptWorkDBPackageProcedure"
        Me.txScriptWorkDBPackageProcedure.Size = New System.Drawing.Size(272, 22)
        Me.txScriptWorkDBPackageProcedure.TabIndex = 30
        '
        'scriptWorkLink
        '
        Me.scriptWorkLink.AutoSize = True
        Me.scriptWorkLink.Location = New System.Drawing.Point(119, 127)
        Me.scriptWorkLink.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.scriptWorkLink.Name = "scriptWorkLink"
        Me.scriptWorkLink.Size = New System.Drawing.Size(92, 17)
        Me.scriptWorkLink.TabIndex = 29
        Me.scriptWorkLink.TabStop = True
        Me.scriptWorkLink.Text = "Link to Ticket"
        '
        'cbScriptWorkContributor
        '
        Me.cbScriptWorkContributor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbScriptWorkContributor.FormattingEnabled = True
        Me.cbScriptWorkContributor.Location = New System.Drawing.Point(109, 33)
        Me.cbScriptWorkContributor.Margin = New System.Windows.Forms.Padding(4)
        Me.cbScriptWorkContributor.Name = "cbScriptWorkContributor"
        Me.cbScriptWorkContributor.Size = New System.Drawing.Size(167, 24)
        Me.cbScriptWorkContributor.TabIndex = 28
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(583, 42)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 17)
        Me.Label2.TabIndex = 27
        Me.Label2.Text = "Priority :"
        '
        'txtDeployScriptProjectID
        '
        Me.txtDeployScriptProjectID.Location = New System.Drawing.Point(501, 0)
        Me.txtDeployScriptProjectID.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDeployScriptProjectID.Name = "txtDeployScriptProjectID"
        Me.txtDeployScriptProjectID.ReadOnly = True
        Me.txtDeployScriptProjectID.Size = New System.Drawing.Size(145, 22)
        Me.txtDeployScriptProjectID.TabIndex = 25
        Me.txtDeployScriptProjectID.Text = "0"
        Me.txtDeployScriptProjectID.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtDeployScriptProjectID.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(673, 81)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 17)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Progress [%] :"
        '
        'scriptWorkPercOfCompletion
        '
        Me.scriptWorkPercOfCompletion.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.scriptWorkPercOfCompletion.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.scriptWorkPercOfCompletion.Location = New System.Drawing.Point(772, 78)
        Me.scriptWorkPercOfCompletion.Margin = New System.Windows.Forms.Padding(4)
        Me.scriptWorkPercOfCompletion.Name = "scriptWorkPercOfCompletion"
        Me.scriptWorkPercOfCompletion.Size = New System.Drawing.Size(65, 22)
        Me.scriptWorkPercOfCompletion.TabIndex = 23
        Me.scriptWorkPercOfCompletion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btScriptWorkRemoveSelected
        '
        Me.btScriptWorkRemoveSelected.BackColor = System.Drawing.Color.Gainsboro
        Me.btScriptWorkRemoveSelected.Location = New System.Drawing.Point(543, 258)
        Me.btScriptWorkRemoveSelected.Margin = New System.Windows.Forms.Padding(4)
        Me.btScriptWorkRemoveSelected.Name = "btScriptWorkRemoveSelected"
        Me.btScriptWorkRemoveSelected.Size = New System.Drawing.Size(148, 28)
        Me.btScriptWorkRemoveSelected.TabIndex = 22
        Me.btScriptWorkRemoveSelected.Text = "Remove Selected"
        Me.btScriptWorkRemoveSelected.UseVisualStyleBackColor = False
        Me.btScriptWorkRemoveSelected.Visible = False
        '
        'btScriptWorkClearAll
        '
        Me.btScriptWorkClearAll.Location = New System.Drawing.Point(413, 258)
        Me.btScriptWorkClearAll.Margin = New System.Windows.Forms.Padding(4)
        Me.btScriptWorkClearAll.Name = "btScriptWorkClearAll"
        Me.btScriptWorkClearAll.Size = New System.Drawing.Size(100, 28)
        Me.btScriptWorkClearAll.TabIndex = 21
        Me.btScriptWorkClearAll.Text = "Clear All"
        Me.btScriptWorkClearAll.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(753, 17)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(66, 17)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "Work ID :"
        '
        'DeployScriptAssociatedCheckedList
        '
        Me.DeployScriptAssociatedCheckedList.HorizontalScrollbar = True
        Me.DeployScriptAssociatedCheckedList.Location = New System.Drawing.Point(19, 300)
        Me.DeployScriptAssociatedCheckedList.Margin = New System.Windows.Forms.Padding(4)
        Me.DeployScriptAssociatedCheckedList.Name = "DeployScriptAssociatedCheckedList"
        Me.DeployScriptAssociatedCheckedList.Size = New System.Drawing.Size(819, 89)
        Me.DeployScriptAssociatedCheckedList.Sorted = True
        Me.DeployScriptAssociatedCheckedList.TabIndex = 19
        Me.DeployScriptAssociatedCheckedList.UseCompatibleTextRendering = True
        Me.DeployScriptAssociatedCheckedList.UseTabStops = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(281, 82)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 17)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Module :"
        '
        'cbScriptWorkProjectModule
        '
        Me.cbScriptWorkProjectModule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbScriptWorkProjectModule.FormattingEnabled = True
        Me.cbScriptWorkProjectModule.Location = New System.Drawing.Point(349, 78)
        Me.cbScriptWorkProjectModule.Margin = New System.Windows.Forms.Padding(4)
        Me.cbScriptWorkProjectModule.Name = "cbScriptWorkProjectModule"
        Me.cbScriptWorkProjectModule.Size = New System.Drawing.Size(315, 24)
        Me.cbScriptWorkProjectModule.TabIndex = 17
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(15, 82)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(85, 17)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Work Type :"
        '
        'cbScriptWorkWorkType
        '
        Me.cbScriptWorkWorkType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbScriptWorkWorkType.FormattingEnabled = True
        Me.cbScriptWorkWorkType.Location = New System.Drawing.Point(109, 78)
        Me.cbScriptWorkWorkType.Margin = New System.Windows.Forms.Padding(4)
        Me.cbScriptWorkWorkType.Name = "cbScriptWorkWorkType"
        Me.cbScriptWorkWorkType.Size = New System.Drawing.Size(167, 24)
        Me.cbScriptWorkWorkType.TabIndex = 15
        '
        'txScriptWorkLastChangeDate
        '
        Me.txScriptWorkLastChangeDate.Location = New System.Drawing.Point(409, 36)
        Me.txScriptWorkLastChangeDate.Margin = New System.Windows.Forms.Padding(4)
        Me.txScriptWorkLastChangeDate.Name = "txScriptWorkLastChangeDate"
        Me.txScriptWorkLastChangeDate.ReadOnly = True
        Me.txScriptWorkLastChangeDate.Size = New System.Drawing.Size(164, 22)
        Me.txScriptWorkLastChangeDate.TabIndex = 14
        '
        'btnDeployScriptDiscontinue
        '
        Me.btnDeployScriptDiscontinue.BackColor = System.Drawing.Color.Firebrick
        Me.btnDeployScriptDiscontinue.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnDeployScriptDiscontinue.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeployScriptDiscontinue.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnDeployScriptDiscontinue.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnDeployScriptDiscontinue.Location = New System.Drawing.Point(20, 401)
        Me.btnDeployScriptDiscontinue.Margin = New System.Windows.Forms.Padding(0)
        Me.btnDeployScriptDiscontinue.Name = "btnDeployScriptDiscontinue"
        Me.btnDeployScriptDiscontinue.Size = New System.Drawing.Size(108, 28)
        Me.btnDeployScriptDiscontinue.TabIndex = 13
        Me.btnDeployScriptDiscontinue.Text = "Discontinue"
        Me.btnDeployScriptDiscontinue.UseVisualStyleBackColor = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(289, 38)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(114, 17)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Last change on :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(240, 263)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(41, 17)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Add :"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(284, 258)
        Me.Button3.Margin = New System.Windows.Forms.Padding(4)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(100, 28)
        Me.Button3.TabIndex = 10
        Me.Button3.Text = "Browse"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 270)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(130, 17)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Associated scripts :"
        '
        'btnDeployScriptSave
        '
        Me.btnDeployScriptSave.BackColor = System.Drawing.Color.PaleGreen
        Me.btnDeployScriptSave.Location = New System.Drawing.Point(476, 401)
        Me.btnDeployScriptSave.Margin = New System.Windows.Forms.Padding(4)
        Me.btnDeployScriptSave.Name = "btnDeployScriptSave"
        Me.btnDeployScriptSave.Size = New System.Drawing.Size(100, 28)
        Me.btnDeployScriptSave.TabIndex = 6
        Me.btnDeployScriptSave.Text = "Save"
        Me.btnDeployScriptSave.UseVisualStyleBackColor = False
        '
        'btnDeployScriptClose
        '
        Me.btnDeployScriptClose.Location = New System.Drawing.Point(244, 401)
        Me.btnDeployScriptClose.Margin = New System.Windows.Forms.Padding(4)
        Me.btnDeployScriptClose.Name = "btnDeployScriptClose"
        Me.btnDeployScriptClose.Size = New System.Drawing.Size(191, 28)
        Me.btnDeployScriptClose.TabIndex = 5
        Me.btnDeployScriptClose.Text = "Close without saving"
        Me.btnDeployScriptClose.UseVisualStyleBackColor = True
        '
        'tbScriptWorkDescription
        '
        Me.tbScriptWorkDescription.BackColor = System.Drawing.Color.LightSteelBlue
        Me.tbScriptWorkDescription.Location = New System.Drawing.Point(109, 174)
        Me.tbScriptWorkDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.tbScriptWorkDescription.MaxLength = 4000
        Me.tbScriptWorkDescription.Name = "tbScriptWorkDescription"
        Me.tbScriptWorkDescription.Size = New System.Drawing.Size(727, 73)
        Me.tbScriptWorkDescription.TabIndex = 4
        Me.tbScriptWorkDescription.Text = ""
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 174)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 17)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Description :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 42)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(86, 17)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Assigned to:"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "*.sql"
        Me.OpenFileDialog1.Filter = " SQL scripts (*.sql)|*.sql"
        Me.OpenFileDialog1.Title = "Browse script file"
        '
        'DeployManagerScriptWorkNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(879, 470)
        Me.Controls.Add(Me.GroupBoxDeployScriptNew)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "DeployManagerScriptWorkNew"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "New task"
        Me.TopMost = True
        Me.GroupBoxDeployScriptNew.ResumeLayout(False)
        Me.GroupBoxDeployScriptNew.PerformLayout()
        CType(Me.scriptWorkPriority, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.scriptWorkPercOfCompletion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxDeployScriptNew As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents DeployScriptAssociatedCheckedList As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cbScriptWorkProjectModule As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cbScriptWorkWorkType As System.Windows.Forms.ComboBox
    Friend WithEvents txScriptWorkLastChangeDate As System.Windows.Forms.TextBox
    Friend WithEvents btnDeployScriptDiscontinue As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtDeployScriptWorkID As System.Windows.Forms.TextBox
    Friend WithEvents btnDeployScriptSave As System.Windows.Forms.Button
    Friend WithEvents btnDeployScriptClose As System.Windows.Forms.Button
    Friend WithEvents tbScriptWorkDescription As System.Windows.Forms.RichTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btScriptWorkClearAll As System.Windows.Forms.Button
    Friend WithEvents btScriptWorkRemoveSelected As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents scriptWorkPercOfCompletion As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtDeployScriptProjectID As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents scriptWorkPriority As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbScriptWorkContributor As System.Windows.Forms.ComboBox
    Friend WithEvents scriptWorkLink As System.Windows.Forms.LinkLabel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txScriptWorkDBPackageProcedure As System.Windows.Forms.TextBox
    Friend WithEvents btNewScriptWorkEditLink As System.Windows.Forms.Button
    Friend WithEvents btScriptWorkDBObject2Script As System.Windows.Forms.Button
End Class
