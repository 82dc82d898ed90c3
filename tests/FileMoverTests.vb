Imports FileMover

Public Class FileMoverTests
   Implements IDisposable

   ''' <summary>
   ''' A fresh folder per test instance. xUnit makes a new instance for each test, so tests never
   ''' share files.
   ''' </summary>
   Private ReadOnly m_sRoot As String = Path.Combine(Path.GetTempPath(), "FileMoverTests_" & Guid.NewGuid.ToString("N"))

   Public Sub New()
      UiPump.Install()
      ' The log manager and the file layer are set up before any move job is made.
      MellaVik.MellaVik.LogMgr.InitLogMgr(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      AccFileMgr.cMultipointFileX.MPF_Init("", True, 20UI)
      MellaVik.MellaVik.MideVia_AppIsRunning()
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      ' Deletes the folder with all it holds; every test creates it through MakeFile.
      Directory.Delete(m_sRoot, True)
   End Sub

   Private Function MakeFile(sRelPath As String) As String
      Dim sPath As String = Path.Combine(m_sRoot, sRelPath)
      Directory.CreateDirectory(Path.GetDirectoryName(sPath))
      ' Each file holds its own relative path, so a copy's content tells which source it came
      ' from.
      File.WriteAllText(sPath, sRelPath)
      Return sPath
   End Function

   <Fact>
   Public Sub EveryFileGoesToEveryDestination_WithItsSubfolder_AndLeavesTheSource()
      UiPump.Install()
      Dim asSrc() As String = {MakeFile("in1/a.txt"), MakeFile("in1/sub/b.txt"), MakeFile("in2/c.txt")}
      ' Sources and destinations are each folders joined by "|"; every file from each source
      ' reaches each destination.
      Dim oMove As New cMoveMulFileAsync(Path.Combine(m_sRoot, "in1") & "|" & Path.Combine(m_sRoot, "in2"),
                                         Path.Combine(m_sRoot, "out1") & "|" & Path.Combine(m_sRoot, "out2"))
      Assert.True(UiPump.WaitFor(Function() asSrc.All(Function(s) Not File.Exists(s))))
      For Each sOut As String In {"out1", "out2"}
         Assert.Equal("in1/a.txt", File.ReadAllText(Path.Combine(m_sRoot, sOut, "a.txt")))
         ' b.txt keeps its "sub" folder below each destination.
         Assert.Equal("in1/sub/b.txt", File.ReadAllText(Path.Combine(m_sRoot, sOut, "sub", "b.txt")))
         Assert.Equal("in2/c.txt", File.ReadAllText(Path.Combine(m_sRoot, sOut, "c.txt")))
      Next
   End Sub

   <Fact>
   Public Sub AFailedCopyEndsInError_AndKeepsTheSource_WhileTheOtherDestinationsGetTheirCopy()
      UiPump.Install()
      Dim sSrc As String = MakeFile("in/a.txt")
      ' A plain file: a destination folder below it cannot be created, so that copy fails.
      Dim sBlocker As String = MakeFile("blocker")
      Dim losLog As New List(Of String)
      Dim oLogHandler As MellaVik.cLogMgr.evWriteLogFileEventHandler = Sub(ByRef sEntry As String, ByRef sFile As String, ByRef bProcessed As Boolean, ByRef bSuccess As Boolean) losLog.Add(sEntry)
      AddHandler MellaVik.MellaVik.LogMgr.evWriteLogFile, oLogHandler
      Dim oMove As New cMoveFileAsync(sSrc, Path.Combine(m_sRoot, "ok1", "a.txt") & "|" & Path.Combine(sBlocker, "a.txt") & "|" & Path.Combine(m_sRoot, "ok2", "a.txt"))
      ' Needs both the error state and the copy to ok2, which comes after the failing destination
      ' in the list.
      Assert.True(UiPump.WaitFor(Function() oMove.TaskStatus = cMoveFileAsync.eTaskStatus.TS_Error AndAlso File.Exists(Path.Combine(m_sRoot, "ok2", "a.txt"))))
      ' A further pump shows the error state stays and the source is not removed later.
      UiPump.Pump(300)
      Assert.Equal(cMoveFileAsync.eTaskStatus.TS_Error, oMove.TaskStatus)
      Assert.True(File.Exists(sSrc))
      Assert.True(File.Exists(Path.Combine(m_sRoot, "ok1", "a.txt")))
      RemoveHandler MellaVik.MellaVik.LogMgr.evWriteLogFile, oLogHandler
      Assert.Contains(losLog, Function(s) s.Contains("in MpfaCopy(" & sSrc))
   End Sub

   <Fact>
   Public Sub TheMonitorShowsTimeReactivityMemoryAndCounters()
      UiPump.Install()
      Dim oMonitor As frmSystemMonitor = FileMover.My.MyProject.Forms.frmSystemMonitor
      oMonitor.Show()
      Dim sSrc As String = MakeFile("in/a.txt")
      Dim oMove As New cMoveFileAsync(sSrc, Path.Combine(m_sRoot, "out", "a.txt"))
      Assert.True(UiPump.WaitFor(Function() oMove.TaskStatus = cMoveFileAsync.eTaskStatus.TS_Ready))
      ' The monitor's 60-second timer event is called directly instead of waiting a minute.
      CType(oMonitor, MellaVik.ITimer).TimerEvent(MellaVik.frmTimerMgr.TIMER_TYPE.TT_Timer60Seconds, 60)
      ' The copy and delete counters are matched as nonzero rather than exact.
      Assert.Matches("Elapsed operating time: \d\d:\d\d hh:mm\s+Reactivity level: \d+%\s+GC.TotalMemory: \d+ MB\s+Directories created: 0\s+Files copied: [1-9]\d*\s+Files deleted: [1-9]", oMonitor.rtb.Text)
      oMonitor.Close()
   End Sub
End Class
