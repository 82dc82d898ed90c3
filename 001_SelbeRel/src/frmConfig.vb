' Keeps configuration parameters and this form's controls in step in both directions. Each
' control's change handler writes its value through Cfg.ChangeParam under a fixed parameter name.
' evCfgParamChanged pushes incoming values back into the matching controls by the same names, so
' both sides must use identical name strings. Reserved-port settings live on a separately held
' frmReservedIpPorts instance: its events feed the port list and whitelist flag into Cfg, and its
' IsReserved answers IsPortReserved.
Imports MellaVik

Partial Public Class frmConfig
  Inherits frmConfigBase

#Region "Procedures and events handling"
  Private Sub cbRegInfo_Click(sender As Object,
                              e As EventArgs) Handles cbRegInfo.Click

    AccLicAndUsrMgr.AccLicAndUsrMgr.LAUM_ShowRegInfo()
  End Sub

  Private Sub chbAllowOnlyEncryptedConnections_CheckedChanged(sender As Object, e As EventArgs) Handles chbAllowOnlyEncryptedConnections.CheckedChanged
    ' The guard skips the write whenever Cfg is Nothing, so control changes made before it is set
    ' are not stored.
    If Cfg IsNot Nothing Then
      Cfg.ChangeParam("AllowOnlyEncryptedConnections", chbAllowOnlyEncryptedConnections.Checked.ToString, False)
    End If
  End Sub

  Private Sub tbRoutineCallIntervalMin_TextChanged(sender As Object, e As EventArgs) Handles tbRoutineCallIntervalMin.TextChanged
    If Cfg IsNot Nothing Then
      ' The text is passed on exactly as typed, with no numeric check, and every keystroke causes
      ' a separate write.
      Cfg.ChangeParam("RoutineCallIntervalMin", tbRoutineCallIntervalMin.Text, False)
    End If
  End Sub

  Private Sub tbTargetDirForStatusMsgFiles_TextChanged(sender As Object, e As EventArgs) Handles tbTargetDirForStatusMsgFiles.TextChanged
    If Cfg IsNot Nothing Then
      Cfg.ChangeParam("TargetDirForStatusMsgFiles", tbTargetDirForStatusMsgFiles.Text, False)
    End If
  End Sub

  Private Sub cbReservedPorts_Click(sender As Object, e As EventArgs) Handles cbReservedPorts.Click
    MideVia_Display(m_frmReservedIpPorts, True, -30, -80, False)
  End Sub

  ''' <summary>
  ''' The dialog instance is created along with this form, so IsPortReserved can query the port list
  ''' even if the dialog has never been displayed.
  ''' </summary>
  Private WithEvents m_frmReservedIpPorts As New frmReservedIpPorts

  Private Sub m_frmReservedIpPorts_evPortListChanged(sender As Object, sCfgData As String) Handles m_frmReservedIpPorts.evPortListChanged
    If Cfg IsNot Nothing Then
      Cfg.ChangeParam("ReservedIpPortsOnServer", sCfgData, False)
    End If
  End Sub

  Private Sub m_frmReservedIpPorts_evWhitelistModeChanged(sender As Object) Handles m_frmReservedIpPorts.evWhitelistModeChanged
    If Cfg IsNot Nothing Then
      ' Stored as Boolean.ToString text and read back with MideVia_String2Boolean.
      Cfg.ChangeParam("ReservedIpPortsAsWhitelist", m_frmReservedIpPorts.chbWhitelist.Checked.ToString, False)
    End If
  End Sub

  ''' <summary>
  ''' Setting a control here can fire its own change handler, which writes the same value back
  ''' through ChangeParam. Names not listed are ignored.
  ''' </summary>
  Private Sub frmConfig_evCfgParamChanged(sName As String, sValue As String) Handles Me.evCfgParamChanged
    Select Case sName
      Case "AllowOnlyEncryptedConnections"
        chbAllowOnlyEncryptedConnections.Checked = MideVia_String2Boolean(sValue)
      Case "RoutineCallIntervalMin"
        tbRoutineCallIntervalMin.Text = sValue
      Case "TargetDirForStatusMsgFiles"
        tbTargetDirForStatusMsgFiles.Text = sValue
      Case "ReservedIpPortsOnServer"
        m_frmReservedIpPorts.SetPortList(sValue)
      Case "ReservedIpPortsAsWhitelist"
        m_frmReservedIpPorts.chbWhitelist.Checked = MideVia_String2Boolean(sValue)
    End Select
  End Sub

#End Region

#Region "Member functions and events"
  Public Function IsPortReserved(uiPort As UInteger) As Boolean
    Return m_frmReservedIpPorts.IsReserved(uiPort)
  End Function
#End Region

End Class
