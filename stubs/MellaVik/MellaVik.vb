' Stand-in for the vendor's MellaVik application framework: the module that the parts call for
' messages, application status, conversions and small file helpers. Only the members the parts
' use are here.
Imports System.IO
Imports System.Threading

Partial Public Module MellaVik

#Region "Enums and constants"
   ''' <summary>
   ''' Message levels. The parts name the same level in several ways; the names stand side by side.
   ''' </summary>
   Public Enum MSGLEVEL As Integer
      eTrace = 0
      eDebug = 0
      mlDbgInfo = 0
      INFO = 1
      miINFO = 1
      information = 1
      infoOk = 1
      notice = 1
      evInfo = 1
      MSGlevInfo = 1
      mlInformation = 1
      warning = 2
      evWarning = 2
      WARN = 2
      MSGlevWarn = 2
      MSGWARN = 2
      miACKNOWLEDGE = 2
      warnHigh = 3
      Alarm = 3
      MSGLEV_3_SYSTEM = 4
      eLowError = 4
      L8 = 4
      [Error] = 5
      Err = 5
      mlErr = 5
      evError = 5
      MSGlevErr = 5
      miFAIL = 5
      mlSuperError = 6
      fatal = 6
      errmsg = 6
      MSGSEVERE = 6
      msgCRIT = 6
   End Enum

   Public Const ACCMSGLVL_INFO As MSGLEVEL = MSGLEVEL.INFO
   Public Const ACCMSGLVL_WRN As MSGLEVEL = MSGLEVEL.warning
   Public Const M_LOGONLY As MSGLEVEL = MSGLEVEL.eTrace
   Public Const M_DEBUG_TCP As MSGLEVEL = MSGLEVEL.eDebug
   Public Const MideVia_MsgLevel_Info As MSGLEVEL = MSGLEVEL.INFO
   Public Const MideVia_MsgLevel_Error As MSGLEVEL = MSGLEVEL.Error
   Public Const MideVia_MsgLevel_ProgError As MSGLEVEL = MSGLEVEL.fatal

   ''' <summary>
   ''' How a message is to be acknowledged.
   ''' </summary>
   Public Enum MSG_ACCEPTSTAT As Integer
      MSGacceptAuto = 0
      MSGACCEPT_AUTO = 0
      masDefault = 0
      alwayswrite = 1
      eNotCriticalStop = 2
      eRedOkButton = 3
      masLogOnly = 4
   End Enum

   Public Enum APPSTATUS As Integer
      INIT = 0
      READY = 1
      RUN = 1
      AS_RUNNING = 1
      AppTerminating = 2
   End Enum

   Public Enum LOGLEVEL As Integer
      ERR02 = 2
      ERR03 = 3
   End Enum

   Public Enum eNetVersion As Integer
      v4_8 = 528040
   End Enum
#End Region

#Region "Events"
   Public Event evMsg(ByVal sender As Object, ByRef e As MsgEventArgs)
   Public Event evTerminate(ByVal sCause As String)
#End Region

#Region "Instances"
   Private ReadOnly m_oLogMgr As New cLogMgr
   Private ReadOnly m_oTimerMgr As New frmTimerMgr
   Private m_oObjectMgr As frmObjectMgr
   Private m_oCmdLineArgs As cStringList
   Private ReadOnly m_oLanguageSpecifier As New cLanguageSpecifier

   Public ReadOnly Property LogMgr As cLogMgr
      Get
         Return m_oLogMgr
      End Get
   End Property

   Public ReadOnly Property TimerMgr As frmTimerMgr
      Get
         Return m_oTimerMgr
      End Get
   End Property

   ''' <summary>
   ''' The window listing the live objects; a closed one is made anew.
   ''' </summary>
   Public ReadOnly Property ObjectMgr As frmObjectMgr
      Get
         If m_oObjectMgr Is Nothing OrElse m_oObjectMgr.IsDisposed Then m_oObjectMgr = New frmObjectMgr
         Return m_oObjectMgr
      End Get
   End Property

   ''' <summary>
   ''' The command line: GetItem(0) is the program, GetItem(1..) the arguments, GetValue reads key=value arguments.
   ''' </summary>
   Public ReadOnly Property MideVia_CmdLineArgs As cStringList
      Get
         If m_oCmdLineArgs Is Nothing Then m_oCmdLineArgs = New cStringList(Environment.GetCommandLineArgs())
         Return m_oCmdLineArgs
      End Get
   End Property

   Public ReadOnly Property MideVia_LanguageSpecifier As cLanguageSpecifier
      Get
         Return m_oLanguageSpecifier
      End Get
   End Property
#End Region

#Region "Application status"
   Private m_eAppStatus As APPSTATUS = APPSTATUS.INIT
   Private m_sAppFamily As String = ""
   Private m_sLanguagePath As String = ""
   Private m_sOemLogoPath As String = ""
   Private m_oUiContext As SynchronizationContext

   Public ReadOnly Property MideVia_AppStatus As APPSTATUS
      Get
         Return m_eAppStatus
      End Get
   End Property

   Public Property MideVia_SilentMode As Boolean = False

   Public ReadOnly Property MideVia_AppFamily As String
      Get
         Return If(Len(m_sAppFamily), m_sAppFamily, Application.CompanyName)
      End Get
   End Property

   Public ReadOnly Property MideVia_AppComponent As String
      Get
         Return Path.GetFileNameWithoutExtension(Application.ExecutablePath)
      End Get
   End Property

   Public ReadOnly Property MideVia_GetAppBits As Integer
      Get
         Return IntPtr.Size * 8
      End Get
   End Property

   ''' <summary>
   ''' Starts the framework on the UI thread. The culture and decimal separator are taken as they are.
   ''' </summary>
   Public Sub MideVia_Init(sAppFamily As String, sInstance As String, sCulture As String, bHideSplash As Boolean, sDecimalSeparator As String, oSplash As Object)
      m_sAppFamily = sAppFamily
      m_oUiContext = SynchronizationContext.Current
      m_eAppStatus = APPSTATUS.INIT
   End Sub

   Public Sub MideVia_SetBasePathes(sLanguagePath As String, sDataPath As String, sOemLogoPath As String)
      m_sLanguagePath = sLanguagePath
      m_sOemLogoPath = sOemLogoPath
   End Sub

   Public Sub MideVia_AppIsRunning()
      m_eAppStatus = APPSTATUS.READY
   End Sub

   ''' <summary>
   ''' Raises evTerminate once; later calls do nothing.
   ''' </summary>
   Public Sub MideVia_Terminate(sCause As String)
      If m_eAppStatus = APPSTATUS.AppTerminating Then Exit Sub
      m_eAppStatus = APPSTATUS.AppTerminating
      RaiseEvent evTerminate(sCause)
   End Sub

   ''' <summary>
   ''' True when the runtime is at least the asked framework version (Mono counts as 4.8).
   ''' </summary>
   Public Function MideVia_CheckNetVersion(eVersion As eNetVersion, bShowMsg As Boolean) As Boolean
      Dim bOk As Boolean = Environment.Version.Major >= 4
      If Not bOk AndAlso bShowMsg Then MsgBox(".NET Framework " & eVersion.ToString & " is required.")
      Return bOk
   End Function
#End Region

#Region "Messages"
   ''' <summary>
   ''' Raises evMsg on the UI thread. A message that no handler processed goes into the log.
   ''' </summary>
   Public Function MideVia_Msg(oSender As Object, eLevel As MSGLEVEL, sModule As String, sMsg As String,
                               Optional sAction As String = "", Optional oX As Object = Nothing, Optional sDetails As String = "",
                               Optional sMsgId As String = "", Optional eAccept As MSG_ACCEPTSTAT = MSG_ACCEPTSTAT.MSGacceptAuto,
                               Optional bLog As Boolean = True, Optional bShownAsMsgBox As Boolean = True) As Boolean
      Dim e As New MsgEventArgs With {.eMsgLevel = eLevel, .sModule = If(sModule, ""), .sMsg = If(sMsg, ""), .sAction = If(sAction, ""), .sDetails = If(sDetails, ""), .sMsgId = If(sMsgId, "")}
      Dim oRaise As SendOrPostCallback = Sub(o)
                                            RaiseEvent evMsg(oSender, e)
                                            If Not e.bProcessed AndAlso bLog Then
                                               LogMgr.LogMsg(oSender, MideVia_GetMsgLevelTxt(eLevel) & "@" & e.sModule & ": " & e.sMsg & If(e.sAction.Length = 0, "", ", " & e.sAction), eLevel)
                                            End If
                                         End Sub
      If m_oUiContext Is Nothing OrElse SynchronizationContext.Current Is m_oUiContext Then
         oRaise(Nothing)
         Return e.bProcessed
      End If
      m_oUiContext.Post(oRaise, Nothing)
      Return True
   End Function

   Public Function MideVia_GetMsgLevelTxt(eLevel As MSGLEVEL) As String
      Select Case eLevel
         Case MSGLEVEL.eTrace : Return "Debug"
         Case MSGLEVEL.INFO : Return "Info"
         Case MSGLEVEL.warning : Return "Warning"
         Case MSGLEVEL.warnHigh : Return "Alarm"
         Case MSGLEVEL.MSGLEV_3_SYSTEM : Return "System error"
         Case MSGLEVEL.Error : Return "Error"
         Case Else : Return "Fatal error"
      End Select
   End Function

   ''' <summary>
   ''' The text of a text id: no language files are loaded, so the default text, with %0, %1 ... replaced by the arguments.
   ''' </summary>
   Public Function MultiLang_Text(iId As Integer, sDefault As String, ParamArray asArgs() As String) As String
      Dim sText As String = If(sDefault, "")
      For i As Integer = asArgs.Length - 1 To 0 Step -1
         sText = sText.Replace("%" & i, asArgs(i))
      Next
      Return sText
   End Function
#End Region

#Region "Windows"
   ''' <summary>
   ''' Shows a form; negative positions count from the right and bottom of the screen's working area.
   ''' </summary>
   Public Sub MideVia_Display(oForm As Form, bShow As Boolean, iX As Integer, iY As Integer, bModal As Boolean)
      If Not bShow Then
         oForm.Hide()
         Exit Sub
      End If
      Dim oArea As Rectangle = Screen.PrimaryScreen.WorkingArea
      oForm.StartPosition = FormStartPosition.Manual
      oForm.Location = New Point(If(iX < 0, Math.Max(0, oArea.Right - oForm.Width + iX), iX), If(iY < 0, Math.Max(0, oArea.Bottom - oForm.Height + iY), iY))
      If bModal Then
         oForm.ShowDialog()
      Else
         oForm.Show()
         oForm.BringToFront()
      End If
   End Sub

   Public Function MideVia_IsFormLoaded(sFormName As String) As Boolean
      For Each oForm As Form In Application.OpenForms
         If oForm.Name = sFormName Then Return True
      Next
      Return False
   End Function
#End Region

#Region "Files"
   ''' <summary>
   ''' Writes the bytes; sError tells why it failed, else it is "".
   ''' </summary>
   Public Sub MideVia_FileWrite(aby As Byte(), sPath As String, bCreateDirectory As Boolean, bShare As Boolean, eMode As FileMode, ByRef sError As String)
      sError = ""
      Try
         Dim sDir As String = Path.GetDirectoryName(Path.GetFullPath(sPath))
         If bCreateDirectory AndAlso Not Directory.Exists(sDir) Then Directory.CreateDirectory(sDir)
         Using oStream As New FileStream(sPath, eMode, FileAccess.Write, If(bShare, FileShare.ReadWrite, FileShare.None))
            oStream.Write(aby, 0, aby.Length)
         End Using
      Catch ex As Exception
         sError = ex.Message
      End Try
   End Sub

   ''' <summary>
   ''' Writes a new alarm file, named by the time, into the folder.
   ''' </summary>
   Public Function MideVia_CreateAlarmFile(sDir As String, sText As String) As String
      Return WriteStatusFile(sDir, "Alarm_" & Now.ToString("yyyyMMdd_HHmmss_fff") & ".txt", sText)
   End Function

   ''' <summary>
   ''' Writes the routine call file, which says when the next call is due; returns its path, or "" on failure.
   ''' </summary>
   Public Function MideVia_CreateRoutineCallFile(sDir As String, sText As String, iIntervalSeconds As Integer) As String
      Return WriteStatusFile(sDir, "RoutineCall.txt", sText & vbCrLf & "Time=" & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbCrLf & "Next=" & Now.AddSeconds(iIntervalSeconds).ToString("yyyy-MM-dd HH:mm:ss"))
   End Function

   Private Function WriteStatusFile(sDir As String, sFileName As String, sText As String) As String
      If Len(sDir) = 0 Then Return ""
      Try
         Directory.CreateDirectory(sDir)
         Dim sPath As String = Path.Combine(sDir, sFileName)
         File.WriteAllText(sPath, sText)
         Return sPath
      Catch ex As Exception
         Return ""
      End Try
   End Function
#End Region

End Module

''' <summary>
''' A message as evMsg hands it on; a handler sets bProcessed.
''' </summary>
Public Class MsgEventArgs
   Public eMsgLevel As MSGLEVEL
   Public sModule As String = ""
   Public sMsg As String = ""
   Public sAction As String = ""
   Public sDetails As String = ""
   Public sMsgId As String = ""
   Public bProcessed As Boolean = False
End Class

''' <summary>
''' The language in use, e.g. for the manual's file name.
''' </summary>
Public Class cLanguageSpecifier
   Public ReadOnly Property LanguageTag As String
      Get
         Return Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName
      End Get
   End Property
End Class
