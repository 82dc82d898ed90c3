' Stand-in for the vendor's MellaVik application framework: date and time helpers.

Public Module DateAndTimeLib
   Private ReadOnly m_oWatch As Stopwatch = Stopwatch.StartNew()
   Private ReadOnly m_dtStart As Date = Process.GetCurrentProcess.StartTime

   ''' <summary>
   ''' Seconds of a clock that never goes back, for timeouts.
   ''' </summary>
   Public Function DAT_GetCurrentSecond() As Long
      Return m_oWatch.ElapsedMilliseconds \ 1000
   End Function

   ''' <summary>
   ''' "dd.MM.yyyy HH:mm:ss": the time starts at index 11.
   ''' </summary>
   Public Function DAT_GetCurrentTimeInDisplayFormat() As String
      Return Now.ToString("dd.MM.yyyy HH:mm:ss")
   End Function

   ''' <summary>
   ''' Seconds as ticks, to compare with Date.Ticks.
   ''' </summary>
   Public Function DAT_Seconds2I64(dSeconds As Decimal) As Long
      Return CLng(dSeconds * TimeSpan.TicksPerSecond)
   End Function

   ''' <summary>
   ''' The time since the program started, "hh:mm".
   ''' </summary>
   Public ReadOnly Property DAT_GetElapsedOperatingTime As String
      Get
         Dim ts As TimeSpan = Now - m_dtStart
         Return CInt(Math.Floor(ts.TotalHours)).ToString("00") & ":" & ts.Minutes.ToString("00")
      End Get
   End Property
End Module
