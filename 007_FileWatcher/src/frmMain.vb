' A Windows Forms tool that shows and edits the content of one watched file. StartWatch builds a
' cActiveFileString from the path, template, encoding, key and encryption choice on the form. The
' watcher's evContentValid and evFileChanged events copy the content into tbFileContent, and edits
' made there are written back to FileContent. Two flags shared across the handlers control that
' write-back. Startup fills the fields from command line items 1 to 3 and starts watching at once
' if a path was given.
Imports MellaVik
Imports MellaVik.MellaVik
Imports AccFileMgr
Imports AccFileMgr.AccFileMgr

Public Class frmMain

#Region "Members"
   Private WithEvents m_oFileWatcher As AccFileMgr.cActiveFileString
   ''' <summary>
   ''' Set while the form itself assigns tbFileContent, so its TextChanged handler does not echo the
   ''' file's own content back into the watcher.
   ''' </summary>
   Private m_bDisableGuiEvents As Boolean = False
   ''' <summary>
   ''' False from StartWatch until evContentValid, so the box emptied in StartWatch is never written
   ''' into the newly watched file.
   ''' </summary>
   Private m_bFileContentCanBeWritten As Boolean = False
#End Region

#Region "Main Form Startup"
   Private Sub Main_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
      MideVia_Terminate("Main form closed")
   End Sub

   Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      AddHandler LogMgr.evWriteLogFile, AddressOf LogHandler
      LogMgr.InitLogMgr(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      LogMgr.SetLogPathes("", "", "")
      MideVia_Init("Test", "0", "de-DE", False, ",", Nothing)
      cMultipointFileX.MPF_Init("", True, 20UI)
      ' Item 1 is the file path, item 2 the template and item 3 the key; surrounding double quotes
      ' are stripped from the two paths only.
      tbPath.Text = MideVia_CmdLineArgs.GetItem(1).Trim(""""c)
      tbTemplate.Text = MideVia_CmdLineArgs.GetItem(2).Trim(""""c)
      tbKey.Text = MideVia_CmdLineArgs.GetItem(3)
      MideVia_AppIsRunning()
      AddHandler MellaVik.MellaVik.evTerminate, AddressOf TerminateHandler
      ' Len returns an Integer that converts to Boolean, so any non-empty path starts watching
      ' right away.
      If Len(tbPath.Text) Then
         StartWatch
      End If
      Text = " FileWatcher " & ProductVersion.ToString & " x" & If(MellaVik.MellaVik.MideVia_GetAppBits = 64, "64", "86") & " - überwacht den Inhalt von Dateien"
   End Sub


   ''' <summary>
   ''' Handles the library's terminate event: it disposes the watcher and shuts down the multipoint
   ''' file subsystem before closing both windows, then End stops the process.
   ''' </summary>
   Private Sub TerminateHandler(sCause As String)
      cObjectMgr.DisposeObj(m_oFileWatcher)
      cMultipointFileX.MPF_Shutdown()
      frmLogWin.Close()
      Close()
      End
   End Sub

   Private Sub LogHandler(ByRef sLogEntry As String, ByRef sLogFilePathName As String, ByRef bProcessed As Boolean, ByRef bSuccess As Boolean)
      ' While terminating, entries are not sent to the log window and the ByRef flags are left
      ' unchanged.
      If MideVia_AppStatus = APPSTATUS.AppTerminating Then
         Exit Sub
      End If
      frmLogWin.LogMsg(sLogEntry)
      bProcessed = True
      bSuccess = True
   End Sub
#End Region

#Region "Button Clicks"
#Region "Tool Bar Buttons"
   Private Sub cbWatch_Click(sender As Object, e As EventArgs) Handles cbWatch.Click
      StartWatch()
   End Sub
   Private Sub cbShowLog_Click(sender As Object, e As EventArgs) Handles cbShowLog.Click
      MideVia_Display(frmLogWin, True, -50, -10, False)
   End Sub
   Private Sub cbObjMgr_Click(sender As Object, e As EventArgs) Handles cbObjMgr.Click
      MideVia_Display(ObjectMgr, True, -50, -10, False)
   End Sub
   Private Sub cbActiveFileMgr_Click(sender As Object, e As EventArgs) Handles cbActiveFileMgr.Click
      MideVia_Display(ActiveFileMgr, True, -50, -10, False)
   End Sub
   Private Sub tbKey_TextChanged(Sender As Object, e As EventArgs) Handles tbKey.TextChanged
      tbKey.BackColor = SystemColors.Window
      ' Checked only with AES selected: red when the text yields no bytes, lime otherwise; the
      ' normal window colour stays when AES is off or the box is empty.
      If rbAes.Checked AndAlso Len(tbKey.Text) Then
         Dim abyKey As Byte() = MellaVik.MellaVik.MideVia_String2ByteArray(tbKey.Text)
         tbKey.BackColor = If(abyKey Is Nothing OrElse abyKey.Length = 0, Color.Red, Color.Lime)
      End If
   End Sub
   Private Sub tbKey_KeyUp(Sender As Object, e As KeyEventArgs) Handles tbKey.KeyUp
      Select Case e.KeyCode
         Case Keys.F1
            If rbAes.Checked Then
               MsgBox("Binary code for AES key can be defined in one of the following formats:" & vbCr &
                      "  0xC0FFA2D7... Hexadecimal defined bytes" & vbCr &
                      "  120, 72, 123, ...  Bytes as comma separated uint8 values €{0-255}" & vbCr &
                      "  UTF8:abcde!$_%....  String encoded with UTF8" & vbCr &
                      "  other string encoding:...  String with other encoding" & vbCr &
                      "  Base64:...  Base64 coded binary data")
            End If
      End Select
   End Sub
#End Region

#Region "Content Control"
   Private Sub tbFileContent_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles tbFileContent.DragOver, tbPath.DragOver, tbTemplate.DragOver
      e.Effect = DragDropEffects.All
   End Sub


   ''' <summary>
   ''' Only the first dropped file is used; a drop on the content box or the path box replaces the
   ''' watched path and restarts the watch.
   ''' </summary>
   Private Sub DragDropHandler(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles tbFileContent.DragDrop, tbPath.DragDrop
      Dim StrCol As Specialized.StringCollection = DirectCast(e.Data, DataObject).GetFileDropList()
      If StrCol.Count = 0 Then
         Exit Sub
      End If
      tbPath.Text = StrCol(0)
      StartWatch()
   End Sub

   Private Sub tbTemplate_DragDropHandler(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles tbTemplate.DragDrop
      Dim StrCol As Specialized.StringCollection = DirectCast(e.Data, DataObject).GetFileDropList()
      If StrCol.Count = 0 Then
         Exit Sub
      End If
      tbTemplate.Text = StrCol(0)
      StartWatch()
   End Sub

   Private Sub tbFileContent_TextChanged(sender As Object, e As EventArgs) Handles tbFileContent.TextChanged
      ' All three must hold: content already validated, the change coming from the user and not
      ' from the watcher events, and a live watcher.
      If m_bFileContentCanBeWritten AndAlso Not m_bDisableGuiEvents AndAlso m_oFileWatcher IsNot Nothing Then
         m_oFileWatcher.FileContent = tbFileContent.Text
      End If
   End Sub

   ''' <summary>
   ''' On the first valid read the box is filled under the suppress flag, then write-back is enabled
   ''' and the path turns from yellow to lime.
   ''' </summary>
   Private Sub m_oFileWatcher_evContentValid(sender As AccFileMgr.cActiveFile) Handles m_oFileWatcher.evContentValid
      m_bDisableGuiEvents = True
      tbFileContent.Text = m_oFileWatcher.FileContent
      m_bDisableGuiEvents = False
      m_bFileContentCanBeWritten = True
      tbPath.BackColor = Color.Lime
   End Sub


   ''' <summary>
   ''' Later changes refresh the box under the suppress flag so the new text is not written back.
   ''' </summary>
   Private Sub m_oFileWatcher_evFileChanged(sender As AccFileMgr.cActiveFile) Handles m_oFileWatcher.evFileChanged
      m_bDisableGuiEvents = True
      tbFileContent.Text = m_oFileWatcher.FileContent
      m_bDisableGuiEvents = False
   End Sub

   ''' <summary>
   ''' Any existing watcher is marked for dispose and released before the new one is built; every
   ''' caller shown passes no argument, so bForceEncryption stays False.
   ''' </summary>
   Private Sub StartWatch(Optional bForceEncryption As Boolean = False)
      If m_oFileWatcher IsNot Nothing Then
         m_oFileWatcher.MarkForDispose()
         m_oFileWatcher = Nothing
      End If
      m_bFileContentCanBeWritten = False
      tbFileContent.Text = ""
      tbPath.BackColor = Color.Yellow
      ' With rbAes checked the AES128EAX method is chosen; otherwise AESGCM is used.
      Dim eEncrMethod As cEncryptOnDemand.eEncryptionMethod = If(rbAes.Checked, _
                                                                       cEncryptOnDemand.eEncryptionMethod.AES128EAX, _
                                                                       cEncryptOnDemand.eEncryptionMethod.AESGCM)
      m_oFileWatcher = New cActiveFileString(tbPath.Text, tbTemplate.Text, comboEncoding.Encoding, True, True, True, tbKey.Text, bForceEncryption, False, eEncrMethod)
   End Sub

#End Region
#End Region

End Class
