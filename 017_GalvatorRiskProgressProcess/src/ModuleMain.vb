' Starts a process that initializes the progress library with the numeric command-line argument,
' then runs a formless message loop while FormMain's timer polls. Shared module fields hold the
' library and controllers, and ShutdownApplication shuts the library down once and ends the loop.
Imports Galvator.DT.Core
Imports Galvator.Risk.Progress

Module ModuleMain

	Public g_Initialized As Boolean
	Public g_Shutdown As Boolean
	Public g_ProgressLibrary As Library
	Public g_ProgressWindowController As ProgressWindowController
	Public g_WatcherController As OptWatcherController
	Public g_FormMain As FormMain
	Public g_DebugLog As DebugLog

	<STAThread()>
	Sub Main(ByVal args() As String)
		'There will be just one argument.  It is the HWND that the progress window should be created in.  
		InitializeApplication(CInt(CLng(args(0))))
		g_FormMain = New FormMain
		g_FormMain.SetUpTimer()

		' No main form is passed, so the loop keeps running until Application.Exit is called.
		Application.Run()
	End Sub

	Private Sub InitializeApplication(p_HVars As Integer)

		If g_Initialized Then
			Return
		End If

		g_DebugLog = New DebugLog("Galvator.Risk.ProgressProcess.log", LogEnabledState.Enabled)
		g_ProgressLibrary = New Library
		g_ProgressLibrary.InitializeDoNet(p_HVars, g_DebugLog)

		g_Initialized = True

	End Sub

	Public Sub ShutdownApplication()
		' The flag makes any later call return at once.
		If g_Shutdown Then
			Return
		End If

		g_Shutdown = True
		Try
			If g_ProgressLibrary IsNot Nothing Then
				g_ProgressLibrary.Shutdown()
				g_ProgressLibrary = Nothing

			End If
		Catch ex As Exception

		End Try

		g_FormMain = Nothing
		Application.Exit()

	End Sub

End Module
