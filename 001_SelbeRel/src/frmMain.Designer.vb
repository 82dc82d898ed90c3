<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits frmMainBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.tbClientListenPort = New System.Windows.Forms.TextBox()
        Me.cbListenForClients = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbRcpTimeout = New System.Windows.Forms.TextBox()
        Me.labRCPConnection = New System.Windows.Forms.Label()
        Me.labRCPConnection2 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comboIpAddress = New System.Windows.Forms.ComboBox()
        Me.cbInfo = New System.Windows.Forms.Button()
        Me.pbOemLogo = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.SplitContainer4 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.tbFaultTimeout = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.ClientTable = New ctlClientTable()
        Me.RcpSvrCtrl = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CCindex = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CC_StartTc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CC_Duration = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ClientName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ClientType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ClientVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ClientUuid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ClientHost = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DNSname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ClientIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ClientPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionParams = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ConnectionStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CloseButton = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.ConnectionCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StatusHistorie = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.ForwardJobTable = New ctlForwardJobTable()
        Me.ForwardJob = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FJindex = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FJ_CCindex = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Fwd1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ServerPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ServerIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ServerName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Fwd2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FJ_ClientName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FJ_ClientIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Fwd3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TargetIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TargetPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OSI4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FJ_Connections = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FJ_Errors = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FJ_ResetButton = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.cbDcColumnsCollapse = New System.Windows.Forms.Button()
        Me.cbDcColumnsExpand = New System.Windows.Forms.Button()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.DataConnectionTable = New ctlDataConnectionTable()
        Me.DC_DataConnections = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_DCindex = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_FJindex = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_CCindex = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_StartTc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_Duration = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_SourceName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_SourceIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_SourcePort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_Fwd1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ServerPortToSource = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_SentBytes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ReceivedBytes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_QueueSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ServerName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ServerIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ServerNameFromClient = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ServerIpaFromClient = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ServerPortToClient = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_Fwd2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ClientPortToServer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ClientIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ClientName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ClientNameToTarget = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ClientIpaToTarget = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_ClientPortToTarget = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_Fwd3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_TargetPort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_TargetIpa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_TargetName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_TargetOSI4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DC_Close = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.tbRcpPwd = New MellaVik.ctlSecurePwdEdit()
        Me.cbShowConfig = New System.Windows.Forms.Button()
        Me.aled = New MellaVik.ctlLedArray()
        Me.cbDisconnectAllClients = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.labClock = New System.Windows.Forms.Label()
        CType(Me.pbOemLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer4.Panel1.SuspendLayout()
        Me.SplitContainer4.Panel2.SuspendLayout()
        Me.SplitContainer4.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.ClientTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ForwardJobTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataConnectionTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbClientListenPort
        '
        Me.tbClientListenPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbClientListenPort.Location = New System.Drawing.Point(326, 1)
        Me.tbClientListenPort.MaxLength = 5
        Me.tbClientListenPort.Name = "tbClientListenPort"
        Me.tbClientListenPort.Size = New System.Drawing.Size(48, 21)
        Me.tbClientListenPort.TabIndex = 1
        Me.tbClientListenPort.Text = "53642"
        Me.tbClientListenPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tbClientListenPort.Visible = False
        '
        'cbListenForClients
        '
        Me.cbListenForClients.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbListenForClients.Location = New System.Drawing.Point(374, 0)
        Me.cbListenForClients.Name = "cbListenForClients"
        Me.cbListenForClients.Size = New System.Drawing.Size(156, 23)
        Me.cbListenForClients.TabIndex = 7
        Me.cbListenForClients.TabStop = False
        Me.cbListenForClients.Tag = "#37#"
        Me.cbListenForClients.Text = "Listen for Clients"
        Me.cbListenForClients.UseVisualStyleBackColor = False
        Me.cbListenForClients.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(24, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 16)
        Me.Label1.TabIndex = 14
        Me.Label1.Tag = "#35#:;#36#"
        Me.Label1.Text = "RCP Password:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label1.Visible = False
        '
        'tbRcpTimeout
        '
        Me.tbRcpTimeout.AcceptsReturn = True
        Me.tbRcpTimeout.BackColor = System.Drawing.SystemColors.Window
        Me.tbRcpTimeout.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.tbRcpTimeout.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbRcpTimeout.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.tbRcpTimeout.Location = New System.Drawing.Point(392, 47)
        Me.tbRcpTimeout.MaxLength = 8
        Me.tbRcpTimeout.Name = "tbRcpTimeout"
        Me.tbRcpTimeout.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tbRcpTimeout.Size = New System.Drawing.Size(42, 20)
        Me.tbRcpTimeout.TabIndex = 3
        Me.tbRcpTimeout.Text = "90"
        Me.tbRcpTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tbRcpTimeout.Visible = False
        '
        'labRCPConnection
        '
        Me.labRCPConnection.BackColor = System.Drawing.SystemColors.Info
        Me.labRCPConnection.Cursor = System.Windows.Forms.Cursors.Default
        Me.labRCPConnection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labRCPConnection.Location = New System.Drawing.Point(143, 50)
        Me.labRCPConnection.Name = "labRCPConnection"
        Me.labRCPConnection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labRCPConnection.Size = New System.Drawing.Size(249, 16)
        Me.labRCPConnection.TabIndex = 153
        Me.labRCPConnection.Tag = "#27#"
        Me.labRCPConnection.Text = "Automatically disconnect after"
        Me.labRCPConnection.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.labRCPConnection.Visible = False
        '
        'labRCPConnection2
        '
        Me.labRCPConnection2.BackColor = System.Drawing.SystemColors.Info
        Me.labRCPConnection2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labRCPConnection2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labRCPConnection2.Location = New System.Drawing.Point(434, 50)
        Me.labRCPConnection2.Name = "labRCPConnection2"
        Me.labRCPConnection2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labRCPConnection2.Size = New System.Drawing.Size(122, 16)
        Me.labRCPConnection2.TabIndex = 152
        Me.labRCPConnection2.Tag = "#28#"
        Me.labRCPConnection2.Text = "seconds of idle time"
        Me.labRCPConnection2.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(317, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(12, 14)
        Me.Label2.TabIndex = 159
        Me.Label2.Text = ":"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label2.Visible = False
        '
        'comboIpAddress
        '
        Me.comboIpAddress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboIpAddress.FormattingEnabled = True
        Me.comboIpAddress.IntegralHeight = False
        Me.comboIpAddress.Location = New System.Drawing.Point(33, 1)
        Me.comboIpAddress.Name = "comboIpAddress"
        Me.comboIpAddress.Size = New System.Drawing.Size(288, 21)
        Me.comboIpAddress.TabIndex = 0
        Me.comboIpAddress.Tag = ";#76#"
        '
        'cbInfo
        '
        Me.cbInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbInfo.Image = CType(resources.GetObject("cbInfo.Image"), System.Drawing.Image)
        Me.cbInfo.Location = New System.Drawing.Point(975, 0)
        Me.cbInfo.Name = "cbInfo"
        Me.cbInfo.Size = New System.Drawing.Size(32, 28)
        Me.cbInfo.TabIndex = 181
        Me.cbInfo.TabStop = False
        Me.ToolTip1.SetToolTip(Me.cbInfo, "Display information for this application")
        Me.cbInfo.UseVisualStyleBackColor = False
        '
        'pbOemLogo
        '
        Me.pbOemLogo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbOemLogo.BackColor = System.Drawing.SystemColors.Control
        Me.pbOemLogo.Cursor = System.Windows.Forms.Cursors.Default
        Me.pbOemLogo.ErrorImage = Nothing
        Me.pbOemLogo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.pbOemLogo.Image = CType(resources.GetObject("pbOemLogo.Image"), System.Drawing.Image)
        Me.pbOemLogo.Location = New System.Drawing.Point(649, 5)
        Me.pbOemLogo.Name = "pbOemLogo"
        Me.pbOemLogo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pbOemLogo.Size = New System.Drawing.Size(177, 38)
        Me.pbOemLogo.TabIndex = 183
        Me.pbOemLogo.TabStop = False
        Me.pbOemLogo.Tag = ""
        Me.ToolTip1.SetToolTip(Me.pbOemLogo, "www.vendor.example")
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(1, 13)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.TabIndex = 160
        Me.PictureBox1.TabStop = False
        '
        'SplitContainer4
        '
        Me.SplitContainer4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer4.Location = New System.Drawing.Point(0, 47)
        Me.SplitContainer4.Name = "SplitContainer4"
        Me.SplitContainer4.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer4.Panel1
        '
        Me.SplitContainer4.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer4.Panel2
        '
        Me.SplitContainer4.Panel2.Controls.Add(Me.cbDcColumnsCollapse)
        Me.SplitContainer4.Panel2.Controls.Add(Me.cbDcColumnsExpand)
        Me.SplitContainer4.Panel2.Controls.Add(Me.TextBox2)
        Me.SplitContainer4.Panel2.Controls.Add(Me.DataConnectionTable)
        Me.SplitContainer4.Size = New System.Drawing.Size(1007, 366)
        Me.SplitContainer4.SplitterDistance = 225
        Me.SplitContainer4.TabIndex = 161
        Me.SplitContainer4.TabStop = False
        Me.SplitContainer4.Visible = False
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.tbFaultTimeout)
        Me.SplitContainer2.Panel1.Controls.Add(Me.Label3)
        Me.SplitContainer2.Panel1.Controls.Add(Me.Label4)
        Me.SplitContainer2.Panel1.Controls.Add(Me.TextBox3)
        Me.SplitContainer2.Panel1.Controls.Add(Me.ClientTable)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.TextBox4)
        Me.SplitContainer2.Panel2.Controls.Add(Me.ForwardJobTable)
        Me.SplitContainer2.Size = New System.Drawing.Size(1007, 225)
        Me.SplitContainer2.SplitterDistance = 113
        Me.SplitContainer2.TabIndex = 159
        Me.SplitContainer2.TabStop = False
        '
        'tbFaultTimeout
        '
        Me.tbFaultTimeout.AcceptsReturn = True
        Me.tbFaultTimeout.BackColor = System.Drawing.SystemColors.Window
        Me.tbFaultTimeout.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.tbFaultTimeout.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tbFaultTimeout.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.tbFaultTimeout.Location = New System.Drawing.Point(775, 0)
        Me.tbFaultTimeout.MaxLength = 8
        Me.tbFaultTimeout.Name = "tbFaultTimeout"
        Me.tbFaultTimeout.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tbFaultTimeout.Size = New System.Drawing.Size(42, 20)
        Me.tbFaultTimeout.TabIndex = 4
        Me.tbFaultTimeout.Text = "120"
        Me.tbFaultTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tbFaultTimeout.Visible = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Info
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(556, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(219, 16)
        Me.Label3.TabIndex = 165
        Me.Label3.Tag = "#49#"
        Me.Label3.Text = "Send error message after"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label3.Visible = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Info
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(817, 3)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(250, 16)
        Me.Label4.TabIndex = 164
        Me.Label4.Tag = "#50#"
        Me.Label4.Text = "seconds connection interruption"
        Me.Label4.Visible = False
        '
        'TextBox3
        '
        Me.TextBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox3.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox3.Enabled = False
        Me.TextBox3.Location = New System.Drawing.Point(0, 0)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(1007, 20)
        Me.TextBox3.TabIndex = 161
        Me.TextBox3.Text = "Control Connections (CC)"
        '
        'ClientTable
        '
        Me.ClientTable.AllowUserToAddRows = False
        Me.ClientTable.AllowUserToDeleteRows = False
        Me.ClientTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ClientTable.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ClientTable.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ClientTable.ColumnHeadersHeight = 21
        Me.ClientTable.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.RcpSvrCtrl, Me.CCindex, Me.CC_StartTc, Me.CC_Duration, Me.ClientName, Me.ClientType, Me.ClientVersion, Me.ClientUuid, Me.ClientHost, Me.DNSname, Me.ClientIpa, Me.ClientPort, Me.ConnectionParams, Me.ConnectionStatus, Me.CloseButton, Me.ConnectionCount, Me.StatusHistorie})
        Me.ClientTable.DisplayRowNumbers = False
        Me.ClientTable.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ClientTable.Location = New System.Drawing.Point(-1, 18)
        Me.ClientTable.Name = "ClientTable"
        Me.ClientTable.ReadOnly = True
        Me.ClientTable.RowHeadersVisible = False
        Me.ClientTable.ShowEditingIcon = False
        Me.ClientTable.Size = New System.Drawing.Size(1009, 95)
        Me.ClientTable.TabIndex = 162
        Me.ClientTable.TabStop = False
        '
        'RcpSvrCtrl
        '
        Me.RcpSvrCtrl.HeaderText = "RcpSvrCtrl"
        Me.RcpSvrCtrl.Name = "RcpSvrCtrl"
        Me.RcpSvrCtrl.ReadOnly = True
        Me.RcpSvrCtrl.Visible = False
        '
        'CCindex
        '
        Me.CCindex.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.CCindex.HeaderText = "CC"
        Me.CCindex.Name = "CCindex"
        Me.CCindex.ReadOnly = True
        Me.CCindex.Width = 34
        '
        'CC_StartTc
        '
        Me.CC_StartTc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.CC_StartTc.HeaderText = "Start"
        Me.CC_StartTc.Name = "CC_StartTc"
        Me.CC_StartTc.ReadOnly = True
        Me.CC_StartTc.Width = 108
        '
        'CC_Duration
        '
        Me.CC_Duration.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.CC_Duration.HeaderText = "Duration"
        Me.CC_Duration.Name = "CC_Duration"
        Me.CC_Duration.ReadOnly = True
        Me.CC_Duration.Width = 53
        '
        'ClientName
        '
        Me.ClientName.FillWeight = 60.0!
        Me.ClientName.HeaderText = "Client"
        Me.ClientName.Name = "ClientName"
        Me.ClientName.ReadOnly = True
        '
        'ClientType
        '
        Me.ClientType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ClientType.HeaderText = "Type"
        Me.ClientType.Name = "ClientType"
        Me.ClientType.ReadOnly = True
        Me.ClientType.Width = 130
        '
        'ClientVersion
        '
        Me.ClientVersion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ClientVersion.HeaderText = "Version"
        Me.ClientVersion.Name = "ClientVersion"
        Me.ClientVersion.ReadOnly = True
        Me.ClientVersion.Width = 50
        '
        'ClientUuid
        '
        Me.ClientUuid.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ClientUuid.FillWeight = 90.0!
        Me.ClientUuid.HeaderText = "UUID"
        Me.ClientUuid.Name = "ClientUuid"
        Me.ClientUuid.ReadOnly = True
        Me.ClientUuid.Width = 5
        '
        'ClientHost
        '
        Me.ClientHost.FillWeight = 50.0!
        Me.ClientHost.HeaderText = "Host"
        Me.ClientHost.Name = "ClientHost"
        Me.ClientHost.ReadOnly = True
        '
        'DNSname
        '
        Me.DNSname.FillWeight = 50.0!
        Me.DNSname.HeaderText = "DNS"
        Me.DNSname.Name = "DNSname"
        Me.DNSname.ReadOnly = True
        '
        'ClientIpa
        '
        Me.ClientIpa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ClientIpa.FillWeight = 40.0!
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
        Me.ClientPort.Width = 5
        '
        'ConnectionParams
        '
        Me.ConnectionParams.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ConnectionParams.FillWeight = 10.0!
        Me.ConnectionParams.HeaderText = "<-->"
        Me.ConnectionParams.Name = "ConnectionParams"
        Me.ConnectionParams.ReadOnly = True
        Me.ConnectionParams.Width = 28
        '
        'ConnectionStatus
        '
        Me.ConnectionStatus.FillWeight = 60.0!
        Me.ConnectionStatus.HeaderText = "Status"
        Me.ConnectionStatus.Name = "ConnectionStatus"
        Me.ConnectionStatus.ReadOnly = True
        '
        'CloseButton
        '
        Me.CloseButton.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.CloseButton.FillWeight = 20.0!
        Me.CloseButton.HeaderText = "Close"
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.ReadOnly = True
        Me.CloseButton.Width = 46
        '
        'ConnectionCount
        '
        Me.ConnectionCount.HeaderText = "ConnectionCount"
        Me.ConnectionCount.Name = "ConnectionCount"
        Me.ConnectionCount.ReadOnly = True
        Me.ConnectionCount.Visible = False
        '
        'StatusHistorie
        '
        Me.StatusHistorie.HeaderText = "StatusHistorie"
        Me.StatusHistorie.Name = "StatusHistorie"
        Me.StatusHistorie.ReadOnly = True
        Me.StatusHistorie.Visible = False
        '
        'TextBox4
        '
        Me.TextBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox4.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox4.Enabled = False
        Me.TextBox4.Location = New System.Drawing.Point(0, 0)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(1007, 20)
        Me.TextBox4.TabIndex = 162
        Me.TextBox4.Text = "Forward Jobs (FJ)"
        '
        'ForwardJobTable
        '
        Me.ForwardJobTable.AllowUserToAddRows = False
        Me.ForwardJobTable.AllowUserToDeleteRows = False
        Me.ForwardJobTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ForwardJobTable.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ForwardJobTable.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ForwardJobTable.ColumnHeadersHeight = 21
        Me.ForwardJobTable.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ForwardJob, Me.FJindex, Me.FJ_CCindex, Me.Fwd1, Me.ServerPort, Me.ServerIpa, Me.ServerName, Me.Fwd2, Me.FJ_ClientName, Me.FJ_ClientIpa, Me.Fwd3, Me.TargetIpa, Me.TargetPort, Me.OSI4, Me.FJ_Connections, Me.FJ_Errors, Me.FJ_ResetButton})
        Me.ForwardJobTable.DisplayRowNumbers = False
        Me.ForwardJobTable.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ForwardJobTable.Location = New System.Drawing.Point(-1, 18)
        Me.ForwardJobTable.Name = "ForwardJobTable"
        Me.ForwardJobTable.ReadOnly = True
        Me.ForwardJobTable.RowHeadersVisible = False
        Me.ForwardJobTable.Size = New System.Drawing.Size(1009, 90)
        Me.ForwardJobTable.TabIndex = 163
        Me.ForwardJobTable.TabStop = False
        '
        'ForwardJob
        '
        Me.ForwardJob.HeaderText = "ForwardJob"
        Me.ForwardJob.Name = "ForwardJob"
        Me.ForwardJob.ReadOnly = True
        Me.ForwardJob.Visible = False
        '
        'FJindex
        '
        Me.FJindex.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.FJindex.HeaderText = "FJ"
        Me.FJindex.Name = "FJindex"
        Me.FJindex.ReadOnly = True
        Me.FJindex.Width = 34
        '
        'FJ_CCindex
        '
        Me.FJ_CCindex.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.FJ_CCindex.FillWeight = 35.92814!
        Me.FJ_CCindex.HeaderText = "CC"
        Me.FJ_CCindex.Name = "FJ_CCindex"
        Me.FJ_CCindex.ReadOnly = True
        Me.FJ_CCindex.Width = 34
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
        Me.ServerName.FillWeight = 148.8689!
        Me.ServerName.HeaderText = "Server"
        Me.ServerName.Name = "ServerName"
        Me.ServerName.ReadOnly = True
        '
        'Fwd2
        '
        Me.Fwd2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Fwd2.HeaderText = "->"
        Me.Fwd2.Name = "Fwd2"
        Me.Fwd2.ReadOnly = True
        Me.Fwd2.Width = 28
        '
        'FJ_ClientName
        '
        Me.FJ_ClientName.HeaderText = "Client"
        Me.FJ_ClientName.Name = "FJ_ClientName"
        Me.FJ_ClientName.ReadOnly = True
        '
        'FJ_ClientIpa
        '
        Me.FJ_ClientIpa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.FJ_ClientIpa.HeaderText = "IP address"
        Me.FJ_ClientIpa.Name = "FJ_ClientIpa"
        Me.FJ_ClientIpa.ReadOnly = True
        Me.FJ_ClientIpa.Width = 85
        '
        'Fwd3
        '
        Me.Fwd3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Fwd3.HeaderText = "->"
        Me.Fwd3.Name = "Fwd3"
        Me.Fwd3.ReadOnly = True
        Me.Fwd3.Width = 20
        '
        'TargetIpa
        '
        Me.TargetIpa.FillWeight = 90.73396!
        Me.TargetIpa.HeaderText = "Target"
        Me.TargetIpa.Name = "TargetIpa"
        Me.TargetIpa.ReadOnly = True
        '
        'TargetPort
        '
        Me.TargetPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.TargetPort.FillWeight = 124.469!
        Me.TargetPort.HeaderText = "Port"
        Me.TargetPort.Name = "TargetPort"
        Me.TargetPort.ReadOnly = True
        Me.TargetPort.Width = 38
        '
        'OSI4
        '
        Me.OSI4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.OSI4.HeaderText = "OSI4"
        Me.OSI4.Name = "OSI4"
        Me.OSI4.ReadOnly = True
        Me.OSI4.Width = 36
        '
        'FJ_Connections
        '
        Me.FJ_Connections.FillWeight = 50.0!
        Me.FJ_Connections.HeaderText = "DCs"
        Me.FJ_Connections.Name = "FJ_Connections"
        Me.FJ_Connections.ReadOnly = True
        '
        'FJ_Errors
        '
        Me.FJ_Errors.FillWeight = 50.0!
        Me.FJ_Errors.HeaderText = "Errors"
        Me.FJ_Errors.Name = "FJ_Errors"
        Me.FJ_Errors.ReadOnly = True
        '
        'FJ_ResetButton
        '
        Me.FJ_ResetButton.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.FJ_ResetButton.HeaderText = "Reset"
        Me.FJ_ResetButton.Name = "FJ_ResetButton"
        Me.FJ_ResetButton.ReadOnly = True
        Me.FJ_ResetButton.Width = 40
        '
        'cbDcColumnsCollapse
        '
        Me.cbDcColumnsCollapse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbDcColumnsCollapse.Image = CType(resources.GetObject("cbDcColumnsCollapse.Image"), System.Drawing.Image)
        Me.cbDcColumnsCollapse.Location = New System.Drawing.Point(961, 18)
        Me.cbDcColumnsCollapse.Name = "cbDcColumnsCollapse"
        Me.cbDcColumnsCollapse.Size = New System.Drawing.Size(23, 21)
        Me.cbDcColumnsCollapse.TabIndex = 164
        Me.cbDcColumnsCollapse.TabStop = False
        Me.cbDcColumnsCollapse.Tag = ";#48#"
        Me.cbDcColumnsCollapse.UseVisualStyleBackColor = False
        '
        'cbDcColumnsExpand
        '
        Me.cbDcColumnsExpand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbDcColumnsExpand.Image = CType(resources.GetObject("cbDcColumnsExpand.Image"), System.Drawing.Image)
        Me.cbDcColumnsExpand.Location = New System.Drawing.Point(983, 18)
        Me.cbDcColumnsExpand.Name = "cbDcColumnsExpand"
        Me.cbDcColumnsExpand.Size = New System.Drawing.Size(23, 21)
        Me.cbDcColumnsExpand.TabIndex = 163
        Me.cbDcColumnsExpand.TabStop = False
        Me.cbDcColumnsExpand.Tag = ";#47#"
        Me.cbDcColumnsExpand.UseVisualStyleBackColor = False
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.BackColor = System.Drawing.SystemColors.Info
        Me.TextBox2.Enabled = False
        Me.TextBox2.Location = New System.Drawing.Point(0, 0)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(1007, 20)
        Me.TextBox2.TabIndex = 161
        Me.TextBox2.Text = "Data Connections (DC)"
        '
        'DataConnectionTable
        '
        Me.DataConnectionTable.AllowUserToAddRows = False
        Me.DataConnectionTable.AllowUserToDeleteRows = False
        Me.DataConnectionTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataConnectionTable.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataConnectionTable.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataConnectionTable.ColumnHeadersHeight = 21
        Me.DataConnectionTable.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DC_DataConnections, Me.DC_DCindex, Me.DC_FJindex, Me.DC_CCindex, Me.DC_StartTc, Me.DC_Duration, Me.DC_SourceName, Me.DC_SourceIpa, Me.DC_SourcePort, Me.DC_Fwd1, Me.DC_ServerPortToSource, Me.DC_SentBytes, Me.DC_ReceivedBytes, Me.DC_QueueSize, Me.DC_ServerName, Me.DC_ServerIpa, Me.DC_ServerNameFromClient, Me.DC_ServerIpaFromClient, Me.DC_ServerPortToClient, Me.DC_Fwd2, Me.DC_ClientPortToServer, Me.DC_ClientIpa, Me.DC_ClientName, Me.DC_ClientNameToTarget, Me.DC_ClientIpaToTarget, Me.DC_ClientPortToTarget, Me.DC_Fwd3, Me.DC_TargetPort, Me.DC_TargetIpa, Me.DC_TargetName, Me.DC_TargetOSI4, Me.DC_Close})
        Me.DataConnectionTable.DisplayRowNumbers = False
        Me.DataConnectionTable.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataConnectionTable.Location = New System.Drawing.Point(-1, 18)
        Me.DataConnectionTable.Name = "DataConnectionTable"
        Me.DataConnectionTable.ReadOnly = True
        Me.DataConnectionTable.RowHeadersVisible = False
        Me.DataConnectionTable.Size = New System.Drawing.Size(1009, 119)
        Me.DataConnectionTable.TabIndex = 162
        Me.DataConnectionTable.TabStop = False
        '
        'DC_DataConnections
        '
        Me.DC_DataConnections.HeaderText = "DataConnections"
        Me.DC_DataConnections.Name = "DC_DataConnections"
        Me.DC_DataConnections.ReadOnly = True
        Me.DC_DataConnections.Visible = False
        '
        'DC_DCindex
        '
        Me.DC_DCindex.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_DCindex.HeaderText = "DC"
        Me.DC_DCindex.Name = "DC_DCindex"
        Me.DC_DCindex.ReadOnly = True
        Me.DC_DCindex.Width = 34
        '
        'DC_FJindex
        '
        Me.DC_FJindex.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_FJindex.HeaderText = "FJ"
        Me.DC_FJindex.Name = "DC_FJindex"
        Me.DC_FJindex.ReadOnly = True
        Me.DC_FJindex.Width = 34
        '
        'DC_CCindex
        '
        Me.DC_CCindex.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_CCindex.HeaderText = "CC"
        Me.DC_CCindex.Name = "DC_CCindex"
        Me.DC_CCindex.ReadOnly = True
        Me.DC_CCindex.Width = 34
        '
        'DC_StartTc
        '
        Me.DC_StartTc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_StartTc.HeaderText = "Start"
        Me.DC_StartTc.Name = "DC_StartTc"
        Me.DC_StartTc.ReadOnly = True
        Me.DC_StartTc.Width = 5
        '
        'DC_Duration
        '
        Me.DC_Duration.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_Duration.HeaderText = "Duration"
        Me.DC_Duration.Name = "DC_Duration"
        Me.DC_Duration.ReadOnly = True
        Me.DC_Duration.Width = 5
        '
        'DC_SourceName
        '
        Me.DC_SourceName.HeaderText = "Source"
        Me.DC_SourceName.Name = "DC_SourceName"
        Me.DC_SourceName.ReadOnly = True
        '
        'DC_SourceIpa
        '
        Me.DC_SourceIpa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_SourceIpa.HeaderText = "IP address"
        Me.DC_SourceIpa.Name = "DC_SourceIpa"
        Me.DC_SourceIpa.ReadOnly = True
        Me.DC_SourceIpa.Width = 85
        '
        'DC_SourcePort
        '
        Me.DC_SourcePort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_SourcePort.HeaderText = "Port"
        Me.DC_SourcePort.Name = "DC_SourcePort"
        Me.DC_SourcePort.ReadOnly = True
        Me.DC_SourcePort.Width = 5
        '
        'DC_Fwd1
        '
        Me.DC_Fwd1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_Fwd1.HeaderText = "->"
        Me.DC_Fwd1.Name = "DC_Fwd1"
        Me.DC_Fwd1.ReadOnly = True
        Me.DC_Fwd1.Width = 20
        '
        'DC_ServerPortToSource
        '
        Me.DC_ServerPortToSource.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_ServerPortToSource.HeaderText = "Port"
        Me.DC_ServerPortToSource.Name = "DC_ServerPortToSource"
        Me.DC_ServerPortToSource.ReadOnly = True
        Me.DC_ServerPortToSource.ToolTipText = "Listen port of server for incoming source connections"
        Me.DC_ServerPortToSource.Width = 40
        '
        'DC_SentBytes
        '
        Me.DC_SentBytes.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_SentBytes.HeaderText = "<-Bytes"
        Me.DC_SentBytes.Name = "DC_SentBytes"
        Me.DC_SentBytes.ReadOnly = True
        Me.DC_SentBytes.ToolTipText = "Anzahl Bytes die über diese Datenverbindung zur Source gesendet wurden"
        Me.DC_SentBytes.Width = 50
        '
        'DC_ReceivedBytes
        '
        Me.DC_ReceivedBytes.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_ReceivedBytes.HeaderText = "Bytes->"
        Me.DC_ReceivedBytes.Name = "DC_ReceivedBytes"
        Me.DC_ReceivedBytes.ReadOnly = True
        Me.DC_ReceivedBytes.ToolTipText = "Anzahl Bytes die über diese Datenverbindung von Source empfangen wurden"
        Me.DC_ReceivedBytes.Width = 50
        '
        'DC_QueueSize
        '
        Me.DC_QueueSize.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_QueueSize.HeaderText = "Queue"
        Me.DC_QueueSize.Name = "DC_QueueSize"
        Me.DC_QueueSize.ReadOnly = True
        Me.DC_QueueSize.Width = 5
        '
        'DC_ServerName
        '
        Me.DC_ServerName.HeaderText = "Server"
        Me.DC_ServerName.Name = "DC_ServerName"
        Me.DC_ServerName.ReadOnly = True
        Me.DC_ServerName.ToolTipText = "Name of server in source network"
        '
        'DC_ServerIpa
        '
        Me.DC_ServerIpa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_ServerIpa.HeaderText = "IP address"
        Me.DC_ServerIpa.Name = "DC_ServerIpa"
        Me.DC_ServerIpa.ReadOnly = True
        Me.DC_ServerIpa.ToolTipText = "IP address of server in source network"
        Me.DC_ServerIpa.Width = 85
        '
        'DC_ServerNameFromClient
        '
        Me.DC_ServerNameFromClient.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_ServerNameFromClient.HeaderText = "Name (Client)"
        Me.DC_ServerNameFromClient.Name = "DC_ServerNameFromClient"
        Me.DC_ServerNameFromClient.ReadOnly = True
        Me.DC_ServerNameFromClient.ToolTipText = "Name of server from client connection"
        Me.DC_ServerNameFromClient.Width = 5
        '
        'DC_ServerIpaFromClient
        '
        Me.DC_ServerIpaFromClient.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_ServerIpaFromClient.HeaderText = "IP address"
        Me.DC_ServerIpaFromClient.Name = "DC_ServerIpaFromClient"
        Me.DC_ServerIpaFromClient.ReadOnly = True
        Me.DC_ServerIpaFromClient.ToolTipText = "IP address of server from client connection"
        Me.DC_ServerIpaFromClient.Width = 5
        '
        'DC_ServerPortToClient
        '
        Me.DC_ServerPortToClient.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_ServerPortToClient.HeaderText = "Port"
        Me.DC_ServerPortToClient.Name = "DC_ServerPortToClient"
        Me.DC_ServerPortToClient.ReadOnly = True
        Me.DC_ServerPortToClient.ToolTipText = "Listen port of server for incoming client connections"
        Me.DC_ServerPortToClient.Width = 5
        '
        'DC_Fwd2
        '
        Me.DC_Fwd2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_Fwd2.HeaderText = "->"
        Me.DC_Fwd2.Name = "DC_Fwd2"
        Me.DC_Fwd2.ReadOnly = True
        Me.DC_Fwd2.Width = 28
        '
        'DC_ClientPortToServer
        '
        Me.DC_ClientPortToServer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_ClientPortToServer.HeaderText = "Port"
        Me.DC_ClientPortToServer.Name = "DC_ClientPortToServer"
        Me.DC_ClientPortToServer.ReadOnly = True
        Me.DC_ClientPortToServer.Width = 5
        '
        'DC_ClientIpa
        '
        Me.DC_ClientIpa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_ClientIpa.HeaderText = "IP address"
        Me.DC_ClientIpa.Name = "DC_ClientIpa"
        Me.DC_ClientIpa.ReadOnly = True
        Me.DC_ClientIpa.Width = 5
        '
        'DC_ClientName
        '
        Me.DC_ClientName.HeaderText = "Client"
        Me.DC_ClientName.Name = "DC_ClientName"
        Me.DC_ClientName.ReadOnly = True
        '
        'DC_ClientNameToTarget
        '
        Me.DC_ClientNameToTarget.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_ClientNameToTarget.HeaderText = "Name (Target)"
        Me.DC_ClientNameToTarget.Name = "DC_ClientNameToTarget"
        Me.DC_ClientNameToTarget.ReadOnly = True
        Me.DC_ClientNameToTarget.ToolTipText = "Name of client in target network"
        Me.DC_ClientNameToTarget.Width = 5
        '
        'DC_ClientIpaToTarget
        '
        Me.DC_ClientIpaToTarget.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_ClientIpaToTarget.HeaderText = "IP address"
        Me.DC_ClientIpaToTarget.Name = "DC_ClientIpaToTarget"
        Me.DC_ClientIpaToTarget.ReadOnly = True
        Me.DC_ClientIpaToTarget.ToolTipText = "IP address of client in target network"
        Me.DC_ClientIpaToTarget.Width = 5
        '
        'DC_ClientPortToTarget
        '
        Me.DC_ClientPortToTarget.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_ClientPortToTarget.HeaderText = "Port"
        Me.DC_ClientPortToTarget.Name = "DC_ClientPortToTarget"
        Me.DC_ClientPortToTarget.ReadOnly = True
        Me.DC_ClientPortToTarget.Width = 5
        '
        'DC_Fwd3
        '
        Me.DC_Fwd3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_Fwd3.HeaderText = "->"
        Me.DC_Fwd3.Name = "DC_Fwd3"
        Me.DC_Fwd3.ReadOnly = True
        Me.DC_Fwd3.Width = 20
        '
        'DC_TargetPort
        '
        Me.DC_TargetPort.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_TargetPort.HeaderText = "Port"
        Me.DC_TargetPort.Name = "DC_TargetPort"
        Me.DC_TargetPort.ReadOnly = True
        Me.DC_TargetPort.Width = 40
        '
        'DC_TargetIpa
        '
        Me.DC_TargetIpa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_TargetIpa.HeaderText = "IP address"
        Me.DC_TargetIpa.Name = "DC_TargetIpa"
        Me.DC_TargetIpa.ReadOnly = True
        Me.DC_TargetIpa.Width = 85
        '
        'DC_TargetName
        '
        Me.DC_TargetName.HeaderText = "Target"
        Me.DC_TargetName.Name = "DC_TargetName"
        Me.DC_TargetName.ReadOnly = True
        '
        'DC_TargetOSI4
        '
        Me.DC_TargetOSI4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_TargetOSI4.HeaderText = "OSI4"
        Me.DC_TargetOSI4.Name = "DC_TargetOSI4"
        Me.DC_TargetOSI4.ReadOnly = True
        Me.DC_TargetOSI4.Width = 5
        '
        'DC_Close
        '
        Me.DC_Close.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DC_Close.HeaderText = "Close"
        Me.DC_Close.Name = "DC_Close"
        Me.DC_Close.ReadOnly = True
        Me.DC_Close.Width = 46
        '
        'tbRcpPwd
        '
        Me.tbRcpPwd.AllowShow = True
        Me.tbRcpPwd.Location = New System.Drawing.Point(135, 24)
        Me.tbRcpPwd.MaxLength = 0
        Me.tbRcpPwd.Name = "tbRcpPwd"
        Me.tbRcpPwd.PasswordChar = "*"c
        Me.tbRcpPwd.Size = New System.Drawing.Size(186, 21)
        Me.tbRcpPwd.TabIndex = 2
        Me.tbRcpPwd.ToolTipText = ""
        Me.tbRcpPwd.Visible = False
        '
        'cbShowConfig
        '
        Me.cbShowConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbShowConfig.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbShowConfig.Image = CType(resources.GetObject("cbShowConfig.Image"), System.Drawing.Image)
        Me.cbShowConfig.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cbShowConfig.Location = New System.Drawing.Point(826, 0)
        Me.cbShowConfig.Name = "cbShowConfig"
        Me.cbShowConfig.Size = New System.Drawing.Size(150, 28)
        Me.cbShowConfig.TabIndex = 180
        Me.cbShowConfig.TabStop = False
        Me.cbShowConfig.Tag = "#16#;#3#"
        Me.cbShowConfig.Text = "Configuration"
        Me.cbShowConfig.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cbShowConfig.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbShowConfig.UseVisualStyleBackColor = False
        '
        'aled
        '
        Me.aled.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.aled.Columns = 9
        Me.aled.Location = New System.Drawing.Point(826, 28)
        Me.aled.Name = "aled"
        Me.aled.Rows = 1
        Me.aled.Size = New System.Drawing.Size(180, 18)
        Me.aled.TabIndex = 182
        Me.aled.TabStop = False
        '
        'cbDisconnectAllClients
        '
        Me.cbDisconnectAllClients.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDisconnectAllClients.Location = New System.Drawing.Point(325, 22)
        Me.cbDisconnectAllClients.Name = "cbDisconnectAllClients"
        Me.cbDisconnectAllClients.Size = New System.Drawing.Size(205, 23)
        Me.cbDisconnectAllClients.TabIndex = 184
        Me.cbDisconnectAllClients.TabStop = False
        Me.cbDisconnectAllClients.Tag = "#39#;#40#"
        Me.cbDisconnectAllClients.Text = "Disconnect all Clients"
        Me.cbDisconnectAllClients.UseVisualStyleBackColor = False
        Me.cbDisconnectAllClients.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'labClock
        '
        Me.labClock.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labClock.BackColor = System.Drawing.Color.DarkGray
        Me.labClock.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labClock.ForeColor = System.Drawing.Color.White
        Me.labClock.Location = New System.Drawing.Point(532, 5)
        Me.labClock.Name = "labClock"
        Me.labClock.Size = New System.Drawing.Size(117, 38)
        Me.labClock.TabIndex = 185
        Me.labClock.Text = "00:00:00"
        Me.labClock.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1007, 413)
        Me.Controls.Add(Me.comboIpAddress)
        Me.Controls.Add(Me.tbClientListenPort)
        Me.Controls.Add(Me.tbRcpTimeout)
        Me.Controls.Add(Me.labRCPConnection)
        Me.Controls.Add(Me.labRCPConnection2)
        Me.Controls.Add(Me.cbDisconnectAllClients)
        Me.Controls.Add(Me.aled)
        Me.Controls.Add(Me.tbRcpPwd)
        Me.Controls.Add(Me.cbInfo)
        Me.Controls.Add(Me.cbShowConfig)
        Me.Controls.Add(Me.SplitContainer4)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbListenForClients)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.pbOemLogo)
        Me.Controls.Add(Me.labClock)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = " BelriTec TCP Server"
        CType(Me.pbOemLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer4.Panel1.ResumeLayout(False)
        Me.SplitContainer4.Panel2.ResumeLayout(False)
        Me.SplitContainer4.Panel2.PerformLayout()
        CType(Me.SplitContainer4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer4.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.PerformLayout()
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.Panel2.PerformLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        CType(Me.ClientTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ForwardJobTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataConnectionTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tbClientListenPort As System.Windows.Forms.TextBox
    Friend WithEvents cbListenForClients As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbRcpPwd As MellaVik.ctlSecurePwdEdit
    Public WithEvents tbRcpTimeout As System.Windows.Forms.TextBox
    Public WithEvents labRCPConnection As System.Windows.Forms.Label
    Public WithEvents labRCPConnection2 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents SplitContainer4 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents comboIpAddress As System.Windows.Forms.ComboBox
    Friend WithEvents cbInfo As System.Windows.Forms.Button
    Friend WithEvents cbShowConfig As System.Windows.Forms.Button
    Friend WithEvents aled As MellaVik.ctlLedArray
    Public WithEvents pbOemLogo As System.Windows.Forms.PictureBox
    Friend WithEvents cbDisconnectAllClients As System.Windows.Forms.Button
    Friend WithEvents RcpSvrCtl As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ClientTable As ctlClientTable
    Friend WithEvents ForwardJobTable As ctlForwardJobTable
    Friend WithEvents DataConnectionTable As ctlDataConnectionTable
    Friend WithEvents cbDcColumnsCollapse As System.Windows.Forms.Button
    Friend WithEvents cbDcColumnsExpand As System.Windows.Forms.Button
    Public WithEvents tbFaultTimeout As System.Windows.Forms.TextBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents DC_DataConnections As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_DCindex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_FJindex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_CCindex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_StartTc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_Duration As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_SourceName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_SourceIpa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_SourcePort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_Fwd1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ServerPortToSource As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_SentBytes As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ReceivedBytes As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_QueueSize As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ServerName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ServerIpa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ServerNameFromClient As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ServerIpaFromClient As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ServerPortToClient As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_Fwd2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ClientPortToServer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ClientIpa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ClientName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ClientNameToTarget As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ClientIpaToTarget As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_ClientPortToTarget As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_Fwd3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_TargetPort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_TargetIpa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_TargetName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_TargetOSI4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DC_Close As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents RcpSvrCtrl As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CCindex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CC_StartTc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CC_Duration As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ClientName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ClientType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ClientVersion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ClientUuid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ClientHost As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DNSname As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ClientIpa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ClientPort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionParams As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CloseButton As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents ConnectionCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StatusHistorie As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForwardJob As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FJindex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FJ_CCindex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Fwd1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ServerPort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ServerIpa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ServerName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Fwd2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FJ_ClientName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FJ_ClientIpa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Fwd3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TargetIpa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TargetPort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OSI4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FJ_Connections As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FJ_Errors As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FJ_ResetButton As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents labClock As System.Windows.Forms.Label
End Class
