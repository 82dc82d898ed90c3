' Stand-in for the vendor's MellaVik application framework: a text split into items and key=value pairs.

''' <summary>
''' Splits a text at a separator into items; an item holding the assignment sign is also a key with a value
''' (split at the first sign). Keys are case-sensitive. Values are taken as they stand.
''' </summary>
Public Class cStringList
   Implements IDisposable

   Private ReadOnly m_losItems As New List(Of String)
   Private ReadOnly m_dicValues As New Dictionary(Of String, String)

   Public Sub New(sText As String, sSeparator As String, Optional sAssign As String = "=")
      Me.New(If(sText, "").Split(New String() {sSeparator}, StringSplitOptions.None), sAssign)
   End Sub

   Friend Sub New(asItems() As String, Optional sAssign As String = "=")
      For Each sItem As String In asItems
         m_losItems.Add(sItem)
         Dim iPos As Integer = sItem.IndexOf(sAssign, StringComparison.Ordinal)
         If iPos > 0 AndAlso Not m_dicValues.ContainsKey(sItem.Substring(0, iPos)) Then
            m_dicValues.Add(sItem.Substring(0, iPos), sItem.Substring(iPos + sAssign.Length))
         End If
      Next
   End Sub

   Public Function GetValue(sKey As String, Optional sDefault As String = "") As String
      Dim sValue As String = Nothing
      Return If(m_dicValues.TryGetValue(sKey, sValue), sValue, sDefault)
   End Function

   ''' <summary>
   ''' The item at the index, "" when there is none.
   ''' </summary>
   Public Function GetItem(iIdx As Integer) As String
      Return If(iIdx >= 0 AndAlso iIdx < m_losItems.Count, m_losItems(iIdx), "")
   End Function

   Public Sub Dispose() Implements IDisposable.Dispose
      m_losItems.Clear()
      m_dicValues.Clear()
   End Sub
End Class
