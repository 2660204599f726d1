<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeployManagerDependencyAnalysis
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
        Me.components = New System.ComponentModel.Container()
        Me.sDataGridDependencyComparison = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txObjectToAnalyze = New System.Windows.Forms.Label()
        Me.BindingSource1 = New System.Windows.Forms.BindingSource(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        CType(Me.sDataGridDependencyComparison, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sDataGridDependencyComparison
        '
        Me.sDataGridDependencyComparison.AllowUserToAddRows = False
        Me.sDataGridDependencyComparison.AllowUserToDeleteRows = False
        Me.sDataGridDependencyComparison.AllowUserToResizeRows = False
        Me.sDataGridDependencyComparison.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.sDataGridDependencyComparison.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.sDataGridDependencyComparison.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.sDataGridDependencyComparison.BackgroundColor = System.Drawing.SystemColors.Control
        Me.sDataGridDependencyComparison.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.sDataGridDependencyComparison.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.sDataGridDependencyComparison.GridColor = System.Drawing.SystemColors.Control
        Me.sDataGridDependencyComparison.Location = New System.Drawing.Point(3, 47)
        Me.sDataGridDependencyComparison.Margin = New System.Windows.Forms.Padding(4)
        Me.sDataGridDependencyComparison.Name = "sDataGridDependencyComparison"
        Me.sDataGridDependencyComparison.RowHeadersVisible = False
        Me.sDataGridDependencyComparison.Size = New System.Drawing.Size(811, 356)
        Me.sDataGridDependencyComparison.TabIndex = 39
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 17)
        Me.Label1.TabIndex = 40
        Me.Label1.Text = "Objects used in "
        '
        'txObjectToAnalyze
        '
        Me.txObjectToAnalyze.AutoSize = True
        Me.txObjectToAnalyze.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.txObjectToAnalyze.Location = New System.Drawing.Point(120, 13)
        Me.txObjectToAnalyze.Name = "txObjectToAnalyze"
        Me.txObjectToAnalyze.Size = New System.Drawing.Size(13, 17)
        Me.txObjectToAnalyze.TabIndex = 41
        Me.txObjectToAnalyze.Text = "-"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.AutoSize = True
        Me.Panel1.Location = New System.Drawing.Point(821, 47)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(766, 356)
        Me.Panel1.TabIndex = 42
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(827, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(127, 17)
        Me.Label2.TabIndex = 43
        Me.Label2.Text = "Preview DDL script"
        '
        'DeployManagerDependencyAnalysis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1613, 408)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.txObjectToAnalyze)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.sDataGridDependencyComparison)
        Me.Name = "DeployManagerDependencyAnalysis"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Dependency Object Analysis"
        CType(Me.sDataGridDependencyComparison, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents sDataGridDependencyComparison As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As Label
    Friend WithEvents txObjectToAnalyze As Label
    Friend WithEvents BindingSource1 As BindingSource
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label2 As Label
End Class
