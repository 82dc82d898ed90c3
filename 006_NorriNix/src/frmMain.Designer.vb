<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cbGetInfo = New System.Windows.Forms.Button()
        Me.nudPort = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbResult = New System.Windows.Forms.TextBox()
        Me.cobTransportProtocol = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.nudRepeatTimeSec = New System.Windows.Forms.NumericUpDown()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.panStatus = New System.Windows.Forms.Panel()
        Me.chbLogging = New System.Windows.Forms.CheckBox()
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRepeatTimeSec, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cbGetInfo
        '
        Me.cbGetInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbGetInfo.Location = New System.Drawing.Point(161, 1)
        Me.cbGetInfo.Name = "cbGetInfo"
        Me.cbGetInfo.Size = New System.Drawing.Size(116, 27)
        Me.cbGetInfo.TabIndex = 0
        Me.cbGetInfo.Text = "Get Info"
        Me.cbGetInfo.UseVisualStyleBackColor = True
        '
        'nudPort
        '
        Me.nudPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudPort.Location = New System.Drawing.Point(98, 2)
        Me.nudPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPort.Name = "nudPort"
        Me.nudPort.Size = New System.Drawing.Size(58, 26)
        Me.nudPort.TabIndex = 1
        Me.nudPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudPort.Value = New Decimal(New Integer() {23, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(63, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Port"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbResult
        '
        Me.tbResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbResult.Location = New System.Drawing.Point(-1, 28)
        Me.tbResult.Multiline = True
        Me.tbResult.Name = "tbResult"
        Me.tbResult.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbResult.Size = New System.Drawing.Size(802, 106)
        Me.tbResult.TabIndex = 3
        '
        'cobTransportProtocol
        '
        Me.cobTransportProtocol.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cobTransportProtocol.FormattingEnabled = True
        Me.cobTransportProtocol.Items.AddRange(New Object() {"TCP", "UDP"})
        Me.cobTransportProtocol.Location = New System.Drawing.Point(1, 2)
        Me.cobTransportProtocol.Name = "cobTransportProtocol"
        Me.cobTransportProtocol.Size = New System.Drawing.Size(69, 26)
        Me.cobTransportProtocol.TabIndex = 4
        Me.cobTransportProtocol.Text = "TCP"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(267, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 17)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "every"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(374, 7)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "seconds"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'nudRepeatTimeSec
        '
        Me.nudRepeatTimeSec.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudRepeatTimeSec.Location = New System.Drawing.Point(315, 5)
        Me.nudRepeatTimeSec.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.nudRepeatTimeSec.Name = "nudRepeatTimeSec"
        Me.nudRepeatTimeSec.Size = New System.Drawing.Size(58, 21)
        Me.nudRepeatTimeSec.TabIndex = 1
        Me.nudRepeatTimeSec.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'panStatus
        '
        Me.panStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panStatus.Location = New System.Drawing.Point(517, -3)
        Me.panStatus.Name = "panStatus"
        Me.panStatus.Size = New System.Drawing.Size(284, 33)
        Me.panStatus.TabIndex = 5
        '
        'chbLogging
        '
        Me.chbLogging.AutoSize = True
        Me.chbLogging.Checked = True
        Me.chbLogging.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbLogging.Location = New System.Drawing.Point(429, 8)
        Me.chbLogging.Name = "chbLogging"
        Me.chbLogging.Size = New System.Drawing.Size(82, 17)
        Me.chbLogging.TabIndex = 6
        Me.chbLogging.Text = "with logging"
        Me.chbLogging.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 133)
        Me.Controls.Add(Me.chbLogging)
        Me.Controls.Add(Me.tbResult)
        Me.Controls.Add(Me.panStatus)
        Me.Controls.Add(Me.nudPort)
        Me.Controls.Add(Me.cbGetInfo)
        Me.Controls.Add(Me.cobTransportProtocol)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.nudRepeatTimeSec)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = " NorriNix - Liefert aktuelle Informationen zu dem hier ausgewählen IP-P" & _
    "ort"
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRepeatTimeSec, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbGetInfo As System.Windows.Forms.Button
    Friend WithEvents nudPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbResult As System.Windows.Forms.TextBox
    Friend WithEvents cobTransportProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nudRepeatTimeSec As System.Windows.Forms.NumericUpDown
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents panStatus As System.Windows.Forms.Panel
    Friend WithEvents chbLogging As System.Windows.Forms.CheckBox

End Class
