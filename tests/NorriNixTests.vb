Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>
''' NorriNix's jobs through its main form, and the port query behind it.
''' </summary>
Public Class NorriNixTests
  Implements IDisposable

  ''' <summary>
  ''' xUnit builds a new instance of the class for each test, so each test gets its own form, and
  ''' Dispose releases it.
  ''' </summary>
  Private ReadOnly m_oForm As New NorriNix.frmMain
  Private ReadOnly m_iPid As Integer = Process.GetCurrentProcess.Id

  Public Sub New()
    UiPump.Install()
    m_oForm.Show()
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    m_oForm.Dispose()
  End Sub

  <Fact>
  Public Sub GetInfo_ListsTheProcessHoldingTheTcpPort_ThenPrependsThatItIsFree()
    ' Each test installs the pump again before it creates sockets and queries, so their events
    ' reach the thread that UiPump.WaitFor pumps.
    UiPump.Install()
    ' Port 0 lets the system choose a free port. The listener holds it in LISTEN state, so the
    ' query finds this process.
    Dim oListener As New TcpListener(IPAddress.Loopback, 0)
    oListener.Start()
    Dim iPort As Integer = CType(oListener.LocalEndpoint, IPEndPoint).Port
    m_oForm.cobTransportProtocol.Text = "TCP"
    m_oForm.nudPort.Value = iPort
    m_oForm.cbGetInfo.PerformClick()
    ' The query ends asynchronously, so the test pumps messages until the panel turns yellow, the
    ' colour for a port that is taken.
    Assert.True(UiPump.WaitFor(Function() m_oForm.panStatus.BackColor = Color.Yellow))
    Assert.Contains("(PID: " & m_iPid & ") im Status LISTEN von 127.0.0.1:" & iPort & " mit 0.0.0.0:0", m_oForm.tbResult.Text)

    oListener.Stop()
    ' With the listener stopped, the same query turns the panel lime. It puts a timestamped line
    ' saying that no process holds the port above the earlier result, which stays below a blank
    ' line.
    m_oForm.cbGetInfo.PerformClick()
    Assert.True(UiPump.WaitFor(Function() m_oForm.panStatus.BackColor = Color.Lime))
    Assert.Matches("^\d\d\.\d\d\.\d{4} \d\d:\d\d:\d\d: Kein Prozess belegt den TCP/IP-Port " & iPort & "\r\n\r\n\d\d.+ wird belegt von", m_oForm.tbResult.Text)
  End Sub

  <Fact>
  Public Sub RepeatTime_RunsTheQueryAgainAndAgain()
    UiPump.Install()
    m_oForm.chbLogging.Checked = False
    ' A repeat time of 1 starts repeated queries. Each result is numbered, so seeing "Anfrage 3"
    ' within eight seconds proves the query has run again twice.
    m_oForm.nudRepeatTimeSec.Value = 1
    Assert.True(UiPump.WaitFor(Function() m_oForm.tbResult.Text.StartsWith("Anfrage 3: "), 8000))
  End Sub

  <Fact>
  Public Sub NetStat_FindsTheUdpSocketThisTestHolds_AndRefusesAnUnknownProtocol()
    UiPump.Install()
    Using oUdp As New UdpClient(New IPEndPoint(IPAddress.IPv6Loopback, 0))
      Dim iPort As Integer = CType(oUdp.Client.LocalEndPoint, IPEndPoint).Port
      Dim loci As List(Of TelveRen.cNetStat.cConnectionInfo) = Query(iPort, "udp")
      Dim oInfo As TelveRen.cNetStat.cConnectionInfo = loci.Single(Function(o) o.iProcessId = m_iPid)
      Assert.Equal("UNCONN", oInfo.sNetworkStatus)
      Assert.Equal("[::1]:" & iPort, oInfo.sLocalCep)
      ' An unknown protocol still raises evPortInfo, with a single entry whose status begins with
      ' ERROR.
      Assert.StartsWith("ERROR: ", Query(iPort, "SCTP").Single.sNetworkStatus)
    End Using
  End Sub

  Private Function Query(iPort As Integer, sProtocol As String) As List(Of TelveRen.cNetStat.cConnectionInfo)
    Dim loci As List(Of TelveRen.cNetStat.cConnectionInfo) = Nothing
    Using oStat As New TelveRen.cNetStat(m_oForm)
      ' The handler only keeps the list. WaitFor pumps until the event has come, before Using
      ' disposes oStat.
      AddHandler oStat.evPortInfo, Sub(sender, iP, sP, lo, oUserData) loci = lo
      oStat.GetPortInfoAsync(iPort, sProtocol, Nothing)
      Assert.True(UiPump.WaitFor(Function() loci IsNot Nothing))
    End Using
    Return loci
  End Function
End Class
