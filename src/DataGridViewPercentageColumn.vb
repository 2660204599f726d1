Namespace DataGridViewPercentageColumn

    ''' <summary>A grid column that shows a fraction (0 to 1) as a percentage bar with its text.</summary>
    Public Class DataGridViewPercentageColumn
        Inherits DataGridViewColumn

        Public Sub New()
            ' Passing a DataGridViewPercentageCell as the cell template means every cell the
            ' column creates is painted as a bar.
            MyBase.New(New DataGridViewPercentageCell())
        End Sub
    End Class

    Public Class DataGridViewPercentageCell
        Inherits DataGridViewTextBoxCell

        Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
            ' The base paint draws the background, border and selection with an empty formatted
            ' value, so its own text does not overlap the centred percentage drawn below.
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, "", errorText, cellStyle, advancedBorderStyle, paintParts)
            If value Is Nothing OrElse IsDBNull(value) Then Return
            ' Values are clamped to 0..1. For example, 1.4 draws a full bar labelled "100%". CDbl
            ' throws on non-numeric values.
            Dim fraction As Double = Math.Max(0, Math.Min(1, CDbl(value)))
            ' The bar is inset 2 px from the left and 3 px from the top. Its width scales the
            ' inner width, so a 105-px cell at 0.5 gives a 50-px bar.
            Dim bar As New Rectangle(cellBounds.X + 2, cellBounds.Y + 3, CInt((cellBounds.Width - 5) * fraction), cellBounds.Height - 7)
            graphics.FillRectangle(Brushes.YellowGreen, bar)
            ' The "0%" format multiplies by 100 and rounds, so 0.456 shows as "46%".
            TextRenderer.DrawText(graphics, fraction.ToString("0%"), cellStyle.Font, cellBounds, cellStyle.ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub
    End Class

End Namespace
