''' <summary>
''' Form that reports which processes occupy a chosen port for the selected transport protocol. Each
''' query creates a new TelveRen.cNetStat, subscribes PortInfoHandler to its evPortInfo event and
''' starts an asynchronous lookup, so the form keeps running. The handler formats the result,
''' colours the button and status panel, updates the text box and hands the sender to DisposeObj. A
''' timer restarts the query once the repeat interval has passed since the last start.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' Tick count of the latest query start; zero lets the first timer tick trigger a query.
    ''' </summary>
    Dim m_i64LastGet As Long = 0

    Private Sub cbGetInfo_Click(sender As System.Object, e As System.EventArgs) Handles cbGetInfo.Click
        GetPortInfo()
    End Sub

    Private Sub GetPortInfo()
        cbGetInfo.BackColor = Color.Yellow
        cbGetInfo.Refresh()
        ' Stamped when the request starts, not when results arrive.
        m_i64LastGet = Now.Ticks
        ' Static, so the counter survives between calls and numbers every request label.
        Static iRequest As Integer = 0

        Dim iPort As Int32 = nudPort.Value
        Dim oStat As New TelveRen.cNetStat(Me)
        AddHandler oStat.evPortInfo, AddressOf PortInfoHandler
        iRequest += 1
        oStat.GetPortInfoAsync(iPort, cobTransportProtocol.Text, "Anfrage " & iRequest)
        Console.WriteLine(MellaVik.DateAndTimeLib.DAT_GetCurrentTimeInDisplayFormat() & ": " & "Der Hauptprozess läuft weiter, ohne blockiert zu werden...")
    End Sub

    Private Sub PortInfoHandler(sender As TelveRen.cNetStat, iPort As Integer, sTransportLayerProtocol As String, loci As List(Of TelveRen.cNetStat.cConnectionInfo), oUserData As Object)
        Try
            Dim sInfo As String
            If loci.Count = 0 Then
                sInfo = "Kein Prozess belegt den " & sTransportLayerProtocol & "/IP-Port " & iPort & vbCrLf
                panStatus.BackColor = Color.Lime
            Else
                sInfo = sTransportLayerProtocol & "/IP-Port " & iPort & " wird belegt von" & vbCrLf
                For Each oConInfo As TelveRen.cNetStat.cConnectionInfo In loci
                    sInfo &= "- Prozess " & oConInfo.sProcessName & " (PID: " & oConInfo.iProcessId &
                      ") im Status " & oConInfo.sNetworkStatus &
                      " von " & oConInfo.sLocalCep &
                      " mit " & oConInfo.sRemoteCep & vbCrLf
                Next
                panStatus.BackColor = Color.Yellow
            End If

            Console.WriteLine(MellaVik.DateAndTimeLib.DAT_GetCurrentTimeInDisplayFormat() & ": Nun liegen die Ergebnisse vor: " & sInfo)
            If chbLogging.Checked Then
                ' Static memory of the last logged text, so repeated identical results are logged
                ' only once, newest first.
                Static sLastResult As String = ""
                If sLastResult <> sInfo Then
                    sLastResult = sInfo
                    tbResult.Text = MellaVik.DateAndTimeLib.DAT_GetCurrentTimeInDisplayFormat() & ": " & sInfo & vbCrLf & tbResult.Text
                End If
            Else
                ' Without logging, the text is replaced and prefixed with the request label, such
                ' as "Anfrage 3".
                tbResult.Text = oUserData.ToString() & ": " & sInfo
            End If
            cbGetInfo.BackColor = Color.Lime
        Catch ex As Exception
            cbGetInfo.BackColor = Color.Red
            panStatus.BackColor = Color.Red
            MsgBox("NorriNix.frmMain.PortInfoHandler: " & ex.ToString)
        End Try

        ' Outside the Try, so it also runs after an error.
        MellaVik.cObjectMgr.DisposeObj(sender)
    End Sub

    Private Sub nudPort_ValueChanged(sender As Object, e As System.EventArgs) Handles nudPort.ValueChanged, cobTransportProtocol.TextChanged
        ' Clears the status colour so an old result isn't shown for a changed port or protocol.
        panStatus.BackColor = SystemColors.Control
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        ' A repeat time of zero turns automatic queries off.
        If nudRepeatTimeSec.Value = 0 Then Return
        If Now.Ticks > m_i64LastGet + MellaVik.DateAndTimeLib.DAT_Seconds2I64(nudRepeatTimeSec.Value) Then
            GetPortInfo()
        End If
    End Sub
End Class
