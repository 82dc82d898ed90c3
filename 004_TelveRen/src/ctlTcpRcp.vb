Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports MellaVik

''' <summary>
''' A TCP connection or listener. The protocol objects (cRcpBase) attached to a connection get its events; while more
''' than one is attached, incoming bytes are offered to each until one claims them with bThisIsForMe, and the others
''' are detached and disposed. Everything is raised on the UI thread of the creator; the next read starts only after
''' the last one is handled, so bytes arrive in order and a switch to AES takes effect exactly after the bytes seen.
''' 
''' AES (after ActivateAes, in both directions): the AES-256 key is the SHA-256 of the given key bytes. Each TcpSend
''' goes out as one packet: 4 bytes length (big-endian) of the rest, a random 16 bytes IV, and the data encrypted with
''' AES-CBC and PKCS7 padding. The receiver collects packets across reads and hands on each decoded packet.
''' </summary>
Public Class ctlTcpRcp : Inherits MellaVik.cMideViaClass

  ''' <summary>
  ''' Handlers set bOk through the reference; the value left in it after all handlers have run goes
  ''' back to the caller of CheckIpAddress.
  ''' </summary>
  Public Event evCheckIpAddress(sender As ctlTcpRcp, cep As IPEndPoint, ByRef bOk As Boolean)

  ''' <summary>
  ''' Shared by all instances. Each constructor takes the next value, so the first object is TCP[1].
  ''' The index shows in InstanceName and is passed to TcpAesDecoderStatus.
  ''' </summary>
  Private Shared sh_iCnt As Integer = 0
  Private ReadOnly m_iIdx As Integer
  Private m_oSocket As Socket
  Private m_bListener As Boolean = False
  Private m_bAccepted As Boolean = False
  Private m_bConnected As Boolean = False
  Private m_bClosed As Boolean = False
  Private m_bOutgoing As Boolean = False
  Private m_bResolveDns As Boolean = True
  ''' <summary>
  ''' Seconds an accepted connection may stay unclaimed by a protocol object; 0 or less starts no
  ''' claim timer. A listener copies it into every connection it accepts.
  ''' </summary>
  Private m_i64RcpTimeoutSec As Long = 0
  ''' <summary>
  ''' One-shot timer, set in StartAccepted and disposed and cleared in Claim and Close. ClaimTimeout
  ''' tests it for Nothing, so a callback posted just before a claim does nothing.
  ''' </summary>
  Private m_oClaimTimer As Threading.Timer
  Private m_sCloseInfo As String = ""
  Private m_sLocalHost As String = Environment.MachineName
  Private m_sRemoteHost As String = ""
  Private m_cepLocal As IPEndPoint
  Private m_cepRemote As IPEndPoint
  ''' <summary>
  ''' Loops over this list use ToArray copies, because a handler they call may attach, detach, claim
  ''' or dispose objects while the loop runs.
  ''' </summary>
  Private ReadOnly m_loRcp As New List(Of cRcpBase)
  ''' <summary>
  ''' Reused by every read. Only one read is outstanding at a time, and its callback copies out
  ''' exactly the bytes received before the next read can start.
  ''' </summary>
  Private ReadOnly m_abyReceive(65535) As Byte
  ''' <summary>
  ''' Holds whole buffers, already AES-framed when encryption is on. SendNext takes one at a time,
  ''' so they go out in the order Send queued them.
  ''' </summary>
  Private ReadOnly m_qSend As New Queue(Of Byte())
  ''' <summary>
  ''' True while a BeginSend is outstanding. Send only starts SendNext itself when this is False, so
  ''' two sends never run at once.
  ''' </summary>
  Private m_bSending As Boolean = False
  ''' <summary>
  ''' Set by Disconnect while sending. From then on Send refuses new data, and SendNext closes once
  ''' the queue is empty, using m_bNotifyOnClose.
  ''' </summary>
  Private m_bCloseWhenSent As Boolean = False
  Private m_bNotifyOnClose As Boolean = True
  Private m_oAes As Aes
  ''' <summary>
  ''' Received bytes that don't yet form a whole packet. For example, a read of 10 bytes of a
  ''' 36-byte packet stays here until the other 26 arrive.
  ''' </summary>
  Private ReadOnly m_lbyAes As New List(Of Byte)
  ''' <summary>
  ''' Running totals over the life of the connection, reported to the protocol objects after each
  ''' batch through TcpAesDecoderStatus.
  ''' </summary>
  Private m_iAesPacketsDecoded As Integer = 0
  Private m_iAesBytesDecoded As Integer = 0

#Region "New, Properties"

  Public Sub New()
    MyBase.New()
    sh_iCnt += 1
    m_iIdx = sh_iCnt
    InstanceName = "TCP[" & m_iIdx & "]"
  End Sub

  Public ReadOnly Property index As Integer
    Get
      Return m_iIdx
    End Get
  End Property

  Public ReadOnly Property IsConnected As Boolean
    Get
      Return m_bConnected AndAlso Not m_bClosed
    End Get
  End Property

  Public ReadOnly Property IsEncrypted As Boolean
    Get
      Return m_oAes IsNot Nothing
    End Get
  End Property

  ''' <summary>Why and by whom the connection was closed; "" while it is open.</summary>
  Public ReadOnly Property CloseInfo As String
    Get
      Return m_sCloseInfo
    End Get
  End Property

  Public ReadOnly Property LocalHost As String
    Get
      Return m_sLocalHost
    End Get
  End Property

  Public ReadOnly Property LocalIP As String
    Get
      Return If(m_cepLocal Is Nothing, "", m_cepLocal.Address.ToString)
    End Get
  End Property

  Public ReadOnly Property LocalPort As Integer
    Get
      Return If(m_cepLocal Is Nothing, 0, m_cepLocal.Port)
    End Get
  End Property

  ''' <summary>The DNS name of the remote end, once it is known.</summary>
  Public ReadOnly Property RemoteHost As String
    Get
      Return m_sRemoteHost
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

  Friend ReadOnly Property IsOutgoing As Boolean
    Get
      Return m_bOutgoing
    End Get
  End Property

  Friend ReadOnly Property RcpTimeoutSec As Long
    Get
      Return m_i64RcpTimeoutSec
    End Get
  End Property
#End Region 'New, Properties

#Region "Listen, Accept, Connect"

  Friend Function Listen(oIpa As IPAddress, iPort As Integer, bResolveDns As Boolean, i64RcpTimeoutSec As Long) As Boolean
    m_bListener = True
    m_bResolveDns = bResolveDns
    m_i64RcpTimeoutSec = i64RcpTimeoutSec
    Try
      m_oSocket = New Socket(oIpa.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
      m_oSocket.Bind(New IPEndPoint(oIpa, iPort))
      ' Accepts a backlog of up to 100 pending connections. A failure in Socket, Bind or Listen
      ' falls through to the Catch, which closes without notifying and returns False, leaving the
      ' message in CloseInfo.
      m_oSocket.Listen(100)
      ' Read back from the socket so LocalPort reports the port actually bound; when iPort is 0
      ' the system picks one.
      m_cepLocal = CType(m_oSocket.LocalEndPoint, IPEndPoint)
      InstanceName = "TCP[" & m_iIdx & "] listening on " & m_cepLocal.ToString
      BeginAccept()
      Return True
    Catch ex As Exception
      m_sCloseInfo = ex.Message
      LogMgr.LogMsg(Me, "Listen on " & oIpa.ToString & ":" & iPort & " failed: " & ex.Message, LOGLEVEL.ERR02)
      Close(m_sCloseInfo, False)
      Return False
    End Try
  End Function

  Private Sub BeginAccept()
    ' Captured locally so the callback ends the accept on the socket it started on.
    Dim oListenSocket As Socket = m_oSocket
    Try
      ' The callback runs on a pool thread; it only collects the socket or the error and hands
      ' both to Accepted on the UI thread.
      oListenSocket.BeginAccept(Sub(ar)
                                  Dim oSocket As Socket = Nothing
                                  Dim sError As String = Nothing
                                  Try
                                    oSocket = oListenSocket.EndAccept(ar)
                                  Catch ex As Exception
                                    sError = ex.Message
                                  End Try
                                  PostToUiThread(Sub() Accepted(oSocket, sError))
                                End Sub, Nothing)
    Catch ex As Exception
      TcpMgr.RaiseError(Me, InstanceName & ": accept failed: " & ex.Message)
    End Try
  End Sub

  Private Sub Accepted(oSocket As Socket, sError As String)
    ' The listener was closed while the accept was pending, so the new socket has no owner and is
    ' closed here.
    If m_bClosed Then
      If oSocket IsNot Nothing Then oSocket.Close()
      Exit Sub
    End If
    If sError Is Nothing Then
      ' The new connection inherits the listener's DNS choice and claim timeout; TcpMgr.Accepted
      ' then receives it with its remote endpoint.
      Dim oTcp As New ctlTcpRcp
      oTcp.m_bResolveDns = m_bResolveDns
      oTcp.m_i64RcpTimeoutSec = m_i64RcpTimeoutSec
      oTcp.m_bAccepted = True
      ' Counts open accepted connections; Close takes one off again because m_bAccepted is set.
      TcpMgr.m_iTcpConnections += 1
      oTcp.SetSocket(oSocket)
      TcpMgr.Accepted(Me, oTcp, oTcp.m_cepRemote)
    Else
      TcpMgr.RaiseError(Me, InstanceName & ": accept failed: " & sError)
    End If
    ' Re-armed after a success and after an error alike, so exactly one accept is pending while
    ' the listener stays open.
    If Not m_bClosed Then BeginAccept()
  End Sub

  Friend Sub CheckIpAddress(cep As IPEndPoint, ByRef bOk As Boolean)
    RaiseEvent evCheckIpAddress(Me, cep, bOk)
  End Sub

  ''' <summary>
  ''' Starts an accepted connection once its protocol objects are attached.
  ''' </summary>
  Friend Sub StartAccepted()
    If m_bClosed Then Exit Sub
    ' No protocol object was attached by TcpMgr.Accepted, so nobody would read; the connection is
    ' closed without notifying anyone.
    If m_loRcp.Count = 0 Then
      Close("not taken by any protocol object", False)
      Exit Sub
    End If
    If m_i64RcpTimeoutSec > 0 Then
      ' Fires once (period Infinite) after the timeout in milliseconds, e.g. 30 seconds gives
      ' 30000. It posts ClaimTimeout to the UI thread, where Claim or Close may already have
      ' disposed it.
      m_oClaimTimer = New Threading.Timer(Sub(o) PostToUiThread(AddressOf ClaimTimeout), Nothing, m_i64RcpTimeoutSec * 1000, Threading.Timeout.Infinite)
    End If
    ' The DNS lookups and the first read start only now, after the attach, so every attached
    ' object gets their results.
    StartDns("")
    BeginReceive()
  End Sub

  Private Sub ClaimTimeout()
    If m_oClaimTimer Is Nothing OrElse m_bClosed Then Exit Sub
    Close("not claimed by a protocol within " & m_i64RcpTimeoutSec & " seconds", True)
  End Sub

  ''' <summary>
  ''' Connects in the background; the attached protocol objects get evTcpConnected, or evNetworkError and evTcpClosed.
  ''' </summary>
  Friend Sub Connect(sHost As String, iPort As Integer, oLocalCep As Object, bResolveDns As Boolean, sKnownDnsName As String)
    ' Name resolution and the blocking Connect run on a pool thread. oLocalCep is bound only when
    ' it is an IPEndPoint; otherwise the system picks the local endpoint.
    m_bOutgoing = True
    m_bResolveDns = bResolveDns
    InstanceName = "TCP[" & m_iIdx & "] to " & sHost & ":" & iPort
    Threading.ThreadPool.QueueUserWorkItem(Sub(o)
                                             Dim oSocket As Socket = Nothing
                                             Try
                                               Dim oIpa As IPAddress = ResolveIpa(sHost)
                                               oSocket = New Socket(oIpa.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
                                               If TypeOf oLocalCep Is IPEndPoint Then oSocket.Bind(oLocalCep)
                                               oSocket.Connect(oIpa, iPort)
                                               PostToUiThread(Sub() Connected(oSocket, sKnownDnsName))
                                             Catch ex As Exception
                                               ' The half-made socket is closed here, and Failed on
                                               ' the UI thread notifies the attached objects and
                                               ' closes this object.
                                               If oSocket IsNot Nothing Then oSocket.Close()
                                               PostToUiThread(Sub() Failed("Connect to " & sHost & ":" & iPort, ex.Message))
                                             End Try
                                           End Sub)
  End Sub

  Private Sub Connected(oSocket As Socket, sKnownDnsName As String)
    ' Close ran while the background connect was still in progress, so the fresh socket is
    ' dropped.
    If m_bClosed Then
      oSocket.Close()
      Exit Sub
    End If
    SetSocket(oSocket)
    For Each oRcp As cRcpBase In m_loRcp.ToArray
      oRcp.TcpConnected()
    Next
    ' A TcpConnected handler may already have closed the connection; then no DNS lookup or read is
    ' started.
    If m_bClosed Then Exit Sub
    StartDns(sKnownDnsName)
    BeginReceive()
  End Sub

  Private Sub SetSocket(oSocket As Socket)
    m_oSocket = oSocket
    m_bConnected = True
    m_cepLocal = CType(oSocket.LocalEndPoint, IPEndPoint)
    m_cepRemote = CType(oSocket.RemoteEndPoint, IPEndPoint)
    ' The arrow shows direction: "->" for connections made here, "<-" for accepted ones.
    InstanceName = "TCP[" & m_iIdx & "] " & m_cepLocal.ToString & If(m_bOutgoing, " -> ", " <- ") & m_cepRemote.ToString
  End Sub
#End Region 'Listen, Accept, Connect

#Region "Attach, Claim"

  Friend Sub Attach(oRcp As cRcpBase)
    If Not m_loRcp.Contains(oRcp) Then m_loRcp.Add(oRcp)
  End Sub

  ''' <summary>
  ''' The protocol object lets go of the connection; when it was the last one, the connection is closed.
  ''' </summary>
  Friend Sub Detach(oRcp As cRcpBase)
    ' Remove returns False when the object isn't attached, so a second Detach does nothing. When
    ' the last object leaves, Disconnect(False) closes after any queued data is sent, without
    ' notifying.
    If Not m_loRcp.Remove(oRcp) Then Exit Sub
    If m_loRcp.Count = 0 Then Disconnect(False)
  End Sub

  Private Sub Claim(oRcp As cRcpBase)
    ' A claim ends the unclaimed-connection timeout.
    If m_oClaimTimer IsNot Nothing Then m_oClaimTimer.Dispose()
    m_oClaimTimer = Nothing
    For Each oOther As cRcpBase In m_loRcp.ToArray
      If oOther Is oRcp Then Continue For
      ' The other objects are removed before DetachTcp is called. If DetachTcp calls back into
      ' Detach, Remove there returns False, so the connection isn't closed under the object that
      ' claimed it.
      m_loRcp.Remove(oOther)
      oOther.DetachTcp()
      oOther.Dispose()
    Next
  End Sub
#End Region 'Attach, Claim

#Region "Receive"

  Private Sub BeginReceive()
    Dim oSocket As Socket = m_oSocket
    Try
      ' Called again only from Received after the data has been handed on, so at most one read is
      ' pending and bytes are delivered in order.
      oSocket.BeginReceive(m_abyReceive, 0, m_abyReceive.Length, SocketFlags.None,
                           Sub(ar)
                             Dim aby() As Byte = Nothing
                             Dim sError As String = Nothing
                             Try
                               Dim iCnt As Integer = oSocket.EndReceive(ar)
                               ' A count of 0 makes an empty array, which Received reads as the
                               ' remote end having closed.
                               aby = New Byte(iCnt - 1) {}
                               Array.Copy(m_abyReceive, aby, iCnt)
                             Catch ex As Exception
                               sError = ex.Message
                             End Try
                             PostToUiThread(Sub() Received(aby, sError))
                           End Sub, Nothing)
    Catch ex As Exception
      Failed("Receive", ex.Message)
    End Try
  End Sub

  Private Sub Received(aby() As Byte, sError As String)
    If m_bClosed Then Exit Sub
    If sError IsNot Nothing Then
      Failed("Receive", sError)
    ElseIf aby.Length = 0 Then
      Close("closed by remote end " & m_cepRemote.ToString, True)
    Else
      ' Within one buffer, bytes before an ActivateAes call and after it are all delivered in
      ' plain. Only reads started after the switch go through DecodeAes.
      If m_oAes Is Nothing Then Deliver(aby) Else DecodeAes(aby)
      If Not m_bClosed Then BeginReceive()
    End If
  End Sub

  Private Sub Deliver(aby() As Byte)
    For Each oRcp As cRcpBase In m_loRcp.ToArray
      If m_bClosed Then Exit Sub
      ' An earlier handler in this loop may have removed this object through a claim or Detach; it
      ' is then skipped.
      If Not m_loRcp.Contains(oRcp) Then Continue For
      Dim bThisIsForMe As Boolean = False
      oRcp.TcpIncoming(aby, bThisIsForMe)
      ' The first object that sets bThisIsForMe wins. Claim disposes the rest, and no later object
      ' sees these bytes.
      If bThisIsForMe Then
        Claim(oRcp)
        Exit For
      End If
    Next
  End Sub
#End Region 'Receive

#Region "AES"

  ''' <summary>
  ''' From now on all data is sent and received AES-encrypted (see the framing at the top of this file).
  ''' </summary>
  Public Sub ActivateAes(abyKey As Byte())
    m_oAes = Aes.Create()
    Using oSha As SHA256 = SHA256.Create()
      ' SHA-256 always yields 32 bytes, so the AES key is 256 bits whatever the length of abyKey.
      ' Both ends hash the same bytes and so get the same key.
      m_oAes.Key = oSha.ComputeHash(abyKey)
    End Using
    m_oAes.Mode = CipherMode.CBC
    m_oAes.Padding = PaddingMode.PKCS7
  End Sub

  Private Function EncodeAes(aby() As Byte) As Byte()
    ' A fresh random IV for every packet; it travels in the clear right after the length.
    m_oAes.GenerateIV()
    Dim abyCipher() As Byte
    Using oEncryptor As ICryptoTransform = m_oAes.CreateEncryptor()
      abyCipher = oEncryptor.TransformFinalBlock(aby, 0, aby.Length)
    End Using
    ' The length counts IV and ciphertext, not the 4 length bytes. For example, 5 plain bytes pad
    ' to one 16-byte block, so iLen = 16 + 16 = 32 and the packet is 36 bytes; 20 plain bytes give
    ' 32 cipher bytes and iLen 48.
    Dim iLen As Integer = m_oAes.IV.Length + abyCipher.Length
    ' HostToNetworkOrder followed by GetBytes in host order puts the length in big-endian on any
    ' host; NextAesPacketLength reverses both steps.
    Dim abyLen() As Byte = BitConverter.GetBytes(IPAddress.HostToNetworkOrder(iLen))
    Return abyLen.Concat(m_oAes.IV).Concat(abyCipher).ToArray
  End Function

  Private Sub DecodeAes(aby() As Byte)
    m_lbyAes.AddRange(aby)
    Do While m_lbyAes.Count >= 4
      Dim iLen As Integer = NextAesPacketLength()
      ' A valid packet holds at least the 16-byte IV plus one 16-byte block, since PKCS7 always
      ' pads to a whole block. Anything below 32, negative values included, fails the connection.
      If iLen < 32 Then
        Failed("AES decoder", "invalid packet length " & iLen)
        Exit Sub
      End If
      ' The packet is not complete yet; its bytes stay buffered for the next read.
      If m_lbyAes.Count < 4 + iLen Then Exit Do
      Dim abyPacket() As Byte = m_lbyAes.GetRange(4, iLen).ToArray
      m_lbyAes.RemoveRange(0, 4 + iLen)
      Dim abyPlain() As Byte
      Try
        ' The first 16 bytes of the packet are the IV the sender generated.
        Using oDecryptor As ICryptoTransform = m_oAes.CreateDecryptor(m_oAes.Key, abyPacket.Take(16).ToArray)
          abyPlain = oDecryptor.TransformFinalBlock(abyPacket, 16, abyPacket.Length - 16)
        End Using
      Catch ex As Exception
        Failed("AES decoder", ex.Message)
        Exit Sub
      End Try
      m_iAesPacketsDecoded += 1
      m_iAesBytesDecoded += abyPlain.Length
      Deliver(abyPlain)
      ' A handler may have closed the connection during Deliver; the loop stops, and any bytes
      ' left stay unread.
      If m_bClosed OrElse m_oAes Is Nothing Then Exit Sub
    Loop
    ' Length of the next, still incomplete packet, or 0 when not even its 4 length bytes are
    ' buffered. It is reported with the totals after each batch that ends without failing.
    Dim iNext As Integer = If(m_lbyAes.Count >= 4, NextAesPacketLength(), 0)
    For Each oRcp As cRcpBase In m_loRcp.ToArray
      oRcp.TcpAesDecoderStatus(m_iIdx, m_iAesPacketsDecoded, m_iAesBytesDecoded, m_lbyAes.Count, iNext)
    Next
  End Sub

  Private Function NextAesPacketLength() As Integer
    Return IPAddress.NetworkToHostOrder(BitConverter.ToInt32(m_lbyAes.GetRange(0, 4).ToArray, 0))
  End Function
#End Region 'AES

#Region "Send"

  ''' <summary>
  ''' Queues the bytes for sending; False when the connection is not open.
  ''' </summary>
  Friend Function Send(aby() As Byte) As Boolean
    If Not IsConnected OrElse m_bCloseWhenSent Then Return False
    ' Encrypted when queued, so each Send becomes exactly one AES packet on the wire.
    If m_oAes IsNot Nothing Then aby = EncodeAes(aby)
    m_qSend.Enqueue(aby)
    If Not m_bSending Then SendNext()
    Return True
  End Function

  Private Sub SendNext()
    If m_qSend.Count = 0 Then
      m_bSending = False
      ' A Disconnect that came during sending is carried out once the last buffer has gone out.
      If m_bCloseWhenSent Then Close("closed by local end", m_bNotifyOnClose)
      Exit Sub
    End If
    m_bSending = True
    Dim aby() As Byte = m_qSend.Dequeue
    Dim oSocket As Socket = m_oSocket
    Try
      oSocket.BeginSend(aby, 0, aby.Length, SocketFlags.None,
                        Sub(ar)
                          Dim iCnt As Integer = 0
                          Dim sError As String = Nothing
                          Try
                            ' The byte count is passed on unchanged to every attached object
                            ' through TcpSent.
                            iCnt = oSocket.EndSend(ar)
                          Catch ex As Exception
                            sError = ex.Message
                          End Try
                          PostToUiThread(Sub() Sent(iCnt, sError))
                        End Sub, Nothing)
    Catch ex As Exception
      Failed("Send", ex.Message)
    End Try
  End Sub

  Private Sub Sent(iCnt As Integer, sError As String)
    If m_bClosed Then Exit Sub
    If sError IsNot Nothing Then
      Failed("Send", sError)
      Exit Sub
    End If
    For Each oRcp As cRcpBase In m_loRcp.ToArray
      oRcp.TcpSent(iCnt)
    Next
    ' The next buffer is sent only after this one is complete, which keeps packets whole and in
    ' order.
    SendNext()
  End Sub
#End Region 'Send

#Region "DNS"

  Private Sub StartDns(sKnownDnsName As String)
    ' Looks up the remote name, taking sKnownDnsName as given when it isn't empty, and always
    ' looks up the local name. Each lookup object reports once and then disposes itself.
    If Not m_bResolveDns Then Exit Sub
    Dim oRemote As New ctlDnsHostName(RemoteIP)
    AddHandler oRemote.evGetHostName, AddressOf DnsResultRemote
    oRemote.GetHostName(sKnownDnsName)
    Dim oLocal As New ctlDnsHostName(LocalIP)
    AddHandler oLocal.evGetHostName, AddressOf DnsResultLocal
    oLocal.GetHostName()
  End Sub

  Private Sub DnsResultRemote(sender As ctlDnsHostName, eStat As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
    RemoveHandler sender.evGetHostName, AddressOf DnsResultRemote
    ' Only a found name replaces the value, so RemoteHost stays "" and LocalHost stays the machine
    ' name when a lookup finds nothing.
    If Len(sDnsName) Then m_sRemoteHost = sDnsName
    For Each oRcp As cRcpBase In m_loRcp.ToArray
      oRcp.TcpDnsResult(True, sender, eStat, sIpa, sDnsName)
    Next
  End Sub

  Private Sub DnsResultLocal(sender As ctlDnsHostName, eStat As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
    RemoveHandler sender.evGetHostName, AddressOf DnsResultLocal
    If Len(sDnsName) Then m_sLocalHost = sDnsName
    For Each oRcp As cRcpBase In m_loRcp.ToArray
      oRcp.TcpDnsResult(False, sender, eStat, sIpa, sDnsName)
    Next
  End Sub
#End Region 'DNS

#Region "Disconnect, Close"

  ''' <summary>
  ''' Stops listening, or closes the connection once the queued data is sent. bNotify: the attached protocol objects
  ''' get evTcpClosed.
  ''' </summary>
  Public Sub Disconnect(Optional bNotify As Boolean = True)
    If m_bClosed Then Exit Sub
    ' Sends are still running: the close is deferred to SendNext. A later Disconnect during the
    ' same wait replaces the notify choice. A listener never sends, so it closes at once.
    If m_bSending Then
      m_bCloseWhenSent = True
      m_bNotifyOnClose = bNotify
      Exit Sub
    End If
    Close(If(m_bListener, "listening stopped", "closed by local end"), bNotify)
  End Sub

  Private Sub Failed(sCaller As String, sError As String)
    If m_bClosed Then Exit Sub
    For Each oRcp As cRcpBase In m_loRcp.ToArray
      ' Every attached object gets its own cNetworkError before the connection is closed with
      ' notification.
      oRcp.TcpNetworkError(New cNetworkError(InstanceName & "." & sCaller, sError))
    Next
    Close(sCaller & " failed: " & sError, True)
  End Sub

  Friend Sub Close(sCloseInfo As String, bNotify As Boolean)
    If m_bClosed Then Exit Sub
    ' Set first so that calls coming back from TcpClosed handlers or Dispose return at once.
    m_bClosed = True
    m_sCloseInfo = sCloseInfo
    If m_oClaimTimer IsNot Nothing Then m_oClaimTimer.Dispose()
    m_oClaimTimer = Nothing
    If m_oSocket IsNot Nothing Then
      Try
        ' A listening socket has no connection to shut down. Errors from Shutdown are ignored so
        ' that the socket is still closed.
        If Not m_bListener Then m_oSocket.Shutdown(SocketShutdown.Both)
      Catch ex As Exception
      End Try
      m_oSocket.Close()
    End If
    If m_bAccepted Then TcpMgr.m_iTcpConnections -= 1
    LogMgr.LogMsg(Me, Function() InstanceName & ": " & sCloseInfo)
    If bNotify Then
      For Each oRcp As cRcpBase In m_loRcp.ToArray
        oRcp.TcpClosed()
      Next
    End If
    ' A closed object can't be reopened; a new connection needs a new ctlTcpRcp.
    Dispose()
  End Sub
#End Region 'Disconnect, Close

End Class
