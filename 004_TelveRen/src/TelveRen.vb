Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Imports MellaVik

''' <summary>
''' The network managers every part uses: TcpMgr listens and hands accepted connections on, UdpMgr opens UDP sockets,
''' and f_ml gives the texts of this library.
''' </summary>
Public Module TelveRen

  Public ReadOnly TcpMgr As New cTcpMgr
  Public ReadOnly UdpMgr As New cUdpMgr
  Friend ReadOnly f_ml As New cMultiLang

  ''' <summary>
  ''' The IP address itself, or the first one of the host name, IPv4 preferred.
  ''' </summary>
  Friend Function ResolveIpa(sHost As String) As IPAddress
    Dim oIpa As IPAddress = Nothing
    If IPAddress.TryParse(sHost, oIpa) Then Return oIpa
    Return Dns.GetHostAddresses(sHost).OrderBy(Function(a) a.AddressFamily <> AddressFamily.InterNetwork).First
  End Function

End Module

''' <summary>
''' Listens on TCP ports. Each accepted connection passes the global and the listener's IP filter; on a port with a
''' claim time (Listen's i64RcpTimeoutSec &gt; 0) the protocol objects from evAddRcpModules are attached to it and
''' offered its bytes until one claims it. Then evTcpAccepted is raised and the connection starts receiving.
''' All events come on the UI thread of the code that called Listen.
''' </summary>
Public Class cTcpMgr

  Public Event evAddRcpModules(loIRcp As List(Of IRcp))
  Public Event evCheckIpAddressX(sender As ctlTcpRcp, cep As IPEndPoint, ByRef bOk As Boolean)
  Public Event evTcpAccepted(oTcp As ctlTcpRcp)
  Public Event evError(sender As ctlTcpRcp, ByRef sErrMsg As String)

  Private m_iMaxTcpConnections As Integer = 0
  Friend m_iTcpConnections As Integer = 0

  ''' <summary>
  ''' The accepted connections open now, and their limit; shown by the programs' TCP manager button.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return "Accepted TCP connections open: " & m_iTcpConnections & If(m_iMaxTcpConnections > 0, " (at most " & m_iMaxTcpConnections & ")", "")
  End Function

#Region "Init, Listen"

  ''' <summary>
  ''' iMaxTcpConnections limits the accepted connections that are open at the same time; 0 sets no limit.
  ''' </summary>
  Public Sub Init(oOwner As Object, iMaxTcpConnections As Integer)
    m_iMaxTcpConnections = iMaxTcpConnections
  End Sub

  ''' <summary>
  ''' Listens on the port of the IP address ("0.0.0.0" for all), or returns Nothing when it can't.
  ''' bResolveDns: accepted connections look up the DNS names of both ends (evDnsResultRemote/Local).
  ''' i64RcpTimeoutSec: &gt; 0 offers each connection to the protocol objects of evAddRcpModules, and closes it
  ''' when none has claimed it after so many seconds; 0 leaves the connection to the handlers of evTcpAccepted.
  ''' </summary>
  Public Function Listen(sPort As String, sIpa As String, Optional bResolveDns As Boolean = True, Optional i64RcpTimeoutSec As Long = 0) As ctlTcpRcp
    Dim oIpa As IPAddress = Nothing
    Dim iPort As Integer = MideVia_String2Int32(sPort)
    If Not IPAddress.TryParse(Trim(sIpa), oIpa) OrElse iPort < 1 OrElse iPort > 65535 Then Return Nothing

    Dim oTcp As New ctlTcpRcp
    If oTcp.Listen(oIpa, iPort, bResolveDns, i64RcpTimeoutSec) Then Return oTcp
    oTcp.Dispose()
    Return Nothing
  End Function
#End Region 'Init, Listen

#Region "Accept"

  Friend Sub Accepted(oListen As ctlTcpRcp, oTcp As ctlTcpRcp, cep As IPEndPoint)
    Dim bOk As Boolean = True
    RaiseEvent evCheckIpAddressX(oListen, cep, bOk)
    If bOk Then oListen.CheckIpAddress(cep, bOk)
    If Not bOk Then
      oTcp.Close("rejected by IP address check", False)
      Exit Sub
    End If
    If m_iMaxTcpConnections > 0 AndAlso m_iTcpConnections > m_iMaxTcpConnections Then
      oTcp.Close("rejected, more than " & m_iMaxTcpConnections & " TCP connections", False)
      RaiseError(oListen, "Connection from " & cep.ToString & " rejected: the limit of " & m_iMaxTcpConnections & " TCP connections is reached")
      Exit Sub
    End If

    If oListen.RcpTimeoutSec > 0 Then
      Dim loIRcp As New List(Of IRcp)
      RaiseEvent evAddRcpModules(loIRcp)
      For Each oIRcp As IRcp In loIRcp
        oIRcp.AttachTcp(oTcp)
      Next
    End If
    RaiseEvent evTcpAccepted(oTcp)
    oTcp.StartAccepted()
  End Sub

  Friend Sub RaiseError(sender As ctlTcpRcp, sErrMsg As String)
    LogMgr.LogMsg(sender, sErrMsg, LOGLEVEL.ERR02)
    RaiseEvent evError(sender, sErrMsg)
  End Sub
#End Region 'Accept

End Class

''' <summary>
''' Opens UDP sockets.
''' </summary>
Public Class cUdpMgr

  ''' <summary>
  ''' A UDP socket on a free local port for the remote address and port, or Nothing when it can't be opened.
  ''' </summary>
  Public Function Connect(sIpAddress As String, sPort As String, sInstanceName As String) As ctlUdpSock
    Dim oUdp As New ctlUdpSock
    If oUdp.Connect(sIpAddress, MideVia_String2Int32(sPort), sInstanceName) Then Return oUdp
    oUdp.Dispose()
    Return Nothing
  End Function

End Class

''' <summary>
''' The texts of this library by id; %0, %1 ... are replaced by the arguments.
''' </summary>
Friend Class cMultiLang

  Public Function GetText(iId As Integer, sDefault As String, ParamArray asArgs() As String) As String
    Return MultiLang_Text(iId, sDefault, asArgs)
  End Function

  Public Function GetRow(iId As Integer, sDefault As String) As String
    Return MultiLang_Text(iId, sDefault)
  End Function

End Class
