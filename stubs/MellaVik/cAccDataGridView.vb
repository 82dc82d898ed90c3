' Stand-in for the vendor's MellaVik library: a DataGridView whose owner can paint into the
' empty background of the grid, and which can number its rows in the row headers.
Public Class cAccDataGridView
   Inherits DataGridView

   ''' <summary>
   ''' Raised each time the background is painted; gridBounds is the client area of the grid.
   ''' </summary>
   Public Event evPaintBackground(graphics As Graphics, clipBounds As Rectangle, gridBounds As Rectangle)

   Public Property DisplayRowNumbers As Boolean

   Protected Overrides Sub PaintBackground(graphics As Graphics, clipBounds As Rectangle, gridBounds As Rectangle)
      MyBase.PaintBackground(graphics, clipBounds, gridBounds)
      RaiseEvent evPaintBackground(graphics, clipBounds, gridBounds)
   End Sub

   Protected Overrides Sub OnRowPostPaint(e As DataGridViewRowPostPaintEventArgs)
      MyBase.OnRowPostPaint(e)
      If DisplayRowNumbers AndAlso RowHeadersVisible Then
         TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString, Font,
                               New Rectangle(e.RowBounds.Left, e.RowBounds.Top, RowHeadersWidth - 4, e.RowBounds.Height),
                               RowHeadersDefaultCellStyle.ForeColor, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
      End If
   End Sub
End Class
