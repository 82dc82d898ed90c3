''' <summary>
''' Counts the bytes the data connections relay and shows them with the state of the process once a second.
''' </summary>
Public Class frmSystemMonitor
	Inherits MellaVik.MideViaForm

	Private m_i64DataBytesReceived As Int64 = 0
	Private m_i64DataBytesSent As Int64 = 0

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	''' <summary>
	''' Bytes received from the clients on data connections. The counters only grow.
	''' </summary>
	Public Sub DataBytesReceived(sender As Object, iBytes As Integer)
		m_i64DataBytesReceived += iBytes
	End Sub

	''' <summary>
	''' Bytes sent to the clients on data connections.
	''' </summary>
	Public Sub DataBytesSent(sender As Object, iBytes As Integer)
		m_i64DataBytesSent += iBytes
	End Sub

	Private Sub frmSystemMonitor_Load(sender As Object, e As EventArgs) Handles Me.Load
		MellaVik.TimerMgr.Subscribe(Me, MellaVik.frmTimerMgr.TIMER_TYPE.TT_Timer1Second)
	End Sub

	Private Sub frmSystemMonitor_evTimer(eTimerType As MellaVik.frmTimerMgr.TIMER_TYPE, dblTimerValue As Double) Handles Me.evTimer
		rtb.Text = "Elapsed operating time: " & MellaVik.DAT_GetElapsedOperatingTime & " hh:mm" &
				   vbCrLf & "Reactivity level: " & Int(MellaVik.TimerMgr.TriggerPerSecond * 100 / 64) & "%" &
				   vbCrLf & "GC.TotalMemory: " & GC.GetTotalMemory(False) \ 1024 \ 1024 & " MB" &
				   vbCrLf & "Data bytes received: " & m_i64DataBytesReceived &
				   vbCrLf & "Data bytes sent: " & m_i64DataBytesSent
	End Sub

End Class
