Option Strict Off
Option Explicit On

Imports MellaVik

''' <summary>
''' Client side of the control protocol (see NplProtocol in cRcpSvrNplBase.vb): RcpConnect connects and logs in,
''' RcpSendCmd sends commands, and every line of the server after login comes through evRcpLineReceived. A command
''' timeout closes the connection when no answer resets it in time.
''' </summary>
Public Class cRcpClntNplBase : Inherits cRcpBase

  ''' <summary>
  ''' Raised on the server's login answer before the protocol version is checked, so handlers see
  ''' the version even when the login is then refused for being too old.
  ''' </summary>
  Protected Event evRcpRemoteVersion(ByRef sVersion As String, ByRef sLine As String)
  Protected Event evRcpLoginOk()
  ''' <summary>
  ''' Raised only in CONSTAT_AUTHVALID for lines other than login and logout. A handler sets
  ''' bProcessed to True for lines it understood; otherwise the line is logged as an unknown
  ''' response.
  ''' </summary>
  Protected Event evRcpLineReceived(ByRef sLine As String, ByRef sRsp As String, ByRef sId As String, ByRef bProcessed As Boolean)
  Protected Event evRcpError(ByRef sModule As String, ByRef sMsg As String)
  ''' <summary>
  ''' Raised only from CloseConnection. Its CONSTAT_CLOSED guard means it comes at most once per
  ''' connection.
  ''' </summary>
  Protected Event evRcpDisconnectX(eReason As DISCONNECTREASON, ByRef sReason As String)

  ''' <summary>
  ''' A login moves IDLE → CONNECT_TCP (RcpConnect) → LOGIN (TCP up, first login line sent) → AUTH
  ''' (challenge answered) → AUTHVALID. RcpLogout leads to LOGOUT, and every close ends in CLOSED,
  ''' which only a new RcpConnect leaves.
  ''' </summary>
  Enum eConStat As Integer
    CONSTAT_IDLE = 0
    CONSTAT_CONNECT_TCP = 1
    CONSTAT_LOGIN = 2
    CONSTAT_AUTH = 3
    CONSTAT_AUTHVALID = 4
    CONSTAT_LOGOUT = 5
    CONSTAT_CLOSED = 6
  End Enum

  Private ReadOnly m_sLocalHost As String
  Private ReadOnly m_sRcpKey As String
  Private ReadOnly m_sMinVersion As String
  Private m_sRcpPwd As String = ""
  Private m_losLoginParams As New List(Of String)
  Private m_bEncrypt As Boolean = False
  Private m_sAcryt As String = ""
  Private m_eConStat As eConStat = eConStat.CONSTAT_IDLE
  Private m_sLastSentCmd As String = ""
  ''' <summary>
  ''' The absolute second at which evTimer closes the connection; 0 means no command timeout is
  ''' armed.
  ''' </summary>
  Private m_i64SecTimeout As Long = 0
  ''' <summary>
  ''' RcpConnect overwrites this and reuses it for each of the two login lines.
  ''' </summary>
  Private m_i64LoginTimeout As Long = 30
  ''' <summary>
  ''' Taken from the server's second login answer. When it is above 0, the client sends alive lines
  ''' so the server does not see it as idle.
  ''' </summary>
  Private m_i64ServerIdleTimeout As Long = 0
  ''' <summary>
  ''' Set on every successful send, alive lines included; the keep-alive interval is measured from
  ''' it.
  ''' </summary>
  Private m_i64LastSentSec As Long = 0
  Private m_sRemoteVersion As String = ""
  Private m_sRemoteMachineName As String = ""
  Private m_iNplStatusIdx As Integer
  ''' <summary>
  ''' Joins received text into complete lines and hands each one to m_oDefragLines_evLineComplete.
  ''' </summary>
  Private WithEvents m_oDefragLines As New cDefragLines

#Region "New, Dispose"

  ''' <summary>
  ''' sLocalEndpoint names this end, sLocalHost its machine; sRcpKey must be the server's key; the server's protocol
  ''' version must be at least sMinVersion.
  ''' </summary>
  Public Sub New(sLocalEndpoint As String, sRcpName As String, sLocalHost As String, sRcpKey As String, sMinVersion As String)
    ' False turns off the base class's per-packet logging.
    MyBase.New(sLocalEndpoint, sRcpName, False)
    p_sLocalHostName = sLocalHost
    m_sLocalHost = sLocalHost
    m_sRcpKey = sRcpKey
    m_sMinVersion = sMinVersion
    ' The protocol status slot comes after the base's TCP slot, so GetStatus() shows the TCP
    ' status first, then this one.
    m_iNplStatusIdx = p_losStatus.Count
    p_losStatus.Add("")
    ' The 100 ms timer drives both the command timeout and the keep-alive in evTimer.
    TimerMgr.Subscribe(Me, frmTimerMgr.TIMER_TYPE.TIMER_100_MSEC)
  End Sub

  Private Sub cRcpClntNplBase_evDispose() Handles MyBase.evDispose
    ' Stops the timer calls after disposal; clearing the timeout also keeps any late tick from
    ' closing anything.
    TimerMgr.Unsubscribe(Me)
    m_i64SecTimeout = 0
  End Sub
#End Region 'New, Dispose

#Region "RcpConnect, RcpSendCmd, RcpResetTimeout, RcpLogout, Properties"

  ''' <summary>
  ''' Connects and logs in; losLoginParams ("key=value") go to the server with the version line. The login has to
  ''' be done within i64TimeoutSeconds. bEncrypt switches the link to AES during the login.
  ''' </summary>
  Public Function RcpConnect(sIpAddress As String, sRemoteHostName As String, sTcpPort As String, sRcpPwd As String,
                             losLoginParams As List(Of String), i64TimeoutSeconds As Long, bEncrypt As Boolean) As Boolean
    If IsDisposed Then Return False

    m_sRcpPwd = sRcpPwd
    ' Nothing becomes an empty list so LoginAnswer can AddRange it without a check.
    m_losLoginParams = If(losLoginParams, New List(Of String))
    m_bEncrypt = bEncrypt
    m_i64LoginTimeout = i64TimeoutSeconds
    p_sRemoteHostName = sRemoteHostName

    LogMgr.LogMsg(Me, Function() Me.GetType.ToString & ".RcpConnect from " & p_sLocalHostName & " to " & p_sRcpName & "@" & sRemoteHostName & "(" & sIpAddress & ":" & sTcpPort & ")")
    ' TcpConnect returns False when disposed, for an empty IP, or for a port outside 1..65535. In
    ' that case the state and the timeout stay as they were.
    If TcpConnect(sIpAddress, sTcpPort) = False Then Return False

    SetStatus(eConStat.CONSTAT_CONNECT_TCP)
    ' This timeout covers the TCP connect. evTcpConnected re-arms it from the moment the login is
    ' sent: with 30 s and a connect started at second 1000, the deadline is 1030; if the connect
    ' succeeds at 1002, it becomes 1032.
    m_i64SecTimeout = DateAndTimeLib.DAT_GetCurrentSecond() + i64TimeoutSeconds
    Return True
  End Function

  ''' <summary>
  ''' Sends "command TAB id TAB params" for sCmdLine = "command TAB params". A positive timeout (seconds) arms the
  ''' command timeout, 0 clears it, a negative one leaves it as it is.
  ''' </summary>
  Public Function RcpSendCmd(sCmdLine As String, sId As String, Optional i64TimeoutSeconds As Long = -1) As Boolean
    ' The command is split at the first tab only. "status TAB x=1" with id "7" becomes "status TAB
    ' 7 TAB x=1", and "alive" with id "" becomes "alive TAB".
    Dim iPos As Integer = sCmdLine.IndexOf(vbTab)
    Dim sCmd As String = If(iPos < 0, sCmdLine, sCmdLine.Substring(0, iPos))
    ' A failed send is only logged. The timeout and the last sent command stay unchanged.
    If IsTcpConnected() = False Then
      LogMgr.LogMsg(Me, Me.GetType.ToString & ".RcpSendCmd: Could not send following command to '" & RemoteRcpEndpointDescription & " cause TCP[" & TcpIndex & "] is not connected: " & sCmd, LOGLEVEL.ERR02)
      Return False
    End If

    Dim sLine As String = sCmd & vbTab & sId & If(iPos < 0, "", sCmdLine.Substring(iPos))
    If TcpSend(sLine & vbCrLf) = False Then
      LogMgr.LogMsg(Me, Me.GetType.ToString & ".RcpSendCmd: Could not send following command to '" & RemoteRcpEndpointDescription & " cause TcpSend failed: " & sCmd, LOGLEVEL.ERR02)
      Return False
    End If
    ' Remembered for the timeout message and for the keep-alive interval.
    m_sLastSentCmd = sCmd
    m_i64LastSentSec = DateAndTimeLib.DAT_GetCurrentSecond()

    If i64TimeoutSeconds > 0 Then
      m_i64SecTimeout = DateAndTimeLib.DAT_GetCurrentSecond() + i64TimeoutSeconds
    ElseIf i64TimeoutSeconds = 0 Then
      m_i64SecTimeout = 0
    End If
    Return True
  End Function

  ''' <summary>
  ''' Callers disarm the command timeout with this once the awaited answer has arrived.
  ''' </summary>
  Public Sub RcpResetTimeout()
    m_i64SecTimeout = 0
  End Sub

  Public Sub RcpLogout(Optional ByVal sCaller As String = "")
    ' Only a logged-in link logs out politely. The 5 s timeout then waits for the server's logout
    ' answer or a TCP close; if neither comes, evTimer closes with DCR_CMDTIMEOUT.
    If m_eConStat = eConStat.CONSTAT_AUTHVALID Then
      RcpSendCmd(tokenLogout, "", 5)
      SetStatus(eConStat.CONSTAT_LOGOUT)
      Exit Sub
    End If

    If Len(sCaller) Then sCaller = " by " & sCaller
    ' In any other state the connection is dropped at once with DCR_LOGOUTFORCED.
    CloseConnection(DISCONNECTREASON.DCR_LOGOUTFORCED, "RcpLogout was called" & sCaller & " in connection status " & m_eConStat.ToString, True)
  End Sub

  ''' <summary>The server's version, as its version line tells it at login.</summary>
  Public ReadOnly Property RemoteVersion As String
    Get
      Return m_sRemoteVersion
    End Get
  End Property

  Public ReadOnly Property RemoteMachineName As String
    Get
      Return m_sRemoteMachineName
    End Get
  End Property
#End Region 'RcpConnect, RcpSendCmd, RcpResetTimeout, RcpLogout, Properties

#Region "evTimer - Timeout"

  Private Sub cRcpClntNplBase_evTimer(eTimerType As frmTimerMgr.TIMER_TYPE, dblTimerValue As Double) Handles MyBase.evTimer
    Dim i64Now As Long = DateAndTimeLib.DAT_GetCurrentSecond()
    ' A nonzero Long counts as armed under Option Strict Off. The test is strictly greater, so the
    ' connection closes in the second after the deadline.
    If m_i64SecTimeout AndAlso i64Now > m_i64SecTimeout Then
      ' No warning is shown in LOGOUT, where the server's silence is an expected outcome.
      If m_eConStat <> eConStat.CONSTAT_LOGOUT Then
        MideVia_Msg(Me, MSGLEVEL.MSGWARN, p_sLocalRcpEndpoint, f_ml.GetText(142, "Timeout bei Verbindung zu '%0' im Zustand %1 nach Absenden von '%2'", RemoteRcpEndpointDescription, m_eConStat.ToString, m_sLastSentCmd), f_ml.GetText(122, "Bitte prüfen Sie die Netzwerkverbindungen"), Nothing, "", "RcpErr_" & p_sRcpName & "_Timeout", MSG_ACCEPTSTAT.masLogOnly, True, False)
      End If
      CloseConnection(DISCONNECTREASON.DCR_CMDTIMEOUT, "Timeout in state " & m_eConStat.ToString & " after sending '" & m_sLastSentCmd & "'", True)
    ElseIf m_eConStat = eConStat.CONSTAT_AUTHVALID AndAlso m_i64ServerIdleTimeout > 0 AndAlso i64Now - m_i64LastSentSec >= Math.Max(1, m_i64ServerIdleTimeout \ 3) Then
      RcpSendCmd(tokenAlive, "", -1)
    End If
  End Sub
#End Region 'evTimer - Timeout

#Region "TCP events"

  Private Sub cRcpClntNplBase_evTcpConnected() Handles MyBase.evTcpConnected
    If IsDisposed Then Exit Sub
    ' Login step 1 sends the protocol name and the MD5 of the key, not the key itself.
    Dim sLine As String = tokenLogin & vbTab & tokenRcpName & "=" & p_sRcpName & vbTab & tokenRcpKey & "=" & MideVia_MD5string(m_sRcpKey)
    m_sAcryt = ""
    If m_bEncrypt Then
      ' The random bytes travel base64-encoded in the plain login line. LoginAnswer derives the
      ' AES key from them and the shared key.
      Dim abyKey(32) As Byte
      Security.Cryptography.RandomNumberGenerator.Create().GetBytes(abyKey)
      m_sAcryt = Convert.ToBase64String(abyKey)
      sLine &= vbTab & tokenAcryt & "=" & m_sAcryt
    End If
    RcpSendCmd(sLine, "", m_i64LoginTimeout)
    SetStatus(eConStat.CONSTAT_LOGIN)
  End Sub

  Private Sub cRcpClntNplBase_evTcpIncomingData(ByRef sData As String, ByRef bThisIsForMe As Boolean) Handles MyBase.evTcpIncomingData
    If IsDisposed Then Exit Sub
    ' TCP may split or join lines, so the text goes through the defragger rather than being parsed
    ' here.
    m_oDefragLines.Analyse(sData)
  End Sub

  Private Sub cRcpClntNplBase_evNetworkError(Sender As Object, oNetworkError As cNetworkError) Handles MyBase.evNetworkError
    If IsDisposed Then Exit Sub
    ' Marking the error handled keeps the base class from logging it a second time.
    oNetworkError.ThisErrorWasHandledBy(Me)
    ErrorHandler(DISCONNECTREASON.DCR_TCPERROR, oNetworkError.Caller, oNetworkError.ErrorDescription)
  End Sub

  Private Sub cRcpClntNplBase_evTcpClosed() Handles MyBase.evTcpClosed
    If IsDisposed Then Exit Sub
    ' A TCP close while logging out counts as a normal logout. No disconnect is requested, because
    ' TCP is already closed.
    CloseConnection(If(m_eConStat = eConStat.CONSTAT_LOGOUT, DISCONNECTREASON.DCR_LOGOUTOK, DISCONNECTREASON.DCR_TCPCLOSED), "TCP closed: " & Tcp.CloseInfo, False)
  End Sub
#End Region 'TCP events

#Region "OnLine"

  Private Sub m_oDefragLines_evLineComplete(ByRef sLine As String) Handles m_oDefragLines.evLineComplete
    ' Lines still buffered after a close are dropped.
    If m_eConStat = eConStat.CONSTAT_CLOSED Then Exit Sub
    Dim asFields() As String = sLine.Split(vbTab)
    Dim sRsp As String = asFields(0)
    Dim sId As String = If(asFields.Length > 1, asFields(1), "")
    Dim oParams As New cStringList(sLine, vbTab, "=")
    ' An exception in the line handling is logged as severe and the line is lost. The defragger
    ' keeps running.
    Try
      Select Case sRsp
        Case tokenLogin
          LoginAnswer(sLine, oParams)
        Case tokenLogout
          If m_eConStat = eConStat.CONSTAT_LOGOUT Then
            CloseConnection(DISCONNECTREASON.DCR_LOGOUTOK, "logout OK", True)
          Else
            UnrequestedResponse(sLine)
          End If
        Case Else
          If m_eConStat = eConStat.CONSTAT_AUTHVALID Then
            Dim bProcessed As Boolean = False
            RaiseEvent evRcpLineReceived(sLine, sRsp, sId, bProcessed)
            If Not bProcessed Then LogMgr.LogMsg(Me, LocalRcpEndpointDescription & " has received an unknown response from " & RemoteRcpEndpointDescription & " via " & p_sRcpName & ": " & MideVia_Escaping(sLine), LOGLEVEL.ERR02)
          Else
            UnrequestedResponse(sLine, m_eConStat.ToString)
          End If
      End Select
    Catch ex As Exception
      MideVia_Msg(Me, MSGLEVEL.MSGSEVERE, Me.GetType.ToString & ".cRcpClntNplBase.m_oDefragLines_evLineComplete", ex.ToString, "?", Nothing,
                  "Remote endpoint: " & RemoteRcpEndpointDescription & vbLf & "Connection index: " & TcpIndex & vbLf &
                  "Connection status: " & m_eConStat.ToString & vbLf & "Received RCP line: " & MideVia_Escaping(sLine),
                  "RcpErr_ExceptionLineComplete", MSG_ACCEPTSTAT.masLogOnly, True, True)
    End Try
    ' Runs after both the normal path and a caught exception.
    cObjectMgr.DisposeObj(oParams)
  End Sub

  ''' <summary>
  ''' Steps 2 and 4 of the login: answer the challenge, or take the server's version line and go online.
  ''' </summary>
  Private Sub LoginAnswer(sLine As String, oParams As cStringList)
    ' A refusal in either login step closes the connection through ErrorHandler with
    ' DCR_LOGOUTFORCED.
    If oParams.GetValue(tokenAnswer, "") = cnstAnswerRefused Then
      ErrorHandler(DISCONNECTREASON.DCR_LOGOUTFORCED, "Login", "Login refused by " & RemoteRcpEndpointDescription & ": " & oParams.GetValue(tokenCmt, ""))
      Exit Sub
    End If
    Select Case m_eConStat
      Case eConStat.CONSTAT_LOGIN
        Dim sChallenge As String = oParams.GetValue(tokenServerChallenge, "")
        ' AES is switched on after the challenge arrives and before the response is sent.
        If Len(m_sAcryt) Then Tcp.ActivateAes(AesKey(m_sAcryt, m_sRcpKey))
        ' The response is the MD5 of key:password:challenge, so the password itself is never sent.
        Dim sResponse As String = MideVia_MD5string(m_sRcpKey & ":" & m_sRcpPwd & ":" & sChallenge)
        Dim losVersion As New List(Of String) From {VersionLine(p_sLocalRcpEndpoint, m_sLocalHost, TcpInfo.LocalIpa)}
        losVersion.AddRange(m_losLoginParams)
        RcpSendCmd(tokenLogin & vbTab & tokenClientResponse & "=" & sResponse & vbTab & String.Join(vbTab, losVersion), "", m_i64LoginTimeout)
        SetStatus(eConStat.CONSTAT_AUTH)
      Case eConStat.CONSTAT_AUTH
        m_sRemoteVersion = oParams.GetValue(tokenVersion, "")
        m_sRemoteMachineName = oParams.GetValue(tokenMachine, "")
        ' A value of 0 or less turns the keep-alive off.
        m_i64ServerIdleTimeout = MideVia_String2Int64(oParams.GetValue(tokenTimeout, ""))
        ' From here on, RemoteRcpEndpointDescription names the server's product instead of the
        ' protocol; CloseConnection clears it.
        p_sRemoteRcpEndpoint = oParams.GetValue(tokenProduct, "")
        RaiseEvent evRcpRemoteVersion(m_sRemoteVersion, sLine)
        Dim sRcpVersion As String = oParams.GetValue(tokenRcpVersion, "")
        If Not MideVia_CheckVersion(sRcpVersion, m_sMinVersion) Then
          ErrorHandler(DISCONNECTREASON.DCR_LOGOUTFORCED, "Login", p_sRcpName & " version '" & sRcpVersion & "' of " & RemoteRcpEndpointDescription & " is older than " & m_sMinVersion)
          Exit Sub
        End If
        SetStatus(eConStat.CONSTAT_AUTHVALID)
        ' Clears the login timeout. After login, only a command sent with a positive timeout arms
        ' one again.
        RcpResetTimeout()
        RaiseEvent evRcpLoginOk()
      Case Else
        UnrequestedResponse(sLine, m_eConStat.ToString)
    End Select
  End Sub

  Protected Sub UnrequestedResponse(ByRef sLine As String, Optional ByVal sStatus As String = "")
    If Len(sStatus) Then sStatus = " in status " & sStatus
    LogMgr.LogMsg(Me, RemoteRcpEndpointDescription & " has sent '" & MideVia_Escaping(sLine) & "', but " & LocalRcpEndpointDescription & " was not expecting this" & sStatus & ".", LOGLEVEL.ERR02)
  End Sub
#End Region 'OnLine

#Region "SetStatus, ErrorHandler, CloseConnection"

  ''' <summary>
  ''' Writes only the protocol status slot; the TCP slot belongs to the base class.
  ''' </summary>
  Private Sub SetStatus(eConStat As eConStat)
    m_eConStat = eConStat
    Select Case m_eConStat
      Case eConStat.CONSTAT_IDLE : p_losStatus(m_iNplStatusIdx) = ""
      Case eConStat.CONSTAT_CONNECT_TCP : p_losStatus(m_iNplStatusIdx) = "Connecting on TCP level..."
      Case eConStat.CONSTAT_LOGIN : p_losStatus(m_iNplStatusIdx) = "Login requested..."
      Case eConStat.CONSTAT_AUTH : p_losStatus(m_iNplStatusIdx) = "Authentication sent..."
      Case eConStat.CONSTAT_AUTHVALID : p_losStatus(m_iNplStatusIdx) = "Authentication is valid"
      Case eConStat.CONSTAT_LOGOUT : p_losStatus(m_iNplStatusIdx) = "Logout sent..."
      Case eConStat.CONSTAT_CLOSED : p_losStatus(m_iNplStatusIdx) = "Connection was closed"
    End Select
  End Sub

  Private Sub ErrorHandler(ByVal eReason As DISCONNECTREASON, ByVal sModule As String, ByVal sMsg As String)
    ' Errors during logout, after a close or while disconnecting are ignored, so one failure is
    ' reported and closed only once.
    If m_eConStat = eConStat.CONSTAT_LOGOUT OrElse m_eConStat = eConStat.CONSTAT_CLOSED OrElse p_bDisconnecting Then Exit Sub
    LogMgr.LogMsg(Me, Me.GetType.ToString & " with protocol " & p_sRcpName & " receives error: Status=" & GetStatus() & ", Msg=" & sModule & ": " & sMsg, LOGLEVEL.ERR03)
    RaiseEvent evRcpError(sModule, sMsg)
    CloseConnection(eReason, "ErrorHandler", True)
  End Sub

  Private Sub CloseConnection(ByVal eReason As DISCONNECTREASON, ByVal sReason As String, ByVal bDisconnect As Boolean)
    ' A second close, such as a logout answer followed by the TCP close, does nothing here.
    If m_eConStat = eConStat.CONSTAT_CLOSED Then Exit Sub
    LogMgr.LogMsg(Me, Function() "TCP[" & TcpIndex & "] " & Me.GetType.ToString & ".CloseConnection: Reason=" & sReason)
    ' The state and the timeout change before the event is raised, so handlers see CLOSED and the
    ' timer cannot fire again.
    SetStatus(eConStat.CONSTAT_CLOSED)
    m_i64SecTimeout = 0
    RaiseEvent evRcpDisconnectX(eReason, sReason)
    ' False when the TCP link has already closed by itself.
    If bDisconnect Then TcpDisconnect()
    p_sRemoteRcpEndpoint = ""
  End Sub
#End Region 'SetStatus, ErrorHandler, CloseConnection

End Class
