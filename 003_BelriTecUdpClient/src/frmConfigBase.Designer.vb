<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigBase
    Inherits MellaVik.MideViaForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pbOemLogo = New System.Windows.Forms.PictureBox()
        Me.cbShowLogWin = New System.Windows.Forms.Button()
        Me.cbShowSystemMonitor = New System.Windows.Forms.Button()
        Me.cbShowObjectMgr = New System.Windows.Forms.Button()
        Me.cbShowTcpMgr = New System.Windows.Forms.Button()
        Me.cbShowMsgWin = New System.Windows.Forms.Button()
        Me.chbUpdateTablesCyclically = New System.Windows.Forms.CheckBox()
        Me.labInstanceName = New System.Windows.Forms.Label()
        Me.tbInstanceName = New System.Windows.Forms.TextBox()
        Me.tbMsg = New System.Windows.Forms.TextBox()
        Me.tbLog = New System.Windows.Forms.TextBox()
        CType(Me.pbOemLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pbOemLogo
        '
        Me.pbOemLogo.Location = New System.Drawing.Point(1, 1)
        Me.pbOemLogo.Name = "pbOemLogo"
        Me.pbOemLogo.Size = New System.Drawing.Size(268, 46)
        Me.pbOemLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbOemLogo.TabIndex = 0
        Me.pbOemLogo.TabStop = False
        '
        'cbShowLogWin
        '
        Me.cbShowLogWin.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbShowLogWin.Location = New System.Drawing.Point(1, 74)
        Me.cbShowLogWin.Margin = New System.Windows.Forms.Padding(2)
        Me.cbShowLogWin.Name = "cbShowLogWin"
        Me.cbShowLogWin.Size = New System.Drawing.Size(268, 24)
        Me.cbShowLogWin.TabIndex = 1
        Me.cbShowLogWin.TabStop = False
        Me.cbShowLogWin.Text = "Log window"
        Me.cbShowLogWin.UseVisualStyleBackColor = True
        '
        'cbShowSystemMonitor
        '
        Me.cbShowSystemMonitor.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbShowSystemMonitor.Location = New System.Drawing.Point(1, 98)
        Me.cbShowSystemMonitor.Margin = New System.Windows.Forms.Padding(2)
        Me.cbShowSystemMonitor.Name = "cbShowSystemMonitor"
        Me.cbShowSystemMonitor.Size = New System.Drawing.Size(268, 24)
        Me.cbShowSystemMonitor.TabIndex = 2
        Me.cbShowSystemMonitor.TabStop = False
        Me.cbShowSystemMonitor.Text = "System monitor"
        Me.cbShowSystemMonitor.UseVisualStyleBackColor = True
        '
        'cbShowObjectMgr
        '
        Me.cbShowObjectMgr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbShowObjectMgr.Location = New System.Drawing.Point(1, 122)
        Me.cbShowObjectMgr.Margin = New System.Windows.Forms.Padding(2)
        Me.cbShowObjectMgr.Name = "cbShowObjectMgr"
        Me.cbShowObjectMgr.Size = New System.Drawing.Size(268, 24)
        Me.cbShowObjectMgr.TabIndex = 3
        Me.cbShowObjectMgr.TabStop = False
        Me.cbShowObjectMgr.Text = "Object manager"
        Me.cbShowObjectMgr.UseVisualStyleBackColor = True
        '
        'cbShowTcpMgr
        '
        Me.cbShowTcpMgr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbShowTcpMgr.Location = New System.Drawing.Point(1, 146)
        Me.cbShowTcpMgr.Margin = New System.Windows.Forms.Padding(2)
        Me.cbShowTcpMgr.Name = "cbShowTcpMgr"
        Me.cbShowTcpMgr.Size = New System.Drawing.Size(268, 24)
        Me.cbShowTcpMgr.TabIndex = 4
        Me.cbShowTcpMgr.TabStop = False
        Me.cbShowTcpMgr.Text = "TCP manager"
        Me.cbShowTcpMgr.UseVisualStyleBackColor = True
        '
        'cbShowMsgWin
        '
        Me.cbShowMsgWin.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbShowMsgWin.Location = New System.Drawing.Point(1, 170)
        Me.cbShowMsgWin.Margin = New System.Windows.Forms.Padding(2)
        Me.cbShowMsgWin.Name = "cbShowMsgWin"
        Me.cbShowMsgWin.Size = New System.Drawing.Size(268, 24)
        Me.cbShowMsgWin.TabIndex = 5
        Me.cbShowMsgWin.TabStop = False
        Me.cbShowMsgWin.Text = "Messages"
        Me.cbShowMsgWin.UseVisualStyleBackColor = True
        '
        'chbUpdateTablesCyclically
        '
        Me.chbUpdateTablesCyclically.Checked = True
        Me.chbUpdateTablesCyclically.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbUpdateTablesCyclically.Location = New System.Drawing.Point(3, 200)
        Me.chbUpdateTablesCyclically.Name = "chbUpdateTablesCyclically"
        Me.chbUpdateTablesCyclically.Size = New System.Drawing.Size(266, 17)
        Me.chbUpdateTablesCyclically.TabIndex = 6
        Me.chbUpdateTablesCyclically.TabStop = False
        Me.chbUpdateTablesCyclically.Text = "Update tables cyclically"
        Me.chbUpdateTablesCyclically.UseVisualStyleBackColor = True
        '
        'labInstanceName
        '
        Me.labInstanceName.Location = New System.Drawing.Point(274, 4)
        Me.labInstanceName.Name = "labInstanceName"
        Me.labInstanceName.Size = New System.Drawing.Size(90, 16)
        Me.labInstanceName.TabIndex = 7
        Me.labInstanceName.Text = "Instance name:"
        Me.labInstanceName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbInstanceName
        '
        Me.tbInstanceName.Location = New System.Drawing.Point(366, 2)
        Me.tbInstanceName.Name = "tbInstanceName"
        Me.tbInstanceName.Size = New System.Drawing.Size(220, 20)
        Me.tbInstanceName.TabIndex = 8
        '
        'tbMsg
        '
        Me.tbMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbMsg.Location = New System.Drawing.Point(274, 26)
        Me.tbMsg.Multiline = True
        Me.tbMsg.Name = "tbMsg"
        Me.tbMsg.ReadOnly = True
        Me.tbMsg.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbMsg.Size = New System.Drawing.Size(434, 120)
        Me.tbMsg.TabIndex = 9
        Me.tbMsg.WordWrap = False
        '
        'tbLog
        '
        Me.tbLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbLog.Location = New System.Drawing.Point(274, 150)
        Me.tbLog.Multiline = True
        Me.tbLog.Name = "tbLog"
        Me.tbLog.ReadOnly = True
        Me.tbLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbLog.Size = New System.Drawing.Size(434, 124)
        Me.tbLog.TabIndex = 10
        Me.tbLog.WordWrap = False
        '
        'frmConfigBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(711, 277)
        Me.Controls.Add(Me.pbOemLogo)
        Me.Controls.Add(Me.cbShowLogWin)
        Me.Controls.Add(Me.cbShowSystemMonitor)
        Me.Controls.Add(Me.cbShowObjectMgr)
        Me.Controls.Add(Me.cbShowTcpMgr)
        Me.Controls.Add(Me.cbShowMsgWin)
        Me.Controls.Add(Me.chbUpdateTablesCyclically)
        Me.Controls.Add(Me.labInstanceName)
        Me.Controls.Add(Me.tbInstanceName)
        Me.Controls.Add(Me.tbMsg)
        Me.Controls.Add(Me.tbLog)
        Me.Name = "frmConfigBase"
        Me.Text = " Configuration and Monitoring"
        CType(Me.pbOemLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pbOemLogo As System.Windows.Forms.PictureBox
    Friend WithEvents cbShowLogWin As System.Windows.Forms.Button
    Friend WithEvents cbShowSystemMonitor As System.Windows.Forms.Button
    Friend WithEvents cbShowObjectMgr As System.Windows.Forms.Button
    Friend WithEvents cbShowTcpMgr As System.Windows.Forms.Button
    Friend WithEvents cbShowMsgWin As System.Windows.Forms.Button
    Friend WithEvents chbUpdateTablesCyclically As System.Windows.Forms.CheckBox
    Friend WithEvents labInstanceName As System.Windows.Forms.Label
    Friend WithEvents tbInstanceName As System.Windows.Forms.TextBox
    Friend WithEvents tbMsg As System.Windows.Forms.TextBox
    Friend WithEvents tbLog As System.Windows.Forms.TextBox
End Class
