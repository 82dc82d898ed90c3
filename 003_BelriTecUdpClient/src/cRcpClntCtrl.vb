' Drives one RCP client session to a BelriTec TCP Server. Connect logs in with this instance's
' device type and identity, and the Send and Announce methods send tab-separated key=value command
' lines. The constructor subscribes private handlers to the base-class events, and the evDispose
' handler removes the same set. Those handlers turn base events into this class's own events, log
' through MideVia_Msg, and update fields on frmConfig, frmWhiteList and frmDataConnectionTable
' directly. evLoginOk carries whatever server instance name the last remote-version line stored,
' or an empty string if none arrived.
Imports TelveRen
Imports MellaVik
Imports MellaVik.MellaVik

Public Class cRcpClntCtrl : Inherits cRcpClntNplBase
   ''' <summary>
   ''' This value is sent in the login info from Connect and again in every forwardjob command.
   ''' </summary>
   Private Const MY_DEVICETYPE = "BelriTec_UDP_Client1" ' used in login, serves to diffentiate between forward targets
   Private Const cnstMinimumRequiredServerVersion As String = "0.1.0.7" ' Ver.0.1.0.5 do not send data connection state of acknowledged connections
   Public Const cnstRemoteStationType As String = "BelriTec TCP Server"
   ''' <summary>
   ''' This is the version check result passed with evLoginOk. OK and Outdated come from comparing
   ''' against cnstMinimumRequiredServerVersion, and Failed means no comparison took place.
   ''' </summary>
   Public Enum eVersionCheck
      OK
      Outdated
      Failed
   End Enum

   ''' <summary>
   ''' This is set only in the constructor. Count is read before the Add, so it is the position of
   ''' the "New" entry this instance appends. For example, with 3 entries already present the index
   ''' is 3.
   ''' </summary>
   Private ReadOnly m_iMyStatusIdx As Integer
   ''' <summary>
   ''' This is filled from the InstanceName key of the remote version line and stays empty until
   ''' such a line arrives.
   ''' </summary>
   Private m_sServerInstanceName As String = ""

   Public Sub New()
      MyBase.New("BelriTecUDPClient", "REMOTE_TCP_RCP", Environment.MachineName, "<RCP_KEY_PLACEHOLDER>", "0.0.0.1")
      m_iMyStatusIdx = MyBase.p_losStatus.Count
      MyBase.p_losStatus.Add("New")

      ' The evDispose handler removes exactly these six handlers, so the two lists must be kept in
      ' step when one changes.
      AddHandler MyBase.evRcpRemoteVersion, AddressOf EventhandlerRemoteVersion
      AddHandler MyBase.evRcpLoginOk, AddressOf EventhandlerLoginOk
      AddHandler MyBase.evRcpLineReceived, AddressOf EventhandlerRcpLineReceived
      AddHandler MyBase.evRcpError, AddressOf EventhandlerRcpError
      AddHandler MyBase.evRcpDisconnectX, AddressOf EventhandlerRcpDisconnect
      AddHandler MyBase.evDnsResultRemote, AddressOf EventhandlerDnsResultRemote
   End Sub

   Private Sub cRcpClntCtrl_evDispose() Handles MyBase.evDispose
      RemoveHandler MyBase.evRcpRemoteVersion, AddressOf EventhandlerRemoteVersion
      RemoveHandler MyBase.evRcpLoginOk, AddressOf EventhandlerLoginOk
      RemoveHandler MyBase.evRcpLineReceived, AddressOf EventhandlerRcpLineReceived
      RemoveHandler MyBase.evRcpError, AddressOf EventhandlerRcpError
      RemoveHandler MyBase.evRcpDisconnectX, AddressOf EventhandlerRcpDisconnect
      RemoveHandler MyBase.evDnsResultRemote, AddressOf EventhandlerDnsResultRemote
   End Sub

   Public Event evLoginOk(ByRef sServerName As String, ByRef sRemoteMachineName As String, ByRef sDnsName As String, ByRef sRemoteIP As String, iRemotePort As Integer, sRemoteVersion As String, bIsEncrypted As Boolean, status As eVersionCheck, sLoginInfo As String)
   ''' <summary>
   ''' Subscribers may set iIdx to the forward job's index. If it stays 0, the log line shows N/A.
   ''' </summary>
   Public Event evForwardJobAcknowledged(ByRef sAction As String, bOk As Boolean, oForwardJobParams As cForwardJobParams, ByRef sCmt As String, ByRef iIdx As Integer)
   Public Event evIncomingDataConnection(oDataConnectionParams As cDataConnectionParams)
   Public Event evError(sMsg As String)
   Public Event evDisconnected()
   Public Event evRemoteDnsNameChanged(sender As ctlDnsHostName, eDnsStatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
   Public Event evNewNetInfos(oDataConnectionParams As cDataConnectionParams)

   Public Sub Connect(ByRef sIpAddress As String, ByRef sIpPort As String, ByRef sRcpPwd As String, ByRef sClientUuid As String, ByRef sInstanceName As String)
      Const iRcpLoginTimeoutSec As Long = 30
      ' These three key=value entries form the login info, for example
      ' "devtype=BelriTec_UDP_Client1".
      Dim asInstanceInfo = New List(Of String) From {"devtype=" & MY_DEVICETYPE, "InstanceUuid=" & sClientUuid, "InstanceName=" & sInstanceName}

      ' The encryption choice is read from the config checkbox at connect time, so changing it
      ' later needs a reconnect.
      ' A connect that can't begin (no host, no valid port) ends like a refused login.
      If Not RcpConnect(sIpAddress, "", sIpPort, sRcpPwd, asInstanceInfo, iRcpLoginTimeoutSec, frmConfig.chbEncryptTcpToServer.Checked) Then
         ' This goes through the normal error path, which also raises evError and calls RcpLogout.
         EventhandlerRcpError("Connect", "invalid server address or port '" & sIpAddress & ":" & sIpPort & "'")
      End If
   End Sub

   ''' <summary>
   ''' The arrow shows the link state: "||" when there is no Tcp object, "[§§]" when it is
   ''' encrypted, and nothing otherwise. An encrypted link gives "local &lt;-[§§]-&gt; remote".
   ''' </summary>
   Public Overrides Function ToString() As String
      Dim sMode = If(Tcp Is Nothing, "||", If(Tcp.IsEncrypted, "[§§]", ""))
      Return LocalRcpEndpointDescription & " <-" & sMode & "-> " & RemoteRcpEndpointDescription
   End Function

   ''' <summary>
   ''' Builds one tab-separated line such as "forwardjob", "action=start", "devtype=…",
   ''' "InstanceUuid=…", "InstanceName=…" followed by the job parameters. The identity values are
   ''' read from frmConfig at send time, not from the arguments given to Connect. The server's reply
   ''' is handled by the forwardjob case in EventhandlerRcpLineReceived.
   ''' </summary>
   Public Sub SendForwardJob(bStart As Boolean, oForwardJobParams As cForwardJobParams)
      Const iRcpCmdTimeoutSec As Integer = 30
      RcpSendCmd("forwardjob" & ControlChars.Tab & "action=" & If(bStart, "start", "stop") & ControlChars.Tab &
                 "devtype=" & MY_DEVICETYPE & ControlChars.Tab &
                 "InstanceUuid=" & frmConfig.Uuid & ControlChars.Tab &
                 "InstanceName=" & frmConfig.InstanceName & ControlChars.Tab & oForwardJobParams.RcpParams(ControlChars.Tab), "", iRcpCmdTimeoutSec)
   End Sub

   Public Sub AnnounceNewNetInfo(oDataConnectionParams As cDataConnectionParams)
      ' Unlike SendForwardJob, no timeout argument is passed here.
      RcpSendCmd("newnetinfos" & ControlChars.Tab & oDataConnectionParams.RcpParams(ControlChars.Tab), "")
   End Sub

   Public Sub AnnounceNetworkError(oDataConnectionParams As cDataConnectionParams, oNetworkError As cNetworkError)
      ' The data connection parameters come first, then the error parameters, all joined by tabs
      ' into one command line.
      RcpSendCmd("networkerror" & ControlChars.Tab & oDataConnectionParams.RcpParams(ControlChars.Tab) & ControlChars.Tab & oNetworkError.RcpParams(ControlChars.Tab), "")
   End Sub

   ''' <summary>
   ''' sVersion is not used. Only the InstanceName key is taken from the line, with an empty string
   ''' when that key is missing.
   ''' </summary>
   Private Sub EventhandlerRemoteVersion(ByRef sVersion As String, ByRef sLine As String)
      Dim oStringList As New cStringList(sLine, ControlChars.Tab, "=")
      m_sServerInstanceName = oStringList.GetValue("InstanceName", "")
   End Sub

   Private Sub EventhandlerLoginOk()
      Dim status As eVersionCheck
      Dim sMsg As String = " " & RemoteMachineName & "@" & TcpInfo.RemoteDnsName & "(" & Tcp.RemoteIP & ":" & Tcp.RemotePort & ") Ver." & RemoteVersion
      ' Version comparison runs only for a non-empty RemoteVersion that fails MideVia_CheckString;
      ' any other value reports Failed.
      If Len(RemoteVersion) AndAlso Not MideVia_CheckString(RemoteVersion, "0123456789.") Then
         ' A True result is treated as meeting the minimum version, and False as outdated.
         If MideVia_CheckVersion(RemoteVersion, cnstMinimumRequiredServerVersion) Then
            sMsg = "Connected to BelriTec TCP Server" & sMsg
            MideVia_Msg(Me, MSGLEVEL.miINFO, cnstRemoteStationType, sMsg)
            status = eVersionCheck.OK
         Else
            sMsg = "Outdated version of BelriTec TCP Server" & sMsg
            Dim strMsgDetails = "Please update BelriTec TCP Server at least to version " & cnstMinimumRequiredServerVersion
            MideVia_Msg(Me, MSGLEVEL.miACKNOWLEDGE, cnstRemoteStationType, sMsg, strMsgDetails)
            ' The details are appended so that evLoginOk subscribers get the full text that was
            ' logged.
            sMsg &= ". " & strMsgDetails & "!"
            status = eVersionCheck.Outdated
         End If
      Else
         sMsg = "Error when checking version of BelriTec TCP Server" & sMsg
         MideVia_Msg(Me, MSGLEVEL.miFAIL, cnstRemoteStationType, sMsg)
         status = eVersionCheck.Failed
      End If

      RaiseEvent evLoginOk(m_sServerInstanceName, RemoteMachineName, TcpInfo.RemoteDnsName, Tcp.RemoteIP, Tcp.RemotePort, RemoteVersion, Tcp.IsEncrypted, status, sMsg)
      ' The data connection window title is set here and reset to a no-connection text in
      ' EventhandlerRcpDisconnect.
      frmDataConnectionTable.Text = frmMain.Text & " - Data Connections to " & RemoteRcpEndpointDescriptionWithoutPort
   End Sub

   ''' <summary>
   ''' Dispatch depends on sRsp, while sLine is parsed only for its key=value pairs. bProcessed is
   ''' set before the Try, so it stays True when a case throws. Only Case Else leaves an unknown
   ''' response unprocessed.
   ''' </summary>
   Private Sub EventhandlerRcpLineReceived(ByRef sLine As String, ByRef sRsp As String, ByRef sId As String, ByRef bProcessed As Boolean)
      Dim oStringList As New cStringList(sLine, ControlChars.Tab, "=")
      Dim sCmt As String = oStringList.GetValue("cmt", "")
      bProcessed = True
      Try
         ' parse and execute command
         Select Case sRsp
            ' Each whitelist reply sets the colour of the config checkbox and shows the server's
            ' cmt text on the whitelist form.
            Case "whitelist OK"
               frmConfig.cbWhiteList.BackColor = Drawing.Color.Lime
               frmWhiteList.labStatus.Text = sCmt
            Case "whitelist empty"
               frmConfig.cbWhiteList.BackColor = Drawing.SystemColors.ButtonFace
               frmWhiteList.labStatus.Text = sCmt
            Case "whitelist failed"
               frmConfig.cbWhiteList.BackColor = Drawing.Color.Red
               frmWhiteList.labStatus.Text = sCmt
            Case "forwardjob"
               RcpResetTimeout()
               Dim sAction As String = oStringList.GetValue("action", "")
               Dim sResult As String = oStringList.GetValue("result", "")
               Dim oForwardJobParams As New cForwardJobParams(oStringList)
               ' Only the exact result "OK" counts as success. Any other value, including a
               ' missing key, logs at acknowledge level.
               Dim bOk As Boolean = sResult = "OK"
               Dim iMsgLevel As MSGLEVEL = If(bOk, MSGLEVEL.miINFO, MSGLEVEL.miACKNOWLEDGE)
               Dim iIdx As Integer = 0
               RaiseEvent evForwardJobAcknowledged(sAction, bOk, oForwardJobParams, sCmt, iIdx)
               ' iIdx stays 0 unless a subscriber changes it. A value of 0 or less gives " -->
               ' N/A", and 3 gives " --> FJ[3]".
               Dim sIdx As String = If(iIdx <= 0, " --> N/A", " --> FJ[" & iIdx & "]")
               MideVia_Msg(Me, iMsgLevel, InstanceName, sRsp & ": " & sCmt & " {" & oForwardJobParams.ToString & "}" & sIdx)
            Case "incoming tcp connection"
               ' The whole parsed line becomes the data connection parameters, and the same holds
               ' for newnetinfos below.
               RaiseEvent evIncomingDataConnection(New cDataConnectionParams(oStringList))
            Case "newnetinfos"
               RaiseEvent evNewNetInfos(New cDataConnectionParams(oStringList))
            Case Else
               bProcessed = False
         End Select
      Catch ex As Exception
         ' The log entry carries the endpoint, the connection index and the escaped line, so the
         ' failing input can be seen.
         MideVia_Msg(Me, MSGLEVEL.miFAIL, InstanceName, ex.ToString, "?",,
                "Remote endpoint:   " & RemoteRcpEndpointDescription & ControlChars.Cr &
                "Connection index:  " & TcpIndex & ControlChars.Cr &
                "Received RCP line: " & MideVia_Escaping(sLine))
      End Try
   End Sub

   ''' <summary>
   ''' Every RCP error ends the session: it is logged, evError is raised, and then RcpLogout is
   ''' called.
   ''' </summary>
   Private Sub EventhandlerRcpError(ByRef sModule As String, ByRef sMsg As String)
      ' The separator is added only for a non-empty module, giving for example "Connect: invalid
      ' server address…". sModule is ByRef, so the caller's variable also gets the suffix.
      If Len(sModule) Then sModule = sModule & ": "
      MideVia_Msg(Me, MSGLEVEL.miFAIL, InstanceName, sModule & sMsg)
      RaiseEvent evError(sModule & sMsg)
      RcpLogout()
   End Sub

   ''' <summary>
   ''' eReason and sReason are not used, so every disconnect is logged and reported the same way.
   ''' </summary>
   Private Sub EventhandlerRcpDisconnect(eReason As DISCONNECTREASON, ByRef sReason As String)
      MideVia_Msg(Me, MSGLEVEL.miINFO, InstanceName, "Disconnected from " & RemoteRcpEndpointDescription)
      RaiseEvent evDisconnected()
      frmDataConnectionTable.Text = " Data Connections - no connection to BelriTec TCP Server"
   End Sub

   Private Sub EventhandlerDnsResultRemote(sender As ctlDnsHostName, hostnamestatus As ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
      ' The DNS result is passed on unchanged to subscribers of this class.
      RaiseEvent evRemoteDnsNameChanged(sender, hostnamestatus, sIpa, sDnsName)
   End Sub

End Class
