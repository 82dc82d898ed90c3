' Stand-in for the video management server that TelveRen's cRcpClntVimaccBase talks to. That server can't be had, so
' this small one speaks the part of its line protocol that the client uses: lines "cmd=<command>;key=value..." in,
' "rsp=<command>;key=value..." out, ';' and '\' in values escaped with '\'. It knows:
'   login   without clientresponse: answers a new random serverchallenge and its protocolversion;
'           with clientresponse: checks it against the MD5 (hex) of "user:password:challenge", answer=ok or denied
'   gettime after login: answers the server's time
'   logout  answers answer=ok and closes the connection
' Start: VimaccServer <ip> <port> <user> <password>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Module modMain
  Sub Main(asArgs() As String)
    If asArgs.Length <> 4 Then
      Console.WriteLine("VimaccServer <ip> <port> <user> <password>")
      Exit Sub
    End If
    Dim oServer As New cVimaccServer(asArgs(0), CInt(asArgs(1)), asArgs(2), asArgs(3))
    Console.WriteLine("VimaccServer listening on " & asArgs(0) & ":" & oServer.Port)
    Thread.Sleep(Timeout.Infinite)
  End Sub
End Module

Public Class cVimaccServer

  Private ReadOnly m_oListener As TcpListener
  Private ReadOnly m_sUser As String
  Private ReadOnly m_sPwd As String

  ''' <summary>Listens at once; port 0 takes a free port (see Port).</summary>
  Public Sub New(sIp As String, iPort As Integer, sUser As String, sPwd As String)
    m_sUser = sUser
    m_sPwd = sPwd
    m_oListener = New TcpListener(IPAddress.Parse(sIp), iPort)
    m_oListener.Start()
    Dim oThread As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
    oThread.Start()
  End Sub

  Public ReadOnly Property Port As Integer
    Get
      Return CType(m_oListener.LocalEndpoint, IPEndPoint).Port
    End Get
  End Property

  Public Sub StopServer()
    m_oListener.Stop()
  End Sub

  Private Sub AcceptLoop()
    Try
      Do
        Dim oClient As TcpClient = m_oListener.AcceptTcpClient()
        Dim oThread As New Thread(Sub() Serve(oClient)) With {.IsBackground = True}
        oThread.Start()
      Loop
    Catch ex As Exception
      ' stopped
    End Try
  End Sub

  Private Sub Serve(oClient As TcpClient)
    Dim sChallenge As String = ""
    Dim bLoggedIn As Boolean = False
    Try
      Using oStream As NetworkStream = oClient.GetStream, oReader As New StreamReader(oStream, Encoding.ASCII), oWriter As New StreamWriter(oStream, Encoding.ASCII)
        oWriter.NewLine = vbCrLf
        oWriter.AutoFlush = True
        Do
          Dim sLine As String = oReader.ReadLine()
          If sLine Is Nothing Then Exit Do
          Dim dic As Dictionary(Of String, String) = Parse(sLine)
          Dim sCmd As String = If(dic.ContainsKey("cmd"), dic("cmd"), "")
          Select Case sCmd
            Case "login"
              If Not dic.ContainsKey("clientresponse") Then
                sChallenge = Guid.NewGuid.ToString("N")
                oWriter.WriteLine("rsp=login;serverchallenge=" & sChallenge & ";protocolversion=1.0")
              Else
                bLoggedIn = Len(sChallenge) > 0 AndAlso String.Equals(dic("clientresponse"), Md5Hex(m_sUser & ":" & m_sPwd & ":" & sChallenge), StringComparison.OrdinalIgnoreCase)
                sChallenge = ""
                oWriter.WriteLine("rsp=login;answer=" & If(bLoggedIn, "ok", "denied"))
              End If
            Case "logout"
              oWriter.WriteLine("rsp=logout;answer=ok")
              Exit Do
            Case "gettime"
              oWriter.WriteLine("rsp=gettime;" & If(bLoggedIn, "time=" & Now.ToString("yyyy-MM-dd HH:mm:ss"), "answer=not logged in"))
            Case Else
              oWriter.WriteLine("rsp=" & Escape(sCmd) & ";answer=unknown command")
          End Select
        Loop
      End Using
    Catch ex As Exception
      ' connection lost
    Finally
      oClient.Close()
    End Try
  End Sub

  Private Shared Function Parse(sLine As String) As Dictionary(Of String, String)
    Dim dic As New Dictionary(Of String, String)
    Dim sb As New StringBuilder
    Dim sKey As String = Nothing
    For i As Integer = 0 To sLine.Length
      Dim c As Char = If(i < sLine.Length, sLine(i), ";"c)
      If c = "\"c AndAlso i + 1 < sLine.Length Then
        i += 1
        sb.Append(sLine(i))
      ElseIf c = "="c AndAlso sKey Is Nothing Then
        sKey = sb.ToString
        sb.Clear()
      ElseIf c = ";"c Then
        If sKey IsNot Nothing Then dic(sKey) = sb.ToString
        sKey = Nothing
        sb.Clear()
      Else
        sb.Append(c)
      End If
    Next
    Return dic
  End Function

  Private Shared Function Escape(s As String) As String
    Return s.Replace("\", "\\").Replace(";", "\;")
  End Function

  Private Shared Function Md5Hex(s As String) As String
    Using oMd5 As MD5 = MD5.Create()
      Return String.Concat(oMd5.ComputeHash(Encoding.UTF8.GetBytes(s)).Select(Function(b) b.ToString("x2")))
    End Using
  End Function

End Class
