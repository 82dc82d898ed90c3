Option Strict Off
Option Explicit On

Imports System.Net.Sockets
Imports System.Net
Imports System.Threading

Imports AccFileMgr
Imports MellaVik
Imports TelveRen
Imports AccLicAndUsrMgr
Imports System.ComponentModel
Imports System.IO

Partial Public Class frmMain
    Inherits frmMainBase

    ''' <summary>
    ''' Application key passed as the second argument of LAUM_Init when the form is first activated;
    ''' the license check that follows decides whether RegistrationOkHandler ever runs.
    ''' </summary>
    Private Const cnstSecAppKey As String = "<SECRET_APP_KEY>"
    ''' <summary>
    ''' Assigned to frmConfig.CfgKey in RegistrationOkHandler, before the config form is shown for
    ''' the first time.
    ''' </summary>
    Private Const CFGKEY As String = "<CONFIG_KEY>"

    ''' <summary>
    ''' Declared WithEvents so the Handles clause of m_oHelp_evLinkClicked binds to whatever popup
    ''' is assigned here.
    ''' </summary>
    Private WithEvents m_oHelp As frmPopupMsg
    ''' <summary>
    ''' Listener returned by TcpMgr.Listen in TryListen; it stays Nothing if listening was never
    ''' started or Listen failed, and StopListen only disconnects when it is set.
    ''' </summary>
    Private m_oListen As ctlTcpRcp = Nothing
    ''' <summary>
    ''' Cached fault timeout, rebuilt from tbFaultTimeout on every text change and handed out
    ''' through TimeSpanFaultTimeout.
    ''' </summary>
    Private m_ts As TimeSpan = New TimeSpan(0, 0, 120)   ' default init FJ fault timeout to 2 minutes

    ''' <summary>
    ''' After a language switch the three tables are invalidated so they repaint with the current
    ''' texts.
    ''' </summary>
    Private Sub frmMain_evLanguage() Handles Me.evLanguage
        ClientTable.Invalidate()
        ForwardJobTable.Invalidate()
        DataConnectionTable.Invalidate()

    End Sub

    ''' <summary>
    ''' Runs once the license check started in frmMain_Activated succeeds; only from here on are the
    ''' TCP manager initialised, the server controls shown and the config form loaded.
    ''' </summary>
    Private Sub RegistrationOkHandler()
        Dim iMaxTcpConnections As Integer
        Dim sCmdLineTcpConnections As String

        ' The connection limit comes from the license parameter MaxTcpConnections; a command-line
        ' argument of the same name, when present and non-empty, is passed to MideVia_LimitToRange
        ' as the upper bound with 0 as the lower bound.
        Dim sParameter = "MaxTcpConnections"
        iMaxTcpConnections = MellaVik.MellaVik.MideVia_String2Int32(AccLicAndUsrMgr.AccLicAndUsrMgr.LAUM_GetParamValue(sParameter))
        sCmdLineTcpConnections = MellaVik.MellaVik.MideVia_CmdLineArgs.GetValue("MaxTcpConnections", "")
        If Len(sCmdLineTcpConnections) <> 0 Then
            MellaVik.MellaVik.MideVia_LimitToRange(iMaxTcpConnections, 0, MellaVik.MellaVik.MideVia_String2Int32(sCmdLineTcpConnections))
        End If

        ' All four TcpMgr handlers are attached before Init is called, so events raised from Init
        ' onwards already reach this form.
        AddHandler TelveRen.TelveRen.TcpMgr.evAddRcpModules, AddressOf AddRcpModulesHandler
        AddHandler TelveRen.TelveRen.TcpMgr.evCheckIpAddressX, AddressOf CheckIpAddressXHandler
        AddHandler TelveRen.TelveRen.TcpMgr.evTcpAccepted, AddressOf TcpAcceptedHandler
        AddHandler TelveRen.TelveRen.TcpMgr.evError, AddressOf TcpMgrErrorHandler
        TelveRen.TelveRen.TcpMgr.Init(Nothing, iMaxTcpConnections)

        ' The server controls become visible only here, that is, only after a successful
        ' registration.
        SplitContainer4.Visible = True

        cbShowConfig.Visible = True
        comboIpAddress.Visible = True
        Label2.Visible = True
        tbClientListenPort.Visible = True
        cbListenForClients.Visible = True
        cbDisconnectAllClients.Visible = True
        Label1.Visible = True
        tbRcpPwd.Visible = True
        labRCPConnection.Visible = True
        tbRcpTimeout.Visible = True
        Label3.Visible = True
        tbFaultTimeout.Visible = True
        Label4.Visible = True
        labRCPConnection2.Visible = True

        ' CfgKey is set before the first Show. Show followed by Hide makes the config form run its
        ' load-time code while it stays off screen; the evCfgDataReady and evCfgParamChanged
        ' handlers were already attached in frmMain_Load.
        frmConfig.CfgKey = CFGKEY
        frmConfig.Show()
        frmConfig.Hide()

        MellaVik.MellaVik.MideVia_AppIsRunning()
        ' Both lamps switch from the init state set in frmMain_Load to OK.
        aled.Led(eStatusLeds.SLED_App).LedText = "Application is running"
        aled.Led(eStatusLeds.SLED_App).LedStat(False) = ctlLed.LEDSTATUS.LEDstatOk
        aled.Led(eStatusLeds.SLED_TcpMgr).LedText = "TCP is available"
        aled.Led(eStatusLeds.SLED_TcpMgr).LedStat(False) = ctlLed.LEDSTATUS.LEDstatOk

    End Sub

    Private Sub RegistrationChangedHandler()

    End Sub

    ''' <summary>
    ''' los is ByRef, so a handler could add application options; this one leaves the list
    ''' unchanged.
    ''' </summary>
    Private Sub AppSpecificOptionsHandler(ByRef los As List(Of String))

    End Sub

    ''' <summary>
    ''' The first error after a non-error state switches the TCP lamp to error and clears its text.
    ''' Every error then appends its message plus a line break, so errors "A" and "B" leave the text
    ''' "A" CRLF "B" CRLF.
    ''' </summary>
    Private Sub TcpMgrErrorHandler(sender As ctlTcpRcp, ByRef sErrMsg As String)
        If aled.Led(eStatusLeds.SLED_TcpMgr).LedStat(False) <> ctlLed.LEDSTATUS.LEDstatErr Then
            aled.Led(eStatusLeds.SLED_TcpMgr).LedStat(False) = ctlLed.LEDSTATUS.LEDstatErr
            aled.Led(eStatusLeds.SLED_TcpMgr).LedText = ""
        End If
        aled.Led(eStatusLeds.SLED_TcpMgr).LedText &= sErrMsg & vbCrLf
    End Sub

    ''' <summary>
    ''' The End statement stops the whole process at once.
    ''' </summary>
    Private Sub TerminateHandler(ByVal sCause As String)
        End
    End Sub

    ''' <summary>
    ''' Prepares lamps, the address list and the tables before the first activation starts the
    ''' license check.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.HoldInstance = False

        aled.Led(eStatusLeds.SLED_App).LedCaption = "Application status"
        aled.Led(eStatusLeds.SLED_App).LedStat(False) = ctlLed.LEDSTATUS.LEDstatInit
        aled.Led(eStatusLeds.SLED_TcpMgr).LedCaption = "TCP status"
        aled.Led(eStatusLeds.SLED_TcpMgr).LedStat(False) = ctlLed.LEDSTATUS.LEDstatInit


        comboIpAddress.Items.Clear()
        comboIpAddress.Items.Add("0.0.0.0")
        comboIpAddress.Items.Add("127.0.0.1")
        Dim lsIPa() As IPAddress = Dns.GetHostAddresses(Dns.GetHostName())
        For i = 0 To lsIPa.Length - 1
            ' Only IPv4 addresses are offered; IPv6 entries returned by GetHostAddresses are
            ' skipped.
            If lsIPa(i).AddressFamily = AddressFamily.InterNetwork Then
                comboIpAddress.Items.Add(lsIPa(i).ToString())
            End If
        Next

        ClientTable.Init()
        ForwardJobTable.Init()
        DataConnectionTable.Init()

        ' Attached here so they are in place before RegistrationOkHandler shows frmConfig.
        AddHandler frmConfig.evCfgDataReady, AddressOf EventhandlerCfgDataReady
        AddHandler frmConfig.evCfgParamChanged, AddressOf EventhandlerCfgParamChanged


    End Sub

    ''' <summary>
    ''' Starts listening once configuration is delivered, but only if both the address and the port
    ''' text were filled in by EventhandlerCfgParamChanged; TryListen then validates them in detail.
    ''' </summary>
    Private Sub EventhandlerCfgDataReady()
        If Len(comboIpAddress.Text) <> 0 AndAlso Len(tbClientListenPort.Text) <> 0 Then
            TryListen()
        End If
    End Sub

    ''' <summary>
    ''' Maps configuration names onto the controls. Setting a Text normally raises that control's
    ''' change handler, which writes the value back with ChangeParam; for address and port it also
    ''' stops listening if the app status is already READY.
    ''' </summary>
    Private Sub EventhandlerCfgParamChanged(sName As String, sValue As String)
        Select Case sName
            Case "BindToThisIpa" : comboIpAddress.Text = sValue
            Case "ClientListenPort" : tbClientListenPort.Text = sValue
            Case "RcpPwd" : tbRcpPwd.Text = sValue
            Case "RcpTimeout" : tbRcpTimeout.Text = sValue
            Case "FaultTimeout" : tbFaultTimeout.Text = sValue
            Case Else
                ' ignore change of other params
        End Select
    End Sub

    ''' <summary>
    ''' Opens the clicked link text with the shell's default handler.
    ''' </summary>
    Private Sub m_oHelp_evLinkClicked(sender As Object, e As System.Windows.Forms.LinkClickedEventArgs) Handles m_oHelp.evLinkClicked
        System.Diagnostics.Process.Start(e.LinkText)
    End Sub

    ''' <summary>
    ''' Activated fires on every activation; the static bInit lets the setup body run only on the
    ''' first one.
    ''' </summary>
    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Static bInit As Boolean = True
        If bInit = True Then
            bInit = False
            AddHandler MellaVik.MellaVik.evTerminate, AddressOf TerminateHandler
            ' Log path is "log\" followed by family, component and machine name joined by
            ' underscores, e.g. "log\F_C_M" for family F, component C and machine M.
            MellaVik.MellaVik.LogMgr.SetLogPathes("log\" & MellaVik.MellaVik.MideVia_AppFamily & "_" & MellaVik.MellaVik.MideVia_AppComponent & "_" & System.Environment.MachineName, "", "")
            MellaVik.MellaVik.LogMgr.InitLogMgr(Nothing, frmConfig.ctlLogSelection1.clbLogEnables, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            frmConfig.SetLogDefault()

            ' test config
            tbRcpPwd.Text = "<RCP_PASSWORD>"
            tbRcpPwd.AllowShow = False

            ' The registration handlers are attached before LAUM_CheckRegistration so its result
            ' reaches RegistrationOkHandler.
            AddHandler AccLicAndUsrMgr.AccLicAndUsrMgr.evRegistrationOk, AddressOf RegistrationOkHandler
            AddHandler AccLicAndUsrMgr.AccLicAndUsrMgr.evRegistrationChanged, AddressOf RegistrationChangedHandler
            AddHandler AccLicAndUsrMgr.AccLicAndUsrMgr.evAppSpecificOptions, AddressOf AppSpecificOptionsHandler
            AccLicAndUsrMgr.AccLicAndUsrMgr.LAUM_Init("User", cnstSecAppKey, "", "", "001", "",
                             "Example Vendor Ltd", "", New String() {"RemoteTcp"})

            ' The lamp shows the processing state until RegistrationOkHandler sets it to OK.
            aled.Led(eStatusLeds.SLED_App).LedText = "Checking license ..."
            aled.Led(eStatusLeds.SLED_App).LedStat(False) = ctlLed.LEDSTATUS.LEDstatProcessing
            AccLicAndUsrMgr.AccLicAndUsrMgr.LAUM_CheckRegistration()
        End If
    End Sub

    ''' <summary>
    ''' Detaches this form from the shared event sources: the TcpMgr error event, the terminate
    ''' event and the three registration events.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler TelveRen.TelveRen.TcpMgr.evError, AddressOf TcpMgrErrorHandler
        RemoveHandler MellaVik.MellaVik.evTerminate, AddressOf TerminateHandler
        RemoveHandler AccLicAndUsrMgr.AccLicAndUsrMgr.evRegistrationOk, AddressOf RegistrationOkHandler
        RemoveHandler AccLicAndUsrMgr.AccLicAndUsrMgr.evRegistrationChanged, AddressOf RegistrationChangedHandler
        RemoveHandler AccLicAndUsrMgr.AccLicAndUsrMgr.evAppSpecificOptions, AddressOf AppSpecificOptionsHandler
    End Sub

    Private Sub cbListenForClients_Click(sender As Object, e As EventArgs) Handles cbListenForClients.Click

        ' The button colour holds the listen state: Control after StopListen, Red after a failed
        ' check or Listen, Lime while listening. Control or Red retries TryListen; any other
        ' colour stops.
        If cbListenForClients.BackColor = SystemColors.Control OrElse cbListenForClients.BackColor = Color.Red Then
            TryListen()
        Else
            StopListen("click on button '" & cbListenForClients.Text & _
                "' when it has color " & cbListenForClients.BackColor.ToString())
        End If

    End Sub

    Private Sub cbDisconnectAllClients_Click(sender As Object, e As EventArgs) Handles cbDisconnectAllClients.Click
        ' Starts True, so in silent mode no question is asked and all clients are cleared; both No
        ' and Cancel keep the connections.
        Dim bYesNo As Boolean = True
        If MellaVik.MellaVik.MideVia_SilentMode = False Then
            Dim sTitle = Application.ProductName & " - " & MellaVik.MellaVik.MultiLang_Text(39, "Alle Verbindungen trennen")
            Dim sText = MellaVik.MellaVik.MultiLang_Text(40, "Achtung: Wollen Sie wirklich alle laufenden Verbindungen unterbrechen?")
            If MsgBox(sText, MsgBoxStyle.YesNoCancel, sTitle) = MsgBoxResult.Yes Then
                MellaVik.MellaVik.LogMgr.LogMsg(Me, "User has selected 'Yes' on question '" & sText & " '", ctlLog.LOGLEVEL.LOGlevInfo)
            Else
                bYesNo = False
            End If
        End If
        If bYesNo = True Then
            ClientTable.Clear()
        End If
    End Sub

    Private Sub cbDcColumnsExpand_Click(sender As Object, e As EventArgs) Handles cbDcColumnsExpand.Click
        DataConnectionTable.ExpandAllColumns(True)
    End Sub

    Private Sub cbDcColumnsCollapse_Click(sender As Object, e As EventArgs) Handles cbDcColumnsCollapse.Click
        DataConnectionTable.ExpandAllColumns(False)
    End Sub

    ''' <summary>
    ''' Besides the routine-call file, the clock label shows 8 characters starting at index 11 of
    ''' the display-formatted current time.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        CreateRoutineCallFile()
        labClock.Text = MellaVik.DateAndTimeLib.DAT_GetCurrentTimeInDisplayFormat().Substring(11, 8)
    End Sub

    ''' <summary>
    ''' get fault timeout (see property tbFaultTimeout) as TimeSpan
    ''' will be created each time changing tbFaultTimeout and called with every incoming data to save creating TimeSpan on each call
    ''' </summary>
    Public ReadOnly Property TimeSpanFaultTimeout As TimeSpan
        Get
            ' Returns the cached value instead of building a TimeSpan on each call.
            Return m_ts
        End Get
    End Property

    Private Sub comboIpAddress_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboIpAddress.SelectedIndexChanged
        ' Acts only in status READY, so values applied while the app is starting neither stop the
        ' listener nor are written back. Listening is not restarted here; the button has to be
        ' used.
        If MellaVik.MellaVik.MideVia_AppStatus = MellaVik.MellaVik.APPSTATUS.READY Then
            StopListen("change listening IP address to '" & comboIpAddress.Text & "'")
            If frmConfig.Cfg IsNot Nothing Then
                frmConfig.Cfg.ChangeParam("BindToThisIpa", comboIpAddress.Text, False)    ' no password now
            End If
        End If
    End Sub

    Private Sub tbClientListenPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbClientListenPort.TextChanged
        ' Same rule as for the address; every keystroke in READY status stops the listener and
        ' stores the port text.
        If MellaVik.MellaVik.MideVia_AppStatus = MellaVik.MellaVik.APPSTATUS.READY Then
            StopListen("change listening IP port to '" & tbClientListenPort.Text & "'")
            If frmConfig.Cfg IsNot Nothing Then
                frmConfig.Cfg.ChangeParam("ClientListenPort", tbClientListenPort.Text, False)    ' no password now
            End If
        End If
    End Sub

    Private Sub tbRcpPwd_TextChanged(Sender As Object, e As EventArgs) Handles tbRcpPwd.TextChanged
        ' Stored whenever the config object exists, independent of the app status.
        If frmConfig.Cfg IsNot Nothing Then
            frmConfig.Cfg.ChangeParam("RcpPwd", tbRcpPwd.Text, False)
        End If
    End Sub

    Private Sub tbRcpTimeout_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbRcpTimeout.TextChanged
        If frmConfig.Cfg IsNot Nothing Then
            frmConfig.Cfg.ChangeParam("RcpTimeout", tbRcpTimeout.Text, False)
        End If
    End Sub

    Private Sub tbFaultTimeout_TextChanged(sender As Object, e As EventArgs) Handles tbFaultTimeout.TextChanged
        If frmConfig.Cfg IsNot Nothing Then
            frmConfig.Cfg.ChangeParam("FaultTimeout", tbFaultTimeout.Text, False)
        End If
        ' The text is read as seconds, e.g. "90" gives a TimeSpan of 1 minute 30 seconds.
        m_ts = New TimeSpan(0, 0, MellaVik.MellaVik.MideVia_String2Int32(tbFaultTimeout.Text))
    End Sub

    Private Sub cbShowConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbShowConfig.Click
        MellaVik.MellaVik.MideVia_Display(frmConfig, True, -30, -80, False)
    End Sub

    Private Sub cbInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbInfo.Click
        ' Builds a PDF address from the product name and the current language tag and opens it
        ' with the default handler.
        Dim sUrl As String = "https://docs.vendor.example/" & Application.ProductName & "." & MellaVik.MellaVik.MideVia_LanguageSpecifier.LanguageTag & ".pdf"
        System.Diagnostics.Process.Start(sUrl)
    End Sub

    Private Sub AddRcpModulesHandler(ByVal loIRcp As List(Of TelveRen.IRcp))
        ' tell TCP manager about every RCP component here (= add list of IRcp objects)
        ' tcp manager will call AttachTcp() of these RCP components for each connection after 'accept' and before data transfer is started
        ClientTable.ProvideRcp(loIRcp)
        DataConnectionTable.ProvideRcp(loIRcp)

    End Sub

    ''' <summary>
    ''' The decision for the incoming endpoint is passed back through the ByRef flag bOk.
    ''' </summary>
    Private Sub CheckIpAddressXHandler(sender As ctlTcpRcp, cepIncomingTcpCall As IPEndPoint, ByRef bOk As Boolean)
        ' source IP filter applied to ALL components here (Control, ForwardJobs, DataConnections)
        bOk = True  ' for testing

    End Sub

    'TcpAccepted and then start table management routines FJ + DC
    ' 1. get existing FJ for listening TCP port / NetRcl index of Listener, if any
    ' 2. if FJ is set up and serving then DC can be created
    Private Sub TcpAcceptedHandler(oTcp As ctlTcpRcp)
        ' The forward job is found by the local port the connection arrived on; when none matches,
        ' no data connection entry is created for this connection.
        Dim oFJ As cForwardJob = ForwardJobTable.GetForwardJobByTcpPort(oTcp.LocalPort)
        If oFJ IsNot Nothing Then
            DataConnectionTable.AddDataConnection(oFJ, oTcp)
        End If

    End Sub

    ''' <summary>
    ''' Both checks always run, so each bad field is marked red; if both fail, tooltip and message
    ''' show only the port error because it is written last. Returns True only when neither check
    ''' set an error.
    ''' </summary>
    Private Function CheckServerParams() As Boolean
        Dim sErrMsg As String = Nothing
        If Len(comboIpAddress.Text) = 0 Then
            sErrMsg = "No network selected"
            ToolTip1.SetToolTip(cbListenForClients, sErrMsg)
            cbListenForClients.BackColor = Color.Red
            comboIpAddress.BackColor = Color.Red
        Else
            comboIpAddress.BackColor = SystemColors.Window
        End If
        Dim iListenToClientPort As Int32 = MellaVik.MellaVik.MideVia_String2Int32(tbClientListenPort.Text)
        ' Valid ports are 1 to 65535, so for instance "70000" marks the port field red.
        If iListenToClientPort < 1 OrElse iListenToClientPort > 65535 Then
            sErrMsg = "Invalid port '" & tbClientListenPort.Text & "' configured as listen port"
            ToolTip1.SetToolTip(cbListenForClients, sErrMsg)
            cbListenForClients.BackColor = Color.Red
            tbClientListenPort.BackColor = Color.Red
        Else
            tbClientListenPort.BackColor = SystemColors.Window
        End If
        If sErrMsg IsNot Nothing Then
            Call MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.MSGlevErr, "CheckServerParams", "Error when try to start listen " & _
                "mode: " & sErrMsg, "", Nothing, "", "", MellaVik.MellaVik.MSG_ACCEPTSTAT.MSGacceptAuto, True, True)
        End If
        Return sErrMsg Is Nothing
    End Function

    Private Sub TryListen()
        If CheckServerParams() Then
            ' A returned Nothing means listening failed; the button turns Red, while a non-Nothing
            ' listener turns it Lime.
            m_oListen = TelveRen.TelveRen.TcpMgr.Listen(tbClientListenPort.Text, comboIpAddress.Text, True, 10L)
            Dim sResult As String
            If m_oListen Is Nothing Then
                sResult = "Cannot listen in network '" & comboIpAddress.Text & "' on TCP port " & _
                    tbClientListenPort.Text
                cbListenForClients.BackColor = Color.Red
                Call MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.MSGlevWarn, "ListenForClients", sResult, "", Nothing, "", "", MellaVik.MellaVik.MSG_ACCEPTSTAT.MSGacceptAuto, True, True)
            Else
                sResult = "Listening in network '" & comboIpAddress.Text & "' on TCP port " & _
                    tbClientListenPort.Text
                cbListenForClients.BackColor = Color.Lime
                Call MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.MSGlevInfo, "ListenForClients", sResult, "", Nothing, "", "", MellaVik.MellaVik.MSG_ACCEPTSTAT.MSGacceptAuto, True, True)
            End If
            ' The tooltip always shows the outcome of the last listen attempt.
            ToolTip1.SetToolTip(cbListenForClients, sResult)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no listener exists; otherwise it disconnects it, resets the button to
    ''' Control and logs sCaller as the reason.
    ''' </summary>
    Private Sub StopListen(ByRef sCaller As String)
        If m_oListen IsNot Nothing Then
            m_oListen.Disconnect(False)
            cbListenForClients.BackColor = SystemColors.Control
            Dim sResult = "StopListen was called by " & sCaller
            ToolTip1.SetToolTip(cbListenForClients, sResult)
            Call MellaVik.MellaVik.MideVia_Msg(Me, MellaVik.MellaVik.MSGLEVEL.MSGlevInfo, "ListenForClients", sResult, "", Nothing, "", "", MellaVik.MellaVik.MSG_ACCEPTSTAT.MSGacceptAuto, True, True)
        End If
    End Sub

    ''' <summary>
    ''' called once per second by Timer1 handler
    ''' triggers the creation of the Windows routine call monitor file every IntervalInMinutes minutes
    ''' </summary>
    Private Sub CreateRoutineCallFile()
        ' Statics keep their values between ticks; with 0 the first call writes the file at once.
        Static i64LastTc As Long = 0                                ' first call = write file immediately
        Static iLastInterval As Integer = 0
        Dim iIntervalInMinutes As Integer = MellaVik.MellaVik.MideVia_String2Int32(frmConfig.tbRoutineCallIntervalMin.Text)
        Dim iIntervalInSeconds = iIntervalInMinutes * 60
        ' Writes when the interval setting changed or a full interval has passed, e.g. 5 minutes
        ' gives 300 seconds, i.e. 300 × TicksPerSecond ticks after the last write. Changing the
        ' setting forces an immediate write.
        If iLastInterval <> iIntervalInSeconds OrElse Now.Ticks >= i64LastTc + (TimeSpan.TicksPerSecond * iIntervalInSeconds) Then
            iLastInterval = iIntervalInSeconds
            If Len(MellaVik.MellaVik.MideVia_CreateRoutineCallFile(frmConfig.tbTargetDirForStatusMsgFiles.Text, _
                    "RoutineCall BelriTec Server at '" & System.Environment.MachineName & "'", iIntervalInSeconds)) Then
                ' OK
            Else
                '  error
            End If
            ' The timestamp is updated after every attempt, so the next write comes one full
            ' interval later whether or not creation succeeded.
            i64LastTc = Now.Ticks
        End If
    End Sub

    ''' <summary>
    ''' Indexes into aled.Led; this form sets the App and TcpMgr lamps.
    ''' </summary>
    Private Enum eStatusLeds
        SLED_App = 0
        SLED_TcpMgr = 1
        SLED_Other = 2
    End Enum

End Class
