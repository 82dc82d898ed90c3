''' <summary>
''' Client side of a data link: once the TCP connection is up, it sends a one-line handshake with
''' the link id and protocol name, optionally carrying a random AES key, then waits for the server's
''' "connect OK, target=host:port" line. Incoming bytes pass through the handshake parser until that
''' line is found; after that each packet is forwarded unchanged as evDataReceivedFromServer.
''' Connect must be called first, because it stores the link id and encryption choice that the
''' connected handler reads. Base-class TCP events are re-raised with this object as sender, and a
''' close records its info in the shared status list and then disposes the object.
''' </summary>
Public Class cRcpClntData
    Inherits TelveRen.cRcpBase

#Region "member"
    ''' <summary>
    ''' Shared by all instances: each constructor increments it and takes the new value as its
    ''' index, so the first client gets 1.
    ''' </summary>
    Public Shared sh_iCnt As Integer = 0
    'Protokollstufe: First client, then server:

    ' [TCP-Client]
    'Create TcpClient
    'send: "connect TcpDataTransmitterClient[1] to REMOTE_TCP_DATA acryt=<key>[\r\n]"
    'wait for: "connect OK, target=127.0.0.1:58685[\r\n]"
    'connection established
    'send: "0000, first data from Client"[\r\n]

    ' [TCP-Server]
    'receive   '"connect TcpDataTransmitterClient[1] to REMOTE_TCP_DATA acryt=<key>[\r\n]"
    'send: "connect OK, target=127.0.0.1:58685[\r\n]"
    'send: "0000, first data from Server"[\r\n]
#End Region

#Region "event"
    Public Event evAesDecoderStatus(ByVal oSender As cRcpClntData, ByVal iTcpIdx As Integer, ByVal iAesPacketsDecoded As Integer, ByVal iAesBytesDecoded As Integer, ByVal iAesBytesWaiting As Integer, ByVal iAesNextPacketLength As Integer)
    Public Event evTargetParamsReceived(ByVal oSender As cRcpClntData, ByVal sTargetHostName As String, ByVal sTargetPort As String)
    Public Event evDataReceivedFromServer(ByVal oSender As cRcpClntData, ByVal abyData() As Byte)
    Public Event evDataSentToServer(ByVal oSender As cRcpClntData, ByVal abySentToServer() As Byte)
    Public Shadows Event evNetworkError(ByVal Sender As cRcpClntData, ByVal oNetworkError As TelveRen.cNetworkError)
    Public Event evDisposing(ByVal oSender As cRcpClntData)
#End Region

    ''' <summary>
    ''' The data link speaks REMOTE_TCP_DATA, the protocol the server's data module claims a connection for.
    ''' </summary>
    Public Sub New()
        MyBase.New("TcpDataTransmitterClient", "REMOTE_TCP_DATA", True)
        sh_iCnt += 1
        m_iIdx = sh_iCnt
        ' The slot is the list count before Add, so it points at the entry added next; the close
        ' handler later overwrites that same entry.
        m_iMyStatusIdx = p_losStatus.Count
        p_losStatus.Add("New")
    End Sub

    ''' <summary>
    ''' Raises evDisposing before TcpDisconnect, so handlers run before this handler tears down the
    ''' connection.
    ''' </summary>
    Private Sub Me_evDispose() Handles Me.evDispose
        RaiseEvent evDisposing(Me)
        TcpDisconnect()
    End Sub

    Public Overrides Function ToString() As String
        Return InstanceName & "@" & System.Environment.MachineName & "(" & TcpInfo.LocalIpa & ")"
    End Function

    Public ReadOnly Property TcpIndex() As String
        Get
            Return If(Tcp Is Nothing, "", Tcp.index)
        End Get
    End Property

    ''' <summary>
    ''' Returns False without touching the socket when already disposed or not connected; otherwise
    ''' returns whatever TcpDisconnect reports.
    ''' </summary>
    Public Function Disconnect() As Boolean
        If IsDisposed() Then
            Return False
        ElseIf IsTcpConnected() Then
            Return TcpDisconnect()
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Display marker: "|" when no TCP object exists, "&lt;§-" for an encrypted link, "&lt;--"
    ''' otherwise.
    ''' </summary>
    Public ReadOnly Property ClientServerConnectionToken() As String
        Get
            If Tcp Is Nothing Then Return "|"
            Return If(Tcp.IsEncrypted, "<§-", "<--")
        End Get
    End Property

    Public ReadOnly Property LocalIpa() As String
        Get
            Return If(Tcp Is Nothing, "", Tcp.LocalIP)
        End Get
    End Property

    Public ReadOnly Property LocalPort() As Integer
        Get
            Return If(Tcp Is Nothing, 0, Tcp.LocalPort)
        End Get
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            Return m_iIdx
        End Get
    End Property

    Private m_iIdx As Integer
    Private ReadOnly m_iMyStatusIdx As Integer
    Private m_i64DataLinkId As Long
    Private m_bEncrypt As Boolean

    Private m_i64BytesSent As Long
    Public ReadOnly Property BytesSent() As String
        Get
            Return m_i64BytesSent
        End Get
    End Property

    Private m_i64BytesSentX As Long

    Private m_sCloseInfo As String
    Public ReadOnly Property ClosedInfo() As String
        Get
            Return m_sCloseInfo
        End Get
    End Property

    ''' <summary>
    ''' Only stores the link id and encryption flag; the handshake that uses them is built later in
    ''' the connected handler. sIpa and sPort are passed ByRef on to TcpConnect.
    ''' </summary>
    Public Function Connect(ByRef sIpa As String, ByRef sPort As String, ByVal i64DataLinkId As Long, Optional ByVal bEncrypt As Boolean = False) As Boolean
        m_i64DataLinkId = i64DataLinkId
        m_bEncrypt = bEncrypt
        Return TcpConnect(sIpa, sPort, Nothing, True)
    End Function

    ''' <summary>
    ''' Bytes are counted and evDataSentToServer is raised only when TcpSend reports success.
    ''' </summary>
    Public Function Send(ByVal data() As Byte)
        If TcpSend(data) Then
            m_i64BytesSent += data.Length
            RaiseEvent evDataSentToServer(Me, data)
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub cRcpClntData_evTcpConnected() Handles Me.evTcpConnected
        'Protokoll-Daten versenden:
        InstanceName = "RcpClntData[" & m_iIdx & "].TCP[" & Tcp.index & "]"

        ' With link id 7 the line starts "connect TcpDataTransmitterClient[7] to " followed by
        ' p_sRcpName, the protocol name held by the base class.
        Dim sHandshake As String = "connect TcpDataTransmitterClient[" & m_i64DataLinkId & "] to " & p_sRcpName

        ' Stays empty when encryption is off, so nothing is appended to the handshake.
        Dim abyAesKey(-1) As Byte
        If m_bEncrypt Then
            ' An upper bound of 32 gives 33 random bytes, which go into the handshake as Base64.
            ReDim abyAesKey(32)
            Using RNG As New System.Security.Cryptography.RNGCryptoServiceProvider()
                RNG.GetBytes(abyAesKey)
            End Using
            sHandshake &= " acryt=" & Convert.ToBase64String(abyAesKey)
        End If

        If TcpSend(sHandshake & ControlChars.CrLf) Then
            'RCP-Data gesendet
            If m_bEncrypt Then
                ' The key sent in plain text is copied and transformed by Encode; only when Encode
                ' succeeds is the result passed to ActivateAes, so a failed Encode leaves incoming
                ' data undecrypted.
                Dim oSec As New MellaVik.cSEC("<SEC_KEY_PLACEHOLDER>")
                Dim abyKey() As Byte = abyAesKey.ToArray
                If oSec.Encode(abyKey) Then
                    Tcp.ActivateAes(abyKey) 'empfangene Daten vom Server werden nach der Protokoll-Anmeldung mit AES verschlüsselt
                End If
            End If
        Else
            'Protokoll-Daten konnten nicht gesendet werden:
            Call ErrorHandler(Me.GetType().ToString, "Absenden der Protokoll-Anmeldung ist fehlgeschlagen!")
        End If
    End Sub

    Private Sub cRcpClntData_evTcpAesDecoderStatus(ByVal iTcpIdx As Integer, ByVal iAesPacketsDecoded As Integer, ByVal iAesBytesDecoded As Integer, ByVal iAesBytesWaiting As Integer, ByVal iAesNextPacketLength As Integer) Handles Me.evTcpAesDecoderStatus
        RaiseEvent evAesDecoderStatus(Me, iTcpIdx, iAesPacketsDecoded, iAesBytesDecoded, iAesBytesWaiting, iAesNextPacketLength)
    End Sub

    Private Sub cRcpClntData_evTcpIncomingBytes(ByRef abyData() As Byte, ByRef bThisIsForMe As Boolean) Handles Me.evTcpIncomingBytes
        'Daten empfangen:
        If abyData.Length = 0 Then
            'Verbindung wurde geschlossen (0 byte Lesedaten)
            'muss durch SendCheck überwacht werden können
            Call MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.eLowError, InstanceName, "0 byte packet received from " & RemoteRcpEndpointDescription, "", Nothing, "", "", MellaVik.MellaVik.MSG_ACCEPTSTAT.eRedOkButton, True, True)
            ' An empty read means the peer closed, so nothing is parsed.
            Exit Sub
        End If

        ' Static locals keep the handshake state between calls: False until the OK line has been
        ' parsed, and from then on every packet goes straight to evDataReceivedFromServer.
        Static bIsDataTransmitter As Boolean = False
        Static abyReplyStart As Byte() = {}
        If Not bIsDataTransmitter Then
            ' Bytes without CrLf yet wait in abyReplyStart, so a reply split across packets is read whole.
            abyData = abyReplyStart.Concat(abyData).ToArray
            Dim sRcv As String = System.Text.Encoding.Default.GetString(abyData)
            ' InStr is 1-based, so iPos - 1 is the length of the line without CrLf.
            Dim iPos As Integer = InStr(sRcv, ControlChars.CrLf)
            ' The whole buffer is kept until a CrLf arrives; once one is present the buffer is
            ' cleared, even if the line is not the OK reply.
            abyReplyStart = If(iPos = 0, abyData, {})
            If iPos > 0 AndAlso sRcv.StartsWith("connect OK, target=") Then
                sRcv = sRcv.Substring(0, iPos - 1)
                Dim asTarget() As String = Split(sRcv.Substring("connect OK, target=".Length), ":")
                ' Only exactly "host:port" is accepted. Any other shape leaves the flag False, so
                ' the next packets are still checked for the reply.
                If asTarget.Length = 2 Then
                    'Parameter des Zielrechners
                    RaiseEvent evTargetParamsReceived(Me, asTarget(0), asTarget(1))

                    bIsDataTransmitter = True

                    'remove protocol handshake data
                    Dim abyOK() As Byte = System.Text.Encoding.Default.GetBytes(sRcv & ControlChars.CrLf)
                    ' Continuing the example, the packet is 35 bytes and abyOK is 32, so iLen is 3
                    ' and "abc" is forwarded as the first payload. An iLen of 0 means the packet
                    ' held only the reply.
                    Dim iLen As Integer = abyData.Length - abyOK.Length

                    If iLen > 0 Then
                        'data without Protokoll-Header reveived
                        Dim abyNewData(0 To iLen - 1) As Byte
                        Array.ConstrainedCopy(abyData, abyOK.Length, abyNewData, 0, iLen)
                        RaiseEvent evDataReceivedFromServer(Me, abyNewData)
                    End If
                End If
            End If

        Else
            RaiseEvent evDataReceivedFromServer(Me, abyData)
        End If
    End Sub

    Private Sub cRcpClntData_evTcpSent(iCnt As Integer) Handles Me.evTcpSent
        TcpDisableLogging()
        ' Logging is turned off on every send confirmation. m_i64BytesSentX grows by iCnt only
        ' after Send has counted bytes, because a nonzero Long converts to True.
        If m_i64BytesSent Then m_i64BytesSentX += iCnt
    End Sub

    Private Sub cRcpClntData_evNetworkError(ByVal Sender As Object, ByVal oNetworkError As TelveRen.cNetworkError) Handles MyBase.evNetworkError
        ' Marks the error as handled by this instance, then re-raises it through the shadowing
        ' event with the typed sender.
        oNetworkError.ThisErrorWasHandledBy(Me)
        RaiseEvent evNetworkError(Me, oNetworkError)
    End Sub

    Private Sub cRcpClntData_evTcpClosed() Handles Me.evTcpClosed
        ' The close info is read before Dispose, so it stays available through ClosedInfo and in
        ' this client's status slot.
        m_sCloseInfo = Tcp.CloseInfo
        p_losStatus(m_iMyStatusIdx) = "closed " & m_sCloseInfo
        Dispose()
    End Sub

#Region "Errorhandling"
    Private Sub ErrorHandler(ByVal sModule As String, ByVal sMsg As String)
        ' A non-empty module name gets ": " appended before it is joined with the message.
        If Len(sModule) Then sModule &= ": "

        'errorlogging:
        MellaVik.MellaVik.LogMgr.LogMsg(Me, InstanceName & " with protocol " & p_sRcpName & " connected to " & RemoteRcpEndpointDescription & " receives TcpError: Status=" & GetStatus(-1) & ", Msg=" & sModule & sMsg, MellaVik.MellaVik.LOGLEVEL.ERR03)

        ' The same text goes both to the log, at level ERR03 with status and remote endpoint, and
        ' to the user message call below.
        Call MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.eLowError, "Protokoll-Modul " & p_sLocalRcpEndpoint, sModule & sMsg, "", Nothing, "", "RcpErrREMOTE_TCP_RCP", MellaVik.MellaVik.MSG_ACCEPTSTAT.eRedOkButton, True, True)
    End Sub
#End Region
End Class
