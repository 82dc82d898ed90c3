' Stand-in for the vendor's MellaVik application framework: the base of the non-visual objects.
Imports System.Threading

''' <summary>
''' What TimerMgr calls on a subscriber; the subscriber raises its evTimer.
''' </summary>
Public Interface ITimer
   Sub TimerEvent(eTimerType As frmTimerMgr.TIMER_TYPE, dblTimerValue As Double)
End Interface

''' <summary>
''' Base of the non-visual objects: a name, disposal with evDispose, the timer event, and the UI thread of its creator.
''' A live object is held by cObjectMgr until it is disposed.
''' </summary>
Public Class cMideViaClass
   Implements IDisposable, ITimer

   Private Shared sh_iCnt As Integer = 0
   Private ReadOnly m_oUiContext As SynchronizationContext = SynchronizationContext.Current
   Private m_bDisposed As Boolean = False

   Public Event evDispose()
   Public Event evTimer(eTimerType As frmTimerMgr.TIMER_TYPE, dblTimerValue As Double)

   Public Property InstanceName As String

   Public Sub New()
      InstanceName = Me.GetType.Name & "[" & Interlocked.Increment(sh_iCnt) & "]"
      cObjectMgr.Register(Me)
   End Sub

   Public ReadOnly Property IsDisposed As Boolean
      Get
         Return m_bDisposed
      End Get
   End Property

   ''' <summary>
   ''' Raises evDispose once, before the object is dropped; nested and later calls do nothing.
   ''' </summary>
   Public Sub Dispose() Implements IDisposable.Dispose
      If m_bDisposed Then Exit Sub
      m_bDisposed = True
      RaiseEvent evDispose()
      cObjectMgr.Unregister(Me)
   End Sub

   ''' <summary>
   ''' Disposes the object later, on its UI thread, after the running event handlers have returned.
   ''' </summary>
   Public Sub MarkForDispose()
      PostToUiThread(AddressOf Dispose)
   End Sub

   Public Overrides Function ToString() As String
      Return InstanceName
   End Function

   Private Sub TimerEvent(eTimerType As frmTimerMgr.TIMER_TYPE, dblTimerValue As Double) Implements ITimer.TimerEvent
      If Not m_bDisposed Then RaiseEvent evTimer(eTimerType, dblTimerValue)
   End Sub

   ''' <summary>
   ''' The UI thread of the creator, or Nothing when it was created off a UI thread.
   ''' </summary>
   Protected ReadOnly Property UiContext As SynchronizationContext
      Get
         Return m_oUiContext
      End Get
   End Property

   ''' <summary>
   ''' Runs the action on the creator's UI thread; without one, at once.
   ''' </summary>
   Protected Sub PostToUiThread(oAction As Action)
      If m_oUiContext Is Nothing Then
         oAction()
      Else
         m_oUiContext.Post(Sub(o) oAction(), Nothing)
      End If
   End Sub
End Class
