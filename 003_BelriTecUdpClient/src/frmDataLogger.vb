Imports MellaVik
Imports System.Windows.Forms
Imports System.Text
Imports System.IO

Public Class frmDataLogger
    Inherits MideViaForm

    Private Enum eDataLoggerCols                                ' Indexes of Columns in DataLogger dgv
        DLC_Time = 0
        DLC_Connection = 1
        DLC_SourceIpa = 2
        DLC_ByteCnt = 3
        DLC_Direction = 4
        DLC_HexDump = 5
        DLC_TextDump = 6
        DLC_RawData = 7
    End Enum


    Private Const tokenLogEncoding = "log_encoding"


    Private ReadOnly m_oRow As DataGridViewRow
    Private m_iMaxDumpLen As Integer = 256

    '''--------------------------------------------------------------------------------=
    ''' <summary>
    ''' Constructor of Form used for datalogging
    ''' </summary>
    ''' <param name="oRow">the selected Row of the dgvCfgFwdTable in the mainform to
    ''' which this datalogger belongs</param>
    Public Sub New(oRow As DataGridViewRow)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        m_oRow = oRow
        dgv.Rows.Clear()                                        ' Datalogger initializes
    End Sub
    '''--------------------------------------------------------------------------------=

    ''' <summary>
    ''' updates the header of this dialog box according to parameters in the current
    ''' ForwarJobDefinition. The new header is always updated with a call to the 
    ''' parent datalogger's ForwardJob's definition.
    ''' </summary>
    ''' <param name="oForwardJobParams">the forwardJob's parameters</param>
    Public Sub UpdateHeader(oForwardJobParams As cForwardJobParams)
        Me.Text = "DataLogger for ForwardJob[" & m_oRow.Index + 1 & "]    " &
                    frmMain.tbServerHostNameOrIpa.Text & ":" & oForwardJobParams.ServerPort &
                " --> " & oForwardJobParams.DstIpa & ":" & oForwardJobParams.DstPort
    End Sub
    '''====================================================================================================================================

    ''' <summary>
    ''' add acknowledge data row to the dgv
    ''' </summary>
    ''' <param name="oDataConnection">the data connection requesting the acknowledge </param>
    Public Sub DataConnectionEstablished(oDataConnection As cDataConnection)
        If Me.Visible AndAlso chbLogging.Checked Then
            dgv.Rows.Add(Now.ToString("HH:mm:ss.FFF"), oDataConnection.index, oDataConnection.Params.SourceIpa, "", "<--", "", "--- connection accepted ---", New Byte() {})
        End If
    End Sub


    Public Sub AesDecoderStatusChanged(sender As cDataConnection, iTcpIdx As Integer, iAesPacketsDecoded As Integer, iAesBytesDecoded As Integer, iAesBytesWaiting As Integer, iAesNextPacketLength As Integer)
        If chbAes.Checked Then
            dgv.Rows.Add(Now.ToString("HH:mm:ss.FFF"), sender.index, sender.Params.SourceIpa, iAesBytesDecoded, "<--", iAesPacketsDecoded & " AES packets decoded @TCP[" & iTcpIdx & "]", If(iAesBytesWaiting = 0, "", iAesBytesWaiting & " encrypted bytes are waiting until next AES packet with " & iAesNextPacketLength & " bytes is complete"), New Byte() {})
        End If
    End Sub

    ''' <summary>
    ''' add data received row to the dgv
    ''' </summary>
    ''' <param name="sender">the data connection that has received the aby</param>
    ''' <param name="aby">the data in form of a byte array</param>
    Public Sub DataReceivedFromServer(sender As cDataConnection, aby() As Byte)
        StoreDataIntoFile(aby, tbFileNameRcv)
        LogData(sender, aby, "<--")
    End Sub


    ''' <summary>
    ''' add data sent row to the dgv
    ''' </summary>
    ''' <param name="sender">the data connection that has sent the aby</param>
    ''' <param name="aby">the data in form of a byte array</param>
    Public Sub DataSentToServer(sender As cDataConnection, aby() As Byte)
        StoreDataIntoFile(aby, tbFileNameSnd)
        LogData(sender, aby, "-->")
    End Sub


    ''' <summary>
    ''' add error info row to the dgv
    ''' </summary>
    ''' <param name="sender">the data connection whose error shall be logged</param>
    ''' <param name="sModule">the origin module of the error</param>
    ''' <param name="sMsg">the error message</param>
    Public Sub DataConnectionError(sender As cDataConnection, ByRef sModule As String, ByRef sMsg As String)
        dgv.Rows.Add(Now.ToString("HH:mm:ss.FFF"), sender.index, sender.Params.SourceIpa, "", "", "Error message from module " & sModule, sMsg, New Byte() {})
    End Sub

    ''' <summary>
    ''' add disposal info row to the dgv
    ''' </summary>
    ''' <param name="sender"></param>
    Public Sub DataConnectionDisposed(sender As cDataConnection)
        If Me.Visible AndAlso chbLogging.Checked Then
            dgv.Rows.Add(Now.ToString("HH:mm:ss.FFF"), sender.index, sender.Params.SourceIpa, "", "-#-", "", "--- connection closed " & sender.ClosedInfo & " ---", New Byte() {})
        End If
    End Sub

    ''' <summary>
    ''' intialize local audit encoding 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmDataLogger_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sEncodingName As String = MellaVik.MideVia_CmdLineArgs.GetValue(tokenLogEncoding, "")
        If Len(sEncodingName) = 0 AndAlso frmConfig.Cfg IsNot Nothing Then sEncodingName = frmConfig.Cfg.GetValue(tokenLogEncoding, "")

        If Len(sEncodingName) Then
            encselLog.SelectEncodingByName(sEncodingName)
        End If
    End Sub

    Private Sub encselLog_evEncodingChanged(sender As Object, ByRef sEncoding As String) Handles encselLog.evEncodingChanged
        If frmConfig.Cfg IsNot Nothing Then frmConfig.Cfg.ChangeParam(tokenLogEncoding, sEncoding, False)
    End Sub


    Private Sub tbMaxDumpLen_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbMaxDumpLen.KeyPress
        MellaVik.MideVia_CheckKeyboardInput(e.KeyChar, "")
        If e.KeyChar = Chr(0) Then e.Handled = True
    End Sub


    Private Sub tbMaxDumpLen_TextChanged(sender As Object, e As EventArgs) Handles tbMaxDumpLen.TextChanged
        m_iMaxDumpLen = Math.Min(MellaVik.MideVia_String2Int32(tbMaxDumpLen.Text), 32767)
    End Sub

    Private Sub tbMaxDumpLen_DoubleClick(sender As Object, e As EventArgs) Handles tbMaxDumpLen.DoubleClick
        MsgBox("m_iMaxDumpLen=" & m_iMaxDumpLen)
    End Sub


    Private Sub cbClear_Click(sender As Object, e As EventArgs) Handles cbClear.Click
        dgv.Rows.Clear()
        GC.Collect()
    End Sub


    Private Sub dgv_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgv.CellContentDoubleClick
        cbDisplaySelectedData.PerformClick()
    End Sub


    Private Sub dgv_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv.CellMouseUp
        If e.Button = MouseButtons.Right Then
            cbDisplaySelectedData.PerformClick()
        End If
    End Sub


    Private Sub cbDisplaySelectedData_Click(sender As Object, e As EventArgs) Handles cbDisplaySelectedData.Click
        Dim sb As New StringBuilder
        For i As Integer = 0 To dgv.Rows.Count - 1
            Dim row As DataGridViewRow = dgv.Rows(i)

            If row.Cells(eDataLoggerCols.DLC_Time).Selected Then sb.Append(MideVia_ValueToStringSafe(row.Cells(eDataLoggerCols.DLC_Time)) & ": ")
            If row.Cells(eDataLoggerCols.DLC_Connection).Selected Then sb.Append("TCP[" & MideVia_ValueToStringSafe(row.Cells(eDataLoggerCols.DLC_Connection)) & "] ")
            If row.Cells(eDataLoggerCols.DLC_ByteCnt).Selected Then sb.Append("(" & MideVia_ValueToStringSafe(row.Cells(eDataLoggerCols.DLC_ByteCnt)) & "Bytes) ")
            If row.Cells(eDataLoggerCols.DLC_Direction).Selected Then sb.Append(MideVia_ValueToStringSafe(row.Cells(eDataLoggerCols.DLC_Direction)) & " ")
            If row.Cells(eDataLoggerCols.DLC_HexDump).Selected Then
                Dim aby() As Byte = row.Cells(eDataLoggerCols.DLC_RawData).Value
                If aby IsNot Nothing AndAlso aby.Length Then
                    sb.Append(MideVia_aByte2StringHex(aby) & "")
                End If
                sb.AppendLine()
            End If

            If row.Cells(eDataLoggerCols.DLC_TextDump).Selected Then
                Dim aby() As Byte = row.Cells(eDataLoggerCols.DLC_RawData).Value
                If aby IsNot Nothing AndAlso aby.Length Then
                    Dim s As String = encselLog.Encoding.GetString(aby)
                    s = s.Replace(vbNullChar, "")
                    sb.Append(s)
                End If
                sb.AppendLine()
            End If

        Next
        If sb.Length Then
            MideVia_TextDisplay(sb.ToString, "Data of all selected cells", -30, -80, 300, 200, True)
        End If
    End Sub

    Private Sub cbSelectFileNameRcv_Click(sender As Object, e As EventArgs) Handles cbSelectFileNameRcv.Click
        SelectFileName("received", tbFileNameRcv)
    End Sub

    Private Sub cbSelectFileNameSnd_Click(sender As Object, e As EventArgs) Handles cbSelectFileNameSnd.Click
        SelectFileName("sent", tbFileNameSnd)
    End Sub

    Private Sub SelectFileName(ByRef sDirection As String, tbFileName As TextBox)
        SaveFileDialog1.Title = "Select the name of the file in which the " & sDirection & " data should be saved"
        SaveFileDialog1.CheckPathExists = True
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            tbFileName.Text = SaveFileDialog1.FileName
        Else
            tbFileName.Text = ""
        End If
        tbFileName.BackColor = SystemColors.Window
    End Sub


    Private Sub StoreDataIntoFile(aby As Byte(), tbFileName As TextBox)
        If Len(tbFileName.Text) Then
            If aby.Length Then
                Dim sError As String = ""
                MideVia_FileWrite(aby, tbFileName.Text, True, True, System.IO.FileMode.Append, sError)
                If Len(sError) Then
                    dgv.Rows.Add(Now.ToString("HH:mm:ss.FFF"), "", "", "", "", "Error writing " & tbFileName.Text, sError, New Byte() {})
                    tbFileName.BackColor = Color.Red
                End If
            End If
        End If
    End Sub


    Private Sub LogData(sender As cDataConnection, aby() As Byte, ByRef sDirection As String)
        If Me.Visible AndAlso chbLogging.Checked Then
            Dim sHexDump As String = MideVia_aByte2StringHex(aby)
            Dim sTextDump As String = encselLog.Encoding.GetString(aby)
            dgv.Rows.Add(Now.ToString("HH:mm:ss.FFF"), sender.index, sender.Params.SourceIpa, aby.Length, sDirection, sHexDump.Substring(0, Math.Min(m_iMaxDumpLen, sHexDump.Length)), sTextDump.Substring(0, Math.Min(m_iMaxDumpLen, sTextDump.Length)), aby)
        End If
    End Sub

End Class
