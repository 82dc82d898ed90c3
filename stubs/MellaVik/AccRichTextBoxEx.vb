' Stand-in for the vendor's MellaVik library: a rich text box whose scroll position can be read and
' set, e.g. to keep the view of a log window while lines are appended.
Public Class AccRichTextBoxEx
   Inherits RichTextBox

   ''' <summary>
   ''' Offset in pixels of the visible area from the top left corner of the text.
   ''' </summary>
   Public Property ScrollPos As Point
      Get
         Dim oFirst As Point = GetPositionFromCharIndex(0)
         Return New Point(-oFirst.X, -oFirst.Y)
      End Get
      Set(value As Point)
         If TextLength > 0 Then
            ' Brings the line at that offset into view by placing the caret at its start.
            Dim iLine As Integer = Math.Max(value.Y, 0) \ Math.Max(Font.Height, 1)
            SelectionStart = GetFirstCharIndexFromLine(Math.Min(iLine, Math.Max(Lines.Length - 1, 0)))
            SelectionLength = 0
            ScrollToCaret()
         End If
      End Set
   End Property
End Class
