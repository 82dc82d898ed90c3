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
      Me.tbPath = New System.Windows.Forms.TextBox()
      Me.cbWatch = New System.Windows.Forms.Button()
      Me.Label1 = New System.Windows.Forms.Label()
      Me.tbFileContent = New System.Windows.Forms.TextBox()
      Me.cbShowLog = New System.Windows.Forms.Button()
      Me.Label2 = New System.Windows.Forms.Label()
      Me.tbTemplate = New System.Windows.Forms.TextBox()
      Me.cbObjMgr = New System.Windows.Forms.Button()
      Me.cbActiveFileMgr = New System.Windows.Forms.Button()
      Me.Label3 = New System.Windows.Forms.Label()
      Me.Label4 = New System.Windows.Forms.Label()
      Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
      Me.comboEncoding = New MellaVik.ctlEncodingSelector()
      Me.rbSec = New System.Windows.Forms.RadioButton()
      Me.rbAes = New System.Windows.Forms.RadioButton()
      Me.tbKey = New MellaVik.ctlSecurePwdEdit()
      Me.SuspendLayout()
      '
      'tbPath
      '
      Me.tbPath.AllowDrop = True
      Me.tbPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.tbPath.Location = New System.Drawing.Point(81, 1)
      Me.tbPath.Name = "tbPath"
      Me.tbPath.Size = New System.Drawing.Size(299, 20)
      Me.tbPath.TabIndex = 0
      '
      'cbWatch
      '
      Me.cbWatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cbWatch.Location = New System.Drawing.Point(380, 0)
      Me.cbWatch.Name = "cbWatch"
      Me.cbWatch.Size = New System.Drawing.Size(55, 22)
      Me.cbWatch.TabIndex = 1
      Me.cbWatch.Text = "Watch"
      Me.ToolTip1.SetToolTip(Me.cbWatch, "Read file content and watch for any changes")
      Me.cbWatch.UseVisualStyleBackColor = True
      '
      'Label1
      '
      Me.Label1.Location = New System.Drawing.Point(-20, 1)
      Me.Label1.Name = "Label1"
      Me.Label1.Size = New System.Drawing.Size(101, 18)
      Me.Label1.TabIndex = 2
      Me.Label1.Text = "Path:"
      Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'tbFileContent
      '
      Me.tbFileContent.AllowDrop = True
      Me.tbFileContent.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.tbFileContent.Location = New System.Drawing.Point(0, 86)
      Me.tbFileContent.Multiline = True
      Me.tbFileContent.Name = "tbFileContent"
      Me.tbFileContent.ScrollBars = System.Windows.Forms.ScrollBars.Both
      Me.tbFileContent.Size = New System.Drawing.Size(489, 313)
      Me.tbFileContent.TabIndex = 3
      Me.ToolTip1.SetToolTip(Me.tbFileContent, "Content of watched file; any changes will be stored immediately!")
      '
      'cbShowLog
      '
      Me.cbShowLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cbShowLog.Location = New System.Drawing.Point(434, 0)
      Me.cbShowLog.Name = "cbShowLog"
      Me.cbShowLog.Size = New System.Drawing.Size(55, 22)
      Me.cbShowLog.TabIndex = 4
      Me.cbShowLog.Text = "Log"
      Me.ToolTip1.SetToolTip(Me.cbShowLog, "Open logging window")
      Me.cbShowLog.UseVisualStyleBackColor = True
      '
      'Label2
      '
      Me.Label2.Location = New System.Drawing.Point(-20, 22)
      Me.Label2.Name = "Label2"
      Me.Label2.Size = New System.Drawing.Size(101, 18)
      Me.Label2.TabIndex = 6
      Me.Label2.Text = "Template:"
      Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'tbTemplate
      '
      Me.tbTemplate.AllowDrop = True
      Me.tbTemplate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.tbTemplate.Location = New System.Drawing.Point(81, 22)
      Me.tbTemplate.Name = "tbTemplate"
      Me.tbTemplate.Size = New System.Drawing.Size(299, 20)
      Me.tbTemplate.TabIndex = 5
      '
      'cbObjMgr
      '
      Me.cbObjMgr.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cbObjMgr.Location = New System.Drawing.Point(380, 21)
      Me.cbObjMgr.Name = "cbObjMgr"
      Me.cbObjMgr.Size = New System.Drawing.Size(55, 22)
      Me.cbObjMgr.TabIndex = 7
      Me.cbObjMgr.Text = "Obj"
      Me.ToolTip1.SetToolTip(Me.cbObjMgr, "Open ObjectManager window")
      Me.cbObjMgr.UseVisualStyleBackColor = True
      '
      'cbActiveFileMgr
      '
      Me.cbActiveFileMgr.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cbActiveFileMgr.Location = New System.Drawing.Point(434, 21)
      Me.cbActiveFileMgr.Name = "cbActiveFileMgr"
      Me.cbActiveFileMgr.Size = New System.Drawing.Size(55, 22)
      Me.cbActiveFileMgr.TabIndex = 8
      Me.cbActiveFileMgr.Text = "AFM"
      Me.ToolTip1.SetToolTip(Me.cbActiveFileMgr, "Open ActiveFileManager window")
      Me.cbActiveFileMgr.UseVisualStyleBackColor = True
      '
      'Label3
      '
      Me.Label3.Location = New System.Drawing.Point(-20, 43)
      Me.Label3.Name = "Label3"
      Me.Label3.Size = New System.Drawing.Size(101, 18)
      Me.Label3.TabIndex = 9
      Me.Label3.Text = "Key:"
      Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'Label4
      '
      Me.Label4.Location = New System.Drawing.Point(-20, 64)
      Me.Label4.Name = "Label4"
      Me.Label4.Size = New System.Drawing.Size(101, 18)
      Me.Label4.TabIndex = 11
      Me.Label4.Text = "Encoding:"
      Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'comboEncoding
      '
      Me.comboEncoding.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.comboEncoding.FormattingEnabled = True
      Me.comboEncoding.Location = New System.Drawing.Point(81, 64)
      Me.comboEncoding.Name = "comboEncoding"
      Me.comboEncoding.Size = New System.Drawing.Size(299, 21)
      Me.comboEncoding.TabIndex = 12
      Me.ToolTip1.SetToolTip(Me.comboEncoding, "Select table used for coding textual data")
      '
      'rbSec
      '
      Me.rbSec.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.rbSec.AutoSize = True
      Me.rbSec.Checked = True
      Me.rbSec.Location = New System.Drawing.Point(385, 44)
      Me.rbSec.Name = "rbSec"
      Me.rbSec.Size = New System.Drawing.Size(46, 17)
      Me.rbSec.TabIndex = 13
      Me.rbSec.TabStop = True
      Me.rbSec.Text = "SEC"
      Me.rbSec.UseVisualStyleBackColor = True
      '
      'rbAes
      '
      Me.rbAes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.rbAes.AutoSize = True
      Me.rbAes.Location = New System.Drawing.Point(437, 44)
      Me.rbAes.Name = "rbAes"
      Me.rbAes.Size = New System.Drawing.Size(46, 17)
      Me.rbAes.TabIndex = 13
      Me.rbAes.Text = "AES"
      Me.rbAes.UseVisualStyleBackColor = True
      '
      'tbKey
      '
      Me.tbKey.AllowDrop = True
      Me.tbKey.AllowShow = True
      Me.tbKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.tbKey.Location = New System.Drawing.Point(81, 43)
      Me.tbKey.MaxLength = 0
      Me.tbKey.Name = "tbKey"
      Me.tbKey.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
      Me.tbKey.Size = New System.Drawing.Size(299, 20)
      Me.tbKey.TabIndex = 10
      Me.tbKey.ToolTipText = "This key will be used for SEC encryption / decryption of file content"
      '
      'frmMain
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(489, 399)
      Me.Controls.Add(Me.rbAes)
      Me.Controls.Add(Me.rbSec)
      Me.Controls.Add(Me.comboEncoding)
      Me.Controls.Add(Me.Label4)
      Me.Controls.Add(Me.tbKey)
      Me.Controls.Add(Me.Label3)
      Me.Controls.Add(Me.cbActiveFileMgr)
      Me.Controls.Add(Me.cbObjMgr)
      Me.Controls.Add(Me.Label2)
      Me.Controls.Add(Me.tbTemplate)
      Me.Controls.Add(Me.cbShowLog)
      Me.Controls.Add(Me.tbFileContent)
      Me.Controls.Add(Me.Label1)
      Me.Controls.Add(Me.cbWatch)
      Me.Controls.Add(Me.tbPath)
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.Name = "frmMain"
      Me.Text = " Melnorel FileWatcher"
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub

   Friend WithEvents tbPath As System.Windows.Forms.TextBox
   Friend WithEvents cbWatch As System.Windows.Forms.Button
   Friend WithEvents Label1 As System.Windows.Forms.Label
   Friend WithEvents tbFileContent As System.Windows.Forms.TextBox
   Friend WithEvents cbShowLog As System.Windows.Forms.Button
   Friend WithEvents Label2 As System.Windows.Forms.Label
   Friend WithEvents tbTemplate As System.Windows.Forms.TextBox
   Friend WithEvents cbObjMgr As System.Windows.Forms.Button
   Friend WithEvents cbActiveFileMgr As System.Windows.Forms.Button
   Friend WithEvents Label3 As System.Windows.Forms.Label
   Friend WithEvents tbKey As MellaVik.ctlSecurePwdEdit
   Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
   Friend WithEvents Label4 As System.Windows.Forms.Label
   Friend WithEvents comboEncoding As MellaVik.ctlEncodingSelector
   Friend WithEvents rbSec As System.Windows.Forms.RadioButton
   Friend WithEvents rbAes As System.Windows.Forms.RadioButton

End Class
