Imports System.Text
Imports MellaVik
Imports MellaVik.MellaVik
Imports TelveRen
Public Class cRcpSvrData
    Inherits cRcpBase
#Region "Developer Notes"
    '---------------------------------------------------------------------------------------------------------------
    '- a IPr protocol instance is used as connector on client side
    '- Is a connection request from a connected service client to a connector service is received, the connector will initiator a forward request to the control instanze
    '- after an accepted forward request response, the control instance will initiate a data connection and pass the handle to cDataConnection
    '- the data connecticon will be mirrored between the connected service clients
#End Region

#Region "Properties"

    Private Shared sh_iCnt As Integer = 0
    Private ReadOnly m_iIdx As Integer
    Private ReadOnly m_iMyStatusIdx As Integer

#End Region

#Region "Events"
    Public Event evDataBytesReceived(ByVal sender As cRcpSvrData, ByVal data() As Byte)
    Public Event evError(ByVal sMsg As String)
    Public Event evDisposed(ByVal sender As cRcpSvrData)

#End Region


#Region "constructor and destructor"
    ''' <summary>
    ''' A candidate for each connection on the client listen port; it claims the connection when the client asks
    ''' for a data link.
    ''' </summary>
    Public Sub New()
        MyBase.New(cnstDataTransmitterServer, cnstDataProtocolName, True)
        sh_iCnt += 1
        m_iIdx = sh_iCnt
        m_iMyStatusIdx = p_losStatus.Count
        p_losStatus.Add("Idle")
    End Sub

    Private Sub cRcpSvrData_evDispose() Handles Me.evDispose
        RaiseEvent evDisposed(Me)
    End Sub
#End Region

#Region "Functions and Subs"
    Public Function Send(ByVal abyData() As Byte)
        If Me.TcpSend(abyData) Then
            Return True
        Else
            MideVia_Msg(Me, MsgLevel.warning, Me.InstanceName, "Failed to send " & abyData.Length & " bytes to client " & Me.RemoteRcpEndpointDescription)
            Return False
        End If
    End Function

    Public Sub Disconnect()

        If Me.IsDisposed Then Exit Sub

        If Me.IsTcpConnected Then
            Me.TcpDisconnect()
        End If

    End Sub

    Public ReadOnly Property TcpStatusSymbol As String
        Get
            If Me.Tcp Is Nothing Then Return "|"
            If Not Me.Tcp.IsEncrypted Then Return ""
            Return "§"
        End Get
    End Property

    Public ReadOnly Property LocalHost As String
        Get
            If Me.Tcp Is Nothing Then Return ""
            Return Me.Tcp.LocalHost
        End Get
    End Property


    Public ReadOnly Property LocalIP As String
        Get
            If Me.Tcp Is Nothing Then Return ""
            Return Me.Tcp.LocalIP
        End Get
    End Property


    Public ReadOnly Property LocalPort As Integer
        Get
            If Me.Tcp Is Nothing Then Return Nothing
            Return Me.Tcp.LocalPort
        End Get
    End Property


    Public ReadOnly Property RemotePort As Integer
        Get
            If Me.Tcp Is Nothing Then Return Nothing
            Return Me.Tcp.RemotePort
        End Get
    End Property

    Public ReadOnly Property RemoteIpa As String
        Get
            If Me.Tcp Is Nothing Then Return ""
            Return Me.Tcp.RemoteIP
        End Get
    End Property

#End Region

#Region "Event handling"
    '---------------------------------------------------------------------------------------------------------------
    Private Sub cRcpSvrData_evTcpIncomingBytes(ByRef abyData() As Byte, ByRef bThisIsForMe As Boolean) Handles Me.evTcpIncomingBytes
        '---------------------------------------------------------------------------------------------------------------
        'this event is raised by cTCP for incoming data
        'for data connections, the data is passed on to the data transfer module

        If abyData.Length = 0 Then
            MideVia_Msg(Me, MsgLevel.error, Me.InstanceName, "0 byte packet received from " & Me.TcpInfo.RemoteIpa & " on port " & Me.TcpInfo.LocalPort)
            Exit Sub
        End If


        Static bIsDataConnection As Boolean = False
        If bIsDataConnection Then
            'create data connection
            RaiseEvent evDataBytesReceived(Me, abyData)
            Exit Sub

        Else

            'set IrcpInstance Id
            Me.InstanceName = "RcpSvrData[" & m_iIdx & "].TCP[" & Me.Tcp.index & "] " & Me.RemoteRcpEndpointDescription

            'make sure that all the data is in one buffer (a connect request can be send in 2 partial buffers
            ' Assume that first Data is the command "connect" (only then we know that this is a data connection)
            Static sBuffer As String = ""
            sBuffer &= Encoding.Default.GetString(abyData)

            'wait for FirstRequest
            Dim iPosConnectCommand As Integer = InStr(1, sBuffer, "connect ")
            If iPosConnectCommand > 0 Then
                Dim iPosCarriageReturnInBuffer As Integer = InStr(iPosConnectCommand, sBuffer, vbCr)
                If iPosCarriageReturnInBuffer > 0 Then
                    Dim sFirstCmdRequest As String = Mid(sBuffer, iPosConnectCommand, iPosCarriageReturnInBuffer - iPosConnectCommand)
                    Dim cnstConnectHeader As String = "connect " & cnstDataTransmitterClient & "["
                    If sFirstCmdRequest.StartsWith(cnstConnectHeader) Then
                        sFirstCmdRequest = sFirstCmdRequest.Substring(cnstConnectHeader.Length)
                        Dim iPosCloseBracket = InStr(sFirstCmdRequest, "]")
                        If iPosCloseBracket Then
                            Dim sConnectionTag As String = sFirstCmdRequest.Substring(0, iPosCloseBracket - 1)
                            sFirstCmdRequest = sFirstCmdRequest.Substring(iPosCloseBracket)

                            ' now we have: " to REMOTE_TCP_DATA ..."
                            If sFirstCmdRequest.StartsWith(" to " & cnstDataProtocolName) Then
                                Dim MyCmd As String = Trim(sFirstCmdRequest.Substring(" to ".Length + cnstDataProtocolName.Length))
                                If Len(MyCmd) Then
                                    Dim oCmd As New cStringList(MyCmd, " ", "=")
                                    Dim sSecKey As String = oCmd.GetValue("acryt", "")
                                    cObjectMgr.DisposeObj(oCmd)
                                    If Len(sSecKey) Then
                                        Dim abySecKey() As Byte = Convert.FromBase64String(sSecKey)
                                        Using oSec As New cSEC("<SEC_KEY_PLACEHOLDER>")
                                            If oSec.Encode(abySecKey) Then
                                                Me.Tcp.ActivateAes(abySecKey)
                                            End If
                                        End Using

                                    End If
                                End If

                                'check if only encrypted connections are allowed
                                If frmConfig.chbAllowOnlyEncryptedConnections.Checked AndAlso (Not Me.Tcp.IsEncrypted) Then
                                    ErrorHandler("Check incoming data connection", "Incoming data connection is not encrypted --> rejected")
                                Else
                                    If frmMain.DataConnectionTable.CheckIncomingDataConnection(Me, MideVia_String2Int64(sConnectionTag)) Then
                                        bThisIsForMe = True
                                        bIsDataConnection = True

                                        MideVia_Msg(Me, MsgLevel.notice, Me.InstanceName, "TCP data connection accepted from " & Me.RemoteRcpEndpointDescription)
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If
            End If
        End If


    End Sub

    '----------------------------------------------------------------------------------------------------------------------------
    Private Sub cRcpSvrData_evTcpSent(ByVal iCnt As Int32) Handles Me.evTcpSent
        '----------------------------------------------------------------------------------------------------------------------------
        Me.TcpDisableLogging()
    End Sub


    Private Sub cRcpSvrData_evNetworkError(ByVal Sender As Object, ByVal oNetworkError As cNetworkError) Handles Me.evNetworkError
        oNetworkError.ThisErrorWasHandledBy(Me)
        ErrorHandler(oNetworkError.Caller, oNetworkError.ErrorDescription)
    End Sub


    Private Sub cRcpSvrData_evTcpClosed() Handles Me.evTcpClosed
        '---------------------------------------------------------------------------------------------------------------
        p_losStatus(m_iMyStatusIdx) = "closed"
        MideVia_Msg(Me, MsgLevel.notice, Me.InstanceName, "TCP closed in connection to " & Me.RemoteRcpEndpointDescription)

        'Normally, shall the local output stream will be disposed If tcp connection stream gets disposed.
        'This happens after connections closed On correspondig ctlTcp is disposed.

        Me.Dispose()
    End Sub

#End Region

#Region "procedures"
    '---------------------------------------------------------------------------------------------------------------
    Private Sub ErrorHandler(ByVal sModule As String, ByVal sMsg As String)
        '---------------------------------------------------------------------------------------------------------------

        If Len(sModule) Then sModule &= ": "

        LogMgr.LogMsg(Me, Me.InstanceName & " with protocol " & p_sRcpName & " connected to " & Me.RemoteRcpEndpointDescription & " receives TcpError: Status=" & Me.GetStatus(-1) & ", Msg=" & sModule & sMsg, LOGLEVEL.ERR03)
        MideVia_Msg(Me, MsgLevel.error, Me.InstanceName, sModule & sMsg, "", Nothing, "", "RcpErrREMOTE_TCP_RCP")

        RaiseEvent evError(sModule & sMsg)

    End Sub

#End Region

End Class
