Option Strict Off
Option Explicit On

Imports MellaVik

''' <summary>
''' The control protocol (e.g. REMOTE_TCP_RCP) that cRcpSvrNplBase and cRcpClntNplBase speak: lines of text ending in
''' CR LF, each "name TAB id TAB key=value TAB key=value ...". The client sends commands, the server answers with the
''' command's id or sends lines of its own with an empty id. Login, started by the client:
''' 1. C: login, rcpname=&lt;protocol&gt;, rcpkey=MD5(key), and acryt=&lt;Base64 of random bytes&gt; when it asks for encryption.
''' 2. S: answer=refused with cmt (wrong key, or no encryption where only encrypted links are allowed) and closes;
'''    else serverchallenge=&lt;random text&gt;. With acryt, both ends then switch the link to AES (the key bytes passed
'''    through cSEC with the protocol key, as the data links do).
''' 3. C: login, clientresponse=MD5(key:password:challenge), and its version line.
''' 4. S: answer=refused with cmt (wrong password) and closes; else answer=OK, its idle timeout and its version line.
''' A version line is product, version, machine, localip, rcpversion and the additions of the program. After login the
''' client sends "alive" when it has sent nothing for a third of the server's idle timeout, and "logout" to leave.
''' </summary>
Friend Module NplProtocol
  Public Const tokenLogin As String = "login"
  Public Const tokenLogout As String = "logout"
  Public Const tokenAlive As String = "alive"
  Public Const tokenRcpName As String = "rcpname"
  Public Const tokenRcpKey As String = "rcpkey"
  Public Const tokenAcryt As String = "acryt"
  Public Const tokenServerChallenge As String = "serverchallenge"
  Public Const tokenClientResponse As String = "clientresponse"
  Public Const tokenAnswer As String = "answer"
  Public Const tokenCmt As String = "cmt"
  Public Const tokenTimeout As String = "timeout"
  Public Const tokenProduct As String = "product"
  Public Const tokenVersion As String = "version"
  Public Const tokenMachine As String = "machine"
  Public Const tokenLocalIp As String = "localip"
  Public Const tokenRcpVersion As String = "rcpversion"
  Public Const cnstAnswerOk As String = "OK"
  Public Const cnstAnswerRefused As String = "refused"
  Public Const cnstRcpVersion As String = "1.0.0.0"

  ''' <summary>
  ''' The version line of this end: product, version ("a.b.c.d" of the program), machine, local IP and protocol version.
  ''' </summary>
  Public Function VersionLine(sProduct As String, sMachine As String, sLocalIp As String) As String
    Dim oProgram As Reflection.Assembly = If(Reflection.Assembly.GetEntryAssembly(), GetType(NplProtocol).Assembly)
    Return tokenProduct & "=" & sProduct & vbTab & tokenVersion & "=" & oProgram.GetName().Version.ToString & vbTab &
           tokenMachine & "=" & sMachine & vbTab & tokenLocalIp & "=" & sLocalIp & vbTab & tokenRcpVersion & "=" & cnstRcpVersion
  End Function

  ''' <summary>
  ''' The AES key of a link from the key bytes sent as acryt, the same at both ends.
  ''' </summary>
  Public Function AesKey(sAcryt As String, sRcpKey As String) As Byte()
    Dim abyKey() As Byte = Convert.FromBase64String(sAcryt)
    Using oSec As New cSEC(sRcpKey)
      oSec.Encode(abyKey)
    End Using
    Return abyKey
  End Function
End Module

''' <summary>
''' Server side of the control protocol (see NplProtocol). Attached to an accepted connection by TcpMgr, it claims the
''' connection when the first line is a login for its protocol; then it checks key, encryption and password, asks
''' evCheckVersion for its version additions and passes every command on through evRcpLineReceived. A connection that
''' sends no line for the idle timeout of evGetRcpTimeout is closed.
''' </summary>
Public Class cRcpSvrNplBase : Inherits cRcpBase

  Protected Event evCheckVersion(ByRef sRemoteVersionInfo As String, ByRef losMyAdditionalVersionInfo As List(Of String))
  Protected Event evGetRcpTimeout(ByRef i64RcpTimeout As Long)
  Protected Event evGetRcpPassword(ByRef sPwd As String, ByRef bEncrypted As Boolean)
  Protected Event evRcpLineReceived(ByRef sLine As String, ByRef sCmd As String, ByRef sId As String, ByRef bProcessed As Boolean)
  Protected Event evRcpLogout()
  Protected Event evRcpError(ByRef sModule As String, ByRef sMsg As String)
  Protected Event evRcpDisconnectX(eReason As DISCONNECTREASON, ByRef sReason As String)

  Private Enum eSvrStat As Integer
    SVRSTAT_WAITFORLOGIN = 0
    SVRSTAT_NOTMINE = 1
    SVRSTAT_CHALLENGED = 2
    SVRSTAT_LOGGEDIN = 3
    SVRSTAT_CLOSED = 4
  End Enum

  Private ReadOnly m_sRcpKey As String = ""
  Private ReadOnly m_bOnlyEncrypted As Boolean = False
  Private m_eSvrStat As eSvrStat = eSvrStat.SVRSTAT_WAITFORLOGIN
  Private m_bClaimed As Boolean = False
  Private m_sChallenge As String = ""
  Private m_i64RcpTimeout As Long = 0
  Private m_i64LastLineSec As Long = 0
  Private m_iNplStatusIdx As Integer
  Private WithEvents m_oDefragLines As New cDefragLines

  Private m_sRemoteMachineName As String = ""
  Private m_sRemoteProduct As String = ""
  Private m_sRemoteVersion As String = ""
  Private m_sRemoteProtocol As String = ""
  Private m_sRemoteLocalIp As String = ""

#Region "New, Dispose"

  ''' <summary>
  ''' sApp names this end; sRcpKey must be the key of the clients; bOnlyEncrypted refuses clients that don't encrypt.
  ''' </summary>
  Public Sub New(sApp As String, sRcpName As String, sRcpKey As String, bOnlyEncrypted As Boolean)
    MyBase.New(sApp, sRcpName, False)
    m_sRcpKey = sRcpKey
    m_bOnlyEncrypted = bOnlyEncrypted
    m_iNplStatusIdx = p_losStatus.Count
    p_losStatus.Add("Waiting for login")
  End Sub

  Public Sub New()
    Me.New(Application.ProductName, "REMOTE_TCP_RCP", "", False)
  End Sub

  Private Sub cRcpSvrNplBase_evDispose() Handles MyBase.evDispose
    TimerMgr.Unsubscribe(Me)
    m_eSvrStat = eSvrStat.SVRSTAT_CLOSED
  End Sub
#End Region 'New, Dispose

#Region "RcpRespond, Properties"

  ''' <summary>
  ''' Sends a line to the client: sRsp, then sParams (the id of the command, TAB, key=value pairs; an unasked line
  ''' starts with TAB). bLog also writes the line into the log.
  ''' </summary>
  Public Function RcpRespond(sRsp As String, sParams As String, Optional bLog As Boolean = False) As Boolean
    Dim sLine As String = sRsp & vbTab & sParams
    If bLog Then LogMgr.LogMsg(Me, InstanceName & " sends " & MideVia_Escaping(sLine))
    Return TcpSend(sLine & vbCrLf)
  End Function

  ''' <summary>The client's machine name, as its version line tells it.</summary>
  Public ReadOnly Property RemoteMachineName As String
    Get
      Return m_sRemoteMachineName
    End Get
  End Property

  Public ReadOnly Property RemoteProduct As String
    Get
      Return m_sRemoteProduct
    End Get
  End Property

  Public ReadOnly Property RemoteVersion As String
    Get
      Return m_sRemoteVersion
    End Get
  End Property

  Public ReadOnly Property RemoteProtocol As String
    Get
      Return m_sRemoteProtocol
    End Get
  End Property

  ''' <summary>The client's own IP address of this connection, as the client tells it.</summary>
  Public ReadOnly Property RemoteLocalIp As String
    Get
      Return m_sRemoteLocalIp
    End Get
  End Property
#End Region 'RcpRespond, Properties

#Region "TCP events"

  Private Sub cRcpSvrNplBase_evTcpIncomingData(ByRef sData As String, ByRef bThisIsForMe As Boolean) Handles MyBase.evTcpIncomingData
    If m_eSvrStat = eSvrStat.SVRSTAT_NOTMINE OrElse m_eSvrStat = eSvrStat.SVRSTAT_CLOSED Then Exit Sub
    m_oDefragLines.Analyse(sData)
    bThisIsForMe = m_bClaimed
  End Sub

  Private Sub cRcpSvrNplBase_evTcpClosed() Handles MyBase.evTcpClosed
    If m_bClaimed Then
      CloseConnection(DISCONNECTREASON.DCR_TCPCLOSED, "TCP closed: " & Tcp.CloseInfo, False)
    Else
      Dispose()
    End If
  End Sub

  Private Sub cRcpSvrNplBase_evNetworkError(Sender As Object, oNetworkError As cNetworkError) Handles MyBase.evNetworkError
    oNetworkError.ThisErrorWasHandledBy(Me)
    If m_bClaimed Then ErrorHandler(DISCONNECTREASON.DCR_TCPERROR, oNetworkError.Caller, oNetworkError.ErrorDescription)
  End Sub

  Private Sub cRcpSvrNplBase_evTimer(eTimerType As frmTimerMgr.TIMER_TYPE, dblTimerValue As Double) Handles MyBase.evTimer
    If m_i64RcpTimeout > 0 AndAlso m_eSvrStat <> eSvrStat.SVRSTAT_CLOSED AndAlso DateAndTimeLib.DAT_GetCurrentSecond() - m_i64LastLineSec > m_i64RcpTimeout Then
      CloseConnection(DISCONNECTREASON.DCR_CMDTIMEOUT, "no line from client within the idle time of " & m_i64RcpTimeout & " seconds", True)
    End If
  End Sub
#End Region 'TCP events

#Region "OnLine"

  Private Sub m_oDefragLines_evLineComplete(ByRef sLine As String) Handles m_oDefragLines.evLineComplete
    If m_eSvrStat = eSvrStat.SVRSTAT_NOTMINE OrElse m_eSvrStat = eSvrStat.SVRSTAT_CLOSED Then Exit Sub
    Dim asFields() As String = sLine.Split(vbTab)
    Dim sCmd As String = asFields(0)
    Dim sId As String = If(asFields.Length > 1, asFields(1), "")
    Dim oParams As New cStringList(sLine, vbTab, "=")
    m_i64LastLineSec = DateAndTimeLib.DAT_GetCurrentSecond()
    Try
      Select Case m_eSvrStat
        Case eSvrStat.SVRSTAT_WAITFORLOGIN
          If sCmd <> tokenLogin OrElse oParams.GetValue(tokenRcpName, "") <> p_sRcpName Then
            ' another protocol object of this connection is meant
            m_eSvrStat = eSvrStat.SVRSTAT_NOTMINE
          Else
            LoginRequest(sId, oParams)
          End If
        Case eSvrStat.SVRSTAT_CHALLENGED
          If sCmd = tokenLogin Then
            LoginResponse(sId, oParams, asFields)
          Else
            Refuse(sId, "command '" & sCmd & "' before login")
          End If
        Case eSvrStat.SVRSTAT_LOGGEDIN
          Dim bProcessed As Boolean = False
          RaiseEvent evRcpLineReceived(sLine, sCmd, sId, bProcessed)
          If Not bProcessed Then
            Select Case sCmd
              Case tokenAlive
                ' the line itself keeps the connection alive
              Case tokenLogout
                RcpRespond(tokenLogout, sId & vbTab & tokenAnswer & "=" & cnstAnswerOk)
                RaiseEvent evRcpLogout()
                CloseConnection(DISCONNECTREASON.DCR_LOGOUTOK, "logout received from " & RemoteRcpEndpointDescription, True)
              Case Else
                LogMgr.LogMsg(Me, LocalRcpEndpointDescription & " has received an unknown command from " & RemoteRcpEndpointDescription & " via " & p_sRcpName & ": " & MideVia_Escaping(sLine), LOGLEVEL.ERR02)
            End Select
          End If
      End Select
    Catch ex As Exception
      MideVia_Msg(Me, MSGLEVEL.MSGSEVERE, Me.GetType.ToString & ".cRcpSvrNplBase.m_oDefragLines_evLineComplete", ex.ToString, "?", Nothing,
                  "Remote endpoint: " & RemoteRcpEndpointDescription & vbLf & "Connection index: " & TcpIndex & vbLf & "Received RCP line: " & MideVia_Escaping(sLine),
                  "RcpErr_ExceptionLineComplete", MSG_ACCEPTSTAT.masLogOnly, True, True)
    End Try
    cObjectMgr.DisposeObj(oParams)
  End Sub

  ''' <summary>
  ''' Step 1 of the login: the connection is this protocol's; check key and encryption, then send the challenge.
  ''' </summary>
  Private Sub LoginRequest(sId As String, oParams As cStringList)
    m_bClaimed = True
    InstanceName = p_sLocalRcpEndpoint & "." & p_sRcpName & ".TCP[" & TcpIndex & "]"
    RaiseEvent evGetRcpTimeout(m_i64RcpTimeout)
    TimerMgr.Subscribe(Me, frmTimerMgr.TIMER_TYPE.TIMER_100_MSEC)

    Dim sAcryt As String = oParams.GetValue(tokenAcryt, "")
    If oParams.GetValue(tokenRcpKey, "") <> MideVia_MD5string(m_sRcpKey) Then
      Refuse(sId, "invalid rcp key")
    ElseIf m_bOnlyEncrypted AndAlso Len(sAcryt) = 0 Then
      Refuse(sId, "only encrypted connections are allowed")
    Else
      m_sChallenge = Guid.NewGuid.ToString("N")
      RcpRespond(tokenLogin, sId & vbTab & tokenServerChallenge & "=" & m_sChallenge)
      If Len(sAcryt) Then Tcp.ActivateAes(AesKey(sAcryt, m_sRcpKey))
      m_eSvrStat = eSvrStat.SVRSTAT_CHALLENGED
      p_losStatus(m_iNplStatusIdx) = "Challenge sent"
    End If
  End Sub

  ''' <summary>
  ''' Step 3 of the login: check the password proof, take the client's version line and answer with ours.
  ''' </summary>
  Private Sub LoginResponse(sId As String, oParams As cStringList, asFields() As String)
    Dim sPwd As String = ""
    Dim bEncrypted As Boolean = True
    RaiseEvent evGetRcpPassword(sPwd, bEncrypted)
    If oParams.GetValue(tokenClientResponse, "") <> MideVia_MD5string(m_sRcpKey & ":" & sPwd & ":" & m_sChallenge) Then
      Refuse(sId, "invalid password")
      Exit Sub
    End If

    m_sRemoteProduct = oParams.GetValue(tokenProduct, "")
    m_sRemoteVersion = oParams.GetValue(tokenVersion, "")
    m_sRemoteMachineName = oParams.GetValue(tokenMachine, "")
    m_sRemoteLocalIp = oParams.GetValue(tokenLocalIp, "")
    m_sRemoteProtocol = p_sRcpName & " " & oParams.GetValue(tokenRcpVersion, "")
    p_sRemoteRcpEndpoint = m_sRemoteProduct
    m_eSvrStat = eSvrStat.SVRSTAT_LOGGEDIN
    p_losStatus(m_iNplStatusIdx) = "Logged in"

    Dim sRemoteVersionInfo As String = String.Join(vbTab, asFields.Skip(2).Where(Function(s) Not s.StartsWith(tokenClientResponse & "=")))
    Dim losMyAdditionalVersionInfo As New List(Of String)
    RaiseEvent evCheckVersion(sRemoteVersionInfo, losMyAdditionalVersionInfo)
    losMyAdditionalVersionInfo.Insert(0, VersionLine(p_sLocalRcpEndpoint, Environment.MachineName, TcpInfo.LocalIpa))
    RcpRespond(tokenLogin, sId & vbTab & tokenAnswer & "=" & cnstAnswerOk & vbTab & tokenTimeout & "=" & m_i64RcpTimeout & vbTab & String.Join(vbTab, losMyAdditionalVersionInfo))
  End Sub

  Private Sub Refuse(sId As String, sCmt As String)
    RcpRespond(tokenLogin, sId & vbTab & tokenAnswer & "=" & cnstAnswerRefused & vbTab & tokenCmt & "=" & sCmt)
    ErrorHandler(DISCONNECTREASON.DCR_LOGOUTFORCED, "Login", "Login of " & RemoteRcpEndpointDescription & " refused: " & sCmt)
  End Sub
#End Region 'OnLine

#Region "ErrorHandler, CloseConnection"

  Private Sub ErrorHandler(ByVal eReason As DISCONNECTREASON, ByVal sModule As String, ByVal sMsg As String)
    If m_eSvrStat = eSvrStat.SVRSTAT_CLOSED OrElse p_bDisconnecting Then Exit Sub
    LogMgr.LogMsg(Me, Me.GetType.ToString & " with protocol " & p_sRcpName & " receives error: Status=" & GetStatus() & ", Msg=" & sModule & ": " & sMsg, LOGLEVEL.ERR03)
    RaiseEvent evRcpError(sModule, sMsg)
    CloseConnection(eReason, sModule & ": " & sMsg, True)
  End Sub

  Private Sub CloseConnection(ByVal eReason As DISCONNECTREASON, ByVal sReason As String, ByVal bDisconnect As Boolean)
    If m_eSvrStat = eSvrStat.SVRSTAT_CLOSED Then Exit Sub
    m_eSvrStat = eSvrStat.SVRSTAT_CLOSED
    p_losStatus(m_iNplStatusIdx) = "Closed: " & sReason
    LogMgr.LogMsg(Me, Function() "TCP[" & TcpIndex & "] " & Me.GetType.ToString & ".CloseConnection: Reason=" & sReason)
    TimerMgr.Unsubscribe(Me)
    If bDisconnect Then TcpDisconnect()
    RaiseEvent evRcpDisconnectX(eReason, sReason)
  End Sub
#End Region 'ErrorHandler, CloseConnection

End Class
