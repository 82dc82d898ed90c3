' Base main form that checks the framework version on construction and builds its caption from the
' executable name, version, bitness, instance name, host name and local IPv4 addresses. On first
' activation it initializes MPF and MellaVik once. Messages and log writes raised by MellaVik are
' routed to frmConfig, mapped to a log type, logged, and re-raised through evSendLogMsg for
' derived forms. Load fills the address list before UpdateCaption reads it. Activated sets
' m_bInit, and evDispose unhooks handlers and shuts MPF down only when that flag is set.
Imports System.Net
Imports System.Net.Sockets
Imports TelveRen
Imports System.Threading.Thread
Imports AccFileMgr.cMultipointFileX
Imports MellaVik
Imports System.Text

Public Class frmMainBase
    Inherits MideViaForm

#Region "Declarations"
  ''' <summary>
  ''' Set on first activation. It both prevents a second initialization and tells evDispose whether
  ''' cleanup is due.
  ''' </summary>
  Private m_bInit As Boolean = False
  ''' <summary>
  ''' Comma-separated IPv4 list, filled once in Load and reused by every later UpdateCaption call.
  ''' </summary>
  Private ReadOnly m_sbIpAddresses As New StringBuilder
#End Region

#Region "Class construction and destruction"
  Public Sub New()
    ' When the framework check fails, End terminates the process at once, before any form setup
    ' runs.
    If Not MideVia_CheckNetVersion(eNetVersion.v4_8, True) Then End
  End Sub
#End Region

#Region "Main Form - log file handling"

#Region "Member functions and events"
  Public Sub UpdateCaption()
    Dim sModulename As String = IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath)
    Dim sText As String = " " & Replace(sModulename, "_", " ") & " " & Application.ProductVersion.ToString() & " x" & If(MideVia_GetAppBits = 64, "64", "86") & " @ "

    Dim sComputerName As String = My.Forms.frmConfig.InstanceName

    Dim sHostName As String
    ' If the lookup throws, the host name becomes empty, so the caption ends in " on " with
    ' nothing after it unless the instance name is empty too.
    Try
      sHostName = Dns.GetHostName()
    Catch ex As Exception 'https://github.com/dotnet/core/issues/1387
      sHostName = ""
    End Try


    Text = sText & sComputerName & If(sComputerName = sHostName, "", " on " & sHostName) & " (" & m_sbIpAddresses.ToString() & ")"
  End Sub 'UpdateCaption
#End Region

  Private Sub frmMainBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim oHostAddresses As IPAddress()
    ' If resolution fails, the array is empty and the caption shows empty parentheses.
    Try
      oHostAddresses = Dns.GetHostAddresses(Dns.GetHostName())
    Catch ex As Exception
      oHostAddresses = {}
    End Try
    For x As Integer = 0 To oHostAddresses.Length - 1
      ' Only IPv4 addresses are kept; IPv6 entries are skipped.
      If oHostAddresses(x).AddressFamily = AddressFamily.InterNetwork Then
        If m_sbIpAddresses.Length <> 0 Then m_sbIpAddresses.Append(",")

        m_sbIpAddresses.Append(oHostAddresses(x).ToString())
      End If
    Next
    UpdateCaption()
  End Sub

  Private Sub frmMainBase_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    If m_bInit = False Then
      m_bInit = True

      Try
        ' If MPF_Init throws, the exception text is shown in a modal help window and the process
        ' then ends.
        MPF_Init("", True, 20UI)    'Initialize MultipointFileExt DLL obligatorily
      Catch ex As Exception
        Dim sLink As String = "https://downloads.example/bin/MS/Redist/VC++/2019/" & If(MideVia_GetAppBits = 64, "x64/vcredist2019_x64.exe", "x86/vcredist2019_x86.exe")
        m_oHelp = MideVia_TextDisplay(vbCr & _
                                    "   Please install 'Microsoft Visual C++ 2019 Redistributable Setup' first:" & vbCr & vbCr & _
                                    "   --> " & sLink & vbCr & vbCr & _
                                    "   Debug-Version may not work with Redistributables --> try again with Release-Version!" & vbCrLf & vbCrLf & _
                                    ex.ToString,
                                    Application.ProductName & " - " & Application.ProductVersion.ToString(), -30, -80, 880, 180, False)
        ' The form is hidden first because ShowDialog cannot be called on a form that is already
        ' visible.
        m_oHelp.Hide()                        'hide the form
        m_oHelp.ShowInTaskbar = True          'show form in taskbar
        m_oHelp.ShowDialog()                  'show form modal
        End
      End Try

      'Initialisierung MellaVik aktivieren und auf Form-Exit reagieren
      MideVia_Init("", "0", "de-DE", False, ",", Nothing)
      MideVia_SetBasePathes("Acc\Language\", "", "Acc\OEM_Logo.gif")
      ' These handlers are added only once and are removed again in evDispose.
      AddHandler MellaVik.MellaVik.evMsg, AddressOf MsgHandler
      AddHandler MellaVik.MellaVik.LogMgr.evWriteLogFile, AddressOf WriteLogFileHandler
    End If
  End Sub 'frmMainBase_Activated

#Region "Message window and log file handling"
  Private WithEvents m_oHelp As frmPopupMsg

  Private Sub m_oHelp_evLinkClicked(sender As Object, e As LinkClickedEventArgs) Handles m_oHelp.evLinkClicked
    System.Diagnostics.Process.Start(e.LinkText)
  End Sub

#Region "Member functions and events"
  Private Sub frmMainBase_evDispose(bDisposing As Boolean) Handles Me.evDispose
    If m_bInit Then
      RemoveHandler MellaVik.MellaVik.evMsg, AddressOf MsgHandler
      RemoveHandler MellaVik.MellaVik.LogMgr.evWriteLogFile, AddressOf WriteLogFileHandler

      ' MPF Uninitialisieren
      MPF_Shutdown()
    End If
  End Sub 'frmMainBase_evDispose

  'Behandlung von Fehlermeldungen aus der MustErrMgr
  Private Sub MsgHandler(ByVal sender As Object, ByRef e As MsgEventArgs)
    With My.Forms.frmConfig
      ' Format: level text, "@", module, ": ", message, followed by ", action" only when the
      ' action text is non-empty.
      Dim sMsg As String = MideVia_GetMsgLevelTxt(e.eMsgLevel) & "@" & e.sModule & ": " & e.sMsg & If(e.sAction.Length = 0, "", ", " & e.sAction)
      .Msg(sMsg)

      ' Sets the ByRef flag so the raiser sees the message as handled.
      e.bProcessed = True
      'Nachricht auch in Logfile schreiben
      Dim eLogMsgTyp As Logging.LMT = Logging.LMT.Camera
      Select Case e.eMsgLevel
        Case MSGLEVEL.warn, MSGLEVEL.warnHigh
          eLogMsgTyp = Logging.LMT.Warning
        Case MSGLEVEL.err, MSGLEVEL.fatal
          eLogMsgTyp = Logging.LMT.Error
      End Select
      LogMgr.LogMsg(Me, MideVia_GetMsgLevelTxt(e.eMsgLevel) & " from module '" & e.sModule & "': " & e.sMsg, eLogMsgTyp)
      ' Derived forms receive only the bare message text, without the level or module.
      RaiseEvent evSendLogMsg(e.sMsg, eLogMsgTyp)
    End With
  End Sub

  Protected Event evSendLogMsg(ByRef sMsg As String, ByVal logmsgtyp As Logging.LMT)

  Private Sub WriteLogFileHandler(ByRef sLogEntry As String, ByRef sLogFilePathName As String, ByRef bProcessed As Boolean, ByRef bSuccess As Boolean)
    My.Forms.frmConfig.Log(sLogEntry)
    ' The entry always goes to frmConfig.Log, success is always reported, and the passed log file
    ' path is not used.
    bSuccess = True
  End Sub

#End Region

#End Region

#End Region

End Class
