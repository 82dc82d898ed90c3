' Stand-in for the vendor's MellaVik library: the popup window that shows a longer text, with its
' links clickable, and the module function that opens it.

''' <summary>
''' A window with a read-only text; a click on a link in it raises evLinkClicked.
''' </summary>
Public Class frmPopupMsg
   Inherits Form

   Public Event evLinkClicked(sender As Object, e As LinkClickedEventArgs)

   Private WithEvents rtb As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True, .DetectUrls = True, .WordWrap = False, .BorderStyle = BorderStyle.None}

   Public Sub New(sText As String, sTitle As String)
      MyBase.New()
      Text = sTitle
      ShowInTaskbar = False
      Controls.Add(rtb)
      rtb.Text = sText
   End Sub

   Private Sub rtb_LinkClicked(sender As Object, e As LinkClickedEventArgs) Handles rtb.LinkClicked
      RaiseEvent evLinkClicked(Me, e)
   End Sub
End Class

Partial Public Module MellaVik
   ''' <summary>
   ''' Opens a popup with the text, placed as MideVia_Display places a form; with bShow False it is only made,
   ''' for the caller to show.
   ''' </summary>
   Public Function MideVia_TextDisplay(sText As String, sTitle As String, iX As Integer, iY As Integer, iWidth As Integer, iHeight As Integer, Optional bShow As Boolean = True) As frmPopupMsg
      Dim oPopup As New frmPopupMsg(sText, sTitle) With {.Size = New Size(iWidth, iHeight)}
      MideVia_Display(oPopup, bShow, iX, iY, False)
      Return oPopup
   End Function
End Module
