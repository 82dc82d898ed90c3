<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWhiteList
    Inherits MellaVik.MideViaForm

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWhiteList))
        Me.cbOk = New System.Windows.Forms.Button()
        Me.cbCancel = New System.Windows.Forms.Button()
        Me.tbWhiteList = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.labStatus = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cbOk
        '
        Me.cbOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cbOk.Image = CType(resources.GetObject("cbOk.Image"), System.Drawing.Image)
        Me.cbOk.Location = New System.Drawing.Point(299, 174)
        Me.cbOk.Name = "cbOk"
        Me.cbOk.Size = New System.Drawing.Size(120, 30)
        Me.cbOk.TabIndex = 0
        Me.cbOk.Tag = "#32#"
        Me.cbOk.Text = "Apply"
        Me.cbOk.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbOk.UseVisualStyleBackColor = False
        '
        'cbCancel
        '
        Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbCancel.Image = CType(resources.GetObject("cbCancel.Image"), System.Drawing.Image)
        Me.cbCancel.Location = New System.Drawing.Point(2, 174)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(120, 30)
        Me.cbCancel.TabIndex = 1
        Me.cbCancel.Tag = "#31#"
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cbCancel.UseVisualStyleBackColor = False
        '
        'tbWhiteList
        '
        Me.tbWhiteList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbWhiteList.Location = New System.Drawing.Point(0, 41)
        Me.tbWhiteList.Multiline = True
        Me.tbWhiteList.Name = "tbWhiteList"
        Me.tbWhiteList.Size = New System.Drawing.Size(421, 88)
        Me.tbWhiteList.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(0, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(422, 42)
        Me.Label1.TabIndex = 3
        Me.Label1.Tag = "#30#:"
        Me.Label1.Text = "Wenn Sie in folgender Liste mindestens eine IP-Adresse eingeben, werden Verbindung" & _
    "en zu diesem Client ausschließlich von den hier aufgeführten IP-Adressen aus zuge" & _
    "lassen:"
        '
        'labStatus
        '
        Me.labStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labStatus.Location = New System.Drawing.Point(0, 130)
        Me.labStatus.Name = "labStatus"
        Me.labStatus.Size = New System.Drawing.Size(421, 48)
        Me.labStatus.TabIndex = 4
        Me.labStatus.Text = "-"
        '
        'frmWhiteList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(421, 206)
        Me.Controls.Add(Me.tbWhiteList)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbCancel)
        Me.Controls.Add(Me.cbOk)
        Me.Controls.Add(Me.labStatus)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmWhiteList"
        Me.Tag = "#29#"
        Me.Text = "WhiteList - Liste der freigegebenen IP-Adressen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbOk As System.Windows.Forms.Button
    Friend WithEvents cbCancel As System.Windows.Forms.Button
    Friend WithEvents tbWhiteList As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents labStatus As System.Windows.Forms.Label
End Class
