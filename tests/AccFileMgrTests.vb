Imports AccFileMgr
Imports eEncryptionMethod = MellaVik.cEncryptOnDemand.eEncryptionMethod

Public Class AccFileMgrTests
   Implements IDisposable

   ''' <summary>
   ''' xUnit makes a new instance of this class for each test, so every test gets its own folder,
   ''' named with a fresh GUID, and Dispose deletes that folder with all it holds.
   ''' </summary>
   Private ReadOnly m_sDir As String = Path.Combine(Path.GetTempPath(), "AccFileMgrTests_" & Guid.NewGuid.ToString("N"))

   Public Sub New()
      UiPump.Install()
      Directory.CreateDirectory(m_sDir)
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      Directory.Delete(m_sDir, True)
   End Sub

   ''' <summary>
   ''' Opens the file as FileWatcher does; Nothing when no valid content arrives.
   ''' </summary>
   Private Function Open(sPath As String, sKey As String, eMethod As eEncryptionMethod) As cActiveFileString
      UiPump.Install()
      Dim oFile As New cActiveFileString(sPath, "", Text.Encoding.UTF8, True, True, True, sKey, False, False, eMethod)
      Dim bValid As Boolean = False
      AddHandler oFile.evContentValid, Sub(o) bValid = True
      Return If(UiPump.WaitFor(Function() bValid, 1000), oFile, Nothing)
   End Function

   ''' <summary>
   ''' Runs once per InlineData row; each wrong key differs from its right key in one place only
   ''' (the first hex pair, or the case of the first letter).
   ''' </summary>
   <Theory>
   <InlineData(eEncryptionMethod.AES128EAX, "0x00112233445566778899AABBCCDDEEFF", "0xFF112233445566778899AABBCCDDEEFF")>
   <InlineData(eEncryptionMethod.AESGCM, "secret", "Secret")>
   Public Sub KeyedFile_StaysEncryptedOnDisk_AndReadsBackWithItsKeyOnly(eMethod As eEncryptionMethod, sKey As String, sWrongKey As String)
      Dim sPath As String = Path.Combine(m_sDir, "keyed.txt")
      Dim oFile As cActiveFileString = Open(sPath, sKey, eMethod)
      ' The text holds non-ASCII letters, so the round trip also covers multi-byte UTF-8 content.
      oFile.FileContent = "geheim äöü"
      oFile.Dispose()
      ' The raw bytes are decoded as UTF-8 only to show that the plain word is not on disk.
      Assert.DoesNotContain("geheim", Text.Encoding.UTF8.GetString(File.ReadAllBytes(sPath)))

      oFile = Open(sPath, sKey, eMethod)
      Assert.Equal("geheim äöü", oFile.FileContent)
      oFile.Dispose()
      ' Null here means the file with the near key never produced valid content.
      Assert.Null(Open(sPath, sWrongKey, eMethod))
   End Sub

   <Fact>
   Public Sub FileChanged_ComesForAChangeOnDisk_NotForOwnWrites()
      Dim sPath As String = Path.Combine(m_sDir, "watched.txt")
      File.WriteAllText(sPath, "a")
      Dim oFile As cActiveFileString = Open(sPath, "", eEncryptionMethod.AESGCM)
      Dim iChanges As Integer = 0
      AddHandler oFile.evFileChanged, Sub(o) iChanges += 1

      oFile.FileContent = "b"
      ' Pumping for a second gives any change notification caused by the object's own write time
      ' to arrive before the counter is checked.
      UiPump.Pump(1000)
      Assert.Equal("b", File.ReadAllText(sPath))
      Assert.Equal(0, iChanges)

      ' A write from outside the object must raise evFileChanged and update FileContent.
      File.WriteAllText(sPath, "c")
      Assert.True(UiPump.WaitFor(Function() iChanges > 0))
      Assert.Equal("c", oFile.FileContent)
      oFile.Dispose()
   End Sub

   <Fact>
   Public Sub MultipointCopy_ReportsEachDestination_AndDeleteRemovesTheSource()
      UiPump.Install()
      cMultipointFileX.MPF_Init("", True, 20UI)
      Dim sSrc As String = Path.Combine(m_sDir, "src.txt")
      File.WriteAllText(sSrc, "x")
      ' An existing file named "file" is used as the second destination folder, so "file\sub"
      ' cannot be created under it and that copy must fail.
      Dim sFileInTheWay As String = Path.Combine(m_sDir, "file")
      File.WriteAllText(sFileInTheWay, "")
      ' As FileMover builds them: each destination folder with the subfolder, "*" keeping the file name.
      Dim sDsts As String = cMultipointFileX.ValidateMultipleFilePath(Path.Combine(m_sDir, "d1") & "|" & sFileInTheWay, "\sub\*")
      Dim loCopies As New List(Of Tuple(Of String, Integer))
      Dim loDeletes As New List(Of Integer)

      Using oMpf As New cMultipointFileX
         AddHandler oMpf.evMpfaCopy, Sub(sFilePathSrc, sFilePathDst, lEno, sErrMsg, sUsrData) loCopies.Add(Tuple.Create(sFilePathDst, lEno))
         AddHandler oMpf.evMpfaDelete, Sub(sFilePath, lEno, sErrMsg, sUsrData) loDeletes.Add(lEno)
         oMpf.CopyFile(sSrc, sDsts, "")
         ' One report is expected per destination: d1\sub\src.txt and the copy under the file.
         Assert.True(UiPump.WaitFor(Function() loCopies.Count = 2))
         Dim sCopy As String = Path.Combine(m_sDir, "d1", "sub", "src.txt")
         Assert.Equal(0, loCopies.Single(Function(o) o.Item1 = sCopy).Item2)
         Assert.Equal("x", File.ReadAllText(sCopy))
         ' The destination under the plain file reports a nonzero error number.
         Assert.NotEqual(0, loCopies.Single(Function(o) o.Item1 <> sCopy).Item2)

         oMpf.DeleteFile(sSrc, "")
         Assert.True(UiPump.WaitFor(Function() loDeletes.Count = 1))
         Assert.Equal(0, loDeletes(0))
         Assert.False(File.Exists(sSrc))
         ' After a further 200 ms of pumping the count must still be 2, so the delete has not
         ' caused another copy report.
         UiPump.Pump(200)
         Assert.Equal(2, loCopies.Count)
      End Using
   End Sub
End Class
