Imports MellaVik

''' <summary>
''' Base of the client's configuration page: the stored parameters (Cfg), the instance name and uuid the client logs in
''' with, the message and log panes and the buttons that open the monitoring windows. The parameters are read when the
''' page is loaded the first time (frmMain loads it at the start): evCfgParamChanged for each one.
''' </summary>
Public Class frmConfigBase
    Inherits MideViaForm

    Private Const cnstMaxPaneLength As Integer = 100000

    Private m_oCfg As cConfigFile = Nothing
    Private ReadOnly m_oSystemMonitor As New BelriTecTcp_Client.frmSystemMonitor

    Public Event evCfgParamChanged(sName As String, sValue As String)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        tbInstanceName.Text = Environment.MachineName
    End Sub

    ''' <summary>
    ''' Nothing until the page has been loaded; callers skip storing a change while it is Nothing.
    ''' </summary>
    Public ReadOnly Property Cfg As cConfigFile
        Get
            Return m_oCfg
        End Get
    End Property

    Public ReadOnly Property InstanceName As String
        Get
            Return tbInstanceName.Text
        End Get
    End Property

    ''' <summary>
    ''' Made once and kept in the parameters, so the server knows this client again after a restart.
    ''' </summary>
    Public ReadOnly Property Uuid As String
        Get
            If m_oCfg Is Nothing Then Return ""
            If Len(m_oCfg.GetValue("InstanceUuid", "")) = 0 Then m_oCfg.ChangeParam("InstanceUuid", Guid.NewGuid.ToString, False)
            Return m_oCfg.GetValue("InstanceUuid", "")
        End Get
    End Property

    Public Sub Msg(sMsg As String)
        AppendToPane(tbMsg, DateAndTimeLib.DAT_GetCurrentTimeInDisplayFormat() & " " & sMsg)
    End Sub

    Public Sub Log(sLogEntry As String)
        AppendToPane(tbLog, sLogEntry)
    End Sub

    Private Sub AppendToPane(tb As TextBox, sLine As String)
        If tb.TextLength > cnstMaxPaneLength Then tb.Text = tb.Text.Substring(tb.TextLength \ 2)
        tb.AppendText(sLine & vbCrLf)
    End Sub

    Private Sub frmConfigBase_Load(sender As Object, e As EventArgs) Handles Me.Load
        If m_oCfg IsNot Nothing Then Exit Sub
        m_oCfg = New cConfigFile(IO.Path.ChangeExtension(GetType(frmConfigBase).Assembly.Location, "cfg"))
        ' The list is copied: the handlers store the values they set back through Cfg.ChangeParam.
        For Each oParam As KeyValuePair(Of String, String) In m_oCfg.Params.ToList
            RaiseEvent evCfgParamChanged(oParam.Key, oParam.Value)
        Next
    End Sub

    Private Sub frmConfigBase_evCfgParamChanged(sName As String, sValue As String) Handles Me.evCfgParamChanged
        Select Case sName
            Case "InstanceName"
                tbInstanceName.Text = sValue
            Case "UpdateTablesCyclically"
                chbUpdateTablesCyclically.Checked = MideVia_String2Boolean(sValue)
        End Select
    End Sub

    Private Sub tbInstanceName_TextChanged(sender As Object, e As EventArgs) Handles tbInstanceName.TextChanged
        If m_oCfg IsNot Nothing Then m_oCfg.ChangeParam("InstanceName", tbInstanceName.Text, False)
    End Sub

    Private Sub chbUpdateTablesCyclically_CheckedChanged(sender As Object, e As EventArgs) Handles chbUpdateTablesCyclically.CheckedChanged
        If m_oCfg IsNot Nothing Then m_oCfg.ChangeParam("UpdateTablesCyclically", chbUpdateTablesCyclically.Checked.ToString, False)
    End Sub

    Private Sub cbShowLogWin_Click(sender As Object, e As EventArgs) Handles cbShowLogWin.Click
        MideVia_TextDisplay(tbLog.Text, Text & " - Log", -30, -80, 900, 400)
    End Sub

    Private Sub cbShowSystemMonitor_Click(sender As Object, e As EventArgs) Handles cbShowSystemMonitor.Click
        MideVia_Display(m_oSystemMonitor, True, -30, -80, False)
    End Sub

    Private Sub cbShowObjectMgr_Click(sender As Object, e As EventArgs) Handles cbShowObjectMgr.Click
        MideVia_Display(ObjectMgr, True, -30, -80, False)
    End Sub

    Private Sub cbShowTcpMgr_Click(sender As Object, e As EventArgs) Handles cbShowTcpMgr.Click
        MideVia_TextDisplay(TelveRen.TelveRen.TcpMgr.ToString, Text & " - TCP manager", -30, -80, 600, 200)
    End Sub

    Private Sub cbShowMsgWin_Click(sender As Object, e As EventArgs) Handles cbShowMsgWin.Click
        MideVia_TextDisplay(tbMsg.Text, Text & " - Messages", -30, -80, 900, 400)
    End Sub

End Class
