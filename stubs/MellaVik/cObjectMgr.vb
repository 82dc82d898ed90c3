' Stand-in for the vendor's MellaVik application framework: the object manager and its window.

''' <summary>
''' Holds every live cMideViaClass object until it is disposed, and disposes objects for their owners.
''' </summary>
Public Class cObjectMgr
   Private Shared ReadOnly sh_loObjects As New List(Of cMideViaClass)

   ''' <summary>
   ''' Disposes the object, if it is one that can be disposed, and clears the variable.
   ''' </summary>
   Public Shared Sub DisposeObj(Of T)(ByRef o As T)
      Dim oDisposable As IDisposable = TryCast(o, IDisposable)
      o = Nothing
      If oDisposable IsNot Nothing Then oDisposable.Dispose()
   End Sub

   Friend Shared Sub Register(o As cMideViaClass)
      SyncLock sh_loObjects
         sh_loObjects.Add(o)
      End SyncLock
   End Sub

   Friend Shared Sub Unregister(o As cMideViaClass)
      SyncLock sh_loObjects
         sh_loObjects.Remove(o)
      End SyncLock
   End Sub

   Friend Shared Function LiveObjects() As String()
      SyncLock sh_loObjects
         Return sh_loObjects.Select(Function(o) o.GetType.Name & ": " & o.ToString).ToArray
      End SyncLock
   End Function
End Class

''' <summary>
''' The ObjectMgr window: the live objects, refreshed each time it is shown or activated.
''' </summary>
Public Class frmObjectMgr
   Inherits MideViaForm

   Private ReadOnly lbObjects As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}

   Public Sub New()
      Text = "Object manager"
      Size = New Size(420, 300)
      Controls.Add(lbObjects)
   End Sub

   Private Sub frmObjectMgr_Activated(sender As Object, e As EventArgs) Handles Me.Activated, Me.VisibleChanged
      lbObjects.Items.Clear()
      lbObjects.Items.AddRange(cObjectMgr.LiveObjects())
   End Sub
End Class
