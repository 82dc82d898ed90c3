Imports MellaVik.MellaVik
Imports TelveRen
Public Class cRcpClntData
    Inherits TelveRen.cRcpBase

    Private Shared sh_iCnt As Integer = 0
    'Protokollstufe: First client, then server:

    ' [TCP-Client]connect OK, target=127.0.0.1:58684 [TCP-Server]
    '[TCP-Server]connect TcpDataTransmitterClient[1]to ClntSrv:127.0.0.1:58684 acryt=<key>[\r\n/x0A] [TCP-Client]

    ' [TCP-Client]
    'Create TcpClient
    'send: "connect TcpDataTransmitterClient[1] to BelriTecUdp.Serverr:50324 acryt=<key>[\r\n]"
    'wait for: "connect OK, target=127.0.0.1:58685[\r\n]"
    'connection established
    'send: "0000, first data from Client"[\r\n]


    ' [TCP-Server]
    'receive   '"connect TcpDataTransmitterClient[1] to BelriTecUdp.Serverr:50324 acryt=<key>[\r\n]"
    'send: "connect OK, target=127.0.0.1:58685[\r\n]"
    'send: "0000, first data from Server"[\r\n]

    Public Event evAesDecoderStatus(sender As cRcpClntData, iTcpIdx As Integer, iAesPacketsDecoded As Integer, iAesBytesDecoded As Integer, iAesBytesWaiting As Integer, iAesNextPacketLength As Integer)
    Public Event evTargetParamsReceived(sender As cRcpClntData, sIpa As String, sPort As String)
    Public Event evDataReceivedFromServer(sender As cRcpClntData, data As Byte())
    Public Event evDataSentToServer(sender As cRcpClntData, data As Byte())
    Public Event evNetworkError(sender As cRcpClntData, oNetworkError As TelveRen.cNetworkError)
    Public Event evDisposing(sender As cRcpClntData)

    Private ReadOnly m_iIdx As Integer
    Private ReadOnly m_iMyStatusIdx As Integer
    Private m_i64DataLinkId As Long

    Private m_i64BytesSentX As Long
    Private m_i64BytesSent As Long
    Private m_bEncrypt As Boolean
    Private m_sCloseInfo As String
    Private Sub Me_evDispose()
        RaiseEvent evDisposing(Me)
        TcpDisconnect()
    End Sub

    Public Overrides Function ToString() As String
        Return InstanceName & "@" & Environment.MachineName & "(" & TcpInfo.LocalIpa & ")"
    End Function

    Public ReadOnly Property TcpIndex As String
        Get
            Return If(Tcp Is Nothing, "", Tcp.index)
        End Get
    End Property
    'Disconnects a connected connection
    Public Function Disconnect() As Boolean
        If IsDisposed() Then
            Return False
        Else
            If IsTcpConnected() Then
                Return MyBase.TcpDisconnect()
            Else
                Return False
            End If
        End If
    End Function

    Public ReadOnly Property ClientServerConnectionToken As String
        Get
            If Tcp IsNot Nothing Then
                Return If(Tcp.IsEncrypted, "<§-", "<--")
            Else
                Return "|"
            End If
        End Get
    End Property
    Public ReadOnly Property LocalIpa As String
        Get
            Return If(Tcp Is Nothing, "", Tcp.LocalIP)
        End Get
    End Property
    Public ReadOnly Property LocalPort As Integer
        Get
            Return If(Tcp Is Nothing, 0, Tcp.LocalPort)
        End Get
    End Property
    Public ReadOnly Property Index As Integer
        Get
            Return m_iIdx
        End Get
    End Property
    Public ReadOnly Property BytesSent As String
        Get
            Return m_i64BytesSent
        End Get
    End Property
    Public ReadOnly Property ClosedInfo As String
        Get
            Return m_sCloseInfo
        End Get
    End Property
    Public Function Connect(ByRef sIpa As String, ByRef sPort As String, i64DataLinkId As Long, Optional bEncrypt As Boolean = False) As Boolean
        m_i64DataLinkId = i64DataLinkId
        m_bEncrypt = bEncrypt
        Return MyBase.TcpConnect(sIpa, sPort, Nothing, True)
    End Function
    Public Function Send(data() As Byte)
        If MyBase.TcpSend(data) Then
            m_i64BytesSent += data.Length
            RaiseEvent evDataSentToServer(Me, data)
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub cRcpClntData_evTcpConnected()

        InstanceName = "RcpClntData[" & m_iIdx & "].TCP[" & Tcp.index & "]"

        Dim sCmd As String = "connect TcpDataTransmitterClient[" & m_i64DataLinkId & "] to " & p_sRcpName
        Dim abyKey() As Byte = {}
        If m_bEncrypt Then
            ReDim abyKey(32)
            Using orng As New System.Security.Cryptography.RNGCryptoServiceProvider
                orng.GetBytes(abyKey)
            End Using
            sCmd &= " acryt=" & Convert.ToBase64String(abyKey)
        End If
        If MyBase.TcpSend(sCmd & vbCrLf) Then
            If m_bEncrypt Then
                Using oSec As New MellaVik.cSEC("<encryption-key>")
                    Dim _ptdata() As Byte = abyKey.ToArray
                    If oSec.Encode(_ptdata) Then
                        Tcp.ActivateAes(_ptdata)
                    End If
                End Using
            End If
        Else
            ErrorHandler(Me.GetType.ToString, "Absenden der Protokoll-Anmeldung ist fehlgeschlagen!")
        End If
    End Sub
    Private Sub cRcpClntData_evAesDecoderStatus(iTcpIdx As Integer, iAesPacketsDecoded As Integer, iAesBytesDecoded As Integer, iAesBytesWaiting As Integer, iAesNextPacketLength As Integer)
        RaiseEvent evAesDecoderStatus(Me, iTcpIdx, iAesPacketsDecoded, iAesBytesDecoded, iAesBytesWaiting, iAesNextPacketLength)
    End Sub
    Private Sub cRcpClntData_evTcpIncomingBytes(ByRef abyData() As Byte, ByRef bThisIsForMe As Boolean)
        If abyData.Length = 0 Then
            MideVia_Msg(Me, MSGLEVEL.L8, InstanceName, "0 byte packet received from " & RemoteRcpEndpointDescription)
        Else
            Static bFirstPacketReceived As Boolean = False
            If Not bFirstPacketReceived Then
                Dim sFirstPacket As String = System.Text.ASCIIEncoding.Default.GetString(abyData)
                If sFirstPacket.StartsWith("connect OK, target=") Then
                    Dim iPos As Integer = InStr(sFirstPacket, vbCrLf)
                    sFirstPacket = sFirstPacket.Substring(0, iPos - 1)
                    Dim a = Split(sFirstPacket.Substring("connect OK, target=".Length), ":")
                    If a.Length = 2 Then
                        RaiseEvent evTargetParamsReceived(Me, a(0), a(1))
                        bFirstPacketReceived = True
                        Dim abyPayload() As Byte = System.Text.ASCIIEncoding.Default.GetBytes(sFirstPacket & vbCrLf)
                        Dim iPayloadSize As Integer = abyData.Length - abyPayload.Length
                        If iPayloadSize > 0 Then
                            Dim abyExtractedData(iPayloadSize - 1) As Byte
                            Array.ConstrainedCopy(abyData, abyPayload.Length, abyExtractedData, 0, iPayloadSize)
                            RaiseEvent evDataReceivedFromServer(Me, abyExtractedData)
                        End If
                    End If
                End If
            Else
                RaiseEvent evDataReceivedFromServer(Me, abyData)
            End If
        End If
    End Sub
    Private Sub cRcpClntData_evTcpSent(iCnt As Integer)
        Me.TcpDisableLogging()
        If m_i64BytesSent Then m_i64BytesSentX += iCnt
    End Sub
    Private Sub cRcpClntData_evNetworkError(Sender As Object, oNetworkError As cNetworkError)
        oNetworkError.ThisErrorWasHandledBy(Me)
        RaiseEvent evNetworkError(Me, oNetworkError)
    End Sub
    Private Sub cRcpClntData_evTcpClosed()
        m_sCloseInfo = Tcp.CloseInfo
        p_losStatus(m_iMyStatusIdx) = "closed " & m_sCloseInfo
        Dispose()
    End Sub
    Private Sub ErrorHandler(sModule As String, sMsg As String)
        If Len(sModule) Then sModule &= ": "
        LogMgr.LogMsg(Me, InstanceName & " with protocol " & p_sRcpName & " connected to " & RemoteRcpEndpointDescription & " receives TcpError: Status=" & MyBase.GetStatus & ", Msg=" & sModule & sMsg, 3)
        MideVia_Msg(Me, MSGLEVEL.L8, "Protokoll-Modul " & p_sLocalRcpEndpoint, sModule & sMsg, , , , "RcpErrREMOTE_TCP_RCP")
    End Sub
End Class
