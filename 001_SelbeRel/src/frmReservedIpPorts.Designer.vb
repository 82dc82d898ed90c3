<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReservedIpPorts
    Inherits MellaVik.MideViaForm

    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReservedIpPorts))
        Me.lbPortRanges = New System.Windows.Forms.ListBox()
        Me.tbPortSpec = New System.Windows.Forms.TextBox()
        Me.cbAdd = New MellaVik.ctlUnselectableButton()
        Me.cbDel = New MellaVik.ctlUnselectableButton()
        Me.cbClr = New MellaVik.ctlUnselectableButton()
        Me.cbInfo = New MellaVik.ctlUnselectableButton()
        Me.chbWhitelist = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'lbPortRanges
        '
        Me.lbPortRanges.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbPortRanges.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lbPortRanges.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbPortRanges.FormattingEnabled = True
        Me.lbPortRanges.IntegralHeight = False
        Me.lbPortRanges.ItemHeight = 16
        Me.lbPortRanges.Location = New System.Drawing.Point(0, 0)
        Me.lbPortRanges.Margin = New System.Windows.Forms.Padding(2)
        Me.lbPortRanges.Name = "lbPortRanges"
        Me.lbPortRanges.Size = New System.Drawing.Size(219, 227)
        Me.lbPortRanges.TabIndex = 0
        Me.lbPortRanges.Tag = ";#59#"
        '
        'tbPortSpec
        '
        Me.tbPortSpec.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbPortSpec.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbPortSpec.Location = New System.Drawing.Point(27, 229)
        Me.tbPortSpec.Margin = New System.Windows.Forms.Padding(2)
        Me.tbPortSpec.Name = "tbPortSpec"
        Me.tbPortSpec.Size = New System.Drawing.Size(140, 22)
        Me.tbPortSpec.TabIndex = 1
        Me.tbPortSpec.Tag = ";#59#"
        '
        'cbAdd
        '
        Me.cbAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbAdd.Image = CType(resources.GetObject("cbAdd.Image"), System.Drawing.Image)
        Me.cbAdd.Location = New System.Drawing.Point(2, 228)
        Me.cbAdd.Margin = New System.Windows.Forms.Padding(2)
        Me.cbAdd.Name = "cbAdd"
        Me.cbAdd.Size = New System.Drawing.Size(24, 24)
        Me.cbAdd.TabIndex = 2
        Me.cbAdd.TabStop = False
        Me.cbAdd.Tag = ";#72#"
        Me.cbAdd.UseVisualStyleBackColor = True
        '
        'cbDel
        '
        Me.cbDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbDel.Image = CType(resources.GetObject("cbDel.Image"), System.Drawing.Image)
        Me.cbDel.Location = New System.Drawing.Point(168, 228)
        Me.cbDel.Margin = New System.Windows.Forms.Padding(2)
        Me.cbDel.Name = "cbDel"
        Me.cbDel.Size = New System.Drawing.Size(24, 24)
        Me.cbDel.TabIndex = 3
        Me.cbDel.TabStop = False
        Me.cbDel.Tag = ";#73#"
        Me.cbDel.UseVisualStyleBackColor = True
        '
        'cbClr
        '
        Me.cbClr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbClr.Image = CType(resources.GetObject("cbClr.Image"), System.Drawing.Image)
        Me.cbClr.Location = New System.Drawing.Point(192, 228)
        Me.cbClr.Margin = New System.Windows.Forms.Padding(2)
        Me.cbClr.Name = "cbClr"
        Me.cbClr.Size = New System.Drawing.Size(24, 24)
        Me.cbClr.TabIndex = 7
        Me.cbClr.TabStop = False
        Me.cbClr.Tag = ";#74#"
        Me.cbClr.UseVisualStyleBackColor = True
        '
        'cbInfo
        '
        Me.cbInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbInfo.Image = CType(resources.GetObject("cbInfo.Image"), System.Drawing.Image)
        Me.cbInfo.Location = New System.Drawing.Point(168, 199)
        Me.cbInfo.Name = "cbInfo"
        Me.cbInfo.Size = New System.Drawing.Size(32, 28)
        Me.cbInfo.TabIndex = 182
        Me.cbInfo.TabStop = False
        Me.cbInfo.Tag = ";#77#"
        Me.ToolTip1.SetToolTip(Me.cbInfo, "Display information for this application")
        Me.cbInfo.UseVisualStyleBackColor = False
        Me.cbInfo.Visible = False
        '
        'chbWhitelist
        '
        Me.chbWhitelist.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chbWhitelist.AutoSize = True
        Me.chbWhitelist.BackColor = System.Drawing.SystemColors.Window
        Me.chbWhitelist.Location = New System.Drawing.Point(100, 209)
        Me.chbWhitelist.Name = "chbWhitelist"
        Me.chbWhitelist.Size = New System.Drawing.Size(66, 17)
        Me.chbWhitelist.TabIndex = 183
        Me.chbWhitelist.TabStop = False
        Me.chbWhitelist.Tag = ";#75#"
        Me.chbWhitelist.Text = "Whitelist"
        Me.chbWhitelist.UseVisualStyleBackColor = False
        '
        'frmReservedIpPorts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(218, 254)
        Me.Controls.Add(Me.chbWhitelist)
        Me.Controls.Add(Me.cbInfo)
        Me.Controls.Add(Me.cbClr)
        Me.Controls.Add(Me.cbDel)
        Me.Controls.Add(Me.cbAdd)
        Me.Controls.Add(Me.tbPortSpec)
        Me.Controls.Add(Me.lbPortRanges)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReservedIpPorts"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "#58#"
        Me.Text = "Reservierte Ports"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents lbPortRanges As System.Windows.Forms.ListBox
    Private WithEvents tbPortSpec As System.Windows.Forms.TextBox
    Private WithEvents cbAdd As MellaVik.ctlUnselectableButton
    Private WithEvents cbDel As MellaVik.ctlUnselectableButton
    Private WithEvents cbClr As MellaVik.ctlUnselectableButton
    Private WithEvents cbInfo As MellaVik.ctlUnselectableButton
    Friend WithEvents chbWhitelist As CheckBox
End Class
