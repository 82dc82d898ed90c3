' Serves the server side of the Rcp protocol for one connected client, with one instance per
' client control connection. The constructor hooks the base class's events, so the version check,
' password and timeout queries, received lines, logout and disconnect all run through the handlers
' here. Received lines can set an IP whitelist, start or stop port-forward jobs, or write remote
' log entries, and each gets a tab-separated reply through RcpRespond. Forward jobs and listen
' agents are kept in per-connection lists and mirrored in list boxes on frmMain. The instance
' joins the connection list box at the version check and leaves it at dispose.
Imports TelveRen
Imports MellaVik.MellaVik
Imports MellaVik
Imports AccLicAndUsrMgr.AccLicAndUsrMgr
Imports System.Net

''' <summary>
''' Implementation for Rcp-Protocol on server side (see also cRcpClntCtrl on client side)
''' </summary>
Public Class cRcpSvrCtrl
    Inherits cRcpSvrNplBase

    ''' <summary>
    ''' Shared counter across all instances; each new instance takes the incremented value as its
    ''' index, so the first connection shows as CC[1].
    ''' </summary>
    Private Shared sh_iCnt As Integer = 0
    Private m_iIdx As Integer
    ''' <summary>
    ''' Forward jobs and listen agents owned by this connection; they are disposed and taken off the
    ''' frmMain list boxes when this connection is torn down.
    ''' </summary>
    Private m_loMyJobs As New List(Of cForwardJob)
    Private m_loMyAgents As New List(Of cListenAgent)
    Private m_sClientUuid As String = ""
    Private m_sClientDevType As String = ""
    Private m_sWhiteListRaw As String
    Private m_sWhiteListIpa As String
    ''' <summary>
    ''' Parsed whitelist; Nothing after an empty whitelist command, which the reply to the client
    ''' describes as allowing all IP addresses.
    ''' </summary>
    Private m_loipaWhiteList As List(Of IPAddress)
    ''' <summary>
    ''' default constructor
    ''' </summary>
    Sub New()
        MyBase.New()
        ' Increment before assigning so indexes start at 1 and each instance gets a distinct
        ' number.
        sh_iCnt += 1
        m_iIdx = sh_iCnt

        ' These subscriptions route the base class's protocol events to this class; each one is
        ' removed again in cRcpSvrCtrl_evDispose.
        AddHandler Me.evCheckVersion, AddressOf EventhandlerCheckVersion
        AddHandler Me.evGetRcpTimeout, AddressOf EventhandlerGetRcpTimeout
        AddHandler Me.evGetRcpPassword, AddressOf EventhandlerGetRcpPassword
        AddHandler Me.evRcpLineReceived, AddressOf EventhandlerRcpLineReceived
        AddHandler Me.evRcpLogout, AddressOf EventhandlerRcpLogout
        AddHandler Me.evRcpDisconnectX, AddressOf EventhandlerRcpDisconnect
    End Sub

    ''' <summary>
    ''' Tear-down: unhooks the protocol events, disposes every owned forward job and listen agent,
    ''' and removes them and this connection from the frmMain list boxes.
    ''' </summary>
    Private Sub cRcpSvrCtrl_evDispose()
        RemoveHandler Me.evCheckVersion, AddressOf EventhandlerCheckVersion
        RemoveHandler Me.evGetRcpTimeout, AddressOf EventhandlerGetRcpTimeout
        RemoveHandler Me.evGetRcpPassword, AddressOf EventhandlerGetRcpPassword
        RemoveHandler Me.evRcpLineReceived, AddressOf EventhandlerRcpLineReceived
        RemoveHandler Me.evRcpLogout, AddressOf EventhandlerRcpLogout
        RemoveHandler Me.evRcpDisconnectX, AddressOf EventhandlerRcpDisconnect

        ' Checked once so the list boxes are touched only while frmMain is loaded; the jobs and
        ' agents are disposed either way.
        Dim bLoaded As Boolean = MideVia_IsFormLoaded("frmMain")

        For i As Integer = m_loMyJobs.Count - 1 To 0 Step -1
            If bLoaded Then frmMain.lbForwardJobs.Items.Remove(m_loMyJobs(i))
            m_loMyJobs(i).Dispose()
        Next i
        m_loMyJobs.Clear()
        m_loMyJobs = Nothing

        ' If an agent's Dispose raises evDisposed, AgentDisposedEventHandler removes it from
        ' m_loMyAgents during this loop; walking backward keeps the remaining indexes valid in
        ' that case.
        For i As Integer = m_loMyAgents.Count - 1 To 0 Step -1
            If bLoaded Then frmMain.lbListenAgents.Items.Remove(m_loMyAgents(i))
            m_loMyAgents(i).Dispose()
        Next i
        m_loMyAgents.Clear()
        m_loMyAgents = Nothing

        ' The connection entry itself was added to this list box in EventhandlerCheckVersion.
        If bLoaded Then frmMain.lbClientControlConnections.Items.Remove(Me)
    End Sub


    Public Overrides Function ToString() As String
        ' "§" marks an encrypted connection, two spaces an unencrypted one, and nothing is shown
        ' when no Tcp object exists, e.g. "CC[3]§ from client host@dns(ip:port)".
        Dim sEncrypted As String = If(Me.Tcp Is Nothing, "", If(Me.Tcp.IsEncrypted, "§", "  "))
        Return "CC[" & m_iIdx & "]" & sEncrypted & " from client " & Me.RemoteInfo
    End Function
    ''' <summary>
    ''' Builds a multi-line report of the client's identity, whitelist, forward jobs and listen
    ''' agents, using each job's and agent's own ToString.
    ''' </summary>
    Public Function DetailedInfo() As String
        Dim oSb As New System.Text.StringBuilder
        Dim sEncrypted As String = If(Me.Tcp Is Nothing, "", If(Me.Tcp.IsEncrypted, "True", "False"))

        oSb.AppendLine("Info from remote client[" & m_iIdx & "]")
        oSb.AppendLine("  MachineName: " & Me.RemoteMachineName)
        oSb.AppendLine("  DNS-Name: " & Me.TcpInfo.RemoteDnsName)
        oSb.AppendLine("  IP-Address: " & Me.TcpInfo.RemoteIpa & ":" & Me.TcpInfo.RemotePort)
        oSb.AppendLine("  Product: " & Me.RemoteProduct)
        oSb.AppendLine("  Version: " & Me.RemoteVersion)
        oSb.AppendLine("  DevType: " & m_sClientDevType)
        oSb.AppendLine("  Protocol: " & Me.RemoteProtocol)
        oSb.AppendLine("  Encrypted: " & sEncrypted)
        oSb.AppendLine("  ClientUuid: " & m_sClientUuid)
        ' The raw whitelist is stored line-feed separated, so the separators are shown as commas
        ' on one line.
        oSb.AppendLine("  WhiteListRaw: " & Replace(m_sWhiteListRaw, vbLf, ", "))
        oSb.AppendLine("  WhiteListIpa: " & m_sWhiteListIpa)

        oSb.AppendLine()
        oSb.AppendLine("ForwardJobs:")
        For Each oJob As cForwardJob In m_loMyJobs
            oSb.AppendLine(oJob.ToString)
        Next

        oSb.AppendLine()
        oSb.AppendLine("ListenClients:")
        For Each oListenAgent As cListenAgent In m_loMyAgents
            oSb.AppendLine(oListenAgent.ToString)
        Next

        Return oSb.ToString


    End Function

    Public ReadOnly Property WhiteList As List(Of IPAddress)
        Get
            Return m_loipaWhiteList
        End Get
    End Property

    ''' <summary>
    ''' Formats as machine@dns(ip:port) from the base class's remote info.
    ''' </summary>
    Public Function RemoteInfo() As String
        Return Me.RemoteMachineName() & "@" & Me.TcpInfo.RemoteDnsName & "(" & Me.TcpInfo.RemoteIpa & ":" & Me.TcpInfo.RemotePort & ")"
    End Function

    ''' <summary>
    ''' Symbolic to show up if Tcp-content if encrypted
    ''' </summary>
    Public ReadOnly Property TcpStatusSymbol() As String
        Get
            ' Unlike ToString, a missing Tcp object gives "|" and an unencrypted connection gives
            ' an empty string.
            Return If(Me.Tcp Is Nothing, "|", If(Me.Tcp.IsEncrypted, "§", ""))
        End Get
    End Property
    Public ReadOnly Property Index() As Integer
        Get
            Return m_iIdx
        End Get
    End Property

    ''' <summary>
    ''' Setup a new local listen-socket . This new listen-port is used to receive a connection from another tcp-client application on the same machine
    ''' This connection contains the looback-endpoint. This loopback-endpoint will be used to forward tcp-bytes between two applications on different machines
    ''' </summary>
    ''' <param name="oTcpListenAgent">The cTcpListenAgent who has to listen for the connection from the tcp-client app on the same macine</param>
    Public Sub AddListenAgent(ByVal oTcpListenAgent As cListenAgent)
        ' The subscription lets the agent remove itself from m_loMyAgents and the list box when it
        ' is disposed, through AgentDisposedEventHandler.
        AddHandler oTcpListenAgent.evDisposed, AddressOf AgentDisposedEventHandler
        m_loMyAgents.Add(oTcpListenAgent)
    End Sub
    ''' <summary>
    ''' Reads the client's devtype and clientuuid from its tab-separated version info and appends
    ''' this server's devtype and license expiration to the reply. Only here do the connection
    ''' details become complete, so the connection is listed and the login logged at this point.
    ''' </summary>
    Private Sub EventhandlerCheckVersion(ByRef sRemoteVersionInfo As System.String, ByRef losMyAdditionalVersionInfo As List(Of String))
        ' Als Server multi-version-kompatibel
        Dim sl As New cStringList(sRemoteVersionInfo, vbTab)
        m_sClientDevType = sl.GetValue("devtype")
        m_sClientUuid = sl.GetValue("clientuuid")
        Call MellaVik.cObjectMgr.DisposeObj(sl)

        ' Added lines use the same key=value form that the client's version info is read with.
        losMyAdditionalVersionInfo.Add("devtype=BelriTec_TCP_Server1")
        losMyAdditionalVersionInfo.Add("expiration=" & LAUM_GetParamValue("expiration"))

        frmMain.lbClientControlConnections.Items.Add(Me)

        ' this is the first time we have all details from this cRcpSvrCtrl object, so log the login
        Call MellaVik.MideVia_Msg(Me, MellaVik.MSGLEVEL.information, Me.InstanceName, _
                  "Login from Client " & Me.RemoteRcpEndpointDescription, "")
    End Sub

    Private Sub EventhandlerGetRcpTimeout(ByRef i64RcpTimeout As System.Int64)
        ' Read from the form on each request, so a changed text box value applies the next time
        ' the base class asks.
        i64RcpTimeout = MideVia_String2Int64(frmMain.tbRcpTimeout.Text)
    End Sub
    Private Sub EventhandlerGetRcpPassword(ByRef sPwd As System.String, ByVal bEncrypted As Boolean)
        ' The password comes from the form text box each time it is requested.
        sPwd = frmMain.tbRcpPwd.Text
        bEncrypted = True ' Server will encyrypt client-password
    End Sub


    ''' <summary>
    ''' A line in Rcp-Protocol from my remote-client-counterpart (running on client-side) has been received 
    ''' </summary>
    ''' <param name="sLine">line to be parsed</param>
    ''' <param name="sCmd">The command-part of the received line</param>
    ''' <param name="sId">momentaneous value of sender-process defined request-id (used for matching response)</param>
    ''' <param name="bProcessed">True if line has been processed by upper layers, gives hint if to do its own handling</param>
    Private Sub EventhandlerRcpLineReceived(ByRef sLine As System.String, _
                            ByRef sCmd As System.String, _
                            ByRef sId As System.String, _
                            ByRef bProcessed As Boolean)
        ' The line is split on tabs so parameters can be read by key with GetValue, the same form
        ' as the replies built below.
        Dim sl As New cStringList(sLine, vbTab)
        ' Assumed handled; only the Case Else branch resets it to False so other layers can deal
        ' with unknown commands.
        bProcessed = True
        Try

            Select Case sCmd
                Case "whitelist"
                    ' The whitelist parameter arrives escaped and holds one address per line-feed
                    ' separated entry.
                    m_sWhiteListRaw = MideVia_DeEscaping(sl.GetValue("whitelist", ""))
                    m_sWhiteListIpa = ""
                    ' An empty whitelist clears the parsed list to Nothing and replies "whitelist
                    ' empty".
                    If Len(m_sWhiteListRaw) = 0 Then
                        m_loipaWhiteList = Nothing
                        Me.RcpRespond("whitelist empty", _
                          sId & vbTab & "cmt=whitelist is empty, all IP adresses are allowed!", False)
                    Else

                        m_loipaWhiteList = New List(Of IPAddress)
                        Dim asIpa As String() = m_sWhiteListRaw.Split(vbLf)
                        Dim ipa As System.Net.IPAddress
                        Dim sb, sbInvalid As New System.Text.StringBuilder
                        Dim bOkay As Boolean
                        For Each sIpa As String In asIpa
                            ' Whitespace around each entry is trimmed and blank entries are
                            ' skipped, so trailing line feeds do no harm.
                            sIpa = Trim(sIpa)
                            If Len(sIpa) <> 0 Then
                                ipa = Nothing
                                bOkay = System.Net.IPAddress.TryParse(sIpa, ipa)
                                If bOkay Then
                                    m_loipaWhiteList.Add(ipa)
                                    If sb.Length <> 0 Then sb.Append(", ")
                                    sb.Append(ipa.ToString)
                                Else
                                    If sbInvalid.Length <> 0 Then sbInvalid.Append(", ")
                                    sbInvalid.Append("'" & sIpa & "'")
                                End If
                            End If

                        Next
                        ' Keeps the normalized text form of the accepted addresses for
                        ' DetailedInfo.
                        m_sWhiteListIpa = sb.ToString
                        If sbInvalid.Length <> 0 Then
                            Me.RcpRespond("whitelist failed", _
                                            sId & vbTab & "cmt=whitelist has invalid entries: " & MideVia_Escaping(sbInvalid.ToString), False)
                        Else
                            Me.RcpRespond("whitelist OK", _
                                            sId & vbTab & "cmt=whitelist has " & m_loipaWhiteList.Count & " valid entries!", False)
                        End If

                    End If
                Case "forwardjob" ' from client to start/stop forwarding some port on server (remote-port) to some port local to client (and vice versa)


                    ' Missing keys default to empty strings; the port texts are then converted and
                    ' checked against the TCP range 1 to 65535 before any action is taken.
                    Dim sAction As String = sl.GetValue("action", "")
                    Dim sConnType As String = sl.GetValue("connectiontype", "")
                    Dim sClientUuid As String = sl.GetValue("clientuuid", "")
                    Dim sServerPort As String = sl.GetValue("serverport", "")
                    Dim sTargetPort As String = sl.GetValue("targetport", "")
                    Dim sTargetIpa As String = sl.GetValue("targetipa", "")


                    Dim iServerPort As Integer = MideVia_String2Int32(sServerPort)
                    Dim iTargetPort As Integer = MideVia_String2Int32(sTargetPort)
                    ' Human-readable description for the log, naming the server IP chosen on the
                    ' form, this machine's name and the forward target.
                    Dim sSrvDescr As String = " from Client " & Me.RemoteRcpEndpointDescription & _
                      ": forward " & sConnType & " from " & frmMain.comboIpAddress.Text & ":" & iServerPort & "@" & _
                      System.Environment.MachineName & " to " & sTargetIpa & ":" & iTargetPort
                    ' Echoes the request's parameters back so the client can match the reply to
                    ' the job it asked about.
                    Dim sConnCmt As String = "action=" & sAction & vbTab & "connectiontype=" & sConnType & _
                       vbTab & "clientuuid=" & sClientUuid & vbTab & "serveripa_local=" & frmMain.comboIpAddress.Text & _
                       vbTab & "serverport=" & iServerPort & vbTab & "targetport=" & iTargetPort & vbTab & "targetipa=" & sTargetIpa
                    Dim bResult As Boolean = False
                    If iServerPort < 1 OrElse iServerPort > 65535 Then
                        'invalid server-port
                        sConnCmt &= vbTab & "result=failed" & vbTab & "cmt=invalid server port " & sServerPort
                    ElseIf iTargetPort < 1 OrElse iTargetPort > 65535 Then
                        'invalid target-port
                        sConnCmt &= vbTab & "result=failed" & vbTab & "cmt=invalid target port " & sTargetPort
                    Else
                        Dim sCmt As String = ""
                        ' An action other than start or stop leaves bResult False, so the reply is
                        ' "failed" with an "unknown action" comment.
                        Select Case sAction
                            Case "start"
                                bResult = StartForwardJob(frmMain.comboIpAddress.Text, iServerPort, sTargetIpa, iTargetPort, sCmt)
                            Case "stop"
                                bResult = StopForwardJob(iServerPort, sTargetIpa, iTargetPort, sCmt)
                            Case Else
                                sCmt = "unknown action '" & sAction & "'"
                        End Select
                        sConnCmt &= vbTab & "cmt=" & sCmt
                    End If
                    Dim sResult As String
                    If bResult Then
                        sResult = "OK"
                        ' "stop" is turned into "stopp" so that appending "ed" yields "stopped",
                        ' while "start" yields "started".
                        Call MideVia_Msg(Me, MellaVik.MSGLEVEL.information, Me.InstanceName, _
                                     "Forward job " & If(sAction = "stop", "stopp", sAction) & "ed " & sSrvDescr, "")
                    Else
                        sResult = "failed"
                        Call MideVia_Msg(Me, MSGLEVEL.error, Me.InstanceName, _
                                     "Failed to " & sAction & " forward job" & sSrvDescr, "")
                    End If

                    ' The reply is sent for every forwardjob request, successful or not, with the
                    ' request id first so the client can match it.
                    Call Me.RcpRespond("forwardjob", sId & vbTab & "result=" & sResult & vbTab & sConnCmt, False)
                Case "remotelogentry"
                    Dim sLogMsg As String = sl.GetValue("logmsg", "")
                    Dim sLogTyp As String = sl.GetValue("logtyp", "")

                    ' The entry is logged only when both the message and the type are present; the
                    ' type text is converted to an integer message type.
                    If Len(sLogMsg) <> 0 AndAlso Len(sLogTyp) <> 0 Then
                        Dim lMsgType As Integer = MideVia_String2Int32(sLogTyp)
                        Call LogMgr.LogMsg(Me, "Remote log message from '" & Me.RemoteRcpEndpointDescriptionWithoutPort & "': " & sLogMsg, lMsgType)
                    End If

                Case Else
                    bProcessed = False
            End Select


            If Not bProcessed Then
            End If

        Catch ex As Exception

            ' The connection index is included only when a Tcp object exists, to avoid a null
            ' access inside the handler.
            Dim sConnIdx As String = If(Not Me.Tcp Is Nothing, "Connection index: " & Me.Tcp.index & vbCr, "")
            ' The exception is logged with the escaped received line and is not rethrown, so
            ' processing continues after a bad line.
            Call MideVia_Msg(Me, MellaVik.MSGLEVEL.errmsg, Me.GetType.ToString, _
                     ex.ToString, "?", Nothing, _
                     "Remote endpoint: " & Me.RemoteRcpEndpointDescription & vbCr & _
                      sConnIdx & _
                     "Received RCP line: " & MideVia_Escaping(sLine), "")
        End Try

        ' Runs after both the normal path and the Catch path, so the string list is disposed in
        ' either case.
        Call MellaVik.cObjectMgr.DisposeObj(sl)

    End Sub

    Private Sub EventhandlerRcpLogout()
        Call MideVia_Msg(Me, MellaVik.MSGLEVEL.information, Me.InstanceName, _
                  "Logout received from Client " & Me.RemoteRcpEndpointDescription, "")
        ' Marks this connection's entry in the base class's status list as logged out; the
        ' connection itself stays until disconnect.
        Me.p_losStatus(m_iMyStatusIdx) = "logout"
    End Sub
    ''' <summary>
    ''' A disconnect is logged and then disposes the whole connection, which in turn triggers the
    ''' tear-down of its jobs and agents.
    ''' </summary>
    Private Sub EventhandlerRcpDisconnect(ByVal eReason As cRcpBase.DISCONNECTREASON, ByRef sReason As System.String)


        Call MideVia_Msg(Me, MellaVik.MSGLEVEL.information, Me.InstanceName, _
                  "Client disconected " & Me.RemoteRcpEndpointDescription, "")
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Rejects a server port equal to the interconnect listen port, then scans the forward jobs of
    ''' all connections shown on frmMain. The same port with the same target succeeds only for the
    ''' owning connection; the same port with another target fails. Otherwise a new listener is
    ''' opened and the job is registered here and in the list box.
    ''' </summary>
    Private Function StartForwardJob(ByRef sServerIpa As String, ByVal iServerPort As Integer, ByRef sTargetIpa As String, ByVal iTargetPort As Integer, ByRef sCmt As String) As Boolean
        ' The port clients use to reach this server cannot also be a forward port.
        If iServerPort = MideVia_String2Int32(frmMain.tbClientListenPort.Text) Then
            sCmt = "port " & iServerPort & " is already in use as InterconnectListenPort on server " & System.Environment.MachineName
            Return False
        Else
            ' The list box holds the jobs of every client connection, so this check prevents two
            ' connections from claiming one server port.
            For Each oForwJob As cForwardJob In frmMain.lbForwardJobs.Items
                If iServerPort = oForwJob.ServerPort Then
                    If sTargetIpa = oForwJob.TargetIpa AndAlso iTargetPort = oForwJob.TargetPort Then
                        'same job, this client only 'starts' an already existing forward-job by passing to its tcp-connection

                        sCmt = "Forwardjob is already active"
                        ' A job created by another connection cannot be taken over; for its own
                        ' job the call counts as already started.
                        If oForwJob.RcpSvrCtrl IsNot Me Then
                            sCmt &= ", but not for this client connection"
                            Return False
                        Else
                            Return True
                        End If

                    Else
                        ' different target-ipa or target-port is requested
                        sCmt = "Port " & iServerPort & " is already in use as ListenPort on server " & System.Environment.MachineName & " for forwardjob " & oForwJob.ToString
                        Return False
                    End If
                End If
            Next

            ' This is the first rcp-connection for this job on server-side, so lets start the new listen-agent-tcp-server-port, too
            Dim oListenTcp As ctlTcpRcp = TelveRen.TcpMgr.Listen(iServerPort, frmMain.comboIpAddress.Text)
            ' TcpMgr.Listen returning Nothing means the port could not be opened, so no job is
            ' created.
            If oListenTcp Is Nothing Then
                sCmt = "Listen on port " & iServerPort & " failed on server " & System.Environment.MachineName
                Return False
            End If
            ' The job is given this connection and the listening socket; it then appears both in
            ' m_loMyJobs and in the shared list box.
            Dim oNewForwJob As New cForwardJob(Me, sServerIpa, iServerPort, iTargetPort, sTargetIpa, oListenTcp)
            m_loMyJobs.Add(oNewForwJob)
            frmMain.lbForwardJobs.Items.Add(oNewForwJob)
            sCmt = "Forwardjob is active"
            Return True

        End If
    End Function

    ''' <summary>
    ''' Searches only this connection's own jobs, matching on server port, target IP and target
    ''' port; the first match is disposed and removed from both lists.
    ''' </summary>
    Private Function StopForwardJob(ByVal iServerPort As Integer, ByRef sTargetIpa As String, ByVal iTargetPort As Integer, ByRef sCmt As String) As Boolean
        ' Returning right after the removal means the loop never continues over the changed list.
        For Each oForwJob As cForwardJob In m_loMyJobs
            If iServerPort = oForwJob.ServerPort Then
                If sTargetIpa = oForwJob.TargetIpa AndAlso iTargetPort = oForwJob.TargetPort Then
                    Dim iCntListenAgents As Integer = oForwJob.ListenAgentCount
                    oForwJob.Dispose()
                    m_loMyJobs.Remove(oForwJob)
                    frmMain.lbForwardJobs.Items.Remove(oForwJob)
                    ' The agent count is read before Dispose so the reply can state how many data
                    ' connections the stop cut off.
                    sCmt = "Forwardjob stopped when " & iCntListenAgents & " data connections were active"
                    Return True

                End If

            End If


        Next

        If Len(sCmt) <> 0 Then
            Return True
        Else
            sCmt = "Forwardjob not active on server"
            Return True
        End If
    End Function

    ''' <summary>
    ''' Called when an agent raises evDisposed; it unhooks first so the handler does not keep the
    ''' agent referenced, then drops it from the list.
    ''' </summary>
    Private Sub AgentDisposedEventHandler(ByVal oListenAgent As cListenAgent)
        RemoveHandler oListenAgent.evDisposed, AddressOf AgentDisposedEventHandler
        m_loMyAgents.Remove(oListenAgent)
        ' The form check also covers application shutdown, when frmMain may already be disposed.
        If MideVia_IsFormLoaded("frmMain") AndAlso Not frmMain.IsDisposed Then frmMain.lbListenAgents.Items.Remove(oListenAgent)
    End Sub

End Class
