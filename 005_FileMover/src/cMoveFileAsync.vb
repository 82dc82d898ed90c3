' Moves one file by copying it to one or more destinations and then deleting the source, driven by
' completion events from the multipoint file object. The constructor counts the destinations and
' starts the copy at once. Each copy callback decrements that count, and the last success issues
' the delete if no error was recorded. The delete callback sets the final state and disposes the
' instance. TaskStatus and StatusChanged let a poller see transitions; the flag is only set to
' True here and is cleared through its setter.
Imports AccFileMgr


Public Class cMoveFileAsync
	Inherits MellaVik.cMideViaClass


	Public Enum eTaskStatus
		TS_Detect
		TS_Copy
		TS_Delete
		TS_Ready
		TS_Error
	End Enum

	Private m_sSrcPath As String
	Private m_sDstPath As String

	Private m_TaskStatus As eTaskStatus = eTaskStatus.TS_Detect
	Private m_sError As String = ""
	Private WithEvents m_oMpfa As New cMultipointFileX

	Private m_bStatusChanged As Boolean
	Private m_iCpyTasks As Integer
	Private m_iDelTasks As Integer

	Private m_sLastMpfCmd As String = ""

	Public Sub New(sSrcPath As String, sDstPath As String)
		MyBase.New()

		m_sSrcPath = sSrcPath
		m_sDstPath = sDstPath

		' A destination list "a|b" holds one separator, so two copy callbacks are expected before
		' the delete: 1 + 1 = 2.
		m_iCpyTasks = MellaVik.MideVia_StringCnt(m_sDstPath, "|") + 1

		' Recorded before each request so that an error text can name the command that preceded
		' it.
		m_sLastMpfCmd = "cMoveFileAsync.MPFA.CopyFile(" & m_sSrcPath & ", " & m_sDstPath & ")"
		m_oMpfa.CopyFile(m_sSrcPath, m_sDstPath, "")

	End Sub

	''' <summary>
	''' The file object lives exactly as long as this instance.
	''' </summary>
	Private Sub cMoveFileAsync_evDispose() Handles Me.evDispose
		MellaVik.cObjectMgr.DisposeObj(m_oMpfa)
	End Sub

	Public Overrides Function ToString() As String
		Return m_sSrcPath & "->" & m_sDstPath & "=" & m_TaskStatus.ToString & " " & m_sError
	End Function

	Public ReadOnly Property TaskStatus As eTaskStatus
		Get
			Return m_TaskStatus
		End Get
	End Property

	Public Property StatusChanged() As Boolean
		Get
			Return m_bStatusChanged
		End Get
		Set(ByVal bStatusChanged As Boolean)
			m_bStatusChanged = bStatusChanged
		End Set
	End Property


#Region "Mpfa callbacks"
	Private Sub m_oMpfa_evMpfaCopy(sFilePathSrc As String, sFilePathDst As String, lEno As Integer, sErrMsg As String, sUsrData As String) Handles m_oMpfa.evMpfaCopy
		' Outside the running state, callbacks change nothing, not even the counter.
		If MellaVik.MideVia_AppStatus = MellaVik.APPSTATUS.AS_RUNNING Then
			frmSystemMonitor.FilesCopied(Me, 1)

			If lEno = 0 Then
				' With two destinations the first success leaves 1 and the second leaves 0, which
				' triggers the delete.
				m_iCpyTasks -= 1
				' After a failed copy the source stays where it is.
				If m_iCpyTasks < 1 AndAlso m_TaskStatus <> eTaskStatus.TS_Error Then
					m_TaskStatus = eTaskStatus.TS_Delete
					m_bStatusChanged = True
					m_sLastMpfCmd = "cMoveFileAsync.MPFA.DeleteFile(" & m_sSrcPath & ", eno=" & lEno & ")"
					m_oMpfa.DeleteFile(m_sSrcPath, "")
				End If
			Else
				m_iCpyTasks -= 1
				' Error text has the form message@state after last-command.
				m_sError = sErrMsg & "@" & m_TaskStatus.ToString & " after " & m_sLastMpfCmd
				MellaVik.LogMgr.LogMsg(Me, "Error " & lEno & " in MpfaCopy(" & sFilePathSrc & " -> " & sFilePathDst & ") = " & m_sError, MellaVik.LOGLEVEL.ERR02)
				m_TaskStatus = eTaskStatus.TS_Error
				m_bStatusChanged = True
			End If
		End If
	End Sub

	Private Sub m_oMpfa_evMpfaDelete(sFilePath As String, lEno As Integer, sErrMsg As String, sUsrData As String) Handles m_oMpfa.evMpfaDelete
		If MellaVik.MideVia_AppStatus = MellaVik.APPSTATUS.AS_RUNNING Then

			frmSystemMonitor.FilesDeleted(Me, 1)

			If lEno = 0 Then
				m_TaskStatus = eTaskStatus.TS_Ready
				m_bStatusChanged = True
			Else
				m_sError = sErrMsg & "@" & m_TaskStatus.ToString & " after " & m_sLastMpfCmd
				MellaVik.LogMgr.LogMsg(Me, "Error " & lEno & " in MpfaDelete(" & sFilePath & ") = " & m_sError, MellaVik.LOGLEVEL.ERR02)
				m_TaskStatus = eTaskStatus.TS_Error
				m_bStatusChanged = True
			End If
			' Reached after either outcome of the delete, so the instance ends itself.
			Me.Dispose()

		End If
	End Sub
#End Region

End Class
