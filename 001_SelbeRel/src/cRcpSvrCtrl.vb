' Runs the server side of one remote client's RCP control session. The base class raises events
' for the version check, timeout, password, each received line, logout, errors, disconnect and DNS
' results, and the constructor wires a handler to each of them. After the version handshake the
' instance adds itself as a row in the main form's client table. Received commands then set an IP
' whitelist, start or stop forward jobs that listen on local TCP ports, and pass network info,
' errors and log entries on to the main form's tables. The forward jobs and data connections this
' instance lists are disposed with it, and evDisposed reports the row and the reason that the
' logout, error or disconnect handlers recorded.
Imports Microsoft.VisualBasic.Constants
Imports TelveRen.TelveRen
Imports MellaVik
Imports MellaVik.MellaVik
Imports AccFileMgr.AccFileMgr
Imports System.Net
Imports System.Text

Public Class cRcpSvrCtrl
    Inherits cRcpSvrNplBase


    ''' <summary>
    ''' Sent back to the client as devtype in the version exchange, so the client can tell which
    ''' kind of peer answered.
    ''' </summary>
    Private Const MY_DEVICETYPE As String = "BelriTec_TCP_Server1"


    ''' <summary>
    ''' Shared counter raised in each constructor; it only grows, so m_iIdx numbers instances 1, 2,
    ''' 3 in creation order and a number is not handed out again after an instance is disposed.
    ''' </summary>
    Private Shared sh_iCnt As Integer = 0
    Private ReadOnly m_iIdx As Integer
    ''' <summary>
    ''' Client table row, filled by the version handler or through Row and passed out in evDisposed;
    ''' it is still Nothing before the version exchange.
    ''' </summary>
    Private m_oRow As DataGridViewRow = Nothing
    Private m_sClientDevType As String = ""
    Private m_sClientUuid As String = ""
    Private m_sClientName As String = ""
    ''' <summary>
    ''' Whitelist text as last received after de-escaping, with one entry per line feed;
    ''' m_sWhiteListIpa holds the valid addresses as comma-separated text for DetailedInfo.
    ''' </summary>
    Private m_sWhiteListRaw As String = ""
    Private m_sWhiteListIpa As String = ""
    ''' <summary>
    ''' Nothing means no whitelist was set or the last one was empty, which the reply to the client
    ''' reports as all addresses allowed; otherwise it holds only the entries that parsed.
    ''' </summary>
    Private m_loipaWhiteList As List(Of IPAddress) = Nothing
    ''' <summary>
    ''' Position of this instance's own entry in the base class status list, taken in the
    ''' constructor and written again by the logout handler.
    ''' </summary>
    Private ReadOnly m_iMyStatusIdx As Integer
    Private ReadOnly m_loForwardJobs As New List(Of cForwardJob)
    Private ReadOnly m_loDataConnections As New List(Of cDataConnection)
    ''' <summary>
    ''' Nothing means no reason has been recorded yet; the disconnect handler fills it only while it
    ''' is Nothing, so an earlier logout or RCP error reason is kept.
    ''' </summary>
    Private m_sDisposeReason As String = Nothing

    Public Sub New()
        ' The encryption checkbox is read once here, so the setting in force when the instance is
        ' created is the one passed to the base class.
        MyBase.New("SelbeRel", "REMOTE_TCP_RCP", "<RCP_KEY_PLACEHOLDER>", frmConfig.chbAllowOnlyEncryptedConnections.Checked)

        sh_iCnt += 1
        Me.m_iIdx = sh_iCnt

        ' Count is taken before Add, so it is the index of the "Idle" entry appended next; with
        ' two entries already present, the index is 2.
        Me.m_iMyStatusIdx = Me.p_losStatus.Count()
        Me.p_losStatus.Add("Idle")

        AddHandler Me.evCheckVersion, AddressOf Me.EventhandlerCheckVersion
        AddHandler Me.evGetRcpTimeout, AddressOf Me.EventhandlerGetRcpTimeout
        AddHandler Me.evGetRcpPassword, AddressOf Me.EventhandlerGetRcpPassword
        AddHandler Me.evRcpLineReceived, AddressOf Me.EventhandlerRcpLineReceived
        AddHandler Me.evRcpLogout, AddressOf Me.EventhandlerRcpLogout
        AddHandler Me.evRcpError, AddressOf Me.EventhandlerRcpError
        AddHandler Me.evRcpDisconnectX, AddressOf Me.EventhandlerRcpDisconnect
        AddHandler Me.evDnsResultRemote, AddressOf Me.EventhandlerDnsResultRemote

    End Sub

    ''' <summary>
    ''' evDisposed is raised before anything is detached, so listeners still get the row and reason.
    ''' The loops count down because disposing an item can remove it from its list, as
    ''' EventHandlerDataConnectionDisposed does for data connections, and Clear then empties
    ''' whatever is left.
    ''' </summary>
    Private Sub cRcpSvrCtrl_evDispose() Handles MyBase.evDispose
        RaiseEvent evDisposed(Me, m_oRow, m_sDisposeReason)
        RemoveHandler Me.evCheckVersion, AddressOf Me.EventhandlerCheckVersion
        RemoveHandler Me.evGetRcpTimeout, AddressOf Me.EventhandlerGetRcpTimeout
        RemoveHandler Me.evGetRcpPassword, AddressOf Me.EventhandlerGetRcpPassword
        RemoveHandler Me.evRcpLineReceived, AddressOf Me.EventhandlerRcpLineReceived
        RemoveHandler Me.evRcpLogout, AddressOf Me.EventhandlerRcpLogout
        RemoveHandler Me.evRcpError, AddressOf Me.EventhandlerRcpError
        RemoveHandler Me.evRcpDisconnectX, AddressOf Me.EventhandlerRcpDisconnect
        RemoveHandler Me.evDnsResultRemote, AddressOf Me.EventhandlerDnsResultRemote

        For iIdx As Integer = Me.m_loForwardJobs.Count() - 1 To 0 Step -1
            Me.m_loForwardJobs(iIdx).Dispose()
        Next
        For iIdx As Integer = Me.m_loDataConnections.Count() - 1 To 0 Step -1
            Me.m_loDataConnections(iIdx).Dispose()
        Next
        Me.m_loForwardJobs.Clear()
        Me.m_loDataConnections.Clear()
    End Sub

    Public Event evDisposed(sender As cRcpSvrCtrl, oRow As DataGridViewRow, sReason As String)

    ''' <summary>
    ''' Ends the session from this side: the TCP link is dropped first, then the instance and the
    ''' jobs it owns are disposed.
    ''' </summary>
    Public Sub Close()
        Me.TcpDisconnect()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Lets the owner set the row that DNS updates write to and that evDisposed reports.
    ''' </summary>
    Public WriteOnly Property Row() As DataGridViewRow
        Set(oRow As DataGridViewRow)
            Me.m_oRow = oRow
        End Set
    End Property

    ''' <summary>
    ''' Lets the owner record a reason before Close; the disconnect handler does not overwrite a
    ''' reason that is already set.
    ''' </summary>
    Public WriteOnly Property DisposeReason() As String
        Set(sReason As String)
            Me.m_sDisposeReason = sReason
        End Set
    End Property

    ''' <summary>
    ''' Only the DNS name is used; it goes to whatever row m_oRow holds at that moment, which is
    ''' Nothing before the version exchange.
    ''' </summary>
    Private Sub EventhandlerDnsResultRemote(sender As ctlDnsHostName, hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
        frmMain.ClientTable.UpdateDnsName(Me.m_oRow, sDnsName)
    End Sub

    Public Overrides Function ToString() As String
        ' "§" marks an encrypted link and two spaces give an unencrypted one the same width; the
        ' marker is empty when no TCP object exists.
        Dim sEncrypted As String = If(Me.Tcp Is Nothing, "", If(Me.Tcp.IsEncrypted, "§", "  "))
        ' For example, instance 3 on an encrypted link gives "CC[3]§ from client " followed by
        ' RemoteInfo.
        Return "CC[" & m_iIdx & "]" & sEncrypted & " from client " & Me.RemoteInfo
    End Function

    ''' <summary>
    ''' Builds a multi-line report of the client's identity, link details and whitelist, followed by
    ''' one line per forward job and one per data connection this instance owns.
    ''' </summary>
    Public Function DetailedInfo() As String
        Dim oResult As New StringBuilder
        Dim sEncrypted As String = If(Me.Tcp Is Nothing, "", If(Me.Tcp.IsEncrypted, "True", "False"))

        oResult.AppendLine("Info from remote client[" & Me.m_iIdx & "]")
        oResult.AppendLine("  ClientName: " & Me.m_sClientName)
        oResult.AppendLine("  DevType: " & Me.m_sClientDevType)
        oResult.AppendLine("  Type: " & Me.RemoteProduct)
        oResult.AppendLine("  Version: " & Me.RemoteVersion)
        oResult.AppendLine("  ClientUuid: " & Me.m_sClientUuid)
        oResult.AppendLine("  MachineName: " & Me.RemoteMachineName)
        oResult.AppendLine("  DNS-Name: " & Me.RemoteDnsName)
        oResult.AppendLine("  IP-Address: " & Me.TcpInfo.RemoteIpa)
        oResult.AppendLine("  IP-Port: " & Me.TcpInfo.RemotePort)
        oResult.AppendLine("  Protocol: " & Me.RemoteProtocol)
        oResult.AppendLine("  Direction: " & Me.TcpInfo.DirectionToken())
        oResult.AppendLine("  Encrypted: " & sEncrypted)
        ' Line feeds in the raw whitelist become ", " so the list fits on one report line.
        oResult.AppendLine("  WhiteListRaw: " & Replace(Me.m_sWhiteListRaw, vbLf, ", "))
        oResult.AppendLine("  WhiteListIpa: " & Me.m_sWhiteListIpa)

        oResult.AppendLine()
        oResult.AppendLine("ForwardJobs:")
        For Each oForwardJob As cForwardJob In Me.m_loForwardJobs
            oResult.AppendLine(oForwardJob.ToString())
        Next
        oResult.AppendLine()
        oResult.AppendLine("ListenClients:")
        For Each oClientData As cDataConnection In Me.m_loDataConnections
            oResult.AppendLine(oClientData.ToString())
        Next

        Return oResult.ToString()
    End Function

    ''' <summary>
    ''' Returns the list object itself; Nothing means no whitelist is set.
    ''' </summary>
    Public ReadOnly Property WhiteList() As List(Of IPAddress)
        Get
            Return Me.m_loipaWhiteList
        End Get
    End Property

    ''' <summary>
    ''' Format is machine@dns(ip:port).
    ''' </summary>
    Public Function RemoteInfo() As String
        Return Me.RemoteMachineName & "@" & Me.TcpInfo.RemoteDnsName & "(" & Me.TcpInfo.RemoteIpa & ":" & Me.TcpInfo.RemotePort & ")"
    End Function

    ''' <summary>
    ''' Differs from the ToString marker: "|" with no TCP object, "§" when encrypted, empty when
    ''' unencrypted.
    ''' </summary>
    Public ReadOnly Property TcpStatusSymbol() As String
        Get
            Dim sResult As String

            If Me.Tcp Is Nothing Then
                sResult = "|"
            Else
                If Me.Tcp.IsEncrypted Then
                    sResult = "§"
                Else
                    sResult = ""
                End If
            End If

            Return sResult
        End Get
    End Property

    Public ReadOnly Property ClientUuid() As String
        Get
            Return Me.m_sClientUuid
        End Get
    End Property

    Public ReadOnly Property ClientName() As String
        Get
            Return Me.m_sClientName
        End Get
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            Return m_iIdx
        End Get
    End Property

    ''' <summary>
    ''' Subscribes to the connection's DNS results and its disposal, so the connection is unlisted
    ''' again when it goes away. The reply sends the connection's Index as datalinkid, so the client
    ''' can match later newnetinfos lines to the same connection, and the forward job's parameters
    ''' follow as tab-separated fields.
    ''' </summary>
    Public Sub AddDataConnection(oDataConnection As cDataConnection, oForwardJob As cForwardJob, sRemoteIP As String, sRemoteHost As String)
        AddHandler oDataConnection.evSrcNetDnsResultRemote, AddressOf Me.EventHandlerSrcNetDnsResultRemote
        AddHandler oDataConnection.evDisposed, AddressOf Me.EventHandlerDataConnectionDisposed
        Me.m_loDataConnections.Add(oDataConnection)

        ' Handlers are attached and the connection listed before the client is told, so a DNS
        ' result arriving right after still reaches this instance. When chbEnableSendingDnsInfos
        ' is not checked, the DNS name is sent as "[$$$]".
        Me.RcpRespond("incoming tcp connection",
                      vbTab & "datalinkid=" & oDataConnection.Index &
                      vbTab & "sourceipa=" & sRemoteIP &
                      vbTab & "sourcedns=" & If(frmConfig.chbEnableSendingDnsInfos.Checked, sRemoteHost, "[$$$]") &
                      vbTab & "servername=" & System.Environment.MachineName &
                      vbTab & "serveripa=" & oForwardJob.ServerIpa &
                      vbTab & oForwardJob.Params.RcpParams(vbTab))
    End Sub

    ''' <summary>
    ''' Only the three finished lookup states send a message; any other status is ignored. The
    ''' fields have the same layout as the "incoming tcp connection" message and carry the same
    ''' datalinkid, so the client updates that entry.
    ''' </summary>
    Private Sub EventHandlerSrcNetDnsResultRemote(oDataConnection As cDataConnection, oForwardJob As cForwardJob, hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)

        Select Case hostnamestatus
            Case ctlDnsHostName.GETHOSTNAMESTAT.PARSEDANDFINISHED,
                 ctlDnsHostName.GETHOSTNAMESTAT.RESOLVEDANDFINISHED,
                 ctlDnsHostName.GETHOSTNAMESTAT.RESOLVEDBYREVERSELOOKUPANDFINISHED

                Me.RcpRespond("newnetinfos",
                              vbTab & "datalinkid=" & oDataConnection.Index &
                              vbTab & "sourceipa=" & sIpa &
                              vbTab & "sourcedns=" & If(frmConfig.chbEnableSendingDnsInfos.Checked, sDnsName, "[$$$]") &
                              vbTab & "servername=" & System.Environment.MachineName &
                              vbTab & "serveripa=" & oForwardJob.ServerIpa &
                              vbTab & oForwardJob.Params.RcpParams(vbTab))

            Case Else
                ' do nothing

        End Select
    End Sub

    ''' <summary>
    ''' Detaches both handlers and drops the connection from the list, so this instance keeps no
    ''' reference to a disposed connection.
    ''' </summary>
    Private Sub EventHandlerDataConnectionDisposed(oDataConnection As cDataConnection, oRow As DataGridViewRow)
        RemoveHandler oDataConnection.evSrcNetDnsResultRemote, AddressOf Me.EventHandlerSrcNetDnsResultRemote
        RemoveHandler oDataConnection.evDisposed, AddressOf Me.EventHandlerDataConnectionDisposed
        Me.m_loDataConnections.Remove(oDataConnection)
    End Sub


    ''' <summary>
    ''' Splits the tab-separated key=value version text. An empty InstanceUuid or InstanceName falls
    ''' back to the remote machine name, so a client that sends neither is known by its machine name
    ''' for both. The handler adds this server's own entries to the reply list and then creates the
    ''' client table row.
    ''' </summary>
    Private Sub EventhandlerCheckVersion(ByRef sRemoteVersionInfo As String, ByRef losMyAdditionalVersionInfo As List(Of String))
        Dim oStringList As New cStringList(sRemoteVersionInfo, vbTab, "=")

        Me.m_sClientDevType = oStringList.GetValue("devtype", "")
        Me.m_sClientUuid = oStringList.GetValue("InstanceUuid", "")
        Me.m_sClientName = oStringList.GetValue("InstanceName", "")
        If Len(Me.m_sClientUuid) = 0 Then
            Me.m_sClientUuid = Me.RemoteMachineName
        End If
        If Len(Me.m_sClientName) = 0 Then
            Me.m_sClientName = Me.RemoteMachineName
        End If
        cObjectMgr.DisposeObj(oStringList)

        ' Appends the client's name, DNS name and IP, so a base name X becomes X.'name'@dns(ip) in
        ' the later log messages.
        Me.InstanceName = Me.InstanceName & ".'" & Me.m_sClientName & "'@" & Me.RemoteDnsName & "(" & Me.TcpInfo.RemoteIpa & ")"

        losMyAdditionalVersionInfo.Add("devtype=" & MY_DEVICETYPE)
        losMyAdditionalVersionInfo.Add("InstanceName=" & frmConfig.tbInstanceName.Text)
        losMyAdditionalVersionInfo.Add("expiration=" & AccLicAndUsrMgr.AccLicAndUsrMgr.LAUM_GetParamValue("expiration"))
        ' The client table row first exists here, so a client shows in the table only after a
        ' completed version exchange.
        Me.m_oRow = frmMain.ClientTable.Add(Me)

        MideVia_Msg(Me,
                  MideVia_MsgLevel_Info, Me.InstanceName, "Login from client accepted", "")
    End Sub

    Private Sub EventhandlerGetRcpTimeout(ByRef i64RcpTimeout As Long)
        ' The text box is read on each request, so an edited timeout applies to later queries.
        i64RcpTimeout = MideVia_String2Int64(frmMain.tbRcpTimeout.Text)
    End Sub

    Private Sub EventhandlerGetRcpPassword(ByRef sPwd As String, ByRef bEncrypted As Boolean)
        sPwd = frmMain.tbRcpPwd.Text
        ' The password from the main form is always returned with bEncrypted set to True.
        bEncrypted = True
    End Sub

    ''' <summary>
    ''' The line is parsed into key=value pairs once, and sCmd picks the branch. bProcessed starts
    ''' as True and becomes False only for commands not handled here. Exceptions are logged with the
    ''' endpoint, connection index and escaped line, and are not rethrown.
    ''' </summary>
    Private Sub EventhandlerRcpLineReceived(ByRef sLine As String, ByRef sCmd As String, ByRef sId As String, ByRef bProcessed As Boolean)
        Dim oStringList As New cStringList(sLine, vbTab, "=")

        bProcessed = True
        Try
            Select Case sCmd
                Case "whitelist"
                    ' parameters: whitelist
                    m_sWhiteListRaw = MideVia_DeEscaping(oStringList.GetValue("whitelist", ""))
                    m_sWhiteListIpa = ""

                    ' An empty whitelist sets the list to Nothing rather than to an empty list.
                    If Len(m_sWhiteListRaw) = 0 Then
                        Me.m_loipaWhiteList = Nothing
                        Me.RcpRespond("whitelist empty", sId & vbTab & "cmt=whitelist is empty, all IP adresses are allowed!")
                    Else
                        Me.m_loipaWhiteList = New List(Of IPAddress)
                        Dim asIpas() As String = m_sWhiteListRaw.Split(ControlChars.Lf)
                        Dim oSbIpas As New StringBuilder
                        Dim oSbInvalid As New StringBuilder
                        For Each sIpaEntry As String In asIpas
                            sIpaEntry = Trim(sIpaEntry)
                            If Len(sIpaEntry) <> 0 Then
                                Dim oIpa As IPAddress = Nothing
                                If IPAddress.TryParse(sIpaEntry, oIpa) Then
                                    Me.m_loipaWhiteList.Add(oIpa)

                                    If oSbIpas.Length <> 0 Then
                                        oSbIpas.Append(", ")
                                    End If
                                    ' The parsed address's own text is stored, which can differ in
                                    ' form from the raw entry.
                                    oSbIpas.Append(oIpa.ToString())
                                Else
                                    If oSbInvalid.Length <> 0 Then
                                        oSbInvalid.Append(", ")
                                    End If
                                    oSbInvalid.Append("'" & sIpaEntry & "'")

                                End If
                            End If
                        Next

                        m_sWhiteListIpa = oSbIpas.ToString()
                        If oSbInvalid.Length <> 0 Then
                            Me.RcpRespond("whitelist failed", sId & vbTab & "cmt=whitelist has invalid entries: " & MideVia_Escaping(oSbInvalid.ToString()))
                        Else
                            Me.RcpRespond("whitelist OK", sId & vbTab & "cmt=whitelist has " & Me.m_loipaWhiteList.Count & " valid entries!")
                        End If
                    End If

                Case "forwardjob"
                    ' parameters: action=..., InstanceUuid, "serverport", "destport", "destname", "destip", "servername" ...
                    Dim sAction As String = oStringList.GetValue("action", "")
                    Dim sClientUuid As String = oStringList.GetValue("InstanceUuid", "")
                    Dim oForwardJobParams As New cForwardJobParams(oStringList)
                    ' The log text is built before any action, so the success and failure messages
                    ' describe the request as it was received.
                    Dim sIpForwardJobParams As String = " from client '" & Me.m_sClientName & "'@" & Me.RemoteDnsName & "(" & Me.TcpInfo.RemoteIpa & "): forward TCP/IP from " & frmMain.comboIpAddress.Text & "@" & System.Environment.MachineName & ":" & oForwardJobParams.ToString()
                    ' Echoes the request parameters, so the client can match the reply to its
                    ' request.
                    Dim sResult As String = "action=" & sAction & vbTab &
                                            "clientuuid=" & sClientUuid & vbTab &
                                            "serveripa_local=" & frmMain.comboIpAddress.Text & vbTab &
                                            oForwardJobParams.RcpParams(vbTab)

                    Dim bSuccess As Boolean = False
                    Dim sCmt As String = ""

                    ' Both ports must be 1 to 65535 before start or stop is tried; a server port
                    ' of 0 or 70000 fails with only a comment.
                    If (oForwardJobParams.ServerPort < 1) OrElse (oForwardJobParams.ServerPort > 65535) Then
                        sCmt = "invalid server port " & oForwardJobParams.ServerPort
                    ElseIf (oForwardJobParams.DstPort < 1) OrElse (oForwardJobParams.DstPort > 65535) Then
                        sCmt = "invalid destination port " & oForwardJobParams.DstPort
                    Else
                        Select Case sAction
                            Case "start"
                                bSuccess = Me.StartForwardJob(frmMain.comboIpAddress.Text, oForwardJobParams, sCmt)
                            Case "stop"
                                bSuccess = Me.StopForwardJob(oForwardJobParams, sCmt)
                            Case Else
                                sCmt = "unknown action '" & sAction & "'"
                        End Select
                    End If
                    ' A comment is added only when there is text; a successful start gives
                    ' "Forwardjob is active".
                    If Len(sCmt) <> 0 Then
                        sResult = sResult & vbTab & "cmt=" & sCmt
                    End If
                    Dim sResultToken As String
                    If bSuccess Then
                        sResultToken = "OK"
                        MideVia_Msg(Me,
                                  MideVia_MsgLevel_Info, Me.InstanceName, "Forward job " & If(sAction = "stop", "stopp", sAction) & "ed" & sIpForwardJobParams, "")
                    Else
                        sResultToken = "failed"
                        MideVia_Msg(Me,
                                  MideVia_MsgLevel_Error, Me.InstanceName, "Failed to " & sAction & " forward job" & sIpForwardJobParams & " cause " & sCmt, "")
                    End If
                    ' Reply layout: request id, result=OK or failed, then the echoed fields and
                    ' any comment.
                    Me.RcpRespond("forwardjob", sId & vbTab & "result=" & sResultToken & vbTab & sResult)

                Case "newnetinfos"
                    ' Bei Aktivierung von EnableSendingDnsInfos in SelbeRel werden Dns Daten tlw. vom Tcp Server gesendet.
                    Dim oDataConnectionParams As New cDataConnectionParams(oStringList)

                    ' The parameters go straight to the main form's data connection table; no
                    ' reply is sent.
                    frmMain.DataConnectionTable.AnnounceNewDataConnectionParams(oDataConnectionParams)

                Case "networkerror"
                    ' parameters: "sourceipa", "servername", "serveripa", "serverport", "destport", "destname", "destip" and
                    '             "networkerror", "usercentraldatalinkid"
                    Dim oDataConnectionParams As New cDataConnectionParams(oStringList)
                    ' Both objects are built from the same parsed line, one for the connection
                    ' fields and one for the error fields.
                    Dim oNetWorkError As New cNetworkError(oStringList)

                    frmMain.DataConnectionTable.AnnounceNetworkError(oDataConnectionParams, oNetWorkError)

                Case "remotelogentry"
                    ' Client sends a log message
                    Dim sMsg As String = oStringList.GetValue("logmsg", "")
                    Dim sMsgTyp As String = oStringList.GetValue("logtyp", "")

                    ' The message and its type are both needed; if either is missing, the entry is
                    ' dropped without a reply.
                    If (Len(sMsg) <> 0) AndAlso (Len(sMsgTyp) <> 0) Then
                        Dim iMsgTyp As Integer = MideVia_String2Int32(sMsgTyp)
                        LogMgr.LogMsg(Me, "Remote log message from client '" & Me.m_sClientName & "'@" & Me.RemoteDnsName & "(" & Me.TcpInfo.RemoteIpa & "): " & sMsg, iMsgTyp)
                    End If

                Case Else
                    bProcessed = False
            End Select
        Catch ex As Exception
            ' The connection index is added only when a TCP object exists.
            Dim sConnIndex As String = If(Me.Tcp Is Nothing, "", "Connection index: " & Me.Tcp.index & vbCr)
            MideVia_Msg(Me,
                      MideVia_MsgLevel_ProgError, Me.InstanceName, ex.ToString(), "?", Nothing, "Remote endpoint: " & Me.RemoteRcpEndpointDescription & vbCr & sConnIndex & "Received RCP line: " & MideVia_Escaping(sLine))
        End Try
        ' Runs after the Try block, so the string list is disposed also after a caught exception.
        cObjectMgr.DisposeObj(oStringList)
    End Sub

    Private Sub EventhandlerRcpLogout()
        ' Kept as the dispose reason, because the disconnect handler fills the reason only while
        ' it is Nothing.
        Me.m_sDisposeReason = "Logout received from Client from client '" & Me.m_sClientName & "'@" & Me.RemoteDnsName & "(" & Me.TcpInfo.RemoteIpa & ")"
        MideVia_Msg(Me,
                  MideVia_MsgLevel_Info, Me.InstanceName, Me.m_sDisposeReason, "")
        ' Uses the index captured in the constructor to overwrite this instance's own "Idle"
        ' entry.
        Me.p_losStatus(Me.m_iMyStatusIdx) = "logout"
    End Sub

    Private Sub EventhandlerRcpError(ByRef sModule As String, ByRef sMsg As String)
        ' Replaces any earlier reason, including one set by a logout.
        Me.m_sDisposeReason = sModule & " has detected RCP error '" & sMsg & "'"
        MideVia_Msg(Me,
                  MideVia_MsgLevel_Error, Me.InstanceName, Me.m_sDisposeReason, "")
    End Sub

    ''' <summary>
    ''' Falls back to the disconnect's own reason only when none is recorded, then disposes, which
    ''' raises evDisposed with that reason.
    ''' </summary>
    Private Sub EventhandlerRcpDisconnect(eReason As DISCONNECTREASON, ByRef sReason As String)
        If Me.m_sDisposeReason Is Nothing Then
            Me.m_sDisposeReason = sReason
        End If
        MideVia_Msg(Me,
                  MideVia_MsgLevel_Info, Me.InstanceName, "TCP/IP connection was disconneted cause " & Me.m_sDisposeReason, "")

        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Returns True when the job runs for this connection, including when an equal job was already
    ''' running for it. A port that is reserved, matches the client listen port, is held by another
    ''' job, or cannot be listened on gives False with the cause in sCmt.
    ''' </summary>
    Private Function StartForwardJob(sServerIpa As String, oForwardJobParams As cForwardJobParams, ByRef sCmt As String) As Boolean
        Dim bSuccess As Boolean

        ' The checks run in order: reserved port, the client listen port, a job already on the
        ' port in the shared table, and finally the listen attempt.
        If frmConfig.IsPortReserved(CUInt(oForwardJobParams.ServerPort)) Then
            sCmt = "port " & oForwardJobParams.ServerPort & " is reserved by BelriTec-Server " & frmConfig.tbInstanceName.Text & " on " & System.Environment.MachineName
            bSuccess = False
        ElseIf oForwardJobParams.ServerPort = MideVia_String2Int32(frmMain.tbClientListenPort.Text) Then
            sCmt = "port " & oForwardJobParams.ServerPort & " is already in use as InterconnectListenPort on BelriTec-Server " & frmConfig.tbInstanceName.Text & " on " & System.Environment.MachineName
            bSuccess = False
        Else
            ' The forward job table is shared by all client connections, so a job started by
            ' another client blocks the same port here.
            Dim oForwardJob As cForwardJob = frmMain.ForwardJobTable.GetForwardJobByTcpPort(oForwardJobParams.ServerPort)
            If Not (oForwardJob Is Nothing) Then
                If oForwardJobParams.IsEqual(oForwardJob.Params) Then
                    sCmt = "Forwardjob is already active"
                    If oForwardJob.RcpSvrCtrl Is Me Then
                        bSuccess = True
                    Else
                        sCmt = sCmt & ", but not for this client connection"
                        bSuccess = False
                    End If
                Else
                    sCmt = "Port " & oForwardJobParams.ServerPort & " is already in use as ListenPort on BelriTec-Server " & frmConfig.tbInstanceName.Text & " on " & System.Environment.MachineName & " for forwardjob " & oForwardJob.ToString()
                    bSuccess = False
                End If
            Else
                ' Listens on the server port at the IP address chosen in the main form; Nothing
                ' means the listen failed.
                Dim oTcpRcp As ctlTcpRcp = TcpMgr.Listen(CStr(oForwardJobParams.ServerPort), frmMain.comboIpAddress.Text, True, 0L)
                If oTcpRcp Is Nothing Then
                    sCmt = "Listen on port " & oForwardJobParams.ServerPort & " failed on BelriTec-Server " & frmConfig.tbInstanceName.Text & " on " & System.Environment.MachineName
                    bSuccess = False
                Else
                    ' The job goes into both the shared table and this instance's list, so
                    ' disposing this instance also disposes the job.
                    oForwardJob = frmMain.ForwardJobTable.AddForwardJob(Me, sServerIpa, oForwardJobParams, oTcpRcp)
                    Me.m_loForwardJobs.Add(oForwardJob)

                    sCmt = "Forwardjob is active"
                    bSuccess = True
                End If
            End If
        End If

        Return bSuccess
    End Function

    ''' <summary>
    ''' Matches jobs by parameter equality, and only among this instance's own jobs, so one client
    ''' cannot stop another client's job. With no match the result is still True, and with the empty
    ''' comment the caller passes in, the reply says the job is not active.
    ''' </summary>
    Private Function StopForwardJob(oForwardJobParams As cForwardJobParams, ByRef sCmt As String) As Boolean
        For Each oForwardJob As cForwardJob In Me.m_loForwardJobs
            If oForwardJob.Params.IsEqual(oForwardJobParams) Then
                ' Read before the job is disposed, so the message reports the connections that
                ' were open at the time it was stopped.
                Dim iDataConnectionCount As Integer = oForwardJob.DataConnectionCount

                ' The function returns right after this Remove, so the enumeration does not go on
                ' over the changed list.
                Me.m_loForwardJobs.Remove(oForwardJob)
                oForwardJob.Dispose()

                sCmt = "Forwardjob stopped when " & iDataConnectionCount & " data connections were active"
                Return True
            End If
        Next
        If Len(sCmt) <> 0 Then
            ' Meldung immer dann ausgeben, wenn sCmt einen Wert hat! 
            Return True
        Else
            sCmt = "Forwardjob not active on server"
            Return True
        End If
    End Function

End Class
