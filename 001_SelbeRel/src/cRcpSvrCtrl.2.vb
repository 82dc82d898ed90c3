Imports TelveRen
Imports MellaVik
Imports AccLicAndUsrMgr

Partial Public Class cRcpSvrCtrl : Inherits cRcpSvrNplBase

    Private Shared sh_iCnt As Int32 = 0

    ''' <summary>
    ''' Raise evDisposed first, while the row and reason are still set. Then unhook the base events
    ''' and dispose every forward job and data connection this client owns.
    ''' </summary>
    Private Sub cRcpSvrRemoteTcp_evDispose() Handles Me.evDispose
        RaiseEvent evDisposed(Me, m_oRow, m_sDisposeReason)
        RemoveHandler MyBase.evCheckVersion, AddressOf EventhandlerCheckVersion
        RemoveHandler MyBase.evGetRcpTimeout, AddressOf EventhandlerGetRcpTimeout
        RemoveHandler MyBase.evGetRcpPassword, AddressOf EventhandlerGetRcpPassword
        RemoveHandler MyBase.evRcpLineReceived, AddressOf EventhandlerRcpLineReceived
        RemoveHandler MyBase.evRcpLogout, AddressOf EventhandlerRcpLogout
        RemoveHandler MyBase.evRcpError, AddressOf EventhandlerRcpError
        RemoveHandler MyBase.evRcpDisconnectX, AddressOf EventhandlerRcpDisconnect
        RemoveHandler MyBase.evDnsResultRemote, AddressOf Me.EventhandlerDnsResultRemote
        ' Iterate backwards because a disposed data connection raises evDisposed, and its handler
        ' removes it from m_loDataConnections; a forward loop would skip entries.
        For i32ReverseIDX As Int32 = m_loForwardJobs.Count - 1 To 0 Step -1
            m_loForwardJobs(i32ReverseIDX).Dispose()
        Next i32ReverseIDX
        For i32ReverseIDX As Int32 = m_loDataConnections.Count - 1 To 0 Step -1
            m_loDataConnections(i32ReverseIDX).Dispose()
        Next i32ReverseIDX
        ' Clear both lists in case a Dispose call did not remove its own entry.
        m_loForwardJobs.Clear()
        m_loDataConnections.Clear()
    End Sub
    ''' <summary>
    ''' Disconnect before disposing so the TCP link is closed first.
    ''' </summary>
    Public Sub Close()
        TcpDisconnect()
        Dispose()
    End Sub
    Public WriteOnly Property Row As DataGridViewRow
        Set(ByVal oRow As DataGridViewRow)
            m_oRow = oRow
        End Set
    End Property
    Public WriteOnly Property DisposeReason As String
        Set(ByVal value As String)
            m_sDisposeReason = value
        End Set
    End Property
    Private Sub EventhandlerDnsResultRemote(ByVal sender As ctlDnsHostName, ByVal hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
        frmMain.ClientTable.UpdateDnsName(m_oRow, sDnsName)
    End Sub
    Public Function DetailedInfo() As String
        Dim oSB As New System.Text.StringBuilder
        ' Empty when there is no TCP object, otherwise "True" or "False".
        Dim sTcpEncrypted As String = If(Tcp Is Nothing, "", If(Tcp.IsEncrypted, "True", "False"))
        oSB.AppendLine("Info from remote client[" & m_iIdx & "]")
        oSB.AppendLine("  ClientName: " & m_sClientName)
        oSB.AppendLine("  DevType: " & m_sClientDevType)
        oSB.AppendLine("  Type: " & Me.RemoteProduct)
        oSB.AppendLine("  Version: " & Me.RemoteVersion)
        oSB.AppendLine("  ClientUuid: " & m_sClientUuid)
        oSB.AppendLine("  MachineName: " & Me.RemoteMachineName)
        oSB.AppendLine("  DNS-Name: " & Me.RemoteDnsName)
        oSB.AppendLine("  IP-Address: " & TcpInfo.RemoteIpa)
        oSB.AppendLine("  IP-Port: " & TcpInfo.RemotePort)
        oSB.AppendLine("  Protocol: " & Me.RemoteProtocol)
        oSB.AppendLine("  Direction: " & TcpInfo.DirectionToken(0))
        oSB.AppendLine("  Encrypted: " & sTcpEncrypted)
        ' The raw list is LF-separated and is shown on one line joined with ", ".
        oSB.AppendLine("  WhiteListRaw: " & Replace(m_sWhiteListRaw, vbLf, ", "))
        oSB.AppendLine("  WhiteListIpa: " & m_sWhiteListIpa)
        oSB.AppendLine()
        oSB.AppendLine("ForwardJobs:")
        For Each oFJ As cForwardJob In m_loForwardJobs
            oSB.AppendLine(oFJ.ToString)
        Next oFJ
        oSB.AppendLine()
        oSB.AppendLine("ListenClients:")
        For Each oDC As cDataConnection In m_loDataConnections
            oSB.AppendLine(oDC.ToString)
        Next oDC
        Return oSB.ToString()
    End Function
    Public ReadOnly Property WhiteList As List(Of Net.IPAddress)
        Get
            Return m_loipaWhiteList
        End Get
    End Property
    ''' <summary>
    ''' Format is machine@dnsname(ipa:port).
    ''' </summary>
    Public Shadows Function RemoteInfo() As String
        Return RemoteMachineName & "@" & TcpInfo.RemoteDnsName & "(" & TcpInfo.RemoteIpa & ":" & TcpInfo.RemotePort & ")"
    End Function
    ''' <summary>
    ''' "|" means no TCP object, "§" an encrypted connection and an empty string a plain one.
    ''' </summary>
    Public ReadOnly Property TcpStatusSymbol As String
        Get
            If Tcp Is Nothing Then
                Return "|"
            Else
                If Tcp.IsEncrypted Then
                    Return "§"
                Else
                    Return ""
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property ClientUuid As String
        Get
            Return m_sClientUuid
        End Get
    End Property
    Public ReadOnly Property ClientName As String
        Get
            Return m_sClientName
        End Get
    End Property
    Public ReadOnly Property Index As Int32
        Get
            Return m_iIdx
        End Get
    End Property
    ''' <summary>
    ''' Registers the connection before telling the client about it, so a DNS result or disposal
    ''' that follows finds the handlers in place.
    ''' </summary>
    Public Sub AddDataConnection(ByVal oDataConnection As cDataConnection, ByVal oForwardJob As cForwardJob, ByVal sRemoteIP As String, ByVal sRemoteHost As String)
        AddHandler oDataConnection.evSrcNetDnsResultRemote, AddressOf Me.EventHandlerSrcNetDnsResultRemote
        AddHandler oDataConnection.evDisposed, AddressOf Me.EventHandlerDataConnectionDisposed
        m_loDataConnections.Add(oDataConnection)
        ' The DNS name is sent only when chbEnableSendingDnsInfos is enabled; otherwise the
        ' placeholder [$$$] is sent in its place.
        RcpRespond("incoming tcp connection", vbTab & "datalinkid=" & oDataConnection.Index & vbTab & "sourceipa=" & sRemoteIP & vbTab & "sourcedns=" &
                   If(frmConfig.chbEnableSendingDnsInfos.Enabled, sRemoteHost, "[$$$]") &
                   vbTab & "servername=" & System.Environment.MachineName & vbTab & "serveripa=" & oForwardJob.ServerIpa & vbTab & oForwardJob.Params.RcpParams(vbTab), False)
    End Sub
    ''' <summary>
    ''' Only these four statuses produce a newnetinfos message; every other status is ignored.
    ''' </summary>
    Private Sub EventHandlerSrcNetDnsResultRemote(ByVal oDataConnection As cDataConnection, ByVal oForwardJob As cForwardJob, ByVal hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
        Select Case hostnamestatus
            Case ctlDnsHostName.GETHOSTNAMESTAT.NewInfoFromServer,
                 ctlDnsHostName.GETHOSTNAMESTAT.UsingRemoteServersIPA,
                 ctlDnsHostName.GETHOSTNAMESTAT.UsingOnlyRemoteIpaFromServer,
                 ctlDnsHostName.GETHOSTNAMESTAT.UsingOurOwnInfos
                RcpRespond("newnetinfos", vbTab & "datalinkid=" & oDataConnection.Index & vbTab & "sourceipa=" & sIpa & vbTab & "sourcedns=" &
                           If(frmConfig.chbEnableSendingDnsInfos.Enabled, sDnsName, "[$$$]") &
                           vbTab & "servername=" & System.Environment.MachineName & vbTab & "serveripa=" & oForwardJob.ServerIpa & vbTab & oForwardJob.Params.RcpParams(vbTab), False)
        End Select
    End Sub
    ''' <summary>
    ''' Unhooks both handlers and drops the connection, so the list holds only live connections.
    ''' </summary>
    Private Sub EventHandlerDataConnectionDisposed(ByVal oDataConnection As cDataConnection, ByVal oRow As DataGridViewRow)
        RemoveHandler oDataConnection.evSrcNetDnsResultRemote, AddressOf Me.EventHandlerSrcNetDnsResultRemote
        RemoveHandler oDataConnection.evDisposed, AddressOf Me.EventHandlerDataConnectionDisposed
        m_loDataConnections.Remove(oDataConnection)
    End Sub
    ''' <summary>
    ''' Called once at login. Missing InstanceUuid or InstanceName falls back to the remote machine
    ''' name. The client row is created here, and the row is what the DNS updates and evDisposed
    ''' refer to.
    ''' </summary>
    Private Sub EventhandlerCheckVersion(ByRef sRemoteVersionInfo As String, ByRef losMyAdditionalVersionInfo As List(Of String))
        Dim oSL As New cStringList(sRemoteVersionInfo, vbTab)
        m_sClientDevType = oSL.GetValue("devtype", "")
        m_sClientUuid = oSL.GetValue("InstanceUuid", "")
        m_sClientName = oSL.GetValue("InstanceName", "")
        If Len(m_sClientUuid) = 0 Then m_sClientUuid = RemoteMachineName
        If Len(m_sClientName) = 0 Then m_sClientName = RemoteMachineName
        cObjectMgr.DisposeObj(oSL)
        ' Appends to InstanceName, so each call extends the name further.
        InstanceName &= ".'" & m_sClientName & "'@" & RemoteDnsName & "(" & TcpInfo.RemoteIpa & ")"
        losMyAdditionalVersionInfo.Add("devtype=BelriTec_TCP_Server1")
        losMyAdditionalVersionInfo.Add("InstanceName=" & frmConfig.tbInstanceName.Text)
        losMyAdditionalVersionInfo.Add("expiration=" & LAUM_GetParamValue("expiration"))
        m_oRow = frmMain.ClientTable.Add(Me)
        MideVia_Msg(Me, MSGLEVEL.infoOk, InstanceName, "Login from client accepted", "", Nothing, "", "", MSG_ACCEPTSTAT.alwayswrite, True, True)
    End Sub
    Private Sub EventhandlerGetRcpTimeout(ByRef i64RcpTimeout As Int64)
        i64RcpTimeout = MideVia_String2Int64(frmMain.tbRcpTimeout.Text)
    End Sub
    Private Sub EventhandlerGetRcpPassword(ByRef sPwd As String, ByRef bEncrypted As Boolean)
        sPwd = frmMain.tbRcpPwd.Text
        bEncrypted = True
    End Sub
    ''' <summary>
    ''' bProcessed starts True, and only the Case Else branch resets it. Unknown commands are left
    ''' to the base class. A command that throws still counts as processed.
    ''' </summary>
    Private Sub EventhandlerRcpLineReceived(ByRef sLine As String, ByRef sCmd As String, ByRef sId As String, ByRef bProcessed As Boolean)
        Dim oSL As New cStringList(sLine, vbTab)
        bProcessed = True
        Try
            Select Case sCmd
                Case "whitelist"
                    m_sWhiteListRaw = MideVia_DeEscaping(oSL.GetValue("whitelist", ""))
                    m_sWhiteListIpa = ""
                    ' An empty whitelist sets the list to Nothing, which the reply reports as
                    ' allowing every IP address.
                    If Len(m_sWhiteListRaw) = 0 Then
                        m_loipaWhiteList = Nothing
                        RcpRespond("whitelist empty", sId & vbTab & "cmt=whitelist is empty, all IP adresses are allowed!", False)
                        Exit Select
                    End If
                    m_loipaWhiteList = New List(Of System.Net.IPAddress)
                    Dim as2Str() As String = m_sWhiteListRaw.Split(vbLf)
                    Dim oValidEntrysSB As New System.Text.StringBuilder
                    Dim oInValidEntrysSB As New System.Text.StringBuilder
                    For Each sIpa As String In as2Str
                        sIpa = Trim(sIpa)
                        If Len(sIpa) Then
                            Dim oIPaddress As Net.IPAddress = Nothing
                            If Net.IPAddress.TryParse(sIpa, oIPaddress) Then
                                m_loipaWhiteList.Add(oIPaddress)
                                If oValidEntrysSB.Length Then oValidEntrysSB.Append(", ")
                                oValidEntrysSB.Append(oIPaddress.ToString)
                            Else
                                If oInValidEntrysSB.Length Then oInValidEntrysSB.Append(", ")
                                oInValidEntrysSB.Append("'" & sIpa & "'")
                            End If
                        End If
                    Next sIpa
                    m_sWhiteListIpa = oValidEntrysSB.ToString
                    ' Valid entries stay in the list even when the reply reports failure. If every
                    ' entry is invalid, the list is empty but not Nothing.
                    If oInValidEntrysSB.Length Then
                        RcpRespond("whitelist failed", sId & vbTab & "cmt=whitelist has invalid entries: " & MideVia_Escaping(oInValidEntrysSB.ToString), False)
                    Else
                        RcpRespond("whitelist OK", sId & vbTab & "cmt=whitelist has " & m_loipaWhiteList.Count & " valid entries!", False)
                    End If
                Case "forwardjob"
                    Dim sAction As String = oSL.GetValue("action", "")
                    Dim sClientUuid As String = oSL.GetValue("clientuuid", "")
                    Dim oFJP As New cForwardJobParams(oSL)
                    Dim sForwardJobDescription As String = " from client '" & m_sClientName & "'@" & RemoteDnsName & "(" & TcpInfo.RemoteIpa & "): forward TCP/IP from " & frmMain.comboIpAddress.Text & "@" & System.Environment.MachineName & ":" & oFJP.ToString
                    Dim sRcpParams As String = "action=" & sAction & vbTab & "clientuuid=" & sClientUuid & vbTab & "serveripa_local=" & frmMain.comboIpAddress.Text & vbTab & oFJP.RcpParams(vbTab)
                    Dim bStarted As Boolean = False
                    Dim sCondInfo As String = ""

                    ' Both ports must be in 1..65535 before any action runs. Otherwise the job is
                    ' neither started nor stopped, and the reply is "failed".
                    If (oFJP.ServerPort < 1) OrElse (oFJP.ServerPort > 65535) Then
                        sCondInfo = "invalid server port " & oFJP.ServerPort
                    ElseIf (oFJP.DstPort < 1) OrElse (oFJP.DstPort > 65535) Then
                        sCondInfo = "invalid destination port " & oFJP.DstPort
                    Else
                        Select Case sAction
                            Case "start"
                                bStarted = StartForwardJob(frmMain.comboIpAddress.Text, oFJP, sCondInfo)
                            Case "stop"
                                bStarted = StopForwardJob(oFJP, sCondInfo)
                            Case Else
                                sCondInfo = "unknown action '" & sAction & "'"
                        End Select
                    End If
                    If Len(sCondInfo) Then sRcpParams &= vbTab & "cmt=" & sCondInfo
                    Dim sResult As String
                    If bStarted Then
                        sResult = "OK"
                        ' The action is only "start" or "stop" here, so this builds "started" or
                        ' "stopped".
                        MideVia_Msg(Me, MSGLEVEL.infoOk, InstanceName, "Forward job " & If(sAction = "stop", "stopp", sAction) & "ed" & sForwardJobDescription, "", Nothing, "", "", MSG_ACCEPTSTAT.alwayswrite, True, True)
                    Else
                        sResult = "failed"
                        MideVia_Msg(Me, MSGLEVEL.error, InstanceName, "Failed to " & sAction & " forward job" & sForwardJobDescription & " cause " & sCondInfo, "", Nothing, "", "", MSG_ACCEPTSTAT.alwayswrite, True, True)
                    End If
                    ' The reply echoes action, clientuuid, the local server IP and the job
                    ' parameters, plus cmt when there is a condition text.
                    RcpRespond("forwardjob", sId & vbTab & "result=" & sResult & vbTab & sRcpParams, False)
                Case "newnetinfos"
                    Dim oDCP As New cDataConnectionParams(oSL)
                    frmMain.DataConnectionTable.AnnounceNewDataConnectionParams(oDCP)
                Case "networkerror"
                    Dim oDCP As New cDataConnectionParams(oSL)
                    Dim oNetErr As New cNetworkError(oSL)
                    frmMain.DataConnectionTable.AnnounceNetworkError(oDCP, oNetErr)
                Case "remotelogentry"
                    Dim sLogmsg As String = oSL.GetValue("logmsg", "")
                    Dim sLogtyp As String = oSL.GetValue("logtyp", "")
                    ' An entry missing either logmsg or logtyp is dropped without a reply. logtyp
                    ' is parsed into the numeric log id.
                    If (Len(sLogmsg) = 0) OrElse (Len(sLogtyp) = 0) Then Exit Select
                    Dim iLID As Int32 = MideVia_String2Int32(sLogtyp)
                    LogMgr.LogMsg(Me, "Remote log message from client '" & m_sClientName & "'@" & RemoteDnsName & "(" & TcpInfo.RemoteIpa & "): " & sLogmsg, iLID)
                Case Else
                    bProcessed = False
            End Select
        Catch xc As Exception
            Dim sConnectionIdx As String = If(Tcp Is Nothing, "", "Connection index: " & Tcp.index & vbCr)
            MideVia_Msg(Me, MSGLEVEL.fatal, InstanceName, xc.ToString, "?", Nothing, "Remote endpoint: " & RemoteRcpEndpointDescription & vbCr & sConnectionIdx & "Received RCP line: " & MideVia_Escaping(sLine), "", MSG_ACCEPTSTAT.alwayswrite, True, True)
        End Try
        ' Runs after the Try block, so the string list is disposed whether or not the command
        ' threw.
        cObjectMgr.DisposeObj(oSL)
    End Sub
    Private Sub EventhandlerRcpLogout()
        m_sDisposeReason = "Logout received from Client from client '" & m_sClientName & "'@" & RemoteDnsName & "(" & TcpInfo.RemoteIpa & ")"
        MideVia_Msg(Me, MSGLEVEL.infoOk, InstanceName, m_sDisposeReason, "", Nothing, "", "", MSG_ACCEPTSTAT.alwayswrite, True, True)
        p_losStatus(m_iMyStatusIdx) = "logout"
    End Sub
    Private Sub EventhandlerRcpError(ByRef sModule As String, ByRef sMsg As String)
        m_sDisposeReason = sModule & " has detected RCP error '" & sMsg & "'"
        MideVia_Msg(Me, MSGLEVEL.error, InstanceName, m_sDisposeReason, "", Nothing, "", "", MSG_ACCEPTSTAT.alwayswrite, True, True)
    End Sub
    ''' <summary>
    ''' Keeps a reason already set by logout or an RCP error, and takes sReason only when none
    ''' exists. Dispose then raises evDisposed with that reason.
    ''' </summary>
    Private Sub EventhandlerRcpDisconnect(ByVal eReason As cRcpBase.DISCONNECTREASON, ByRef sReason As String)
        If m_sDisposeReason Is Nothing Then m_sDisposeReason = sReason
        MideVia_Msg(Me, MSGLEVEL.infoOk, InstanceName, "TCP/IP connection was disconneted cause " & m_sDisposeReason, "", Nothing, "", "", MSG_ACCEPTSTAT.alwayswrite, True, True)
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Returns True when the job runs for this connection, including when an equal job was already
    ''' running for it. A port that matches the client listen port, is held by another job, or
    ''' cannot be listened on gives False with the cause in sCmt.
    ''' </summary>
    Private Function StartForwardJob(ByRef sServerIpa As String, ByVal oForwardJobParams As cForwardJobParams, ByRef sCmt As String) As Boolean
        If oForwardJobParams.ServerPort = MideVia_String2Int32(frmMain.tbClientListenPort.Text) Then
            sCmt = "port " & oForwardJobParams.ServerPort & " is already in use as InterconnectListenPort on server " & System.Environment.MachineName
            Return False
        End If
        Dim oFJ As cForwardJob = frmMain.ForwardJobTable.GetForwardJobByTcpPort(oForwardJobParams.ServerPort)
        If oFJ IsNot Nothing Then
            If oForwardJobParams.IsEqual(oFJ.Params) Then
                sCmt = "Forwardjob is already active"
                ' An equal job owned by another client connection is reported as a failure so that
                ' this client cannot take it over.
                If oFJ.RcpSvrCtrl IsNot Me Then
                    sCmt &= ", but not for this client connection"
                    Return False
                End If
                Return True
            End If
            sCmt = "Port " & oForwardJobParams.ServerPort & " is already in use as ListenPort on server " & System.Environment.MachineName & " for forwardjob " & oFJ.ToString
            Return False
        End If
        Dim oCtlTcpRcp As ctlTcpRcp = TcpMgr.Listen(oForwardJobParams.ServerPort, frmMain.comboIpAddress.Text, True, 0)
        If oCtlTcpRcp Is Nothing Then
            sCmt = "Listen on port " & oForwardJobParams.ServerPort & " failed on server " & System.Environment.MachineName
            Return False
        End If
        ' The job goes into the global table and into m_loForwardJobs. Only the second is used by
        ' StopForwardJob and by dispose.
        oFJ = frmMain.ForwardJobTable.AddForwardJob(Me, sServerIpa, oForwardJobParams, oCtlTcpRcp)
        m_loForwardJobs.Add(oFJ)
        sCmt = "Forwardjob is active"
        Return True
    End Function
    ''' <summary>
    ''' Searches only this connection's jobs, so one client can never stop another client's job.
    ''' </summary>
    Private Function StopForwardJob(ByVal oForwardJobParams As cForwardJobParams, ByRef sCmt As String) As Boolean
        For Each oFJ As cForwardJob In m_loForwardJobs
            If oFJ.Params.IsEqual(oForwardJobParams) Then
                ' Read the count before Dispose, since it describes the job as it was when
                ' stopped.
                Dim iCount As Int32 = oFJ.DataConnectionCount
                ' Changing the list inside For Each works only because the loop returns right
                ' away.
                m_loForwardJobs.Remove(oFJ)
                oFJ.Dispose()
                sCmt = "Forwardjob stopped when " & iCount & " data connections were active"
                Return True
            End If
        Next oFJ
        ' A job that is not found still returns True; only the comment tells the two cases apart.
        ' A comment passed in by the caller is kept.
        If Len(sCmt) Then Return True
        sCmt = "Forwardjob not active on server"
        Return True
    End Function
End Class
