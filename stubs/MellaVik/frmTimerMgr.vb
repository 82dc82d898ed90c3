' Stand-in for the vendor's MellaVik application framework: the timer manager behind TimerMgr.
Imports System.Threading

''' <summary>
''' One background clock of 64 triggers per second drives every subscriber. Each subscriber gets its evTimer on the
''' thread that subscribed it, and never more than one tick is waiting for it.
''' </summary>
Public Class frmTimerMgr

   Public Enum TIMER_TYPE As Integer
      TIMER_100_MSEC = 1
      ACCTMR_100MS = 1
      TT_Timer1Second = 2
      TT_Timer60Seconds = 3
   End Enum

   Public Enum eTimerEventsDependingOnAppStatus As Integer
      TE_Always = 0
      TE_DependsOnAppStatus = 1
   End Enum

   Private Class cSubscription
      Public oTarget As ITimer
      Public eType As TIMER_TYPE
      Public eDependency As eTimerEventsDependingOnAppStatus
      Public oContext As SynchronizationContext
      Public i64NextMs As Long
      Public iPending As Integer
   End Class

   Private Const TRIGGERS_PER_SECOND As Integer = 64
   Private ReadOnly m_loSubscriptions As New List(Of cSubscription)
   Private ReadOnly m_oWatch As Stopwatch = Stopwatch.StartNew()
   Private m_oClock As Timer
   Private m_iTriggerCnt As Integer = 0
   Private m_i64SecondStartMs As Long = 0
   Private m_iTriggerPerSecond As Integer = 0

   ''' <summary>
   ''' Triggers handled in the last whole second; 64 is the full rate.
   ''' </summary>
   Public ReadOnly Property TriggerPerSecond As Integer
      Get
         Return m_iTriggerPerSecond
      End Get
   End Property

   Public Sub Subscribe(oTarget As ITimer, eType As TIMER_TYPE, Optional eDependency As eTimerEventsDependingOnAppStatus = eTimerEventsDependingOnAppStatus.TE_Always)
      SyncLock m_loSubscriptions
         m_loSubscriptions.Add(New cSubscription With {.oTarget = oTarget, .eType = eType, .eDependency = eDependency,
                                                       .oContext = SynchronizationContext.Current, .i64NextMs = m_oWatch.ElapsedMilliseconds + IntervalMs(eType)})
         If m_oClock Is Nothing Then m_oClock = New Timer(AddressOf Clock, Nothing, 0, CInt(Math.Ceiling(1000 / TRIGGERS_PER_SECOND)))
      End SyncLock
   End Sub

   Public Sub Unsubscribe(oTarget As ITimer)
      SyncLock m_loSubscriptions
         m_loSubscriptions.RemoveAll(Function(o) o.oTarget Is oTarget)
      End SyncLock
   End Sub

   Public Function CheckTimerStatus() As String
      SyncLock m_loSubscriptions
         Return ", " & m_loSubscriptions.Count & " timer subscriptions, " & m_iTriggerPerSecond & " triggers/s"
      End SyncLock
   End Function

   Private Shared Function IntervalMs(eType As TIMER_TYPE) As Long
      Select Case eType
         Case TIMER_TYPE.TT_Timer1Second : Return 1000
         Case TIMER_TYPE.TT_Timer60Seconds : Return 60000
         Case Else : Return 100
      End Select
   End Function

   Private Sub Clock(oState As Object)
      Dim i64NowMs As Long = m_oWatch.ElapsedMilliseconds
      m_iTriggerCnt += 1
      If i64NowMs - m_i64SecondStartMs >= 1000 Then
         m_iTriggerPerSecond = m_iTriggerCnt
         m_iTriggerCnt = 0
         m_i64SecondStartMs = i64NowMs
      End If
      Dim aoSubscriptions() As cSubscription
      SyncLock m_loSubscriptions
         aoSubscriptions = m_loSubscriptions.ToArray
      End SyncLock
      For Each oSub As cSubscription In aoSubscriptions
         If i64NowMs < oSub.i64NextMs Then Continue For
         oSub.i64NextMs = i64NowMs + IntervalMs(oSub.eType)
         If oSub.eDependency = eTimerEventsDependingOnAppStatus.TE_DependsOnAppStatus AndAlso MideVia_AppStatus <> APPSTATUS.READY Then Continue For
         If Interlocked.CompareExchange(oSub.iPending, 1, 0) <> 0 Then Continue For
         Dim oTick As cSubscription = oSub
         Dim dblValue As Double = i64NowMs / 1000.0
         Dim oRaise As SendOrPostCallback = Sub(o)
                                               oTick.iPending = 0
                                               oTick.oTarget.TimerEvent(oTick.eType, dblValue)
                                            End Sub
         If oTick.oContext Is Nothing Then oRaise(Nothing) Else oTick.oContext.Post(oRaise, Nothing)
      Next
   End Sub
End Class
