''' <summary>
''' Log window; LogMsg appends a line to its read-only text box.
''' </summary>
Public Class frmLogWin
   Inherits MellaVik.MideViaForm

   Friend WithEvents rtb As New MellaVik.AccRichTextBoxEx With {.BorderStyle = BorderStyle.None, .Dock = DockStyle.Fill, .MaxLength = 0, .ReadOnly = True, .WordWrap = False}

   Public Sub New()
      MyBase.New()
      ClientSize = New Size(771, 391)
      Controls.Add(rtb)
      Text = "Logging"
   End Sub

   Public Sub LogMsg(sLogEntry As String)
      rtb.AppendText(sLogEntry & vbLf)
   End Sub
End Class
