<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeployManagerTestProgressResults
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
        Me.components = New System.ComponentModel.Container()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.Chart1 = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.pbTestResults = New System.Windows.Forms.ProgressBar()
        Me.pbErrorQuery = New System.Windows.Forms.PictureBox()
        Me.pbLongestQuery = New System.Windows.Forms.PictureBox()
        Me.ToolTipErrorQuery = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipLongestQuery = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 18)
        Me.Label1.Text = "Test group"
        Me.txTestGroupNumber = New System.Windows.Forms.TextBox()
        Me.txTestGroupNumber.Location = New System.Drawing.Point(105, 12)
        Me.txTestGroupNumber.Name = "txTestGroupNumber"
        Me.txTestGroupNumber.ReadOnly = True
        Me.txTestGroupNumber.Size = New System.Drawing.Size(120, 20)
        Me.txTestGroupNumber.Text = ""
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label2.Location = New System.Drawing.Point(12, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 18)
        Me.Label2.Text = "Progress"
        Me.txTestProgressText = New System.Windows.Forms.TextBox()
        Me.txTestProgressText.Location = New System.Drawing.Point(105, 38)
        Me.txTestProgressText.Name = "txTestProgressText"
        Me.txTestProgressText.ReadOnly = True
        Me.txTestProgressText.Size = New System.Drawing.Size(460, 20)
        Me.txTestProgressText.Text = ""
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label3.Location = New System.Drawing.Point(12, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(90, 18)
        Me.Label3.Text = "Runs"
        Me.txNumOfTests = New System.Windows.Forms.TextBox()
        Me.txNumOfTests.Location = New System.Drawing.Point(105, 64)
        Me.txNumOfTests.Name = "txNumOfTests"
        Me.txNumOfTests.ReadOnly = True
        Me.txNumOfTests.Size = New System.Drawing.Size(120, 20)
        Me.txNumOfTests.Text = "0"
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label4.Location = New System.Drawing.Point(12, 93)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 18)
        Me.Label4.Text = "Errors"
        Me.txNumOfErrors = New System.Windows.Forms.TextBox()
        Me.txNumOfErrors.Location = New System.Drawing.Point(105, 90)
        Me.txNumOfErrors.Name = "txNumOfErrors"
        Me.txNumOfErrors.ReadOnly = True
        Me.txNumOfErrors.Size = New System.Drawing.Size(120, 20)
        Me.txNumOfErrors.Text = "0"
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label5.Location = New System.Drawing.Point(12, 119)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(90, 18)
        Me.Label5.Text = "Min [sec]"
        Me.txMinDur = New System.Windows.Forms.TextBox()
        Me.txMinDur.Location = New System.Drawing.Point(105, 116)
        Me.txMinDur.Name = "txMinDur"
        Me.txMinDur.ReadOnly = True
        Me.txMinDur.Size = New System.Drawing.Size(120, 20)
        Me.txMinDur.Text = "999999"
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label6.Location = New System.Drawing.Point(12, 145)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(90, 18)
        Me.Label6.Text = "Max [sec]"
        Me.txMaxDur = New System.Windows.Forms.TextBox()
        Me.txMaxDur.Location = New System.Drawing.Point(105, 142)
        Me.txMaxDur.Name = "txMaxDur"
        Me.txMaxDur.ReadOnly = True
        Me.txMaxDur.Size = New System.Drawing.Size(120, 20)
        Me.txMaxDur.Text = "0"
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label7.Location = New System.Drawing.Point(12, 171)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 18)
        Me.Label7.Text = "Average [sec]"
        Me.txAvgDur = New System.Windows.Forms.TextBox()
        Me.txAvgDur.Location = New System.Drawing.Point(105, 168)
        Me.txAvgDur.Name = "txAvgDur"
        Me.txAvgDur.ReadOnly = True
        Me.txAvgDur.Size = New System.Drawing.Size(120, 20)
        Me.txAvgDur.Text = "0"
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label8.Location = New System.Drawing.Point(12, 197)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(90, 18)
        Me.Label8.Text = "Median [sec]"
        Me.txMedianDur = New System.Windows.Forms.TextBox()
        Me.txMedianDur.Location = New System.Drawing.Point(105, 194)
        Me.txMedianDur.Name = "txMedianDur"
        Me.txMedianDur.ReadOnly = True
        Me.txMedianDur.Size = New System.Drawing.Size(120, 20)
        Me.txMedianDur.Text = "0"
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label9.Location = New System.Drawing.Point(12, 223)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(90, 18)
        Me.Label9.Text = "Total [sec]"
        Me.txTotalDur = New System.Windows.Forms.TextBox()
        Me.txTotalDur.Location = New System.Drawing.Point(105, 220)
        Me.txTotalDur.Name = "txTotalDur"
        Me.txTotalDur.ReadOnly = True
        Me.txTotalDur.Size = New System.Drawing.Size(120, 20)
        Me.txTotalDur.Text = "0"
        '
        'pbErrorQuery
        '
        Me.pbErrorQuery.BackColor = System.Drawing.Color.MistyRose
        Me.pbErrorQuery.Location = New System.Drawing.Point(230, 90)
        Me.pbErrorQuery.Name = "pbErrorQuery"
        Me.pbErrorQuery.Size = New System.Drawing.Size(18, 18)
        '
        'pbLongestQuery
        '
        Me.pbLongestQuery.BackColor = System.Drawing.Color.Khaki
        Me.pbLongestQuery.Location = New System.Drawing.Point(230, 142)
        Me.pbLongestQuery.Name = "pbLongestQuery"
        Me.pbLongestQuery.Size = New System.Drawing.Size(18, 18)
        '
        'pbTestResults
        '
        Me.pbTestResults.Location = New System.Drawing.Point(12, 250)
        Me.pbTestResults.Name = "pbTestResults"
        Me.pbTestResults.Size = New System.Drawing.Size(553, 18)
        '
        'Chart1
        '
        ChartArea1.Name = "ChartArea1"
        Me.Chart1.ChartAreas.Add(ChartArea1)
        Series1.Name = "Series1"
        Me.Chart1.Series.Add(Series1)
        Me.Chart1.Location = New System.Drawing.Point(12, 276)
        Me.Chart1.Name = "Chart1"
        Me.Chart1.Size = New System.Drawing.Size(553, 300)
        '
        'DeployManagerTestProgressResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(577, 588)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txTestGroupNumber)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txTestProgressText)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txNumOfTests)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txNumOfErrors)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txMinDur)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txMaxDur)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txAvgDur)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txMedianDur)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txTotalDur)
        Me.Controls.Add(Me.pbErrorQuery)
        Me.Controls.Add(Me.pbLongestQuery)
        Me.Controls.Add(Me.pbTestResults)
        Me.Controls.Add(Me.Chart1)
        Me.Name = "DeployManagerTestProgressResults"
        Me.Text = "Test progress and results"
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txTestGroupNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txTestProgressText As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txNumOfTests As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txNumOfErrors As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txMinDur As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txMaxDur As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txAvgDur As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txMedianDur As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txTotalDur As System.Windows.Forms.TextBox
    Friend WithEvents Chart1 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents pbTestResults As System.Windows.Forms.ProgressBar
    Friend WithEvents pbErrorQuery As System.Windows.Forms.PictureBox
    Friend WithEvents pbLongestQuery As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTipErrorQuery As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipLongestQuery As System.Windows.Forms.ToolTip
End Class
