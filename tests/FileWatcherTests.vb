Imports System.Reflection
Imports System.Runtime.InteropServices
Imports FileWatcher

''' <summary>
''' FileWatcher's jobs through its own main form. The form is disposed, never closed, after each test: closing it ends
''' the program, which ClosingTheWindow_EndsTheProgram tries on the program itself.
''' </summary>
Public Class FileWatcherTests
   Implements IDisposable

   ''' <summary>
   ''' A fresh folder per test instance, removed in Dispose.
   ''' </summary>
   Private ReadOnly m_sDir As String = Path.Combine(Path.GetTempPath(), "FileWatcherTests_" & Guid.NewGuid.ToString("N"))
   ''' <summary>
   ''' MellaVik's private shared field with the command-line arguments. Start fills it and Dispose
   ''' clears it, so each frmMain reads the arguments its test gives.
   ''' </summary>
   Private ReadOnly m_fiCmdLineArgs As FieldInfo = GetType(MellaVik.MellaVik).GetField("m_oCmdLineArgs", BindingFlags.NonPublic Or BindingFlags.Static)
   ''' <summary>
   ''' Set only by Start; Dispose uses it to tell whether a form was made.
   ''' </summary>
   Private m_oForm As frmMain

   Public Sub New()
      UiPump.Install()
      Directory.CreateDirectory(m_sDir)
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      If m_oForm IsNot Nothing Then
         ' The program ends after its form; here the handlers its start hooked up are taken off again.
         Dim oLogEvent As EventInfo = GetType(MellaVik.cLogMgr).GetEvent("evWriteLogFile")
         ' The delegate is rebuilt from the form and the handler's name. An equal delegate, with
         ' the same target and method, is what lets RemoveEventHandler find the one added at the
         ' start.
         oLogEvent.RemoveEventHandler(MellaVik.MellaVik.LogMgr, [Delegate].CreateDelegate(oLogEvent.EventHandlerType, m_oForm, "LogHandler"))
         Dim oTerminateEvent As EventInfo = GetType(MellaVik.MellaVik).GetEvent("evTerminate")
         ' evTerminate is a shared event, so no instance is passed.
         oTerminateEvent.RemoveEventHandler(Nothing, [Delegate].CreateDelegate(oTerminateEvent.EventHandlerType, m_oForm, "TerminateHandler"))
         m_oForm.Dispose()
      End If
      ' Cleared so that a later test does not start with these arguments.
      m_fiCmdLineArgs.SetValue(Nothing, Nothing)
      Directory.Delete(m_sDir, True)
   End Sub

   ''' <summary>
   ''' Shows frmMain as "FileWatcher.exe" with these arguments starts it.
   ''' </summary>
   Private Function Start(ParamArray asArgs() As String) As frmMain
      UiPump.Install()
      ' The arguments are joined and split on tabs, so a path with spaces stays one argument; the
      ' program name comes first, as in a real start.
      m_fiCmdLineArgs.SetValue(Nothing, New MellaVik.cStringList(String.Join(vbTab, {"FileWatcher.exe"}.Concat(asArgs)), vbTab))
      m_oForm = New frmMain
      m_oForm.Show()
      Return m_oForm
   End Function

   Private Function NewFile(sName As String, sText As String) As String
      Dim sPath As String = Path.Combine(m_sDir, sName)
      File.WriteAllText(sPath, sText)
      Return sPath
   End Function

   Private Function WaitForContent(oForm As frmMain, sText As String) As Boolean
      ' The lime path and the expected content together mean the file has been read; either one
      ' alone could be left from an earlier state.
      Return UiPump.WaitFor(Function() oForm.tbPath.BackColor = Color.Lime AndAlso oForm.tbFileContent.Text = sText)
   End Function

   <Fact>
   Public Sub Start_ShowsTheFileGivenAsArgument()
      Assert.True(WaitForContent(Start(NewFile("a.txt", "hello")), "hello"))
   End Sub

   <Fact>
   Public Sub Typing_WritesTheFile()
      Dim sPath As String = NewFile("a.txt", "hello")
      Dim oForm As frmMain = Start(sPath)
      Assert.True(WaitForContent(oForm, "hello"))
      ' No wait before reading the file: setting the text writes it within the same call.
      oForm.tbFileContent.Text = "hello you"
      Assert.Equal("hello you", File.ReadAllText(sPath))
   End Sub

   <Fact>
   Public Sub AChangeOnDisk_RefreshesTheView()
      Dim sPath As String = NewFile("a.txt", "hello")
      Dim oForm As frmMain = Start(sPath)
      Assert.True(WaitForContent(oForm, "hello"))
      ' Written from outside the form; the view follows through its watch on the file.
      File.WriteAllText(sPath, "changed outside")
      Assert.True(WaitForContent(oForm, "changed outside"))
   End Sub

   <Fact>
   Public Sub Watch_RestartsWithTheNewPath_AndLeavesTheOldFile()
      Dim sOld As String = NewFile("a.txt", "first")
      Dim oForm As frmMain = Start(sOld)
      Assert.True(WaitForContent(oForm, "first"))
      ' The new path takes effect only with the Watch click.
      oForm.tbPath.Text = NewFile("b.txt", "second")
      oForm.cbWatch.PerformClick()
      Assert.True(WaitForContent(oForm, "second"))
      oForm.tbFileContent.Text = "edited"
      ' After the switch, edits go only to the new file.
      Assert.Equal("first", File.ReadAllText(sOld))
   End Sub

   <Fact>
   Public Sub DroppedFile_IsWatched()
      Dim oForm As frmMain = Start()
      Dim oData As New DataObject()
      oData.SetFileDropList(New Specialized.StringCollection From {NewFile("dropped.txt", "dropped")})
      ' OnDragDrop is protected on Control, so it is invoked by reflection with a file drop list,
      ' as a drop onto the text box would bring.
      GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oForm.tbFileContent, {New DragEventArgs(oData, 0, 0, 0, DragDropEffects.All, DragDropEffects.All)})
      Assert.True(WaitForContent(oForm, "dropped"))
   End Sub

   <Fact>
   Public Sub SelectedEncoding_DecodesTheFile()
      Dim sPath As String = Path.Combine(m_sDir, "utf16.txt")
      ' Encoding.Unicode is UTF-16 little endian, and GetBytes adds no byte-order mark, so only
      ' the chosen encoding tells how to decode the file.
      File.WriteAllBytes(sPath, Text.Encoding.Unicode.GetBytes("äb"))
      Dim oForm As frmMain = Start()
      oForm.comboEncoding.SelectEncodingByName("utf-16")
      oForm.tbPath.Text = sPath
      oForm.cbWatch.PerformClick()
      Assert.True(WaitForContent(oForm, "äb"))
   End Sub

   <Fact>
   Public Sub SecKey_KeepsTheFileEncrypted_AndAWrongKeyLeavesThePathYellow()
      Dim sPath As String = Path.Combine(m_sDir, "sec.txt")
      ' The arguments are the path, an empty second argument and the key. The file does not exist
      ' yet, so the view starts empty.
      Dim oForm As frmMain = Start(sPath, "", "secret")
      Assert.True(WaitForContent(oForm, ""))
      oForm.tbFileContent.Text = "geheim"
      ' The stored bytes do not contain the text as UTF-8, so it was not written in the clear.
      Assert.DoesNotContain("geheim", Text.Encoding.UTF8.GetString(File.ReadAllBytes(sPath)))
      ' Watch reloads the file with the same key and shows the text again.
      oForm.cbWatch.PerformClick()
      Assert.True(WaitForContent(oForm, "geheim"))

      oForm.tbKey.Text = "wrong"
      oForm.cbWatch.PerformClick()
      ' A fixed pump, since a wrong key must leave the path yellow and the view empty.
      UiPump.Pump(500)
      Assert.Equal(Color.Yellow, oForm.tbPath.BackColor)
      Assert.Equal("", oForm.tbFileContent.Text)
   End Sub

   <Fact>
   Public Sub AesMode_ChecksTheKey_AndEncryptsWithIt()
      Dim oForm As frmMain = Start()
      oForm.rbAes.Checked = True
      oForm.tbKey.Text = "0x0011"
      ' Appending "zz" makes the key no longer hex, and the box turns red.
      oForm.tbKey.Text &= "zz"
      Assert.Equal(Color.Red, oForm.tbKey.BackColor)
      ' "0x" and 32 hex digits give 16 bytes, 128 bits, the key size of the AES128EAX method used
      ' below.
      oForm.tbKey.Text = "0x00112233445566778899AABBCCDDEEFF"
      Assert.Equal(Color.Lime, oForm.tbKey.BackColor)

      Dim sPath As String = Path.Combine(m_sDir, "aes.txt")
      oForm.tbPath.Text = sPath
      oForm.cbWatch.PerformClick()
      Assert.True(WaitForContent(oForm, ""))
      oForm.tbFileContent.Text = "geheim"
      ' A separate file object with the same key and method reads the file back; evContentValid
      ' marks when its content is ready.
      Using oFile As New AccFileMgr.cActiveFileString(sPath, "", Text.Encoding.Default, True, True, True, oForm.tbKey.Text, False, False, MellaVik.cEncryptOnDemand.eEncryptionMethod.AES128EAX)
         Dim bValid As Boolean = False
         AddHandler oFile.evContentValid, Sub(o) bValid = True
         Assert.True(UiPump.WaitFor(Function() bValid))
         Assert.Equal("geheim", oFile.FileContent)
      End Using
   End Sub

   <Fact>
   Public Sub LogObjAndAfm_OpenTheirWindows()
      ' The folder does not exist, so the form logs that the path is not valid.
      Dim sPath As String = Path.Combine(m_sDir, "no folder", "x.txt")
      Dim oForm As frmMain = Start(sPath)
      oForm.cbShowLog.PerformClick()
      Dim oLogWin As frmLogWin = FileWatcher.My.MyProject.Forms.frmLogWin
      Assert.True(UiPump.WaitFor(Function() oLogWin.Visible AndAlso oLogWin.rtb.Text.Contains("not valid")))
      oForm.cbObjMgr.PerformClick()
      Assert.True(MellaVik.MellaVik.ObjectMgr.Visible)
      oForm.cbActiveFileMgr.PerformClick()
      Dim oAfm As Form = AccFileMgr.AccFileMgr.ActiveFileMgr
      Assert.True(oAfm.Visible)
      ' The manager's first control lists the active files, each entry beginning with its path.
      Assert.Contains(DirectCast(oAfm.Controls(0), ListBox).Items.Cast(Of String), Function(s) s.StartsWith(sPath))
      oLogWin.Hide()
      MellaVik.MellaVik.ObjectMgr.Hide()
      oAfm.Hide()
   End Sub

   <Fact>
   Public Sub ClosingTheWindow_EndsTheProgram()
      ' The program runs on an X server of its own, so that only its windows are there.
      Using oXvfb As Process = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
         ' Its messages are read away, or a full pipe would stop the server.
         oXvfb.BeginErrorReadLine()
         ' With -displayfd 1, Xvfb picks a free display number and writes it as a line to standard
         ' output once it is ready, so this ReadLine also waits for the server.
         Dim sDisplay As String = ":" & oXvfb.StandardOutput.ReadLine()
         ' The file path is passed quoted, so a temp path with spaces stays one argument.
         Dim oStart As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FileWatcher.exe") & """ """ & NewFile("a.txt", "x") & """") With {.UseShellExecute = False}
         oStart.EnvironmentVariables("DISPLAY") = sDisplay
         Using oProcess As Process = Process.Start(oStart)
            Try
               ' The window is looked for five times a second: a tighter loop of connections keeps the program off the server.
               Assert.True(UiPump.WaitFor(Function()
                                             Thread.Sleep(200)
                                             Return X11.CloseWindow(sDisplay, "FileWatcher")
                                          End Function, 30000))
               ' The program has to end by itself within 10 seconds, with exit code 0.
               Assert.True(oProcess.WaitForExit(10000))
               Assert.Equal(0, oProcess.ExitCode)
            Finally
               ' On any outcome, neither process is left running.
               If Not oProcess.HasExited Then oProcess.Kill()
               oXvfb.Kill()
            End Try
         End Using
      End Using
   End Sub

   ''' <summary>
   ''' What a window manager's close button does: WM_DELETE_WINDOW to the top-level window with that title.
   ''' </summary>
   Private Class X11
      Private Declare Function XOpenDisplay Lib "libX11.so.6" (sName As String) As IntPtr
      Private Declare Function XCloseDisplay Lib "libX11.so.6" (pDisplay As IntPtr) As Integer
      Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (pDisplay As IntPtr) As IntPtr
      Private Declare Function XQueryTree Lib "libX11.so.6" (pDisplay As IntPtr, oWindow As IntPtr, ByRef oRoot As IntPtr, ByRef oParent As IntPtr, ByRef pChildren As IntPtr, ByRef iCount As Integer) As Integer
      Private Declare Function XFetchName Lib "libX11.so.6" (pDisplay As IntPtr, oWindow As IntPtr, ByRef pName As IntPtr) As Integer
      Private Declare Function XInternAtom Lib "libX11.so.6" (pDisplay As IntPtr, sName As String, bOnlyIfExists As Boolean) As IntPtr
      Private Declare Function XSendEvent Lib "libX11.so.6" (pDisplay As IntPtr, oWindow As IntPtr, bPropagate As Boolean, lMask As IntPtr, aEvent As IntPtr()) As Integer

      ''' <summary>
      ''' Opens a connection of its own on each try. Returns False while the display cannot be
      ''' opened or while no top-level window's name contains the title, so UiPump.WaitFor keeps
      ''' calling it.
      ''' </summary>
      Public Shared Function CloseWindow(sDisplay As String, sTitle As String) As Boolean
         Dim pDisplay As IntPtr = XOpenDisplay(sDisplay)
         If pDisplay = IntPtr.Zero Then Return False
         Try
            Dim oRoot, oParent, pChildren As IntPtr
            Dim iCount As Integer
            ' With no window manager on this server, the program's windows are direct children of
            ' the root, which XQueryTree lists.
            XQueryTree(pDisplay, XDefaultRootWindow(pDisplay), oRoot, oParent, pChildren, iCount)
            For i As Integer = 0 To iCount - 1
               Dim oWindow As IntPtr = Marshal.ReadIntPtr(pChildren, i * IntPtr.Size)
               Dim pName As IntPtr
               ' XFetchName returns nonzero only for a window that has a name; the title only has
               ' to be part of that name.
               If XFetchName(pDisplay, oWindow, pName) <> 0 AndAlso Marshal.PtrToStringAnsi(pName).Contains(sTitle) Then
                  ' 24 pointer-sized slots make up an XEvent on a 64-bit system. Slots 4 to 7 take
                  ' the window, message type, format and first data item, in the
                  ' XClientMessageEvent order there.
                  Dim aEvent(23) As IntPtr
                  aEvent(0) = New IntPtr(33)    ' ClientMessage
                  aEvent(4) = oWindow
                  aEvent(5) = XInternAtom(pDisplay, "WM_PROTOCOLS", False)
                  aEvent(6) = New IntPtr(32)    ' format
                  aEvent(7) = XInternAtom(pDisplay, "WM_DELETE_WINDOW", False)
                  ' An event mask of zero sends the event to the client that created the window,
                  ' here the program.
                  XSendEvent(pDisplay, oWindow, False, IntPtr.Zero, aEvent)
                  Return True
               End If
            Next
            Return False
         Finally
            ' Closing the display flushes Xlib's output buffer, so the queued event reaches the
            ' server.
            XCloseDisplay(pDisplay)
         End Try
      End Function
   End Class
End Class
