' Stand-in for the vendor's MellaVik application framework: the stored parameters behind a configuration window's Cfg.

''' <summary>
''' The stored parameters: one "name=value" line each (value escaped) in a plain text file beside the program, rewritten
''' on every change.
''' The third argument of ChangeParam asks for an encrypted value; no caller asks for it, and values are stored as they are.
''' </summary>
Public Class cConfigFile
   Private ReadOnly m_sPath As String
   Private ReadOnly m_dicParams As New Dictionary(Of String, String)

   Public Sub New(sPath As String)
      m_sPath = sPath
      If Not IO.File.Exists(m_sPath) Then Exit Sub
      For Each sLine As String In IO.File.ReadAllLines(m_sPath)
         Dim iPos As Integer = sLine.IndexOf("="c)
         If iPos > 0 Then m_dicParams(sLine.Substring(0, iPos)) = MideVia_DeEscaping(sLine.Substring(iPos + 1))
      Next
   End Sub

   Public ReadOnly Property Params As Dictionary(Of String, String)
      Get
         Return m_dicParams
      End Get
   End Property

   Public Sub ChangeParam(sName As String, sValue As String, bEncrypted As Boolean)
      Dim sOld As String = Nothing
      If m_dicParams.TryGetValue(sName, sOld) AndAlso sOld = sValue Then Exit Sub
      m_dicParams(sName) = sValue
      Try
         IO.File.WriteAllLines(m_sPath, m_dicParams.Select(Function(o) o.Key & "=" & MideVia_Escaping(o.Value)))
      Catch ex As Exception
         LogMgr.LogMsg(Me, "Configuration file '" & m_sPath & "' could not be written: " & ex.Message, Logging.LMT.Error)
      End Try
   End Sub

   Public Function GetValue(sName As String, Optional sDefault As String = "") As String
      Dim sValue As String = Nothing
      Return If(m_dicParams.TryGetValue(sName, sValue), sValue, sDefault)
   End Function
End Class
