' Walks one or more source directories on a background worker and starts a separate single-file
' move for each file found, keeping each file's subfolder below its source root. The worker thread
' only enumerates files and reports each source/destination pair through ReportProgress. The
' progress handler then creates the move objects, which run on their own once constructed. When
' enumeration ends, evReady is raised, but only while the application is running.
Imports System.ComponentModel

Public Class cMoveMulFileAsync
	Inherits MellaVik.cMideViaClass

	Private WithEvents m_bgw As BackgroundWorker

	Private m_sSrcPathes As String
	Private m_sDstPathes As String

	Public Sub New(sSrcPathes As String, sDstPathes As String)
		MyBase.New()

		m_sSrcPathes = sSrcPathes
		m_sDstPathes = sDstPathes

		Me.InstanceName = Me.InstanceName & "(" & m_sSrcPathes & "-->" & sDstPathes & ")"

		m_bgw = New BackgroundWorker() With {.WorkerReportsProgress = True}
		m_bgw.RunWorkerAsync()

	End Sub

	Private Sub m_bgw_DoWork(sender As Object, e As DoWorkEventArgs) Handles m_bgw.DoWork
		' Any exception is logged and execution resumes at the statement after the failing one,
		' instead of ending the walk.
		On Error GoTo ErrorHandler

		If Len(m_sSrcPathes) Then
			' Sources are separated by "|", and each is searched recursively for all files.
			For Each sSrcPath In Split(m_sSrcPathes, "|")
				Dim colSrcFiles = System.IO.Directory.EnumerateFiles(sSrcPath, "*", System.IO.SearchOption.AllDirectories).ToList
				If colSrcFiles IsNot Nothing Then
					For Each sSrcFilePath In colSrcFiles
						Dim sSubfolder As String = ""
						If Len(sSrcFilePath) AndAlso sSrcFilePath.StartsWith(sSrcPath) Then
							' For source C:\in and file C:\in\a\b\x.txt the directory is C:\in\a\b
							' and the subfolder is "\a\b"; a file directly in C:\in gives "".
							sSubfolder = System.IO.Path.GetDirectoryName(sSrcFilePath).Substring(Len(sSrcPath))
							' The subfolder plus "\*" and the whole destination list go to
							' ValidateMultipleFilePath, whose result becomes the move's
							' destination string.
							Dim oFileMove As New cFileMove(sSrcFilePath, AccFileMgr.cMultipointFileX.ValidateMultipleFilePath(m_sDstPathes, sSubfolder & "\*"))
							' The pair travels as UserState; the percentage value 1 is not read by
							' the handler.
							m_bgw.ReportProgress(1, oFileMove)
						End If
					Next
				End If
			Next
		End If

		Exit Sub

ErrorHandler:
		MellaVik.LogMgr.LogMsg(Me, "cMoveMulFileAsync.m_bgw_DoWork: " & Err.Description, MellaVik.LOGLEVEL.ERR03)
		Resume Next
	End Sub

	Private Sub m_bgw_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles m_bgw.ProgressChanged
		If MellaVik.MideVia_AppStatus = MellaVik.APPSTATUS.AS_RUNNING Then

			Dim oFileMove As cFileMove = TryCast(e.UserState, cFileMove)
			If oFileMove Is Nothing Then
				MellaVik.LogMgr.LogMsg(Me, "cMoveMulFileAsync.m_bgw_ProgressChanged: e.UserState as cFileMove is nothing", MellaVik.LOGLEVEL.ERR03)
			Else
				If Len(oFileMove.SrcPath) = 0 Then
					MellaVik.LogMgr.LogMsg(Me, "cMoveMulFileAsync.m_bgw_ProgressChanged: o.SrcPath is empty", MellaVik.LOGLEVEL.ERR03)
				Else
					MellaVik.LogMgr.LogMsg(Me, "MoveFileAsync(" & oFileMove.SrcPath & ", " & oFileMove.DstPath & ") by cMoveMulFileAsync(" & m_sSrcPathes & ", " & m_sDstPathes & ").m_bgw.ProgressChanged", MellaVik.ctlLog.LOGLEVEL.LOGlevInfo)
					' The object is not kept here; its constructor has already started the copy.
					Dim oMoveFileAsync As New cMoveFileAsync(oFileMove.SrcPath, oFileMove.DstPath)
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Immutable pair handed from the worker thread to the progress handler.
	''' </summary>
	Private Class cFileMove
		Private m_sSrcPath As String
		Private m_sDstPath As String

		Public Sub New(sSrcPath As String, sDstPath As String)
			m_sSrcPath = sSrcPath
			m_sDstPath = sDstPath
		End Sub

		Public ReadOnly Property SrcPath() As String
			Get
				Return m_sSrcPath
			End Get
		End Property
		Public ReadOnly Property DstPath() As String
			Get
				Return m_sDstPath
			End Get
		End Property
	End Class

	Public Event evReady(sender As cMoveMulFileAsync)

	''' <summary>
	''' Signals only that enumeration and reporting finished, not that the started moves have
	''' completed.
	''' </summary>
	Private Sub m_bgw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles m_bgw.RunWorkerCompleted
		If MellaVik.MideVia_AppStatus = MellaVik.APPSTATUS.AS_RUNNING Then
			RaiseEvent evReady(Me)
		End If
	End Sub
End Class
