Imports MellaVik

''' <summary>
''' Base of the configuration and monitoring window: the stored parameters (Cfg), the message and log panes, the log
''' selection, the instance name and the buttons that open the monitoring windows. The parameters are loaded when the
''' window is shown the first time after CfgKey is set: evCfgParamChanged for each one, then evCfgDataReady.
''' </summary>
Public Class frmConfigBase
  Inherits MideViaForm

  Private Const cnstMaxPaneLength As Integer = 100000

  Private m_oCfg As cConfigFile = Nothing
  Private m_bCfgLoaded As Boolean = False

  Public Event evCfgParamChanged(sName As String, sValue As String)
  Public Event evCfgDataReady()

  Public Sub New()
    MyBase.New()
    InitializeComponent()
    tbInstanceName.Text = Environment.MachineName
    AddHandler ctlLogSelection1.clbLogEnables.ItemCheck, AddressOf clbLogEnables_ItemCheck
  End Sub

  ''' <summary>
  ''' Nothing until CfgKey is set; callers skip storing a change while it is Nothing.
  ''' </summary>
  Public ReadOnly Property Cfg As cConfigFile
    Get
      Return m_oCfg
    End Get
  End Property

  ''' <summary>
  ''' Setting the key opens the stored parameters, kept in a settings file beside the program.
  ''' </summary>
  Public WriteOnly Property CfgKey As String
    Set(sKey As String)
      m_oCfg = New cConfigFile(IO.Path.ChangeExtension(Application.ExecutablePath, "cfg"))
    End Set
  End Property

  Public ReadOnly Property InstanceName As String
    Get
      Return tbInstanceName.Text
    End Get
  End Property

  ''' <summary>
  ''' Adds a line to the message pane.
  ''' </summary>
  Public Sub Msg(sMsg As String)
    AppendToPane(tbMsg, DateAndTimeLib.DAT_GetCurrentTimeInDisplayFormat() & " " & sMsg)
  End Sub

  ''' <summary>
  ''' Adds an entry to the log pane and to the log window when that is open.
  ''' </summary>
  Public Sub Log(sLogEntry As String)
    AppendToPane(tbLog, sLogEntry)
    If MideVia_IsFormLoaded("frmLogWin") Then frmLogWin.rtb.AppendText(sLogEntry & vbCrLf)
  End Sub

  ''' <summary>
  ''' Every kind of log entry is written until a stored selection says otherwise.
  ''' </summary>
  Public Sub SetLogDefault()
    For iIdx As Integer = 0 To ctlLogSelection1.clbLogEnables.Items.Count - 1
      ctlLogSelection1.clbLogEnables.SetItemChecked(iIdx, True)
    Next
  End Sub

  Private Sub AppendToPane(tb As TextBox, sLine As String)
    If tb.TextLength > cnstMaxPaneLength Then tb.Text = tb.Text.Substring(tb.TextLength \ 2)
    tb.AppendText(sLine & vbCrLf)
  End Sub

  Private Sub frmConfigBase_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
    If Not Visible OrElse m_oCfg Is Nothing OrElse m_bCfgLoaded Then Exit Sub
    m_bCfgLoaded = True
    ' The list is copied: the handlers store the values they set back through Cfg.ChangeParam.
    For Each oParam As KeyValuePair(Of String, String) In m_oCfg.Params.ToList
      RaiseEvent evCfgParamChanged(oParam.Key, oParam.Value)
    Next
    RaiseEvent evCfgDataReady()
  End Sub

  Private Sub frmConfigBase_evCfgParamChanged(sName As String, sValue As String) Handles Me.evCfgParamChanged
    Select Case sName
      Case "InstanceName"
        tbInstanceName.Text = sValue
      Case "EnableSendingDnsInfos"
        chbEnableSendingDnsInfos.Checked = MideVia_String2Boolean(sValue)
      Case "UpdateTablesCyclically"
        chbUpdateTablesCyclically.Checked = MideVia_String2Boolean(sValue)
      Case "LogEnables"
        Dim losEnabled As New List(Of String)(sValue.Split(","c))
        For iIdx As Integer = 0 To ctlLogSelection1.clbLogEnables.Items.Count - 1
          ctlLogSelection1.clbLogEnables.SetItemChecked(iIdx, losEnabled.Contains(ctlLogSelection1.clbLogEnables.Items(iIdx).ToString))
        Next
    End Select
  End Sub

  Private Sub tbInstanceName_TextChanged(sender As Object, e As EventArgs) Handles tbInstanceName.TextChanged
    If m_oCfg IsNot Nothing Then m_oCfg.ChangeParam("InstanceName", tbInstanceName.Text, False)
  End Sub

  Private Sub chbEnableSendingDnsInfos_CheckedChanged(sender As Object, e As EventArgs) Handles chbEnableSendingDnsInfos.CheckedChanged
    If m_oCfg IsNot Nothing Then m_oCfg.ChangeParam("EnableSendingDnsInfos", chbEnableSendingDnsInfos.Checked.ToString, False)
  End Sub

  Private Sub chbUpdateTablesCyclically_CheckedChanged(sender As Object, e As EventArgs) Handles chbUpdateTablesCyclically.CheckedChanged
    If m_oCfg IsNot Nothing Then m_oCfg.ChangeParam("UpdateTablesCyclically", chbUpdateTablesCyclically.Checked.ToString, False)
  End Sub

  Private Sub clbLogEnables_ItemCheck(sender As Object, e As ItemCheckEventArgs) 
    If m_oCfg Is Nothing Then Exit Sub
    ' ItemCheck comes before the change, so the new state of the clicked item is taken from the event.
    Dim losEnabled As New List(Of String)
    For iIdx As Integer = 0 To ctlLogSelection1.clbLogEnables.Items.Count - 1
      If If(iIdx = e.Index, e.NewValue = CheckState.Checked, ctlLogSelection1.clbLogEnables.GetItemChecked(iIdx)) Then
        losEnabled.Add(ctlLogSelection1.clbLogEnables.Items(iIdx).ToString)
      End If
    Next
    m_oCfg.ChangeParam("LogEnables", String.Join(",", losEnabled), False)
  End Sub

  Private Sub cbShowLogWin_Click(sender As Object, e As EventArgs) Handles cbShowLogWin.Click
    If Not MideVia_IsFormLoaded("frmLogWin") Then frmLogWin.rtb.Text = tbLog.Text
    MideVia_Display(frmLogWin, True, -30, -80, False)
  End Sub

  Private Sub cbShowSystemMonitor_Click(sender As Object, e As EventArgs) Handles cbShowSystemMonitor.Click
    MideVia_Display(frmSystemMonitor, True, -30, -80, False)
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
