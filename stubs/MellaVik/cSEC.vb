' Stand-in for the vendor's MellaVik application framework: turns a secret into key bytes.
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Transforms bytes in place with a key stream made from the SHA-256 of the instance key and a block counter, so
''' both ends of a link get the same bytes from the same input and key.
''' </summary>
Public Class cSEC
   Implements IDisposable

   Private ReadOnly m_abyKey As Byte()

   Public Sub New(sKey As String)
      m_abyKey = Encoding.UTF8.GetBytes(If(sKey, ""))
   End Sub

   Public Function Encode(ByRef aby As Byte()) As Boolean
      If aby Is Nothing Then Return False
      Using oSha As SHA256 = SHA256.Create()
         For iBlock As Integer = 0 To (aby.Length - 1) \ 32
            Dim abyStream As Byte() = oSha.ComputeHash(m_abyKey.Concat(BitConverter.GetBytes(iBlock)).ToArray)
            For i As Integer = iBlock * 32 To Math.Min(aby.Length, iBlock * 32 + 32) - 1
               aby(i) = aby(i) Xor abyStream(i - iBlock * 32)
            Next
         Next
      End Using
      Return True
   End Function

   Public Sub Dispose() Implements IDisposable.Dispose
   End Sub
End Class
