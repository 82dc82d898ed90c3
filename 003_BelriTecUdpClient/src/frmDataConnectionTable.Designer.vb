<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataConnectionTable
	Inherits MellaVik.MideViaForm

	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataConnectionTable))
		Me.dgv = New MellaVik.cAccDataGridView()
		Me.RcpClntData = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.DC = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.StartTc = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Duration = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.SourceName = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.SourceIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Fwd1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ServerPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ServerIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ServerName = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Server_DC = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Fwd2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ClientName = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.TCPindex = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ClientIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.ClientPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Fwd3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.TargetPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.TargetIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.TargetName = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.TargetIndex = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.QueueSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.BytesSent = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.BytesReceived = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.CloseButton = New System.Windows.Forms.DataGridViewButtonColumn()
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		Me.cbDcColumnsCollapse = New System.Windows.Forms.Button()
		Me.cbDcColumnsExpand = New System.Windows.Forms.Button()
		CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'dgv
		'
		Me.dgv.AllowUserToAddRows = False
		Me.dgv.AllowUserToDeleteRows = False
		Me.dgv.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.dgv.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
		Me.dgv.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.dgv.ColumnHeadersHeight = 21
		Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.RcpClntData, Me.DC, Me.StartTc, Me.Duration, Me.SourceName, Me.SourceIpa, Me.Fwd1, Me.ServerPort, Me.ServerIpa, Me.ServerName, Me.Server_DC, Me.Fwd2, Me.ClientName, Me.TCPindex, Me.ClientIpa, Me.ClientPort, Me.Fwd3, Me.TargetPort, Me.TargetIpa, Me.TargetName, Me.TargetIndex, Me.QueueSize, Me.BytesSent, Me.BytesReceived, Me.CloseButton})
		Me.dgv.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
		Me.dgv.Location = New System.Drawing.Point(-1, 0)
		Me.dgv.Name = "dgv"
		Me.dgv.ReadOnly = True
		Me.dgv.RowHeadersVisible = False
		Me.dgv.Size = New System.Drawing.Size(1008, 157)
		Me.dgv.TabIndex = 0
		'
		'RcpClntData
		'
		Me.RcpClntData.HeaderText = "RcpClntData"
		Me.RcpClntData.Name = "RcpClntData"
		Me.RcpClntData.ReadOnly = True
		Me.RcpClntData.Visible = False
		'
		'DC
		'
		Me.DC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.DC.FillWeight = 10.0!
		Me.DC.HeaderText = "DC"
		Me.DC.Name = "DC"
		Me.DC.ReadOnly = True
		Me.DC.ToolTipText = "Index of this data connection"
		Me.DC.Width = 28
		'
		'StartTc
		'
		Me.StartTc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.StartTc.HeaderText = "Start"
		Me.StartTc.Name = "StartTc"
		Me.StartTc.ReadOnly = True
		Me.StartTc.Width = 5
		'
		'Duration
		'
		Me.Duration.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.Duration.HeaderText = "Duration"
		Me.Duration.Name = "Duration"
		Me.Duration.ReadOnly = True
		Me.Duration.Width = 5
		'
		'SourceName
		'
		Me.SourceName.FillWeight = 80.0!
		Me.SourceName.HeaderText = "Source"
		Me.SourceName.Name = "SourceName"
		Me.SourceName.ReadOnly = True
		'
		'SourceIpa
		'
		Me.SourceIpa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.SourceIpa.HeaderText = "IP address"
		Me.SourceIpa.Name = "SourceIpa"
		Me.SourceIpa.ReadOnly = True
		Me.SourceIpa.Width = 85
		'
		'Fwd1
		'
		Me.Fwd1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.Fwd1.HeaderText = "->"
		Me.Fwd1.Name = "Fwd1"
		Me.Fwd1.ReadOnly = True
		Me.Fwd1.Width = 20
		'
		'ServerPort
		'
		Me.ServerPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.ServerPort.HeaderText = "Port"
		Me.ServerPort.Name = "ServerPort"
		Me.ServerPort.ReadOnly = True
		Me.ServerPort.Width = 40
		'
		'ServerIpa
		'
		Me.ServerIpa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.ServerIpa.HeaderText = "IP address"
		Me.ServerIpa.Name = "ServerIpa"
		Me.ServerIpa.ReadOnly = True
		Me.ServerIpa.Width = 85
		'
		'ServerName
		'
		Me.ServerName.HeaderText = "Server"
		Me.ServerName.Name = "ServerName"
		Me.ServerName.ReadOnly = True
		'
		'Server_DC
		'
		Me.Server_DC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.Server_DC.HeaderText = "DC"
		Me.Server_DC.Name = "Server_DC"
		Me.Server_DC.ReadOnly = True
		Me.Server_DC.ToolTipText = "Index of this data connection on the server = ConnectionID"
		Me.Server_DC.Width = 28
		'
		'Fwd2
		'
		Me.Fwd2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.Fwd2.HeaderText = "->"
		Me.Fwd2.Name = "Fwd2"
		Me.Fwd2.ReadOnly = True
		Me.Fwd2.Width = 28
		'
		'ClientName
		'
		Me.ClientName.HeaderText = "Client"
		Me.ClientName.Name = "ClientName"
		Me.ClientName.ReadOnly = True
		'
		'TCPindex
		'
		Me.TCPindex.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.TCPindex.FillWeight = 10.0!
		Me.TCPindex.HeaderText = "TCP"
		Me.TCPindex.Name = "TCPindex"
		Me.TCPindex.ReadOnly = True
		Me.TCPindex.ToolTipText = "index of TCP socket used for this data connection to BelriTec server"
		Me.TCPindex.Width = 5
		'
		'ClientIpa
		'
		Me.ClientIpa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.ClientIpa.HeaderText = "IP address"
		Me.ClientIpa.Name = "ClientIpa"
		Me.ClientIpa.ReadOnly = True
		Me.ClientIpa.Width = 85
		'
		'ClientPort
		'
		Me.ClientPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.ClientPort.HeaderText = "Port"
		Me.ClientPort.Name = "ClientPort"
		Me.ClientPort.ReadOnly = True
		Me.ClientPort.ToolTipText = "Port of IP connection from client to target "
		Me.ClientPort.Width = 5
		'
		'Fwd3
		'
		Me.Fwd3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.Fwd3.HeaderText = "->"
		Me.Fwd3.Name = "Fwd3"
		Me.Fwd3.ReadOnly = True
		Me.Fwd3.Width = 20
		'
		'TargetPort
		'
		Me.TargetPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.TargetPort.HeaderText = "Port"
		Me.TargetPort.Name = "TargetPort"
		Me.TargetPort.ReadOnly = True
		Me.TargetPort.Width = 40
		'
		'TargetIpa
		'
		Me.TargetIpa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.TargetIpa.HeaderText = "IP address"
		Me.TargetIpa.Name = "TargetIpa"
		Me.TargetIpa.ReadOnly = True
		Me.TargetIpa.Width = 85
		'
		'TargetName
		'
		Me.TargetName.FillWeight = 80.0!
		Me.TargetName.HeaderText = "Target"
		Me.TargetName.Name = "TargetName"
		Me.TargetName.ReadOnly = True
		'
		'TargetIndex
		'
		Me.TargetIndex.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.TargetIndex.FillWeight = 10.0!
		Me.TargetIndex.HeaderText = "TCP"
		Me.TargetIndex.Name = "TargetIndex"
		Me.TargetIndex.ReadOnly = True
		Me.TargetIndex.ToolTipText = "index of socket used for this data connection to target"
		Me.TargetIndex.Width = 5
		'
		'QueueSize
		'
		Me.QueueSize.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.QueueSize.HeaderText = "Queue"
		Me.QueueSize.Name = "QueueSize"
		Me.QueueSize.ReadOnly = True
		Me.QueueSize.Width = 5
		'
		'BytesSent
		'
		Me.BytesSent.FillWeight = 50.0!
		Me.BytesSent.HeaderText = "<-Bytes "
		Me.BytesSent.Name = "BytesSent"
		Me.BytesSent.ReadOnly = True
		Me.BytesSent.ToolTipText = "Anzahl Bytes die über diese Datenverbindung zur Source gesendet wurden"
		'
		'BytesReceived
		'
		Me.BytesReceived.FillWeight = 50.0!
		Me.BytesReceived.HeaderText = "Bytes->"
		Me.BytesReceived.Name = "BytesReceived"
		Me.BytesReceived.ReadOnly = True
		Me.BytesReceived.ToolTipText = "Anzahl Bytes die über diese Datenverbindung von Source empfangen wurden"
		'
		'CloseButton
		'
		Me.CloseButton.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
		Me.CloseButton.HeaderText = "Close"
		Me.CloseButton.Name = "CloseButton"
		Me.CloseButton.ReadOnly = True
		Me.CloseButton.Width = 46
		'
		'Timer1
		'
		Me.Timer1.Enabled = True
		Me.Timer1.Interval = 1000
		'
		'cbDcColumnsCollapse
		'
		Me.cbDcColumnsCollapse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cbDcColumnsCollapse.Image = CType(resources.GetObject("cbDcColumnsCollapse.Image"), System.Drawing.Image)
		Me.cbDcColumnsCollapse.Location = New System.Drawing.Point(961, 0)
		Me.cbDcColumnsCollapse.Name = "cbDcColumnsCollapse"
		Me.cbDcColumnsCollapse.Size = New System.Drawing.Size(23, 21)
		Me.cbDcColumnsCollapse.TabIndex = 166
		Me.cbDcColumnsCollapse.Tag = ";#48#"
		Me.cbDcColumnsCollapse.UseVisualStyleBackColor = False
		'
		'cbDcColumnsExpand
		'
		Me.cbDcColumnsExpand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cbDcColumnsExpand.Image = CType(resources.GetObject("cbDcColumnsExpand.Image"), System.Drawing.Image)
		Me.cbDcColumnsExpand.Location = New System.Drawing.Point(983, 0)
		Me.cbDcColumnsExpand.Name = "cbDcColumnsExpand"
		Me.cbDcColumnsExpand.Size = New System.Drawing.Size(23, 21)
		Me.cbDcColumnsExpand.TabIndex = 165
		Me.cbDcColumnsExpand.Tag = ";#47#"
		Me.cbDcColumnsExpand.UseVisualStyleBackColor = False
		'
		'frmDataConnectionTable
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(1006, 157)
		Me.Controls.Add(Me.cbDcColumnsCollapse)
		Me.Controls.Add(Me.cbDcColumnsExpand)
		Me.Controls.Add(Me.dgv)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "frmDataConnectionTable"
		Me.Text = "Data Connections"
		CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents dgv As MellaVik.cAccDataGridView
	Friend WithEvents Timer1 As System.Windows.Forms.Timer
	Friend WithEvents cbDcColumnsCollapse As System.Windows.Forms.Button
	Friend WithEvents cbDcColumnsExpand As System.Windows.Forms.Button
	Friend WithEvents RcpClntData As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents DC As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents StartTc As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents Duration As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents SourceName As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents SourceIpa As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents Fwd1 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents ServerPort As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents ServerIpa As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents ServerName As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents Server_DC As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents Fwd2 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents ClientName As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents TCPindex As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents ClientIpa As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents ClientPort As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents Fwd3 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents TargetPort As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents TargetIpa As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents TargetName As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents TargetIndex As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents QueueSize As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents BytesSent As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents BytesReceived As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents CloseButton As System.Windows.Forms.DataGridViewButtonColumn
End Class
