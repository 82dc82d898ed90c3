Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports TelveRen

''' <summary>
''' A protocol object that records what reaches it, and claims a connection whose bytes start with its token.
''' </summary>
Public Class cTestRcp : Inherits cRcpBase
  ''' <summary>
  ''' Prefix that makes this object claim a connection once the received text starts with it; with
  ''' Nothing it never claims and only records.
  ''' </summary>
  Private ReadOnly m_sToken As String
  ''' <summary>
  ''' Gathers every byte from all incoming-bytes events in arrival order, so Text is the whole
  ''' stream so far and not just the last chunk.
  ''' </summary>
  Public ReadOnly oReceived As New MemoryStream
  ''' <summary>
  ''' Set only by the event handlers below and never reset; tests poll them through UiPump.WaitFor.
  ''' </summary>
  Public bConnected, bClosed As Boolean
  Public ReadOnly loErrors As New List(Of cNetworkError)
  ''' <summary>
  ''' Highest bytes-waiting count any AES decoder status event has reported; it stays 0 if encrypted
  ''' data never arrives in parts.
  ''' </summary>
  Public iAesMaxWaiting As Integer = 0

  Public Sub New(Optional sToken As String = Nothing)
    MyBase.New("Test", "TEST", False)
    m_sToken = sToken
  End Sub

  ''' <summary>
  ''' Decodes the whole buffer as ASCII on every call, so each poll rebuilds the full string.
  ''' </summary>
  Public ReadOnly Property Text As String
    Get
      Return Encoding.ASCII.GetString(oReceived.ToArray)
    End Get
  End Property

  Private Sub Me_evTcpConnected() Handles Me.evTcpConnected
    bConnected = True
  End Sub

  ''' <summary>
  ''' Checks the accumulated text, not just this chunk, so a token split across reads still claims:
  ''' "B" then ":hello" fails on the first call and claims on the second, where Text is "B:hello".
  ''' bThisIsForMe is only ever set to True here, never cleared.
  ''' </summary>
  Private Sub Me_evTcpIncomingBytes(ByRef abyData() As Byte, ByRef bThisIsForMe As Boolean) Handles Me.evTcpIncomingBytes
    oReceived.Write(abyData, 0, abyData.Length)
    If m_sToken IsNot Nothing AndAlso Text.StartsWith(m_sToken) Then bThisIsForMe = True
  End Sub

  Private Sub Me_evTcpClosed() Handles Me.evTcpClosed
    bClosed = True
  End Sub

  ''' <summary>
  ''' Marks the error as handled by this object before storing it, so tests can count exactly the
  ''' errors that reached this instance.
  ''' </summary>
  Private Sub Me_evNetworkError(Sender As Object, oNetworkError As cNetworkError) Handles Me.evNetworkError
    oNetworkError.ThisErrorWasHandledBy(Me)
    loErrors.Add(oNetworkError)
  End Sub

  Private Sub Me_evTcpAesDecoderStatus(iTcpIdx As Integer, iAesPacketsDecoded As Integer, iAesBytesDecoded As Integer, iAesBytesWaiting As Integer, iAesNextPacketLength As Integer) Handles Me.evTcpAesDecoderStatus
    ' Math.Max keeps the peak over all status events rather than the latest value.
    iAesMaxWaiting = Math.Max(iAesMaxWaiting, iAesBytesWaiting)
  End Sub
End Class

''' <summary>
''' The Vimacc client as a program uses it: its events are Protected, so it is subclassed.
''' </summary>
Public Class cVimaccTestClient : Inherits cRcpClntVimaccBase
  Public bLoginOk, bLogoutOk, bDisconnected As Boolean
  Public eReason As DISCONNECTREASON
  Public sTime As String = ""

  ''' <summary>
  ''' Wires the base class events to the public flags and fields that the tests read.
  ''' </summary>
  Public Sub New()
    MyBase.New("Test", "VIMACC")
    AddHandler evRcpLoginOk, Sub() bLoginOk = True
    AddHandler evRcpLogoutOK, Sub() bLogoutOk = True
    AddHandler evRcpLineReceived, AddressOf LineReceived
    AddHandler evRcpDisconnectX, AddressOf DisconnectX
  End Sub

  ''' <summary>
  ''' Acts only on lines whose rsp parameter is "gettime"; any other line returns early and leaves
  ''' bProcessed untouched. A gettime line stores its time value, calls RcpResetTimeout, then sets
  ''' bProcessed.
  ''' </summary>
  Private Sub LineReceived(ByRef sLine As String, dicParams As Dictionary(Of String, String), ByRef bProcessed As Boolean)
    If MellaVik.MideVia_Get(dicParams, "rsp") <> "gettime" Then Exit Sub
    sTime = MellaVik.MideVia_Get(dicParams, "time")
    RcpResetTimeout()
    bProcessed = True
  End Sub

  ''' <summary>
  ''' Keeps the reason enum for the assertions; the text in sReason is ignored.
  ''' </summary>
  Private Sub DisconnectX(eReason As DISCONNECTREASON, ByRef sReason As String)
    bDisconnected = True
    Me.eReason = eReason
  End Sub
End Class

''' <summary>
''' xUnit creates a new instance for each test, so the constructor and Dispose bracket every test.
''' TcpMgr events are shared, so Dispose must remove the handlers, or later tests would get
''' candidates and accepts from earlier instances.
''' </summary>
Public Class TelveRenTests
  Implements IDisposable

  ''' <summary>
  ''' Listeners and clients to release when the test ends.
  ''' </summary>
  Private ReadOnly m_loDispose As New List(Of IDisposable)
  ''' <summary>
  ''' Protocol objects offered to every accepted connection; a test may fill it before connecting,
  ''' or TcpAccepted puts in a single recorder.
  ''' </summary>
  Private m_loCandidates As New List(Of cTestRcp)
  ''' <summary>
  ''' Last connection TcpMgr accepted; ListenAndConnect waits until it is set, and a test clears it
  ''' to wait for a new accept.
  ''' </summary>
  Private m_oAccepted As ctlTcpRcp

  Public Sub New()
    UiPump.Install()
    AddHandler TcpMgr.evAddRcpModules, AddressOf AddRcpModules
    AddHandler TcpMgr.evTcpAccepted, AddressOf TcpAccepted
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    RemoveHandler TcpMgr.evAddRcpModules, AddressOf AddRcpModules
    RemoveHandler TcpMgr.evTcpAccepted, AddressOf TcpAccepted
    ' Concat releases the registered objects and the candidates in one pass.
    For Each o As IDisposable In m_loDispose.Concat(m_loCandidates)
      o.Dispose()
    Next
  End Sub

  Private Sub AddRcpModules(loIRcp As List(Of IRcp))
    ' Adds this test's candidates to the list TcpMgr is building for a new connection.
    loIRcp.AddRange(m_loCandidates)
  End Sub

  Private Sub TcpAccepted(oTcp As ctlTcpRcp)
    m_oAccepted = oTcp
    ' With no candidates prepared, a plain cTestRcp is attached directly, so m_loCandidates(0)
    ' becomes the server side the test talks to.
    If m_loCandidates.Count = 0 Then
      Dim oRcp As New cTestRcp
      oRcp.AttachTcp(oTcp)
      m_loCandidates.Add(oRcp)
    End If
  End Sub

  Private Shared Function FreePort() As Integer
    ' Port 0 lets the OS pick an unused port; the listener is stopped at once so only the number
    ' is kept.
    Dim oListener As New TcpListener(IPAddress.Loopback, 0)
    oListener.Start()
    FreePort = CType(oListener.LocalEndpoint, IPEndPoint).Port
    oListener.Stop()
  End Function

  ''' <summary>
  ''' Listens as TcpMgr.Listen does for a program and connects a cTestRcp to it.
  ''' </summary>
  Private Function ListenAndConnect(i64RcpTimeoutSec As Long, Optional oListen As ctlTcpRcp = Nothing) As cTestRcp
    Dim iPort As Integer = FreePort()
    ' The timeout goes to TcpMgr.Listen as its last argument; tests pass 0, 1 or 10.
    If oListen Is Nothing Then oListen = TcpMgr.Listen(CStr(iPort), "127.0.0.1", True, i64RcpTimeoutSec)
    Assert.NotNull(oListen)
    ' cDisconnect wraps the listener so Dispose disconnects it.
    m_loDispose.Add(New cDisconnect(oListen))
    Dim oClient As New cTestRcp
    m_loDispose.Add(oClient)
    ' Uses oListen.LocalPort, not iPort, so a listener passed in on another port is also reached.
    Assert.True(oClient.TcpConnect("127.0.0.1", CStr(oListen.LocalPort)))
    ' Waits for both sides: the client's connected event and the server's accept.
    Assert.True(UiPump.WaitFor(Function() oClient.bConnected AndAlso m_oAccepted IsNot Nothing))
    Return oClient
  End Function

  ''' <summary>
  ''' Adapts ctlTcpRcp.Disconnect(False) to IDisposable so a listener fits into m_loDispose.
  ''' </summary>
  Private Class cDisconnect : Implements IDisposable
    Private ReadOnly m_oTcp As ctlTcpRcp
    Public Sub New(oTcp As ctlTcpRcp)
      m_oTcp = oTcp
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
      m_oTcp.Disconnect(False)
    End Sub
  End Class

  <Fact>
  Public Sub Tcp_SendsBothWays_AndClosesFromEitherSide()
    UiPump.Install()
    Dim oClient As cTestRcp = ListenAndConnect(0)
    Dim oServer As cTestRcp = m_loCandidates(0)
    Assert.True(oClient.TcpSend("hello server"))
    Assert.True(UiPump.WaitFor(Function() oServer.Text = "hello server"))
    Assert.True(oServer.TcpSend(Encoding.ASCII.GetBytes("hello client")))
    Assert.True(UiPump.WaitFor(Function() oClient.Text = "hello client"))
    ' The client's local port equals the server's remote port, so both objects see the same
    ' connection; "<--" is the direction token of the accepted side.
    Assert.Equal(oClient.Tcp.LocalPort, oServer.TcpInfo.RemotePort)
    Assert.Equal("<--", oServer.TcpInfo.DirectionToken)

    Assert.True(oServer.TcpDisconnect())
    Assert.True(UiPump.WaitFor(Function() oClient.bClosed AndAlso oServer.bClosed))
    Assert.StartsWith("closed by remote end", oClient.Tcp.CloseInfo)
    Assert.False(oClient.IsTcpConnected)

    ' Cleared so the next ListenAndConnect waits for a fresh accept and TcpAccepted, seeing an
    ' empty list, creates a new server object.
    m_oAccepted = Nothing
    m_loCandidates.Clear()
    oClient = ListenAndConnect(0)
    oServer = m_loCandidates(0)
    Assert.True(oClient.TcpDisconnect())
    Assert.True(UiPump.WaitFor(Function() oServer.bClosed))
  End Sub

  <Fact>
  Public Sub Tcp_TheCandidateThatClaimsKeepsTheConnection_TheOthersAreDisposed()
    UiPump.Install()
    ' Tokens "A:" and "B:"; the client sends "B:hello", so the second candidate claims and the
    ' first must end up disposed.
    m_loCandidates.AddRange({New cTestRcp("A:"), New cTestRcp("B:")})
    Dim oClient As cTestRcp = ListenAndConnect(10)
    oClient.TcpSend("B:hello")
    Assert.True(UiPump.WaitFor(Function() m_loCandidates(0).IsDisposed))
    oClient.TcpSend(" again")
    Assert.True(UiPump.WaitFor(Function() m_loCandidates(1).Text = "B:hello again"))
    ' The disposed candidate keeps the bytes it got before losing, but receives nothing more.
    Assert.Equal("B:hello", m_loCandidates(0).Text)
    m_loCandidates(1).TcpSend("ok")
    Assert.True(UiPump.WaitFor(Function() oClient.Text = "ok"))
  End Sub

  <Fact>
  Public Sub Tcp_AConnectionNoCandidateClaims_IsClosedAfterTheClaimTime()
    UiPump.Install()
    m_loCandidates.Add(New cTestRcp("A:"))
    ' Timeout 1 with only an "A:" candidate and "B:" data: nobody claims, and the test gives both
    ' sides up to 4000 ms to close.
    Dim oClient As cTestRcp = ListenAndConnect(1)
    oClient.TcpSend("B:hello")
    Assert.True(UiPump.WaitFor(Function() oClient.bClosed AndAlso m_loCandidates(0).bClosed, 4000))
  End Sub

  <Fact>
  Public Sub Tcp_TheListenersIpFilterRejects()
    UiPump.Install()
    Dim oListen As ctlTcpRcp = TcpMgr.Listen(CStr(FreePort()), "127.0.0.1", True, 0)
    AddHandler oListen.evCheckIpAddress, Sub(sender As ctlTcpRcp, cep As IPEndPoint, ByRef bOk As Boolean) bOk = Not IPAddress.IsLoopback(cep.Address)
    m_loDispose.Add(New cDisconnect(oListen))
    Dim oClient As New cTestRcp
    m_loDispose.Add(oClient)
    oClient.TcpConnect("127.0.0.1", CStr(oListen.LocalPort))
    Assert.True(UiPump.WaitFor(Function() oClient.bClosed))
    Assert.Null(m_oAccepted)
  End Sub

  <Fact>
  Public Sub Tcp_ARefusedConnect_IsReportedAsNetworkError()
    UiPump.Install()
    Dim oClient As New cTestRcp
    m_loDispose.Add(oClient)
    ' TcpConnect returns True even with no listener; the refusal comes later as exactly one
    ' network error and a close, with no connected event.
    Assert.True(oClient.TcpConnect("127.0.0.1", CStr(FreePort())))
    Assert.True(UiPump.WaitFor(Function() oClient.bClosed))
    Assert.Single(oClient.loErrors)
    Assert.False(oClient.bConnected)
  End Sub

  <Fact>
  Public Sub Tcp_ListenOnAPortInUse_GivesNothing()
    Dim oListener As New TcpListener(IPAddress.Loopback, 0)
    oListener.Start()
    Try
      ' The port is still held by oListener, so Listen must return Nothing.
      Assert.Null(TcpMgr.Listen(CStr(CType(oListener.LocalEndpoint, IPEndPoint).Port), "127.0.0.1", True, 10L))
    Finally
      oListener.Stop()
    End Try
  End Sub

  <Fact>
  Public Sub Tcp_Aes_WorksBothWays_AcrossSplitPackets()
    UiPump.Install()
    Dim oClient As cTestRcp = ListenAndConnect(0)
    Dim oServer As cTestRcp = m_loCandidates(0)
    ' 33-byte key holding the values 0 to 32.
    Dim abyKey() As Byte = Enumerable.Range(0, 33).Select(Function(i) CByte(i)).ToArray
    oClient.Tcp.ActivateAes(abyKey)
    oServer.Tcp.ActivateAes(abyKey)
    Assert.True(oServer.Tcp.IsEncrypted)

    ' "x0" through "x29999": 138890 digits plus 30000 "x" characters gives 168890, so the server
    ' waits for 6 + 168890 = 168896 characters.
    Dim sBig As String = String.Concat(Enumerable.Range(0, 30000).Select(Function(i) "x" & i))
    oClient.TcpSend("first,")
    oClient.TcpSend(sBig)
    Assert.True(UiPump.WaitFor(Function() oServer.Text.Length = 6 + sBig.Length, 10000))
    Assert.Equal("first," & sBig, oServer.Text)
    ' A positive peak shows encrypted data arrived in parts and the decoder had to hold bytes
    ' back.
    Assert.True(oServer.iAesMaxWaiting > 0)
    oServer.TcpSend("answer")
    Assert.True(UiPump.WaitFor(Function() oClient.Text = "answer"))
  End Sub

  <Fact>
  Public Sub Tcp_AesWithAnotherKey_FailsWithANetworkError()
    UiPump.Install()
    Dim oClient As cTestRcp = ListenAndConnect(0)
    Dim oServer As cTestRcp = m_loCandidates(0)
    ' Different keys on each side: the server fails to decode, reports one error, closes and
    ' passes no text up.
    oClient.Tcp.ActivateAes({1, 2, 3})
    oServer.Tcp.ActivateAes({3, 2, 1})
    oClient.TcpSend("secret")
    Assert.True(UiPump.WaitFor(Function() oServer.bClosed))
    Assert.Single(oServer.loErrors)
    Assert.Equal("", oServer.Text)
  End Sub

  <Fact>
  Public Sub Udp_SendsAndReceives()
    UiPump.Install()
    Using oPeer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
      Dim iPeerPort As Integer = CType(oPeer.Client.LocalEndPoint, IPEndPoint).Port
      Dim oUdp As ctlUdpSock = UdpMgr.Connect("127.0.0.1", CStr(iPeerPort), "Test")
      m_loDispose.Add(oUdp)
      Dim sArrived As String = ""
      AddHandler oUdp.evUdpDataArrival, Sub(sender As ctlUdpSock, aby() As Byte) sArrived = Encoding.ASCII.GetString(aby)
      ' Sends to the address and port the socket was connected to; the peer reply to the sender's
      ' endpoint must come back through evUdpDataArrival.
      Assert.True(oUdp.Send(Encoding.ASCII.GetBytes("ping"), oUdp.RemoteIP, oUdp.RemotePort, False))
      Dim cepFrom As New IPEndPoint(IPAddress.Any, 0)
      Assert.Equal("ping", Encoding.ASCII.GetString(oPeer.Receive(cepFrom)))
      Assert.Equal(oUdp.LocalPort, cepFrom.Port)
      oPeer.Send(Encoding.ASCII.GetBytes("pong"), 4, cepFrom)
      Assert.True(UiPump.WaitFor(Function() sArrived = "pong"))
    End Using
  End Sub

  ''' <summary>
  ''' A pick hides the window; activated again, it stays open and keeps the pick.
  ''' </summary>
  <Fact>
  Public Sub NetworkAdapters_APickHidesTheWindow_WhichShownAgainKeepsIt()
    UiPump.Install()
    Using oForm As New frmNetworkAdapters
      oForm.Show()
      ' Gives the message loop 50 ms so the form can load its adapter list.
      UiPump.Pump(50)
      Dim sIp As String = oForm.GetList().First
      ' Setting the selection is the pick that must hide the form.
      oForm.lbNetworkAdapter.SelectedItem = sIp
      Assert.False(oForm.Visible)
      oForm.Show()
      ' OnActivated is protected on Form, so reflection raises it to simulate the window being
      ' activated again.
      GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm, {EventArgs.Empty})
      Assert.True(oForm.Visible)
      Assert.Equal(sIp, oForm.GetSelectedIp)
    End Using
  End Sub

  <Fact>
  Public Sub NetworkError_RcpParamsAndNewFromStringList_AreInverse()
    ' Tab-separated list: the "networkerror" marker, two key=value items and "x" with no "=".
    Dim oError As New cNetworkError(New MellaVik.cStringList("networkerror" & vbTab & "networkerrorcaller=Data[1]" & vbTab & "networkerror=refused" & vbTab & "x", vbTab))
    ' The description contains the separator itself, and the round trip below must still return it
    ' unchanged.
    oError.ErrorDescription = "line 1" & vbTab & "line 2"
    Dim oCopy As New cNetworkError(New MellaVik.cStringList("networkerror" & vbTab & oError.RcpParams(vbTab), vbTab))
    Assert.Equal("Data[1]", oCopy.Caller)
    Assert.Equal("line 1" & vbTab & "line 2", oCopy.ErrorDescription)
  End Sub

  <Fact>
  Public Sub Vimacc_LogsInWithChallenge_SendsACommand_AndLogsOut()
    UiPump.Install()
    ' Port 0 lets the server pick a port, which oServer.Port then reports.
    Dim oServer As New VimaccServer.cVimaccServer("127.0.0.1", 0, "user", "secret")
    Dim oClient As New cVimaccTestClient
    m_loDispose.Add(oClient)
    Try
      Assert.True(oClient.RcpConnect("127.0.0.1", "", CStr(oServer.Port), "user", "secret"))
      Assert.True(UiPump.WaitFor(Function() oClient.bLoginOk))
      Assert.True(oClient.RcpSendCmd("gettime"))
      Assert.True(UiPump.WaitFor(Function() Len(oClient.sTime) > 0))
      oClient.RcpLogout()
      Assert.True(UiPump.WaitFor(Function() oClient.bDisconnected))
      Assert.True(oClient.bLogoutOk)
      ' A logout must end with DCR_LOGOUTOK and a closed connection state.
      Assert.Equal(cRcpBase.DISCONNECTREASON.DCR_LOGOUTOK, oClient.eReason)
      Assert.Equal(cRcpClntVimaccBase.eConStat.CONSTAT_CLOSED, oClient.RcpGetConStat)
    Finally
      oServer.StopServer()
    End Try
  End Sub

  <Fact>
  Public Sub Vimacc_AResponseThatDoesNotComeInTime_EndsTheConnection()
    UiPump.Install()
    Dim oServer As New VimaccServer.cVimaccServer("127.0.0.1", 0, "user", "secret")
    Dim oClient As New cVimaccTestClient
    m_loDispose.Add(oClient)
    Try
      oClient.RcpConnect("127.0.0.1", "", CStr(oServer.Port), "user", "secret")
      Assert.True(UiPump.WaitFor(Function() oClient.bLoginOk))
      ' The 1 passed with getcameras is the limit the test expects to run out, giving
      ' DCR_CMDTIMEOUT within 4000 ms.
      oClient.RcpSendCmd("getcameras", 1)
      Assert.True(UiPump.WaitFor(Function() oClient.bDisconnected, 4000))
      Assert.Equal(cRcpBase.DISCONNECTREASON.DCR_CMDTIMEOUT, oClient.eReason)
      Assert.True(UiPump.WaitFor(Function() Not oClient.IsTcpConnected))
    Finally
      oServer.StopServer()
    End Try
  End Sub

  <Fact>
  Public Sub Vimacc_ParserReportsSyntaxErrors_AndKeepsTheValidParams()
    UiPump.Install()
    Using oClient As New cVimaccTestClient
      Dim sError As String = Nothing
      ' A repeated key keeps its last value ("2") and adds a "duplicate" message to sError.
      Dim dic As Dictionary(Of String, String) = oClient.MideVia_DeEscapingVimaccParams("rsp=x;a=1;a=2", sError)
      Assert.Equal("2", dic("a"))
      Assert.Contains("duplicate", sError)

      sError = Nothing
      ' "flag" has no value and adds no key, but parsing goes on, so b is still read.
      dic = oClient.MideVia_DeEscapingVimaccParams("flag;b=2", sError)
      Assert.Equal({"b"}, dic.Keys.ToArray)
      Assert.Contains("';' without previous param value", sError)

      sError = Nothing
      ' A backslash takes the next character as is: "\;" gives a literal semicolon, while "\q"
      ' gives "q" and an error naming 'q'.
      dic = oClient.MideVia_DeEscapingVimaccParams("motto=first\; second;x=\q", sError)
      Assert.Equal("first; second", dic("motto"))
      Assert.Equal("q", dic("x"))
      Assert.Contains("'q'", sError)
    End Using
  End Sub
End Class
