' Shows one grid row per client instance, keyed by the client UUID, for incoming client control
' connections. Add either reuses the row of a client that reconnects, closing the connection it
' replaces, or appends a new row. When the connection reports disposal, EventhandlerRcpDisposed
' either marks the row disconnected or drops it if another row holds the same client. Each status
' change goes through AddConnectionStatus, which keeps a capped history and restarts the row's
' Start time. Timer1_Tick then ages that time into Duration and raises an alarm file once per long
' disconnection.
Imports MellaVik

Public Class ctlClientTable : Inherits MellaVik.cAccDataGridView
    ''' <summary>
    ''' Upper bound on entries kept in a row's status history list; the oldest entry is dropped
    ''' first.
    ''' </summary>
    Const cnstMaxStatusCount As Integer = 100
    ''' <summary>
    ''' Column indexes into Cells; the order must match the grid's column order and the argument
    ''' order of Rows.Add in Add.
    ''' </summary>
    Private Enum eCols As Integer
        RcpSvrCtl = 0
        CCindex
        Start
        Duration
        ClientName
        ClientType
        ClientVersion
        ClientUuid
        ClientHost
        ClientDns
        ClientIpa
        ClientPort
        ConnectionParams
        ConnectionStatus
        CloseButton
        ConnectionCount
        StatusHistorie
    End Enum
    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Uses the default cell font's family and size so that only the weight of the ClientName
    ''' header changes.
    ''' </summary>
    Sub Init()
        With DefaultCellStyle.Font
            Dim oFont As New Font(.FontFamily, .Size, FontStyle.Bold)
            Me.Columns(eCols.ClientName).HeaderCell.Style.Font = oFont
        End With
    End Sub
    Sub ProvideRcp(ByVal loIRcp As List(Of TelveRen.IRcp))
        loIRcp.Add(New cRcpSvrCtrl) 'Provide IRcp to RcpMgr
    End Sub
    ''' <summary>
    ''' Scans every row for the same ClientUuid, but only the first match is reused, because loRow
    ''' is set on the first hit. The old connection object is closed only after its row got a
    ''' "replaced" history entry. A brand-new client gets ConnectionCount 1 and iClientCc stays 0,
    ''' so the log line then omits the "replaces" part.
    ''' </summary>
    Function Add(ByVal oRcp As cRcpSvrCtrl) As DataGridViewRow
        Dim loRow As DataGridViewRow = Nothing
        Dim iClientCc As Integer = 0
        For Each oRow As DataGridViewRow In Me.Rows
            If oRow.Cells(eCols.ClientUuid).Value = oRcp.ClientUuid Then
                If loRow Is Nothing Then
                    'Found client connection for the same client_instance
                    iClientCc = MideVia_String2Int32(MideVia_ValueToStringSafe(oRow.Cells(eCols.CCindex)))
                    Dim oReplacedRcp As cRcpSvrCtrl = oRow.Cells(eCols.RcpSvrCtl).Value
                    If oReplacedRcp IsNot Nothing Then
                        oRow.Cells(eCols.ConnectionStatus).Value = "Client connection " & iClientCc & " was replaced by " & oRcp.Index
                        AddConnectionStatus(oRow)
                        oReplacedRcp.Close()
                    End If
                    'Reuse existing row for client_instance
                    loRow = oRow
                    SetNewRcp(loRow, oRcp)
                End If
            End If
        Next
        If loRow Is Nothing Then
            'row for new client_instance
            Dim iRow As Integer = Rows.Add(oRcp, oRcp.Index, Now, New TimeSpan, oRcp.ClientName,
                                           oRcp.RemoteProduct, oRcp.RemoteVersion, oRcp.ClientUuid, oRcp.RemoteMachineName, oRcp.RemoteDnsName,
                                           oRcp.TcpInfo.RemoteIpa, oRcp.TcpInfo.RemotePort, "-" & oRcp.TcpStatusSymbol & "->", "connected",
                                           "Close", 1, New List(Of String))
            loRow = Rows(iRow)
        End If
        ' Lime marks the row live again; the Red set on disconnect is overwritten here.
        loRow.Cells(eCols.ConnectionStatus).Style.BackColor = Color.Lime
        AddConnectionStatus(loRow)
        LogMgr.LogMsg(Me, "New connection CC[" & oRcp.Index & "] from client " & GetClientInfo(loRow) & If(iClientCc = 0, "", " replaces CC[" & iClientCc & "]") & ": " & MideVia_ValueToStringSafe(loRow.Cells(eCols.ConnectionStatus)), ctlLog.LOGLEVEL.LOGlevInfo)
        ' The disposal of this connection later drives EventhandlerRcpDisposed, which decides
        ' whether the row stays as disconnected or is removed.
        AddHandler oRcp.evDisposed, AddressOf EventhandlerRcpDisposed
        Return loRow
    End Function
    ''' <summary>
    ''' The values are copied cell by cell because the cloned row comes back without them. Reference
    ''' values such as the connection object and the history list end up shared between both rows,
    ''' not duplicated.
    ''' </summary>
    Function CloneWithValues(ByVal row As DataGridViewRow) As DataGridViewRow
        Dim oClone As DataGridViewRow = DirectCast(row.Clone, DataGridViewRow)
        For iCell As Integer = 0 To row.Cells.Count - 1
            oClone.Cells(iCell).Value = row.Cells(iCell).Value
        Next
        CloneWithValues = oClone
    End Function
    ''' <summary>
    ''' The status text uses the count read before the increment. Example: a row added with
    ''' ConnectionCount 1 shows "reconnect 1" on its first reuse, and the count becomes 2.
    ''' ClientUuid is not written because it is the key that matched.
    ''' </summary>
    Private Sub SetNewRcp(ByVal oRow As DataGridViewRow, ByVal o As cRcpSvrCtrl)
        oRow.Cells(eCols.RcpSvrCtl).Value = o
        oRow.Cells(eCols.CCindex).Value = o.Index
        oRow.Cells(eCols.ClientName).Value = o.ClientName
        oRow.Cells(eCols.ClientType).Value = o.RemoteProduct
        oRow.Cells(eCols.ClientVersion).Value = o.RemoteVersion
        oRow.Cells(eCols.ClientHost).Value = o.RemoteMachineName
        oRow.Cells(eCols.ClientDns).Value = o.RemoteDnsName
        oRow.Cells(eCols.ClientIpa).Value = o.TcpInfo.RemoteIpa
        oRow.Cells(eCols.ClientPort).Value = o.TcpInfo.RemotePort
        oRow.Cells(eCols.ConnectionParams).Value = "-" & o.TcpStatusSymbol & "->"
        Dim iRecCount As Integer = MideVia_String2Int32(MideVia_ValueToStringSafe(oRow.Cells(eCols.ConnectionCount)))
        oRow.Cells(eCols.ConnectionStatus).Value = "reconnect " & iRecCount
        oRow.Cells(eCols.ConnectionCount).Value = MideVia_String2Int32(MideVia_ValueToStringSafe(oRow.Cells(eCols.ConnectionCount))) + 1
    End Sub
    ''' <summary>
    ''' An Index of -1 means the row is no longer in the grid, for example after the Close button
    ''' removed it, so nothing is done. Another row with the same UUID means the client is still
    ''' served elsewhere, so this row is dropped. Otherwise it stays as a red history line whose
    ''' connection cell is cleared.
    ''' </summary>
    Private Sub EventhandlerRcpDisposed(ByVal sender As cRcpSvrCtrl, ByVal oRow As DataGridViewRow, sReason As String)
        If oRow.Index >= 0 Then
            Dim loRow As DataGridViewRow = Nothing
            Dim sClientUuid As String = MideVia_ValueToStringSafe(oRow.Cells(eCols.ClientUuid))
            For Each oRow1 As DataGridViewRow In Me.Rows
                If MideVia_ValueToStringSafe(oRow1.Cells(eCols.ClientUuid)) = sClientUuid Then
                    If oRow1 IsNot oRow Then
                        If loRow Is Nothing Then
                            loRow = oRow1
                        End If
                    End If
                End If
            Next
            If loRow Is Nothing Then
                'No other connection for this client_instance
                oRow.Cells(eCols.ConnectionStatus).Value = "disconnected" & If(Len(sReason) = 0, "", " cause " & sReason)
                LogMgr.LogMsg(Me, "Connection lost from client " & GetClientInfo(oRow) & ": " & MideVia_ValueToStringSafe(oRow.Cells(eCols.ConnectionStatus)), ctlLog.LOGLEVEL.LOGlevInfo)
                AddConnectionStatus(oRow)
                oRow.Cells(eCols.ConnectionStatus).Style.BackColor = Color.Red
                ' Clearing the cell keeps Clear, SelectRow and the click handlers from reaching
                ' the disposed connection.
                oRow.Cells(eCols.RcpSvrCtl).Value = Nothing
            Else
                'There is still another connection for this client_instance        
                Rows.Remove(oRow)
            End If
        End If
    End Sub
    Sub UpdateDnsName(ByVal oRow As DataGridViewRow, ByVal sDnsName As String)
        If oRow IsNot Nothing Then
            oRow.Cells(eCols.ClientDns).Value = sDnsName
        End If
    End Sub
    ''' <summary>
    ''' Matches by object identity, not by UUID; all other rows are deselected. The view scrolls to
    ''' the matching row, if there is one.
    ''' </summary>
    Sub SelectRow(ByVal oRcpSvrCtrl As cRcpSvrCtrl)
        Dim loRow As DataGridViewRow = Nothing
        For Each oRow As DataGridViewRow In Me.Rows
            Dim oRowRcp As cRcpSvrCtrl = oRow.Cells(eCols.RcpSvrCtl).Value
            If oRowRcp Is oRcpSvrCtrl Then
                loRow = oRow
                oRow.Selected = True
            Else
                oRow.Selected = False
            End If
        Next
        If loRow IsNot Nothing Then
            FirstDisplayedScrollingRowIndex = loRow.Index
        End If
    End Sub
    ''' <summary>
    ''' Exceptions, for example for a row that is not in this grid, are swallowed, so callers need
    ''' no check first.
    ''' </summary>
    Sub Remove(ByVal oRow As DataGridViewRow)
        Try
            Me.Rows.Remove(oRow)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each live connection is disposed with a reason before all rows go. Walking from the last
    ''' index down means a removal of the visited row would not shift rows still to be visited.
    ''' </summary>
    Overloads Sub Clear()
        For iRow As Integer = Rows.Count - 1 To 0 Step -1
            Dim oRcpSvrCtrl As cRcpSvrCtrl = Rows(iRow).Cells(eCols.RcpSvrCtl).Value
            If oRcpSvrCtrl IsNot Nothing Then
                oRcpSvrCtrl.DisposeReason = "ClientTable.Clear"
                cObjectMgr.DisposeObj(oRcpSvrCtrl)
            End If
        Next
        Rows.Clear()
    End Sub
    Private Sub Me_CellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellDoubleClick
        ' A RowIndex of -1 is the header row, which has no connection.
        If e.RowIndex >= 0 Then
            Dim oClient As cRcpSvrCtrl = Rows(e.RowIndex).Cells(eCols.RcpSvrCtl).Value
            If oClient IsNot Nothing Then
                MideVia_TextDisplay(oClient.DetailedInfo, oClient.ToString, -30, -80, 1200, 400, True)
            End If
        End If
    End Sub
    Private Sub Me_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellClick
        If e.RowIndex >= 0 Then
            Select Case e.ColumnIndex
                Case eCols.ConnectionStatus
                    Dim oList As List(Of String) = Rows(e.RowIndex).Cells(eCols.StatusHistorie).Value
                    If oList Is Nothing Then Exit Sub
                    Dim oStrBuild As New System.Text.StringBuilder
                    For Each sItem As String In oList
                        oStrBuild.AppendLine(sItem)
                    Next
                    ' Shows the history oldest first, one entry per line, as kept by
                    ' AddConnectionStatus.
                    MideVia_TextDisplay(oStrBuild.ToString, "History of connection status from client " & MideVia_ValueToStringSafe(Rows(e.RowIndex).Cells(eCols.ClientName)) & "@" & MideVia_ValueToStringSafe(Rows(e.RowIndex).Cells(eCols.ClientDns)) & "(" & MideVia_ValueToStringSafe(Rows(e.RowIndex).Cells(eCols.ClientIpa)) & ")", -30, -80, 800, 200, True)
                Case eCols.CloseButton
                    Dim oRcpSvrCtrl As cRcpSvrCtrl = Rows(e.RowIndex).Cells(eCols.RcpSvrCtl).Value
                    If oRcpSvrCtrl IsNot Nothing Then
                        oRcpSvrCtrl.DisposeReason = "ClientTable.CloseButton clicked"
                        cObjectMgr.DisposeObj(oRcpSvrCtrl)
                    End If
                    ' The row is removed even when no connection was attached, so disconnected red
                    ' rows can be dismissed this way.
                    Rows.Remove(Rows(e.RowIndex))
            End Select
        End If
    End Sub
    Private Sub Me_CellFormatting(sender As Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles Me.CellFormatting
        If e.RowIndex >= 0 Then
            If Not e.Value Is Nothing Then
                Select Case e.ColumnIndex
                    Case eCols.Duration
                        Dim oTimeSpan As TimeSpan = e.Value
                        ' Hours are taken from TotalHours, so they do not wrap at a day. Example:
                        ' 26 h 3 min 4 s gives TotalHours 26.05, floored to 26, so the cell shows
                        ' "26:03:04".
                        e.Value = Math.Floor(oTimeSpan.TotalHours).ToString("00") & ":" & oTimeSpan.Minutes.ToString("00") & ":" & oTimeSpan.Seconds.ToString("00")
                End Select
            End If
        End If
    End Sub
    Private Sub Me_evPaintBackground(graphics As Graphics, clipBounds As Rectangle, gridBounds As Rectangle) Handles MyBase.evPaintBackground
        ' Draws the caption 26 pixels above the bottom of the grid area.
        Dim iH As Integer = gridBounds.Height - 26
        Using oFont As New Font("Arial", 10), oBrush As New SolidBrush(Color.Black)
            graphics.DrawString(MultiLang_Text(53, "Diese Tabelle zeigt detaillierte Informationen zu allen Verbindungen zu BelriTec-Clients") & ": Client Control Connections (CC)", oFont, oBrush, New Point(10, iH))
        End Using
    End Sub

    ''' <summary>
    ''' Duration always counts from the last status change, because AddConnectionStatus resets
    ''' Start.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If frmConfig.chbUpdateTablesCyclically.Checked Then
            For Each oRow As DataGridViewRow In Me.Rows
                Dim dt As Date = oRow.Cells(eCols.Start).Value
                Dim ts As New TimeSpan(Now.Ticks - dt.Ticks)
                oRow.Cells(eCols.Duration).Value = ts
                ' The alarm fires only for a disconnected (red status) row past the fault timeout.
                ' The red Duration cell acts as a latch, so one alarm is written per disconnection
                ' until AddConnectionStatus sets the color back to Window.
                If oRow.Cells(eCols.Duration).Style.BackColor <> Color.Red AndAlso oRow.Cells(eCols.ConnectionStatus).Style.BackColor = Color.Red AndAlso ts > frmMain.TimeSpanFaultTimeout Then
                    oRow.Cells(eCols.Duration).Style.BackColor = Color.Red
                    MideVia_CreateAlarmFile(frmConfig.tbTargetDirForStatusMsgFiles.Text, MideVia_ValueToStringSafe(oRow.Cells(eCols.ConnectionStatus)) & " for more than " & Math.Floor(ts.TotalMinutes) & " minutes from client " & MideVia_ValueToStringSafe(oRow.Cells(eCols.ClientName)) & " to BelriTec-Server " & System.Environment.MachineName)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' An empty status adds no entry and, because it exits early, leaves Start and Duration
    ''' untouched.
    ''' </summary>
    Private Sub AddConnectionStatus(ByVal oRow As DataGridViewRow)
        Dim sStatus As String = MideVia_ValueToStringSafe(oRow.Cells(eCols.ConnectionStatus))
        If Len(sStatus) = 0 Then Exit Sub
        Dim oTsDuration As TimeSpan = oRow.Cells(eCols.Duration).Value
        ' A zero TimeSpan equals Nothing, so a fresh row gets no "after" prefix. Example: a
        ' Duration of 1 h 2 min 3 s gives "after 01:02:03: connected".
        If oTsDuration <> Nothing Then
            sStatus = "after " & Math.Floor(oTsDuration.TotalHours).ToString("00") & ":" & oTsDuration.Minutes.ToString("00") & ":" & oTsDuration.Seconds.ToString("00") & ": " & sStatus
        End If
        Dim oList As List(Of String) = oRow.Cells(eCols.StatusHistorie).Value
        If oList Is Nothing Then
            oList = New List(Of String)
            oRow.Cells(eCols.StatusHistorie).Value = oList
        End If
        oList.Add(Now.ToString & ": " & sStatus)
        If oList.Count > cnstMaxStatusCount Then oList.RemoveAt(0)
        oRow.Cells(eCols.Start).Value = Now
        oRow.Cells(eCols.Duration).Value = New TimeSpan
        oRow.Cells(eCols.Duration).Style.BackColor = SystemColors.Window
    End Sub
    Private Function GetClientInfo(oRow As DataGridViewRow) As String
        GetClientInfo = "'" & MideVia_ValueToStringSafe(oRow.Cells(eCols.ClientName)) & "'@" & MideVia_ValueToStringSafe(oRow.Cells(eCols.ClientDns)) & "(" & MideVia_ValueToStringSafe(oRow.Cells(eCols.ClientIpa)) & ")"
    End Function
End Class
