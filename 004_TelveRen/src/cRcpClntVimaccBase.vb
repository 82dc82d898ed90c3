Option Strict Off
Option Explicit On

Imports MellaVik

''' <summary>
''' Runs the client side of a line-based protocol over a TCP connection from cRcpBase, where each
''' line is a set of semicolon-separated key=value parameters. A connection moves through these
''' states: TCP connect, login, optional challenge-response authentication, authenticated command
''' traffic, then logout. RcpConnect starts the TCP connect, and the TCP-connected handler sends the
''' login command. Incoming data is reassembled into lines by m_oDefragLines; each complete line is
''' parsed into a dictionary and dispatched on its rsp value according to m_eConStat. Each sent
''' command can arm a deadline that the 100 ms timer checks. Timeouts, TCP errors, remote close,
''' logout and forced logout all end in CloseConnection, which raises evRcpDisconnectX and leaves
''' the state at CONSTAT_CLOSED.
''' </summary>
Public Class cRcpClntVimaccBase : Inherits cRcpBase

  Protected Delegate Sub evGetRcpTimeoutEventHandler(ByRef i64RcpTimeout As Long)
  Protected Event evGetRcpTimeout As evGetRcpTimeoutEventHandler
  Protected Delegate Sub evGetRcpPasswordEventHandler(ByRef sPwd As String, bPwdEncryption As Boolean)
  Protected Event evGetRcpPassword As evGetRcpPasswordEventHandler
  Protected Delegate Sub evRcpRemoteVersionEventHandler(ByRef sVersion As String, ByRef sLine As String)
  Protected Event evRcpRemoteVersion As evRcpRemoteVersionEventHandler
  Protected Delegate Sub evRcpLoginOkEventHandler()
  Protected Event evRcpLoginOk As evRcpLoginOkEventHandler
  ''' <summary>
  ''' Raised only in CONSTAT_AUTHVALID for lines whose rsp is neither login nor logout. bProcessed
  ''' arrives as False, and a handler must set it to True, otherwise the line is logged as an
  ''' unknown response.
  ''' </summary>
  Protected Delegate Sub evRcpLineReceivedEventHandler(ByRef sLine As String, ByVal dicParams As Generic.Dictionary(Of String, String), ByRef bProcessed As Boolean)
  Protected Event evRcpLineReceived As evRcpLineReceivedEventHandler
  Protected Delegate Sub evRcpAliveOkEventHandler()
  Protected Event evRcpAliveOk As evRcpAliveOkEventHandler
  Protected Delegate Sub evRcpLogoutOKEventHandler()
  Protected Event evRcpLogoutOK As evRcpLogoutOKEventHandler
  Protected Delegate Sub evRcpErrorEventHandler(ByRef sModule As String, ByRef sMsg As String)
  Protected Event evRcpError As evRcpErrorEventHandler
  ''' <summary>
  ''' Raised by CloseConnection before the TCP disconnect and before the state becomes
  ''' CONSTAT_CLOSED, so handlers still see the previous state through RcpGetConStat.
  ''' </summary>
  Protected Delegate Sub evRcpDisconnectXEventHandler(eReason As DISCONNECTREASON, ByRef sReason As String)
  Protected Event evRcpDisconnectX As evRcpDisconnectXEventHandler

  Const tokenLogin As String = "login"
  Const tokenRsp As String = "rsp"
  Const tokenAnswer As String = "answer"
  Const tokenProtocolversion As String = "protocolversion"
  Const tokenServerchallenge As String = "serverchallenge"
  Const tokenClientresponse As String = "clientresponse"

  ''' <summary>
  ''' Normal order is IDLE, CONNECT_TCP (RcpConnect), LOGIN (TCP connected), AUTH (challenge
  ''' answered), AUTHVALID (answer ok), LOGOUT (RcpLogout), CLOSED (CloseConnection). Dispose sets
  ''' IDLE again.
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

  Private m_sRcpUsr As String = ""
  Private m_sRcpPwd As String = ""
  Private m_eConStat As eConStat = eConStat.CONSTAT_IDLE
  Private m_sLastSentCmd As String = ""
  ''' <summary>
  ''' Absolute second, taken from DAT_GetCurrentSecond, after which the pending operation counts as
  ''' timed out; 0 means no deadline and the timer ignores it.
  ''' </summary>
  Private m_i64SecTimeout As Long = 0
  ''' <summary>
  ''' Slot in the shared p_losStatus list that SetStatus overwrites with this instance's status
  ''' text.
  ''' </summary>
  Private m_iMyStatusIdx As Integer
  ''' <summary>
  ''' Collects TCP chunks and raises evLineComplete once per complete line.
  ''' </summary>
  Private WithEvents m_oDefragLines As MellaVik.cDefragLines = New MellaVik.cDefragLines

#Region "New, Dispose & Events"

  Public Sub New(ByRef sLocalRcpEndpoint As String, ByRef sRcpName As String)
    MyBase.New(sLocalRcpEndpoint, sRcpName, True)

    'registrieren beim Timer, aber noch nicht starten
    '------------------------------------------------
    Const VIMACCCLNTBASE_TIMER As frmTimerMgr.TIMER_TYPE = frmTimerMgr.TIMER_TYPE.TIMER_100_MSEC

    ' Taking Count before Add makes the index point at the new entry; with 3 entries already
    ' present, this instance owns index 3.
    m_iMyStatusIdx = p_losStatus.Count
    p_losStatus.Add("")
    ' These handlers are removed again when evDispose is raised.
    AddHandler evTcpConnected, AddressOf EventhandlerTcpConnected
    AddHandler evTcpIncomingData, AddressOf EventhandlerTcpIncomingData
    AddHandler evNetworkError, AddressOf EventhandlerNetworkError
    AddHandler evTcpClosed, AddressOf EventhandlerTcpClosed
    AddHandler evDispose, AddressOf EventhandlerDispose
    ' Ticks arrive every 100 ms from here on, but a timeout only acts once m_i64SecTimeout is
    ' nonzero.
    Call TimerMgr.Subscribe(Me, VIMACCCLNTBASE_TIMER)
  End Sub

  Private Sub cRcpClntVimaccBase_evDispose() Handles Me.evDispose
    RemoveHandler evTcpConnected, AddressOf EventhandlerTcpConnected
    RemoveHandler evTcpIncomingData, AddressOf EventhandlerTcpIncomingData
    RemoveHandler evNetworkError, AddressOf EventhandlerNetworkError
    RemoveHandler evTcpClosed, AddressOf EventhandlerTcpClosed

    RemoveHandler evDispose, AddressOf EventhandlerDispose
  End Sub
#End Region 'New, Dispose & Events

#Region "RcpConnect, RcpLogout, RcpSendCmd, RcpResetTimeout, RcpGetConStat"

  ''' <summary>
  ''' Stores the credentials for a later challenge response. Returns False when disposed or when
  ''' TcpConnect fails, leaving the state unchanged in both cases.
  ''' </summary>
  Public Function RcpConnect(sIpAddress As String, sRemoteHostName As String, sTcpPort As String, sRcpUsr As String, sRcpPwd As String,
                             Optional ByVal i64TimeoutSeconds As Long = 30) As Boolean

    If IsDisposed() Then Return False

    m_sRcpUsr = sRcpUsr
    m_sRcpPwd = sRcpPwd
    p_sRemoteHostName = sRemoteHostName ' and also TCP Hostname, will be owerwritten by TcpConnect (Endpointname)

    LogMgr.LogMsg(Me, Function() Me.GetType.ToString & ".RcpConnect from " & p_sLocalHostName & " to " & p_sRcpName & "@" & sRemoteHostName & "(" & sIpAddress & ":" & sTcpPort & ")")

    If TcpConnect(sIpAddress, sTcpPort) = False Then Return False 'CONNECT_INPROGRESS

    SetStatus(eConStat.CONSTAT_CONNECT_TCP)

    ' Example: at second 1000 with the default 30, the deadline is 1030. Once TCP connects, the
    ' login command replaces it with a fresh 30-second deadline.
    m_i64SecTimeout = DateAndTimeLib.DAT_GetCurrentSecond() + i64TimeoutSeconds
    Return True

  End Function

  Public Function RcpGetConStat() As eConStat

    Return m_eConStat

  End Function

  ''' <summary>
  ''' Sends "cmd=" plus the command and CRLF, and remembers it for timeout messages. A positive
  ''' timeout arms a new deadline, 0 disarms it, and a negative value keeps the current deadline.
  ''' </summary>
  Public Function RcpSendCmd(ByRef sCmd As String, Optional ByVal i64TimeoutSeconds As Long = 30) As Boolean

    If IsTcpConnected() = False Then
      LogMgr.LogMsg(Me, Me.GetType.ToString & ".RcpSendCmd: Could not send following command to '" & RemoteRcpEndpointDescription & " cause TCP[" & TcpIndex & "] is not connected: " & sCmd, LOGLEVEL.ERR02)
      Return False
    End If

    If TcpSend("cmd=" & sCmd & vbCrLf) = False Then
      LogMgr.LogMsg(Me, Me.GetType.ToString & ".RcpSendCmd: Could not send following command to '" & RemoteRcpEndpointDescription & " cause TcpSend failed: " & sCmd, LOGLEVEL.ERR02)
      Return False
    End If

    m_sLastSentCmd = "cmd=" & sCmd

    If i64TimeoutSeconds > 0 Then
      m_i64SecTimeout = DateAndTimeLib.DAT_GetCurrentSecond + i64TimeoutSeconds
    ElseIf i64TimeoutSeconds = 0 Then
      m_i64SecTimeout = 0
    End If
    Return True

  End Function 'RcpSendCmd

  ''' <summary>
  ''' Disarms the deadline, for example after a successful login, so the timer will not close the
  ''' connection.
  ''' </summary>
  Public Sub RcpResetTimeout()

    m_i64SecTimeout = 0

  End Sub

  ''' <summary>
  ''' When authenticated, sends logout with a 5-second deadline and waits for the logout response.
  ''' In any other state it closes at once with DCR_LOGOUTFORCED.
  ''' </summary>
  Public Sub RcpLogout(Optional ByVal sCaller As String = "")


    If m_eConStat = eConStat.CONSTAT_AUTHVALID Then
      Call RcpSendCmd("logout", 5)
      ' Assigned directly rather than through SetStatus, so the p_losStatus text is not updated
      ' here.
      m_eConStat = eConStat.CONSTAT_LOGOUT
      Exit Sub
    End If

    ' Under Option Strict Off, a nonzero length counts as True.
    If Len(sCaller) Then sCaller = " by " & sCaller

    Call CloseConnection(DISCONNECTREASON.DCR_LOGOUTFORCED, "RcpLogout was called" & sCaller & " in connection status " & m_eConStat.ToString, True)
  End Sub

#End Region 'RcpConnect, RcpLogout, RcpSendCmd, RcpResetTimeout, RcpGetConStat

  Protected Sub UnrequestedResponse(ByRef sLine As String, Optional ByVal sStatus As String = "")
    If Len(sStatus) Then sStatus = " in status " & sStatus
    LogMgr.LogMsg(Me, RemoteRcpEndpointDescription & " has sent '" & MideVia_Escaping(sLine) & "', but " & LocalRcpEndpointDescription & " was not expecting this" & sStatus & ".", LOGLEVEL.ERR02)
  End Sub

#Region "evTimer - Timeout"

  ''' <summary>
  ''' On each 100 ms tick, closes with DCR_CMDTIMEOUT once the current second is past an armed
  ''' deadline. Because the test is strictly greater, a deadline of 1030 fires at second 1031.
  ''' CloseConnection resets the deadline to 0.
  ''' </summary>
  Private Sub Me_evTimer(eTimerType As frmTimerMgr.TIMER_TYPE, dblTimerValue As Double) Handles Me.evTimer

    Select Case eTimerType
      Case frmTimerMgr.TIMER_TYPE.TIMER_100_MSEC
        If m_i64SecTimeout Then
          If DateAndTimeLib.DAT_GetCurrentSecond() > m_i64SecTimeout Then
            Select Case m_eConStat
              ' In LOGOUT the warning is skipped, but the connection is still closed below.
              Case eConStat.CONSTAT_LOGOUT
              ' no msg is give, CloseConnection will end cause disconnect is not requested anymore
              Case Else
                Call MideVia_Msg(Me, MSGLEVEL.MSGWARN, p_sLocalRcpEndpoint, f_ml.GetText(142, "Timeout bei Verbindung zu '%0' im Zustand %1 nach Absenden von '%2'", RemoteRcpEndpointDescription, m_eConStat.ToString, m_sLastSentCmd), f_ml.GetText(122, "Bitte prüfen Sie die Netzwerkverbindungen"), Nothing, "", "RcpErr_" & p_sRcpName & "_Timeout", MSG_ACCEPTSTAT.masLogOnly, True, False)
            End Select
            Call CloseConnection(DISCONNECTREASON.DCR_CMDTIMEOUT, "Timeout in state " & m_eConStat.ToString & " after sending '" & m_sLastSentCmd & "'", True)
          End If
        End If
      Case Else
    End Select
  End Sub
#End Region 'evTimer - Timeout

#Region "TCP events"

  ''' <summary>
  ''' Sends login with a 30-second deadline; the state text then shows the login request.
  ''' </summary>
  Private Sub EventhandlerTcpConnected()
    If IsDisposed() Then Exit Sub

    RcpSendCmd(tokenLogin, 30)
    SetStatus(eConStat.CONSTAT_LOGIN)
  End Sub

  Private Sub EventhandlerTcpIncomingData(ByRef sData As String, ByRef bThisIsForMe As Boolean)
    If IsDisposed() Then Exit Sub

    ' bThisIsForMe is left untouched; complete lines continue in m_oDefragLines_evLineComplete.
    m_oDefragLines.Analyse(sData)
  End Sub

  Private Sub EventhandlerNetworkError(Sender As Object, oNetworkError As cNetworkError)
    If IsDisposed() Then Exit Sub

    ' Marks the error as handled by this instance before routing it to ErrorHandler as
    ' DCR_TCPERROR.
    oNetworkError.ThisErrorWasHandledBy(Me)
    ErrorHandler(DISCONNECTREASON.DCR_TCPERROR, oNetworkError.Caller, oNetworkError.ErrorDescription)
  End Sub

  Private Sub EventhandlerTcpClosed()
    If IsDisposed() Then Exit Sub

    ' bDisconnect is False because the TCP side is already closed.
    Call CloseConnection(DISCONNECTREASON.DCR_TCPCLOSED, "EventhandlerTcpClosed", False)
  End Sub

  ''' <summary>
  ''' Stops timer ticks, disarms the deadline and disposes the line assembler, so no further lines
  ''' or timeouts are processed.
  ''' </summary>
  Private Sub EventhandlerDispose()
    Call TimerMgr.Unsubscribe(Me)
    Call SetStatus(eConStat.CONSTAT_IDLE)

    m_i64SecTimeout = 0

    cObjectMgr.DisposeObj(m_oDefragLines)

  End Sub
#End Region 'TCP events

#Region "OnLine"

  Private Sub m_oDefragLines_evLineComplete(ByRef sLine As String) Handles m_oDefragLines.evLineComplete
    Dim sError As String = Nothing
    ' Syntax errors do not stop processing; the partial dictionary is still dispatched.
    Dim dicLineParams As Generic.Dictionary(Of String, String) = MideVia_DeEscapingVimaccParams(sLine, sError)
    If Len(sError) Then LogMgr.LogMsg(Me, LocalRcpEndpointDescription & " has detected syntax errors in response from " & RemoteRcpEndpointDescription & " via " & p_sRcpName & ": " & sError & vbCrLf & MideVia_Escaping(sLine), LOGLEVEL.ERR02)
    Dim sRsp As String = MideVia_Get(dicLineParams, tokenRsp)

    ' Starts as True, so only the authenticated catch-all branch can cause the unknown-response
    ' log below.
    Dim bOkay As Boolean = True
    Try
      Select Case sRsp
        Case tokenLogin
          Select Case m_eConStat
            Case eConStat.CONSTAT_LOGIN, eConStat.CONSTAT_AUTH
              Dim sVersion As String = MideVia_Get(dicLineParams, tokenProtocolversion)
              If Len(sVersion) Then RaiseEvent evRcpRemoteVersion(sVersion, sLine)

              ' The answer is compared case-insensitively by prefix, so "OK" and "okay" both count
              ' as success.
              If LCase(MideVia_Get(dicLineParams, tokenAnswer)).StartsWith("ok") Then
                SetStatus(eConStat.CONSTAT_AUTHVALID)
                RcpResetTimeout()
                RaiseEvent evRcpLoginOk()

              Else
                ' If neither ok nor a challenge arrives, nothing is sent and the login deadline is
                ' left to close the connection.
                Dim sServerChallenge As String = MideVia_Get(dicLineParams, tokenServerchallenge)
                If Len(sServerChallenge) Then
                  'Response vorhanden => CHAP Login möglich:
                  Dim sResponse As String = MideVia_MD5string(String.Concat(m_sRcpUsr, ":", m_sRcpPwd, ":", sServerChallenge))
                  RcpSendCmd(tokenLogin & ";" & tokenClientresponse & "=" & sResponse, 30)
                  SetStatus(eConStat.CONSTAT_AUTH)
                End If
              End If
            Case Else
              UnrequestedResponse(sLine)
          End Select
        Case "logout"
          Select Case m_eConStat
            Case eConStat.CONSTAT_LOGOUT
              RaiseEvent evRcpLogoutOK()
              Call CloseConnection(DISCONNECTREASON.DCR_LOGOUTOK, "logout OK", True)
            Case Else
              UnrequestedResponse(sLine)
          End Select
        Case Else
          ' Outside AUTHVALID the line is only logged; bOkay stays True, so it is not logged a
          ' second time as unknown.
          If m_eConStat = eConStat.CONSTAT_AUTHVALID Then
            bOkay = False
            RaiseEvent evRcpLineReceived(sLine, dicLineParams, bOkay)
          Else
            LogMgr.LogMsg(Me, RemoteRcpEndpointDescription & " has sent '" & MideVia_Escaping(sLine) & "', but " & LocalRcpEndpointDescription & " was not logged in.", LOGLEVEL.ERR02)
          End If
      End Select
      If bOkay = False Then LogMgr.LogMsg(Me, LocalRcpEndpointDescription & " has received an unknown response from " & RemoteRcpEndpointDescription & " via " & p_sRcpName & ": " & MideVia_Escaping(sLine), LOGLEVEL.ERR02)
    Catch ex As Exception
      ' Exceptions, including those thrown by event handlers, are reported and swallowed; the
      ' connection stays open.
      Call MideVia_Msg(Me, MSGLEVEL.MSGSEVERE, Me.GetType.ToString & ".cRcpClntNplBase.m_oDefragLines_evLineComplete", ex.ToString _
                     , "?", Nothing, "Remote endpoint: " & RemoteRcpEndpointDescription & vbLf _
                                    & "Connection index: " & TcpIndex & vbLf _
                                    & "Connection status: " & m_eConStat.ToString & vbLf _
                                    & "Received RCP line: " & MideVia_Escaping(sLine) _
                     , "RcpErr_ExceptionLineComplete", MSG_ACCEPTSTAT.masLogOnly, True, True)
    End Try
  End Sub

  ''' <summary>Values of VIMACC Params are escaped e.g. ''name=Jane'' and ''motto=first\; second'' etc. This function de-escapes these strings
  ''' into a dictionary of parameter names and values.
  ''' </summary>
  Public Function MideVia_DeEscapingVimaccParams(ByRef s As String, Optional ByRef sError As String = Nothing) As Generic.Dictionary(Of String, String)
    ' Returns Nothing for Nothing, and an empty dictionary for an empty string. Example:
    ' "rsp=login;motto=a\;b" gives rsp="login" and motto="a;b".
    If s Is Nothing Then Return Nothing
    Dim aseKeyValue As New Generic.Dictionary(Of String, String)
    Dim sbKey As New System.Text.StringBuilder, sbValue As New System.Text.StringBuilder
    Dim bEscape As Boolean = False
    Dim bInValue As Boolean = False
    Dim strErrors As New System.Text.StringBuilder
    ' Appends to the value once "=" has been seen, otherwise to the key.
    Dim addNextChar As Action(Of Char) = Sub(ch)
                                           If bInValue Then
                                             sbValue.Append(ch)
                                           Else
                                             sbKey.Append(ch)
                                           End If
                                         End Sub
    For idx As Integer = 0 To s.Length - 1
      Dim ch As Char = s(idx)
      ' The character after a backslash is mapped. Unknown escapes are kept literally and reported
      ' with position and code. A backslash at the very end is dropped without an error.
      If bEscape Then
        bEscape = False
        Select Case ch
          Case "\"c : addNextChar("\"c)
          Case "a"c : addNextChar(ChrW(7)) 'BELL
          Case "b"c : addNextChar(ChrW(8)) 'BACKSPACE
          Case "f"c : addNextChar(ChrW(12)) 'FORMFEED
          Case "n"c : addNextChar(ChrW(10)) 'NEWLINE
          Case "r"c : addNextChar(ChrW(13)) 'CARRIGE
          Case "t"c : addNextChar(ChrW(9)) 'HORIZONTAL TABULATOR
          Case "v"c : addNextChar(ChrW(11))  'VERTICAL TABULATOR
          Case "e"c : addNextChar(ChrW(27))  'ESCAPE
          Case "'"c : addNextChar("'"c)
          Case """"c : addNextChar(""""c)
          Case "?"c : addNextChar("?"c)
          Case ";"c : addNextChar(";"c)
          Case Else : addNextChar(ch) : strErrors.Append("[" & idx & "]='" & ch & "'(" & Asc(ch) & "), ")
        End Select
        Continue For
      End If
      Select Case ch
        Case ";"c
          If bInValue Then
            ' A duplicate name is reported, and the later value replaces the earlier one.
            If aseKeyValue.ContainsKey(sbKey.ToString) Then strErrors.Append("[" & idx & "]=duplicate param name '" & sbKey.ToString & "', ")
            aseKeyValue(sbKey.ToString) = sbValue.ToString
            sbKey.Clear() : sbValue.Clear()
            bInValue = False
          Else
            ' A key without "=" is discarded; for "abc;x=1" only x is stored.
            strErrors.Append("[" & idx & "]=';' without previous param value, ")
            sbKey.Clear()
          End If
        Case "="c
          If bInValue Then
            ' Further "=" signs belong to the value; "k=a=b" gives k="a=b".
            addNextChar(ch)
          Else
            If sbKey.Length = 0 Then strErrors.Append("[" & idx & "]='=' without previous param name, ")
            bInValue = True
          End If
        Case "\"c
          bEscape = True
        Case Else : addNextChar(ch)
      End Select
    Next
    ' The last parameter needs no closing ";". A trailing key without "=" is dropped silently.
    If bInValue Then
      If aseKeyValue.ContainsKey(sbKey.ToString) Then strErrors.Append("[" & s.Length & "]=duplicate param name '" & sbKey.ToString & "', ")
      aseKeyValue(sbKey.ToString) = sbValue.ToString
    End If
    ' sError is set only when errors exist. The Substring drops the trailing ", " for the log
    ' text.
    If strErrors.Length Then
      sError = strErrors.ToString
      LogMgr.LogMsg("MellaVik", "MideVia_DeEscapingVimaccParams: Invalid escaped chars [<position>]='<character>'(<asciicode>): " & sError.Substring(0, (sError.Length - 2)) & " in string '" & s & "'", LOGLEVEL.ERR02)
    End If
    Return aseKeyValue
  End Function 'MideVia_DeEscapingVimaccParams

#End Region 'OnLine

#Region "SetStatus, ErrorHandler, CloseConnection"

  ''' <summary>
  ''' Records the state and mirrors it as readable text into this instance's p_losStatus slot.
  ''' </summary>
  Private Sub SetStatus(eConStat As eConStat)
    m_eConStat = eConStat
    Select Case m_eConStat
      Case eConStat.CONSTAT_IDLE : p_losStatus(m_iMyStatusIdx) = ""
      Case eConStat.CONSTAT_CONNECT_TCP : p_losStatus(m_iMyStatusIdx) = "Connecting on TCP level..."
      Case eConStat.CONSTAT_LOGIN : p_losStatus(m_iMyStatusIdx) = "Login requested..."
      Case eConStat.CONSTAT_AUTH : p_losStatus(m_iMyStatusIdx) = "Authentication sent..."
      Case eConStat.CONSTAT_AUTHVALID : p_losStatus(m_iMyStatusIdx) = "Authentication is valid"
      Case eConStat.CONSTAT_LOGOUT : p_losStatus(m_iMyStatusIdx) = "Logout sent..."
      Case eConStat.CONSTAT_CLOSED : p_losStatus(m_iMyStatusIdx) = "Connection was closed"
      Case Else : p_losStatus(m_iMyStatusIdx) = "Error: Invalid Status " & m_eConStat.ToString
    End Select
  End Sub

  ''' <summary>
  ''' Ignored during logout or while the base class is already disconnecting. Otherwise the message
  ''' is extended with the remote endpoint, logged, raised as evRcpError, and the connection is
  ''' closed with a TCP disconnect.
  ''' </summary>
  Private Sub ErrorHandler(ByVal eReason As DISCONNECTREASON, ByVal sModule As String, ByVal sMsg As String)
    If (m_eConStat = eConStat.CONSTAT_LOGOUT) Or p_bDisconnecting Then
      ' in logout tritt einfach ein Close auf. (Hinweis auf Message kann aus versucht werden, danach noch zu senden,
      ' in Disconnect (p_bDisconnecting) ist ein error ebenfalls kein Problem, da bereits getrennt
      Exit Sub
    End If

    Dim sFaulty As String = sModule
    If Len(sFaulty) Then sFaulty = sFaulty & ": "
    sMsg = sMsg & ", " & f_ml.GetText(127, "Gegenstelle") & ": " & RemoteRcpEndpointDescription

    LogMgr.LogMsg(Me, Me.GetType.ToString & " with protocol " & p_sLocalRcpEndpoint & " receives TcpError: Status=" & GetStatus() & ", Msg=" & sFaulty & sMsg, LOGLEVEL.ERR03)
    RaiseEvent evRcpError(sModule, sMsg)
    Call CloseConnection(eReason, "ErrorHandler", True)
  End Sub

  ''' <summary>
  ''' Always logs the request, but does nothing more once the state is CONSTAT_CLOSED.
  ''' </summary>
  Private Sub CloseConnection(ByVal eReason As DISCONNECTREASON, ByVal sReason As String, Optional ByVal bDisconnect As Boolean = False)
    LogMgr.LogMsg(Me, Function() "TCP[" & TcpIndex & "] " & Me.GetType.ToString & ".CloseConnection: Reason=" & sReason & TimerMgr.CheckTimerStatus())
    If m_eConStat = eConStat.CONSTAT_CLOSED Then Exit Sub

    ' A Static local in an instance method is kept per instance. It stops a nested call, for
    ' example from an evRcpDisconnectX handler or TcpDisconnect, from running the close sequence
    ' twice.
    Static bIsActive As Boolean = False
    If bIsActive = False Then
      bIsActive = True

      RaiseEvent evRcpDisconnectX(eReason, sReason)
      If bDisconnect Then TcpDisconnect()
      SetStatus(eConStat.CONSTAT_CLOSED)
      ' Clears the remote endpoint name and the deadline, so the timer cannot fire again for this
      ' connection.
      p_sRemoteRcpEndpoint = ""

      m_i64SecTimeout = 0

      bIsActive = False
    End If
  End Sub

#End Region 'SetStatus, ErrorHandler, CloseConnection

End Class
