Namespace BelriTecTcp_Client
Partial Public Class cRcpClntCtrl
   Inherits TelveRen.cRcpClntNplBase

#Region "Component Version"
   ' 0.4.0.9
   ' 03.07.2024 - Bug: Only log error and disconnect current TCP connection, if connection still exists.
   ' 0.4.0.8
   ' 08.06.2024 - /0.1.1.8 Improve rejection message if no WhiteList entry exists, rename rem400 to rej400
   ' 0.4.0.7
   ' 06.06.2024 - /0.1.1.7 Send new rem400 command, if white list is requested but not available due to incompatible password.
   ' 0.4.0.6
   ' 30.05.2024 - Avoid rare program crashes
   ' 0.4.0.5
   ' 20.03.2024 - Send to cTCPClntCtrlDB the keepalive argument as a list item (previously was an integer 0 or -1, "[§§]")
   ' 0.4.0.4
   ' 12.03.2024 - Avoid possible program crash. Add infos on /l in About popup window.
   ' 0.4.0.3
   ' 10.03.2024 - Add encryption indicator "[§§]" in text output (MsgBox and frmMain) between server and client
   ' 0.4.0.2
   ' 03.03.2024 - Program crash at last exit when MainForm object is already disposed
   ' 0.4.0.1
   ' 15.02.2024 - Allow Appl terminate when called cAppl.Terminate was already called before
   ' 0.4.0.0
   ' 09.02.2024 - Implement multi-instance (pass InstanceName cmd line parameter, diplay it in main window
   '                    and in  MsgBox, when set to non-empty string)
   ' 0.3.0.7
   ' 12.10.2023 - Fix a false program termination when TCP server was not running
   ' 0.3.0.6
   ' 19.04.2023 - Implement MideVia_... functions with Message Level XTRACE and DummyText "?" instead of Throw-Statements
   ' 0.3.0.5 ----------------------------------------
   ' 26.02.2023 - Indicate Program Crash
   ' 0.3.0.4 ---------------------------------------------------------------------------------------------------------
   ' 19.01.2023 - Add argument ShownAsMsgBox to function MideVia_Msg and sub MideVia_MsgBox
   ' 0.3.0.3 ---------------------------------------------------------------------------------------------------------
   ' 18.07.2022 - Add if MideVia_Msg(.., .., .., .., ..), then ..
   ' 0.3.0.2 ---------------------------------------------------------------------------------------------------------
   ' 06.04.2022 - Add module commands to send to db server
   ' 0.3.0.1 ---------------------------------------------------------------------------------------------------------
   ' 20.09.2021 - Only display Security relevant files
   ' 0.3.0.0 ---------------------------------------------------------------------------------------------------------
   ' 23.02.2021 - Release new generation of libraries and classes
   ' 0.2.0.3 ---------------------------------------------------------------------------------------------------------
   ' 30.01.2021 - Publish UUID and more if Rcp Login is reached (new Event evRcpLoginOk)
   ' 0.2.0.2 ---------------------------------------------------------------------------------------------------------
   ' 29.06.2020 - Dns names from ctlHostname improved in IrAcc_TCP_Server
   '                --> fix final bug regarding evDnsResultRemote
   ' 0.2.0.1 ---------------------------------------------------------------------------------------------------------
   ' 29.06.2020 - Dns names from ctlHostname improved in IrAcc_TCP_Server
   '                --> fix final bug regarding evDnsResultRemote
   ' 0.2.0.0 ---------------------------------------------------------------------------------------------------------
   ' 17.05.2020 - renamed SudoIrdEmu --> IP-Rail-Access
   ' 0.1.4.5 ---------------------------------------------------------------------------------------------------------
   ' 22.12.2019 - Take Action accordingly to evDnsResultRemote of remote TCP server instead of evDnsResultLocal.
   ' 0.1.4.4 ---------------------------------------------------------------------------------------------------------
   ' 09.12.2019 - Show if client sends rem111 Command in Logout-Popup. Finally replace class objects in Class-constructor
   '                Report TCP-Server- and Client-Workstation at Login and Logout.
   '                Provide WorkstationOfRemoteTcpServer for endpoint summary.
   ' 0.1.4.2 ---------------------------------------------------------------------------------------------------------
   ' 04.12.2019 - Relevant changes from 0.1.1.7 restored
   ' 0.1.4.1 ---------------------------------------------------------------------------------------------------------
   ' 16.11.2019 - WhiteList needs to be loaded AFTER plugins are loaded, as some rejection messages may come
   '                from the plugin C++ code. Otherwise they would be omitted.
   ' 0.1.3.0 --------------------------------------------------------------------------------------------------------
   ' 26.08.2019 - Avoid program error and log new objects
   ' 0.1.2.4 --------------------------------------------------------------------------------------------------------
   ' 09.07.2019 - Completed Help Statistic with TCP Window Raised info
   ' 0.1.2.3 --------------------------------------------------------------------------------------------------------
   ' 07.07.2019 - Disable optional UDP connections at Start or Ver cmd send
   ' 0.1.2.2 --------------------------------------------------------------------------------------------------------
   ' 29.04.2019 - Replacing any argument with "en.." "decrypted" for encryption over /w option (in RcpCmds!)
   ' 0.1.1.7 -------------------------------------------------------------------------------------------------------
   ' 19.06.2018 - Rename project directories and corresponding namespaces:
   '                frmMain.vb-->ifrmClientMain, Glb_VERSION_TITLE --> cst_VERSION_TITLE,
   '                PrjTcpClient --> BelriTecTcp_Client_PrjTcpClient, PrjTcpServer --> BelriTecTcp_Client_PrjTcpServer,
   '                CtlRcpClient--> BelriTecTcp_Client_CtlRcpClient, CtlTcpNative --> BelriTecTcp_Client_CtlTcpNative
   ' 0.1.1.6 -------------------------------------------------------------------------------------------------------
   ' 09.05.2018 - Add mc_sCVS_REVISION, change /lSTATISTIC to TIME instead of TIMESTAMP
   ' 0.1.1.5 -------------------------------------------------------------------------------------------------------
   ' 29.03.2018 - Rename mc_Reason_Manual --> mc_sReason_Manual
   ' 0.1.1.4 -------------------------------------------------------------------------------------------------------
   ' 11.07.2017 - Fix bug in display of disconnect reason
   ' 0.1.1.3 -------------------------------------------------------------------------------------------------------
   ' 10.06.2017 - possibly important bug fix: sa.ddressInUse-Exception may occur at Tcp-Connect in ctlTcpNative.vb
   ' 0.1.1.2---------------------------------------------------------------------------------------------------------
   ' 11.12.2016 - Major changes due to changes and improvements in ctlTcpNAtive  and TelveRen-Project
   '                --> CtlTcpNative, ctlRcpBase, ctlRcpClntNplBase, ctlRcpSrvrNplBase contain many bug fixes.
   '                   Review all bug tracker lists in the TelveRen-Project (27.offene Punkte, 29.n.d.D etc.)
   ' 0.1.1.0---------------------------------------------------------------------------------------------------------
   ' 29.07.2016 - Remove Reconnect --> redesign in TelveRen.dll
   '            - Some changes due to TCP counter updates in TelveRen.dll
   ' 0.1.0.9---------------------------------------------------------------------------------------------------------
   ' 06.09.2016 - Add Release reeason to Logout
   ' 0.1.0.8---------------------------------------------------------------------------------------------------------
   ' 02.08.2016 - Replace Msg by MideVia_MsgBox
   ' Version 0.1.0.7
   ' 03.07.2016 - Several changes mostly caused by new rev. of ctlTcpNative.vb, showing Host Dns Name,
   '                handling of strings, etc.
   ' 21.06.2016 - Enable encryption for data transfer between TCP server and its TCP clients when opening multiple TCP connections.
   ' 20.06.2016 - Add close connection, if open connect fails with error.
   '                Replace cStrings by cStringList and cRcpCmd2Env.
   ' 12.06.2016 - Due to changes in new rcp and tcp framework classes: Changes in this module. See version 1.3.0.8 as well.
   ' Version 0.1.0.6
   ' 12.06.2016 - Set ForeColor and BackColor of NPL LEDs to System.Drawing.SystemColors.ButtonFace if control
   '                is disabled. Otherwise you don't see their colors
   ' Version 0.1.0.5
   ' 01.05.2016 - Set ForeColor and BackColor of NPL LEDs to Color.Gray if control is disabled
   ' Version 0.1.0.4-------------------------------------------------------------------------------------------
   ' 14.04.2016 - Add argument delay between NPL sends to RcpSendCmdBufferQueued, so that RemoteTcpServer
   '              can execute every command without load problems. TimeOutSeconds are increased ot 8-120sec
   ' Version 0.1.0.3-------------------------------------------------------------------------------------------
   ' 21.03.2016 - Introduce Standard Parameters for Encryption and Compression for ConnectPrepare, Login and
   '              in sub NPL TcpConnect if called from RcpClient in general.
   ' 29.02.2016 - Adding Tcp connection index to RcpCmds
   ' 12.02.2016 - Change in ToString() --> String encryption indicator is equal for client and server
   ' 09.01.2016 - Add compression indicator in TCP Data
   ' Version 0.1.0.2--------------------------------------------------------------------------------------------
   ' 06.11.2015 - NEW: Encrypt RCP session between Client and Server with Blowfish
   ' Version 0.1.0.1--------------------------------------------------------------------------------------------
   ' 05.11.2015 - NEW: Encrypt RCP connections with Blowfish
   ' Version 0.1.0.0--------------------------------------------------------------------------------------------
   ' 04.11.2015 - NEW: Draft for time contrlo. Major changes due to upcoming release of version 0.1.0.0.
   ' Version 0.0.1.0--------------------------------------------------------------------------------------------
   ' 26.10.2015 - NEW: Draft for time contrlo. Major changes due to upcoming release of version 0.1.0.0.
   ' Version 0.0.0.9--------------------------------------------------------------------------------------------
   ' 10.07.2015 - Change of IP address format (type string) and replace frmConfig.Tag by string objects.
   ' Version 0.0.0.8--------------------------------------------------------------------------------------------
   ' 01.06.2015 - Use Cmd "ForwardJob" as lower case name
   ' 30.05.2015 - Implement new RCP command ForwardJob
   ' 28.02.2015 - Support of 2 passwords on the client.  One is stored in frmConfig.Tag, the other got as an argument
   '              within the RcpConnectPrepare command from the client-user.
   '              If EnableServerStartStop, the 2nd Pwd will be sent to the server, otherwise the 1st --> same behaviour as before.
   ' Version 0.0.0.7--------------------------------------------------------------------------------------------
   ' 19.11.2014 - Supplement Statistics data
   ' 09.11.2014 - Completion of upload function
   ' Version 0.0.0.6--------------------------------------------------------------------------------------------
   ' 04.06.2014 - Perform Sql Select upon Rcp queue count high, show queue in frmMain and trace it
   ' 30.05.2014 - Supplement more html info to cWeb objects in cData.vb
   ' 24.03.2014 - Completion of protocol
   ' 20.03.2014 - Introducing cWEB class local functions
   ' Version 0.0.0.5--------------------------------------------------------------------------------------------
   ' 04.03.2014 - Program completion and modifications
   ' 23.11.2013 - New design
   '            -  NEW !! Remove of all users to log if they are connected through a VPS hoster
   '            -  Change in operation sign during SUDO-emulation: "&" --> "%"
   ' Version 0.0.0.4--------------------------------------------------------------------------------------------
   ' 17.11.2013 - Complete support of multiple RCP connections from the server
   ' Version 0.0.0.3--------------------------------------------------------------------------------------------
   ' 17.10.2013 - Complete redesign of RCP-protocol
   '            - Support of multiple RCP connections and completion of SUDO commands
   ' Version 0.0.0.2--------------------------------------------------------------------------------------------
   ' 18.07.2013 - Redesign of RCP-protocol to adapt multiple RCP connections and its simplicity in
   '              upcoming phases of the program and current design.
   ' 27.04.2013 - Protocol completion and testing of two-sided communication via printer buffer and upload function
   ' 23.04.2013 - Programming start and design of the Client <-> Server protocol functionality
   ' Version 0.0.0.1--------------------------------------------------------------------------------------------
   ' 09.03.2013 - Protocol completion and testing
   ' Version 0.0.0.0--------------------------------------------------------------------------------------------
   ' 23.12.2012 - Design of the Client <-> Server protocol functionality
#End Region


   ''' <summary>
   ''' This detaches the handlers from the base-class events, so the base no longer calls into this
   ''' instance after disposal.
   ''' </summary>
   Private Sub cRcpClntCtrl_evDispose()
      ' Purpose  : - Detach the handlers of the base class events

      RemoveHandler evRcpRemoteVersion, AddressOf EventhandlerRemoteVersion
      RemoveHandler evRcpLoginOk, AddressOf EventhandlerLoginOk
      RemoveHandler evRcpLineReceived, AddressOf EventhandlerRcpLineReceived
      RemoveHandler evRcpError, AddressOf EventhandlerRcpError
      RemoveHandler evRcpDisconnectX, AddressOf EventhandlerRcpDisconnect
      RemoveHandler evDnsResultRemote, AddressOf EventhandlerDnsResultRemote

   End Sub                 ' cRcpClntCtrl_evDispose


#Region "Public Events Declarations"
   '------------------------------------------------------------------------------------------------------------------------------
   '                        P U B L I C   E V E N T S   D E C L A R A T I O N S
   '------------------------------------------------------------------------------------------------------------------------------

   Public Event evLoginOk(ByRef sRemoteTcpServerInstanceName As String, ByRef sRemoteTcpServerMachineName As String, ByRef sRemoteTcpServerDnsName As String, ByRef sRemoteTcpServerIp As String,
                          ByVal iRemoteTcpServerPort As Integer, ByVal sRemoteVersion As String, ByVal bEncrypted As Boolean, ByVal VersionStat As eVersionCheck, ByVal sVersDescr As String)

   ''' <summary>
   ''' The ByRef arguments let handlers return values. iNrOfForwardJobs is the one read back after
   ''' raising.
   ''' </summary>
   Public Event evForwardJobAcknowledged(ByRef sAction As String, bSuccess As Boolean, ByVal oForwardJobParams As cForwardJobParams, ByRef sResultDescr As String, ByRef iNrOfForwardJobs As Integer)
   Public Event evIncomingDataConnection(ByVal oDataConnectionParams As cDataConnectionParams)
   Public Event evError(ByVal sErrorMsg As String)
   Public Event evDisconnected()
   ''' <summary>
   ''' This carries the remote DNS result unchanged from the base event.
   ''' </summary>
   Public Event evRemoteDnsNameChanged(sender As TelveRen.ctlDnsHostName, hostnamestatus As TelveRen.ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
   Public Event evNewNetInfos(ByVal oNetInfos As cDataConnectionParams)

#End Region


#Region "Public Subs and Functions"
   '------------------------------------------------------------------------------------------------------------------------------
   '                                 P U B L I C   S U B S   A N D   F U N C T I O N S
   '------------------------------------------------------------------------------------------------------------------------------

   Public Sub Connect(ByRef sIpAddress As String, ByRef sIpPort As String, ByRef sRcpPwd As String, ByRef sClientUuid As String, ByRef sInstanceName As String)

      ' These params identify this client instance at login. SendForwardJob sends the same
      ' devtype, InstanceUuid and InstanceName fields.
      Dim oCmdParams = New List(Of String) From {"devtype=BelriTec_TCP_Client1", "InstanceUuid=" & sClientUuid, "InstanceName=" & sInstanceName}
      ' The encryption choice is read from the config checkbox at the moment Connect is called.
      ' Changing it later does not affect an open connection.
      RcpConnect(sIpAddress, "", sIpPort, sRcpPwd, oCmdParams, 30,
                 frmConfig.chbEncryptTcpToServer.Checked)

   End Sub             ' Connect


   Public Overrides Function ToString() As String

      ' There are three states. "||" means no Tcp object exists yet. "[§§]" means the connection
      ' is encrypted. An empty string means it is plain. Example: "local <-[§§]-> remote".
      Dim sEncryptionIndicator = If(Tcp Is Nothing, "||",
                                    If(Tcp.IsEncrypted, "[§§]", ""))
      Return LocalRcpEndpointDescription & " <-" & sEncryptionIndicator & "-> " & RemoteRcpEndpointDescription

   End Function         ' ToString

#End Region


#Region "Client <-> Server Cmds - But no Cmd to be initiated at Tcp-Connect"
   '------------------------------------------------------------------------------------------------------------------------------
   '                        C L I E N T  <-> S E R V E R   C M D S - B U T  N O   C M D   T O   B E   I N I T I A T E D   A T
   '                        T C P - C O N N E C T.
   '                        CALL WITHOUT ANY AGRUMENTS IF THEY ARE NOT MENTIONED
   '------------------------------------------------------------------------------------------------------------------------------

   Public Sub SendForwardJob(bStart As Boolean, oForwardJobParams As cForwardJobParams)
      ' Purpose  : - Send forward job RCP line to server and forget

      Dim sLine =
         "forwardjob" & vbTab &
         "action=" & If(bStart, "start", "stop") & vbTab &
         "devtype=BelriTec_TCP_Client1" & vbTab &
         "InstanceUuid=" & frmConfig.Uuid & vbTab &
         "InstanceName=" & frmConfig.InstanceName & vbTab &
         oForwardJobParams.RcpParams(vbTab)

      ' The reply is not awaited here. The server's answer comes back later as an RCP line handled
      ' in the "forwardjob" case of EventhandlerRcpLineReceived.
      RcpSendCmd(sLine, "", 30)

   End Sub              '   SendForwardJob


   ''' <summary>
   ''' Announce address of our local data port (disconnect, connect, ...) to remote TcpServer and forget
   ''' </summary>
   ''' <param name="oDataConnectionParams"></param>
   ''' <remarks></remarks>
   Public Sub AnnounceNewNetInfo(oDataConnectionParams As cDataConnectionParams)

      ' The fields are tab-separated, the same format that received lines are split by in
      ' cStringList(sLine, vbTab).
      Dim sLine = "newnetinfos" & vbTab & oDataConnectionParams.RcpParams(vbTab)
      ' Nothing is awaited here. This sends with -1, where SendForwardJob passes 30.
      RcpSendCmd(sLine, "", -1)

   End Sub           ' AnnounceNewNetInfo


   ''' <summary>
   ''' Announce a network error of our local data port to remote TcpServer and forget
   ''' </summary>
   ''' <param name="oDataConnectionParams"></param>
   ''' <param name="oNetworkError"></param>
   ''' <remarks></remarks>
   Public Sub AnnounceNetworkError(oDataConnectionParams As cDataConnectionParams, oNetworkError As TelveRen.cNetworkError)

      ' The data-connection fields come first, then the network-error fields, all in one
      ' tab-separated line.
      Dim sLine = "networkerror" & vbTab & oDataConnectionParams.RcpParams(vbTab) & vbTab & oNetworkError.RcpParams(vbTab)
      ' Fire and forget, sent with the same -1 argument as AnnounceNewNetInfo.
      RcpSendCmd(sLine, "", -1)

   End Sub           ' AnnounceNetworkError


#End Region


#Region "Handle Rcp Events"
   '------------------------------------------------------------------------------------------------------------------------------
   '                                    H A N D L E   R C P   E V E N T S
   '------------------------------------------------------------------------------------------------------------------------------

   Private Sub EventhandlerRemoteVersion(ByRef sVersion As String, ByRef sLine As String)
      ' Handles itself, as base event handler does not know about commands ForwardJob and IncomingDataConnection

      Using oVersionLine As New MellaVik.cStringList(sLine, vbTab)
         ' The instance name is kept for evLoginOk. The default is "" when the server's version
         ' line has no InstanceName.
         m_sServerInstanceName = oVersionLine.GetValue("InstanceName", "")
      End Using

   End Sub            ' EventhandlerRemoteVersion


   Private Sub EventhandlerLoginOk()
      ' Handles itself, as base event handler does not know about commands ForwardJob and IncomingDataConnection

      Dim eVersStat As eVersionCheck
      Dim sStatDescr As String =
         " " &
         RemoteMachineName & "@" &
         TcpInfo.RemoteDnsName & "(" &
         Tcp.RemoteIP & ":" &
         Tcp.RemotePort & ")" &
         " Ver." & RemoteVersion

      ' Only a non-empty RemoteVersion for which MideVia_CheckString against the set "0123456789."
      ' returns False goes on to the minimum-version compare. An empty version, or one that check
      ' rejects, ends as eVersionCheck.Failed.
      If Len(RemoteVersion) <> 0 AndAlso MellaVik.MellaVik.MideVia_CheckString(RemoteVersion, "0123456789.", "") = False Then
         ' Versions that fail the compare with cnstMinimumRequiredServerVersion still lead to
         ' evLoginOk, but with eVersionCheck.Outdated and a WARN message.
         If MellaVik.MellaVik.MideVia_CheckVersion(RemoteVersion, cnstMinimumRequiredServerVersion, 4) Then
            sStatDescr = "Connected to BelriTec TCP Server" & sStatDescr
            MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.INFO, cnstRemoteStationType, sStatDescr)
            eVersStat = eVersionCheck.OK
         Else
            ' Only this hint is passed as the second message argument. The status text itself
            ' names the outdated server.
            Dim sVersMsg = "Please update BelriTec TCP Server at least to version " & cnstMinimumRequiredServerVersion
            sStatDescr = "Outdated version of BelriTec TCP Server" & sStatDescr
            MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.WARN, cnstRemoteStationType, sStatDescr, sVersMsg)
            ' The update hint is appended only after logging, where it went as a separate
            ' argument. The event receives the combined text, ending in "...!".
            sStatDescr &= ". " & sVersMsg & "!"
            eVersStat = eVersionCheck.Outdated
         End If
      Else
         ' An empty or rejected version string still raises evLoginOk, with eVersionCheck.Failed.
         sStatDescr = "Error when checking version of BelriTec TCP Server" & sStatDescr
         MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.ERROR, cnstRemoteStationType, sStatDescr)
         eVersStat = eVersionCheck.Failed
      End If

      ' m_sServerInstanceName is the value EventhandlerRemoteVersion stored. It is "" when the
      ' version line carried no InstanceName.
      RaiseEvent evLoginOk(m_sServerInstanceName, RemoteMachineName, TcpInfo.RemoteDnsName, Tcp.RemoteIP, Tcp.RemotePort, RemoteVersion, Tcp.IsEncrypted, eVersStat, sStatDescr)

      ' The data connection window title takes frmMain's title as it is at login time.
      frmDataConnectionTable.Text = frmMain.Text & " - Data Connections to " & RemoteRcpEndpointDescriptionWithoutPort

   End Sub            ' EventhandlerLoginOk


   Private Sub EventhandlerRcpLineReceived(ByRef sLine As String, ByRef sRsp As String, ByRef sId As String, ByRef bProcessed As Boolean)
      ' Handles itself, as base event handler does not know about commands ForwardJob and IncomingDataConnection
      Dim oCmd As New MellaVik.cStringList(sLine, vbTab)
      Dim sResultDescr = oCmd.GetValue("cmt", "")
      ' Every recognised response is marked as processed before the Select. Only Case Else clears
      ' the flag. A line that throws inside a matched case stays processed; it is only logged by
      ' the Catch below.
      bProcessed = True

      Try

         ' The switch is on the response text sRsp, not on the command name in sLine. The values
         ' parsed from oCmd depend on which response arrived.
         Select Case sRsp

            ' The three whitelist responses differ only in the combo box colour: lime, button
            ' face, or red. Each copies the "cmt" text into the whitelist status label, which is
            ' empty when "cmt" is absent.
            Case "whitelist OK"
               frmConfig.cbWhiteList.BackColor = System.Drawing.Color.Lime
               frmWhiteList.labStatus.Text = sResultDescr

            Case "whitelist empty"
               frmConfig.cbWhiteList.BackColor = System.Drawing.SystemColors.ButtonFace
               frmWhiteList.labStatus.Text = sResultDescr

            Case "whitelist failed"
               frmConfig.cbWhiteList.BackColor = System.Drawing.Color.Red
               frmWhiteList.labStatus.Text = sResultDescr

            Case "forwardjob"
               ' A client sent us a new forward job request. This needs to be sent to our server.
               ' The server will reply "Ok" or reject the FJ request.
               ' We get this answer here.
               RcpResetTimeout()

               ' Action and result default to "" when absent. An empty result counts as a
               ' rejection.
               Dim sAction As String = oCmd.GetValue("action", "")
               Dim sResult = oCmd.GetValue("result", "")
               ' The job parameters are rebuilt from the reply line itself, so the event reports
               ' what the server echoed back.
               Dim oForwardJobParams = New cForwardJobParams(oCmd)
               ' Success needs the exact result "OK". Anything else, including a missing result,
               ' gives bSuccess False and a WARN log entry.
               Dim bOk = sResult = "OK"
               Dim eMsgLevel = If(bOk, MellaVik.MellaVik.MSGLEVEL.INFO, MellaVik.MellaVik.MSGLEVEL.WARN)
               Dim iNrOfForwardJobs = 0
               ' iNrOfForwardJobs goes to the event ByRef, so a handler can write the current job
               ' count back. If no handler sets it, it stays 0 and the log shows " --> N/A". A
               ' count of 3 shows " --> FJ[3]".
               RaiseEvent evForwardJobAcknowledged(sAction:=sAction, bSuccess:=bOk, oForwardJobParams:=oForwardJobParams, sResultDescr:=sResultDescr, iNrOfForwardJobs:=iNrOfForwardJobs)
               Dim sNrOfForwardJobs = If(iNrOfForwardJobs > 0, " --> FJ[" & iNrOfForwardJobs & "]", " --> N/A")
               ' This logs under this control's InstanceName, at INFO on success and WARN
               ' otherwise.
               MellaVik.MellaVik.MideVia_Msg(Me, eMsgLevel, InstanceName, sRsp & ": " & sResultDescr & " {" & oForwardJobParams.ToString & "}" & sNrOfForwardJobs)

            ' The server asks this client to open a new data connection. Only a parameter object
            ' built from the line is passed on; the connecting is done by the event's handlers.
            Case "incoming tcp connection"
               ' We got a request from the server to open a new data connection to the indicated local IP:Port.
               RaiseEvent evIncomingDataConnection(New cDataConnectionParams(oCmd))

            Case "newnetinfos"
               ' "newnetinfos" is also the command name AnnounceNewNetInfo sends. Here it arrives
               ' from the server and is only relayed as an event.
               RaiseEvent evNewNetInfos(New cDataConnectionParams(oCmd))

            Case Else
               ' A False value here lets unmatched responses count as not handled by this class.
               bProcessed = False
         End Select

      Catch ex As Exception
         ' The log carries the escaped received line, the endpoint and the connection index, so
         ' the line that failed can be traced.
         MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.ERROR, InstanceName, ex.ToString, "?",, "Remote endpoint:   " & RemoteRcpEndpointDescription & vbCr &
                                                                               "Connection index:  " & TcpIndex & vbCr &
                                                                               "Received RCP line: " & MellaVik.MellaVik.MideVia_Escaping(sLine))
      End Try

      ' Used for proper debugging only
      MellaVik.cObjectMgr.DisposeObj(oCmd)

   End Sub   ' EventhandlerRcpLineReceived


   ''' <summary>
   ''' sModule is ByRef, so the ": " added below also changes the caller's variable. An empty module
   ''' name gets no separator, and the message stands alone.
   ''' </summary>
   Private Sub EventhandlerRcpError(ByRef sModule As String, ByRef sMsg As String)
      ' Handles itself, as base event handler does not know about commands ForwardJob and IncomingDataConnection

      If Len(sModule) <> 0 Then sModule &= ": "
      MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.ERROR, InstanceName, sModule & sMsg)
      RaiseEvent evError(sModule & sMsg)
      ' Any RCP error ends the session. Listeners get evError first, and the logout follows.
      RcpLogout("")

   End Sub                 ' EventhandlerRcpError


   Private Sub EventhandlerRcpDisconnect(eReason As TelveRen.cRcpBase.DISCONNECTREASON, ByRef sReason As String)
      ' Handles itself, as base event handler does not know about commands ForwardJob and IncomingDataConnection

      MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.INFO, InstanceName, "Disconnected from " & RemoteRcpEndpointDescription)
      ' Listeners are told first. The window title is then reset to the no-connection text.
      RaiseEvent evDisconnected()
      frmDataConnectionTable.Text = " Data Connections - no connection to BelriTec TCP Server"

   End Sub                 ' EventhandlerRcpDisconnect


   ''' <summary>
   ''' This forwards the base DNS result unchanged, so listeners can show the DNS name in place of
   ''' the IP address.
   ''' </summary>
   Private Sub EventhandlerDnsResultRemote(sender As TelveRen.ctlDnsHostName, hostnamestatus As TelveRen.ctlDnsHostName.GETHOSTNAMESTAT, ByRef sIpa As String, ByRef sDnsName As String)
      ' TCP connection uses an unknown IP address which was asynchronously translated into a Dns Name.
      ' On our client, this is the remote TCP server, which was initiall addressed by an IP address.
      ' NOTE: -The process results in TcpInfo.RemoteDnsName being the Dns Name, whereas Tcp.RemoteDnsName is still empty.
      '       - TcpInfo was replaced by a pointer to the new remote info throug the connection in ctlTcpNative.vb
      ' The Dns Name must be displayed instead of the IP address

      RaiseEvent evRemoteDnsNameChanged(sender, hostnamestatus, sIpa, sDnsName)

   End Sub                 ' EventhandlerDnsResultRemote


#End Region


End Class         ' cRcpClntCtrl
End Namespace
