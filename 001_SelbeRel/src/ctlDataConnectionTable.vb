' Grid that shows each active data connection in its own row, with source, server, client and
' target endpoints. AddDataConnection creates the cDataConnection, stores it in the first column
' and fills the row in eCols order. Later calls (DataConnectionAccepted,
' AnnounceNewDataConnectionParams, AnnounceNetworkError, CheckIncomingDataConnection) find the row
' through GetRowFromDataLinkId by its DCindex cell. They update cells and the colours of the three
' arrow columns: Fwd1 starts lime, Fwd2 and Fwd3 yellow, Fwd2 turns lime on acceptance, and Fwd3
' turns lime or red as target state and errors arrive. A timer refreshes durations and source-side
' counters, and a row is removed when its connection raises evDisposed.
Imports MellaVik.MellaVik
Imports TelveRen

Public Class ctlDataConnectionTable

    ''' <summary>
    ''' Values are used directly as column indices, so their order must match the grid's column
    ''' order and the argument order of Rows.Add in AddDataConnection.
    ''' </summary>
    Private Enum eCols
        DataConnection
        DCindex
        FJindex
        CCindex
        Start
        Duration
        SourceName
        SourceIpa
        SourcePort
        Fwd1
        ServerPortToSource
        BytesSent
        BytesReceived
        QueueSize
        ServerName
        ServerIpa
        ServerNameToClient
        ServerIpaToClient
        ServerPortToClient
        Fwd2
        ClientPortToServer
        ClientIpa
        ClientName
        ClientName2Target
        ClientIpa2Target
        ClientPort2Target
        Fwd3
        TargetPort
        TargetIpa
        TargetName
        TargetOSI4
        CloseButton
    End Enum

    Public Sub Init()

        ' Switched off so that the header BackColor set below is drawn instead of the system
        ' header style.
        Me.EnableHeadersVisualStyles = False
        For Each cCol As DataGridViewColumn In Me.Columns
            Select Case cCol.Index
                ' The three arrow columns get grey headers, and every other column gets the window
                ' colour.
                Case eCols.Fwd1, eCols.Fwd2, eCols.Fwd3
                    cCol.HeaderCell.Style.BackColor = Color.LightGray
                Case Else
                    cCol.HeaderCell.Style.BackColor = SystemColors.Window
            End Select
        Next

        ' One bold font shared by the headers of the four name columns.
        Dim oFont As Font = New Font(Me.DefaultCellStyle.Font.FontFamily, Me.DefaultCellStyle.Font.Size, FontStyle.Bold)
        Me.Columns(eCols.SourceName).HeaderCell.Style.Font = oFont
        Me.Columns(eCols.ServerName).HeaderCell.Style.Font = oFont
        Me.Columns(eCols.ClientName).HeaderCell.Style.Font = oFont
        Me.Columns(eCols.TargetName).HeaderCell.Style.Font = oFont

    End Sub

    ''' <summary>
    ''' True gives readable fixed widths and lets the two name columns toward client and target fill
    ''' the remaining space; False collapses the same twelve detail columns to 5 pixels.
    ''' </summary>
    Public Sub ExpandAllColumns(ByVal b As Boolean)

        If b Then
            Me.Columns(eCols.Start).Width = 108
            Me.Columns(eCols.Duration).Width = 53
            Me.Columns(eCols.SourcePort).Width = 38
            Me.Columns(eCols.ServerNameToClient).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Me.Columns(eCols.ServerIpaToClient).Width = 85
            Me.Columns(eCols.ServerPortToClient).Width = 38
            Me.Columns(eCols.ClientPortToServer).Width = 38
            Me.Columns(eCols.ClientIpa).Width = 85
            Me.Columns(eCols.ClientName2Target).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Me.Columns(eCols.ClientIpa2Target).Width = 85
            Me.Columns(eCols.ClientPort2Target).Width = 38
            Me.Columns(eCols.TargetOSI4).Width = 36
        Else
            ' Fill is turned off first, because a Fill column's width follows the fill layout
            ' rather than the 5 pixels set below.
            Me.Columns(eCols.ServerNameToClient).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            Me.Columns(eCols.ClientName2Target).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            Me.Columns(eCols.Start).Width = 5
            Me.Columns(eCols.Duration).Width = 5
            Me.Columns(eCols.SourcePort).Width = 5
            Me.Columns(eCols.ServerNameToClient).Width = 5
            Me.Columns(eCols.ServerIpaToClient).Width = 5
            Me.Columns(eCols.ServerPortToClient).Width = 5
            Me.Columns(eCols.ClientPortToServer).Width = 5
            Me.Columns(eCols.ClientIpa).Width = 5
            Me.Columns(eCols.ClientName2Target).Width = 5
            Me.Columns(eCols.ClientIpa2Target).Width = 5
            Me.Columns(eCols.ClientPort2Target).Width = 5
            Me.Columns(eCols.TargetOSI4).Width = 5
        End If

    End Sub

    Public Sub ProvideRcp(ByVal loIRcp As List(Of IRcp))

        ' Adds one new cRcpSvrData instance to the caller's list.
        loIRcp.Add(New cRcpSvrData)

    End Sub

    ''' <summary>
    ''' The only return is True, so callers cannot learn of a failure from the result.
    ''' </summary>
    Public Function AddDataConnection(ByVal oForwardJob As cForwardJob, ByVal oTcp As ctlTcpRcp) As Boolean

        Dim oDataConnection As cDataConnection = New cDataConnection(oForwardJob, oTcp)
        ' Subscribed so that the row is removed once the connection is disposed.
        AddHandler oDataConnection.evDisposed, AddressOf DataConnectionDisposedHandler

        ' Arguments follow eCols. Start is Now and Duration is zero. Byte and queue counters start
        ' at 0. The client-to-target fields stay blank until AnnounceNewDataConnectionParams fills
        ' them. TargetName first shows the destination IP address.
        Dim iRow As Integer = Me.Rows.Add(oDataConnection, oDataConnection.Index, oForwardJob.Index, oForwardJob.RcpSvrCtrl.Index, Now(), New TimeSpan(0), _
                                          oDataConnection.SrcNetRemoteHost, oDataConnection.SrcNetRemoteIP, oDataConnection.SrcNetRemotePort, "-->", oDataConnection.SrcNetLocalPort, 0, 0, 0, _
                                          oDataConnection.SrcNetLocalHost, oDataConnection.SrcNetLocalIP, _
                                          oDataConnection.DataConnectionLocalDns, oDataConnection.DataConnectionLocalIpa, oDataConnection.DataConnectionLocalPort, "<" & oDataConnection.DataConnectionStatusSymbol & "-", oDataConnection.DataConnectionRemotePort, oDataConnection.DataConnectionRemoteIpa, oDataConnection.DataConnectionRemoteHost, _
                                          "", "", 0, _
                                     "-->", oForwardJob.Params.DstPort, oForwardJob.Params.DstIpa, oForwardJob.Params.DstIpa, oForwardJob.Params.Layer4Protocol, _
                                     "Close")

        ' The connection keeps its row so that its evDisposed can hand the row back to
        ' DataConnectionDisposedHandler for removal.
        oDataConnection.oRow = Me.Rows(iRow)
        ' Source hop starts lime; the server-to-client and target hops start yellow until later
        ' announcements change them.
        Me.Rows(iRow).Cells(eCols.Fwd1).Style.BackColor = Color.Lime
        Me.Rows(iRow).Cells(eCols.Fwd2).Style.BackColor = Color.Yellow
        Me.Rows(iRow).Cells(eCols.Fwd3).Style.BackColor = Color.Yellow


        Return True

    End Function

    ''' <summary>
    ''' Turns Fwd2 lime and refills the server-to-client and client columns from the connection's
    ''' current endpoints; an unknown id changes nothing.
    ''' </summary>
    Public Sub DataConnectionAccepted(ByVal oDataConnection As cDataConnection)

        Dim oRow As DataGridViewRow = GetRowFromDataLinkId(oDataConnection.Index)
        If oRow Is Nothing Then Exit Sub

        oRow.Cells(eCols.Fwd2).Style.BackColor = Color.Lime
        oRow.Cells(eCols.ServerNameToClient).Value = oDataConnection.DataConnectionLocalDns
        oRow.Cells(eCols.ServerIpaToClient).Value = oDataConnection.DataConnectionLocalIpa
        oRow.Cells(eCols.ServerPortToClient).Value = oDataConnection.DataConnectionLocalPort
        oRow.Cells(eCols.Fwd2).Value = "<-" & oDataConnection.DataConnectionStatusSymbol & "-"
        oRow.Cells(eCols.ClientPortToServer).Value = oDataConnection.DataConnectionRemotePort
        oRow.Cells(eCols.ClientIpa).Value = oDataConnection.DataConnectionRemoteIpa
        oRow.Cells(eCols.ClientName).Value = oDataConnection.DataConnectionRemoteHost


    End Sub

    Public Sub AnnounceNewDataConnectionParams(ByVal oParams As cDataConnectionParams)

        Dim oRow As DataGridViewRow = GetRowFromDataLinkId(oParams.DataLinkId)
        If oRow Is Nothing Then Exit Sub

        ' Len of an empty or Nothing string is 0, which converts to False, so blank fields leave
        ' the current cell value as it is.
        If Len(oParams.TargetIpa) Then
            oRow.Cells(eCols.TargetIpa).Value = oParams.TargetIpa
        End If

        If Len(oParams.TargetDns) Then
            oRow.Cells(eCols.TargetName).Value = oParams.TargetDns
        End If

        If Len(oParams.ClientIpa2Target) Then
            oRow.Cells(eCols.ClientIpa2Target).Value = oParams.ClientIpa2Target
        End If

        If Len(oParams.ClientDns2Target) Then
            oRow.Cells(eCols.ClientName2Target).Value = oParams.ClientDns2Target
        End If

        If Len(oParams.ClientPort2Target) Then
            oRow.Cells(eCols.ClientPort2Target).Value = oParams.ClientPort2Target
        End If

        ' Fwd3 changes: lime becomes red when the target is reported disconnected, yellow or red
        ' becomes lime when it is connected, and yellow stays yellow while it is not connected.
        If oRow.Cells(eCols.Fwd3).Style.BackColor = Color.Lime Then
            If Not oParams.TargetConnected Then oRow.Cells(eCols.Fwd3).Style.BackColor = Color.Red
        Else
            If oParams.TargetConnected Then oRow.Cells(eCols.Fwd3).Style.BackColor = Color.Lime
        End If

    End Sub

    ''' <summary>
    ''' Marks the target hop red even before checking for a connection object, then passes the error
    ''' to the row's cDataConnection.
    ''' </summary>
    Public Sub AnnounceNetworkError(ByVal oParams As cDataConnectionParams, ByVal oNetworkError As cNetworkError)

        Dim oRow As DataGridViewRow = GetRowFromDataLinkId(oParams.DataLinkId)
        If oRow Is Nothing Then Exit Sub

        oRow.Cells(eCols.Fwd3).Style.BackColor = Color.Red
        ' Column 0 holds the cDataConnection object itself, so the cell value converts back to it.
        Dim oDataConnection As cDataConnection = oRow.Cells(eCols.DataConnection).Value
        If oDataConnection Is Nothing Then Exit Sub

        oDataConnection.AnnounceNetworkError(oNetworkError)


    End Sub

    Private Sub DataConnectionDisposedHandler(ByVal oDataConnection As cDataConnection, ByVal oRow As DataGridViewRow)

        RemoveHandler oDataConnection.evDisposed, AddressOf DataConnectionDisposedHandler
        Remove(oRow)

    End Sub

    ''' <summary>
    ''' Each failed lookup or check logs an error and returns False; otherwise the row's connection
    ''' decides whether the incoming client data connection is accepted.
    ''' </summary>
    Public Function CheckIncomingDataConnection(ByVal oRcpSvrData As cRcpSvrData, ByVal i64DataLinkId As Long) As Boolean

        ' get row from data link id
        Dim oRow As DataGridViewRow = GetRowFromDataLinkId(i64DataLinkId)
        If oRow Is Nothing Then
            MideVia_Msg(Me, MSGLEVEL.Err, "DataConnectionTable.CheckIncomingDataConnection", "DataLinkId " & i64DataLinkId & " not found")
            Return False
        End If

        ' get data connection
        Dim oDataConnection As cDataConnection = oRow.Cells(eCols.DataConnection).Value
        If oDataConnection Is Nothing Then
            MideVia_Msg(Me, MSGLEVEL.Err, "DataConnectionTable.CheckIncomingDataConnection", "DataConnection of DataLinkId " & i64DataLinkId & " is nothing")
            Return False
        End If

        ' check data link index
        If oDataConnection.Index <> i64DataLinkId Then
            MideVia_Msg(Me, MSGLEVEL.Err, "DataConnectionTable.CheckIncomingDataConnection", "DataConnection index " & oDataConnection.Index & " differs from DataLinkId " & i64DataLinkId)
            Return False
        End If

        Return oDataConnection.AcceptDataConnectionFromClient(oRcpSvrData)

    End Function

    Public Overloads Sub Remove(ByVal oRow As DataGridViewRow)

        ' Any exception from Rows.Remove, for example for a row no longer in the grid, is ignored.
        Try
            Rows.Remove(oRow)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub Me_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Me.CellClick

        ' Clicks on the column header arrive with RowIndex -1.
        If e.RowIndex < 0 Then Exit Sub

        ' get data connection in clicked row
        Dim oDataConnection As cDataConnection = Rows(e.RowIndex).Cells(eCols.DataConnection).Value
        If oDataConnection Is Nothing Then Exit Sub
        ' Any click on a data row selects its forward job, and this happens before a close, so
        ' even the row being closed gets selected first.
        oDataConnection.SelectForwardJob()


        ' if close button has been clicked, then close the data connection...
        If e.ColumnIndex = eCols.CloseButton Then oDataConnection.Disconnect("User has clicked on button 'Close' for this connection")

    End Sub


    Private Sub Me_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles Me.CellFormatting

        If e.RowIndex < 0 Then Exit Sub
        If e.Value Is Nothing Then Exit Sub

        If e.ColumnIndex = eCols.Duration Then
            Dim oTimeSpan As TimeSpan = e.Value
            ' Only hours, minutes and seconds are shown, hours not wrapping at 24. For example,
            ' 3725 seconds shows as 01:02:05.
            e.Value = Math.Floor(oTimeSpan.TotalHours).ToString("00") & ":" & oTimeSpan.Minutes.ToString("00") & ":" & oTimeSpan.Seconds.ToString("00")
        End If


    End Sub

    ''' <summary>
    ''' Draws a caption into the grid background, 10 pixels from the left and 26 pixels above the
    ''' bottom of the grid bounds.
    ''' </summary>
    Private Sub Me_evPaintBackground(graphics As Graphics, clipBounds As Rectangle, gridBounds As Rectangle) Handles Me.evPaintBackground

        Dim y As Integer = gridBounds.Height - 26
        Using fnt As New Font("Arial", 10), Sbrush As SolidBrush = New SolidBrush(Color.Black)
            graphics.DrawString(MultiLang_Text(55, "Diese Tabelle zeigt detaillierte Informationen zu allen aktuellen Datenverbindungen") & ": Data Connections (DC)", fnt, Sbrush, New Point(10, y))
        End Using

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' Rows are refreshed only while cyclic table updates are enabled in frmConfig.
        If Not frmConfig.chbUpdateTablesCyclically.Checked Then Exit Sub

        For Each oRow As DataGridViewRow In Me.Rows

            Dim dtStart As DateTime = oRow.Cells(eCols.Start).Value
            ' Elapsed time since the Start cell set in AddDataConnection, stored as a TimeSpan
            ' that Me_CellFormatting turns into text.
            Dim ts As New TimeSpan(Now.Ticks - dtStart.Ticks)
            oRow.Cells(eCols.Duration).Value = ts

            ' Only source- and server-side columns are refreshed here; client and target columns
            ' change only through the announce methods. Each row is expected to hold a
            ' cDataConnection in column 0.
            Dim oDataConnection As cDataConnection = oRow.Cells(eCols.DataConnection).Value
            oRow.Cells(eCols.SourceName).Value = oDataConnection.SrcNetRemoteHost
            oRow.Cells(eCols.SourceIpa).Value = oDataConnection.SrcNetRemoteIP
            oRow.Cells(eCols.SourcePort).Value = oDataConnection.SrcNetRemotePort
            oRow.Cells(eCols.ServerPortToSource).Value = oDataConnection.SrcNetLocalPort
            oRow.Cells(eCols.BytesSent).Value = oDataConnection.SrcNetBytesSent
            oRow.Cells(eCols.BytesReceived).Value = oDataConnection.SrcNetBytesReceived
            oRow.Cells(eCols.QueueSize).Value = oDataConnection.QueueSize
            oRow.Cells(eCols.ServerName).Value = oDataConnection.SrcNetLocalHost
            oRow.Cells(eCols.ServerIpa).Value = oDataConnection.SrcNetLocalIP

        Next

    End Sub

    Private Function GetRowFromDataLinkId(ByVal iDataLinkId As Long) As DataGridViewRow

        ' An id of 0 returns Nothing without logging, and callers treat that as not found.
        If iDataLinkId = 0 Then Return Nothing

        Dim oRow As DataGridViewRow = Nothing
        Dim iCnt As Integer = 0
        For Each oRow0 As DataGridViewRow In Me.Rows
            ' Parses each DCindex cell to Int64 and keeps the last match; for example, two rows
            ' with id 7 give iCnt 2, return the lower row and log an error.
            If MideVia_String2Int64(MideVia_ValueToStringSafe(oRow0.Cells(eCols.DCindex))) = iDataLinkId Then iCnt += 1 : oRow = oRow0
        Next

        If oRow Is Nothing Then
            MideVia_Msg(Me, MSGLEVEL.Err, "DataConnectionTable.GetRowFromDataLinkId(" & iDataLinkId & ")", "DataLinkId not found")
        ElseIf iCnt > 1 Then
            MideVia_Msg(Me, MSGLEVEL.Err, "DataConnectionTable.GetRowFromDataLinkId(" & iDataLinkId & ")", "Found " & iCnt & " entries for this DataLinkId")
        End If

        Return oRow

    End Function

End Class
