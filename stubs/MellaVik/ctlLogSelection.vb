' Stand-in for the vendor's MellaVik library: the log selection that configuration windows carry.

''' <summary>
''' The list of log entry kinds with a check box each; LogMgr.InitLogMgr fills it and writes only the checked kinds.
''' </summary>
Public Class ctlLogSelection
   Inherits UserControl

   Public ReadOnly clbLogEnables As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .IntegralHeight = False}

   Public Sub New()
      Controls.Add(clbLogEnables)
   End Sub
End Class
