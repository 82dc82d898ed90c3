' Stand-in for the vendor's MellaVik library: a button that never takes the focus, so a click
' leaves the focus (and the selection) in the control the user is working in.
Public Class ctlUnselectableButton
   Inherits Button

   Public Sub New()
      MyBase.New()
      SetStyle(ControlStyles.Selectable, False)
   End Sub
End Class
