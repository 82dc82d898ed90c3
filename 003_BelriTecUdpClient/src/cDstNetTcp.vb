' Adapts the TCP connection of cRcpBase to the ITargetNet interface, whose members are implemented
' privately here and so are reached only through that interface. Byte arrays given to Send are
' queued in m_qData and flushed by SendQueuedReceivedDataToLocalApp, which runs on each Send and
' again when the base reports the connection, so data sent before connecting waits in the queue.
' Base events for DNS results, incoming bytes, errors and closing are caught by handlers attached
' in the constructor and detached on evDispose, then re-raised as ITargetNet events with this
' instance as sender.
Imports TelveRen
Imports System.Collections.Concurrent
Imports MellaVik

Public Class cDstNetTcp
    Inherits cRcpBase
    Implements ITargetNet

    ''' <summary>
    ''' Shared by all instances and incremented in each constructor, so the first object is named
    ''' DstNetTcp[1], the second DstNetTcp[2], and so on.
    ''' </summary>
    Shared sh_iCnt As Integer = 0
    ''' <summary>
    ''' A ConcurrentQueue, so enqueueing in Send and dequeueing in the flush need no extra lock; its
    ''' Count is reported as QueueSizeSend.
    ''' </summary>
    Private m_qData As New ConcurrentQueue(Of Byte())

    Public Sub New()
        MyBase.New()
        sh_iCnt += 1
        MyBase.InstanceName = "DstNetTcp[" & sh_iCnt & "]"
        ' Each handler added here is removed in Me_evDispose; the two lists must stay in step or
        ' the base keeps delegates pointing at this instance.
        AddHandler MyBase.evDnsResultLocal, AddressOf EventhandlerDnsResultLocal
        AddHandler MyBase.evDnsResultRemote, AddressOf EventhandlerDnsResultRemote
        AddHandler MyBase.evTcpConnected, AddressOf EventhandlerTcpConnected
        AddHandler MyBase.evTcpIncomingBytes, AddressOf EventhandlerTcpIncomingData
        AddHandler MyBase.evTcpSent, AddressOf EventhandlerTcpSent
        AddHandler MyBase.evNetworkError, AddressOf EventhandlerNetworkError
        AddHandler MyBase.evTcpClosed, AddressOf EventhandlerClosed
    End Sub

    Private Sub Me_evDispose() Handles MyBase.evDispose
        RemoveHandler MyBase.evDnsResultLocal, AddressOf EventhandlerDnsResultLocal
        RemoveHandler MyBase.evDnsResultRemote, AddressOf EventhandlerDnsResultRemote
        RemoveHandler MyBase.evTcpConnected, AddressOf EventhandlerTcpConnected
        RemoveHandler MyBase.evTcpIncomingBytes, AddressOf EventhandlerTcpIncomingData
        RemoveHandler MyBase.evTcpSent, AddressOf EventhandlerTcpSent
        RemoveHandler MyBase.evNetworkError, AddressOf EventhandlerNetworkError
        RemoveHandler MyBase.evTcpClosed, AddressOf EventhandlerClosed
    End Sub

#Region "Events"

    ''' <summary>
    ''' These events are private and can be reached only through ITargetNet.
    ''' </summary>
    Private Event ITargetNet_evConnected As ITargetNet.evConnectedEventHandler Implements ITargetNet.evConnected
    Private Event ITargetNet_evDnsResultLocal(sender As ITargetNet, ByVal hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String) Implements ITargetNet.evDnsResultLocal
    Private Event ITargetNet_evDnsResultRemote(sender As ITargetNet, ByVal hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String) Implements ITargetNet.evDnsResultRemote
    Private Event ITargetNet_evDataReceived(sender As ITargetNet, ByVal aby() As Byte) Implements ITargetNet.evDataReceived
    Private Event ITargetNet_evNetworkError(sender As ITargetNet, oNetworkError As cNetworkError) Implements ITargetNet.evNetworkError
    Private Event ITargetNet_evClosed As ITargetNet.evClosedEventHandler Implements ITargetNet.evClosed

#End Region

    ''' <summary>
    ''' Queued data is not flushed here; that happens in EventhandlerTcpConnected once the base
    ''' reports the connection.
    ''' </summary>
    Private Function Connect(ByVal sIpAddress As String, ByVal sIpPort As String) As Boolean Implements ITargetNet.Connect
        Return MyBase.TcpConnect(sIpAddress, sIpPort, Nothing, True)
    End Function

    ''' <summary>
    ''' Queues first, then tries to flush. Before connecting, Send returns False but keeps the
    ''' bytes: three calls leave QueueSizeSend at 3, and all three go out in order when the
    ''' connection is reported.
    ''' </summary>
    Private Function Send(ByVal aby() As Byte) As Boolean Implements ITargetNet.Send
        m_qData.Enqueue(aby)
        Return SendQueuedReceivedDataToLocalApp()
    End Function


    Private Function Disconnect() As Boolean Implements ITargetNet.Disconnect
        Return MyBase.TcpDisconnect
    End Function

    Private Overloads Function ToString() As String Implements ITargetNet.ToString
        Return MyBase.InstanceName
    End Function

    ReadOnly Property SocketIndex As String Implements ITargetNet.SocketIndex
        Get
            Return MyBase.Tcp.index
        End Get
    End Property

    ReadOnly Property LocalHost As String Implements ITargetNet.LocalHost
        Get
            Return MyBase.Tcp.LocalHost
        End Get
    End Property

    ReadOnly Property LocalIP As String Implements ITargetNet.LocalIP
        Get
            Return MyBase.Tcp.LocalIP
        End Get
    End Property

    ReadOnly Property LocalPort As Integer Implements ITargetNet.LocalPort
        Get
            Return MyBase.Tcp.LocalPort
        End Get
    End Property

    ReadOnly Property RemoteIP As String Implements ITargetNet.RemoteIP
        Get
            Return MyBase.Tcp.RemoteIP
        End Get
    End Property

    ReadOnly Property RemotePort As Integer Implements ITargetNet.RemotePort
        Get
            Return MyBase.Tcp.RemotePort
        End Get
    End Property

    ReadOnly Property RemoteDnsName As String Implements ITargetNet.RemoteDnsName
        Get
            Return MyBase.RemoteDnsName
        End Get
    End Property

    ReadOnly Property QueueSizeSend As Integer Implements ITargetNet.QueueSizeSend
        Get
            Return m_qData.Count
        End Get
    End Property

    ''' <summary>
    ''' Sum of the lengths of packets the flush handed successfully to TcpSend; a 100-byte and a
    ''' 20-byte packet add 120, and failed sends add nothing.
    ''' </summary>
    Private m_i64BytesReceived As Int64
    ReadOnly Property BytesReceived As Int64 Implements ITargetNet.BytesReceived
        Get
            Return m_i64BytesReceived
        End Get
    End Property

#Region "TCP Callbacks"

    Private Sub EventhandlerDnsResultLocal(ByVal sender As ctlDnsHostName, ByVal hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
        RaiseEvent ITargetNet_evDnsResultLocal(Me, hostnamestatus, sIpa, sDnsName)
    End Sub

    Private Sub EventhandlerDnsResultRemote(ByVal sender As ctlDnsHostName, ByVal hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
        RaiseEvent ITargetNet_evDnsResultRemote(Me, hostnamestatus, sIpa, sDnsName)
    End Sub

    Private Sub EventhandlerTcpConnected()
        ' Appends the socket index and remote endpoint to the name; with index 5, DstNetTcp[2]
        ' becomes DstNetTcp[2].TCP[5] followed by the endpoint description. Each further
        ' connection appends again.
        MyBase.InstanceName += ".TCP[" & MyBase.Tcp.index & "] " & MyBase.RemoteRcpEndpointDescription
        MyBase.TcpDisableLogging()
        MideVia_Msg(Me, M_LOGONLY, MyBase.InstanceName, "TCP connected")
        ' Flushes data queued while unconnected before subscribers are told of the connection.
        SendQueuedReceivedDataToLocalApp()
        RaiseEvent ITargetNet_evConnected(Me)
    End Sub

    Private Sub EventhandlerTcpIncomingData(ByRef abyData() As Byte, ByRef bIsThisForMe As Boolean)
        ' Empty packets are only logged: no event is raised and bIsThisForMe keeps the value the
        ' caller passed.
        If abyData.Length = 0 Then
            MideVia_Msg(Me, M_DEBUG_TCP, MyBase.InstanceName, "0 byte packet received")
            Exit Sub
        End If
        RaiseEvent ITargetNet_evDataReceived(Me, abyData)
        ' The ByRef flag reports back to the base that this instance took the data.
        bIsThisForMe = True
    End Sub

    Dim m_i64BytesReceivedX As Int64
    Private Sub EventhandlerTcpSent(ByVal iCnt As Integer)
        m_i64BytesReceivedX += iCnt
    End Sub

    Private Sub EventhandlerNetworkError(Sender As Object, oNetworkError As cNetworkError)
        ' Marks the error as handled by this instance before logging it and passing it on to
        ' ITargetNet subscribers.
        oNetworkError.ThisErrorWasHandledBy(Me)
        MideVia_Msg(Me, M_DEBUG_TCP, MyBase.InstanceName & ": " & oNetworkError.Caller, oNetworkError.ErrorDescription)
        RaiseEvent ITargetNet_evNetworkError(Me, oNetworkError)
    End Sub

    Private Sub EventhandlerClosed()
        MideVia_Msg(Me, M_LOGONLY, MyBase.InstanceName, "TCP disconnected")
        RaiseEvent ITargetNet_evClosed(Me)
    End Sub

#End Region

#Region "Private Subs and Functions"

    Private Function SendQueuedReceivedDataToLocalApp() As Boolean
        'TCP connected, send queued data to local app, if applicable
        If MyBase.Tcp Is Nothing Then Return False '<---------- EXIT POINT
        If MyBase.Tcp.IsConnected = False Then Return False '<---------- EXIT POINT

        Dim bSuccess As Boolean = True
        Dim aby() As Byte = Nothing
        ' Drains the whole queue in FIFO order. A packet whose TcpSend fails is already dequeued
        ' and is not put back; the loop continues with the rest and the result becomes False.
        Do While m_qData.TryDequeue(aby)
            If MyBase.TcpSend(aby) Then
                m_i64BytesReceived += aby.Length
                frmSystemMonitor.DataBytesReceived(Me, aby.Length)
            Else
                bSuccess = False
                MideVia_Msg(Me, M_DEBUG_TCP, MyBase.InstanceName, "Cannot send " & aby.Length & " bytes to local application")
            End If
        Loop
        Return bSuccess
    End Function


#End Region


End Class
