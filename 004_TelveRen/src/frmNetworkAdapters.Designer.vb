<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmNetworkAdapters
	Inherits MellaVik.MideViaForm

	Private components As System.ComponentModel.IContainer

#Region "Windows Form Designer generated code "
	<DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNetworkAdapters))
		Me.lbNetworkAdapter = New System.Windows.Forms.ListBox
		Me.labHint = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'lbNetworkAdapter
		'
		Me.lbNetworkAdapter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lbNetworkAdapter.BackColor = System.Drawing.SystemColors.Window
		Me.lbNetworkAdapter.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.lbNetworkAdapter.Cursor = System.Windows.Forms.Cursors.Default
		Me.lbNetworkAdapter.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lbNetworkAdapter.IntegralHeight = False
		Me.lbNetworkAdapter.Location = New System.Drawing.Point(0, 80)
		Me.lbNetworkAdapter.Name = "lbNetworkAdapter"
		Me.lbNetworkAdapter.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lbNetworkAdapter.Size = New System.Drawing.Size(378, 105)
		Me.lbNetworkAdapter.TabIndex = 0
		'
		'labHint
		'
		Me.labHint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.labHint.BackColor = System.Drawing.SystemColors.Control
		Me.labHint.Cursor = System.Windows.Forms.Cursors.Default
		Me.labHint.ForeColor = System.Drawing.SystemColors.ControlText
		Me.labHint.Location = New System.Drawing.Point(0, 1)
		Me.labHint.Name = "labHint"
		Me.labHint.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.labHint.Size = New System.Drawing.Size(378, 78)
		Me.labHint.TabIndex = 1
		'
		'frmNetworkAdapters
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(378, 185)
		Me.Controls.Add(Me.lbNetworkAdapter)
		Me.Controls.Add(Me.labHint)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(4, 23)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmNetworkAdapters"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = " Verfügbare Netzwerkadapter - Auswahl IP-Adresse"
		Me.ResumeLayout(False)

	End Sub
	Public WithEvents lbNetworkAdapter As System.Windows.Forms.ListBox
	Public WithEvents labHint As System.Windows.Forms.Label
#End Region
End Class
