''' <summary>
''' Edits the client whitelist stored under the WhiteListClient config key, and colors the whitelist
''' button on frmConfig to show its state: yellow while edited, cyan once saved and button face
''' after cancel.
''' </summary>
Public Class frmWhiteList

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Private Sub cbOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbOk.Click

        ' If frmConfig.Cfg is Nothing, nothing is saved and the form stays open.
        If Not frmConfig.Cfg Is Nothing Then
            frmConfig.Cfg.ChangeParam("WhiteListClient", MellaVik.MellaVik.MideVia_Escaping(tbWhiteList.Text), False)
            frmConfig.cbWhiteList.BackColor = Color.Cyan
            frmMain.SendWhitelist()
            Me.Hide()
        End If
    End Sub

    Private Sub cbCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCancel.Click
        If Not frmConfig.Cfg Is Nothing Then
            ' Cancel drops unsaved edits by reloading the stored, de-escaped value, with an empty
            ' default.
            tbWhiteList.Text = MellaVik.MellaVik.MideVia_DeEscaping(frmConfig.Cfg.GetValue("WhiteListClient", ""))
            frmConfig.cbWhiteList.BackColor = SystemColors.ButtonFace
            Me.Hide()
        End If
    End Sub

    Private Sub tbWhiteList_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbWhiteList.TextChanged
        frmConfig.cbWhiteList.BackColor = Color.Yellow
    End Sub

End Class
