' Stand-in for the vendor's MellaVik application framework: the base of the forms.

''' <summary>
''' Base form: texts by language, the timer event, a tool tip for the designers, and a window that is only hidden
''' when the user closes it while HoldInstance is set, so that it can be shown again.
''' </summary>
Public Class MideViaForm
   Inherits Form
   Implements ITimer

   Public Event evDispose(bDisposing As Boolean)
   Public Event evLanguage()
   Public Event evTimer(eTimerType As frmTimerMgr.TIMER_TYPE, dblTimerValue As Double)

   Public ToolTip1 As New ToolTip

   Public Property HoldInstance As Boolean = True

   Private m_bActivated As Boolean = False

   Protected Overrides Sub OnLoad(e As EventArgs)
      MyBase.OnLoad(e)
      RaiseEvent evLanguage()
   End Sub

   Protected Overrides Sub OnActivated(e As EventArgs)
      m_bActivated = True
      MyBase.OnActivated(e)
   End Sub

   ''' <summary>
   ''' A shown form is activated; under X without a window manager Mono activates none, so a form that wasn't is
   ''' activated here once, and the start-up that forms do on activation runs.
   ''' </summary>
   Protected Overrides Sub OnShown(e As EventArgs)
      MyBase.OnShown(e)
      BeginInvoke(New Action(Sub() If Not m_bActivated Then OnActivated(EventArgs.Empty)))
   End Sub

   Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
      MyBase.OnFormClosing(e)
      If HoldInstance AndAlso e.CloseReason = CloseReason.UserClosing AndAlso Not e.Cancel Then
         e.Cancel = True
         Hide()
      End If
   End Sub

   Protected Overrides Sub Dispose(disposing As Boolean)
      RaiseEvent evDispose(disposing)
      TimerMgr.Unsubscribe(Me)
      MyBase.Dispose(disposing)
   End Sub

   Private Sub TimerEvent(eTimerType As frmTimerMgr.TIMER_TYPE, dblTimerValue As Double) Implements ITimer.TimerEvent
      If Not IsDisposed Then RaiseEvent evTimer(eTimerType, dblTimerValue)
   End Sub
End Class
