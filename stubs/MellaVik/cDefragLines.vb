' Stand-in for the vendor's MellaVik application framework: reassembles lines from a stream of text.

''' <summary>
''' Collects text as it arrives and raises evLineComplete for each complete line, without its CR/LF; empty lines are
''' skipped and the rest of an unfinished line waits for the next text.
''' </summary>
Public Class cDefragLines
   Implements IDisposable

   Public Event evLineComplete(ByRef sLine As String)

   Private ReadOnly m_sbBuffer As New System.Text.StringBuilder

   Public Sub Analyse(sData As String)
      m_sbBuffer.Append(sData)
      Do
         Dim sBuffer As String = m_sbBuffer.ToString
         Dim iEnd As Integer = sBuffer.IndexOfAny(New Char() {ChrW(13), ChrW(10)})
         If iEnd < 0 Then Exit Do
         Dim sLine As String = sBuffer.Substring(0, iEnd)
         m_sbBuffer.Remove(0, iEnd + 1)
         If sLine.Length Then RaiseEvent evLineComplete(sLine)
      Loop
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      m_sbBuffer.Clear()
   End Sub
End Class
