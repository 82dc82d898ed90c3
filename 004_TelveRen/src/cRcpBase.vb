Option Strict Off
Option Explicit On

Imports System.Net
Imports MellaVik

''' <summary>
''' A protocol object that TcpMgr can hand an accepted connection to.
''' </summary>
Public Interface IRcp
  Sub AttachTcp(oTcp As ctlTcpRcp)
End Interface

''' <summary>
''' Base of every protocol object on one TCP connection: an outgoing one (TcpConnect) or an accepted one (AttachTcp).
''' Its events come on the UI thread; a disposed object gets none.
''' </summary>
Public Class cRcpBase : Inherits MellaVik.cMideViaClass : Implements IRcp

  Public Enum DISCONNECTREASON As Integer
    DCR_LOGOUTOK = 0
    DCR_LOGOUTFORCED = 1
    DCR_CMDTIMEOUT = 2
    DCR_TCPERROR = 3
    DCR_TCPCLOSED = 4
  End Enum

  Public Event evTcpConnected()
  Public Event evTcpIncomingBytes(ByRef abyData() As Byte, ByRef bThisIsForMe As Boolean)
  Public Event evTcpIncomingData(ByRef sData As String, ByRef bThisIsForMe As Boolean)
  Public Event evTcpSent(iCnt As Integer)
  Public Event evTcpClosed()
  Public Event evNetworkError(Sender As Object, oNetworkError As cNetworkError)
  Public Event evTcpAesDecoderStatus(iTcpIdx As Integer, iAesPacketsDecoded As Integer, iAesBytesDecoded As Integer, iAesBytesWaiting As Integer, iAesNextPacketLength As Integer)
  Public Event evDnsResultLocal(sender As ctlDnsHostName, hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
  Public Event evDnsResultRemote(sender As ctlDnsHostName, hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)

  ''' <summary>Status lines of each class layer; GetStatus joins them. Slot m_iMyStatusIdx is the TCP status.</summary>
  Protected p_losStatus As New List(Of String)
  Protected m_iMyStatusIdx As Integer
  Protected p_sRcpName As String = ""
  Protected p_sLocalRcpEndpoint As String = ""
  Protected p_sRemoteRcpEndpoint As String = ""
  Protected p_sLocalHostName As String = Environment.MachineName
  Protected p_sRemoteHostName As String = ""
  Protected p_bDisconnecting As Boolean = False

  Private m_oTcp As ctlTcpRcp
  Private ReadOnly m_oTcpInfo As New cTcpInfo
  Private m_bTcpLogging As Boolean = True

#Region "New, Dispose"

  Public Sub New()
    MyBase.New()
    p_sLocalRcpEndpoint = Me.GetType.Name
    m_iMyStatusIdx = p_losStatus.Count
    p_losStatus.Add("")
  End Sub

  ''' <summary>
  ''' bTcpLogging: every packet is logged until TcpDisableLogging is called.
  ''' </summary>
  Public Sub New(sLocalRcpEndpoint As String, sRcpName As String, bTcpLogging As Boolean)
    Me.New()
    p_sLocalRcpEndpoint = sLocalRcpEndpoint
    p_sRcpName = sRcpName
    m_bTcpLogging = bTcpLogging
  End Sub

  Private Sub cRcpBase_evDispose() Handles Me.evDispose
    If m_oTcp IsNot Nothing Then m_oTcp.Detach(Me)
  End Sub
#End Region 'New, Dispose

#Region "TcpConnect, AttachTcp, TcpSend, TcpDisconnect"

  ''' <summary>
  ''' Starts connecting; True means in progress, and evTcpConnected or evNetworkError follows.
  ''' oLocalCep: an IPEndPoint to send from, or Nothing. bResolveDns: look up the DNS names of both ends.
  ''' </summary>
  Public Function TcpConnect(sIp As String, sPort As String, Optional oLocalCep As Object = Nothing, Optional bResolveDns As Boolean = True) As Boolean
    Dim iPort As Integer = MideVia_String2Int32(sPort)
    If IsDisposed OrElse Len(sIp) = 0 OrElse iPort < 1 OrElse iPort > 65535 Then Return False
    If m_oTcp IsNot Nothing Then m_oTcp.Detach(Me)

    Dim oIpa As IPAddress = Nothing
    Dim sDnsName As String = If(IPAddress.TryParse(sIp, oIpa), p_sRemoteHostName, sIp)
    m_oTcpInfo.Init(sIp, iPort, sDnsName, True)
    p_bDisconnecting = False
    m_oTcp = New ctlTcpRcp
    m_oTcp.Attach(Me)
    p_losStatus(m_iMyStatusIdx) = "TCP connecting to " & sIp & ":" & iPort
    m_oTcp.Connect(sIp, iPort, oLocalCep, bResolveDns, sDnsName)
    Return True
  End Function

  ''' <summary>
  ''' Takes part in an accepted connection (called by TcpMgr, or by a class that is handed one).
  ''' </summary>
  Public Sub AttachTcp(oTcp As ctlTcpRcp) Implements IRcp.AttachTcp
    If IsDisposed Then Exit Sub
    If m_oTcp IsNot Nothing Then m_oTcp.Detach(Me)
    m_oTcp = oTcp
    m_oTcpInfo.Init(oTcp.RemoteIP, oTcp.RemotePort, oTcp.RemoteHost, False)
    m_oTcpInfo.SetLocal(oTcp.LocalIP, oTcp.LocalPort)
    p_bDisconnecting = False
    p_losStatus(m_iMyStatusIdx) = "TCP connected from " & oTcp.RemoteIP & ":" & oTcp.RemotePort
    oTcp.Attach(Me)
  End Sub

  ''' <summary>
  ''' Another protocol object claimed the connection.
  ''' </summary>
  Friend Sub DetachTcp()
    m_oTcp = Nothing
  End Sub

  Public Function TcpSend(aby() As Byte) As Boolean
    If IsDisposed OrElse m_oTcp Is Nothing Then Return False
    If m_bTcpLogging Then LogMgr.LogMsg(Me, Function() InstanceName & " sends " & aby.Length & " bytes to " & RemoteRcpEndpointDescription)
    Return m_oTcp.Send(aby)
  End Function

  Public Function TcpSend(s As String) As Boolean
    Return TcpSend(System.Text.Encoding.Default.GetBytes(s))
  End Function

  ''' <summary>
  ''' Closes the connection after the queued data; evTcpClosed follows. False when there is none to close.
  ''' </summary>
  Public Function TcpDisconnect() As Boolean
    If m_oTcp Is Nothing OrElse m_oTcp.IsDisposed Then Return False
    p_bDisconnecting = True
    m_oTcp.Disconnect(True)
    Return True
  End Function

  Public Sub TcpDisableLogging()
    m_bTcpLogging = False
  End Sub

  Public Function IsTcpConnected() As Boolean
    Return m_oTcp IsNot Nothing AndAlso m_oTcp.IsConnected
  End Function
#End Region 'TcpConnect, AttachTcp, TcpSend, TcpDisconnect

#Region "From ctlTcpRcp"

  Friend Sub TcpConnected()
    If IsDisposed Then Exit Sub
    m_oTcpInfo.SetLocal(m_oTcp.LocalIP, m_oTcp.LocalPort)
    m_oTcpInfo.RemoteIpa = m_oTcp.RemoteIP
    p_losStatus(m_iMyStatusIdx) = "TCP connected to " & m_oTcp.RemoteIP & ":" & m_oTcp.RemotePort
    RaiseEvent evTcpConnected()
  End Sub

  Friend Sub TcpIncoming(aby() As Byte, ByRef bThisIsForMe As Boolean)
    If IsDisposed Then Exit Sub
    If m_bTcpLogging Then LogMgr.LogMsg(Me, Function() InstanceName & " receives " & aby.Length & " bytes from " & RemoteRcpEndpointDescription)
    RaiseEvent evTcpIncomingBytes(aby, bThisIsForMe)
    If evTcpIncomingDataEvent IsNot Nothing Then
      Dim sData As String = System.Text.Encoding.Default.GetString(aby)
      RaiseEvent evTcpIncomingData(sData, bThisIsForMe)
    End If
  End Sub

  Friend Sub TcpSent(iCnt As Integer)
    If Not IsDisposed Then RaiseEvent evTcpSent(iCnt)
  End Sub

  Friend Sub TcpClosed()
    If IsDisposed Then Exit Sub
    p_losStatus(m_iMyStatusIdx) = "TCP closed: " & m_oTcp.CloseInfo
    RaiseEvent evTcpClosed()
  End Sub

  ''' <summary>
  ''' An error that no handler marks as handled is logged here.
  ''' </summary>
  Friend Sub TcpNetworkError(oNetworkError As cNetworkError)
    If IsDisposed Then Exit Sub
    RaiseEvent evNetworkError(Me, oNetworkError)
    If Not oNetworkError.IsHandled Then LogMgr.LogMsg(Me, InstanceName & ": " & oNetworkError.ToString, LOGLEVEL.ERR02)
  End Sub

  Friend Sub TcpAesDecoderStatus(iTcpIdx As Integer, iAesPacketsDecoded As Integer, iAesBytesDecoded As Integer, iAesBytesWaiting As Integer, iAesNextPacketLength As Integer)
    If Not IsDisposed Then RaiseEvent evTcpAesDecoderStatus(iTcpIdx, iAesPacketsDecoded, iAesBytesDecoded, iAesBytesWaiting, iAesNextPacketLength)
  End Sub

  Friend Sub TcpDnsResult(bRemote As Boolean, sender As ctlDnsHostName, eStat As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
    If IsDisposed Then Exit Sub
    If bRemote Then
      If Len(sDnsName) Then
        m_oTcpInfo.RemoteDnsName = sDnsName
        p_sRemoteHostName = sDnsName
      End If
      RaiseEvent evDnsResultRemote(sender, eStat, sIpa, sDnsName)
    Else
      If Len(sDnsName) Then p_sLocalHostName = sDnsName
      RaiseEvent evDnsResultLocal(sender, eStat, sIpa, sDnsName)
    End If
  End Sub
#End Region 'From ctlTcpRcp

#Region "Properties, Status"

  ''' <summary>The connection, or Nothing before TcpConnect/AttachTcp; after the close it still tells CloseInfo.</summary>
  Public ReadOnly Property Tcp As ctlTcpRcp
    Get
      Return m_oTcp
    End Get
  End Property

  ''' <summary>The endpoints of the last connection; it stays readable after the close.</summary>
  Public ReadOnly Property TcpInfo As cTcpInfo
    Get
      Return m_oTcpInfo
    End Get
  End Property

  Public ReadOnly Property TcpIndex As String
    Get
      Return If(m_oTcp Is Nothing, "", CStr(m_oTcp.index))
    End Get
  End Property

  Public ReadOnly Property RemoteDnsName As String
    Get
      Return m_oTcpInfo.RemoteDnsName
    End Get
  End Property

  ''' <summary>"endpoint@host(ip:port)" of this end.</summary>
  Public ReadOnly Property LocalRcpEndpointDescription As String
    Get
      Return p_sLocalRcpEndpoint & "@" & p_sLocalHostName & "(" & m_oTcpInfo.LocalIpa & ":" & m_oTcpInfo.LocalPort & ")"
    End Get
  End Property

  ''' <summary>"endpoint@dnsname(ip:port)" of the remote end; the endpoint is the protocol name until the remote one is known.</summary>
  Public ReadOnly Property RemoteRcpEndpointDescription As String
    Get
      Return RemoteRcpEndpoint() & "(" & m_oTcpInfo.RemoteIpa & ":" & m_oTcpInfo.RemotePort & ")"
    End Get
  End Property

  Public ReadOnly Property RemoteRcpEndpointDescriptionWithoutPort As String
    Get
      Return RemoteRcpEndpoint() & "(" & m_oTcpInfo.RemoteIpa & ")"
    End Get
  End Property

  Private Function RemoteRcpEndpoint() As String
    Return If(Len(p_sRemoteRcpEndpoint), p_sRemoteRcpEndpoint, p_sRcpName) & "@" & m_oTcpInfo.RemoteDnsName
  End Function

  ''' <summary>
  ''' The status line of one class layer, or with -1 all non-empty ones.
  ''' </summary>
  Public Function GetStatus(Optional iIdx As Integer = -1) As String
    If iIdx >= 0 AndAlso iIdx < p_losStatus.Count Then Return p_losStatus(iIdx)
    Return String.Join("; ", p_losStatus.Where(Function(s) Len(s) > 0))
  End Function
#End Region 'Properties, Status

End Class

''' <summary>
''' The endpoints of a protocol object's connection.
''' </summary>
Public Class cTcpInfo

  Public Property RemoteIpa As String = ""
  Public Property RemotePort As Integer = 0
  Public Property RemoteDnsName As String = ""
  Public Property LocalIpa As String = ""
  Public Property LocalPort As Integer = 0
  Private m_bOutgoing As Boolean = False

  Friend Sub Init(sRemoteIpa As String, iRemotePort As Integer, sRemoteDnsName As String, bOutgoing As Boolean)
    RemoteIpa = sRemoteIpa
    RemotePort = iRemotePort
    RemoteDnsName = If(sRemoteDnsName, "")
    LocalIpa = ""
    LocalPort = 0
    m_bOutgoing = bOutgoing
  End Sub

  Friend Sub SetLocal(sLocalIpa As String, iLocalPort As Integer)
    LocalIpa = sLocalIpa
    LocalPort = iLocalPort
  End Sub

  ''' <summary>
  ''' Which way the connection was made: "-->" outgoing, "<--" incoming; with iStyle 1 the words.
  ''' </summary>
  Public Function DirectionToken(Optional iStyle As Integer = 0) As String
    If iStyle = 1 Then Return If(m_bOutgoing, "outgoing", "incoming")
    Return If(m_bOutgoing, "-->", "<--")
  End Function

End Class
