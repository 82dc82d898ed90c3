Imports MellaVik
Imports TelveRen

''' <summary>
''' One relayed connection on the client: the data link to the server (cRcpClntData) and the socket to the forward
''' job's target, cTargetNetTcp or cTargetNetUdp by the job's layer-4 protocol. The target is connected when the server
''' has accepted the data link and named the target. Bytes go both ways; the job's data logger and the data connection
''' table are told, and the server learns the target's net infos and errors. Either side closing closes the other.
''' </summary>
Public Class cDataConnection
    Inherits cMideViaClass

    Private Shared sh_iCnt As Integer = 0
    Private ReadOnly m_iIdx As Integer
    Private ReadOnly m_oParams As cDataConnectionParams
    Private ReadOnly m_oDataLogger As frmDataLogger
    Private WithEvents m_oRcpClntData As cRcpClntData
    Private WithEvents m_oTargetNet As ITargetNet
    Private m_oRow As DataGridViewRow

    ''' <summary>
    ''' Opens the data link to the server of the control connection, with the data link id the server has given.
    ''' </summary>
    Public Sub New(oDataConnectionParams As cDataConnectionParams, oDataLogger As frmDataLogger)
        MyBase.New()
        sh_iCnt += 1
        m_iIdx = sh_iCnt
        InstanceName = "DataConnection[" & m_iIdx & "]"
        m_oParams = oDataConnectionParams
        m_oDataLogger = oDataLogger
        m_oRcpClntData = New cRcpClntData
        m_oRcpClntData.Connect(frmMain.RcpClntCtrl.TcpInfo.RemoteIpa, CStr(frmMain.RcpClntCtrl.TcpInfo.RemotePort), m_oParams.DataLinkId, frmConfig.chbEncryptTcpToServer.Checked)
    End Sub

    Private Sub cDataConnection_evDispose() Handles Me.evDispose
        m_oDataLogger.DataConnectionDisposed(Me)
        cObjectMgr.DisposeObj(m_oTargetNet)
        m_oRcpClntData.Dispose()
    End Sub

    ''' <summary>
    ''' Closes the data link; the target follows when the link is closed.
    ''' </summary>
    Public Sub Disconnect(sReason As String)
        LogMgr.LogMsg(Me, InstanceName & " is closed: " & sReason)
        If Not m_oRcpClntData.Disconnect() Then Dispose()
    End Sub

#Region "Properties"
    Public ReadOnly Property index As Integer
        Get
            Return m_iIdx
        End Get
    End Property

    Public ReadOnly Property Params As cDataConnectionParams
        Get
            Return m_oParams
        End Get
    End Property

    Public WriteOnly Property oRow As DataGridViewRow
        Set(value As DataGridViewRow)
            m_oRow = value
        End Set
    End Property

    Public ReadOnly Property ClientServerConnectionToken As String
        Get
            Return m_oRcpClntData.ClientServerConnectionToken
        End Get
    End Property

    Public ReadOnly Property TcpIndex As String
        Get
            Return m_oRcpClntData.TcpIndex
        End Get
    End Property

    Public ReadOnly Property BytesSent As String
        Get
            Return m_oRcpClntData.BytesSent
        End Get
    End Property

    Public ReadOnly Property ClosedInfo As String
        Get
            Return m_oRcpClntData.ClosedInfo
        End Get
    End Property

    ''' <summary>
    ''' The local end of the target socket; empty until the target is connected.
    ''' </summary>
    Public ReadOnly Property DstNetLocalIpa As String
        Get
            Return If(m_oParams.TargetConnected AndAlso m_oTargetNet IsNot Nothing, m_oTargetNet.LocalIP, "")
        End Get
    End Property

    Public ReadOnly Property DstNetLocalPort As String
        Get
            Return If(m_oParams.TargetConnected AndAlso m_oTargetNet IsNot Nothing, CStr(m_oTargetNet.LocalPort), "")
        End Get
    End Property

    Public ReadOnly Property TargetDnsName As String
        Get
            Return If(m_oParams.TargetConnected AndAlso m_oTargetNet IsNot Nothing, m_oTargetNet.RemoteDnsName, "")
        End Get
    End Property

    Public ReadOnly Property TargetSocketIndex As String
        Get
            Return If(m_oParams.TargetConnected AndAlso m_oTargetNet IsNot Nothing, m_oTargetNet.SocketIndex, "")
        End Get
    End Property

    Public ReadOnly Property LocalQueueSizeSend As Integer
        Get
            Return If(m_oTargetNet Is Nothing, 0, m_oTargetNet.QueueSizeSend)
        End Get
    End Property

    Public ReadOnly Property BytesReceived As Long
        Get
            Return If(m_oTargetNet Is Nothing, 0, m_oTargetNet.BytesReceived)
        End Get
    End Property
#End Region

#Region "Data link to the server"
    ''' <summary>
    ''' The server has accepted the data link and names the target: the socket to it is made and connected.
    ''' </summary>
    Private Sub m_oRcpClntData_evTargetParamsReceived(oSender As cRcpClntData, sTargetHostName As String, sTargetPort As String) Handles m_oRcpClntData.evTargetParamsReceived
        m_oDataLogger.DataConnectionEstablished(Me)
        If UCase(m_oParams.ForwardJobParams.Layer4Protocol) = "UDP" Then
            m_oTargetNet = New BelriTecTcp_Client.cTargetNetUdp
        Else
            m_oTargetNet = New BelriTecTcp_Client.cTargetNetTcp
        End If
        If Not m_oTargetNet.Connect(sTargetHostName, sTargetPort) Then Disconnect("target " & sTargetHostName & ":" & sTargetPort & " cannot be connected")
    End Sub

    Private Sub m_oRcpClntData_evDataReceivedFromServer(oSender As cRcpClntData, abyData() As Byte) Handles m_oRcpClntData.evDataReceivedFromServer
        m_oDataLogger.DataReceivedFromServer(Me, abyData)
        If m_oTargetNet IsNot Nothing Then m_oTargetNet.Send(abyData)
    End Sub

    Private Sub m_oRcpClntData_evDataSentToServer(oSender As cRcpClntData, abyData() As Byte) Handles m_oRcpClntData.evDataSentToServer
        m_oDataLogger.DataSentToServer(Me, abyData)
    End Sub

    Private Sub m_oRcpClntData_evAesDecoderStatus(oSender As cRcpClntData, iTcpIdx As Integer, iAesPacketsDecoded As Integer, iAesBytesDecoded As Integer, iAesBytesWaiting As Integer, iAesNextPacketLength As Integer) Handles m_oRcpClntData.evAesDecoderStatus
        m_oDataLogger.AesDecoderStatusChanged(Me, iTcpIdx, iAesPacketsDecoded, iAesBytesDecoded, iAesBytesWaiting, iAesNextPacketLength)
    End Sub

    Private Sub m_oRcpClntData_evNetworkError(oSender As cRcpClntData, oNetworkError As cNetworkError) Handles m_oRcpClntData.evNetworkError
        m_oDataLogger.DataConnectionError(Me, oNetworkError.Caller, oNetworkError.ErrorDescription)
    End Sub

    Private Sub m_oRcpClntData_evDisposing(oSender As cRcpClntData) Handles m_oRcpClntData.evDisposing
        Dispose()
    End Sub
#End Region

#Region "Target"
    Private Sub m_oTargetNet_evConnected(sender As ITargetNet) Handles m_oTargetNet.evConnected
        m_oParams.TargetConnected = True
        m_oParams.ClientIpa2Target = sender.LocalIP
        m_oParams.ClientDns2Target = sender.LocalHost
        m_oParams.ClientPort2Target = CStr(sender.LocalPort)
        m_oParams.TargetIpa = sender.RemoteIP
        m_oParams.TargetPort = CStr(sender.RemotePort)
        m_oParams.TargetDns = sender.RemoteDnsName
        AnnounceNewNetInfo()
    End Sub

    Private Sub m_oTargetNet_evDnsResultRemote(sender As ITargetNet, hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String) Handles m_oTargetNet.evDnsResultRemote
        If Len(sDnsName) = 0 OrElse sDnsName = m_oParams.TargetDns Then Exit Sub
        m_oParams.TargetDns = sDnsName
        AnnounceNewNetInfo()
    End Sub

    Private Sub m_oTargetNet_evDataReceived(sender As ITargetNet, aby() As Byte) Handles m_oTargetNet.evDataReceived
        m_oRcpClntData.Send(aby)
    End Sub

    ''' <summary>
    ''' The server closes the data connection when it learns of the error.
    ''' </summary>
    Private Sub m_oTargetNet_evNetworkError(sender As ITargetNet, oNetworkError As cNetworkError) Handles m_oTargetNet.evNetworkError
        m_oParams.TargetConnected = False
        m_oDataLogger.DataConnectionError(Me, oNetworkError.Caller, oNetworkError.ErrorDescription)
        If m_oRow IsNot Nothing Then frmDataConnectionTable.ClientHasAnnouncedDstNetworkError(m_oRow, oNetworkError)
        If frmMain.RcpClntCtrl IsNot Nothing Then frmMain.RcpClntCtrl.AnnounceNetworkError(m_oParams, oNetworkError)
    End Sub

    ''' <summary>
    ''' A target closed after an error is left to the server, which closes the data connection when it learns of it.
    ''' </summary>
    Private Sub m_oTargetNet_evClosed(sender As ITargetNet) Handles m_oTargetNet.evClosed
        If m_oParams.TargetConnected Then Disconnect("target " & sender.ToString & " has closed the connection")
    End Sub

    Private Sub AnnounceNewNetInfo()
        If m_oRow IsNot Nothing Then frmDataConnectionTable.ClientHasAnnouncedNewNetInfos(m_oRow, m_oParams)
        If frmMain.RcpClntCtrl IsNot Nothing Then frmMain.RcpClntCtrl.AnnounceNewNetInfo(m_oParams)
    End Sub
#End Region

End Class
