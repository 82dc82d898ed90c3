' Stand-in for the vendor's MellaVik application framework: conversions and checks of strings.
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text

Partial Public Module MellaVik

#Region "Numbers"
   ''' <summary>
   ''' The number in the text, or 0 when it holds none.
   ''' </summary>
   Public Function MideVia_String2Int32(s As String) As Integer
      Dim i As Integer
      Return If(Integer.TryParse(Trim(s), NumberStyles.Integer, CultureInfo.InvariantCulture, i), i, 0)
   End Function

   Public Function MideVia_String2Int64(s As String) As Long
      Dim i As Long
      Return If(Long.TryParse(Trim(s), NumberStyles.Integer, CultureInfo.InvariantCulture, i), i, 0L)
   End Function

   ''' <summary>
   ''' True for "True" (any case) or a number other than 0.
   ''' </summary>
   Public Function MideVia_String2Boolean(s As String) As Boolean
      Dim b As Boolean
      If Boolean.TryParse(Trim(s), b) Then Return b
      Return MideVia_String2Int64(s) <> 0
   End Function

   Public Sub MideVia_LimitToRange(ByRef iValue As Integer, iMin As Integer, iMax As Integer)
      iValue = Math.Max(iMin, Math.Min(iMax, iValue))
   End Sub

   ''' <summary>
   ''' The value of a grid cell as text, "" when there is none.
   ''' </summary>
   Public Function MideVia_ValueToStringSafe(o As Object) As String
      If TypeOf o Is DataGridViewCell Then o = DirectCast(o, DataGridViewCell).Value
      If o Is Nothing OrElse IsDBNull(o) Then Return ""
      Return o.ToString
   End Function
#End Region

#Region "Checks"
   ''' <summary>
   ''' True when s holds a character that is not in sAllowedChars.
   ''' </summary>
   Public Function MideVia_CheckString(s As String, sAllowedChars As String, Optional sNotAllowedChars As String = "") As Boolean
      For Each c As Char In If(s, "")
         If sAllowedChars.IndexOf(c) < 0 OrElse sNotAllowedChars.IndexOf(c) >= 0 Then Return True
      Next
      Return False
   End Function

   ''' <summary>
   ''' True when the dotted version is at least the minimum, compared part by part.
   ''' </summary>
   Public Function MideVia_CheckVersion(sVersion As String, sMinVersion As String, Optional iParts As Integer = 4) As Boolean
      Dim asVer() As String = If(sVersion, "").Split("."c)
      Dim asMin() As String = If(sMinVersion, "").Split("."c)
      For i As Integer = 0 To iParts - 1
         Dim iVer As Integer = If(i < asVer.Length, MideVia_String2Int32(asVer(i)), 0)
         Dim iMin As Integer = If(i < asMin.Length, MideVia_String2Int32(asMin(i)), 0)
         If iVer <> iMin Then Return iVer > iMin
      Next
      Return True
   End Function

   ''' <summary>
   ''' Sets the key to Chr(0) when it is not allowed. "" allows digits; control keys always pass.
   ''' </summary>
   Public Sub MideVia_CheckKeyboardInput(ByRef cKey As Char, sAllowedChars As String)
      If Char.IsControl(cKey) Then Exit Sub
      If Len(sAllowedChars) = 0 Then sAllowedChars = "0123456789"
      If sAllowedChars.IndexOf(cKey) < 0 Then cKey = Chr(0)
   End Sub

   Public Function MideVia_StringCnt(s As String, sFind As String) As Integer
      If Len(s) = 0 OrElse Len(sFind) = 0 Then Return 0
      Return (s.Length - s.Replace(sFind, "").Length) \ sFind.Length
   End Function

   Public Function MideVia_Get(dic As Dictionary(Of String, String), sKey As String) As String
      Dim sValue As String = Nothing
      If dic IsNot Nothing AndAlso dic.TryGetValue(sKey, sValue) Then Return If(sValue, "")
      Return ""
   End Function
#End Region

#Region "Escaping"
   ''' <summary>
   ''' Escapes \ and the control characters, so the text fits into one tab-separated line.
   ''' </summary>
   Public Function MideVia_Escaping(s As String) As String
      Dim sb As New StringBuilder
      For Each c As Char In If(s, "")
         Select Case c
            Case "\"c : sb.Append("\\")
            Case vbTab : sb.Append("\t")
            Case vbCr : sb.Append("\r")
            Case vbLf : sb.Append("\n")
            Case Else
               If AscW(c) < 32 Then sb.Append("\x" & AscW(c).ToString("X2")) Else sb.Append(c)
         End Select
      Next
      Return sb.ToString
   End Function

   Public Function MideVia_DeEscaping(s As String) As String
      Dim sb As New StringBuilder
      s = If(s, "")
      Dim i As Integer = 0
      While i < s.Length
         If s(i) = "\"c AndAlso i + 1 < s.Length Then
            i += 1
            Select Case s(i)
               Case "t"c : sb.Append(vbTab)
               Case "r"c : sb.Append(vbCr)
               Case "n"c : sb.Append(vbLf)
               Case "x"c
                  sb.Append(ChrW(Convert.ToInt32(s.Substring(i + 1, 2), 16)))
                  i += 2
               Case Else : sb.Append(s(i))
            End Select
         Else
            sb.Append(s(i))
         End If
         i += 1
      End While
      Return sb.ToString
   End Function
#End Region

#Region "Bytes"
   ''' <summary>
   ''' Bytes from a key text: "0x" and hex digits, decimal bytes separated by commas, "Base64:...", "UTF8:..." or
   ''' "&lt;encoding name&gt;:..."; Nothing when the text is none of these.
   ''' </summary>
   Public Function MideVia_String2ByteArray(s As String) As Byte()
      s = If(s, "").Trim
      Try
         If s.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
            Dim sHex As String = s.Substring(2)
            If sHex.Length = 0 OrElse sHex.Length Mod 2 = 1 Then Return Nothing
            Dim aby(sHex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To aby.Length - 1
               aby(i) = Byte.Parse(sHex.Substring(i * 2, 2), NumberStyles.HexNumber)
            Next
            Return aby
         End If
         Dim iColon As Integer = s.IndexOf(":"c)
         If iColon > 0 Then
            Dim sName As String = s.Substring(0, iColon)
            Dim sText As String = s.Substring(iColon + 1)
            If sName.Equals("Base64", StringComparison.OrdinalIgnoreCase) Then Return Convert.FromBase64String(sText)
            If sName.Equals("UTF8", StringComparison.OrdinalIgnoreCase) Then Return Encoding.UTF8.GetBytes(sText)
            Return Encoding.GetEncoding(sName).GetBytes(sText)
         End If
         If s.Length = 0 Then Return Nothing
         Return s.Split(","c).Select(Function(sNumber) Byte.Parse(sNumber.Trim, CultureInfo.InvariantCulture)).ToArray
      Catch ex As Exception
         Return Nothing
      End Try
   End Function

   ''' <summary>
   ''' The bytes as hex digits, separated by blanks.
   ''' </summary>
   Public Function MideVia_aByte2StringHex(aby As Byte()) As String
      If aby Is Nothing Then Return ""
      Return String.Join(" ", aby.Select(Function(b) b.ToString("X2")))
   End Function

   ''' <summary>
   ''' The MD5 hash of the UTF-8 text in lower-case hex digits.
   ''' </summary>
   Public Function MideVia_MD5string(s As String) As String
      Using oMd5 As MD5 = MD5.Create()
         Return String.Concat(oMd5.ComputeHash(Encoding.UTF8.GetBytes(If(s, ""))).Select(Function(b) b.ToString("x2")))
      End Using
   End Function
#End Region

End Module
