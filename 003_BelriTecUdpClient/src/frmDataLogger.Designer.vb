<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataLogger
    Inherits MellaVik.MideViaForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataLogger))
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.Time = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Connection = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SourceIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ByteCnt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Direction = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Hexdump = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextDump = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RawData = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chbLogging = New System.Windows.Forms.CheckBox()
        Me.cbClear = New System.Windows.Forms.Button()
        Me.cbDisplaySelectedData = New System.Windows.Forms.Button()
        Me.cbSelectFileNameRcv = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbFileNameRcv = New System.Windows.Forms.TextBox()
        Me.cbSelectFileNameSnd = New System.Windows.Forms.Button()
        Me.tbFileNameSnd = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbMaxDumpLen = New System.Windows.Forms.TextBox()
        Me.chbAes = New System.Windows.Forms.CheckBox()
        Me.encselLog = New MellaVik.ctlEncodingSelector()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToOrderColumns = True
        Me.dgv.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Time, Me.Connection, Me.SourceIpa, Me.ByteCnt, Me.Direction, Me.Hexdump, Me.TextDump, Me.RawData})
        Me.dgv.Location = New System.Drawing.Point(-1, 37)
        Me.dgv.Name = "dgv"
        Me.dgv.Size = New System.Drawing.Size(643, 241)
        Me.dgv.TabIndex = 0
        '
        'Time
        '
        Me.Time.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Time.HeaderText = "Time"
        Me.Time.Name = "Time"
        Me.Time.ReadOnly = True
        Me.Time.Width = 80
        '
        'Connection
        '
        Me.Connection.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Connection.HeaderText = "Connection"
        Me.Connection.Name = "Connection"
        Me.Connection.ReadOnly = True
        Me.Connection.Width = 70
        '
        'SourceIpa
        '
        Me.SourceIpa.HeaderText = "von IP"
        Me.SourceIpa.Name = "SourceIpa"
        Me.SourceIpa.ReadOnly = True
        Me.SourceIpa.Width = 70
        '
        'ByteCnt
        '
        Me.ByteCnt.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ByteCnt.HeaderText = "Bytes"
        Me.ByteCnt.Name = "ByteCnt"
        Me.ByteCnt.ReadOnly = True
        Me.ByteCnt.Width = 60
        '
        'Direction
        '
        Me.Direction.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Direction.HeaderText = "<->"
        Me.Direction.Name = "Direction"
        Me.Direction.ReadOnly = True
        Me.Direction.Width = 30
        '
        'Hexdump
        '
        Me.Hexdump.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Hexdump.DefaultCellStyle = DataGridViewCellStyle3
        Me.Hexdump.HeaderText = "Hexdump"
        Me.Hexdump.Name = "Hexdump"
        Me.Hexdump.ReadOnly = True
        '
        'TextDump
        '
        Me.TextDump.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.TextDump.HeaderText = "Text"
        Me.TextDump.Name = "TextDump"
        Me.TextDump.ReadOnly = True
        '
        'RawData
        '
        Me.RawData.HeaderText = "RawData"
        Me.RawData.Name = "RawData"
        Me.RawData.Visible = False
        '
        'chbLogging
        '
        Me.chbLogging.Checked = True
        Me.chbLogging.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbLogging.Location = New System.Drawing.Point(2, 1)
        Me.chbLogging.Name = "chbLogging"
        Me.chbLogging.Size = New System.Drawing.Size(64, 17)
        Me.chbLogging.TabIndex = 1
        Me.chbLogging.Text = "Logging"
        Me.chbLogging.UseVisualStyleBackColor = True
        '
        'cbClear
        '
        Me.cbClear.Location = New System.Drawing.Point(52, 16)
        Me.cbClear.Name = "cbClear"
        Me.cbClear.Size = New System.Drawing.Size(44, 21)
        Me.cbClear.TabIndex = 2
        Me.cbClear.Text = "Clear"
        Me.cbClear.UseVisualStyleBackColor = False
        '
        'cbDisplaySelectedData
        '
        Me.cbDisplaySelectedData.Location = New System.Drawing.Point(95, 16)
        Me.cbDisplaySelectedData.Name = "cbDisplaySelectedData"
        Me.cbDisplaySelectedData.Size = New System.Drawing.Size(119, 21)
        Me.cbDisplaySelectedData.TabIndex = 3
        Me.cbDisplaySelectedData.Text = "Display selected data"
        Me.cbDisplaySelectedData.UseVisualStyleBackColor = False
        '
        'cbSelectFileNameRcv
        '
        Me.cbSelectFileNameRcv.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSelectFileNameRcv.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSelectFileNameRcv.Image = CType(resources.GetObject("cbSelectFileNameRcv.Image"), System.Drawing.Image)
        Me.cbSelectFileNameRcv.Location = New System.Drawing.Point(614, 0)
        Me.cbSelectFileNameRcv.Name = "cbSelectFileNameRcv"
        Me.cbSelectFileNameRcv.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.cbSelectFileNameRcv.Size = New System.Drawing.Size(27, 19)
        Me.cbSelectFileNameRcv.TabIndex = 25
        Me.cbSelectFileNameRcv.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(330, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(122, 15)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "Store received data to"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbFileNameRcv
        '
        Me.tbFileNameRcv.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbFileNameRcv.Location = New System.Drawing.Point(452, -1)
        Me.tbFileNameRcv.Name = "tbFileNameRcv"
        Me.tbFileNameRcv.Size = New System.Drawing.Size(163, 20)
        Me.tbFileNameRcv.TabIndex = 28
        '
        'cbSelectFileNameSnd
        '
        Me.cbSelectFileNameSnd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSelectFileNameSnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSelectFileNameSnd.Image = CType(resources.GetObject("cbSelectFileNameSnd.Image"), System.Drawing.Image)
        Me.cbSelectFileNameSnd.Location = New System.Drawing.Point(614, 18)
        Me.cbSelectFileNameSnd.Name = "cbSelectFileNameSnd"
        Me.cbSelectFileNameSnd.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.cbSelectFileNameSnd.Size = New System.Drawing.Size(27, 19)
        Me.cbSelectFileNameSnd.TabIndex = 29
        Me.cbSelectFileNameSnd.UseVisualStyleBackColor = False
        '
        'tbFileNameSnd
        '
        Me.tbFileNameSnd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbFileNameSnd.Location = New System.Drawing.Point(452, 18)
        Me.tbFileNameSnd.Name = "tbFileNameSnd"
        Me.tbFileNameSnd.Size = New System.Drawing.Size(163, 20)
        Me.tbFileNameSnd.TabIndex = 31
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(327, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(125, 15)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "Store sent data to"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SaveFileDialog1
        '
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(219, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 13)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = "Max. cell length:"
        '
        'tbMaxDumpLen
        '
        Me.tbMaxDumpLen.Location = New System.Drawing.Point(303, 18)
        Me.tbMaxDumpLen.MaxLength = 5
        Me.tbMaxDumpLen.Name = "tbMaxDumpLen"
        Me.tbMaxDumpLen.Size = New System.Drawing.Size(54, 20)
        Me.tbMaxDumpLen.TabIndex = 33
        Me.tbMaxDumpLen.Text = "256"
        '
        'chbAes
        '
        Me.chbAes.Location = New System.Drawing.Point(2, 19)
        Me.chbAes.Name = "chbAes"
        Me.chbAes.Size = New System.Drawing.Size(64, 17)
        Me.chbAes.TabIndex = 34
        Me.chbAes.Text = "AES"
        Me.chbAes.UseVisualStyleBackColor = True
        '
        'encselLog
        '
        Me.encselLog.FormattingEnabled = True
        Me.encselLog.Items.AddRange(New Object() {"    0: Default Encoding", "   37: IBM EBCDIC (USA-Kanada)", "  437: OEM USA", "  500: IBM EBCDIC (International)", "  708: Arabisch (ASMO 708)", "  720: Arabisch (DOS)", "  737: Griechisch (DOS)", "  775: Baltisch (DOS)", "  850: Westeuropäisch (DOS)", "  852: Mitteleuropäisch (DOS)", "  855: OEM Kyrillisch", "  857: Türkisch (DOS)", "  858: OEM Multilingual Lateinisch 1", "  860: Portugiesisch (DOS)", "  861: Isländisch (DOS)", "  862: Hebräisch (DOS)", "  863: Französisch, Kanada (DOS)", "  864: Arabisch (864)", "  865: Nordisch (DOS)", "  866: Kyrillisch (DOS)", "  869: Griechisch, modern (DOS)", "  870: IBM EBCDIC (Multilingual Lateinisch-2)", "  874: Thailändisch (Windows)", "  875: IBM EBCDIC (Griechisch, modern)", "  932: Japanisch (Shift-JIS)", "  936: Chinesisch vereinfacht (GB2312)", "  949: Koreanisch", "  950: Chinesisch traditionell (Big5)", " 1026: IBM EBCDIC (Türkisch, Lateinisch-5)", " 1047: IBM Lateinisch-1", " 1140: IBM EBCDIC (USA-Kanada-Europäisch)", " 1141: IBM EBCDIC (Deutschland-Europäisch)", " 1142: IBM EBCDIC (Dänemark-Norwegen-Europäisch)", " 1143: IBM EBCDIC (Finnland-Schweden-Europäisch)", " 1144: IBM EBCDIC (Italien-Europäisch)", " 1145: IBM EBCDIC (Spanisch-Europäisch)", " 1146: IBM EBCDIC (Großbritannien-Europäisch)", " 1147: IBM EBCDIC (Frankreich-Europäisch)", " 1148: IBM EBCDIC (International-Europäisch)", " 1149: IBM EBCDIC (Isländisch-Europäisch)", " 1200: Unicode", " 1201: Unicode (Big-Endian)", " 1250: Mitteleuropäisch (Windows)", " 1251: Kyrillisch (Windows)", " 1252: Westeuropäisch (Windows)", " 1253: Griechisch (Windows)", " 1254: Türkisch (Windows)", " 1255: Hebräisch (Windows)", " 1256: Arabisch (Windows)", " 1257: Baltisch (Windows)", " 1258: Vietnamesisch (Windows)", " 1361: Koreanisch (Johab)", "10000: Westeuropäisch (Mac)", "10001: Japanisch (Mac)", "10002: Chinesisch traditionell (Mac)", "10003: Koreanisch (Mac)", "10004: Arabisch (Mac)", "10005: Hebräisch (Mac)", "10006: Griechisch (Mac)", "10007: Kyrillisch (Mac)", "10008: Chinesisch vereinfacht (Mac)", "10010: Rumänisch (Mac)", "10017: Ukrainisch (Mac)", "10021: Thailändisch (Mac)", "10029: Mitteleuropäisch (Mac)", "10079: Isländisch (Mac)", "10081: Türkisch (Mac)", "10082: Kroatisch (Mac)", "12000: Unicode (UTF-32)", "12001: Unicode (UTF-32 Big-Endian)", "20000: Chinesisch traditionell (CNS)", "20001: TCA Taiwan", "20002: Chinesisch traditionell (Eten)", "20003: IBM5550 Taiwan", "20004: TeleText Taiwan", "20005: Wang Taiwan", "20105: Westeuropäisch (IA5)", "20106: Deutsch (IA5)", "20107: Schwedisch (IA5)", "20108: Norwegisch (IA5)", "20127: US-ASCII", "20261: T.61", "20269: ISO-6937", "20273: IBM EBCDIC (Deutschland)", "20277: IBM EBCDIC (Dänemark-Norwegen)", "20278: IBM EBCDIC (Finnland-Schweden)", "20280: IBM EBCDIC (Italien)", "20284: IBM EBCDIC (Spanien)", "20285: IBM EBCDIC (UK)", "20290: IBM EBCDIC (Japanisch Katakana)", "20297: IBM EBCDIC (Frankreich)", "20420: IBM EBCDIC (Arabisch)", "20423: IBM EBCDIC (Griechisch)", "20424: IBM EBCDIC (Hebräisch)", "20833: IBM EBCDIC (Koreanisch, erweitert)", "20838: IBM EBCDIC (Thailändisch)", "20866: Kyrillisch (KOI8-R)", "20871: IBM EBCDIC (Isländisch)", "20880: IBM EBCDIC (Kyrillisch, Russisch)", "20905: IBM EBCDIC (Türkisch)", "20924: IBM Lateinisch-1", "20932: Japanisch (JIS 0208-1990 und 0212-1990)", "20936: GB2312-80 Chinesisch (vereinfacht)", "20949: Koreanisch Wansung", "21025: IBM EBCDIC (Kyrillisch, Serbisch-Bulgarisch)", "21866: Kyrillisch (KOI8-U)", "28591: Westeuropäisch (ISO)", "28592: Mitteleuropäisch (ISO)", "28593: Lateinisch 3 (ISO)", "28594: Baltisch (ISO)", "28595: Kyrillisch (ISO)", "28596: Arabisch (ISO)", "28597: Griechisch (ISO)", "28598: Hebräisch (ISO-Visual)", "28599: Türkisch (ISO)", "28603: Estnisch (ISO)", "28605: Lateinisch 9 (ISO)", "29001: Europa", "38598: Hebräisch (ISO-Logical)", "50220: Japanisch (JIS)", "50221: Japanisch (JIS, 1 Byte Kana erlaubt)", "50222: Japanisch (JIS, 1 Byte Kana erlaubt - SO/SI)", "50225: Koreanisch (ISO)", "50227: Chinesisch vereinfacht (ISO-2022)", "51932: Japanisch (EUC)", "51936: Chinesisch vereinfacht (EUC)", "51949: Koreanisch (EUC)", "52936: Chinesisch vereinfacht (HZ)", "54936: Chinesisch vereinfacht (GB18030)", "57002: ISCII Devanagari", "57003: ISCII Bangla", "57004: ISCII Tamil", "57005: ISCII Telugu", "57006: ISCII Assamesisch", "57007: ISCII Odia", "57008: ISCII Kannada", "57009: ISCII Malayalam", "57010: ISCII Gujarati", "57011: ISCII Punjabi", "65000: Unicode (UTF-7)", "65001: Unicode (UTF-8)"})
        Me.encselLog.Location = New System.Drawing.Point(95, -1)
        Me.encselLog.Name = "encselLog"
        Me.encselLog.Size = New System.Drawing.Size(209, 21)
        Me.encselLog.TabIndex = 40
        Me.encselLog.TabStop = False
        Me.encselLog.Text = "    0: Default Encoding"
        '
        'frmDataLogger
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(641, 278)
        Me.Controls.Add(Me.cbDisplaySelectedData)
        Me.Controls.Add(Me.cbClear)
        Me.Controls.Add(Me.encselLog)
        Me.Controls.Add(Me.chbAes)
        Me.Controls.Add(Me.tbMaxDumpLen)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cbSelectFileNameSnd)
        Me.Controls.Add(Me.tbFileNameSnd)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbSelectFileNameRcv)
        Me.Controls.Add(Me.tbFileNameRcv)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chbLogging)
        Me.Controls.Add(Me.dgv)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDataLogger"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents chbLogging As System.Windows.Forms.CheckBox
    Friend WithEvents cbClear As System.Windows.Forms.Button
    Friend WithEvents cbDisplaySelectedData As System.Windows.Forms.Button
    Friend WithEvents cbSelectFileNameRcv As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbFileNameRcv As System.Windows.Forms.TextBox
    Friend WithEvents cbSelectFileNameSnd As System.Windows.Forms.Button
    Friend WithEvents tbFileNameSnd As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbMaxDumpLen As System.Windows.Forms.TextBox
    Friend WithEvents Time As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Connection As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SourceIpa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ByteCnt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Direction As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Hexdump As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TextDump As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RawData As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chbAes As System.Windows.Forms.CheckBox
    Friend WithEvents encselLog As MellaVik.ctlEncodingSelector
End Class
