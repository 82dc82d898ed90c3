Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports MellaVik
Imports SelbeRel
Imports TelveRen

''' <summary>
''' SelbeRel as the program runs it: frmMain shown and activated, so that it asks for the licence and is refused; then
''' started behind the licence check by calling its RegistrationOkHandler, with the configuration in the settings file
''' beside the program. The tests speak to it as the relay client does, on 127.0.0.1.
''' </summary>
Friend Module SelbeRelHost
   Public Const cnstKey As String = "<RCP_KEY_PLACEHOLDER>"
   ''' <summary>
   ''' Start writes this to the settings file as RcpPwd, so Login's password matches the program's.
   ''' </summary>
   Public Const cnstPwd As String = "relay-pwd"
   Public frm As frmMain
   Public iPort As Integer
   Public sDir As String
   Public sLicenceMsg As String = ""
   ''' <summary>
   ''' Start sets this once, with a connect attempt made after the licence was refused. True is only
   ''' its value before then.
   ''' </summary>
   Public bListeningWithoutLicence As Boolean = True
   ''' <summary>
   ''' Start records the thread here, and Run checks that each later call comes from the same
   ''' thread.
   ''' </summary>
   Private m_iThreadId As Integer

   ''' <summary>
   ''' Runs the steps on the test's thread, which becomes SelbeRel's UI thread: MellaVik and TelveRen post their events
   ''' to the thread of the first Windows Forms context of the process, so the program and its clients share it.
   ''' </summary>
   Public Sub Run(oAction As Action)
      UiPump.Install()
      ' Only the first Run starts the program. Close sets frm back to Nothing, so the next Run
      ' starts it anew.
      If frm Is Nothing Then Start()
      ' SelbeRel's events are posted to the thread that started it, so a test run on any other
      ' thread fails here.
      Assert.Equal(m_iThreadId, Threading.Thread.CurrentThread.ManagedThreadId)
      oAction()
   End Sub

   ''' <summary>
   ''' Disconnects every client, takes frmMain's handlers off TcpMgr, closes the program (which unhooks the rest), and
   ''' removes the settings file and the folder of the status files; the next Run starts it anew. MellaVik's messages
   ''' and log entries, which the program's start had bound to this thread, are raised directly again, as before.
   ''' </summary>
   Public Sub Close()
      If frm Is Nothing Then Exit Sub
      Run(Sub()
             ' Silent mode keeps the disconnect-all click from stopping on a message, as in the
             ' client table test.
             MideVia_SilentMode = True
             frm.cbDisconnectAllClients.PerformClick()
             ' Lime marks the listening state, so this click stops listening on the client port.
             If frm.cbListenForClients.BackColor = Color.Lime Then frm.cbListenForClients.PerformClick()
             ' Each pair names a TcpMgr event and the frmMain method handling it. CreateDelegate
             ' builds a delegate equal to the one frmMain added, which RemoveEventHandler needs to
             ' find. TcpMgr is shared, so without this it would still call into the closed form.
             For Each asHandler() As String In {({"evAddRcpModules", "AddRcpModulesHandler"}), ({"evCheckIpAddressX", "CheckIpAddressXHandler"}), ({"evTcpAccepted", "TcpAcceptedHandler"})}
                Dim oEvent As EventInfo = GetType(cTcpMgr).GetEvent(asHandler(0))
                oEvent.RemoveEventHandler(TcpMgr, [Delegate].CreateDelegate(oEvent.EventHandlerType, frm, asHandler(1)))
             Next
             frm.Close()
             ' Clearing the default instances makes the next access through My.Forms create fresh
             ' forms for the next start.
             With SelbeRel.My.MyProject.Forms
                .frmConfig = Nothing
                .frmSystemMonitor = Nothing
                .frmLogWin = Nothing
                .frmMain = Nothing
             End With
             ' Pumping for a moment lets the posted closes and disconnects run before the
             ' program's state is reset.
             UiPump.Pump(200)
          End Sub)
      frm = Nothing
      ' The reset runs on a new thread, and Join waits for it before the files go.
      Dim oReset As New Threading.Thread(Sub()
                                            MideVia_Init("", "0", "de-DE", False, ",", Nothing)
                                            LogMgr.InitLogMgr(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                                            LogMgr.SetLogPathes("", "", "")
                                         End Sub)
      oReset.Start()
      oReset.Join()
      ' This is the same .cfg path beside the executable that Start wrote.
      IO.File.Delete(IO.Path.ChangeExtension(Application.ExecutablePath, "cfg"))
      ' The recursive delete also removes the status and log files written into the folder.
      IO.Directory.Delete(sDir, True)
   End Sub

   Private Sub Start()
      m_iThreadId = Threading.Thread.CurrentThread.ManagedThreadId
      iPort = FreePort()
      ' The process id keeps test processes running at the same time from sharing a folder.
      sDir = IO.Path.Combine(IO.Path.GetTempPath(), "SelbeRelTests_" & Process.GetCurrentProcess.Id)
      IO.Directory.CreateDirectory(sDir)
      ' The status folder is escaped, so its backslashes survive as one value of the key=value
      ' lines. FaultTimeout and RoutineCallIntervalMin are kept small so that the status tests
      ' finish quickly.
      IO.File.WriteAllLines(IO.Path.ChangeExtension(Application.ExecutablePath, "cfg"),
                            {"BindToThisIpa=127.0.0.1", "ClientListenPort=" & iPort, "RcpPwd=" & cnstPwd, "FaultTimeout=1",
                             "AllowOnlyEncryptedConnections=False", "RoutineCallIntervalMin=2", "TargetDirForStatusMsgFiles=" & MideVia_Escaping(sDir)})
      frm = SelbeRel.My.MyProject.Forms.frmMain
      ' The watcher is armed before Show because the licence dialog is modal. Its text is kept for
      ' the refusal test.
      AnswerDialogs("Licence", DialogResult.OK, Sub(o) sLicenceMsg = DialogText(o))
      frm.Show()
      ' OnActivated is invoked directly, since the test host's form need not become the active
      ' window, and activation is what asks for the licence.
      GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {EventArgs.Empty})
      ' The modal dialog runs its own message loop, and this waits until the watcher has answered
      ' it.
      Assert.True(UiPump.WaitFor(Function() Len(sLicenceMsg) > 0))
      ' This is checked before the licence is granted, and the refusal test asserts that nothing
      ' listens then.
      bListeningWithoutLicence = IsListening(iPort)
      ' Logging goes to the temp folder before the program is started, so Close can delete the log
      ' files with it.
      LogMgr.SetLogPathes(sDir, "", "")
      ' This private handler is what a passed licence check would call, and it starts the program
      ' with the settings file.
      GetType(frmMain).GetMethod("RegistrationOkHandler", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
   End Sub

   Public Function FreePort() As Integer
      ' Port 0 asks the system for an unused port. The port is released before returning, so the
      ' caller can bind it next.
      Dim oFree As New TcpListener(IPAddress.Loopback, 0)
      oFree.Start()
      FreePort = CType(oFree.LocalEndpoint, IPEndPoint).Port
      oFree.Stop()
   End Function

   Public Function IsListening(iTcpPort As Integer) As Boolean
      Try
         Using oTcp As New TcpClient()
            ' A refused connect throws SocketException and means nothing listens. A connect that
            ' succeeds is closed at once by Using.
            oTcp.Connect(IPAddress.Loopback, iTcpPort)
         End Using
         Return True
      Catch ex As SocketException
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Answers the next modal window titled sTitle with eAnswer as soon as it shows; oSeen gets it first. The window is
   ''' disposed here after it has closed, not left to the finalizer.
   ''' </summary>
   Public Sub AnswerDialogs(sTitle As String, eAnswer As DialogResult, Optional oSeen As Action(Of Form) = Nothing)
      ' A Windows Forms timer ticks on this thread even while a modal dialog runs its message
      ' loop, which is what lets it answer the dialog.
      Dim oTimer As New Windows.Forms.Timer With {.Interval = 50}
      AddHandler oTimer.Tick, Sub()
                                 ' Only a modal form whose title equals sTitle exactly matches.
                                 Dim oDialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.Modal AndAlso o.Text = sTitle)
                                 If oDialog Is Nothing Then Exit Sub
                                 ' The timer is disposed on the first match, so each call answers
                                 ' a single dialog.
                                 oTimer.Dispose()
                                 If oSeen IsNot Nothing Then oSeen(oDialog)
                                 ' Setting DialogResult on a modal form closes it and makes
                                 ' ShowDialog return eAnswer.
                                 oDialog.DialogResult = eAnswer
                                 ' BeginInvoke delays Dispose until the dialog's modal loop has
                                 ' returned.
                                 oDialog.BeginInvoke(New Action(AddressOf oDialog.Dispose))
                              End Sub
      oTimer.Start()
   End Sub

   ''' <summary>
   ''' The message a dialog shows, from the texts it holds.
   ''' </summary>
   Public Function DialogText(oDialog As Form) As String
      Dim loTexts As New List(Of String)
      ' The private string fields are read by reflection as well as the control texts, so the
      ' message is found wherever the dialog keeps it.
      For Each oField As FieldInfo In oDialog.GetType.GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
         If oField.FieldType Is GetType(String) Then loTexts.Add(CStr(oField.GetValue(oDialog)))
      Next
      loTexts.AddRange(oDialog.Controls.Cast(Of Control).Select(Function(o) o.Text))
      Return String.Join(" | ", loTexts)
   End Function

   Public Function Popup(sTitleStart As String) As frmPopupMsg
      ' LastOrDefault takes the newest popup whose title starts this way, or Nothing when none is
      ' open.
      Return Application.OpenForms.OfType(Of frmPopupMsg).LastOrDefault(Function(o) o.Text.StartsWith(sTitleStart))
   End Function

   Public Function Login(sUuid As String, sName As String) As cTestRcpClient
      ' The uuid and name let the tests find this client's row in the client table.
      Dim oClnt As cTestRcpClient = New cTestRcpClient(cnstKey).Connect(iPort, cnstPwd, False, "devtype=BelriTec_UDP_Client1", "InstanceUuid=" & sUuid, "InstanceName=" & sName)
      Assert.True(UiPump.WaitFor(Function() oClnt.bLoginOk), "login failed: " & oClnt.sError)
      Return oClnt
   End Function

   Public Function JobParams(iServerPort As Integer, Optional sDstIpa As String = "10.9.8.7", Optional iDstPort As Integer = 8080) As String
      Return "serverport=" & iServerPort & vbTab & "destip=" & sDstIpa & vbTab & "destport=" & iDstPort & vbTab & "layer4protocol=TCP"
   End Function

   ''' <summary>
   ''' Sends forwardjob as the relay client does and returns the server's answer.
   ''' </summary>
   Public Function ForwardJob(oClnt As cTestRcpClient, sAction As String, sJobParams As String) As cStringList
      ' The InstanceUuid is built from InstanceName, and the start answer echoes it back as
      ' clientuuid. The id 9 tags the response.
      oClnt.RcpSendCmd("forwardjob" & vbTab & "action=" & sAction & vbTab & "devtype=BelriTec_UDP_Client1" & vbTab & "InstanceUuid=uuid-of-" & oClnt.InstanceName & vbTab & sJobParams, "9", 10)
      ForwardJob = oClnt.WaitForLine("forwardjob")
      oClnt.RcpResetTimeout()
   End Function

   Public Function Row(oGrid As DataGridView, oColumn As DataGridViewColumn, oValue As Object) As DataGridViewRow
      ' The cell's text is compared with the value's text, so a number or a string finds the same
      ' row. The result is Nothing when no row matches.
      Return oGrid.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(o) MideVia_ValueToStringSafe(o.Cells(oColumn.Index)) = CStr(oValue))
   End Function

   Public Sub ClickCell(oGrid As DataGridView, sHandler As String, oColumn As DataGridViewColumn, oRow As DataGridViewRow)
      ' Invoking the grid's protected handler raises the cell event as a mouse click would,
      ' without any input.
      GetType(DataGridView).GetMethod(sHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oGrid, {New DataGridViewCellEventArgs(oColumn.Index, oRow.Index)})
   End Sub

   ''' <summary>
   ''' A source that connects to a forward job's port, reads what comes back and closes.
   ''' </summary>
   Public Function Received(oSource As TcpClient) As String
      Dim sbText As New System.Text.StringBuilder
      ' Only bytes that have already arrived are read, so this never blocks. Callers call it
      ' repeatedly inside WaitFor and join the parts.
      While oSource.Available > 0
         Dim aby(oSource.Available - 1) As Byte
         sbText.Append(System.Text.Encoding.Default.GetString(aby, 0, oSource.GetStream.Read(aby, 0, aby.Length)))
      End While
      Return sbText.ToString
   End Function

   Public Function IsClosedByServer(oSource As TcpClient) As Boolean
      ' A socket polls readable both when data waits and when the peer has closed. Peeking one
      ' byte tells them apart: 0 means closed, and a reset throws.
      If Not oSource.Client.Poll(0, SelectMode.SelectRead) Then Return False
      Dim aby(0) As Byte
      Try
         Return oSource.Client.Receive(aby, SocketFlags.Peek) = 0
      Catch ex As SocketException
         Return True
      End Try
   End Function
End Module

''' <summary>
''' SelbeRel runs for the tests of SelbeRelTests and is closed after them.
''' </summary>
Public Class SelbeRelFixture
   Implements IDisposable

   Public Sub Dispose() Implements IDisposable.Dispose
      ' Closing after the class's last test removes the settings file and the status folder.
      SelbeRelHost.Close()
   End Sub
End Class

Public Class SelbeRelTests
   Implements IClassFixture(Of SelbeRelFixture)

   <Fact>
   Public Sub Start_WithoutLicence_ShowsTheRefusal_AndListensNowhere()
      Run(Sub()
             Assert.Contains("Licence check failed", sLicenceMsg)
             Assert.False(bListeningWithoutLicence)
          End Sub)
   End Sub

   <Fact>
   Public Sub ListenForClients_ListensOnTheClientPort_AndStops()
      Run(Sub()
             ' RegistrationOkHandler has started listening on the configured port, which the
             ' button shows in lime.
             Assert.Equal(Color.Lime, frm.cbListenForClients.BackColor)
             Assert.True(IsListening(iPort))
             ' The button toggles, and each click is checked both by its colour and by a real
             ' connect attempt.
             frm.cbListenForClients.PerformClick()
             Assert.Equal(SystemColors.Control, frm.cbListenForClients.BackColor)
             Assert.False(IsListening(iPort))
             frm.cbListenForClients.PerformClick()
             Assert.Equal(Color.Lime, frm.cbListenForClients.BackColor)
             Assert.True(IsListening(iPort))
          End Sub)
   End Sub

   <Fact>
   Public Sub AddressPickedFromTheList_StopsTheListening_AndIsKept()
      Run(Sub()
             Assert.Equal(Color.Lime, frm.cbListenForClients.BackColor)
             frm.comboIpAddress.SelectedIndex = frm.comboIpAddress.Items.IndexOf("0.0.0.0")
             Assert.Equal(SystemColors.Control, frm.cbListenForClients.BackColor)
             Assert.False(IsListening(iPort))
             Assert.Contains("BindToThisIpa=0.0.0.0", IO.File.ReadAllLines(IO.Path.ChangeExtension(Application.ExecutablePath, "cfg")))
             frm.comboIpAddress.SelectedIndex = frm.comboIpAddress.Items.IndexOf("127.0.0.1")
             frm.cbListenForClients.PerformClick()
             Assert.True(IsListening(iPort))
          End Sub)
   End Sub

   <Fact>
   Public Sub Client_LogsIn_AndShowsInTheClientTable_WithDetailsAndStatus()
      Run(Sub()
             Dim oClnt As cTestRcpClient = Login("uuid-login", "Client Login")
             ' The server's version line reports its own devtype and the instance name set in
             ' frmConfig.
             Assert.Contains("devtype=BelriTec_TCP_Server1", oClnt.sServerLine.Split(vbTab))
             Assert.Contains("InstanceName=" & SelbeRel.My.MyProject.Forms.frmConfig.InstanceName, oClnt.sServerLine.Split(vbTab))
             Dim oRow As DataGridViewRow = Row(frm.ClientTable, frm.ClientUuid, "uuid-login")
             Assert.Equal("Client Login", oRow.Cells(frm.ClientName.Index).Value)
             Assert.Equal("clienthost", oRow.Cells(frm.ClientHost.Index).Value)
             Assert.Equal(Color.Lime, oRow.Cells(frm.ConnectionStatus.Index).Style.BackColor)

             ' A double click on a name opens a popup titled with CC[ that lists the client's
             ' details.
             ClickCell(frm.ClientTable, "OnCellDoubleClick", frm.ClientName, oRow)
             Dim oDetails As frmPopupMsg = Popup("CC[")
             Assert.Contains("ClientName: Client Login", oDetails.Controls(0).Text)
             oDetails.Close()
             ' A click on the status cell opens the history of that client's connection states.
             ClickCell(frm.ClientTable, "OnCellClick", frm.ConnectionStatus, oRow)
             Dim oHistory As frmPopupMsg = Popup("History of connection status from client Client Login")
             Assert.Contains("connected", oHistory.Controls(0).Text)
             oHistory.Close()

             oClnt.RcpLogout()
             ' After logout the row stays, turns red and shows the cause.
             Assert.True(UiPump.WaitFor(Function() oRow.Cells(frm.ConnectionStatus.Index).Style.BackColor = Color.Red))
             Assert.StartsWith("disconnected cause Logout received", CStr(oRow.Cells(frm.ConnectionStatus.Index).Value))
             Assert.Equal(cRcpBase.DISCONNECTREASON.DCR_LOGOUTOK, oClnt.eReason)
          End Sub)
   End Sub

   <Fact>
   Public Sub ClientTable_CloseButton_AndDisconnectAll_DisconnectTheClients()
      Run(Sub()
             Dim oClnt1 As cTestRcpClient = Login("uuid-close-1", "Client Close 1")
             Dim oClnt2 As cTestRcpClient = Login("uuid-close-2", "Client Close 2")
             ' The close button removes the row and closes the client's link from the server side,
             ' which the client sees as DCR_TCPCLOSED.
             ClickCell(frm.ClientTable, "OnCellClick", frm.CloseButton, Row(frm.ClientTable, frm.ClientUuid, "uuid-close-1"))
             Assert.True(UiPump.WaitFor(Function() oClnt1.eReason = cRcpBase.DISCONNECTREASON.DCR_TCPCLOSED))
             Assert.Null(Row(frm.ClientTable, frm.ClientUuid, "uuid-close-1"))
             ' Closing one client leaves the other connected.
             Assert.True(oClnt2.IsTcpConnected)

             ' Silent mode keeps the click below from stopping on a message.
             MideVia_SilentMode = True
             frm.cbDisconnectAllClients.PerformClick()
             Assert.True(UiPump.WaitFor(Function() oClnt2.eReason = cRcpBase.DISCONNECTREASON.DCR_TCPCLOSED))
             Assert.Equal(0, frm.ClientTable.Rows.Count)
          End Sub)
   End Sub

   <Fact>
   Public Sub Whitelist_IsAnswered_AndKeepsOtherSourcesOut()
      Run(Sub()
             Dim oClnt As cTestRcpClient = Login("uuid-white", "Client White")
             ' The entries are separated by LF, and escaping keeps them inside one tab field of
             ' the command.
             oClnt.RcpSendCmd("whitelist" & vbTab & "whitelist=" & MideVia_Escaping("127.0.0.1" & vbLf & "10.0.0.1"), "1")
             Assert.Equal("whitelist has 2 valid entries!", oClnt.WaitForLine("whitelist OK").GetValue("cmt"))
             oClnt.RcpSendCmd("whitelist" & vbTab & "whitelist=" & MideVia_Escaping("10.0.0.1" & vbLf & "no-ip"), "2")
             ' The cmt of a failure comes escaped, so it is de-escaped before it is compared.
             Assert.Equal("whitelist has invalid entries: 'no-ip'", MideVia_DeEscaping(oClnt.WaitForLine("whitelist failed").GetValue("cmt")))

             Dim iJobPort As Integer = FreePort()
             Dim oAnswer As cStringList = ForwardJob(oClnt, "start", JobParams(iJobPort))
             Assert.True(oAnswer.GetValue("result") = "OK", oAnswer.GetValue("cmt"))
             Using oSource As New TcpClient("127.0.0.1", iJobPort)
                Assert.True(UiPump.WaitFor(Function() IsClosedByServer(oSource)))
             End Using
             Assert.DoesNotContain(oClnt.loLines, Function(s) s.StartsWith("incoming tcp connection"))

             ' An empty whitelist lets any source in, so the next connect is announced to the
             ' client.
             oClnt.RcpSendCmd("whitelist" & vbTab & "whitelist=", "3")
             Assert.Equal("3", oClnt.WaitForLine("whitelist empty").GetItem(1))
             Using oSource As New TcpClient("127.0.0.1", iJobPort)
                oClnt.WaitForLine("incoming tcp connection")
             End Using
             oClnt.Dispose()
          End Sub)
   End Sub

   <Fact>
   Public Sub ForwardJob_StartListensOnItsPort_RefusesWhatIsTaken_AndStopCloses()
      Run(Sub()
             Dim oClnt As cTestRcpClient = Login("uuid-job", "Client Job")
             Dim iJobPort As Integer = FreePort()
             Dim oAnswer As cStringList = ForwardJob(oClnt, "start", JobParams(iJobPort))
             Assert.Equal("OK", oAnswer.GetValue("result"))
             Assert.Equal("Forwardjob is active", oAnswer.GetValue("cmt"))
             Assert.Equal("uuid-of-" & oClnt.InstanceName, oAnswer.GetValue("clientuuid"))
             Assert.Equal("10.9.8.7", oAnswer.GetValue("destip"))
             Assert.NotNull(Row(frm.ForwardJobTable, frm.ServerPort, iJobPort))
             Assert.True(IsListening(iJobPort))

             ' Starting an identical job again is answered as already active. The same port with
             ' another destination port fails.
             Assert.Equal("Forwardjob is already active", ForwardJob(oClnt, "start", JobParams(iJobPort)).GetValue("cmt"))
             oAnswer = ForwardJob(oClnt, "start", JobParams(iJobPort, iDstPort:=9090))
             Assert.Equal("failed", oAnswer.GetValue("result"))
             Assert.StartsWith("Port " & iJobPort & " is already in use as ListenPort", oAnswer.GetValue("cmt"))
             ' The program's own client listen port is refused as a job port.
             Assert.Contains("InterconnectListenPort", ForwardJob(oClnt, "start", JobParams(iPort)).GetValue("cmt"))
             Dim iReservedPort As Integer = FreePort()
             ' The port is reserved through the window's port list and cleared right after the
             ' answer, so no later test sees it.
             ReservedPorts().SetPortList(CStr(iReservedPort))
             oAnswer = ForwardJob(oClnt, "start", JobParams(iReservedPort))
             ReservedPorts().SetPortList("")
             Assert.Equal("failed", oAnswer.GetValue("result"))
             Assert.Contains("is reserved", oAnswer.GetValue("cmt"))

             oAnswer = ForwardJob(oClnt, "stop", JobParams(iJobPort))
             Assert.Equal("OK", oAnswer.GetValue("result"))
             ' Stop reports how many data connections were open, here 0. It removes the row and
             ' frees the port.
             Assert.Equal("Forwardjob stopped when 0 data connections were active", oAnswer.GetValue("cmt"))
             Assert.Null(Row(frm.ForwardJobTable, frm.ServerPort, iJobPort))
             Assert.False(IsListening(iJobPort))
             oClnt.Dispose()
          End Sub)
   End Sub

   <Theory>
   <InlineData(False, True)>
   <InlineData(True, False)>
   Public Sub Source_IsRelayedToTheClientsDataLink_BothWays_UntilEitherEndCloses(bEncrypt As Boolean, bSourceCloses As Boolean)
      Run(Sub()
             ' Unchecking DNS info sending in the encrypted run makes newnetinfos carry [$$$] as
             ' sourcedns. Checking it gives anything else.
             SelbeRel.My.MyProject.Forms.frmConfig.chbEnableSendingDnsInfos.Checked = Not bEncrypt
             ' The uuid differs per case, so the two runs of the theory never share a row.
             Dim oClnt As cTestRcpClient = Login("uuid-relay-" & bEncrypt, "Client Relay")
             Dim iJobPort As Integer = FreePort()
             ForwardJob(oClnt, "start", JobParams(iJobPort))
             Using oSource As New TcpClient("127.0.0.1", iJobPort)
                Dim oIncoming As cStringList = oClnt.WaitForLine("incoming tcp connection")
                Assert.Equal("127.0.0.1", oIncoming.GetValue("sourceipa"))
                Assert.Equal(CStr(iJobPort), oIncoming.GetValue("serverport"))
                Assert.Equal("10.9.8.7", oIncoming.GetValue("destip"))
                Assert.Equal(bEncrypt, oClnt.WaitForLine("newnetinfos").GetValue("sourcedns") = "[$$$]")

                Dim i64DataLinkId As Long = CLng(oIncoming.GetValue("datalinkid"))
                ' The data link connects to the client port and names the link id taken from the
                ' announcement.
                Dim oData As New cTestDataClient(iPort, i64DataLinkId, bEncrypt)
                Const cnstConnectOk As String = "connect OK, target=10.9.8.7:8080" & vbCrLf
                Assert.True(UiPump.WaitFor(Function() oData.ReceivedText = cnstConnectOk), oData.ReceivedText)
                Assert.Equal(bEncrypt, oData.Tcp.IsEncrypted)
                Dim oRow As DataGridViewRow = Row(frm.DataConnectionTable, frm.DC_DCindex, i64DataLinkId)
                Assert.Equal(Color.Lime, oRow.Cells(frm.DC_Fwd2.Index).Style.BackColor)

                ' 65, 66 and 67 are ABC, which should arrive after the connect answer.
                oSource.GetStream.Write({65, 66, 67}, 0, 3)
                Assert.True(UiPump.WaitFor(Function() oData.ReceivedText = cnstConnectOk & "ABC"))
                oData.TcpSend("xyz")
                Dim sReceived As String = ""
                ' Received reads without blocking, so its pieces are added up until the whole xyz
                ' has come.
                Assert.True(UiPump.WaitFor(Function()
                                              sReceived &= Received(oSource)
                                              Return sReceived = "xyz"
                                           End Function))

                ' Whichever end closes, the server closes the other end and removes the
                ' connection's row.
                If bSourceCloses Then
                   oSource.Close()
                   Assert.True(UiPump.WaitFor(Function() oData.bClosed), "data link stays")
                Else
                   oData.TcpDisconnect()
                   Assert.True(UiPump.WaitFor(Function() IsClosedByServer(oSource)), "source stays")
                End If
                Assert.True(UiPump.WaitFor(Function() Not frm.DataConnectionTable.Rows.Contains(oRow)), "row stays")
             End Using
             oClnt.Dispose()
          End Sub)
   End Sub

   <Fact>
   Public Sub ClientAnnouncements_NewNetInfos_RemoteLogEntry_AndNetworkError_TakeEffect()
      Run(Sub()
             Dim loLog As New List(Of String)
             ' LogMgr is shared, so the handler is kept in a variable so that exactly this one can
             ' be removed at the end.
             Dim oLogHandler As cLogMgr.evWriteLogFileEventHandler = Sub(ByRef sEntry As String, ByRef sFile As String, ByRef bProcessed As Boolean, ByRef bSuccess As Boolean) loLog.Add(sEntry)
             AddHandler LogMgr.evWriteLogFile, oLogHandler
             Dim oClnt As cTestRcpClient = Login("uuid-news", "Client News")
             Dim iJobPort As Integer = FreePort()
             ForwardJob(oClnt, "start", JobParams(iJobPort))
             Using oSource As New TcpClient("127.0.0.1", iJobPort)
                Dim sDataLinkId As String = oClnt.WaitForLine("incoming tcp connection").GetValue("datalinkid")
                Dim oRow As DataGridViewRow = Row(frm.DataConnectionTable, frm.DC_DCindex, sDataLinkId)
                ' One connection description serves both newnetinfos and networkerror. The job
                ' parameters name the forward job it belongs to.
                Dim sConnection As String = "datalinkid=" & sDataLinkId & vbTab & "targetipa=10.9.8.7" & vbTab & "targetdns=target.example" & vbTab & "targetport=8080" & vbTab &
                                            "clientipa2target=192.0.2.5" & vbTab & "clientdns2target=client.example" & vbTab & "clientport2target=5555" & vbTab & "targetconnected=True" & vbTab & JobParams(iJobPort)
                oClnt.RcpSendCmd("newnetinfos" & vbTab & sConnection, "")
                ' targetconnected=True turns the target stage lime, and the names and addresses
                ' sent fill their cells.
                Assert.True(UiPump.WaitFor(Function() oRow.Cells(frm.DC_Fwd3.Index).Style.BackColor = Color.Lime))
                Assert.Equal("target.example", oRow.Cells(frm.DC_TargetName.Index).Value)
                Assert.Equal("192.0.2.5", oRow.Cells(frm.DC_ClientIpaToTarget.Index).Value)
                Assert.Equal("client.example", oRow.Cells(frm.DC_ClientNameToTarget.Index).Value)

                oClnt.RcpSendCmd("remotelogentry" & vbTab & "logmsg=seen by the client" & vbTab & "logtyp=1", "")
                Assert.True(UiPump.WaitFor(Function() loLog.Any(Function(s) s.Contains("Remote log message from client 'Client News'") AndAlso s.EndsWith(": seen by the client"))))

                ' A network error reported for the target closes the source and counts one error
                ' in the job's row.
                oClnt.RcpSendCmd("networkerror" & vbTab & sConnection & vbTab & "networkerrorcaller=Target" & vbTab & "networkerror=refused", "")
                Assert.True(UiPump.WaitFor(Function() IsClosedByServer(oSource)))
                Assert.Equal("1", MideVia_ValueToStringSafe(Row(frm.ForwardJobTable, frm.ServerPort, iJobPort).Cells(frm.FJ_Errors.Index)))
             End Using
             RemoveHandler LogMgr.evWriteLogFile, oLogHandler
             oClnt.Dispose()
          End Sub)
   End Sub

   <Fact>
   Public Sub Configuration_PersistsAcrossARestart()
      Run(Sub()
             Dim frmConfig As frmConfig = SelbeRel.My.MyProject.Forms.frmConfig
             ' Changes made through the forms are written to the settings file, and a second
             ' frmConfig loading that file must show them.
             frm.tbRcpTimeout.Text = "77"
             frmConfig.tbInstanceName.Text = "Relay-A"
             frmConfig.chbAllowOnlyEncryptedConnections.Checked = True

             Dim dicLoaded As New Dictionary(Of String, String)
             Using frmRestarted As New frmConfig
                AddHandler frmRestarted.evCfgParamChanged, Sub(sName As String, sValue As String) dicLoaded(sName) = sValue
                ' CfgKey is set before Show loads the settings, and evCfgParamChanged reports the
                ' loaded values into dicLoaded.
                frmRestarted.CfgKey = "<CONFIG_KEY>"
                frmRestarted.Show()
                Assert.Equal("Relay-A", frmRestarted.InstanceName)
                Assert.True(frmRestarted.chbAllowOnlyEncryptedConnections.Checked)
             End Using
             ' The values are set back, so later tests and the next start see the settings as
             ' written by Start.
             frm.tbRcpTimeout.Text = "90"
             frmConfig.chbAllowOnlyEncryptedConnections.Checked = False
             Assert.Equal("77", dicLoaded("RcpTimeout"))
             Assert.Equal(CStr(iPort), dicLoaded("ClientListenPort"))
             Assert.Equal("127.0.0.1", dicLoaded("BindToThisIpa"))
          End Sub)
   End Sub

   <Fact>
   Public Sub ReservedPortsWindow_AddsDeletesClearsMerges_AndSwitchesWhitelistMode()
      Run(Sub()
             Dim frmRes As frmReservedIpPorts = ReservedPorts()
             Dim frmConfig As frmConfig = SelbeRel.My.MyProject.Forms.frmConfig
             frmRes.Show()
             ' The ranges 8000-8010 and 8005-8020 overlap, and they are kept as entered until the
             ' merge.
             For Each sSpec As String In {"8000-8010", "8005-8020", "8030"}
                Ctl(Of TextBox)(frmRes, "tbPortSpec").Text = sSpec
                Click(Ctl(Of Button)(frmRes, "cbAdd"))
             Next
             Assert.Equal({"8000-8010", "8005-8020", "8030"}, Ctl(Of ListBox)(frmRes, "lbPortRanges").Items.Cast(Of String))
             Assert.True(frmConfig.IsPortReserved(8015))
             Assert.False(frmConfig.IsPortReserved(8025))
             Assert.True(Ctl(Of Button)(frmRes, "cbInfo").Visible)
             ' Answering Yes to the window's question merges the overlapping ranges into 8000-8020
             ' and stores the list in the configuration.
             AnswerDialogs(frmRes.Text, DialogResult.Yes)
             Click(Ctl(Of Button)(frmRes, "cbInfo"))
             Assert.Equal({"8000-8020", "8030"}, Ctl(Of ListBox)(frmRes, "lbPortRanges").Items.Cast(Of String))
             Assert.Equal("8000-8020,8030", frmConfig.Cfg.GetValue("ReservedIpPortsOnServer"))

             Ctl(Of TextBox)(frmRes, "tbPortSpec").Text = "8030"
             Click(Ctl(Of Button)(frmRes, "cbDel"))
             Assert.Equal({"8000-8020"}, Ctl(Of ListBox)(frmRes, "lbPortRanges").Items.Cast(Of String))
             ' Whitelist mode turns the meaning around: listed ports are allowed and all others
             ' are reserved. So 8015 becomes free and 8030, no longer listed, becomes reserved.
             frmRes.chbWhitelist.Checked = True
             Assert.Equal("True", frmConfig.Cfg.GetValue("ReservedIpPortsAsWhitelist"))
             Assert.False(frmConfig.IsPortReserved(8015))
             Assert.True(frmConfig.IsPortReserved(8030))
             frmRes.chbWhitelist.Checked = False
             ' Clearing asks first, and Yes empties both the list and the stored value.
             AnswerDialogs(frmRes.Text, DialogResult.Yes)
             Click(Ctl(Of Button)(frmRes, "cbClr"))
             Assert.Empty(Ctl(Of ListBox)(frmRes, "lbPortRanges").Items)
             Assert.Equal("", frmConfig.Cfg.GetValue("ReservedIpPortsOnServer", "-"))
             frmRes.Hide()
          End Sub)
   End Sub

   <Fact>
   Public Sub StatusFiles_RoutineCallAndAlarm_AreWrittenToTheConfiguredFolder()
      Run(Sub()
             ' The routine call file appears in the configured folder shortly after the start.
             Assert.True(UiPump.WaitFor(Function() IO.File.Exists(IO.Path.Combine(sDir, "RoutineCall.txt")), 3000))
             Dim oClnt As cTestRcpClient = Login("uuid-alarm", "Client Alarm")
             oClnt.Dispose()
             Dim sAlarm As String = Nothing
             Assert.True(UiPump.WaitFor(Function()
                                           ' Each Alarm_ file is read, and the one naming this
                                           ' client must report the disconnect that Dispose
                                           ' caused.
                                           sAlarm = IO.Directory.GetFiles(sDir, "Alarm_*.txt").Select(Function(s) IO.File.ReadAllText(s)).FirstOrDefault(Function(s) s.Contains("Client Alarm"))
                                           Return sAlarm IsNot Nothing
                                        End Function, 5000))
             Assert.StartsWith("disconnected", sAlarm)
          End Sub)
   End Sub

   ''' <summary>
   ''' A click on a button that takes no focus.
   ''' </summary>
   Private Shared Sub Click(oButton As Button)
      ' PerformClick does nothing for a button that cannot be selected, so OnClick is invoked to
      ' raise Click directly.
      GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oButton, {EventArgs.Empty})
   End Sub

   Private Shared Function Ctl(Of T As Control)(oForm As Form, sName As String) As T
      ' Find searches nested controls too, and Single throws unless exactly one control has the
      ' name.
      Return CType(oForm.Controls.Find(sName, True).Single, T)
   End Function

   Private Shared Function ReservedPorts() As frmReservedIpPorts
      ' The window is held in a private property of frmConfig, which is read by reflection from
      ' the program's current frmConfig.
      Return CType(GetType(frmConfig).GetProperty("m_frmReservedIpPorts", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(SelbeRel.My.MyProject.Forms.frmConfig), frmReservedIpPorts)
   End Function

End Class
