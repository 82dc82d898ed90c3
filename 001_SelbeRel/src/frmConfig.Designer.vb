<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmConfig
    Inherits frmConfigBase

  Public WithEvents cbRegInfo As System.Windows.Forms.Button
  Friend WithEvents chbAllowOnlyEncryptedConnections As System.Windows.Forms.CheckBox
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents tbRoutineCallIntervalMin As System.Windows.Forms.TextBox
  Friend WithEvents tbTargetDirForStatusMsgFiles As System.Windows.Forms.TextBox
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Public WithEvents cbReservedPorts As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
    Me.cbRegInfo = New System.Windows.Forms.Button()
    Me.chbAllowOnlyEncryptedConnections = New System.Windows.Forms.CheckBox()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.tbRoutineCallIntervalMin = New System.Windows.Forms.TextBox()
    Me.tbTargetDirForStatusMsgFiles = New System.Windows.Forms.TextBox()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.cbReservedPorts = New System.Windows.Forms.Button()
    CType(Me.pbOemLogo, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'cbRegInfo
    '
    Me.cbRegInfo.BackColor = System.Drawing.SystemColors.Control
    Me.cbRegInfo.Cursor = System.Windows.Forms.Cursors.Default
    Me.cbRegInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cbRegInfo.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cbRegInfo.Image = CType(resources.GetObject("cbRegInfo.Image"), System.Drawing.Image)
    Me.cbRegInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.cbRegInfo.Location = New System.Drawing.Point(1, 49)
    Me.cbRegInfo.Margin = New System.Windows.Forms.Padding(2)
    Me.cbRegInfo.Name = "cbRegInfo"
    Me.cbRegInfo.Size = New System.Drawing.Size(268, 24)
    Me.cbRegInfo.TabIndex = 182
    Me.cbRegInfo.TabStop = False
    Me.cbRegInfo.Tag = ""
    Me.cbRegInfo.Text = "Registration"
    Me.cbRegInfo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
    Me.cbRegInfo.UseVisualStyleBackColor = False
    '
    'chbAllowOnlyEncryptedConnections
    '
    Me.chbAllowOnlyEncryptedConnections.CheckAlign = System.Drawing.ContentAlignment.TopLeft
    Me.chbAllowOnlyEncryptedConnections.Checked = True
    Me.chbAllowOnlyEncryptedConnections.CheckState = System.Windows.Forms.CheckState.Checked
    Me.chbAllowOnlyEncryptedConnections.Location = New System.Drawing.Point(3, 231)
    Me.chbAllowOnlyEncryptedConnections.Name = "chbAllowOnlyEncryptedConnections"
    Me.chbAllowOnlyEncryptedConnections.Size = New System.Drawing.Size(269, 33)
    Me.chbAllowOnlyEncryptedConnections.TabIndex = 187
    Me.chbAllowOnlyEncryptedConnections.TabStop = False
    Me.chbAllowOnlyEncryptedConnections.Tag = "#26#"
    Me.chbAllowOnlyEncryptedConnections.Text = "Allow only encrypted connections from clients"
    Me.chbAllowOnlyEncryptedConnections.TextAlign = System.Drawing.ContentAlignment.TopLeft
    Me.chbAllowOnlyEncryptedConnections.UseVisualStyleBackColor = True
    '
    'Label6
    '
    Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.Label6.Location = New System.Drawing.Point(0, 295)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(190, 16)
    Me.Label6.TabIndex = 193
    Me.Label6.Tag = "#51#:"
    Me.Label6.Text = "Routinemeldungen Intervall [min]:"
    Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'tbRoutineCallIntervalMin
    '
    Me.tbRoutineCallIntervalMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.tbRoutineCallIntervalMin.Location = New System.Drawing.Point(188, 294)
    Me.tbRoutineCallIntervalMin.MaxLength = 5
    Me.tbRoutineCallIntervalMin.Name = "tbRoutineCallIntervalMin"
    Me.tbRoutineCallIntervalMin.Size = New System.Drawing.Size(42, 20)
    Me.tbRoutineCallIntervalMin.TabIndex = 192
    Me.tbRoutineCallIntervalMin.Tag = ";#51#"
    Me.tbRoutineCallIntervalMin.Text = "1"
    '
    'tbTargetDirForStatusMsgFiles
    '
    Me.tbTargetDirForStatusMsgFiles.AllowDrop = True
    Me.tbTargetDirForStatusMsgFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.tbTargetDirForStatusMsgFiles.Location = New System.Drawing.Point(422, 294)
    Me.tbTargetDirForStatusMsgFiles.Margin = New System.Windows.Forms.Padding(0)
    Me.tbTargetDirForStatusMsgFiles.Name = "tbTargetDirForStatusMsgFiles"
    Me.tbTargetDirForStatusMsgFiles.Size = New System.Drawing.Size(286, 20)
    Me.tbTargetDirForStatusMsgFiles.TabIndex = 194
    Me.tbTargetDirForStatusMsgFiles.Tag = ";#52#"
    '
    'Label4
    '
    Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.Label4.Location = New System.Drawing.Point(228, 295)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(197, 16)
    Me.Label4.TabIndex = 193
    Me.Label4.Tag = "#52#:"
    Me.Label4.Text = "Zielverzeichnis für Meldungsdateien:"
    Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'cbReservedPorts
    '
    Me.cbReservedPorts.BackColor = System.Drawing.SystemColors.Control
    Me.cbReservedPorts.Cursor = System.Windows.Forms.Cursors.Default
    Me.cbReservedPorts.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cbReservedPorts.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cbReservedPorts.Image = CType(resources.GetObject("cbReservedPorts.Image"), System.Drawing.Image)
    Me.cbReservedPorts.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.cbReservedPorts.Location = New System.Drawing.Point(1, 265)
    Me.cbReservedPorts.Margin = New System.Windows.Forms.Padding(2)
    Me.cbReservedPorts.Name = "cbReservedPorts"
    Me.cbReservedPorts.Size = New System.Drawing.Size(268, 24)
    Me.cbReservedPorts.TabIndex = 195
    Me.cbReservedPorts.TabStop = False
    Me.cbReservedPorts.Tag = "#58#;#59#"
    Me.cbReservedPorts.Text = "Reserved Ports"
    Me.cbReservedPorts.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
    Me.cbReservedPorts.UseVisualStyleBackColor = False
    '
    'frmConfig
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.ClientSize = New System.Drawing.Size(711, 321)
    Me.Controls.Add(Me.tbTargetDirForStatusMsgFiles)
    Me.Controls.Add(Me.tbRoutineCallIntervalMin)
    Me.Controls.Add(Me.cbReservedPorts)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.Label6)
    Me.Controls.Add(Me.cbRegInfo)
    Me.Controls.Add(Me.chbAllowOnlyEncryptedConnections)
    Me.Name = "frmConfig"
    Me.Text = " Configuration and Monitoring for BelriTec TCP Server"
    Me.Controls.SetChildIndex(Me.chbAllowOnlyEncryptedConnections, 0)
    Me.Controls.SetChildIndex(Me.pbOemLogo, 0)
    Me.Controls.SetChildIndex(Me.cbShowLogWin, 0)
    Me.Controls.SetChildIndex(Me.cbShowSystemMonitor, 0)
    Me.Controls.SetChildIndex(Me.cbShowObjectMgr, 0)
    Me.Controls.SetChildIndex(Me.cbShowTcpMgr, 0)
    Me.Controls.SetChildIndex(Me.cbShowMsgWin, 0)
    Me.Controls.SetChildIndex(Me.cbRegInfo, 0)
    Me.Controls.SetChildIndex(Me.Label6, 0)
    Me.Controls.SetChildIndex(Me.Label4, 0)
    Me.Controls.SetChildIndex(Me.cbReservedPorts, 0)
    Me.Controls.SetChildIndex(Me.tbRoutineCallIntervalMin, 0)
    Me.Controls.SetChildIndex(Me.tbTargetDirForStatusMsgFiles, 0)
    CType(Me.pbOemLogo, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
End Class
