Imports MellaVik

Public Class MellaVikTests
   <Fact>
   Public Sub String2ByteArray_ReadsEveryKeyFormat_AndRefusesABadOne()
      ' A 0x prefix reads the rest as hex pairs, so C0 FF A2 gives three bytes, while an odd count
      ' of hex digits such as 0xC0F gives Nothing.
      Assert.Equal(New Byte() {&HC0, &HFF, &HA2}, MellaVik.MellaVik.MideVia_String2ByteArray("0xC0FFA2"))
      ' Comma-separated decimals become one byte each, and a value above 255 makes the whole
      ' result Nothing.
      Assert.Equal(New Byte() {120, 72, 123}, MellaVik.MellaVik.MideVia_String2ByteArray("120, 72, 123"))
      ' A name before the colon picks the text encoding; UTF8 and utf-16 both work, and UTF-16
      ' gives two little-endian bytes per character.
      Assert.Equal(New Byte() {97, 98}, MellaVik.MellaVik.MideVia_String2ByteArray("UTF8:ab"))
      Assert.Equal(New Byte() {97, 0, 98, 0}, MellaVik.MellaVik.MideVia_String2ByteArray("utf-16:ab"))
      Assert.Equal(New Byte() {1, 2, 3}, MellaVik.MellaVik.MideVia_String2ByteArray("Base64:AQID"))
      Assert.Null(MellaVik.MellaVik.MideVia_String2ByteArray("0xC0F"))
      Assert.Null(MellaVik.MellaVik.MideVia_String2ByteArray("120, 300"))
      Assert.Null(MellaVik.MellaVik.MideVia_String2ByteArray("nosuchencoding:ab"))
   End Sub

   <Fact>
   Public Sub StringList_SplitsItemsAndValues()
      ' The items are split on the tab, and an item holding '=' splits at its first '=', so
      ' cmt=a=b gives cmt the value a=b.
      Using oSL As New cStringList("whitelist" & vbTab & "cmt=a=b" & vbTab & "empty=" & vbTab & "Id=1", vbTab)
         Assert.Equal("whitelist", oSL.GetItem(0))
         Assert.Equal("a=b", oSL.GetValue("cmt", "-"))
         Assert.Equal("", oSL.GetValue("empty", "-"))
         ' The lookup goes by the key as written, so "id" finds nothing under "Id" and returns the
         ' default.
         Assert.Equal("-", oSL.GetValue("id", "-"))
         ' An index past the last item returns an empty string, not an exception.
         Assert.Equal("", oSL.GetItem(9))
      End Using
   End Sub

   <Fact>
   Public Sub Escaping_RoundTripsControlCharacters()
      Dim s As String = "a\b" & vbTab & "c" & vbCrLf & "d" & ChrW(1)
      ' Tabs separate the fields of a protocol line, so the escaped text must hold none.
      ' De-escaping must give back the backslash, CRLF and control character unchanged.
      Assert.DoesNotContain(vbTab, MellaVik.MellaVik.MideVia_Escaping(s))
      Assert.Equal(s, MellaVik.MellaVik.MideVia_DeEscaping(MellaVik.MellaVik.MideVia_Escaping(s)))
   End Sub
End Class
