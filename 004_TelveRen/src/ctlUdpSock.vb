Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Imports MellaVik

''' <summary>
''' A UDP socket on a free local port for one remote address; it receives from anyone. Its events come on the UI
''' thread of the creator.
''' </summary>
Public Class ctlUdpSock : Inherits MellaVik.cMideViaClass

  Public Event evUdpDataArrival(sender As ctlUdpSock, aby() As Byte)
  Public Event evUdpSendComplete(sender As ctlUdpSock, iCnt As Integer)
  Public Event evNetworkError(sender As Object, oNetworkError As cNetworkError)

  ''' <summary>
  ''' Shared counter that numbers the instances from 1 upward; each number goes into InstanceName
  ''' and the index property.
  ''' </summary>
  Private Shared sh_iCnt As Integer = 0
  Private ReadOnly m_iIdx As Integer
  Private m_oSocket As Socket
  Private m_cepRemote As IPEndPoint
  Private m_sRemoteHostName As String = ""
  ''' <summary>
  ''' Buffer of 65536 bytes that every receive reuses; each datagram is copied out of it in the
  ''' callback before the next receive can start, because only one receive is pending at a time.
  ''' </summary>
  Private ReadOnly m_abyReceive(65535) As Byte

  Public Sub New()
    MyBase.New()
    sh_iCnt += 1
    m_iIdx = sh_iCnt
  End Sub

  ''' <summary>
  ''' Disposal closes the socket, so a pending receive ends and its late result is dropped by
  ''' Received.
  ''' </summary>
  Private Sub Me_evDispose() Handles Me.evDispose
    StopUdp()
  End Sub

#Region "Connect, Send, StopUdp"

  ''' <summary>
  ''' Binds a new socket and starts the receive loop; a failure is logged and gives False instead of
  ''' raising evNetworkError.
  ''' </summary>
  Friend Function Connect(sIpAddress As String, iPort As Integer, sInstanceName As String) As Boolean
    InstanceName = sInstanceName & ".UDP[" & m_iIdx & "]"
    Try
      Dim oIpa As IPAddress = ResolveIpa(sIpAddress)
      m_cepRemote = New IPEndPoint(oIpa, iPort)
      m_sRemoteHostName = sIpAddress
      m_oSocket = New Socket(oIpa.AddressFamily, SocketType.Dgram, ProtocolType.Udp)
      m_oSocket.Bind(New IPEndPoint(If(oIpa.AddressFamily = AddressFamily.InterNetworkV6, IPAddress.IPv6Any, IPAddress.Any), 0))
      BeginReceive()
      Return True
    Catch ex As Exception
      LogMgr.LogMsg(Me, InstanceName & ": UDP socket for " & sIpAddress & ":" & iPort & " failed: " & ex.Message, LOGLEVEL.ERR02)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Sends one datagram; evUdpSendComplete follows. False, with evNetworkError, when it fails.
  ''' </summary>
  Public Function Send(aby() As Byte, sIp As String, iPort As Integer, Optional bBroadcast As Boolean = False) As Boolean
    If m_oSocket Is Nothing Then Return False
    Try
      ' Set on every send, so one broadcast does not leave broadcasting on for later sends.
      m_oSocket.EnableBroadcast = bBroadcast
      ' The target is taken from the arguments; the endpoint from Connect is not used here.
      Dim iCnt As Integer = m_oSocket.SendTo(aby, New IPEndPoint(ResolveIpa(sIp), iPort))
      ' Posted, so the event comes after Send has returned True, and not at all if the object is
      ' disposed by then.
      PostToUiThread(Sub() If Not IsDisposed Then RaiseEvent evUdpSendComplete(Me, iCnt))
      Return True
    Catch ex As Exception
      RaiseError("Send", ex.Message)
      Return False
    End Try
  End Function

  Public Sub StopUdp()
    If m_oSocket Is Nothing Then Exit Sub
    ' Closing makes a pending EndReceive throw; Received ignores that error because m_oSocket no
    ' longer matches.
    m_oSocket.Close()
    m_oSocket = Nothing
  End Sub
#End Region 'Connect, Send, StopUdp

#Region "Receive"

  Private Sub BeginReceive()
    ' The local copy lets Received tell whether the callback belongs to the current socket.
    Dim oSocket As Socket = m_oSocket
    oSocket.BeginReceive(m_abyReceive, 0, m_abyReceive.Length, SocketFlags.None,
                         Sub(ar)
                           Dim aby() As Byte = Nothing
                           Dim sError As String = Nothing
                           Try
                             Dim iCnt As Integer = oSocket.EndReceive(ar)
                             ' A zero-length datagram gives an empty array (New Byte(-1)); five
                             ' bytes give indices 0 to 4.
                             aby = New Byte(iCnt - 1) {}
                             Array.Copy(m_abyReceive, aby, iCnt)
                           Catch ex As Exception
                             sError = ex.Message
                           End Try
                           PostToUiThread(Sub() Received(oSocket, aby, sError))
                         End Sub, Nothing)
  End Sub

  Private Sub Received(oSocket As Socket, aby() As Byte, sError As String)
    ' Drops results from a closed or replaced socket.
    If IsDisposed OrElse oSocket IsNot m_oSocket Then Exit Sub
    If sError IsNot Nothing Then
      RaiseError("Receive", sError)
      ' No new receive is started after an error, so receiving stops until Connect runs again.
      Exit Sub
    End If
    RaiseEvent evUdpDataArrival(Me, aby)
    ' The event handler may have called StopUdp, so the loop restarts only if a socket remains.
    If m_oSocket IsNot Nothing Then BeginReceive()
  End Sub

  Private Sub RaiseError(sCaller As String, sError As String)
    Dim oNetworkError As New cNetworkError(InstanceName & "." & sCaller, sError)
    RaiseEvent evNetworkError(Me, oNetworkError)
    ' Logged only when no handler set IsHandled.
    If Not oNetworkError.IsHandled Then LogMgr.LogMsg(Me, oNetworkError.ToString, LOGLEVEL.ERR02)
  End Sub
#End Region 'Receive

#Region "Properties"

  Public ReadOnly Property index As Integer
    Get
      Return m_iIdx
    End Get
  End Property

  Public ReadOnly Property LocalIP As String
    Get
      Return If(m_oSocket Is Nothing, "", CType(m_oSocket.LocalEndPoint, IPEndPoint).Address.ToString)
    End Get
  End Property

  Public ReadOnly Property LocalPort As Integer
    Get
      Return If(m_oSocket Is Nothing, 0, CType(m_oSocket.LocalEndPoint, IPEndPoint).Port)
    End Get
  End Property

  Public ReadOnly Property RemoteIP As String
    Get
      Return If(m_cepRemote Is Nothing, "", m_cepRemote.Address.ToString)
    End Get
  End Property

  Public ReadOnly Property RemotePort As Integer
    Get
      Return If(m_cepRemote Is Nothing, 0, m_cepRemote.Port)
    End Get
  End Property

  ''' <summary>The remote host as given to UdpMgr.Connect.</summary>
  Public ReadOnly Property RemoteHostName As String
    Get
      Return m_sRemoteHostName
    End Get
  End Property
#End Region 'Properties

End Class
