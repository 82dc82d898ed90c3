''' <summary>
''' Start of FileMover: FileMover.exe "&lt;src1&gt;|&lt;src2&gt;" "&lt;dst1&gt;|&lt;dst2&gt;" moves every file below the source
''' folders to all destination folders and shows the system monitor until its window is closed.
''' </summary>
Module modMain

	Public Sub Main()
		Application.EnableVisualStyles()
		' The monitor is made first: its window makes this the UI thread that the callbacks come back to.
		frmSystemMonitor.HoldInstance = False
		MellaVik.LogMgr.InitLogMgr(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		MellaVik.LogMgr.SetLogPathes("log", "", "")
		MellaVik.MideVia_Init("", "0", "de-DE", False, ",", Nothing)
		AccFileMgr.cMultipointFileX.MPF_Init("", True, 20UI)
		MellaVik.MideVia_AppIsRunning()
		Dim oMoveMulFileAsync As New cMoveMulFileAsync(MellaVik.MideVia_CmdLineArgs.GetItem(1), MellaVik.MideVia_CmdLineArgs.GetItem(2))
		Application.Run(frmSystemMonitor)
		AccFileMgr.cMultipointFileX.MPF_Shutdown()
	End Sub

End Module
