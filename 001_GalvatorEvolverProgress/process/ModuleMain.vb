Imports Galvator.DT.Core
Imports Galvator.Evolver.Progress

''' <summary>
''' Evolver's progress process, as 017 is Risk's: Evolver starts it at load with its major version (" 8") and, while an
''' optimization runs, asks it over the cross-process channels to open and close the optimization watcher.
''' </summary>
Module ModuleMain

    Private m_ProgressLibrary As Library
    Private m_WatcherController As OptWatcherController
    Private WithEvents m_Timer As Timer
    Private m_Shutdown As Boolean
    Private m_DebugLog As DebugLog

    <STAThread()>
    Sub Main(ByVal args() As String)
        m_ProgressLibrary = New Library
        m_DebugLog = New DebugLog("Galvator.Evolver.ProgressProcess.log", LogEnabledState.Enabled)
        m_ProgressLibrary.Initialize(CInt(args(0)), m_DebugLog)
        ' No form is shown: the loop dispatches the timer's ticks (every half second) until ShutdownApplication.
        m_Timer = New Timer With {.Interval = 500, .Enabled = True}
        Application.Run()
    End Sub

    Private Sub ShutdownApplication()
        If m_Shutdown Then Return
        m_Shutdown = True
        m_Timer.Enabled = False
        Try
            m_ProgressLibrary.Shutdown()
        Catch ex As Exception
        End Try
        Application.Exit()
    End Sub

    Private Function Flag(ByVal p_Channel As CrossProcessChannels) As Boolean
        Return ChannelUtil.CrossProcessChannel_BooleanValue(p_Channel)
    End Function

    Private Sub TimerTick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        ' Evolver's shutdown asks first and waits (up to 10 s) for PrintPassed.
        If Flag(CrossProcessChannels.ShutdownEvolverProgressProcess) Then
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.PrintPassed) = True
            ShutdownApplication()
            Return
        End If

        ' Evolver holds this mutex while it is loaded.
        If Not MutexUtil.MutexCheckIfOwned(MutexUtil.EVOLVER_MUTEX_ADDIN_LOADED) Then
            ShutdownApplication()
            Return
        End If

        ' A run starts: the configuration is in the temp file; Evolver waits for the answer before it goes on.
        If Flag(CrossProcessChannels.StartWatcherWindow) Then
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.StartWatcherWindow) = False
            m_WatcherController = m_ProgressLibrary.CreateWatcherController()
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.WatcherInstantiatedInProgressProcessResponseReceived) = True
        End If

        ' The run ended: the watcher's stopping information goes to the temp file, where Evolver reads it after the answer.
        If Flag(CrossProcessChannels.CloseProgressWindow) Then
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CloseProgressWindow) = False
            If m_WatcherController IsNot Nothing Then
                Try
                    SerializationUtil.SerializeObjectToTempFile(m_WatcherController.GetWatcherStoppingInformation)
                    m_WatcherController.CloseAndDispose()
                Catch ex As Exception
                    m_DebugLog.WriteText("Closing the watcher failed: " & ex.ToString())
                End Try
                m_WatcherController = Nothing
                ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.ShutDownWatcherInProgressProcessResponseReceived) = True
            End If
        End If
    End Sub

End Module
