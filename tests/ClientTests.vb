Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports BelriTecUdp_Client

''' <summary>
''' The relay client's jobs end to end on 127.0.0.1: the client runs beside SelbeRel (SelbeRelHost, started behind its
''' licence check) on SelbeRel's UI thread, as one program each, driven through its windows, with TCP and UDP echo
''' targets and sources that call the server. Each test starts the client afresh, without a settings file.
''' </summary>
Public Class ClientTests
   Implements IClassFixture(Of SelbeRelFixture), IDisposable

   ''' <summary>
   ''' The client's main window for the running test. StartClient replaces it when a test restarts
   ''' the client, so the helpers read this field each time instead of keeping their own copy.
   ''' </summary>
   Private m_oClnt As frmMain
   ''' <summary>
   ''' Sockets, listeners and source connections that a test opens. Dispose closes them after the
   ''' client has stopped. Closing a UDP client or a listener socket makes the blocked Receive or
   ''' AcceptTcpClient on an echo thread throw, and that thread's empty Catch then lets it end.
   ''' </summary>
   Private ReadOnly m_loDispose As New List(Of IDisposable)
   ''' <summary>
   ''' Holds every text raised through MellaVik's evMsg during the test, in arrival order.
   ''' Target_NetInfosAndErrorsAreAnnouncedToTheServer searches it for its "NetworkError announced"
   ''' entry.
   ''' </summary>
   Private ReadOnly m_losMsg As New List(Of String)

   Public Sub New()
      Run(Sub()
             ' The settings file sits beside the client assembly with the extension "cfg". It is
             ' deleted before the client starts because Configuration_IsTheSameAfterARestart shows
             ' that a start reads back what an earlier run left. File.Delete raises no error when
             ' the file is absent.
             IO.File.Delete(IO.Path.ChangeExtension(GetType(frmConfigBase).Assembly.Location, "cfg"))
             m_oClnt = StartClient()
             ' Hooked up only after the start, so messages raised while the windows open are not
             ' collected.
             AddHandler MellaVik.MellaVik.evMsg, AddressOf MsgHandler
          End Sub)
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      Run(Sub()
             ' The handler comes off first, so nothing raised during shutdown is added to the
             ' list, and the shared event no longer holds a delegate to this test instance.
             RemoveHandler MellaVik.MellaVik.evMsg, AddressOf MsgHandler
             StopClient()
             For Each o As IDisposable In m_loDispose
                o.Dispose()
             Next
          End Sub)
   End Sub

#Region "Helpers"
   Private Sub MsgHandler(sender As Object, ByRef e As MellaVik.MsgEventArgs)
      m_losMsg.Add(e.sMsg)
   End Sub

   ''' <summary>
   ''' The client's My.Forms collection. Reading one of its properties while it is Nothing creates a
   ''' new default instance of that form, which is how StartClient gets a fresh window after
   ''' StopClient.
   ''' </summary>
   Private Shared Function Forms() As BelriTecUdp_Client.My.MyProject.MyForms
      Return BelriTecUdp_Client.My.MyProject.Forms
   End Function

   Private Shared Function StartClient() As frmMain
      Dim oClnt As frmMain = Forms.frmMain
      oClnt.Show()
      ' A short pump lets the window's load and show handling run before a test touches its
      ' controls.
      UiPump.Pump(50)
      Return oClnt
   End Function

   ''' <summary>
   ''' Closes the client's windows as the end of the program does, so that the next start makes them anew.
   ''' </summary>
   Private Sub StopClient()
      ' Setting a My.Forms property to Nothing disposes that default instance. Every client window
      ' is cleared so that no whitelist, configuration or table carries over into the next
      ' StartClient.
      m_oClnt.Close()
      Forms.frmDataConnectionTable = Nothing
      Forms.frmWhiteList = Nothing
      Forms.frmConfig = Nothing
      Forms.frmMain = Nothing
   End Sub

   ''' <summary>
   ''' Points the client at SelbeRel, connects and waits for the answer to the login.
   ''' </summary>
   Private Sub Connect(Optional sPwd As String = cnstPwd, Optional bEncrypt As Boolean = True)
      ' The encryption choice sits on the configuration window and is set before the click.
      ' Connect_LogsInToTheServer checks IsEncrypted on the resulting login, and the Relay theory
      ' passes False here.
      Forms.frmConfig.chbEncryptTcpToServer.Checked = bEncrypt
      m_oClnt.tbServerHostNameOrIpa.Text = "127.0.0.1"
      m_oClnt.tbServerPort.Text = CStr(iPort)
      m_oClnt.tbRcpPwd.Text = sPwd
      ' Connect returns on any outcome. The wait ends once the button leaves yellow: lime for a
      ' login, red for a rejected password, orange for an outdated server.
      m_oClnt.cbConnect.PerformClick()
      ' On timeout the status label's text becomes the failure message, so a hung login shows the
      ' client's own reason.
      Assert.True(UiPump.WaitFor(Function() m_oClnt.cbConnect.BackColor <> Color.Yellow), m_oClnt.labStatus.Text)
   End Sub

   ''' <summary>
   ''' Enters a job into the table's new row as a user does: each cell is made current, edited and left, the protocol
   ''' picked from its drop-down.
   ''' </summary>
   Private Function AddForwardJob(iServerPort As Integer, iDstPort As Integer, sProtocol As String) As DataGridViewRow
      Dim oGrid As DataGridView = m_oClnt.dgvCfgFwdTable
      Dim oRow As DataGridViewRow = oGrid.Rows(oGrid.NewRowIndex)
      ' The four values fill the first four columns in order (server port, target host, target
      ' port, protocol), and the target host is always loopback.
      Dim asValues() As String = {CStr(iServerPort), "127.0.0.1", CStr(iDstPort), sProtocol}
      For i As Integer = 0 To asValues.Length - 1
         oGrid.CurrentCell = oRow.Cells(i)
         ' BeginEdit(True) selects the cell's text so that the assignment below replaces it. It
         ' returns False for a cell that cannot be edited, which the assert reports at that
         ' column.
         Assert.True(oGrid.BeginEdit(True))
         ' The protocol column edits through a ComboBox, whose SelectedItem has to be one of its
         ' items. The tests pass "TCP" or "UDP"; the other columns take the text directly.
         If TypeOf oGrid.EditingControl Is ComboBox Then CType(oGrid.EditingControl, ComboBox).SelectedItem = asValues(i) Else oGrid.EditingControl.Text = asValues(i)
      Next
      ' Moving the current cell ends the edit and commits the last value, as each loop step did
      ' for the cell before it. Once editing began, the grid added a fresh new-row below, so the
      ' returned row is a real row that later code can reach as row 0.
      oGrid.CurrentCell = oRow.Cells(0)
      UiPump.Pump(50)
      Return oRow
   End Function

   ''' <summary>
   ''' Passes ClickCell the name OnCellContentClick, the handler behind a click on a cell's content,
   ''' such as the start/stop and logger buttons of the job table.
   ''' </summary>
   Private Sub Click(oRow As DataGridViewRow, oColumn As DataGridViewColumn)
      ClickCell(m_oClnt.dgvCfgFwdTable, "OnCellContentClick", oColumn, oRow)
   End Sub

   ''' <summary>
   ''' A job to the target, started from the table; gives the job's port on the server.
   ''' </summary>
   Private Function StartedForwardJob(iDstPort As Integer, sProtocol As String) As Integer
      Dim iServerPort As Integer = FreePort()
      Dim oRow As DataGridViewRow = AddForwardJob(iServerPort, iDstPort, sProtocol)
      Click(oRow, m_oClnt.colStartStop)
      ' On timeout the acknowledgement cell's text becomes the failure message, showing what the
      ' client last reported for the job.
      Assert.True(UiPump.WaitFor(Function() CStr(oRow.Cells(m_oClnt.colStatus.Index).Value) = "active"), CStr(oRow.Cells(m_oClnt.colAcknowledgement.Index).Value))
      Return iServerPort
   End Function

   ''' <summary>
   ''' A target that sends back what it gets, TCP or UDP on a free port, served on a thread of its own.
   ''' </summary>
   Private Function StartEcho(sProtocol As String) As Integer
      Dim oServe As Action
      If sProtocol = "UDP" Then
         ' Binding to port 0 lets the system choose a free port, which the next lines read back as
         ' the result.
         Dim oUdp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
         m_loDispose.Add(oUdp)
         ' Assigning to the function's name sets the return value without leaving, because the
         ' serving thread is still started at the end.
         StartEcho = CType(oUdp.Client.LocalEndPoint, IPEndPoint).Port
         oServe = Sub()
                     Do
                        ' Receive overwrites cep with the sender's endpoint, so each datagram goes
                        ' back whole, as one datagram, to whoever sent it.
                        Dim cep As New IPEndPoint(IPAddress.Any, 0)
                        Dim aby() As Byte = oUdp.Receive(cep)
                        oUdp.Send(aby, aby.Length, cep)
                     Loop
                  End Sub
      Else
         Dim oListener As New TcpListener(IPAddress.Loopback, 0)
         oListener.Start()
         ' The listener's socket is what Dispose closes, and closing it makes AcceptTcpClient
         ' throw and ends the loop.
         m_loDispose.Add(oListener.Server)
         StartEcho = CType(oListener.LocalEndpoint, IPEndPoint).Port
         oServe = Sub()
                     Do
                        Using oTcp As TcpClient = oListener.AcceptTcpClient()
                           ' Serves one connection at a time: the loop returns to AcceptTcpClient
                           ' only after Read gives 0, when the peer closes. Example: "shown"
                           ' arrives as 5 bytes, Read returns 5, and those 5 bytes are written
                           ' back.
                           Dim aby(65535) As Byte
                           Dim iCnt As Integer = oTcp.GetStream.Read(aby, 0, aby.Length)
                           While iCnt > 0
                              oTcp.GetStream.Write(aby, 0, iCnt)
                              iCnt = oTcp.GetStream.Read(aby, 0, aby.Length)
                           End While
                        End Using
                     Loop
                  End Sub
      End If
      ' A background thread never keeps the test process alive. The empty Catch swallows the
      ' exception raised once the socket is closed, which is how the thread ends.
      Call New Threading.Thread(Sub()
                                   Try
                                      oServe()
                                   Catch ex As Exception
                                   End Try
                                End Sub) With {.IsBackground = True}.Start()
   End Function

   Private Function ConnectSource(iServerPort As Integer) As TcpClient
      ' This constructor connects at once and throws when nothing listens on the port.
      Dim oSrc As New TcpClient("127.0.0.1", iServerPort)
      m_loDispose.Add(oSrc)
      Return oSrc
   End Function

   ''' <summary>
   ''' Sends the text from the source and gives back what has come back, while both programs go on working.
   ''' </summary>
   Private Shared Function Echo(oSrc As TcpClient, sText As String) As String
      ' Bytes, not characters, are counted. "Grüße" has 5 characters but 7 UTF-8 bytes, since ü
      ' and ß take 2 each, so the wait below is for 7 bytes.
      Dim aby() As Byte = Text.Encoding.UTF8.GetBytes(sText)
      oSrc.GetStream.Write(aby, 0, aby.Length)
      ' The wait's result is not checked. After a timeout whatever has arrived is read, possibly
      ' nothing, and the caller's comparison then fails on the partial text.
      UiPump.WaitFor(Function() oSrc.Available >= aby.Length)
      ' The buffer is sized to what is available now and filled by one Read. With 0 bytes
      ' available the array is empty and the result is "".
      Dim abyBack(oSrc.Available - 1) As Byte
      Return Text.Encoding.UTF8.GetString(abyBack, 0, oSrc.GetStream.Read(abyBack, 0, abyBack.Length))
   End Function

   Private Shared Function DataConnections() As DataGridView
      ' Column 0 of each row holds the cDataConnection itself, which tests cast to read its token
      ' and ports.
      Return Forms.frmDataConnectionTable.dgv
   End Function
#End Region

   <Fact>
   Public Sub Connect_LogsInToTheServer()
      Run(Sub()
             Connect()
             Assert.Equal(Color.Lime, m_oClnt.cbConnect.BackColor)
             Assert.StartsWith("Connected to BelriTec TCP Server", m_oClnt.labStatus.Text)
             Assert.True(m_oClnt.RcpClntCtrl.Tcp.IsEncrypted)
             ' The server's client table is searched by this client's Uuid, tying that row to this
             ' instance. Its name and a lime status cell show the login arrived.
             Dim oRow As DataGridViewRow = Row(frm.ClientTable, frm.ClientUuid, Forms.frmConfig.Uuid)
             Assert.Equal(Forms.frmConfig.InstanceName, oRow.Cells(frm.ClientName.Index).Value)
             Assert.Equal(Color.Lime, oRow.Cells(frm.ConnectionStatus.Index).Style.BackColor)

             ' A second click on the same button disconnects, and the server turns the row's
             ' status cell red.
             m_oClnt.cbConnect.PerformClick()
             Assert.True(UiPump.WaitFor(Function() oRow.Cells(frm.ConnectionStatus.Index).Style.BackColor = Color.Red))
             Assert.StartsWith("Disconnected from", m_oClnt.labStatus.Text)
          End Sub)
   End Sub

   <Fact>
   Public Sub Connect_ReportsAWrongPassword()
      Run(Sub()
             Connect("not the password")
             ' Connect has returned because the button left yellow; red and the label's ending
             ' give the reason.
             Assert.Equal(Color.Red, m_oClnt.cbConnect.BackColor)
             Assert.EndsWith("invalid password", m_oClnt.labStatus.Text)
          End Sub)
   End Sub

   <Fact>
   Public Sub Connect_WithoutAHost_ShowsTheReason()
      Run(Sub()
             ' With auto-reconnect off, a dropped or failed connection leaves the button at
             ' "Connect", as the second half of the reconnect test shows.
             Forms.frmConfig.chbAutoReconnect.Checked = False
             ' Nothing is pumped between this click and the asserts, so the empty host is rejected
             ' within the click itself. The message shows the address as host, colon and port,
             ' with the host empty.
             m_oClnt.cbConnect.PerformClick()
             Assert.Equal(Color.Red, m_oClnt.cbConnect.BackColor)
             Assert.Equal("Connect: invalid server address or port ':53642'", m_oClnt.labStatus.Text)
             Assert.Equal("Connect", m_oClnt.cbConnect.Text)
          End Sub)
   End Sub

   ''' <summary>
   ''' SelbeRel tells the suite's version; the version the client has taken from the login is set back to an older one,
   ''' and the login is taken again.
   ''' </summary>
   <Fact>
   Public Sub Connect_WarnsOfAServerOlderThanTheMinimumVersion()
      Run(Sub()
             Connect()
             Dim oCtrl As cRcpClntCtrl = m_oClnt.RcpClntCtrl
             ' GetField is called on TelveRen.cRcpClntNplBase because a private field is found
             ' only through the type that declares it, not through the derived cRcpClntCtrl.
             GetType(TelveRen.cRcpClntNplBase).GetField("m_sRemoteVersion", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(oCtrl, "0.1.0.5")
             ' The private login handler runs again with no arguments, so the client judges the
             ' lowered version as it would after a real login.
             GetType(cRcpClntCtrl).GetMethod("EventhandlerLoginOk", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCtrl, Nothing)
             Assert.Equal(Color.Orange, m_oClnt.cbConnect.BackColor)
             Assert.StartsWith("Outdated version of BelriTec TCP Server", m_oClnt.labStatus.Text)
             Assert.EndsWith("Please update BelriTec TCP Server at least to version 0.1.0.7!", m_oClnt.labStatus.Text)
          End Sub)
   End Sub

   <Fact>
   Public Sub AutoReconnect_ConnectsAgainWhenTheServerDropsTheClient_AndStartsItsJobsAgain()
      Run(Sub()
             Connect()
             Dim iServerPort As Integer = StartedForwardJob(StartEcho("TCP"), "TCP")
             ' The controller from the first login is kept; a reconnect shows as the client
             ' holding a different instance.
             Dim oFirst As cRcpClntCtrl = m_oClnt.RcpClntCtrl
             MellaVik.MellaVik.MideVia_SilentMode = True
             frm.cbDisconnectAllClients.PerformClick()
             ' Up to 10 seconds are allowed. Both a new controller and a lime button are required,
             ' so the lime left from the first login cannot pass.
             Assert.True(UiPump.WaitFor(Function() m_oClnt.RcpClntCtrl IsNot oFirst AndAlso m_oClnt.cbConnect.BackColor = Color.Lime, 10000))
             ' Row 0 is the job StartedForwardJob added; it has to become active again without the
             ' test clicking Start.
             Assert.True(UiPump.WaitFor(Function() CStr(m_oClnt.dgvCfgFwdTable.Rows(0).Cells(m_oClnt.colStatus.Index).Value) = "active"))
             ' A fresh source on the same server port proves the restarted job relays to the same
             ' echo target.
             Assert.Equal("again", Echo(ConnectSource(iServerPort), "again"))

             Forms.frmConfig.chbAutoReconnect.Checked = False
             frm.cbDisconnectAllClients.PerformClick()
             ' A fixed three seconds is pumped instead of waiting for a condition, because the
             ' test checks that no reconnect happens in that time.
             UiPump.Pump(3000)
             Assert.Equal(SystemColors.Control, m_oClnt.cbConnect.BackColor)
             Assert.Equal("Connect", m_oClnt.cbConnect.Text)
          End Sub)
   End Sub

   <Fact>
   Public Sub Whitelist_IsSentAndItsResultShownOnTheConfigPage()
      Run(Sub()
             Connect()
             Dim oConfig As frmConfig = Forms.frmConfig
             Dim oWhiteList As frmWhiteList = Forms.frmWhiteList
             oConfig.Show()
             oConfig.cbWhiteList.PerformClick()
             ' The whitelist window is visible right after the click, without any pumping.
             Assert.True(oWhiteList.Visible)
             ' Two valid addresses give "2 valid entries", and the server's answer turns the
             ' config page's button lime.
             oWhiteList.tbWhiteList.Text = "127.0.0.1" & vbCrLf & "10.1.2.3"
             oWhiteList.cbOk.PerformClick()
             Assert.True(UiPump.WaitFor(Function() oConfig.cbWhiteList.BackColor = Color.Lime))
             Assert.Equal("whitelist has 2 valid entries!", oWhiteList.labStatus.Text)

             oConfig.cbWhiteList.PerformClick()
             ' One line that is no address makes the list fail, and the status names that entry in
             ' quotes.
             oWhiteList.tbWhiteList.Text = "127.0.0.1" & vbCrLf & "no.address"
             oWhiteList.cbOk.PerformClick()
             Assert.True(UiPump.WaitFor(Function() oConfig.cbWhiteList.BackColor = Color.Red))
             Assert.Equal("whitelist has invalid entries: 'no.address'", oWhiteList.labStatus.Text)
          End Sub)
   End Sub

   <Fact>
   Public Sub ForwardJob_IsStartedAndStoppedFromTheTable()
      Run(Sub()
             Connect()
             Dim iServerPort As Integer = FreePort()
             ' No source connects here, so the target port is never used; the job only has to open
             ' its port on the server.
             Dim oRow As DataGridViewRow = AddForwardJob(iServerPort, 7, "TCP")
             Click(oRow, m_oClnt.colStartStop)
             Assert.True(UiPump.WaitFor(Function() CStr(oRow.Cells(m_oClnt.colStatus.Index).Value) = "active"))
             Assert.Equal("Forwardjob is active", oRow.Cells(m_oClnt.colAcknowledgement.Index).Value)
             Assert.Equal("Stop", oRow.Cells(m_oClnt.colStartStop.Index).Value)
             Assert.NotNull(Row(frm.ForwardJobTable, frm.ServerPort, iServerPort))

             Click(oRow, m_oClnt.colStartStop)
             Assert.True(UiPump.WaitFor(Function() CStr(oRow.Cells(m_oClnt.colStatus.Index).Value) = "stopped"))
             ' Stopping reports how many data connections were open, here none, and the server
             ' port then no longer listens.
             Assert.Equal("Forwardjob stopped when 0 data connections were active", oRow.Cells(m_oClnt.colAcknowledgement.Index).Value)
             Assert.False(IsListening(iServerPort))
          End Sub)
   End Sub

   <Theory>
   <InlineData("TCP", False)>
   <InlineData("TCP", True)>
   <InlineData("UDP", False)>
   <InlineData("UDP", True)>
   Public Sub Relay_BringsTheSourcesBytesToTheTargetAndBack(sProtocol As String, bEncrypt As Boolean)
      Run(Sub()
             Connect(bEncrypt:=bEncrypt)
             ' Built inside out: the echo target first, then the job pointing at it, then a source
             ' on the job's server port. For UDP jobs the source still speaks TCP to the server.
             Dim oSrc As TcpClient = ConnectSource(StartedForwardJob(StartEcho(sProtocol), sProtocol))
             Assert.Equal("hello target", Echo(oSrc, "hello target"))
             ' A second exchange on the same source shows the data connection stays open after the
             ' first.
             Assert.Equal("and again", Echo(oSrc, "and again"))
             ' The data connection's token depends on the encryption setting: "<§-" with it, "<--"
             ' without.
             Assert.Equal(If(bEncrypt, "<§-", "<--"), CType(DataConnections.Rows(0).Cells(0).Value, cDataConnection).ClientServerConnectionToken)
          End Sub)
   End Sub

   ''' <summary>
   ''' A server whose "connect OK" reaches the data link in three packets, split before the line's end: the client's data
   ''' link and the library's both take the target and the bytes after the reply.
   ''' </summary>
   <Fact>
   Public Sub DataLink_TakesAReplySplitBeforeItsLineEnd()
      Run(Sub()
             Dim oListener As New TcpListener(IPAddress.Loopback, 0)
             oListener.Start()
             m_loDispose.Add(oListener.Server)
             Call New Threading.Thread(Sub()
                                          Try
                                             ' The loop serves the two data links one after the
                                             ' other on the same port.
                                             Do
                                                Using oTcp As TcpClient = oListener.AcceptTcpClient()
                                                   ' The link's opening request, up to 256 bytes, is
                                                   ' read and ignored.
                                                   oTcp.GetStream.Read(New Byte(255) {}, 0, 256)
                                                   ' The reply is cut inside "target" and inside the
                                                   ' address, and "data" follows the CrLf in the last
                                                   ' part, so the target is whole only once all three
                                                   ' parts are joined.
                                                   For Each sPart As String In {"connect OK, tar", "get=10.9", ".8.7:8080" & vbCrLf & "data"}
                                                      ' Encoding.Default writes this ASCII text at one
                                                      ' byte per character, so sPart.Length is also the
                                                      ' byte count.
                                                      oTcp.GetStream.Write(Text.Encoding.Default.GetBytes(sPart), 0, sPart.Length)
                                                      ' The pause makes the parts arrive separately
                                                      ' instead of joined in one read.
                                                      Threading.Thread.Sleep(300)
                                                   Next
                                                End Using
                                             Loop
                                          Catch ex As Exception
                                          End Try
                                       End Sub) With {.IsBackground = True}.Start()
             Dim sPort As String = CStr(CType(oListener.LocalEndpoint, IPEndPoint).Port)
             Dim losGot As New List(Of String)
             Dim oClntData As New cRcpClntData
             ' Both handlers feed one list, so the order of target and data is checked as well as
             ' their text.
             AddHandler oClntData.evTargetParamsReceived, Sub(o, sHost, sParam) losGot.Add(sHost & ":" & sParam)
             AddHandler oClntData.evDataReceivedFromServer, Sub(o, aby) losGot.Add(Text.Encoding.Default.GetString(aby))
             oClntData.Connect("127.0.0.1", sPort, 1)
             ' The client's own cRcpClntData has to deliver both entries before the library's one
             ' connects.
             Assert.True(UiPump.WaitFor(Function() losGot.Count = 2))
             Dim oLibData As New BelriTecTcp_Client.cRcpClntData
             AddHandler oLibData.evTargetParamsReceived, Sub(o, sHost, sParam) losGot.Add(sHost & ":" & sParam)
             AddHandler oLibData.evDataReceivedFromServer, Sub(o, aby) losGot.Add(Text.Encoding.Default.GetString(aby))
             oLibData.Connect("127.0.0.1", sPort, 2)
             Assert.True(UiPump.WaitFor(Function() losGot.Count = 4))
             Assert.Equal({"10.9.8.7:8080", "data", "10.9.8.7:8080", "data"}, losGot)
          End Sub)
   End Sub

   <Fact>
   Public Sub DataConnectionTable_ShowsAndClosesTheConnections()
      Run(Sub()
             Connect()
             Dim iServerPort As Integer = StartedForwardJob(StartEcho("TCP"), "TCP")
             Dim oSrc As TcpClient = ConnectSource(iServerPort)
             Assert.Equal("shown", Echo(oSrc, "shown"))
             Assert.Equal(1, DataConnections.Rows.Count)
             Dim oCells As DataGridViewCellCollection = DataConnections.Rows(0).Cells
             Assert.Equal({"127.0.0.1", CStr(iServerPort), "127.0.0.1"}, {oCells(5).Value, CStr(oCells(7).Value), oCells(14).Value})
             Assert.Equal(Color.Lime, oCells(16).Style.BackColor)

             ' This column's click goes through OnCellClick, not OnCellContentClick as in the job
             ' table, and closes the data connection.
             ClickCell(DataConnections, "OnCellClick", DataConnections.Columns(24), DataConnections.Rows(0))
             ' The source sees its connection closed from the far side, and the row then leaves
             ' the client's table.
             Assert.True(UiPump.WaitFor(Function() IsClosedByServer(oSrc)))
             Assert.True(UiPump.WaitFor(Function() DataConnections.Rows.Count = 0))
          End Sub)
   End Sub

   <Fact>
   Public Sub Target_NetInfosAndErrorsAreAnnouncedToTheServer()
      Run(Sub()
             Connect()
             Dim oSrc As TcpClient = ConnectSource(StartedForwardJob(StartEcho("TCP"), "TCP"))
             Assert.Equal("infos", Echo(oSrc, "infos"))
             ' This is the server's data connection table, not the client's.
             Dim oCells As DataGridViewCellCollection = frm.DataConnectionTable.Rows(0).Cells
             ' Waited on because the target's details reach the server after the echo, announced
             ' by the client.
             Assert.True(UiPump.WaitFor(Function() Color.Lime = oCells(frm.DC_Fwd3.Index).Style.BackColor))
             Assert.Equal("127.0.0.1", oCells(frm.DC_TargetIpa.Index).Value)
             ' The server shows, as the client's port toward the target, the same local port the
             ' client recorded in its cDataConnection.
             Assert.Equal(CType(DataConnections.Rows(0).Cells(0).Value, cDataConnection).DstNetLocalPort, CStr(oCells(frm.DC_ClientPortToTarget.Index).Value))

             ' Nothing listens on a fresh FreePort, so the client's connection to the target
             ' fails. The server closes the source, and the client's messages include the
             ' announced network error.
             Dim oSrcToNothing As TcpClient = ConnectSource(StartedForwardJob(FreePort(), "TCP"))
             Assert.True(UiPump.WaitFor(Function() IsClosedByServer(oSrcToNothing)))
             Assert.Contains(m_losMsg, Function(s) s.StartsWith("NetworkError announced"))
          End Sub)
   End Sub

   <Fact>
   Public Sub DataLogger_LogsTheTrafficSavesItAndKeepsItsEncoding()
      Run(Sub()
             Connect()
             Dim oSrc As TcpClient = ConnectSource(StartedForwardJob(StartEcho("TCP"), "TCP"))
             Dim oRow As DataGridViewRow = m_oClnt.dgvCfgFwdTable.Rows(0)
             ' The logger button opens the window, kept as the value of the colDataLogger cell of
             ' the same row.
             Click(oRow, m_oClnt.colLogger)
             Dim oLogger As frmDataLogger = oRow.Cells(m_oClnt.colDataLogger.Index).Value
             Assert.True(oLogger.Visible)
             Dim asFiles() As String = {IO.Path.GetTempFileName(), IO.Path.GetTempFileName()}
             oLogger.tbFileNameRcv.Text = asFiles(0)
             oLogger.tbFileNameSnd.Text = asFiles(1)
             oLogger.encselLog.SelectEncodingByName("utf-8")
             ' Selecting in code does not raise SelectionChangeCommitted, which a ComboBox raises
             ' only for a user's choice, so the protected handler is invoked by reflection to make
             ' the logger apply UTF-8.
             GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oLogger.encselLog, {EventArgs.Empty})

             Assert.Equal("Grüße", Echo(oSrc, "Grüße"))
             ' The logger lists three rows for this one exchange: two marked "<--" and then one
             ' "-->", the text in the third.
             Assert.True(UiPump.WaitFor(Function() oLogger.dgv.Rows.Count = 3))
             Assert.Equal({"<--", "<--", "-->"}, oLogger.dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(4).Value)))
             Assert.Equal("Grüße", oLogger.dgv.Rows(2).Cells(6).Value)
             ' File.ReadAllText reads UTF-8 by default, so "Grüße" reads back only if both files
             ' were written in the chosen encoding.
             Assert.Equal({"Grüße", "Grüße"}, asFiles.Select(Function(s) IO.File.ReadAllText(s)))
             Array.ForEach(asFiles, AddressOf IO.File.Delete)

             ' The encoding choice has to come back after a restart within the same process.
             StopClient()
             m_oClnt = StartClient()
             Click(m_oClnt.dgvCfgFwdTable.Rows(0), m_oClnt.colLogger)
             Assert.Equal("utf-8", CType(m_oClnt.dgvCfgFwdTable.Rows(0).Cells(m_oClnt.colDataLogger.Index).Value, frmDataLogger).encselLog.Encoding.WebName)
          End Sub)
   End Sub

   <Fact>
   Public Sub Configuration_IsTheSameAfterARestart()
      Run(Sub()
             ' No connection is made; the values only need to be saved and read back.
             m_oClnt.tbServerHostNameOrIpa.Text = "relay.example"
             m_oClnt.tbServerPort.Text = "50001"
             m_oClnt.tbRcpPwd.Text = "pwd"
             AddForwardJob(8080, 80, "UDP")
             Dim oConfig As frmConfig = Forms.frmConfig
             oConfig.chbAutoReconnect.Checked = False
             oConfig.chbEncryptTcpToServer.Checked = False
             oConfig.tbInstanceName.Text = "client one"
             ' Kept to check that a restart reads the Uuid back instead of making a new one.
             Dim sUuid As String = oConfig.Uuid

             StopClient()
             m_oClnt = StartClient()
             oConfig = Forms.frmConfig
             Assert.Equal({"relay.example", "50001", "pwd"}, {m_oClnt.tbServerHostNameOrIpa.Text, m_oClnt.tbServerPort.Text, m_oClnt.tbRcpPwd.Text})
             Assert.Equal({"8080", "127.0.0.1", "80", "UDP"}, Enumerable.Range(0, 4).Select(Function(i) CStr(m_oClnt.dgvCfgFwdTable.Rows(0).Cells(i).Value)))
             Assert.False(oConfig.chbAutoReconnect.Checked)
             Assert.False(oConfig.chbEncryptTcpToServer.Checked)
             Assert.Equal({"client one", sUuid}, {oConfig.InstanceName, oConfig.Uuid})
          End Sub)
   End Sub

End Class
