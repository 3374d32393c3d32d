Imports System.Threading.Thread
Imports Galvator.DT.Core
Imports Galvator.Risk.Progress

Public Class FormMain
	Public Sub SetUpTimer()
		'Set up a timer that triggers every half second.  

		Me.TimerMain.Interval = 500
		' This overrides the designer's 1000 ms interval. Each tick runs on the UI thread, so only
		' one tick handler runs at a time.
		Me.TimerMain.Enabled = True
	End Sub

	Private Sub TimerMain_Tick(sender As Object, e As EventArgs) Handles TimerMain.Tick
		' Termination is checked first, so it takes priority over any other request raised in the
		' same tick.
		If ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.TerminateProgressProcess) Then
			' Set a flag that lets the parent process know that the child process 
			' received the termination request.  If we do not reply, then the 
			' parent process will terminate forcibly.  
			ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.TerminateProgressProcessAckd) = True
			' This blocks the UI thread, so no further ticks or requests are handled during these
			' five seconds.
			Sleep(5000)

			ShutdownApplication()

			' Application.Exit does not end this handler, so the Return keeps the request checks
			' below from running after shutdown.
			Return
		End If

		If Not MutexUtil.MutexCheckIfOwned("AtRiskMutexAddinLoaded8") Then
			' We ought to exit
			ShutdownApplication()
			Return
		End If

		' Handle the case where the parent process is asking us to create a Progress window. 
		If ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CreateProgressWindowInProgressProcessRequested) Then
			' The request flag is cleared before the controller is created, so it is consumed even
			' if creation throws.
			ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CreateProgressWindowInProgressProcessRequested) = False

			'Create the ProgressWindowController object, which in turn creates the
			'Progress window defined in the cfgx file.  
			'The Progress Window is a PARTICULAR window DEFINED in the .CFGX file
			g_ProgressWindowController = g_ProgressLibrary.CreateProgressWindowController()
		End If

		' Handle the case where the parent process is asking us to close a progress window.
		If ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CloseProgressWindowInProgressProcessRequested) Then
			ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CloseProgressWindowInProgressProcessRequested) = False

			If g_ProgressWindowController IsNot Nothing Then
				Try
					g_ProgressWindowController.CloseAndDispose()
				Catch ex As Exception

				Finally
					' The reference is cleared and the response is sent even when closing throws.
					g_ProgressWindowController = Nothing
				End Try

			End If

			' Don't tell the parent process that we closed the progress window until AFTER closing the progress window in this process.
			ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CloseProgressWindowInProgressProcessResponseReceived) = True
		End If

		'Handle the case where the parent process is asking us
		'instantiate a Watcher view. 
		If ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CreateWatcherViewInProgressProcessRequested) Then
			'Instantiate it. 
			ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CreateWatcherViewInProgressProcessRequested) = False
			g_WatcherController = g_ProgressLibrary.CreateWatcherController()


			'Send the message to our parent to configure it.
			ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.WatcherInstantiatedInProgressProcessResponseReceived) = True

		End If

		'Handle the ShutDownWatcher message which is sent when the Progress process
		'must capture the @RISK simulation sendback and send the sendback to the
		'parent process for replay. 
		If ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.ShutDownWatcherInProgressProcessRequested) Then

			ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.ShutDownWatcherInProgressProcessRequested) = False
			If g_WatcherController IsNot Nothing Then
				Try
					' State is captured before CloseAndDispose. If serialization throws, the
					' watcher is not closed, but the reference is still cleared and the response
					' is still sent.
					SerializationUtil.SerializeObjectToTempFile(g_WatcherController.GetWatcherStoppingInformation)

					g_WatcherController.CloseAndDispose()

				Catch ex As Exception

				End Try

				g_WatcherController = Nothing
				' With no watcher, the request is cleared but no response is set.
				ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.ShutDownWatcherInProgressProcessResponseReceived) = True

			End If

		End If

	End Sub
End Class
