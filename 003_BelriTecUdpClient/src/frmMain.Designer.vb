<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits MellaVik.MideViaForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.labServer = New System.Windows.Forms.Label()
        Me.tbServerHostNameOrIpa = New System.Windows.Forms.TextBox()
        Me.labPort = New System.Windows.Forms.Label()
        Me.tbServerPort = New System.Windows.Forms.TextBox()
        Me.labPwd = New System.Windows.Forms.Label()
        Me.tbRcpPwd = New MellaVik.ctlSecurePwdEdit()
        Me.cbConnect = New System.Windows.Forms.Button()
        Me.cbShowConfig = New System.Windows.Forms.Button()
        Me.labStatus = New System.Windows.Forms.Label()
        Me.dgvCfgFwdTable = New System.Windows.Forms.DataGridView()
        Me.colServerPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDstIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDstPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProtocol = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colStartStop = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAcknowledgement = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLogger = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colDataLogger = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.dgvCfgFwdTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labServer
        '
        Me.labServer.Location = New System.Drawing.Point(2, 8)
        Me.labServer.Name = "labServer"
        Me.labServer.Size = New System.Drawing.Size(50, 20)
        Me.labServer.TabIndex = 0
        Me.labServer.Text = "Server:"
        Me.labServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbServerHostNameOrIpa
        '
        Me.tbServerHostNameOrIpa.Location = New System.Drawing.Point(54, 8)
        Me.tbServerHostNameOrIpa.Name = "tbServerHostNameOrIpa"
        Me.tbServerHostNameOrIpa.Size = New System.Drawing.Size(150, 20)
        Me.tbServerHostNameOrIpa.TabIndex = 1
        '
        'labPort
        '
        Me.labPort.Location = New System.Drawing.Point(206, 8)
        Me.labPort.Name = "labPort"
        Me.labPort.Size = New System.Drawing.Size(36, 20)
        Me.labPort.TabIndex = 2
        Me.labPort.Text = "Port:"
        Me.labPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbServerPort
        '
        Me.tbServerPort.Location = New System.Drawing.Point(244, 8)
        Me.tbServerPort.Name = "tbServerPort"
        Me.tbServerPort.Size = New System.Drawing.Size(50, 20)
        Me.tbServerPort.TabIndex = 3
        '
        'labPwd
        '
        Me.labPwd.Location = New System.Drawing.Point(296, 8)
        Me.labPwd.Name = "labPwd"
        Me.labPwd.Size = New System.Drawing.Size(62, 20)
        Me.labPwd.TabIndex = 4
        Me.labPwd.Text = "Password:"
        Me.labPwd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbRcpPwd
        '
        Me.tbRcpPwd.Location = New System.Drawing.Point(360, 8)
        Me.tbRcpPwd.Name = "tbRcpPwd"
        Me.tbRcpPwd.Size = New System.Drawing.Size(110, 20)
        Me.tbRcpPwd.TabIndex = 5
        Me.tbRcpPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        '
        'cbConnect
        '
        Me.cbConnect.Location = New System.Drawing.Point(478, 6)
        Me.cbConnect.Name = "cbConnect"
        Me.cbConnect.Size = New System.Drawing.Size(90, 24)
        Me.cbConnect.TabIndex = 6
        Me.cbConnect.Text = "Connect"
        Me.cbConnect.UseVisualStyleBackColor = False
        Me.cbConnect.BackColor = System.Drawing.SystemColors.Control
        '
        'cbShowConfig
        '
        Me.cbShowConfig.Location = New System.Drawing.Point(572, 6)
        Me.cbShowConfig.Name = "cbShowConfig"
        Me.cbShowConfig.Size = New System.Drawing.Size(90, 24)
        Me.cbShowConfig.TabIndex = 7
        Me.cbShowConfig.Text = "Config"
        Me.cbShowConfig.UseVisualStyleBackColor = False
        Me.cbShowConfig.BackColor = System.Drawing.SystemColors.Control
        '
        'labStatus
        '
        Me.labStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labStatus.AutoEllipsis = True
        Me.labStatus.Location = New System.Drawing.Point(4, 36)
        Me.labStatus.Name = "labStatus"
        Me.labStatus.Size = New System.Drawing.Size(692, 18)
        Me.labStatus.TabIndex = 8
        Me.labStatus.Text = "Not connected"
        '
        'dgvCfgFwdTable
        '
        Me.dgvCfgFwdTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' A binding context of its own: Mono's combo box cell asks for one when it begins to edit, and the first one,
        ' made then, would rebind the table in the middle of the edit.
        Me.dgvCfgFwdTable.BindingContext = New System.Windows.Forms.BindingContext()
        Me.dgvCfgFwdTable.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCfgFwdTable.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colServerPort, Me.colDstIpa, Me.colDstPort, Me.colProtocol, Me.colStartStop, Me.colStatus, Me.colAcknowledgement, Me.colLogger, Me.colDataLogger})
        Me.dgvCfgFwdTable.Location = New System.Drawing.Point(0, 58)
        Me.dgvCfgFwdTable.Name = "dgvCfgFwdTable"
        Me.dgvCfgFwdTable.RowHeadersWidth = 24
        Me.dgvCfgFwdTable.Size = New System.Drawing.Size(700, 182)
        Me.dgvCfgFwdTable.TabIndex = 9
        '
        'colServerPort
        '
        Me.colServerPort.HeaderText = "Server port"
        Me.colServerPort.Name = "colServerPort"
        Me.colServerPort.Width = 70
        '
        'colDstIpa
        '
        Me.colDstIpa.HeaderText = "Target address"
        Me.colDstIpa.Name = "colDstIpa"
        Me.colDstIpa.Width = 130
        '
        'colDstPort
        '
        Me.colDstPort.HeaderText = "Target port"
        Me.colDstPort.Name = "colDstPort"
        Me.colDstPort.Width = 70
        '
        'colProtocol
        '
        Me.colProtocol.HeaderText = "Protocol"
        Me.colProtocol.Items.AddRange(New Object() {"TCP", "UDP"})
        Me.colProtocol.Name = "colProtocol"
        Me.colProtocol.Width = 60
        '
        'colStartStop
        '
        Me.colStartStop.HeaderText = "Start/Stop"
        Me.colStartStop.Name = "colStartStop"
        Me.colStartStop.Width = 65
        '
        'colStatus
        '
        Me.colStatus.HeaderText = "Status"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        Me.colStatus.Width = 80
        '
        'colAcknowledgement
        '
        Me.colAcknowledgement.HeaderText = "Acknowledgement"
        Me.colAcknowledgement.Name = "colAcknowledgement"
        Me.colAcknowledgement.ReadOnly = True
        Me.colAcknowledgement.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        '
        'colLogger
        '
        Me.colLogger.HeaderText = "Data logger"
        Me.colLogger.Text = "Logger"
        Me.colLogger.UseColumnTextForButtonValue = True
        Me.colLogger.Name = "colLogger"
        Me.colLogger.Width = 70
        '
        'colDataLogger
        '
        Me.colDataLogger.HeaderText = ""
        Me.colDataLogger.Name = "colDataLogger"
        Me.colDataLogger.ReadOnly = True
        Me.colDataLogger.Width = 5
        Me.colDataLogger.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 2000
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(700, 240)
        Me.Controls.Add(Me.labServer)
        Me.Controls.Add(Me.tbServerHostNameOrIpa)
        Me.Controls.Add(Me.labPort)
        Me.Controls.Add(Me.tbServerPort)
        Me.Controls.Add(Me.labPwd)
        Me.Controls.Add(Me.tbRcpPwd)
        Me.Controls.Add(Me.cbConnect)
        Me.Controls.Add(Me.cbShowConfig)
        Me.Controls.Add(Me.labStatus)
        Me.Controls.Add(Me.dgvCfgFwdTable)
        Me.Name = "frmMain"
        Me.Text = " BelriTec Client"
        CType(Me.dgvCfgFwdTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents labServer As System.Windows.Forms.Label
    Friend WithEvents tbServerHostNameOrIpa As System.Windows.Forms.TextBox
    Friend WithEvents labPort As System.Windows.Forms.Label
    Friend WithEvents tbServerPort As System.Windows.Forms.TextBox
    Friend WithEvents labPwd As System.Windows.Forms.Label
    Friend WithEvents tbRcpPwd As MellaVik.ctlSecurePwdEdit
    Friend WithEvents cbConnect As System.Windows.Forms.Button
    Friend WithEvents cbShowConfig As System.Windows.Forms.Button
    Friend WithEvents labStatus As System.Windows.Forms.Label
    Friend WithEvents dgvCfgFwdTable As System.Windows.Forms.DataGridView
    Friend WithEvents colServerPort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDstIpa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDstPort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProtocol As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colStartStop As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAcknowledgement As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLogger As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colDataLogger As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
