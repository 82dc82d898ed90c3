Imports System.Text
Imports System.Security.Cryptography
Imports MellaVik
Imports MellaVik.MellaVik
Imports TelveRen


Namespace BelriTecTcp_Client
''' <summary>
''' Wraps a TCP link for one client data channel: Connect stores a link id and an encrypt flag, and
''' once the TCP connection is up the connected handler sends a one-line login, with a fresh random
''' key when encryption is wanted, and turns on AES. Incoming bytes are held until the server's
''' "connect OK, target=host:port" reply line is complete. After that reply, evTargetParamsReceived
''' is raised and every later byte goes out through evDataReceivedFromServer. Send counts bytes and
''' raises evDataSentToServer. On close, the close info is recorded and the object disposes itself,
''' which disconnects the link.
''' </summary>
Public Class cRcpClntData
    Inherits TelveRen.cRcpBase

    'Protokoll-Events ---------------------------------------------------------------------------------------------------
    Public Event evAesDecoderStatus(Sender As Object, iTcpIdx As Integer, iAesPacketsDecoded As Integer, iAesBytesDecoded As Integer, _
                                    iAesBytesWaiting As Integer, iAesNextPacketLength As Integer)

    Public Event evDisposing(Sender As Object)

    'Event, wenn Client das Protokoll aktivieren möchte ----------------------------------------------------------------
    Public Event evTargetParamsReceived(Sender As Object, sTargetHostName As String, sTargetPort As String)

    'Event, wenn Daten vom Remote-Server empfangen wurden --------------------------------------------------------------
    Public Event evDataReceivedFromServer(Sender As Object, abyData As Byte())
    Public Event evDataSentToServer(Sender As Object, abyData As Byte())

    'Event, wenn technischer Verbindungsfehler festgestellt wurde -----------------------------------------------------------------
    Public Shadows Event evNetworkError(Sender As Object, oNetworkError As cNetworkError)

    ''' <summary>
    ''' evDisposing is raised before TcpDisconnect, so listeners still see the link in its last
    ''' state.
    ''' </summary>
    Private Sub Me_evDispose() Handles Me.evDispose
        RaiseEvent evDisposing(Me)
        TcpDisconnect()
    End Sub

    Public Overrides Function ToString() As String
        ' Gives a label such as Name@Machine(local IP) for logs and lists.
        Return Me.InstanceName & "@" & Environment.MachineName & "(" & Me.TcpInfo.LocalIpa & ")"
    End Function

    Public ReadOnly Property TcpIndex As String
        Get
            ' Returns an empty string, not zero, while no TCP link exists.
            Return If(Tcp Is Nothing, "", CStr(Tcp.index))
        End Get
    End Property

    ''' <summary>
    ''' Returns False when disposed or not connected; otherwise returns the result of TcpDisconnect.
    ''' </summary>
    Public Function Disconnect() As Boolean
        If IsDisposed() Then
            Return False
        End If
        If IsTcpConnected() Then Return TcpDisconnect()
        Return False
    End Function


    ''' <summary>
    ''' Returns a short marker for display: "|" when there is no link, "&lt;--" for a plain link and
    ''' "&lt;§-" when the link is encrypted.
    ''' </summary>
    Public ReadOnly Property ClientServerConnectionToken As String 'RÜCKWÄRTS-KOMPATIBILITÄT
        Get
            If Tcp Is Nothing Then Return "|"
            If Not Tcp.IsEncrypted Then
                Return "<--"
            Else
                Return "<§-"
            End If
        End Get
    End Property

    Public ReadOnly Property LocalIpa As String 'RÜCKWÄRTS-KOMPATIBILITÄT
        Get
            If Tcp IsNot Nothing Then
                Return Me.Tcp.LocalIP()
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property LocalPort As Integer 'RÜCKWÄRTS-KOMPATIBILITÄT
        Get
            If Tcp IsNot Nothing Then
                Return Me.Tcp.LocalPort()
            Else
                Return 0
            End If
        End Get
    End Property
    Private m_iIdx As Integer
    Public ReadOnly Property Index As Integer
        Get
            Return m_iIdx
        End Get
    End Property

    Private Shared sh_iCnt As Integer = 0
    Private m_i64BytesSent As Long
    ''' <summary>
    ''' Returns, as text, the running total that Send adds to after each successful send.
    ''' </summary>
    Public ReadOnly Property BytesSent As String
        Get
            Return CStr(Me.m_i64BytesSent)
        End Get
    End Property

    Private m_sCloseInfo As String
    Public ReadOnly Property ClosedInfo As String
        Get
            Return m_sCloseInfo
        End Get
    End Property

    Private m_i64DataLinkId As Long
    Private m_bEncrypt As Boolean
    ''' <summary>
    ''' The link id and the flag must be stored before TcpConnect, because the connected handler
    ''' reads both to build the login line.
    ''' </summary>
    Public Function Connect(ByRef sIpa As String, ByRef sPort As String, i64DataLinkId As Long, Optional bEncrypt As Boolean = False) As Boolean
        Me.m_i64DataLinkId = i64DataLinkId
        Me.m_bEncrypt = bEncrypt
        Return Me.TcpConnect(sIpa, sPort, Nothing, True)
    End Function

    ''' <summary>
    ''' The byte count and evDataSentToServer are only updated on success; the Boolean result comes
    ''' back boxed as Object.
    ''' </summary>
    Public Shadows Function Send(data As Byte()) As Object
        If TcpSend(data) Then
            Me.m_i64BytesSent += data.Length
            RaiseEvent evDataSentToServer(Me, data)
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub cRcpClntData_evTcpConnected() Handles Me.evTcpConnected

        'RASTER EREIGNIS-HANDLER --------------------------------- MODULSPEZIFISCHER EHDLR ---

        InstanceName = "RcpClntData[" & Me.m_iIdx & "].TCP[" & Me.Tcp.index & "]"
        ' Builds the login line from the link id stored by Connect and the protocol name.
        Dim sLogin As String = "connect TcpDataTransmitterClient[" & m_i64DataLinkId & "] to " & Me.p_sRcpName

        Dim abyAesKey(-1) As Byte
        If m_bEncrypt Then
            ' Fills the key buffer with cryptographic random bytes; the Base64 text of this raw
            ' key is appended to the login line.
            ReDim abyAesKey(32)
            Using rng As RNGCryptoServiceProvider = New RNGCryptoServiceProvider
                rng.GetBytes(abyAesKey)
            End Using

            sLogin = sLogin & " acryt=" & Convert.ToBase64String(abyAesKey)
        End If

        ' The login line, key included, goes out before AES is activated, so the server gets it
        ' over the link as it was before encryption.
        If TcpSend(sLogin & vbNewLine) Then


            If Me.m_bEncrypt Then
                Using sec As New cSEC("<SEC_KEY_PLACEHOLDER>")
                    ' ToArray copies the key, so Encode works on the copy and the raw key sent in
                    ' the login stays untouched.
                    Dim abyKey = abyAesKey.ToArray()
                    ' AES is only activated when encoding succeeds; otherwise the link stays
                    ' unencrypted with no error raised.
                    If sec.Encode(abyKey) Then
                        Tcp.ActivateAes(abyKey)
                    End If
                End Using
            End If

        Else
            ' A failed login send is logged and reported, and the handler stops without touching
            ' encryption.
            ErrorHandler(Me.GetType.ToString, "Absenden der Protokoll-Anmeldung ist fehlgeschlagen!") : Return
        End If

        'RASTER ENDE --------------------------------------- EREIGNIS-HANDLER ---

    End Sub

    Private Sub cRcpClntData_evTcpAesDecoderStatus(iTcpIdx As Integer, iAesPacketsDecoded As Integer, iAesBytesDecoded As Integer, iAesBytesWaiting As Integer, iAesNextPacketLength As Integer) Handles Me.evTcpAesDecoderStatus
        ' Forwards the link's decoder counters with this object as sender.
        RaiseEvent evAesDecoderStatus(Me, iTcpIdx, iAesPacketsDecoded, iAesBytesDecoded, iAesBytesWaiting, iAesNextPacketLength)
    End Sub


    Private Sub cRcpClntData_evTcpIncomingBytes(ByRef abyData() As Byte, ByRef bThisIsForMe As Boolean) Handles Me.evTcpIncomingBytes

        'RASTER EREIGNIS-HANDLER -------------------------------- MODULSPEZIFISCHER EHDLR ---

        If abyData.Length = 0 Then
            ' An empty packet is only reported as a system message, and the handshake state is not
            ' changed.
            MideVia_Msg(Me, MSGLEVEL.MSGLEV_3_SYSTEM, Me.InstanceName, "0 byte packet received from " & Me.RemoteRcpEndpointDescription, "", Nothing, "", "", MSG_ACCEPTSTAT.MSGACCEPT_AUTO, True, True)
            Exit Sub
        End If


        ' Static locals in an instance method belong to each instance, so each client keeps its
        ' own handshake state and pending bytes.
        Static bConnected As Boolean = False
        Static abyReplyStart As Byte() = {}
        If Not bConnected Then
            'bytes without line end wait for the next packet, so a reply split across packets is read whole
            abyData = abyReplyStart.Concat(abyData).ToArray()
            Dim s As String = Encoding.Default.GetString(abyData)
            Dim i As Integer = InStr(s, Chr(13) & Chr(10))
            ' The whole buffer is kept while no CRLF has arrived; once a line end is found the
            ' buffer is cleared, so a complete line that is not the expected reply is dropped and
            ' the handshake stays open.
            abyReplyStart = If(i = 0, abyData, {})
            If i > 0 AndAlso s.StartsWith("connect OK, target=") Then
                ' InStr is 1-based, so i-1 is the 0-based index of CR. For "connect OK,
                ' target=host:80" + CRLF + "XY", i is 27, s becomes the 26-character line and
                ' parts is {"host","80"}.
                s = s.Substring(0, i - 1)
                ' A target without exactly one colon gives a parts count other than 2 and is
                ' ignored.
                Dim parts = Split(s.Substring("connect OK, target=".Length), ":")
                If parts.Length = 2 Then
                    RaiseEvent evTargetParamsReceived(Me, parts(0), parts(1))

                    bConnected = True

                    Dim abyOK As Byte() = Encoding.Default.GetBytes(s & vbNewLine)
                    ' Bytes after the reply line are application data. In the example, 30 bytes
                    ' minus the 28-byte line with CRLF leaves 2 bytes, "XY", which are raised
                    ' right away.
                    Dim iDataLen As Integer = abyData.Length - abyOK.Length
                    If iDataLen > 0 Then
                        Dim abyNewData(0 To iDataLen - 1) As Byte
                        Array.ConstrainedCopy(abyData, abyOK.Length, abyNewData, 0, iDataLen)
                        RaiseEvent evDataReceivedFromServer(Me, abyNewData)
                    End If
                End If
            End If
        Else
            ' After the handshake, each packet is passed on unchanged.
            RaiseEvent evDataReceivedFromServer(Me, abyData)
        End If
        'RASTER ENDE -------------------------------- EREIGNIS-HANDLER ---

    End Sub
    Private m_i64BytesSentX As Long

    Private Sub cRcpClntData_evTcpSent(iCnt As Integer) Handles MyBase.evTcpSent
        '######################################################################################################################
        '#   Module: cRcpClntData                                                                   ANGELEGT:   31.10.2023    #
        '#                                                                                          GEÄNDERT
        '#                                                                                                     31.10.2023    #
        '######################################################################################################################
        'RASTER EREIGNIS-HANDLER -------------------------------- MODULSPEZIFISCHER EHDLR ---


        '***** redirect oder unregister müssen logging deaktivieren
        '***** wenn redirect nicht benötigt wird:
        TcpDisableLogging()

        ' The Long is tested as a Boolean, so iCnt is only added once Send has recorded a nonzero
        ' total.
        If m_i64BytesSent Then
            Me.m_i64BytesSentX += iCnt
        End If
        'RASTER ENDE -------------------------------- EREIGNIS-HANDLER ---

    End Sub

    Private Sub cRcpClntData_evNetworkError(Sender As Object, oNetworkError As cNetworkError) Handles MyBase.evNetworkError

        'RASTER Me-EREIGNIS-HANDLER ----------------------------- MODULSPEZIFISCHER EHDLR ---
        oNetworkError.ThisErrorWasHandledBy(Me)
        ' The error is marked as handled here, then raised again with this object as sender
        ' through the shadowing event.
        RaiseEvent evNetworkError(Me, oNetworkError)
        'RASTER ENDE --------------------------------------- EREIGNIS-HANDLER ---
    End Sub

    Private Sub cRcpClntData_evTcpClosed() Handles Me.evTcpClosed
        ' The close info is read from Tcp before Dispose, while the link object is still
        ' available.
        m_sCloseInfo = Tcp.CloseInfo
        p_losStatus(m_iMyStatusIdx) = "closed " & m_sCloseInfo
        Dispose()
    End Sub

    Private Sub ErrorHandler(sModule As String, sMsg As String)
        ' A nonzero length adds ": " so the module name and message read as one text.
        If Len(sModule) Then sModule = sModule & ": "
        LogMgr.LogMsg(Me, Me.InstanceName & " with protocol " & Me.p_sRcpName & " connected to " & Me.RemoteRcpEndpointDescription & " receives TcpError: Status=" & GetStatus(-1) & ", Msg=" & sModule & sMsg, LOGLEVEL.ERR03)
        MideVia_Msg(Me, MSGLEVEL.MSGLEV_3_SYSTEM, "Protokoll-Modul " & p_sLocalRcpEndpoint, sModule & sMsg, "", Nothing, "", "RcpErrREMOTE_TCP_RCP", MSG_ACCEPTSTAT.MSGACCEPT_AUTO, True, True)
    End Sub
End Class
End Namespace
