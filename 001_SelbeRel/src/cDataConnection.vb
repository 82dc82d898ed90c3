' Relays one incoming TCP connection to a relay-side data connection and back. Bytes from the
' source side are queued and flushed to the relay side once it exists and reports a TCP
' connection; bytes from the relay side go straight back to the source. The flush runs after each
' received chunk, after the relay side is accepted, and on every timer-manager tick. When either
' side is disposed, this object is disposed too, which disconnects both sides and raises
' evDisposed with the grid row it was given.
Imports System.Collections.Concurrent
Imports TelveRen
Imports MellaVik.MellaVik

Public Class cDataConnection
  Inherits MellaVik.cMideViaClass

  ''' <summary>
  ''' Shared across all instances and bumped once per constructor call, so the first connection gets
  ''' index 1, the second 2, and so on.
  ''' </summary>
  Private Shared sh_iCnt As Integer = 0
  Private ReadOnly m_iIdx As Integer
  Private m_oRow As DataGridViewRow
  Private ReadOnly m_oForwardJob As cForwardJob
  ''' <summary>
  ''' WithEvents so that the Handles clauses below receive this source-side connection's data, DNS
  ''' and dispose events.
  ''' </summary>
  Private WithEvents m_oSrcNet As cSrcNet
  ''' <summary>
  ''' Stays Nothing until AcceptDataConnectionFromClient runs, so every property that reads it
  ''' checks for Nothing first and returns "" or 0.
  ''' </summary>
  Private WithEvents m_oRcpSvrData As cRcpSvrData = Nothing
  ''' <summary>
  ''' Holds source bytes that arrive before the relay side can take them; a ConcurrentQueue allows
  ''' enqueue and dequeue without a separate lock.
  ''' </summary>
  Private ReadOnly m_qData As New ConcurrentQueue(Of Byte())

  Public Sub New(ByVal oForwardJob As cForwardJob, oTcp As TelveRen.ctlTcpRcp)
    MyBase.New()
    sh_iCnt = sh_iCnt + 1
    m_iIdx = sh_iCnt
    MyBase.InstanceName = "DataConnection[" & m_iIdx & "]" : Me.m_oForwardJob = oForwardJob

    Me.m_oForwardJob.TieDataConnection(Me)
    ' Records this socket's local IP on the forward job as its server address.
    m_oSrcNet = New cSrcNet(oTcp) : oForwardJob.ServerIpa = m_oSrcNet.LocalIP
    oForwardJob.RcpSvrCtrl.AddDataConnection(Me, oForwardJob, m_oSrcNet.RemoteIP, m_oSrcNet.RemoteHost)

    ' ToString here shows no relay part yet, because m_oRcpSvrData is still Nothing.
    MellaVik.MideVia_Msg(Me, ACCMSGLVL_INFO, MyBase.InstanceName, "Incoming connection (" & m_oSrcNet.ToString & ") forwarded: " & ToString)
    TimerMgr.Subscribe(Me, MellaVik.frmTimerMgr.TIMER_TYPE.ACCTMR_100MS)
  End Sub

  ''' <summary>
  ''' The row passed on may be Nothing if oRow was never set.
  ''' </summary>
  Private Sub Me_evDispose() Handles Me.evDispose
    m_oSrcNet.Disconnect() : If (m_oRcpSvrData IsNot Nothing) Then m_oRcpSvrData.Disconnect()
    RaiseEvent evDisposed(Me, m_oRow)
  End Sub

  Public WriteOnly Property oRow As DataGridViewRow
    Set(value As DataGridViewRow)
      m_oRow = value
    End Set
  End Property


  Public Event evDataConnectionEstablished(ByVal oDataConnection As cDataConnection)
  Public Event evAnnounceNetworkError(ByVal oDataConnection As cDataConnection, oNetworkError As TelveRen.cNetworkError)
  Public Event evSelectForwardJob()
  Public Event evSrcNetDnsResultRemote(ByVal oDataConnection As cDataConnection, oForwardJob As cForwardJob, hostnamestatus As TelveRen.ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
  Public Event evDisposed(ByVal oDataConnection As cDataConnection, oRow As DataGridViewRow)

  Public ReadOnly Property SrcNetRemoteHost() As String
    Get
      Return m_oSrcNet.RemoteHost()
    End Get
  End Property
  Public ReadOnly Property SrcNetRemoteIP() As String
    Get
      Return m_oSrcNet.RemoteIP()
    End Get
  End Property
  Public ReadOnly Property SrcNetRemotePort() As String
    Get
      Return m_oSrcNet.RemotePort()
    End Get
  End Property
  Public ReadOnly Property SrcNetLocalHost() As String
    Get
      Return m_oSrcNet.LocalHost()
    End Get
  End Property
  Public ReadOnly Property SrcNetLocalIP() As String
    Get
      Return m_oSrcNet.LocalIP()
    End Get
  End Property
  Public ReadOnly Property SrcNetLocalPort() As String
    Get
      Return m_oSrcNet.LocalPort()
    End Get
  End Property
  Public ReadOnly Property SrcNetBytesSent As Long
    Get
      Return m_oSrcNet.BytesSent()
    End Get
  End Property
  Public ReadOnly Property SrcNetBytesReceived As Long
    Get
      Return m_oSrcNet.BytesReceived()
    End Get
  End Property

  ''' <summary>
  ''' The DataConnection properties report the relay side and fall back to "" or 0 until a relay
  ''' connection is accepted.
  ''' </summary>
  Public ReadOnly Property DataConnectionStatusSymbol() As String
    Get
      Return If(m_oRcpSvrData Is Nothing, "", m_oRcpSvrData.TcpStatusSymbol)
    End Get
  End Property
  Public ReadOnly Property DataConnectionLocalDns() As String
    Get
      Return If(m_oRcpSvrData Is Nothing, "", m_oRcpSvrData.LocalHost)
    End Get
  End Property
  Public ReadOnly Property DataConnectionLocalIpa() As String
    Get
      Return If(m_oRcpSvrData Is Nothing, "", m_oRcpSvrData.LocalIP)
    End Get
  End Property
  Public ReadOnly Property DataConnectionLocalPort() As Integer
    Get
      Return If(m_oRcpSvrData Is Nothing, 0, m_oRcpSvrData.LocalPort)
    End Get
  End Property
  Public ReadOnly Property DataConnectionRemotePort() As Integer
    Get
      Return If(m_oRcpSvrData Is Nothing, 0, m_oRcpSvrData.RemotePort)
    End Get
  End Property

  Public ReadOnly Property DataConnectionRemoteHost() As String
    Get
      Return If(m_oRcpSvrData Is Nothing, "", m_oRcpSvrData.RemoteDnsName)
    End Get
  End Property
  Public ReadOnly Property DataConnectionRemoteIpa() As String
    Get
      Return If(m_oRcpSvrData Is Nothing, "", m_oRcpSvrData.RemoteIpa)
    End Get
  End Property

  Public Overrides Function ToString() As String
    Dim sRcpSvrData As String = If(m_oRcpSvrData Is Nothing, "", " --> " & m_oRcpSvrData.TcpInfo.LocalPort & ") <-" & m_oRcpSvrData.TcpStatusSymbol & "- " &
        m_oForwardJob.RcpSvrCtrl.RemoteMachineName & "@" & m_oRcpSvrData.TcpInfo.RemoteDnsName & "(" & m_oRcpSvrData.TcpInfo.RemoteIpa & ":" & m_oRcpSvrData.TcpInfo.RemotePort)
    Return "DC[" & m_iIdx & "]@FJ[" & m_oForwardJob.Index & "]: " & SrcNetRemoteHost() & "(" & SrcNetRemoteIP() & ":" & SrcNetRemotePort() & ") --> " & System.Environment.MachineName & "@" & SrcNetLocalHost() & "(" & SrcNetLocalIP() & ":" & SrcNetLocalPort() & sRcpSvrData & ") --> " & m_oForwardJob.Params.DstIpa & ":" & m_oForwardJob.Params.DstPort
  End Function

  Public ReadOnly Property Index As Integer
    Get
      Return m_iIdx
    End Get
  End Property

  Public ReadOnly Property QueueSize As Integer
    Get
      Return m_qData.Count
    End Get
  End Property

  ''' <summary>
  ''' Sends a "connect OK, target=ip:port" line first, and only if that send succeeds does it flush
  ''' queued source bytes, notify the table and raise the event. On failure it returns False, but
  ''' the relay reference stays assigned.
  ''' </summary>
  Public Function AcceptDataConnectionFromClient(ByVal oRcpSvrData As cRcpSvrData) As Boolean
    m_oRcpSvrData = oRcpSvrData

    If m_oRcpSvrData.Send(System.Text.Encoding.Default.GetBytes("connect OK, target=" & m_oForwardJob.Params.DstIpa & ":" & m_oForwardJob.Params.DstPort & vbCrLf)) Then
      SendQueuedData()
      frmMain.DataConnectionTable.DataConnectionAccepted(Me)
      RaiseEvent evDataConnectionEstablished(Me)
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' The event is raised before disconnecting, so handlers still see both sides connected; the
  ''' reason names the relay endpoint only when one is set.
  ''' </summary>
  Public Sub AnnounceNetworkError(oNetworkError As TelveRen.cNetworkError)
    RaiseEvent evAnnounceNetworkError(Me, oNetworkError)
    Dim sReason As String = "NetworkError announced" & If(m_oRcpSvrData Is Nothing, "", " from " & m_oRcpSvrData.RemoteRcpEndpointDescriptionWithoutPort) & ": " & oNetworkError.ToString
    Disconnect(sReason)
  End Sub

  Public Sub SelectForwardJob()
    RaiseEvent evSelectForwardJob()
  End Sub

  ''' <summary>
  ''' sReason is only logged, never changed, despite being ByRef.
  ''' </summary>
  Public Sub Disconnect(ByRef sReason As String)
    MideVia_Msg(Me, ACCMSGLVL_INFO, MyBase.InstanceName, sReason)
    m_oSrcNet.Disconnect() : If (m_oRcpSvrData IsNot Nothing) Then m_oRcpSvrData.Disconnect()
  End Sub

  Private Sub m_oSrcNet_evSrcNetDnsResultRemote(hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String) Handles m_oSrcNet.evSrcNetDnsResultRemote
    RaiseEvent evSrcNetDnsResultRemote(Me, m_oForwardJob, hostnamestatus, sIpa, sDnsName)
  End Sub

  ''' <summary>
  ''' Bytes are always queued rather than sent directly, so a new chunk cannot overtake older ones
  ''' still waiting in the queue.
  ''' </summary>
  Private Sub m_oSrcNet_evBytesReceived(data() As Byte) Handles m_oSrcNet.evBytesReceived
    m_qData.Enqueue(data)
    SendQueuedData()
  End Sub

  Private Sub m_oSrcNet_evDisposed() Handles m_oSrcNet.evDisposed
    Dispose()
  End Sub

  ''' <summary>
  ''' The reverse direction is not queued: relay bytes are counted and sent to the source
  ''' immediately.
  ''' </summary>
  Private Sub m_oRcpSvrData_evDataBytesReceived(sender As cRcpSvrData, data() As Byte) Handles m_oRcpSvrData.evDataBytesReceived
    frmSystemMonitor.DataBytesReceived(Me, data.Length)
    m_oSrcNet.Send(data)
  End Sub

  Private Sub m_oRcpSvrData_evDisposed(sender As cRcpSvrData) Handles m_oRcpSvrData.evDisposed
    Dispose()
  End Sub

  ''' <summary>
  ''' The periodic flush delivers bytes that arrived while the relay side was absent or not yet
  ''' connected.
  ''' </summary>
  Private Sub Me_evTimer(eTimerType As MellaVik.frmTimerMgr.TIMER_TYPE, dblTimerValue As Double) Handles Me.evTimer
    SendQueuedData()
  End Sub

  ''' <summary>
  ''' Does nothing unless the relay exists and reports a connection; otherwise data stays queued.
  ''' Zero-length entries are logged as warnings and dropped instead of sent.
  ''' </summary>
  Private Sub SendQueuedData()
    If (m_oRcpSvrData IsNot Nothing AndAlso m_oRcpSvrData.IsTcpConnected) Then
      Dim data() As Byte = Nothing
      While (m_qData.TryDequeue(data))
        If (data.Length = 0) Then
          MideVia_Msg(Me, ACCMSGLVL_WRN, MyBase.InstanceName, "0 byte packet detected in Queue from " & SrcNetRemoteIP() & " on port " & SrcNetLocalPort())
        Else
          frmSystemMonitor.DataBytesSent(Me, data.Length)
          m_oRcpSvrData.Send(data)
        End If
      End While
    End If
  End Sub
End Class
