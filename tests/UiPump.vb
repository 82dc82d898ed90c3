' Runs test code the way the programs run it: on a thread with a Windows Forms message loop, so
' that the events the libraries post to the UI thread arrive.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module UiPump
   ''' <summary>
   ''' Makes the calling thread a UI thread: objects created after this call post their events to it. Called first in
   ''' each test that makes such objects too: xunit runs a test method under a context of its own, which after the test
   ''' waits for every event posted through it while nothing pumps the thread's messages any more, so one still on its
   ''' way would stop the run.
   ''' </summary>
   Public Sub Install()
      If Not TypeOf SynchronizationContext.Current Is WindowsFormsSynchronizationContext Then
         SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
      End If
   End Sub

   ''' <summary>
   ''' Processes messages until the condition holds or the time is up, and returns the condition.
   ''' </summary>
   Public Function WaitFor(bCondition As Func(Of Boolean), Optional iTimeoutMs As Integer = 5000) As Boolean
      Dim oWatch As Stopwatch = Stopwatch.StartNew()
      Do
         Application.DoEvents()
         If bCondition() Then Return True
         Thread.Sleep(5)
      Loop While oWatch.ElapsedMilliseconds < iTimeoutMs
      Return bCondition()
   End Function

   ''' <summary>
   ''' Processes messages for the given time.
   ''' </summary>
   Public Sub Pump(iMs As Integer)
      WaitFor(Function() False, iMs)
   End Sub
End Module
