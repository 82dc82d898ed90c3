' Log window form that adds nothing to its base form.
Imports MellaVik.MellaVik

Public Class frmLogWin
    Inherits MellaVik.MideViaForm
End Class
