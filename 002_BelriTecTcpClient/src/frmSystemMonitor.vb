Namespace BelriTecTcp_Client
''' <summary>
''' Counts the bytes the target sockets hand to the targets and shows them with the state of the process once a second.
''' The count is one for the program, so the sockets of both client projects add to it without reaching a window.
''' </summary>
Public Class frmSystemMonitor
    Inherits MellaVik.MideViaForm

    Private Shared sh_i64DataBytesReceived As Long = 0

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Bytes that came from the server and were sent on to a target. The counter only grows.
    ''' </summary>
    Public Shared Sub DataBytesReceived(sender As Object, iBytes As Integer)
        Threading.Interlocked.Add(sh_i64DataBytesReceived, iBytes)
    End Sub

    Private Sub frmSystemMonitor_Load(sender As Object, e As EventArgs) Handles Me.Load
        MellaVik.TimerMgr.Subscribe(Me, MellaVik.frmTimerMgr.TIMER_TYPE.TT_Timer1Second)
    End Sub

    Private Sub frmSystemMonitor_evTimer(eTimerType As MellaVik.frmTimerMgr.TIMER_TYPE, dblTimerValue As Double) Handles Me.evTimer
        rtb.Text = "Elapsed operating time: " & MellaVik.DAT_GetElapsedOperatingTime & " hh:mm" &
                   vbCrLf & "GC.TotalMemory: " & GC.GetTotalMemory(False) \ 1024 \ 1024 & " MB" &
                   vbCrLf & "Data bytes received: " & Threading.Interlocked.Read(sh_i64DataBytesReceived)
    End Sub

End Class
End Namespace
