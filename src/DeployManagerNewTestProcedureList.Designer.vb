<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeployManagerNewTestProcedureList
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
        Me.sDataGridCreateTestProcedures = New System.Windows.Forms.DataGridView()
        CType(Me.sDataGridCreateTestProcedures, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sDataGridCreateTestProcedures
        '
        Me.sDataGridCreateTestProcedures.AllowUserToAddRows = False
        Me.sDataGridCreateTestProcedures.AllowUserToDeleteRows = False
        Me.sDataGridCreateTestProcedures.AllowUserToResizeRows = False
        Me.sDataGridCreateTestProcedures.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.sDataGridCreateTestProcedures.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.sDataGridCreateTestProcedures.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.sDataGridCreateTestProcedures.BackgroundColor = System.Drawing.SystemColors.Control
        Me.sDataGridCreateTestProcedures.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.sDataGridCreateTestProcedures.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.sDataGridCreateTestProcedures.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.sDataGridCreateTestProcedures.GridColor = System.Drawing.SystemColors.Control
        Me.sDataGridCreateTestProcedures.Location = New System.Drawing.Point(2, 3)
        Me.sDataGridCreateTestProcedures.Name = "sDataGridCreateTestProcedures"
        Me.sDataGridCreateTestProcedures.ReadOnly = True
        Me.sDataGridCreateTestProcedures.RowHeadersVisible = False
        Me.sDataGridCreateTestProcedures.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.sDataGridCreateTestProcedures.Size = New System.Drawing.Size(602, 103)
        Me.sDataGridCreateTestProcedures.TabIndex = 52
        '
        'DeployManagerNewTestProcedureList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(606, 108)
        Me.Controls.Add(Me.sDataGridCreateTestProcedures)
        Me.Name = "DeployManagerNewTestProcedureList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Double click a procedure"
        Me.TopMost = True
        CType(Me.sDataGridCreateTestProcedures, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents sDataGridCreateTestProcedures As System.Windows.Forms.DataGridView
End Class
