' Defines the contract for a network endpoint: connect to an address and port, send bytes,
' disconnect, and report connection, DNS results, received data, errors and closing through events
' that pass the endpoint itself as sender. Read-only properties expose the local and remote
' endpoint details, the pending send queue and a received-byte total.
Imports System.Collections.Concurrent

Namespace BelriTecTcp_Client
Public Interface ITargetNet

    Inherits IDisposable

    Event evConnected(sender As ITargetNet)
    ''' <summary>
    ''' Both DNS events pass the address and name ByRef, so a handler can change the strings seen by
    ''' the raiser.
    ''' </summary>
    Event evDnsResultLocal(sender As ITargetNet, hostnamestatus As TelveRen.ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
    Event evDnsResultRemote(sender As ITargetNet, hostnamestatus As TelveRen.ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
    Event evDataReceived(sender As ITargetNet, aby As Byte())

    Event evNetworkError(sender As ITargetNet, oNetworkError As TelveRen.cNetworkError)
    Event evClosed(sender As ITargetNet)

    Function Connect(sIpAddress As String, sIpPort As String) As Boolean
    Function Send(aby As Byte()) As Boolean
    Function Disconnect() As Boolean
    Overloads Function ToString() As String
    ReadOnly Property SocketIndex As String

    ReadOnly Property LocalHost As String
    ReadOnly Property LocalIP As String
    ReadOnly Property LocalPort As Integer
    ReadOnly Property RemoteIP As String
    ReadOnly Property RemotePort As Integer
    ReadOnly Property RemoteDnsName As String


    ReadOnly Property QueueSizeSend As Integer

    ReadOnly Property BytesReceived As Long
End Interface
End Namespace
