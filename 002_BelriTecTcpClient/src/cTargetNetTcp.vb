' Wraps a TCP connection from the base class behind the ITargetNet interface. The constructor
' subscribes private handlers to the base events, and each handler logs where needed and re-raises
' the matching interface event with this instance as sender; the dispose event removes the same
' handlers. Outgoing data is never written directly: Send queues each chunk and drains the queue
' only while the socket is connected, and the connected handler drains whatever was queued before
' the connection existed. Most interface members are implemented privately, so callers reach them
' through an ITargetNet reference.
Imports MellaVik.MellaVik

Namespace BelriTecTcp_Client
Public Class cTargetNetTcp
    Inherits TelveRen.cRcpBase
    Implements ITargetNet


    Private Const cnstLocalEndpoint As String = "Local TCP Socket"

    Private ReadOnly m_iIdx As Integer ' just as an idnetifier in the logfile
    Private ReadOnly m_iMyStatusIdx As Integer ' index in the TCP 'ping' table for status display purposes etc.

    Private ReadOnly m_qData As System.Collections.Concurrent.ConcurrentQueue(Of Byte())
    Private m_i64BytesReceivedX As Long ' just the accumulated overall value - not used
    Private m_i64BytesReceived As Long ' the bytes, which could be sent to the application and which the app. has hopefully handled

    Public Sub New()
        MyBase.New(cnstLocalEndpoint, "TCP", True)
        ' The shared counter is not reset, so indexes keep rising across instances: with no
        ' earlier instance this one gets 1, the next 2.
        sh_iCnt += 1
        m_iIdx = sh_iCnt
        ' The index is the position of the entry appended on the next line; if p_losStatus already
        ' holds 3 entries, this instance owns slot 3.
        m_iMyStatusIdx = p_losStatus.Count
        p_losStatus.Add("Idle")
        m_qData = New System.Collections.Concurrent.ConcurrentQueue(Of Byte())
        ' The name is used in every log message and is extended with TCP details when the
        ' connection comes up.
        InstanceName = "TargetNetTcp[" & m_iIdx & "]"

        ' The same seven handlers are detached in Me_evDispose, so both lists must be kept in step
        ' when a handler is added or removed.
        AddHandler evDnsResultLocal, AddressOf EventhandlerDnsResultLocal
        AddHandler evDnsResultRemote, AddressOf EventhandlerDnsResultRemote
        AddHandler evTcpConnected, AddressOf EventhandlerTcpConnected
        AddHandler evTcpIncomingBytes, AddressOf EventhandlerTcpIncomingData
        AddHandler evTcpSent, AddressOf EventhandlerTcpSent
        AddHandler evNetworkError, AddressOf EventhandlerNetworkError
        AddHandler evTcpClosed, AddressOf EventhandlerClosed
    End Sub

    Private Sub Me_evDispose() Handles MyClass.evDispose
        RemoveHandler evDnsResultLocal, AddressOf EventhandlerDnsResultLocal
        RemoveHandler evDnsResultRemote, AddressOf EventhandlerDnsResultRemote
        RemoveHandler evTcpConnected, AddressOf EventhandlerTcpConnected
        RemoveHandler evTcpIncomingBytes, AddressOf EventhandlerTcpIncomingData
        RemoveHandler evTcpSent, AddressOf EventhandlerTcpSent
        RemoveHandler evNetworkError, AddressOf EventhandlerNetworkError
        RemoveHandler evTcpClosed, AddressOf EventhandlerClosed
    End Sub

    Private Shared sh_iCnt As Integer = 0

    ''' <summary>
    ''' These private events back the interface events and are raised only from the handlers below,
    ''' so subscribers attach through an ITargetNet reference.
    ''' </summary>
    Private Event ITargetNet_evConnected(sender As ITargetNet) Implements ITargetNet.evConnected
    Private Event ITargetNet_evDnsResultLocal(sender As ITargetNet, hostnamestatus As TelveRen.ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String) Implements ITargetNet.evDnsResultLocal
    Private Event ITargetNet_evDnsResultRemote(sender As ITargetNet, hostnamestatus As TelveRen.ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String) Implements ITargetNet.evDnsResultRemote
    Private Event ITargetNet_evDataReceived(sender As ITargetNet, aby As Byte()) Implements ITargetNet.evDataReceived

    Private Event ITargetNet_evNetworkError(sender As ITargetNet, oNetworkError As TelveRen.cNetworkError) Implements ITargetNet.evNetworkError
    Private Event ITargetNet_evClosed(sender As ITargetNet) Implements ITargetNet.evClosed

    Private Function Connect(sIpAddress As String, sIpPort As String) As Boolean Implements ITargetNet.Connect
        Return TcpConnect(sIpAddress, sIpPort, Nothing, True)
    End Function

    Private Function Send(aby As Byte()) As Boolean Implements ITargetNet.Send
        ' The chunk is queued before any send is tried. While disconnected, the drain does nothing
        ' and returns False, and the chunk waits for the connected handler to send it.
        m_qData.Enqueue(aby)
        Return SendQueuedReceivedDataToLocalApp()
    End Function

    Private Function Disconnect() As Boolean Implements ITargetNet.Disconnect
        Return TcpDisconnect()
    End Function

    ''' <summary>
    ''' Through the interface this returns InstanceName, which gains the TCP index and remote
    ''' endpoint after connecting.
    ''' </summary>
    Private Shadows Function ToString() As String Implements ITargetNet.ToString
        Return InstanceName
    End Function

    Private ReadOnly Property SocketIndex As String Implements ITargetNet.SocketIndex
        Get
            Return CStr(Tcp.index)
        End Get
    End Property

    Public ReadOnly Property LocalHost As String Implements ITargetNet.LocalHost
        Get
            Return Tcp.LocalHost
        End Get
    End Property

    Public ReadOnly Property LocalIP As String Implements ITargetNet.LocalIP
        Get
            Return Tcp.LocalIP
        End Get
    End Property

    Public ReadOnly Property LocalPort As Integer Implements ITargetNet.LocalPort
        Get
            Return Tcp.LocalPort
        End Get
    End Property

    Public ReadOnly Property RemoteIP As String Implements ITargetNet.RemoteIP
        Get
            Return Tcp.RemoteIP
        End Get
    End Property

    Public ReadOnly Property RemotePort As Integer Implements ITargetNet.RemotePort
        Get
            Return Tcp.RemotePort
        End Get
    End Property

    Private ReadOnly Property RemoteDnsName As String Implements ITargetNet.RemoteDnsName
        Get
            ' MyBase is needed because this property has the same name as the base member it
            ' reads.
            Return MyBase.RemoteDnsName
        End Get
    End Property

    Private ReadOnly Property QueueSizeSend As Integer Implements ITargetNet.QueueSizeSend
        Get
            ' Counts queued chunks, not bytes.
            Return m_qData.Count
        End Get
    End Property

    Private ReadOnly Property BytesReceived As Long Implements ITargetNet.BytesReceived
        Get
            Return m_i64BytesReceived
        End Get
    End Property

    Private Sub EventhandlerDnsResultLocal(sender As TelveRen.ctlDnsHostName, hostnamestatus As TelveRen.ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
        RaiseEvent ITargetNet_evDnsResultLocal(Me, hostnamestatus, sIpa, sDnsName)
    End Sub

    Private Sub EventhandlerDnsResultRemote(sender As TelveRen.ctlDnsHostName, hostnamestatus As TelveRen.ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
        RaiseEvent ITargetNet_evDnsResultRemote(Me, hostnamestatus, sIpa, sDnsName)
    End Sub

    Private Sub EventhandlerTcpConnected()

        ' Example: "TargetNetTcp[2]" on socket index 5 becomes "TargetNetTcp[2].TCP[5] " followed
        ' by the remote endpoint description.
        InstanceName = InstanceName & ".TCP[" & Tcp.index & "] " & RemoteRcpEndpointDescription
        TcpDisableLogging()

        MideVia_Msg(Me, MSGLEVEL.eTrace, InstanceName, "TCP connected", "", Nothing, "", "", MSG_ACCEPTSTAT.eNotCriticalStop, True, True)

        ' The backlog is drained before evConnected is raised, so data queued while connecting
        ' leaves ahead of anything a subscriber sends in response.
        SendQueuedReceivedDataToLocalApp()

        RaiseEvent ITargetNet_evConnected(Me)
    End Sub

    Private Sub EventhandlerTcpIncomingData(ByRef abyData() As Byte, ByRef bIsThisForMe As Boolean)
        ' Empty chunks are only logged: no event is raised and bIsThisForMe is left as the raiser
        ' passed it.
        If abyData.Length = 0 Then
            MideVia_Msg(Me, MSGLEVEL.eDebug, InstanceName, "0 byte packet received", "", Nothing, "", "", MSG_ACCEPTSTAT.eNotCriticalStop, True, True)
        Else
            RaiseEvent ITargetNet_evDataReceived(Me, abyData)
            ' The flag is set only after subscribers have had the data, telling the raiser through
            ' the ByRef parameter that the bytes were taken.
            bIsThisForMe = True
        End If
    End Sub

    Private Sub EventhandlerTcpSent(iCnt As Integer)
        ' Only this total grows here; BytesReceived reports m_i64BytesReceived, which the drain
        ' updates.
        m_i64BytesReceivedX += iCnt
    End Sub

    Private Sub EventhandlerNetworkError(Sender As Object, oNetworkError As TelveRen.cNetworkError)
        ' The error is marked as handled by this instance before it is logged and passed on to
        ' interface subscribers.
        oNetworkError.ThisErrorWasHandledBy(Me)
        MideVia_Msg(Me, MSGLEVEL.eDebug, InstanceName & ": " & oNetworkError.Caller, oNetworkError.ErrorDescription, "", Nothing, "", "", MSG_ACCEPTSTAT.eNotCriticalStop, True, True)

        RaiseEvent ITargetNet_evNetworkError(Me, oNetworkError)
    End Sub

    Private Sub EventhandlerClosed()
        MideVia_Msg(Me, MSGLEVEL.eTrace, InstanceName, "TCP disconnected", "", Nothing, "", "", MSG_ACCEPTSTAT.eNotCriticalStop, True, True)
        RaiseEvent ITargetNet_evClosed(Me)
    End Sub

    Private Function SendQueuedReceivedDataToLocalApp() As Boolean
        ' Stays False when there is no socket or it is not connected, and in that case the queue
        ' is left untouched.
        Dim b As Boolean = False
        If Tcp Is Nothing Then
        ElseIf Tcp.IsConnected = False Then
        Else
            ' Once connected the result is True unless at least one chunk is rejected during this
            ' drain.
            b = True
            Dim aby As Byte() = Nothing
            ' Drains until empty, including chunks enqueued from other threads during the loop. One
            ' drain at a time, so chunks leave in order. A rejected chunk is logged and not put back;
            ' later chunks are still tried.
            SyncLock m_qData
                While m_qData.TryDequeue(aby)
                    If TcpSend(aby) Then
                        ' Only accepted chunks are counted: chunks of 10 and 20 bytes that both
                        ' send add 30, and the system monitor is told once per chunk.
                        m_i64BytesReceived += aby.Length
                        frmSystemMonitor.DataBytesReceived(Me, aby.Length)
                    Else
                        b = False
                        MideVia_Msg(Me, MSGLEVEL.eDebug, InstanceName, "Cannot send " & aby.Length & " bytes to local application", "", Nothing, "", "", MSG_ACCEPTSTAT.eNotCriticalStop, True, True)
                    End If
                End While
            End SyncLock
        End If
        Return b
    End Function

End Class
End Namespace
