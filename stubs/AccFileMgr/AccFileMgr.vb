' Stand-in for the vendor's AccFileMgr library: the module with the ActiveFileMgr window, which
' lists the active files.

Public Module AccFileMgr
   Private m_oActiveFileMgr As frmActiveFileMgr

   ''' <summary>
   ''' The window listing the active files; a closed one is made anew.
   ''' </summary>
   Public ReadOnly Property ActiveFileMgr As frmActiveFileMgr
      Get
         If m_oActiveFileMgr Is Nothing OrElse m_oActiveFileMgr.IsDisposed Then m_oActiveFileMgr = New frmActiveFileMgr
         Return m_oActiveFileMgr
      End Get
   End Property
End Module

''' <summary>
''' The ActiveFileMgr window: the active files, refreshed each time it is shown or activated.
''' </summary>
Public Class frmActiveFileMgr
   Inherits MellaVik.MideViaForm

   Private ReadOnly lbFiles As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}

   Public Sub New()
      Text = "Active file manager"
      Size = New Size(420, 200)
      Controls.Add(lbFiles)
   End Sub

   Private Sub frmActiveFileMgr_Activated(sender As Object, e As EventArgs) Handles Me.Activated, Me.VisibleChanged
      lbFiles.Items.Clear()
      lbFiles.Items.AddRange(cActiveFile.ActiveFiles())
   End Sub
End Class
