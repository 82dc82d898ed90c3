<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigClientBase
    Inherits BelriTecUdp_Client.frmConfigBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigClientBase))
        Me.cbShowDataConnectionTable = New System.Windows.Forms.Button()
        Me.chbAutoReconnect = New System.Windows.Forms.CheckBox()
        Me.chbEnableRemoteConfig = New System.Windows.Forms.CheckBox()
        Me.chbEncryptTcpToServer = New System.Windows.Forms.CheckBox()
        Me.cbWhiteList = New System.Windows.Forms.Button()
        CType(Me.pbOemLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cbShowDataConnectionTable
        '
        Me.cbShowDataConnectionTable.BackColor = System.Drawing.SystemColors.Control
        Me.cbShowDataConnectionTable.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbShowDataConnectionTable.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbShowDataConnectionTable.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbShowDataConnectionTable.Image = CType(resources.GetObject("cbShowDataConnectionTable.Image"), System.Drawing.Image)
        Me.cbShowDataConnectionTable.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cbShowDataConnectionTable.Location = New System.Drawing.Point(106, 49)
        Me.cbShowDataConnectionTable.Margin = New System.Windows.Forms.Padding(2)
        Me.cbShowDataConnectionTable.Name = "cbShowDataConnectionTable"
        Me.cbShowDataConnectionTable.Size = New System.Drawing.Size(163, 24)
        Me.cbShowDataConnectionTable.TabIndex = 182
        Me.cbShowDataConnectionTable.TabStop = False
        Me.cbShowDataConnectionTable.Tag = "#5#"
        Me.cbShowDataConnectionTable.Text = "Data Connections"
        Me.cbShowDataConnectionTable.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbShowDataConnectionTable.UseVisualStyleBackColor = False
        '
        'chbAutoReconnect
        '
        Me.chbAutoReconnect.AutoSize = True
        Me.chbAutoReconnect.Checked = True
        Me.chbAutoReconnect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbAutoReconnect.Location = New System.Drawing.Point(3, 260)
        Me.chbAutoReconnect.Name = "chbAutoReconnect"
        Me.chbAutoReconnect.Size = New System.Drawing.Size(104, 17)
        Me.chbAutoReconnect.TabIndex = 184
        Me.chbAutoReconnect.TabStop = False
        Me.chbAutoReconnect.Tag = "#14#;#15#"
        Me.chbAutoReconnect.Text = "Auto Reconnect"
        Me.chbAutoReconnect.UseVisualStyleBackColor = True
        '
        'chbEnableRemoteConfig
        '
        Me.chbEnableRemoteConfig.AutoSize = True
        Me.chbEnableRemoteConfig.Location = New System.Drawing.Point(3, 245)
        Me.chbEnableRemoteConfig.Name = "chbEnableRemoteConfig"
        Me.chbEnableRemoteConfig.Size = New System.Drawing.Size(221, 17)
        Me.chbEnableRemoteConfig.TabIndex = 183
        Me.chbEnableRemoteConfig.TabStop = False
        Me.chbEnableRemoteConfig.Tag = "#12#;#13#"
        Me.chbEnableRemoteConfig.Text = "Allow remote configuration through server"
        Me.chbEnableRemoteConfig.UseVisualStyleBackColor = True
        '
        'chbEncryptTcpToServer
        '
        Me.chbEncryptTcpToServer.AutoSize = True
        Me.chbEncryptTcpToServer.Checked = True
        Me.chbEncryptTcpToServer.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbEncryptTcpToServer.Location = New System.Drawing.Point(3, 230)
        Me.chbEncryptTcpToServer.Name = "chbEncryptTcpToServer"
        Me.chbEncryptTcpToServer.Size = New System.Drawing.Size(180, 17)
        Me.chbEncryptTcpToServer.TabIndex = 185
        Me.chbEncryptTcpToServer.TabStop = False
        Me.chbEncryptTcpToServer.Tag = "#10#;#11#"
        Me.chbEncryptTcpToServer.Text = "Encrypt all connections to server"
        Me.chbEncryptTcpToServer.UseVisualStyleBackColor = True
        '
        'cbWhiteList
        '
        Me.cbWhiteList.BackColor = System.Drawing.SystemColors.Control
        Me.cbWhiteList.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbWhiteList.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbWhiteList.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbWhiteList.Image = CType(resources.GetObject("cbWhiteList.Image"), System.Drawing.Image)
        Me.cbWhiteList.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cbWhiteList.Location = New System.Drawing.Point(1, 49)
        Me.cbWhiteList.Margin = New System.Windows.Forms.Padding(2)
        Me.cbWhiteList.Name = "cbWhiteList"
        Me.cbWhiteList.Size = New System.Drawing.Size(106, 24)
        Me.cbWhiteList.TabIndex = 186
        Me.cbWhiteList.TabStop = False
        Me.cbWhiteList.Tag = ""
        Me.cbWhiteList.Text = "WhiteList"
        Me.cbWhiteList.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbWhiteList.UseVisualStyleBackColor = False
        '
        'frmConfigClientBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(711, 277)
        Me.Controls.Add(Me.cbWhiteList)
        Me.Controls.Add(Me.chbAutoReconnect)
        Me.Controls.Add(Me.chbEnableRemoteConfig)
        Me.Controls.Add(Me.chbEncryptTcpToServer)
        Me.Controls.Add(Me.cbShowDataConnectionTable)
        Me.Name = "frmConfigClientBase"
        Me.Text = " Configuration and Monitoring for  BelriTec - TCP Client"
        Me.Controls.SetChildIndex(Me.pbOemLogo, 0)
        Me.Controls.SetChildIndex(Me.cbShowLogWin, 0)
        Me.Controls.SetChildIndex(Me.cbShowSystemMonitor, 0)
        Me.Controls.SetChildIndex(Me.cbShowObjectMgr, 0)
        Me.Controls.SetChildIndex(Me.cbShowTcpMgr, 0)
        Me.Controls.SetChildIndex(Me.cbShowMsgWin, 0)
        Me.Controls.SetChildIndex(Me.cbShowDataConnectionTable, 0)
        Me.Controls.SetChildIndex(Me.chbEncryptTcpToServer, 0)
        Me.Controls.SetChildIndex(Me.chbEnableRemoteConfig, 0)
        Me.Controls.SetChildIndex(Me.chbAutoReconnect, 0)
        Me.Controls.SetChildIndex(Me.cbWhiteList, 0)
        CType(Me.pbOemLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents cbShowDataConnectionTable As Button
    Friend WithEvents chbAutoReconnect As CheckBox
    Friend WithEvents chbEnableRemoteConfig As CheckBox
    Friend WithEvents chbEncryptTcpToServer As CheckBox
    Public WithEvents cbWhiteList As Button
End Class
