' Stand-in for the vendor's MellaVik application framework: the log manager behind LogMgr.
Imports System.IO
Imports System.Threading

''' <summary>
''' Log message types, as the log selection lists them.
''' </summary>
Public Class Logging
   Public Enum LMT As Integer
      Camera = 0
      Warning = 2
      [Error] = 5
      UserAction = 7
   End Enum
End Class

''' <summary>
''' Formats log entries and hands each to evWriteLogFile on the UI thread; an entry no handler processed is appended
''' to the day's file in the log path, when one is set.
''' </summary>
Public Class cLogMgr
   Public Event evWriteLogFile(ByRef sLogEntry As String, ByRef sLogFilePathName As String, ByRef bProcessed As Boolean, ByRef bSuccess As Boolean)

   Private m_sLogPath As String = ""
   Private m_clbLogEnables As CheckedListBox
   Private m_oUiContext As SynchronizationContext

   ''' <summary>
   ''' Takes the log selection list (may be Nothing) and the UI thread; the other arguments are not used here.
   ''' </summary>
   Public Sub InitLogMgr(o1 As Object, clbLogEnables As CheckedListBox, o3 As Object, o4 As Object, o5 As Object, o6 As Object,
                         o7 As Object, o8 As Object, o9 As Object, o10 As Object, o11 As Object, Optional o12 As Object = Nothing, Optional o13 As Object = Nothing)
      m_oUiContext = SynchronizationContext.Current
      m_clbLogEnables = clbLogEnables
      If m_clbLogEnables IsNot Nothing AndAlso m_clbLogEnables.Items.Count = 0 Then
         For Each sName As String In [Enum].GetNames(GetType(Logging.LMT))
            m_clbLogEnables.Items.Add(sName, True)
         Next
      End If
   End Sub

   Public Sub SetLogPathes(sLogPath As String, s2 As String, s3 As String)
      m_sLogPath = If(sLogPath, "")
   End Sub

   Public Sub LogMsg(oSender As Object, sMsg As String, Optional iLevel As Integer = 0)
      If Not IsEnabled(iLevel) Then Exit Sub
      Dim sSender As String = If(TypeOf oSender Is String, CStr(oSender), If(oSender Is Nothing, "", oSender.ToString))
      Dim sEntry As String = DateAndTimeLib.DAT_GetCurrentTimeInDisplayFormat() & " [" & iLevel & "] " & sSender & ": " & sMsg
      If m_oUiContext Is Nothing OrElse SynchronizationContext.Current Is m_oUiContext Then
         WriteEntry(sEntry)
      Else
         m_oUiContext.Post(Sub(o) WriteEntry(sEntry), Nothing)
      End If
   End Sub

   ''' <summary>
   ''' The text is only made when the entry is logged.
   ''' </summary>
   Public Sub LogMsg(oSender As Object, fnMsg As Func(Of String), Optional iLevel As Integer = 0)
      If IsEnabled(iLevel) Then LogMsg(oSender, fnMsg(), iLevel)
   End Sub

   Private Function IsEnabled(iLevel As Integer) As Boolean
      If m_clbLogEnables Is Nothing OrElse m_clbLogEnables.IsDisposed Then Return True
      Dim sName As String = [Enum].GetName(GetType(Logging.LMT), iLevel)
      Dim iIdx As Integer = If(sName Is Nothing, -1, m_clbLogEnables.Items.IndexOf(sName))
      Return iIdx < 0 OrElse m_clbLogEnables.GetItemChecked(iIdx)
   End Function

   Private Sub WriteEntry(sEntry As String)
      Dim sFile As String = If(Len(m_sLogPath), Path.Combine(m_sLogPath, Now.ToString("yyyyMMdd") & ".log"), "")
      Dim bProcessed As Boolean = False
      Dim bSuccess As Boolean = False
      RaiseEvent evWriteLogFile(sEntry, sFile, bProcessed, bSuccess)
      If bProcessed OrElse Len(sFile) = 0 Then Exit Sub
      Try
         Directory.CreateDirectory(m_sLogPath)
         File.AppendAllText(sFile, sEntry & vbCrLf)
      Catch ex As Exception
         ' a log that can't be written is dropped
      End Try
   End Sub
End Class
