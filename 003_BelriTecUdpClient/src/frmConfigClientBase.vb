' Keeps three checkboxes in sync with configuration parameters in both directions. Checkbox
' changes are written through Cfg.ChangeParam, and parameter changes reported through
' evCfgParamChanged are copied back onto the checkboxes. Two buttons open the white list and data
' connection table forms.
Option Explicit On

Imports MellaVik.MellaVik
Imports MellaVik.Logging

Public Class frmConfigClientBase
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Subscribes in the constructor, after the controls exist, so externally reported
        ' parameter changes can update the checkboxes.
        AddHandler evCfgParamChanged, AddressOf EventhandlerCfgParamChanged
    End Sub
    ''' <summary>
    ''' Parameter names other than the three listed are ignored. Setting Checked to a new value
    ''' raises the matching CheckedChanged handler, which writes the value back through
    ''' Cfg.ChangeParam.
    ''' </summary>
    Private Sub EventhandlerCfgParamChanged(sName As String, sValue As String)
        Select Case sName
            Case "EnableRemoteConfig"
                chbEnableRemoteConfig.Checked = MideVia_String2Boolean(sValue)
            Case "AutoReconnect"
                chbAutoReconnect.Checked = MideVia_String2Boolean(sValue)
            Case "EncryptTcpToServer"
                chbEncryptTcpToServer.Checked = MideVia_String2Boolean(sValue)
        End Select
    End Sub
    Private Sub cbWhiteList_Click(sender As Object, e As EventArgs) Handles cbWhiteList.Click
        MideVia_Display(frmWhiteList, True, -30, -80, False)
    End Sub

    Private Sub cbShowDataConnectionTable_Click(sender As Object, e As EventArgs) Handles cbShowDataConnectionTable.Click
        MideVia_Display(frmDataConnectionTable, True, -30, -80, False)
    End Sub

    Private Sub chbEncryptTcpToServer_CheckedChanged(sender As Object, e As EventArgs) Handles chbEncryptTcpToServer.CheckedChanged
        LogMgr.LogMsg(Me, "click on checkbox '" & sender.Text & "'", LMT.UserAction)
        ' While Cfg is Nothing, the change is logged but not stored.
        If Cfg IsNot Nothing Then Cfg.ChangeParam("EncryptTcpToServer", chbEncryptTcpToServer.Checked.ToString(), False)
    End Sub
    Private Sub chbEnableRemoteConfig_CheckedChanged(sender As Object, e As EventArgs) Handles chbEnableRemoteConfig.CheckedChanged
        LogMgr.LogMsg(Me, "click on checkbox '" & sender.Text & "'", LMT.UserAction)
        If Cfg IsNot Nothing Then Cfg.ChangeParam("EnableRemoteConfig", chbEnableRemoteConfig.Checked.ToString(), False)
    End Sub

    Private Sub chbAutoReconnect_Click(sender As Object, e As EventArgs) Handles chbAutoReconnect.Click
        LogMgr.LogMsg(Me, "click on checkbox '" & sender.Text & "'", LMT.UserAction) 'dummy, botloggin on checkbox entering, dont use
    End Sub
    Private Sub chbAutoReconnect_CheckedChanged(sender As Object, e As EventArgs) Handles chbAutoReconnect.CheckedChanged
        ' Unless the application status is RUN, a change to this checkbox is neither stored nor
        ' followed by a reconnect check.
        If MideVia_AppStatus <> APPSTATUS.RUN Then Exit Sub

        If Cfg IsNot Nothing Then Cfg.ChangeParam("AutoReconnect", chbAutoReconnect.Checked.ToString(), False)
        LogMgr.LogMsg(Me, "CheckAutoReconnect by AutoReconnect.CheckedChanged...", MellaVik.ctlLog.LOGLEVEL.LOGlevInfo)
        ' Runs only after the new value has been passed to Cfg.
        frmMain.CheckAutoReconnect()
    End Sub

End Class
