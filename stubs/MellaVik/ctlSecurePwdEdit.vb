' Stand-in for the vendor's MellaVik library: a password text box. While AllowShow is set, a double
' click shows the text in clear and the next one masks it again.
Public Class ctlSecurePwdEdit
   Inherits TextBox

   Private m_bAllowShow As Boolean
   Private m_cMask As Char
   Private m_oToolTip As New ToolTip

   Public Property AllowShow As Boolean
      Get
         Return m_bAllowShow
      End Get
      Set(value As Boolean)
         m_bAllowShow = value
         If Not value AndAlso m_cMask <> Chr(0) Then
            PasswordChar = m_cMask
         End If
      End Set
   End Property

   Public Property ToolTipText As String
      Get
         Return m_oToolTip.GetToolTip(Me)
      End Get
      Set(value As String)
         m_oToolTip.SetToolTip(Me, value)
      End Set
   End Property

   Protected Overrides Sub OnDoubleClick(e As EventArgs)
      MyBase.OnDoubleClick(e)
      If PasswordChar <> Chr(0) Then
         If m_bAllowShow Then
            m_cMask = PasswordChar
            PasswordChar = Chr(0)
         End If
      ElseIf m_cMask <> Chr(0) Then
         PasswordChar = m_cMask
      End If
   End Sub

   Protected Overrides Sub Dispose(disposing As Boolean)
      If disposing Then m_oToolTip.Dispose()
      MyBase.Dispose(disposing)
   End Sub
End Class
