' Stand-in for System.Windows.Forms.DataVisualization.Charting's Chart: draws its series, titles and axes with GDI+.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Windows.Forms

Namespace System.Windows.Forms.DataVisualization.Charting
    Public Enum SeriesChartType
        Point = 0
        Line = 3
        Column = 10
    End Enum
    Public Enum ChartValueType
        Auto = 0
        [Double] = 1
    End Enum
    Public Enum TextOrientation
        Auto = 0
        Horizontal = 1
        Rotated90 = 2
        Rotated270 = 3
    End Enum
    Public Enum IntervalAutoMode
        FixedCount = 0
        VariableCount = 1
    End Enum
    Public Enum ChartDashStyle
        NotSet = 0
        Dash = 1
        DashDot = 2
        DashDotDot = 3
        Dot = 4
        Solid = 5
    End Enum

    Public MustInherit Class ChartNamedElement
        Public Property Name As String = ""
    End Class

    ' A list that is also indexed by the elements' names.
    Public Class ChartNamedElementCollection(Of T As ChartNamedElement)
        Inherits Collection(Of T)
        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                Dim found = Me.FirstOrDefault(Function(x) x.Name = name)
                If found Is Nothing Then Throw New ArgumentException($"A chart element with the name '{name}' could not be found.")
                Return found
            End Get
        End Property
    End Class

    Public Class ChartAreaCollection
        Inherits ChartNamedElementCollection(Of ChartArea)
    End Class
    Public Class SeriesCollection
        Inherits ChartNamedElementCollection(Of Series)
    End Class
    Public Class TitleCollection
        Inherits ChartNamedElementCollection(Of Title)
        ''' <summary>
        ''' Unlike the library, where Add(String) takes the new title's name, this stub sets the
        ''' title's Text to the argument and names it Title1, Title2 and so on.
        ''' </summary>
        Public Overloads Function Add(text As String) As Title
            Dim t As New Title With {.Name = "Title" & (Count + 1), .Text = text}
            Add(t)
            Return t
        End Function
    End Class

    Public Class ChartArea3DStyle
        ''' <summary>
        ''' Enable3D is never read in this stub, so the chart always paints flat, unlike the
        ''' library, which draws a 3D area when it is set.
        ''' </summary>
        Public Property Enable3D As Boolean
    End Class
    Public Class Grid
        Public Property Enabled As Boolean = True
    End Class
    Public Class LabelStyle
        Public Property Font As Font
    End Class

    Public Class Axis
        Public Property MajorGrid As New Grid
        Public Property LabelStyle As New LabelStyle
        Public Property Title As String = ""
        Public Property TitleAlignment As StringAlignment = StringAlignment.Center
        Public Property TextOrientation As TextOrientation
        ''' <summary>
        ''' IntervalAutoMode is ignored in this stub: the Y axis always gets at most 5 steps,
        ''' whatever mode is set.
        ''' </summary>
        Public Property IntervalAutoMode As IntervalAutoMode
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement
        Public Property BackColor As Color = Color.Empty
        Public Property ShadowColor As Color = Color.Empty
        Public Property Area3DStyle As New ChartArea3DStyle
        Public Property AxisX As New Axis
        Public Property AxisY As New Axis
    End Class

    Public Class Title
        Inherits ChartNamedElement
        Public Property Text As String = ""
        Public Property ForeColor As Color = Color.Black
        Public Property BackColor As Color = Color.Empty
        Public Property Font As Font
        Public Property BorderColor As Color = Color.Empty
        Public Property BorderDashStyle As ChartDashStyle = ChartDashStyle.Solid
    End Class

    ' X keeps what was given (it becomes the axis label); Y is stored as a number.
    Public Class DataPoint
        Public Property XValue As Object
        Public Property YValue As Double
    End Class
    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)
        Public Function AddXY(xValue As Object, yValue As Object) As Integer
            Add(New DataPoint With {.XValue = xValue, .YValue = Convert.ToDouble(yValue, CultureInfo.InvariantCulture)})
            Return Count - 1
        End Function
    End Class

    Public Class Series
        Inherits ChartNamedElement
        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property Font As Font
        Public Property LabelForeColor As Color = Color.Black
        Public Property IsValueShownAsLabel As Boolean
        Public Property XValueMember As String = ""
        Public Property YValueMembers As String = ""
        Public Property YValueType As ChartValueType
        Public ReadOnly Property Points As New DataPointCollection
    End Class

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Private Shared ReadOnly Palette As Color() = {Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(224, 64, 10), Color.FromArgb(5, 100, 146)}

        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        Public ReadOnly Property ChartAreas As New ChartAreaCollection
        Public ReadOnly Property Series As New SeriesCollection
        Public ReadOnly Property Titles As New TitleCollection

        ' The points come from Points.AddXY here (no data source), so binding only shows them.
        Public Sub DataBind()
            ' This stub only repaints, unlike the library, whose DataBind fills points from a data
            ' source through XValueMember and YValueMembers; both member properties are ignored
            ' here.
            Invalidate()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics, top = 4
            g.SmoothingMode = SmoothingMode.AntiAlias
            For Each t In Titles
                Dim f = If(t.Font, Font), size = g.MeasureString(t.Text, f)
                Dim box As New Rectangle(CInt((Width - size.Width) / 2) - 4, top, CInt(size.Width) + 8, CInt(size.Height) + 4)
                If Not t.BackColor.IsEmpty Then Using b As New SolidBrush(t.BackColor) : g.FillRectangle(b, box) : End Using
                If Not t.BorderColor.IsEmpty Then
                    Using p As New Pen(t.BorderColor)
                        If t.BorderDashStyle <> ChartDashStyle.Solid AndAlso t.BorderDashStyle <> ChartDashStyle.NotSet Then p.DashStyle = CType(t.BorderDashStyle, DashStyle)
                        g.DrawRectangle(p, box)
                    End Using
                End If
                Using b As New SolidBrush(t.ForeColor) : g.DrawString(t.Text, f, b, box.X + 4, box.Y + 2) : End Using
                top = box.Bottom + 6
            Next
            If ChartAreas.Count = 0 Then Return
            ' Only the first chart area is painted, and every series goes into it, unlike the
            ' library, which draws each area and places a series in the area it names.
            Dim area = ChartAreas(0), ax = area.AxisX, ay = area.AxisY
            Dim xFont = If(ax.LabelStyle.Font, Font), yFont = If(ay.LabelStyle.Font, Font)
            Dim plot = Rectangle.FromLTRB(If(ay.Title = "", 50, 70), top + 10, Width - 20, Height - CInt(xFont.GetHeight()) - If(ax.Title = "", 20, 40))
            If plot.Width < 10 OrElse plot.Height < 10 Then Return
            If Not area.BackColor.IsEmpty Then Using b As New SolidBrush(area.BackColor) : g.FillRectangle(b, plot) : End Using

            ' Y runs from 0 (or the lowest value) to a round maximum in 5 steps; X is one slot per point index.
            Dim all = Series.SelectMany(Function(s) s.Points).Select(Function(p) p.YValue).ToList()
            Dim lo = Math.Min(0, If(all.Count > 0, all.Min(), 0)), hi = If(all.Count > 0, all.Max(), 1)
            If hi <= lo Then hi = lo + 1
            Dim stepY = Math.Pow(10, Math.Floor(Math.Log10((hi - lo) / 5)))
            stepY = {1, 2, 2.5, 5, 10}.Select(Function(m) m * stepY).First(Function(s) (hi - lo) / s <= 5)
            hi = lo + Math.Ceiling((hi - lo) / stepY) * stepY
            Dim count = Math.Max(1, Series.Select(Function(s) s.Points.Count).DefaultIfEmpty(0).Max())
            Dim slot = plot.Width / count
            Dim toY = Function(v As Double) CSng(plot.Bottom - (v - lo) / (hi - lo) * plot.Height)
            Dim toX = Function(i As Integer) CSng(plot.Left + slot * (i + 0.5))

            Using gridPen As New Pen(Color.LightGray), axisPen As New Pen(Color.Black), text As New SolidBrush(ForeColor)
                For v = lo To hi + stepY / 2 Step stepY
                    Dim y = toY(v)
                    If ay.MajorGrid.Enabled Then g.DrawLine(gridPen, plot.Left, y, plot.Right, y)
                    Dim label = v.ToString("G6"), w = g.MeasureString(label, yFont).Width
                    g.DrawString(label, yFont, text, plot.Left - w - 2, y - yFont.GetHeight() / 2)
                Next
                Dim every = Math.Max(1, CInt(Math.Ceiling(count * g.MeasureString("0000", xFont).Width / plot.Width)))
                For i = 0 To count - 1
                    If ax.MajorGrid.Enabled Then g.DrawLine(gridPen, toX(i), plot.Top, toX(i), plot.Bottom)
                    If i Mod every <> 0 Then Continue For
                    Dim index = i, first = Series.FirstOrDefault(Function(s) s.Points.Count > index)
                    Dim label = If(first Is Nothing, CStr(i + 1), CStr(first.Points(i).XValue))
                    g.DrawString(label, xFont, text, toX(i) - g.MeasureString(label, xFont).Width / 2, plot.Bottom + 2)
                Next
                g.DrawLine(axisPen, plot.Left, plot.Top, plot.Left, plot.Bottom)
                g.DrawLine(axisPen, plot.Left, plot.Bottom, plot.Right, plot.Bottom)

                Dim align As New StringFormat With {.Alignment = ax.TitleAlignment}
                g.DrawString(ax.Title, Font, text, New RectangleF(plot.Left, Height - 20, plot.Width, 20), align)
                Dim state = g.Save()
                ' Only Rotated90 reads top to bottom in this stub; Auto, Horizontal and Rotated270
                ' all draw the Y title bottom to top, so Horizontal never gives level text as it
                ' does in the library.
                If ay.TextOrientation = TextOrientation.Rotated90 Then g.TranslateTransform(24, plot.Top) : g.RotateTransform(90) Else g.TranslateTransform(4, plot.Bottom) : g.RotateTransform(-90)
                g.DrawString(ay.Title, Font, text, New RectangleF(0, 0, plot.Height, 20), New StringFormat With {.Alignment = ay.TitleAlignment})
                g.Restore(state)
            End Using

            For k = 0 To Series.Count - 1
                Dim s = Series(k), colour = Palette(k Mod Palette.Length)
                Dim pts = s.Points.Select(Function(p, i) New PointF(toX(i), toY(p.YValue))).ToArray()
                Using pen As New Pen(colour, 2), brush As New SolidBrush(colour), labelBrush As New SolidBrush(s.LabelForeColor)
                    Select Case s.ChartType
                        Case SeriesChartType.Line
                            If pts.Length > 1 Then g.DrawLines(pen, pts)
                        Case SeriesChartType.Point
                            For Each p In pts : g.FillEllipse(brush, p.X - 3, p.Y - 3, 6, 6) : Next
                        Case Else
                            For Each p In pts
                                Dim zero = toY(Math.Max(lo, 0))
                                g.FillRectangle(brush, CSng(p.X - slot * 0.35), Math.Min(p.Y, zero), CSng(slot * 0.7), Math.Abs(zero - p.Y))
                            Next
                    End Select
                    If s.IsValueShownAsLabel Then
                        Dim f = If(s.Font, Font)
                        For i = 0 To pts.Length - 1
                            Dim label = s.Points(i).YValue.ToString("G6")
                            g.DrawString(label, f, labelBrush, pts(i).X - g.MeasureString(label, f).Width / 2, pts(i).Y - f.GetHeight() - 2)
                        Next
                    End If
                End Using
            Next
        End Sub
    End Class
End Namespace
