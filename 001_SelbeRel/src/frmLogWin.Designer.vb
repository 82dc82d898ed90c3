<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogWin
    Inherits MellaVik.MideViaForm

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogWin))
    Me.rtb = New MellaVik.AccRichTextBoxEx()
    Me.SuspendLayout()
    '
    'rtb
    '
    Me.rtb.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.rtb.Dock = System.Windows.Forms.DockStyle.Fill
    Me.rtb.Location = New System.Drawing.Point(0, 0)
    Me.rtb.MaxLength = 0
    Me.rtb.Name = "rtb"
    Me.rtb.ReadOnly = True
    Me.rtb.ScrollPos = New System.Drawing.Point(0, 0)
    Me.rtb.Size = New System.Drawing.Size(771, 391)
    Me.rtb.TabIndex = 0
    Me.rtb.Text = ""
    Me.rtb.WordWrap = False
    '
    'frmLogWin
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(771, 391)
    Me.Controls.Add(Me.rtb)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "frmLogWin"
    Me.Text = "Logging"
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents rtb As MellaVik.AccRichTextBoxEx
End Class
