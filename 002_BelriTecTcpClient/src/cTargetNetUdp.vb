' Wraps a UDP socket obtained from the TelveRen UDP manager behind the ITargetNet interface, so
' callers send and receive datagrams the same way as with other targets. Outgoing buffers are
' always queued first and then drained by SendQueuedReceivedDataToTargetApp. That method sends
' nothing until Connect has stored the address and port and obtained a socket, so Connect drains
' anything queued earlier. Incoming datagrams are forwarded as evDataReceived and socket errors as
' evNetworkError. Disconnect clears the address and port, so later sends stay queued until the
' next Connect.
Namespace BelriTecTcp_Client
Public Class cTargetNetUdp
    Inherits MellaVik.cMideViaClass
    Implements ITargetNet
    Private ReadOnly m_iIdx As Integer
    Private WithEvents m_oUdpSock As TelveRen.ctlUdpSock
    Private m_sIpAddress As String = Nothing
    Private m_sUdpPort As String = Nothing
    ''' <summary>
    ''' Outgoing buffers waiting for a connected socket, sent in the order they were queued.
    ''' </summary>
    Private ReadOnly m_qData As New Concurrent.ConcurrentQueue(Of Byte())
    ''' <summary>
    ''' Sum of the byte counts reported by the socket's send-complete event, kept apart from
    ''' m_i64BytesReceived.
    ''' </summary>
    Private m_i64BytesReceivedX As Long = 0

    Public Sub New()
        MyBase.New()
        sh_iCnt += 1
        ' Taken from the shared counter, so the first instance gets index 1 and the name
        ' "TargetNetUdp[1]".
        m_iIdx = sh_iCnt
        Me.InstanceName = "TargetNetUdp[" & m_iIdx & "]"
    End Sub

    Private Sub Me_evDispose() Handles MyBase.evDispose
        ' Disposal goes through Disconnect so the socket is stopped.
        ITargetNet_Disconnect()
    End Sub

    Private Event ITargetNet_evConnected As ITargetNet.evConnectedEventHandler Implements ITargetNet.evConnected
    Private Event ITargetNet_evDnsResultLocal As ITargetNet.evDnsResultLocalEventHandler Implements ITargetNet.evDnsResultLocal
    Private Event ITargetNet_evDnsResultRemote As ITargetNet.evDnsResultRemoteEventHandler Implements ITargetNet.evDnsResultRemote
    Private Event ITargetNet_evDataReceived As ITargetNet.evDataReceivedEventHandler Implements ITargetNet.evDataReceived

    Private Event ITargetNet_evNetworkError As ITargetNet.evNetworkErrorEventHandler Implements ITargetNet.evNetworkError
    Private Event ITargetNet_evClosed As ITargetNet.evClosedEventHandler Implements ITargetNet.evClosed

    Private Function Connect(sIpAddress As String, sIpPort As String) As Boolean Implements ITargetNet.Connect
        m_sIpAddress = sIpAddress
        m_sUdpPort = sIpPort
        ' A Nothing result from the manager is the only failure signal here.
        m_oUdpSock = TelveRen.TelveRen.UdpMgr.Connect(sIpAddress, sIpPort, Me.InstanceName)
        If Me.m_oUdpSock IsNot Nothing Then
            MellaVik.MideVia_Msg(Me, MellaVik.MSGLEVEL.mlInformation, Me.InstanceName, "UDP connected")

            ' Buffers queued while unconnected are sent before evConnected is raised. A buffer
            ' whose send fails has already been dequeued and is not retried.
            SendQueuedReceivedDataToTargetApp()
            RaiseEvent ITargetNet_evConnected(Me)

            Return True
        Else
            MellaVik.MideVia_Msg(Me, MellaVik.MSGLEVEL.mlSuperError, Me.InstanceName, "UDP connection to " & sIpAddress & ":" & sIpPort & " failed")
            Return False
        End If
    End Function

    Private Function Send(aby() As Byte) As Boolean Implements ITargetNet.Send
        m_qData.Enqueue(aby)
        ' Returns False while unconnected, and the buffer stays queued until the next Connect.
        Return SendQueuedReceivedDataToTargetApp()
    End Function

    Private Function ITargetNet_Disconnect() As Boolean Implements ITargetNet.Disconnect
        m_sIpAddress = Nothing
        m_sUdpPort = Nothing
        ' The field is not cleared, so the getters below keep reading the stopped socket.
        If Me.m_oUdpSock IsNot Nothing Then
            Me.m_oUdpSock.StopUdp()
            ' As with the TCP target, a disposed target tells no one.
            If Not IsDisposed Then RaiseEvent ITargetNet_evClosed(Me)
        End If
        Return True
    End Function

    Private Overloads Function ToString() As String Implements ITargetNet.ToString
        Return Me.InstanceName
    End Function

    Private ReadOnly Property SocketIndex As String Implements ITargetNet.SocketIndex
        Get
            ' This getter and the socket getters below need a socket from a successful Connect.
            ' Before that, m_oUdpSock is Nothing.
            Return m_oUdpSock.index
        End Get
    End Property

    Public ReadOnly Property LocalHost() As String Implements ITargetNet.LocalHost
        Get
            Return System.Environment.MachineName
        End Get
    End Property

    Public ReadOnly Property LocalIP() As String Implements ITargetNet.LocalIP
        Get
            Return m_oUdpSock.LocalIP
        End Get
    End Property

    Public ReadOnly Property LocalPort() As Integer Implements ITargetNet.LocalPort
        Get
            Return m_oUdpSock.LocalPort
        End Get
    End Property

    Public ReadOnly Property RemoteIP() As String Implements ITargetNet.RemoteIP
        Get
            Return m_oUdpSock.RemoteIP
        End Get
    End Property

    Public ReadOnly Property RemotePort() As Integer Implements ITargetNet.RemotePort
        Get
            Return m_oUdpSock.RemotePort
        End Get
    End Property

    Private ReadOnly Property RemoteDnsName() As String Implements ITargetNet.RemoteDnsName
        Get
            Return m_oUdpSock.RemoteHostName
        End Get
    End Property

    Private ReadOnly Property QueueSizeSend() As Integer Implements ITargetNet.QueueSizeSend
        Get
            ' Counts buffers still waiting, not bytes.
            Return m_qData.Count
        End Get
    End Property
    ''' <summary>
    ''' Despite its name, this counts bytes the socket accepted for sending.
    ''' </summary>
    Private m_i64BytesReceived As Long = 0
    Private ReadOnly Property BytesReceived() As Long Implements ITargetNet.BytesReceived
        Get
            Return m_i64BytesReceived
        End Get
    End Property

    Private Sub m_oUdpSock_evUdpDataArrival(sender As TelveRen.ctlUdpSock, aby() As Byte) Handles m_oUdpSock.evUdpDataArrival
        ' Empty datagrams are logged and not passed on to listeners.
        If aby.Length = 0 Then
            MellaVik.MideVia_Msg(Me, MellaVik.MSGLEVEL.mlDbgInfo, Me.InstanceName, "0 byte packet received")
            Exit Sub
        End If
        RaiseEvent ITargetNet_evDataReceived(Me, aby)
    End Sub

    Private Sub m_oUdpSock_evUdpSendComplete(sender As TelveRen.ctlUdpSock, iCnt As Integer) Handles m_oUdpSock.evUdpSendComplete
        m_i64BytesReceivedX += iCnt
    End Sub

    Private Sub m_oUdpSock_evNetworkError(sender As Object, oNetworkError As TelveRen.cNetworkError) Handles m_oUdpSock.evNetworkError
        ' The error is marked as handled by this target before it is logged and re-raised.
        oNetworkError.ThisErrorWasHandledBy(Me)
        MellaVik.MideVia_Msg(Me, MellaVik.MSGLEVEL.mlDbgInfo, Me.InstanceName & ": " & oNetworkError.Caller, oNetworkError.ErrorDescription)
        RaiseEvent ITargetNet_evNetworkError(Me, oNetworkError)
    End Sub

    Private Function SendQueuedReceivedDataToTargetApp() As Boolean
        If Me.m_oUdpSock Is Nothing Then
            Return False
        End If
        ' Disconnect clears the address and port, so after it this method leaves the queue
        ' untouched.
        If m_sIpAddress Is Nothing Then
            Return False
        End If
        If m_sUdpPort Is Nothing Then
            Return False
        End If
        Dim bRC As Boolean = True
        Dim aby() As Byte = Nothing
        Do While m_qData.TryDequeue(aby)
            ' The port string is parsed on every send, so a non-numeric port throws here after the
            ' buffer has left the queue. For example, with a 100-byte buffer and a successful
            ' send, m_i64BytesReceived grows by 100 and the monitor is told 100.
            If Me.m_oUdpSock.Send(aby, m_sIpAddress, CInt(m_sUdpPort), False) Then
                m_i64BytesReceived += aby.Length
                frmSystemMonitor.DataBytesReceived(Me, aby.Length)
            Else
                ' The loop goes on after a failure, so later buffers are still sent. The result is
                ' False if any send failed.
                bRC = False
                MellaVik.MideVia_Msg(Me, MellaVik.MSGLEVEL.mlDbgInfo, Me.InstanceName, "Cannot send " & aby.Length & " bytes to local application")
            End If
        Loop
        Return bRC
    End Function

    ''' <summary>
    ''' Shared by all instances, and only used to number them.
    ''' </summary>
    Private Shared sh_iCnt As Integer = 0
End Class
End Namespace
