' Maintains a grid with one row per data connection, where the first cell holds the
' cDataConnection object itself and the other cells mirror its endpoints, link id, counters and a
' Close button. AddDataConnection creates the object, adds its row and links the row back into it.
' The announcement handlers later patch that row, which they get either directly or by looking up
' the link id stored in the ServerDC column. A timer refreshes the duration and counters and drops
' rows whose object is disposed, while cell formatting renders the duration and a click in the
' Close column disconnects.
Imports TelveRen
Imports MellaVik.MellaVik

Public Class frmDataConnectionTable
    Inherits MellaVik.MideViaForm

    ''' <summary>
    ''' Column positions. Cells are addressed by these numbers, so they must match the column order
    ''' of the grid and the order of the values passed to Rows.Add.
    ''' </summary>
    Private Enum eCols
        DataConnection = 0
        DCindex = 1
        Start = 2
        Duration = 3

        SourceName = 4
        SourceIpa = 5
        Fwd1 = 6
        ServerPort = 7
        ServerIpa = 8
        ServerName = 9
        ServerDC = 10
        Fwd2 = 11

        ClientName2Target = 12
        ClientTCP2Target = 13
        ClientIpa2Target = 14
        ClientPort2Target = 15
        Fwd3 = 16
        TargetPort = 17
        TargetIpa = 18
        TargetName = 19
        TargetIndex = 20

        QueueSend = 21
        BytesSent = 22
        BytesReceived = 23

        CloseButton = 24
    End Enum

#Region "Methods"
    Public Function AddDataConnection(ByVal oDataConnectionParams As cDataConnectionParams, ByVal oDataLogger As frmDataLogger) As cDataConnection

        Dim oCon As New cDataConnection(oDataConnectionParams, oDataLogger)
        With Me.dgv
            Dim iRowIndex As Integer
            ' Values follow eCols order. Cell 0 holds the connection object, Start gets the
            ' current time, Duration starts at zero, the three counters start at 0 and the last
            ' cell gets the button text.
            iRowIndex = .Rows.Add( _
                    oCon, oCon.index, Now, New TimeSpan(0),
                    oCon.Params.SourceDns, oCon.Params.SourceIpa, "-->", oCon.Params.ForwardJobParams.ServerPort, oCon.Params.ServerIpa, oCon.Params.ServerName, oDataConnectionParams.DataLinkId,
                    oCon.ClientServerConnectionToken, System.Environment.MachineName, oCon.TcpIndex, oCon.DstNetLocalIpa, oCon.DstNetLocalPort, "-->", oCon.Params.ForwardJobParams.DstPort, oCon.Params.ForwardJobParams.DstIpa, oCon.TargetDnsName, oCon.TargetSocketIndex,
                    0, 0, 0, "Close")

            'configure row
            oCon.oRow = .Rows(iRowIndex)
            ' Arrow cells encode forwarding state. The two source/server arrows start lime, and
            ' the target arrow starts yellow until a client announcement reports the target state.
            .Rows(iRowIndex).Cells(eCols.Fwd1).Style.BackColor = Color.Lime
            .Rows(iRowIndex).Cells(eCols.Fwd2).Style.BackColor = Color.Lime
            .Rows(iRowIndex).Cells(eCols.Fwd3).Style.BackColor = Color.Yellow
        End With

        Return oCon
    End Function
    ''' <summary>
    ''' Overwrites source IPA and DNS both in the grid and in the row's connection params, so later
    ''' reads of either agree. If no row matches, nothing is changed apart from the lookup's error
    ''' message.
    ''' </summary>
    Public Sub ServerHasAnnouncedNewNetInfos(ByVal oDataConnectionParams As cDataConnectionParams)

        Dim oRow As DataGridViewRow
        oRow = GetRowFromDataLinkId(oDataConnectionParams.DataLinkId)
        If (oRow IsNot Nothing) Then
            oRow.Cells(eCols.SourceIpa).Value = oDataConnectionParams.SourceIpa
            oRow.Cells(eCols.SourceName).Value = oDataConnectionParams.SourceDns
            Dim oCon As cDataConnection
            oCon = oRow.Cells(eCols.DataConnection).Value
            If (oCon IsNot Nothing) Then
                oCon.Params.SourceIpa = oDataConnectionParams.SourceIpa
                oCon.Params.SourceDns = oDataConnectionParams.SourceDns
            End If
        End If

    End Sub

    Public Sub ClientHasAnnouncedNewNetInfos(ByVal oRow As DataGridViewRow, ByVal oDataConnectionParams As cDataConnectionParams)
        ' A lime arrow turns red when the target is not connected. Any other color turns lime once
        ' it is connected. For example, yellow plus connected gives lime, and yellow plus not
        ' connected stays yellow.
        If (oRow.Cells(eCols.Fwd3).Style.BackColor = Color.Lime) Then
            If (Not oDataConnectionParams.TargetConnected) Then oRow.Cells(eCols.Fwd3).Style.BackColor = Color.Red
        Else
            If (oDataConnectionParams.TargetConnected) Then oRow.Cells(eCols.Fwd3).Style.BackColor = Color.Lime
        End If

        ' Len returns 0 for both empty and Nothing, so fields missing from an announcement keep
        ' their previous cell contents instead of being blanked.
        If (Len(oDataConnectionParams.ClientIpa2Target) <> 0) Then oRow.Cells(eCols.ClientIpa2Target).Value = oDataConnectionParams.ClientIpa2Target
        If (Len(oDataConnectionParams.ClientPort2Target) <> 0) Then oRow.Cells(eCols.ClientPort2Target).Value = oDataConnectionParams.ClientPort2Target

        If (Len(oDataConnectionParams.TargetDns) <> 0) Then oRow.Cells(eCols.TargetName).Value = oDataConnectionParams.TargetDns
        If (Len(oDataConnectionParams.TargetIpa) <> 0) Then oRow.Cells(eCols.TargetIpa).Value = oDataConnectionParams.TargetIpa
        If (Len(oDataConnectionParams.TargetPort) <> 0) Then oRow.Cells(eCols.TargetPort).Value = oDataConnectionParams.TargetPort
        Dim oCon As cDataConnection
        oCon = oRow.Cells(eCols.DataConnection).Value
        ' The target index is read from the connection object, not from the announcement.
        If (oCon IsNot Nothing) Then oRow.Cells(eCols.TargetIndex).Value = oCon.TargetSocketIndex
    End Sub

    ''' <summary>
    ''' Any destination error marks the target arrow red. A later announcement with TargetConnected
    ''' set turns it lime again.
    ''' </summary>
    Public Sub ClientHasAnnouncedDstNetworkError(ByVal oRow As DataGridViewRow, ByVal oNetworkError As cNetworkError)
        oRow.Cells(eCols.Fwd3).Style.BackColor = Color.Red
    End Sub

    Public Sub Remove(ByVal oRow As DataGridViewRow)
        ' Errors from removing the row are swallowed, so callers need not check whether the row is
        ' still in the grid.
        Try
            Me.dgv.Rows.Remove(oRow)
        Catch ex As System.Exception
            ' no problem
        End Try
    End Sub
    Public Overloads Sub Clear()
        ' Disposes the connection held in each row first. The rows are cleared only after the
        ' loop, because removing them while enumerating would disturb the For Each.
        For Each oRow As DataGridViewRow In Me.dgv.Rows
            Dim oCon As cDataConnection = oRow.Cells(eCols.DataConnection).Value
            MellaVik.cObjectMgr.DisposeObj(Of cDataConnection)(oCon)
        Next
        Me.dgv.Rows.Clear()
    End Sub

    Private Sub frmDataConnectionTable_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TargetIndex.HeaderText = "UDP"

        With Me.dgv
            ' Without this, visual styles override the header back colors set below. Arrow column
            ' headers get light gray and all others the window color.
            .EnableHeadersVisualStyles = False
            Dim oCol As DataGridViewColumn
            For Each oCol In .Columns
                Select Case oCol.Index
                    Case eCols.Fwd1, eCols.Fwd2, eCols.Fwd3
                        oCol.HeaderCell.Style.BackColor = Color.LightGray
                    Case Else
                        oCol.HeaderCell.Style.BackColor = SystemColors.Window
                End Select
            Next

            Dim oStyleBigBold As System.Drawing.Font
            ' Uses the same family and size as the cell font; it differs only in being bold.
            oStyleBigBold = New System.Drawing.Font(.DefaultCellStyle.Font.FontFamily, .DefaultCellStyle.Font.Size, FontStyle.Bold)
            .Columns(eCols.SourceName).HeaderCell.Style.Font = oStyleBigBold
            .Columns(eCols.ServerName).HeaderCell.Style.Font = oStyleBigBold
            .Columns(eCols.ClientName2Target).HeaderCell.Style.Font = oStyleBigBold
            .Columns(eCols.TargetName).HeaderCell.Style.Font = oStyleBigBold
        End With
    End Sub

    Private Sub frmDataConnectionTable_evLanguage() Handles Me.evLanguage
        ' Repaints the grid so text produced through MultiLang_Text, such as the background
        ' caption, is drawn again after a language change.
        Me.dgv.Invalidate()
    End Sub

    Private Sub cbDcColumnsCollapse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbDcColumnsCollapse.Click
        With Me.dgv
            ' Columns are narrowed to 5 pixels rather than hidden. The expand handler restores
            ' fixed widths of 108, 53 and 38.
            .Columns(eCols.Start).Width = 5
            .Columns(eCols.Duration).Width = 5
            .Columns(eCols.ClientTCP2Target).Width = 5
            .Columns(eCols.ClientPort2Target).Width = 5
            .Columns(eCols.TargetIndex).Width = 5
            .Columns(eCols.QueueSend).Width = 5
        End With
    End Sub

    Private Sub cbDcColumnsExpand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbDcColumnsExpand.Click
        With Me.dgv
            .Columns(eCols.Start).Width = 108
            .Columns(eCols.Duration).Width = 53
            .Columns(eCols.ClientTCP2Target).Width = 38
            .Columns(eCols.ClientPort2Target).Width = 38
            .Columns(eCols.TargetIndex).Width = 38
            .Columns(eCols.QueueSend).Width = 38
        End With
    End Sub
    Private Sub dgv_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellClick
        ' Header cells report row index -1, so clicks on them are ignored.
        If (e.RowIndex >= 0) Then
            Select Case e.ColumnIndex
                Case eCols.CloseButton     'User has clicked on a Button used as a Tcp connection Close command
                    Dim oDataConnection As cDataConnection
                    oDataConnection = Me.dgv.Rows(e.RowIndex).Cells(eCols.DataConnection).Value
                    oDataConnection.Disconnect("User has clicked on button 'Close' for this connection")
            End Select
        End If
    End Sub
    Private Sub dgv_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles dgv.CellFormatting
        If (e.RowIndex >= 0) Then
            If (e.Value Is Nothing) Then Exit Sub
            ' Only the Duration cell is reformatted. Hours are total hours and do not wrap at 24:
            ' 1 day 2 h 3 min 4 s shows as "26:03:04".
            If (e.ColumnIndex <> eCols.Duration) Then Exit Sub
            Dim oTimeSpan As TimeSpan
            oTimeSpan = e.Value
            ' Floor of TotalHours gives whole hours. The "00" format pads to at least two digits
            ' but allows more, so 100 hours shows as "100:00:00".
            e.Value = Math.Floor(oTimeSpan.TotalHours).ToString("00") & ":" & oTimeSpan.Minutes.ToString("00") & ":" & oTimeSpan.Seconds.ToString("00")
        End If
    End Sub
    Private Sub dgv_evPaintBackground(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal gridBounds As System.Drawing.Rectangle) Handles dgv.evPaintBackground
        Dim iBottom As Integer
        ' The caption sits 26 pixels above the bottom of the grid area, below the rows.
        iBottom = gridBounds.Height - 26

        Using oFont As New System.Drawing.Font("Arial", 10), oBrush As New System.Drawing.SolidBrush(Color.Black)
            graphics.DrawString(MultiLang_Text(55, "Diese Tabelle zeigt detaillierte Informationen zu allen aktuellen Datenverbindungen") & ": Data Connections (DC)", oFont, oBrush, New Point(10, iBottom))
        End Using
    End Sub


    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Refreshes only while the configuration checkbox is checked.
        If (frmConfig.chbUpdateTablesCyclically.Checked) Then
            Dim oRow As DataGridViewRow
            ' Iterates backwards so RemoveAt(i) cannot shift rows not yet visited. With rows 0 to
            ' 3, removing row 2 leaves rows 0 and 1 at their positions.
            For i As Integer = Me.dgv.Rows.Count - 1 To 0 Step -1
                oRow = Me.dgv.Rows(i)
                Dim oCon As cDataConnection
                oCon = oRow.Cells(eCols.DataConnection).Value
                If (oCon.IsDisposed) Then
                    Me.dgv.Rows.RemoveAt(i)
                Else
                    'Zeit seit Build
                    Dim oDate As Date
                    oDate = oRow.Cells(eCols.Start).Value
                    Dim oDuration As TimeSpan
                    ' Elapsed time since the Start value stored by AddDataConnection.
                    oDuration = New TimeSpan(Now.Ticks - oDate.Ticks)

                    oRow.Cells(eCols.Duration).Value = oDuration
                    oRow.Cells(eCols.Fwd2).Value = oCon.ClientServerConnectionToken
                    oRow.Cells(eCols.QueueSend).Value = oCon.LocalQueueSizeSend
                    oRow.Cells(eCols.BytesSent).Value = oCon.BytesSent
                    oRow.Cells(eCols.BytesReceived).Value = oCon.BytesReceived
                End If
            Next
        End If
    End Sub

    Private Function GetRowFromDataLinkId(ByVal iDataLinkId As Int64) As DataGridViewRow
        ' Id 0 returns Nothing at once, without an error message.
        If (iDataLinkId = 0) Then Return Nothing
        Dim oRowFound As DataGridViewRow
        oRowFound = Nothing
        Dim iFound As Integer
        iFound = 0
        For Each oRow As DataGridViewRow In Me.dgv.Rows
            ' Every row is scanned and the ServerDC cell text is parsed as Int64. The last match
            ' is returned, with an error message when none or several match. For example, two rows
            ' with id 7 return the second and report "Found 2 entries".
            If (MideVia_String2Int64(MideVia_ValueToStringSafe(oRow.Cells(eCols.ServerDC))) = iDataLinkId) Then
                iFound += 1
                oRowFound = oRow
            End If
        Next
        If (oRowFound Is Nothing) Then
            MideVia_Msg(Me, MSGLEVEL.mlErr, "DataConnectionTable.GetRowFromDataLinkId(" & iDataLinkId & ")", "DataLinkId not found", "", Nothing, "", "", MSG_ACCEPTSTAT.masDefault, True, True)
        ElseIf iFound > 1 Then
            MideVia_Msg(Me, MSGLEVEL.mlErr, "DataConnectionTable.GetRowFromDataLinkId(" & iDataLinkId & ")", "Found " & iFound & " entries for this DataLinkId", "", Nothing, "", "", MSG_ACCEPTSTAT.masDefault, True, True)
        End If
        Return oRowFound
    End Function

#End Region
End Class
