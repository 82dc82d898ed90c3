''' <summary>
''' Form that keeps running totals of directories created, files copied and files deleted, which
''' other classes add to through its public methods. It shows these totals with uptime, a reactivity
''' percentage and managed memory in a text box. Load subscribes to a 60-second timer, so the text
''' refreshes once a minute rather than on each count. Reactivity is trigger rate × 100 / 64, e.g.
''' 32 per second shows 50%. Memory is bytes integer-divided twice by 1024, giving whole MB.
''' </summary>
Public Class frmSystemMonitor
	Inherits MellaVik.MideViaForm

	Private m_i64DirectoriesCreated As Int64 = 0
	Private m_i64FilesCopied As Int64 = 0
	Private m_i64FilesDeleted As Int64 = 0

	Public Sub New()
		MyBase.New()

		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()

	End Sub

	Public Sub DirectoriesCreated(sender As Object, i64Directories As Int64)
		m_i64DirectoriesCreated += i64Directories
	End Sub

	Public Sub FilesCopied(sender As Object, i64Files As Int64)
		m_i64FilesCopied += i64Files
	End Sub

	Public Sub FilesDeleted(sender As Object, i64Files As Int64)
		m_i64FilesDeleted += i64Files
	End Sub

	Private Sub frmSystemMonitor_Load(sender As Object, e As EventArgs) Handles Me.Load
		MellaVik.TimerMgr.Subscribe(Me, MellaVik.frmTimerMgr.TIMER_TYPE.TT_Timer60Seconds, MellaVik.frmTimerMgr.eTimerEventsDependingOnAppStatus.TE_DependsOnAppStatus)
	End Sub

	Private Sub frmSystemMonitor_evTimer(eTimerType As MellaVik.frmTimerMgr.TIMER_TYPE, dblTimerValue As Double) Handles Me.evTimer
		rtb.Text = "Elapsed operating time: " & MellaVik.DAT_GetElapsedOperatingTime & " hh:mm" &
					 vbCrLf & "Reactivity level: " & Int(MellaVik.TimerMgr.TriggerPerSecond * 100 / 64) & "%" &
					 vbCrLf & "GC.TotalMemory: " & GC.GetTotalMemory(False) \ 1024 \ 1024 & " MB" &
					   vbCrLf & "Directories created: " & m_i64DirectoriesCreated &
					   vbCrLf & "Files copied: " & m_i64FilesCopied &
					   vbCrLf & "Files deleted: " & m_i64FilesDeleted
	End Sub

End Class
