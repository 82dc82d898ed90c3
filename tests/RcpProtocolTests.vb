Imports System.Net
Imports TelveRen

''' <summary>
''' The control protocol on 127.0.0.1, through a subclass of each end as the programs' control classes are.
''' </summary>
Public Class RcpProtocolTests
   Implements IDisposable

   Private Const cnstKey As String = "<RCP_KEY_PLACEHOLDER>"
   Private Const cnstPwd As String = "secret"

   ''' <summary>The server end, as SelbeRel's cRcpSvrCtrl uses its base.</summary>
   Private Class cTestSvr : Inherits cRcpSvrNplBase
      ''' <summary>
      ''' Only evCheckVersion sets this, so a server whose login went through is the one with a
      ''' value. A refused login leaves it Nothing.
      ''' </summary>
      Public sVersionInfo As String = Nothing
      Public loLines As New List(Of String)
      ''' <summary>
      ''' -1 means no disconnect has been seen yet, and the tests compare against it.
      ''' </summary>
      Public eReason As DISCONNECTREASON = CType(-1, DISCONNECTREASON)
      Public bLogout As Boolean = False
      Public Sub New(bOnlyEncrypted As Boolean, i64Timeout As Long)
         MyBase.New("TestSvr", "REMOTE_TCP_RCP", cnstKey, bOnlyEncrypted)
         ' These ByRef handlers hand the base class the password and the idle timeout. The timeout
         ' is the test's field value at the moment this server is created.
         AddHandler evGetRcpPassword, Sub(ByRef sPwd As String, ByRef bEncrypted As Boolean) sPwd = cnstPwd
         AddHandler evGetRcpTimeout, Sub(ByRef i64 As Long) i64 = i64Timeout
         AddHandler evCheckVersion, Sub(ByRef sInfo As String, ByRef los As List(Of String))
                                       sVersionInfo = sInfo
                                       los.Add("InstanceName=TheServer")
                                    End Sub
         AddHandler evRcpLineReceived, Sub(ByRef sLine As String, ByRef sCmd As String, ByRef sId As String, ByRef bProcessed As Boolean)
                                          loLines.Add(sCmd & "|" & sId)
                                          ' bProcessed stays False for logout, so the base class
                                          ' goes on handling it. The logout test then sees
                                          ' evRcpLogout and DCR_LOGOUTOK.
                                          bProcessed = sCmd <> "logout"
                                          ' The echo response puts the command's id first and the
                                          ' value of a as x, so the client can match it to its
                                          ' command.
                                          If sCmd = "echo" Then RcpRespond("echo OK", sId & vbTab & "x=" & New MellaVik.cStringList(sLine, vbTab).GetValue("a"))
                                       End Sub
         AddHandler evRcpLogout, Sub() bLogout = True
         AddHandler evRcpDisconnectX, Sub(e As DISCONNECTREASON, ByRef sReason As String)
                                         eReason = e
                                         ' Each server disposes itself when it disconnects, and
                                         ' the refused-login tests wait on IsDisposed for this.
                                         Dispose()
                                      End Sub
      End Sub
   End Class

   ''' <summary>
   ''' TcpMgr asks for modules through evAddRcpModules for each accepted connection. Every server
   ''' made there is kept here so that Dispose can release it.
   ''' </summary>
   Private ReadOnly m_loServers As New List(Of cTestSvr)
   Private ReadOnly m_oListen As ctlTcpRcp
   Private ReadOnly m_iPort As Integer
   Private m_bOnlyEncrypted As Boolean = False
   Private m_i64IdleTimeout As Long = 90

   Public Sub New()
      UiPump.Install()
      ' This listener only finds a free port and is stopped at once, so that TcpMgr can bind the
      ' port itself.
      Dim oFree As New Sockets.TcpListener(IPAddress.Loopback, 0)
      oFree.Start()
      m_iPort = CType(oFree.LocalEndpoint, IPEndPoint).Port
      oFree.Stop()
      ' The handler must be in place before Listen, so that the first accepted connection already
      ' gets a cTestSvr.
      AddHandler TcpMgr.evAddRcpModules, AddressOf AddRcpModules
      m_oListen = TcpMgr.Listen(CStr(m_iPort), "127.0.0.1", False, 10)
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      RemoveHandler TcpMgr.evAddRcpModules, AddressOf AddRcpModules
      m_oListen.Disconnect()
      For Each oSvr As cTestSvr In m_loServers
         oSvr.Dispose()
      Next
   End Sub

   Private Sub AddRcpModules(loIRcp As List(Of IRcp))
      ' The fields are read when a connection arrives, so a test sets m_bOnlyEncrypted or
      ' m_i64IdleTimeout before it connects.
      Dim oSvr As New cTestSvr(m_bOnlyEncrypted, m_i64IdleTimeout)
      m_loServers.Add(oSvr)
      loIRcp.Add(oSvr)
   End Sub

   ''' <summary>
   ''' Called first in each test, so that the test's objects post to the UI thread (see UiPump.Install).
   ''' </summary>
   Private Function Connect(Optional sKey As String = cnstKey, Optional sPwd As String = cnstPwd, Optional bEncrypt As Boolean = False) As cTestRcpClient
      UiPump.Install()
      ' The login parameters reach the server tab-joined in the version info, which the login test
      ' splits to find them.
      Return New cTestRcpClient(sKey).Connect(m_iPort, sPwd, bEncrypt, "devtype=TestDev", "InstanceUuid=U-1")
   End Function

   Private Function LoggedIn(Optional bEncrypt As Boolean = False) As cTestRcpClient
      Dim oClnt As cTestRcpClient = Connect(bEncrypt:=bEncrypt)
      Assert.True(UiPump.WaitFor(Function() oClnt.bLoginOk))
      Return oClnt
   End Function

   <Fact>
   Public Sub Login_PassesTheVersionLinesBothWays()
      Dim oClnt As cTestRcpClient = LoggedIn()
      ' Single works because only the server whose login went through has sVersionInfo set.
      Dim oSvr As cTestSvr = m_loServers.Single(Function(o) o.sVersionInfo IsNot Nothing)
      Assert.Contains("InstanceUuid=U-1", oSvr.sVersionInfo.Split(vbTab))
      Assert.Contains("devtype=TestDev", oSvr.sVersionInfo.Split(vbTab))
      ' clienthost and TestClnt are the machine and product names that cTestRcpClient passes to
      ' its base class.
      Assert.Equal("clienthost", oSvr.RemoteMachineName)
      Assert.Equal("TestClnt", oSvr.RemoteProduct)
      Assert.Equal("127.0.0.1", oSvr.RemoteLocalIp)
      Assert.Contains("InstanceName=TheServer", oClnt.sServerLine.Split(vbTab))
      Assert.Equal(Environment.MachineName, oClnt.RemoteMachineName)
      Assert.Matches("^\d+\.\d+\.\d+\.\d+$", oClnt.RemoteVersion)
      Assert.Equal(oClnt.RemoteVersion, oSvr.RemoteVersion)
      Assert.False(oClnt.Tcp.IsEncrypted)
      Assert.Null(oClnt.sError)
      oClnt.Dispose()
   End Sub

   <Theory>
   <InlineData("wrong key", cnstPwd, False, False, "invalid rcp key")>
   <InlineData(cnstKey, "wrong password", False, False, "invalid password")>
   <InlineData(cnstKey, cnstPwd, False, True, "only encrypted connections are allowed")>
   Public Sub Login_IsRefused(sKey As String, sPwd As String, bEncrypt As Boolean, bOnlyEncrypted As Boolean, sCause As String)
      m_bOnlyEncrypted = bOnlyEncrypted
      Dim oClnt As cTestRcpClient = Connect(sKey, sPwd, bEncrypt)
      ' Each refusal ends the client with DCR_LOGOUTFORCED, and the error text the client receives
      ' ends with the cause of that case.
      Assert.True(UiPump.WaitFor(Function() oClnt.eReason = cRcpBase.DISCONNECTREASON.DCR_LOGOUTFORCED))
      Assert.EndsWith(sCause, oClnt.sError)
      Assert.False(oClnt.bLoginOk)
      Assert.True(UiPump.WaitFor(Function() m_loServers.Any(Function(o) o.IsDisposed)))
      ' A refused client never reaches evCheckVersion on any server.
      Assert.All(m_loServers, Sub(o) Assert.Null(o.sVersionInfo))
      oClnt.Dispose()
   End Sub

   <Fact>
   Public Sub EncryptedLink_CarriesCommandsAndResponses()
      ' Setting the server to accept only encrypted links also checks that an encrypted login gets
      ' through.
      m_bOnlyEncrypted = True
      Dim oClnt As cTestRcpClient = LoggedIn(bEncrypt:=True)
      Assert.True(oClnt.Tcp.IsEncrypted)
      Assert.True(m_loServers.Single(Function(o) o.sVersionInfo IsNot Nothing).Tcp.IsEncrypted)
      ' The umlauts check that non-ASCII text survives the encrypted link in both directions.
      oClnt.RcpSendCmd("echo" & vbTab & "a=äöü", "7", 5)
      Dim oAnswer As MellaVik.cStringList = oClnt.WaitForLine("echo OK")
      Assert.Equal("7", oAnswer.GetItem(1))
      Assert.Equal("äöü", oAnswer.GetValue("x"))
      oClnt.Dispose()
   End Sub

   <Fact>
   Public Sub Command_GetsItsResponseWithItsId_AndTheServerSendsUnaskedLines()
      Dim oClnt As cTestRcpClient = LoggedIn()
      Dim oSvr As cTestSvr = m_loServers.Single(Function(o) o.sVersionInfo IsNot Nothing)
      oClnt.RcpSendCmd("echo" & vbTab & "a=1", "42", 5)
      Assert.Equal("42", oClnt.WaitForLine("echo OK").GetItem(1))
      Assert.Equal("echo|42", oSvr.loLines(0))
      oClnt.RcpResetTimeout()
      ' A line sent with an empty id is unasked: the item after its name is empty, and the value
      ' after the tab is datalinkid.
      oSvr.RcpRespond("incoming tcp connection", vbTab & "datalinkid=3")
      Dim oUnasked As MellaVik.cStringList = oClnt.WaitForLine("incoming tcp connection")
      Assert.Equal("", oUnasked.GetItem(1))
      Assert.Equal("3", oUnasked.GetValue("datalinkid"))
      oClnt.Dispose()
   End Sub

   <Fact>
   Public Sub Command_WithoutAnswer_TimesOut()
      Dim oClnt As cTestRcpClient = LoggedIn()
      ' The server never answers silent, so with 1 as the last argument the client ends the link
      ' with DCR_CMDTIMEOUT within the five seconds waited.
      oClnt.RcpSendCmd("silent", "", 1)
      Assert.True(UiPump.WaitFor(Function() oClnt.eReason = cRcpBase.DISCONNECTREASON.DCR_CMDTIMEOUT, 5000))
      ' The client's timeout closes the TCP link, which the server sees as DCR_TCPCLOSED.
      Assert.True(UiPump.WaitFor(Function() m_loServers.Single(Function(o) o.sVersionInfo IsNot Nothing).eReason = cRcpBase.DISCONNECTREASON.DCR_TCPCLOSED))
      oClnt.Dispose()
   End Sub

   <Fact>
   Public Sub Alive_KeepsAnIdleClientLoggedIn_ThatTheIdleTimeoutWouldDrop()
      ' An idle timeout of 2 is shorter than the 4.5 seconds pumped below, so a client that stays
      ' silent would be dropped. The alive lines the client sends keep it connected.
      m_i64IdleTimeout = 2
      Dim oClnt As cTestRcpClient = LoggedIn()
      UiPump.Pump(4500)
      Dim oSvr As cTestSvr = m_loServers.Single(Function(o) o.sVersionInfo IsNot Nothing)
      Assert.Equal(CType(-1, cRcpBase.DISCONNECTREASON), oSvr.eReason)
      Assert.Contains("alive|", oSvr.loLines)
      Assert.True(oClnt.IsTcpConnected)
      oClnt.Dispose()
      ' Disposing the client closes the connection, and the server records DCR_TCPCLOSED.
      Assert.True(UiPump.WaitFor(Function() oSvr.eReason = cRcpBase.DISCONNECTREASON.DCR_TCPCLOSED))
   End Sub

   <Fact>
   Public Sub Logout_ClosesTheLinkOnBothEnds()
      Dim oClnt As cTestRcpClient = LoggedIn()
      Dim oSvr As cTestSvr = m_loServers.Single(Function(o) o.sVersionInfo IsNot Nothing)
      ' The logout makes the server raise evRcpLogout, and both ends then close with DCR_LOGOUTOK.
      oClnt.RcpLogout()
      Assert.True(UiPump.WaitFor(Function() oSvr.eReason = cRcpBase.DISCONNECTREASON.DCR_LOGOUTOK))
      Assert.True(oSvr.bLogout)
      Assert.True(UiPump.WaitFor(Function() oClnt.eReason = cRcpBase.DISCONNECTREASON.DCR_LOGOUTOK))
      Assert.False(oClnt.IsTcpConnected)
      oClnt.Dispose()
   End Sub

End Class
