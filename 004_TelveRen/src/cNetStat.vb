Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices

''' <summary>
''' Tells which processes hold a local TCP or UDP port. The query runs in the background and its result comes once,
''' through evPortInfo, on the UI thread of the owner that created this object; an empty list means the port is free.
''' It reads the socket tables of the Linux kernel (/proc/net/tcp, tcp6, udp, udp6) and finds the owner of each socket
''' through the socket links in /proc/[pid]/fd. A socket whose owner can't be seen (another user's process as
''' non-root, or TIME_WAIT) gets PID 0 and no name. A failed query gives one entry whose status starts "ERROR:".
''' </summary>
Public Class cNetStat : Inherits MellaVik.cMideViaClass

  Public Class cConnectionInfo
    Public sProcessName As String = ""
    Public iProcessId As Integer = 0
    Public sNetworkStatus As String = ""
    Public sLocalCep As String = ""
    Public sRemoteCep As String = ""
  End Class

  Public Event evPortInfo(sender As cNetStat, iPort As Integer, sTransportLayerProtocol As String, loci As List(Of cConnectionInfo), oUserData As Object)

  Private Shared ReadOnly sh_asTcpStates() As String = {"", "ESTABLISHED", "SYN_SENT", "SYN_RECV", "FIN_WAIT1", "FIN_WAIT2", "TIME_WAIT", "CLOSE", "CLOSE_WAIT", "LAST_ACK", "LISTEN", "CLOSING"}

  <DllImport("libc", SetLastError:=True)>
  Private Shared Function readlink(sPath As String, abyBuffer As Byte(), iBufferSize As IntPtr) As IntPtr
  End Function

  ''' <summary>
  ''' oOwner: the form the result is for; it must create this object on its UI thread.
  ''' </summary>
  Public Sub New(oOwner As Object)
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Starts the query and returns at once; sTransportLayerProtocol is "TCP" or "UDP" (any case).
  ''' </summary>
  Public Sub GetPortInfoAsync(iPort As Integer, sTransportLayerProtocol As String, oUserData As Object)
    Threading.ThreadPool.QueueUserWorkItem(
      Sub(o)
        Dim loci As List(Of cConnectionInfo)
        Try
          loci = GetPortInfo(iPort, sTransportLayerProtocol)
        Catch ex As Exception
          loci = New List(Of cConnectionInfo) From {New cConnectionInfo With {.sNetworkStatus = "ERROR: " & ex.Message}}
        End Try
        PostToUiThread(Sub() If Not IsDisposed Then RaiseEvent evPortInfo(Me, iPort, sTransportLayerProtocol, loci, oUserData))
      End Sub)
  End Sub

  Private Shared Function GetPortInfo(iPort As Integer, sTransportLayerProtocol As String) As List(Of cConnectionInfo)
    Dim sProtocol As String = LCase(Trim(sTransportLayerProtocol))
    If sProtocol <> "tcp" AndAlso sProtocol <> "udp" Then Throw New ArgumentException("unknown transport layer protocol '" & sTransportLayerProtocol & "'")

    Dim loci As New List(Of cConnectionInfo)
    Dim dicOwners As Dictionary(Of String, List(Of Integer)) = Nothing
    For Each sFile As String In {"/proc/net/" & sProtocol, "/proc/net/" & sProtocol & "6"}
      If Not File.Exists(sFile) Then Continue For
      ' sl local_address rem_address st tx_queue:rx_queue tr:tm->when retrnsmt uid timeout inode ...
      For Each sLine As String In File.ReadAllLines(sFile).Skip(1)
        Dim asCol() As String = sLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim cepLocal As IPEndPoint = HexToCep(asCol(1))
        If cepLocal.Port <> iPort Then Continue For

        Dim iState As Integer = Convert.ToInt32(asCol(3), 16)
        Dim sState As String = If(sProtocol = "udp" AndAlso iState = 7, "UNCONN", sh_asTcpStates(iState))
        If dicOwners Is Nothing Then dicOwners = GetSocketOwners()
        Dim liPids As List(Of Integer) = Nothing
        If asCol(9) = "0" OrElse Not dicOwners.TryGetValue(asCol(9), liPids) Then liPids = New List(Of Integer) From {0}
        For Each iPid As Integer In liPids
          loci.Add(New cConnectionInfo With {.iProcessId = iPid, .sProcessName = GetProcessName(iPid), .sNetworkStatus = sState,
                                             .sLocalCep = cepLocal.ToString, .sRemoteCep = HexToCep(asCol(2)).ToString})
        Next
      Next
    Next
    Return loci
  End Function

  ''' <summary>
  ''' "0100007F:13A7" → 127.0.0.1:5031. The address is written as 32-bit words in host (little-endian) order.
  ''' </summary>
  Private Shared Function HexToCep(sHex As String) As IPEndPoint
    Dim asPart() As String = sHex.Split(":"c)
    Dim abyIpa(asPart(0).Length \ 2 - 1) As Byte
    For i As Integer = 0 To abyIpa.Length - 1
      abyIpa(i) = Convert.ToByte(asPart(0).Substring(((i \ 4) * 4 + 3 - i Mod 4) * 2, 2), 16)
    Next
    Return New IPEndPoint(New IPAddress(abyIpa), Convert.ToInt32(asPart(1), 16))
  End Function

  ''' <summary>
  ''' Socket inode → the processes that have it open.
  ''' </summary>
  Private Shared Function GetSocketOwners() As Dictionary(Of String, List(Of Integer))
    Dim dicOwners As New Dictionary(Of String, List(Of Integer))
    Dim abyLink(255) As Byte
    For Each sProcDir As String In Directory.GetDirectories("/proc")
      Dim iPid As Integer
      If Not Integer.TryParse(Path.GetFileName(sProcDir), iPid) Then Continue For
      Try
        For Each sFd As String In Directory.GetFiles(sProcDir & "/fd")
          Dim iLen As Integer = readlink(sFd, abyLink, New IntPtr(abyLink.Length)).ToInt32
          Dim sLink As String = If(iLen > 0, Text.Encoding.ASCII.GetString(abyLink, 0, iLen), "")
          If Not sLink.StartsWith("socket:[") Then Continue For
          Dim sInode As String = sLink.Substring(8).TrimEnd("]"c)
          If Not dicOwners.ContainsKey(sInode) Then dicOwners(sInode) = New List(Of Integer)
          If Not dicOwners(sInode).Contains(iPid) Then dicOwners(sInode).Add(iPid)
        Next
      Catch ex As Exception
        ' the process has ended, or its descriptors can't be read
      End Try
    Next
    Return dicOwners
  End Function

  Private Shared Function GetProcessName(iPid As Integer) As String
    Try
      Return If(iPid = 0, "", File.ReadAllText("/proc/" & iPid & "/comm").Trim)
    Catch ex As Exception
      Return ""
    End Try
  End Function

End Class
