' Lists forwarding jobs, one grid row each, with arrow columns showing the path from server port
' over the client to the destination. AddForwardJob builds the cForwardJob, fills its row and
' hands the row reference back to the job. AnnounceConnection and AnnounceErrors count on that
' row, and the Reset button zeroes the counters again. Clicks route back into the job, to select
' its client, show its network errors or reset them.
Imports MellaVik

Public Class ctlForwardJobTable : Inherits MellaVik.cAccDataGridView

    ''' <summary>
    ''' Column indexes; the order must match the designer columns and the Rows.Add argument order in
    ''' AddForwardJob.
    ''' </summary>
    Private Enum eCols As Integer
        ForwardJob = 0
        FJindex
        CCindex
        Fwd1
        ServerPort
        ServerIpa
        ServerName
        Fwd2
        ClientName
        ClientIpa
        Fwd3
        DstIpa
        DstPort
        DstOSI4
        Connections
        Errors
        ResetButton
    End Enum
    Sub New()
        InitializeComponent()
    End Sub

    Sub Init()
        ' Without this, WinForms draws headers with the system visual style and ignores the header
        ' BackColor set below.
        Me.EnableHeadersVisualStyles = False
        For Each oCol As DataGridViewColumn In Me.Columns
            Select Case oCol.Index
                Case eCols.Fwd1, eCols.Fwd2, eCols.Fwd3
                    oCol.HeaderCell.Style.BackColor = Color.LightGray
                Case Else
                    oCol.HeaderCell.Style.BackColor = SystemColors.Window
            End Select
        Next
        With DefaultCellStyle.Font
            Dim oFont As New Font(.FontFamily, .Size, FontStyle.Bold)
            Me.Columns(eCols.ServerName).HeaderCell.Style.Font = oFont
            Me.Columns(eCols.ClientName).HeaderCell.Style.Font = oFont
        End With
    End Sub

    Function AddForwardJob(ByVal oRcpSvrCtrl As cRcpSvrCtrl, ByVal sServerIpa As String, ByVal oForwardJobParams As cForwardJobParams, ByVal oTcpRcpListen As TelveRen.ctlTcpRcp) As cForwardJob
        Dim oForwardJob As New cForwardJob(oRcpSvrCtrl, sServerIpa, oForwardJobParams, oTcpRcpListen)
        Dim iRow As Integer = Rows.Add(oForwardJob,
                                       oForwardJob.Index,                               'FJindex = 1
                                       oForwardJob.RcpSvrCtrl.Index,                    'CCindex = 2
                                       "-->",                                           'Fwd1 = 3
                                       oForwardJob.Params.ServerPort,                   'ServerPort = 4
                                       oForwardJob.TcpRcpListen.LocalIP,                'ServerIpa = 5
                                       Environment.MachineName,                         'ServerName = 6
                                       "<" & oForwardJob.RcpSvrCtrl.TcpStatusSymbol & "-", 'Fwd2 = 7 : <+-/\->
                                       oForwardJob.RcpSvrCtrl.RemoteDnsName,            'ClientName = 8
                                       oForwardJob.RcpSvrCtrl.RemoteLocalIp,            'ClientIpa = 9
                                       "-->",                                           'Fwd3 = 10
                                       oForwardJob.Params.DstIpa,                       'DstIpa = 11
                                       oForwardJob.Params.DstPort,                      'DstPort = 12
                                       oForwardJob.Params.Layer4Protocol,               'DstOSI4 = 13
                                       0,                                               'Connections = 14
                                       0,                                               'Errors = 15
                                       "Reset")                                         'ResetButton = 16
        ' The job keeps its own row so callers can pass it to AnnounceConnection, AnnounceErrors,
        ' SelectRow or Remove.
        oForwardJob.oRow = Rows(iRow)
        Rows(iRow).Cells(eCols.Fwd1).Style.BackColor = Color.LightGray
        Rows(iRow).Cells(eCols.Fwd2).Style.BackColor = Color.LightGray
        Rows(iRow).Cells(eCols.Fwd3).Style.BackColor = Color.LightGray
        Return oForwardJob
    End Function
    ''' <summary>
    ''' Returns the first job whose ServerPort matches, or Nothing when no row matches.
    ''' </summary>
    Function GetForwardJobByTcpPort(ByVal iTcpPort As Integer) As cForwardJob
        For Each oRow As DataGridViewRow In Me.Rows
            Dim o As cForwardJob = oRow.Cells(eCols.ForwardJob).Value
            If o.Params.ServerPort = iTcpPort Then Return o
        Next
        Return Nothing
    End Function
    Sub AnnounceConnection(ByVal oRow As DataGridViewRow)
        ' The cell is read back as text and parsed to Int64 before adding one. Example: "4"
        ' becomes 5.
        oRow.Cells(eCols.Connections).Value = MideVia_String2Int64(MideVia_ValueToStringSafe(oRow.Cells(eCols.Connections))) + 1
    End Sub
    Sub AnnounceErrors(ByVal oRow As DataGridViewRow)
        oRow.Cells(eCols.Errors).Value = MideVia_String2Int64(MideVia_ValueToStringSafe(oRow.Cells(eCols.Errors))) + 1
        ' Red stays until the Reset button on this row sets it back to Window.
        oRow.Cells(eCols.Errors).Style.BackColor = Color.Red
    End Sub
    ''' <summary>
    ''' The row must be in this grid; its Index positions the scroll.
    ''' </summary>
    Sub SelectRow(ByVal oRowToSelect As DataGridViewRow)
        For Each oRow As DataGridViewRow In Me.Rows
            oRow.Selected = (oRow Is oRowToSelect)
        Next
        FirstDisplayedScrollingRowIndex = oRowToSelect.Index
    End Sub
    ''' <summary>
    ''' Exceptions, such as for a row already removed, are swallowed.
    ''' </summary>
    Sub Remove(ByVal oRow As DataGridViewRow)
        Try
            Rows.Remove(oRow)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Me_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellClick
        If e.RowIndex >= 0 Then
            Dim oForwardJob As cForwardJob = Rows(e.RowIndex).Cells(eCols.ForwardJob).Value
            ' Any click on a job row first selects the job's client, before the column-specific
            ' action runs.
            If oForwardJob IsNot Nothing Then oForwardJob.SelectClient()
            Select Case e.ColumnIndex
                Case eCols.Errors
                    If oForwardJob Is Nothing Then Exit Sub
                    oForwardJob.DisplayNetworkErrors()
                Case eCols.ResetButton
                    ' The counters in the cells and the job's own error record are reset together,
                    ' so later announcements count from zero.
                    Rows(e.RowIndex).Cells(eCols.Connections).Value = 0
                    Rows(e.RowIndex).Cells(eCols.Errors).Value = 0
                    Rows(e.RowIndex).Cells(eCols.Errors).Style.BackColor = SystemColors.Window
                    If oForwardJob IsNot Nothing Then
                        oForwardJob.ResetNetworkErrors()
                    End If
            End Select
        End If
    End Sub
    Private Sub Me_evPaintBackground(graphics As Graphics, clipBounds As Rectangle, gridBounds As Rectangle) Handles MyBase.evPaintBackground
        Dim iH As Integer = gridBounds.Height - 26
        Using oFont As New Font("Arial", 10), oBrush As New SolidBrush(Color.Black)
            graphics.DrawString(MultiLang_Text(54, "Diese Tabelle zeigt detaillierte Informationen zu allen Weiterleitungs-Aufträgen") & ": Forward Jobs (FJ)", oFont, oBrush, New Point(10, iH))
        End Using
    End Sub

End Class
