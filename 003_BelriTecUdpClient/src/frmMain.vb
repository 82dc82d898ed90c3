Imports MellaVik
Imports TelveRen

''' <summary>
''' The client's main window: the server to log in to (host or address, port, password), Connect/Disconnect, and the
''' table of forward jobs (server port, target address and port, layer-4 protocol) that are started and stopped on the
''' server, each with its data logger. The config page holds the other settings; everything is stored and read back at
''' the next start. With auto reconnect a lost connection is made again, and the jobs that were started are started
''' again.
''' </summary>
Public Class frmMain
    Inherits MideViaForm

    ''' <summary>
    ''' Columns of dgvCfgFwdTable; the hidden last one holds the job's data logger.
    ''' </summary>
    Private Enum eFwdCols
        ServerPort = 0
        DstIpa = 1
        DstPort = 2
        Protocol = 3
        StartStop = 4
        Status = 5
        Acknowledgement = 6
        Logger = 7
        DataLogger = 8
    End Enum

    Private Const cnstDefaultServerPort As String = "53642"

    Private WithEvents m_oRcpClntCtrl As cRcpClntCtrl = Nothing
    Private m_bConnectWanted As Boolean = False
    Private m_bOnline As Boolean = False

    ''' <summary>
    ''' The control connection to the server, Nothing before the first connect.
    ''' </summary>
    Public ReadOnly Property RcpClntCtrl As cRcpClntCtrl
        Get
            Return m_oRcpClntCtrl
        End Get
    End Property

#Region "Start and end"
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.HoldInstance = False
        Text = " " & Application.ProductName & " " & Application.ProductVersion & " @ " & Environment.MachineName
        MideVia_Init("", "0", "de-DE", False, ",", Nothing)
        ' The config page is made before the log and the messages go to it; it reads the stored parameters when it is
        ' loaded.
        AddHandler frmConfig.evCfgParamChanged, AddressOf EventhandlerCfgParamChanged
        AddHandler MellaVik.MellaVik.evMsg, AddressOf MsgHandler
        AddHandler LogMgr.evWriteLogFile, AddressOf WriteLogFileHandler
        LogMgr.InitLogMgr(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        frmConfig.Show()
        frmConfig.Hide()
        If Len(tbServerPort.Text) = 0 Then tbServerPort.Text = cnstDefaultServerPort
        MideVia_AppIsRunning()
    End Sub

    Private Sub frmMain_evDispose(bDisposing As Boolean) Handles Me.evDispose
        RemoveHandler MellaVik.MellaVik.evMsg, AddressOf MsgHandler
        RemoveHandler LogMgr.evWriteLogFile, AddressOf WriteLogFileHandler
        cObjectMgr.DisposeObj(m_oRcpClntCtrl)
    End Sub

    Private Sub MsgHandler(ByVal sender As Object, ByRef e As MsgEventArgs)
        frmConfig.Msg(MideVia_GetMsgLevelTxt(e.eMsgLevel) & "@" & e.sModule & ": " & e.sMsg & If(e.sAction.Length = 0, "", ", " & e.sAction))
    End Sub

    ''' <summary>
    ''' The log goes to the log pane of the config page.
    ''' </summary>
    Private Sub WriteLogFileHandler(ByRef sLogEntry As String, ByRef sLogFilePathName As String, ByRef bProcessed As Boolean, ByRef bSuccess As Boolean)
        frmConfig.Log(sLogEntry)
        bSuccess = True
    End Sub
#End Region

#Region "Settings"
    Private Sub EventhandlerCfgParamChanged(sName As String, sValue As String)
        Select Case sName
            Case "ServerHostNameOrIpa" : tbServerHostNameOrIpa.Text = sValue
            Case "ServerPort" : tbServerPort.Text = sValue
            Case "RcpPwd" : tbRcpPwd.Text = sValue
            Case "ForwardJobs"
                For Each sJob As String In sValue.Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim oParams As New cForwardJobParams(New cStringList(sJob, ControlChars.Tab, "="))
                    dgvCfgFwdTable.Rows.Add(oParams.ServerPort, oParams.DstIpa, oParams.DstPort, oParams.Layer4Protocol, "Start")
                Next
            Case "WhiteListClient"
                ' Shown in the whitelist editor as stored; the button keeps its colour until the list is sent.
                frmWhiteList.tbWhiteList.Text = MideVia_DeEscaping(sValue)
                frmConfig.cbWhiteList.BackColor = SystemColors.ButtonFace
        End Select
    End Sub

    Private Sub tbServerHostNameOrIpa_TextChanged(sender As Object, e As EventArgs) Handles tbServerHostNameOrIpa.TextChanged
        If frmConfig.Cfg IsNot Nothing Then frmConfig.Cfg.ChangeParam("ServerHostNameOrIpa", tbServerHostNameOrIpa.Text, False)
    End Sub

    Private Sub tbServerPort_TextChanged(sender As Object, e As EventArgs) Handles tbServerPort.TextChanged
        If frmConfig.Cfg IsNot Nothing Then frmConfig.Cfg.ChangeParam("ServerPort", tbServerPort.Text, False)
    End Sub

    Private Sub tbRcpPwd_TextChanged(sender As Object, e As EventArgs) Handles tbRcpPwd.TextChanged
        If frmConfig.Cfg IsNot Nothing Then frmConfig.Cfg.ChangeParam("RcpPwd", tbRcpPwd.Text, False)
    End Sub

    ''' <summary>
    ''' The jobs are stored one a line, each as the key=value pairs it is sent with.
    ''' </summary>
    Private Sub SaveForwardJobs()
        If frmConfig.Cfg Is Nothing Then Exit Sub
        Dim losJobs As New List(Of String)
        For Each oRow As DataGridViewRow In dgvCfgFwdTable.Rows
            If Not oRow.IsNewRow Then losJobs.Add(GetForwardJobParams(oRow).RcpParams(ControlChars.Tab))
        Next
        frmConfig.Cfg.ChangeParam("ForwardJobs", String.Join(ControlChars.Lf, losJobs), False)
    End Sub

    Private Sub cbShowConfig_Click(sender As Object, e As EventArgs) Handles cbShowConfig.Click
        MideVia_Display(frmConfig, True, -30, -80, False)
    End Sub
#End Region

#Region "Connection to the server"
    Private Sub cbConnect_Click(sender As Object, e As EventArgs) Handles cbConnect.Click
        m_bConnectWanted = Not m_bConnectWanted
        If m_bConnectWanted Then
            Connect()
        ElseIf m_oRcpClntCtrl IsNot Nothing AndAlso m_bOnline Then
            m_oRcpClntCtrl.RcpLogout("user")
        End If
        cbConnect.Text = If(m_bConnectWanted, "Disconnect", "Connect")
    End Sub

    Private Sub Connect()
        cObjectMgr.DisposeObj(m_oRcpClntCtrl)
        m_oRcpClntCtrl = New cRcpClntCtrl
        m_bOnline = True
        cbConnect.BackColor = Color.Yellow
        labStatus.Text = "Connecting to " & tbServerHostNameOrIpa.Text & ":" & tbServerPort.Text & " ..."
        m_oRcpClntCtrl.Connect(tbServerHostNameOrIpa.Text, tbServerPort.Text, tbRcpPwd.Text, frmConfig.Uuid, frmConfig.InstanceName)
    End Sub

    ''' <summary>
    ''' Connects again when the user has connected, the connection is lost and auto reconnect is on. Called by the
    ''' timer and when auto reconnect is switched on.
    ''' </summary>
    Public Sub CheckAutoReconnect()
        If m_bConnectWanted AndAlso Not m_bOnline AndAlso frmConfig.chbAutoReconnect.Checked Then Connect()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        CheckAutoReconnect()
    End Sub

    ''' <summary>
    ''' Sends the stored whitelist, one IP address a line (the server splits at line feeds), escaped; the server's
    ''' answer colours the WhiteList button of the config page.
    ''' </summary>
    Public Sub SendWhitelist()
        If m_oRcpClntCtrl Is Nothing OrElse frmConfig.Cfg Is Nothing Then Exit Sub
        Dim sWhiteList As String = MideVia_DeEscaping(frmConfig.Cfg.GetValue("WhiteListClient", "")).Replace(ControlChars.Cr, "")
        m_oRcpClntCtrl.RcpSendCmd("whitelist" & ControlChars.Tab & "whitelist=" & MideVia_Escaping(sWhiteList), "")
    End Sub

    ''' <summary>
    ''' Logged in: an outdated server is shown in orange with the hint to update it. The whitelist and the jobs that
    ''' were started are sent again.
    ''' </summary>
    Private Sub m_oRcpClntCtrl_evLoginOk(ByRef sServerName As String, ByRef sRemoteMachineName As String, ByRef sDnsName As String, ByRef sRemoteIP As String, iRemotePort As Integer, sRemoteVersion As String, bIsEncrypted As Boolean, status As cRcpClntCtrl.eVersionCheck, sLoginInfo As String) Handles m_oRcpClntCtrl.evLoginOk
        cbConnect.BackColor = If(status = cRcpClntCtrl.eVersionCheck.OK, Color.Lime, Color.Orange)
        labStatus.Text = sLoginInfo
        If frmConfig.Cfg IsNot Nothing AndAlso Len(frmConfig.Cfg.GetValue("WhiteListClient", "")) Then SendWhitelist()
        For Each oRow As DataGridViewRow In dgvCfgFwdTable.Rows
            If CBool(If(oRow.Tag, False)) Then SendForwardJob(oRow)
        Next
    End Sub

    Private Sub m_oRcpClntCtrl_evError(sMsg As String) Handles m_oRcpClntCtrl.evError
        cbConnect.BackColor = Color.Red
        labStatus.Text = sMsg
    End Sub

    ''' <summary>
    ''' The server stops the jobs of a lost connection. Without auto reconnect the button offers to connect again.
    ''' </summary>
    Private Sub m_oRcpClntCtrl_evDisconnected() Handles m_oRcpClntCtrl.evDisconnected
        m_bOnline = False
        If Not frmConfig.chbAutoReconnect.Checked Then m_bConnectWanted = False
        cbConnect.Text = If(m_bConnectWanted, "Disconnect", "Connect")
        If cbConnect.BackColor <> Color.Red Then
            cbConnect.BackColor = SystemColors.Control
            labStatus.Text = "Disconnected from " & m_oRcpClntCtrl.RemoteRcpEndpointDescription
        End If
        For Each oRow As DataGridViewRow In dgvCfgFwdTable.Rows
            If Not oRow.IsNewRow Then ShowForwardJobState(oRow, "", SystemColors.Window, "Start")
        Next
    End Sub
#End Region

#Region "Forward jobs"
    Private Function GetForwardJobParams(oRow As DataGridViewRow) As cForwardJobParams
        Return New cForwardJobParams(New cStringList("", ControlChars.Tab, "=")) With {
            .ServerPort = MideVia_String2Int32(MideVia_ValueToStringSafe(oRow.Cells(eFwdCols.ServerPort))),
            .DstIpa = MideVia_ValueToStringSafe(oRow.Cells(eFwdCols.DstIpa)),
            .DstPort = MideVia_String2Int32(MideVia_ValueToStringSafe(oRow.Cells(eFwdCols.DstPort))),
            .Layer4Protocol = MideVia_ValueToStringSafe(oRow.Cells(eFwdCols.Protocol))}
    End Function

    Private Function GetRow(oForwardJobParams As cForwardJobParams) As DataGridViewRow
        For Each oRow As DataGridViewRow In dgvCfgFwdTable.Rows
            If Not oRow.IsNewRow AndAlso GetForwardJobParams(oRow).IsEqual(oForwardJobParams) Then Return oRow
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Each job has its own data logger, made when it is first needed.
    ''' </summary>
    Private Function GetDataLogger(oRow As DataGridViewRow) As frmDataLogger
        If oRow.Cells(eFwdCols.DataLogger).Value Is Nothing Then oRow.Cells(eFwdCols.DataLogger).Value = New frmDataLogger(oRow)
        Return oRow.Cells(eFwdCols.DataLogger).Value
    End Function

    Private Sub ShowForwardJobState(oRow As DataGridViewRow, sStatus As String, oColor As Color, sButton As String)
        oRow.Cells(eFwdCols.Status).Value = sStatus
        oRow.Cells(eFwdCols.Status).Style.BackColor = oColor
        oRow.Cells(eFwdCols.StartStop).Value = sButton
    End Sub

    ''' <summary>
    ''' Asks the server to start or stop the job, as the row's tag says; without a connection the jobs to be started
    ''' are sent at the next login.
    ''' </summary>
    Private Sub SendForwardJob(oRow As DataGridViewRow)
        Dim bStart As Boolean = CBool(oRow.Tag)
        ShowForwardJobState(oRow, If(bStart, "starting", "stopping"), Color.Yellow, oRow.Cells(eFwdCols.StartStop).Value)
        If m_oRcpClntCtrl IsNot Nothing AndAlso m_bOnline Then m_oRcpClntCtrl.SendForwardJob(bStart, GetForwardJobParams(oRow))
    End Sub

    Private Sub dgvCfgFwdTable_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvCfgFwdTable.CellContentClick
        If e.RowIndex < 0 OrElse dgvCfgFwdTable.Rows(e.RowIndex).IsNewRow Then Exit Sub
        Dim oRow As DataGridViewRow = dgvCfgFwdTable.Rows(e.RowIndex)
        Select Case e.ColumnIndex
            Case eFwdCols.StartStop
                oRow.Tag = MideVia_ValueToStringSafe(oRow.Cells(eFwdCols.StartStop)) <> "Stop"
                SendForwardJob(oRow)
            Case eFwdCols.Logger
                GetDataLogger(oRow).UpdateHeader(GetForwardJobParams(oRow))
                MideVia_Display(GetDataLogger(oRow), True, -30, -80, False)
        End Select
    End Sub

    ''' <summary>
    ''' A job the user has begun to enter is a TCP job, not started. Mono reads the cells of the grid's new row as empty
    ''' until its first edit has ended, so such a row is taken up once it is a row of the table.
    ''' </summary>
    Private Sub dgvCfgFwdTable_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvCfgFwdTable.CellValueChanged
        If e.RowIndex < 0 OrElse e.ColumnIndex > eFwdCols.Protocol Then Exit Sub
        Dim oRow As DataGridViewRow = dgvCfgFwdTable.Rows(e.RowIndex)
        If oRow.IsNewRow Then
            BeginInvoke(Sub() If oRow.Index >= 0 AndAlso Not oRow.IsNewRow Then dgvCfgFwdTable_CellValueChanged(sender, New DataGridViewCellEventArgs(e.ColumnIndex, oRow.Index)))
            Exit Sub
        End If
        If oRow.Cells(eFwdCols.StartStop).Value Is Nothing Then oRow.Cells(eFwdCols.StartStop).Value = "Start"
        If oRow.Cells(eFwdCols.Protocol).Value Is Nothing Then oRow.Cells(eFwdCols.Protocol).Value = "TCP"
        SaveForwardJobs()
    End Sub

    Private Sub dgvCfgFwdTable_UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles dgvCfgFwdTable.UserDeletedRow
        SaveForwardJobs()
    End Sub

    ''' <summary>
    ''' The server's answer to a start or stop: shown in the job's row, whose number goes into the log.
    ''' </summary>
    Private Sub m_oRcpClntCtrl_evForwardJobAcknowledged(ByRef sAction As String, bOk As Boolean, oForwardJobParams As cForwardJobParams, ByRef sCmt As String, ByRef iIdx As Integer) Handles m_oRcpClntCtrl.evForwardJobAcknowledged
        Dim oRow As DataGridViewRow = GetRow(oForwardJobParams)
        If oRow Is Nothing Then Exit Sub
        iIdx = oRow.Index + 1
        oRow.Cells(eFwdCols.Acknowledgement).Value = sCmt
        If Not bOk Then
            ShowForwardJobState(oRow, sAction & " failed", Color.Red, "Start")
        ElseIf sAction = "start" Then
            ShowForwardJobState(oRow, "active", Color.Lime, "Stop")
        Else
            ShowForwardJobState(oRow, "stopped", SystemColors.Window, "Start")
        End If
    End Sub

    Private Sub m_oRcpClntCtrl_evIncomingDataConnection(oDataConnectionParams As cDataConnectionParams) Handles m_oRcpClntCtrl.evIncomingDataConnection
        Dim oRow As DataGridViewRow = GetRow(oDataConnectionParams.ForwardJobParams)
        If oRow Is Nothing Then
            LogMgr.LogMsg(Me, "Incoming data connection for a forward job not in the table: " & oDataConnectionParams.ForwardJobParams.ToString, LOGLEVEL.ERR02)
        Else
            frmDataConnectionTable.AddDataConnection(oDataConnectionParams, GetDataLogger(oRow))
        End If
    End Sub

    Private Sub m_oRcpClntCtrl_evNewNetInfos(oDataConnectionParams As cDataConnectionParams) Handles m_oRcpClntCtrl.evNewNetInfos
        frmDataConnectionTable.ServerHasAnnouncedNewNetInfos(oDataConnectionParams)
    End Sub
#End Region

End Class
