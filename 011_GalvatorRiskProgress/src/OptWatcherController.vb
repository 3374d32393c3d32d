Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core.EvLib

''' <summary>
''' COM late binding (AutoDispatch) exposes only the Public members, GetWatcherStoppingInformation
''' and CloseAndDispose; the Friend members stay internal to the add-in.
''' </summary>
<Runtime.InteropServices.ComVisible(True)>
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDispatch)>
Public Class OptWatcherController
    Private WithEvents m_ProgressSmall As OptProgressWindowSmall
    Private WithEvents m_Watcher As OptWatcherWindow

    Private m_ProgressInfo As OptProgressInformation
    Private m_InitializedAfterFirstTrial As Boolean
    Private m_Configuration As OptWatcherConfiguration

    Private WithEvents m_StoppingTimer As Timers.Timer
    Private m_IsPaused As Boolean

    Friend Sub New(p_Configuration As OptWatcherConfiguration)
        'Callers:  Excel add-in after (always) the optimization configuration has run successfully
        '          pop up the stuff that shows what's happening during the optimization

        g_ProductContext.DebugLog.WriteText("OptWatcherController constructor: entering", False)
        m_Configuration = p_Configuration

        Galvator.DT.Core.Localization.DebugMode = p_Configuration.DebugLocalization

        ' Both windows take this shared progress object, so it must exist before either window is
        ' built.
        m_ProgressInfo = New OptProgressInformation(p_Configuration)
        m_ProgressSmall = New OptProgressWindowSmall(p_Configuration, m_ProgressInfo)

        m_Watcher = New OptWatcherWindow(p_Configuration, m_ProgressInfo)

        ' The run always starts with the small window shown and the detailed watcher hidden.
        ShowProgressSmall()
    End Sub

    Friend Sub ShowWatcher()
        ' The window is made topmost, then Excel is given the foreground so the user keeps working
        ' in Excel while the window stays visible above it.
        DT.CoreUI.WindowAPI.SetTopmost(m_Watcher.Handle, True)
        DT.CoreUI.WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)
        ' The foreground step is skipped when Excel is minimized.
        If Not Galvator.DT.CoreUI.WindowAPI.IsMinimized(m_Configuration.ExcelHwnd) Then
            DT.CoreUI.WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
        End If

        ' Visited tabs are saved in the stopping information, so the stopped watcher can tell the
        ' progress tab was seen.
        m_ProgressInfo.VisitedTabs.Add("Progress")

        m_Watcher.Visible = True
        m_ProgressSmall.Visible = False
    End Sub

    Friend Sub ShowProgressSmall()
        DT.CoreUI.WindowAPI.SetTopmost(m_ProgressSmall.Handle, True)
        DT.CoreUI.WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)
        If Not Galvator.DT.CoreUI.WindowAPI.IsMinimized(m_Configuration.ExcelHwnd) Then
            DT.CoreUI.WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
        End If

        m_ProgressSmall.Visible = True
        m_Watcher.Visible = False
    End Sub

    ''' <summary>
    ''' Must be called before CloseAndDispose, which sets m_Watcher to Nothing and would make the
    ''' FormLocation read below fail.
    ''' </summary>
    Public Function GetWatcherStoppingInformation() As OptWatcherStoppingInformation
        '  This class is used to pass informaton about the Watcher that needs to be saved
        '    so that it can be used by a later OptWatcher that works from the saved info
        '  If this ever gets disposed, restarting the Watcher control at Stopped state will no longer work

        Dim l_OptStoppping As New OptWatcherStoppingInformation()

        l_OptStoppping.TestString = "Hello from OptWatcherStoppingInformation"
        l_OptStoppping.BestValue = m_ProgressInfo.BestValueWithPenalties
        l_OptStoppping.StatusBarText = m_ProgressInfo.GetStatusString
        l_OptStoppping.NumTrialsDone = m_ProgressInfo.LastTrial
        l_OptStoppping.LastProgressStep = m_ProgressInfo.ProgressStep
        l_OptStoppping.OriginalValue = m_ProgressInfo.OriginalValueWithPenalties
        l_OptStoppping.BestStdDev = m_ProgressInfo.BestStvDev

        l_OptStoppping.AllTrialsGraphData = m_ProgressInfo.AllTrialsGraphData
        l_OptStoppping.LastTrialsGraphData = m_ProgressInfo.LastTrialsGraphData
        l_OptStoppping.FormLocation = m_Watcher.Location
        l_OptStoppping.NumValidTrials = m_ProgressInfo.NumValidTrials
        l_OptStoppping.NumTrialsShown = m_ProgressInfo.NumTrialsShown
        l_OptStoppping.BestTrialNumber = m_ProgressInfo.BestTrialNumber

        l_OptStoppping.EFAllTrialsGraphDataArrays = m_ProgressInfo.EFAllTrialsGraphDataArrays
        l_OptStoppping.EFGraphData = m_ProgressInfo.EFGraphData
        ' A count of zero yields 0 instead of dividing by zero. "/" gives a Double and CInt rounds
        ' half to even: 25 trials over 10 values gives 2.5, stored as 2, while 35 over 10 gives 4.
        l_OptStoppping.EFNumTrialsDone = If(m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count = 0, 0, CInt(m_ProgressInfo.LastTrial / m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count))
        m_ProgressInfo.GetConstraintValues(Main.OptimizerWhichSolution.Best, l_OptStoppping.BestConstraintArray)
        m_ProgressInfo.GetConstraintValues(Main.OptimizerWhichSolution.Original, l_OptStoppping.OriginalConstraintArray)
        m_ProgressInfo.GetConstraintValues(Main.OptimizerWhichSolution.Last, l_OptStoppping.LastConstraintArray)
        l_OptStoppping.VisitedTabs = m_ProgressInfo.VisitedTabs
        l_OptStoppping.WatcherDisplayed = m_ProgressInfo.WatcherDisplayed
        Return l_OptStoppping
    End Function

    Public Sub CloseAndDispose()
        'Called whenever OverallOptCleanup gets called (and stops the Watcher)
        If m_ProgressSmall IsNot Nothing Then
            ' The small window is closed first and independently of the watcher. A second call
            ' finds both fields Nothing and exits with no effect.
            m_ProgressSmall.GoToStoppingConfig()
            m_ProgressSmall.Close()
            m_ProgressSmall = Nothing
        End If

        If m_Watcher Is Nothing Then Exit Sub

        ' Any failure while saving the 650x400 PNG is swallowed so the watcher is still closed. A
        ' failed save also skips GoToStoppingConfig.
        Try
            'Graph as an image
            m_Watcher.PalGraphAllTrials_EfficientFrontier.Graph.SaveImageFile(m_Configuration.ProgressGraphPath,
                                                                              Galvator.DT.Graphing.ImageFileFormat.PNG,
                                                                              650, 400, False)
            m_Watcher.GoToStoppingConfig()
        Catch ex As Exception
        End Try

        m_Watcher.Close()
        m_Watcher = Nothing
    End Sub

#Region "Display"

    Private Sub SwitchToWatcher() Handles m_ProgressSmall.ShowWatcher
        ShowWatcher()
    End Sub

    Private Sub SwitchToProgressSmall() Handles m_Watcher.ShowSimpleProgress
        ShowProgressSmall()
    End Sub

#End Region

#Region "XLResults to watcher channel"

    Private Sub InitializeAfterFirstTrial() Handles m_Watcher.InitializeAfterFirstTrialIfReady
        ' The flag makes this run once per controller even though the event may fire repeatedly.
        If WatcherXLChannel_FirstTrialInfoAvailable AndAlso Not m_InitializedAfterFirstTrial Then
            m_InitializedAfterFirstTrial = True

            m_ProgressSmall.InitializeAfterFirstTrial()
            m_Watcher.InitializeAfterFirstTrial(WatcherXLChannel_GraphAllTrialsInitialNumTrialsShown,
                                                WatcherXLChannel_NumLastTrialsToShow)
            ' This is set only after both windows are initialized, so the Excel side never sees it
            ' while they are half ready.
            WatcherXLChannel_InitializedAfterFirstTrial = True
        End If
    End Sub

    Private Sub CheckForXLRequestToAskUserAboutSolverAndProcessTheRequest() _
        Handles m_Watcher.CheckForXLRequestToAskUserAboutSolverAndProcessTheRequest

        Dim l_Response As Integer
        Dim l_RequestNum As Integer
        Dim l_TimersStopped As Boolean

        Try
            l_RequestNum = WatcherXLChannel_ConstraintSolverQuery
            ' A request of 1 selects the single-constraint message. Any larger value selects the
            ' multiple-constraints message.
            If l_RequestNum > 0 Then 'an XL thread is waiting for the watcher channel response 
                ' Topmost is dropped so the query is not hidden behind the small window. The
                ' Finally block restores it only when a request was handled.
                If m_ProgressSmall.Visible Then Galvator.DT.CoreUI.WindowAPI.SetTopmost(m_ProgressSmall.Handle, False)
                'show windows stopped, as otherwise they are still showing while the problem message is shown.
                ProgressWindows_Stoptimers()
                l_TimersStopped = True
                l_Response = MainConstants.WatcherChannel_NoResponseUseDefault

                ' Display message about one constraint for one trial versus multiple constraints for more than one trial GA
                Dim inputPrompt As String = If(l_RequestNum = 1, g_ProductContext.ResourceString(Galvator.DT.Core.LocalizedStringCategory.Optimizer, "RiskOptimizer_Message_OneConstraintNotMetOnFirstTrialGA", Nothing, Nothing, Nothing, Nothing),
                     g_ProductContext.ResourceString(Galvator.DT.Core.LocalizedStringCategory.Optimizer, "RiskOptimizer_Message_ConstraintsNotMetOnFirstTrialGA", Nothing, Nothing, Nothing, Nothing))

                ' With alerts off the query answers No, so the optimization continues.
                If g_ProductContext.DisplayAppYesNoQuery(inputPrompt,
                                                         Galvator.DT.CoreUI.DisplayAlertsOffQueryAction.ReturnFalse, Nothing) Then
                    l_Response = MainConstants.WatcherChannel_ResponseErrorCancelOptimization
                Else
                    l_Response = MainConstants.WatcherChannel_NoResponseUseDefault 'use default, i.e. continue
                End If

                'show windows running again
                ProgressWindows_Resumetimers()
                l_TimersStopped = False
            End If 'if l_RequestNum > 0 

        Catch ex As Exception
            ' Any failure cancels the optimization instead of leaving the Excel thread waiting
            ' with no answer.
            l_Response = MainConstants.WatcherChannel_ResponseErrorCancelOptimization
            If l_TimersStopped Then ProgressWindows_Resumetimers()
        Finally
            If l_RequestNum > 0 AndAlso m_ProgressSmall.Visible Then _
                Galvator.DT.CoreUI.WindowAPI.SetTopmost(m_ProgressSmall.Handle, True)
        End Try

        'Only write if it's the error (or something else weird)
        If l_Response < 0 Then WatcherXLChannel_ConstraintSolverQuery = l_Response
    End Sub

    Private Sub CheckForXLRequestToAskUserWhetherToRunWithPotentiallyInconsistentConstraintsAndProcessTheRequest() _
        Handles m_Watcher.CheckForXLRequestToAskUserWhetherToRunWithPotentiallyInconsistentConstraintsAndProcessTheRequest

        Dim l_Response As Integer
        Dim l_TimersStopped As Boolean

        Try
            If WatcherXLChannel_InconsistentConstraintsQuery > 0 Then 'an XL thread is waiting for the watcher channel response 
                ' Cancel is the starting answer, so a failure before the user replies still
                ' cancels.
                l_Response = MainConstants.WatcherChannel_ResponseErrorCancelOptimization

                'show windows stopped, as otherwise they are still showing while the problem message is shown.
                ProgressWindows_Stoptimers()
                l_TimersStopped = True

                If g_ProductContext.DisplayAppYesNoQuery(g_ProductContext.ResourceString(Galvator.DT.Core.LocalizedStringCategory.Optimizer, "RiskOptimizer_S5201_Message_ConstraintsProbablyCannotBeMet", Nothing, Nothing, Nothing, Nothing), Galvator.DT.CoreUI.DisplayAlertsOffQueryAction.ReturnFalse, Nothing) Then
                    l_Response = MainConstants.WatcherChannel_ResponseErrorCancelOptimization
                Else
                    ' Continuing under MCore also stops the small window's initialization timer,
                    ' because initialization must not run under that process.
                    l_Response = MainConstants.WatcherChannel_NoResponseUseDefault

                    'stop initialization from running under the MCore process
                    If m_Configuration.MCoreOptimization Then
                        m_ProgressSmall.InitializationTimer.Stop()
                        m_ProgressSmall.InitializationTimer.Enabled = False
                    End If
                End If
                'show windows running again
                ProgressWindows_Resumetimers()
                l_TimersStopped = False
            End If
        Catch ex As Exception
            l_Response = MainConstants.WatcherChannel_ResponseErrorCancelOptimization
            If l_TimersStopped Then ProgressWindows_Resumetimers()
        End Try

        'Only write if it's the error (or something else weird)
        If l_Response < 0 Then WatcherXLChannel_InconsistentConstraintsQuery = l_Response
    End Sub

    Private Sub ProcessProgressWindowUpdateRequest(p_ForceUpdateOfEverything As Boolean, p_UpdateLastResult As Boolean) _
        Handles m_Watcher.ProgressWindowsUpdateRequired
        ' Progress info is refreshed before both windows so they read the same state.
        If p_UpdateLastResult Then m_ProgressInfo.Update()
        m_ProgressSmall.UpdateWindow(p_ForceUpdateOfEverything)
        m_Watcher.UpdateWindow(p_ForceUpdateOfEverything, p_UpdateLastResult)
    End Sub

#End Region

#Region "OptWatcher control events"

    Private Sub ProcessResumeCommand() Handles m_Watcher.CommandResume_Process, m_ProgressSmall.CommandResume_Process
        ' The mode is read fresh. Only an optimizer that has actually reached Paused is set back
        ' to Running; one still Pausing keeps its state.
        m_ProgressInfo.Update()

        If m_ProgressInfo.ProgressMode = OptimizationProgressMode.Paused Then _
            OptSharedXLWatcherUtils.SetRunningState(m_Configuration.PopHandle, EvRunStatus.Optimizing)
        ProcessProgressWindowUpdateRequest(True, True)

        'do this last so that the status bars in the windows appear white (running) at the end
        ProgressWindows_SetRunningConfig()

        ProgressWindows_Resumetimers()
        m_IsPaused = False
    End Sub

    Private Sub ProcessPauseCommand() Handles m_Watcher.CommandPause_Process, m_ProgressSmall.CommandPause_Process
        'set population to paused state
        m_ProgressInfo.Update()
        ' A pause request while already paused, or while a pause is pending here, does nothing.
        Dim l_IsPausing As Boolean = m_ProgressInfo.ProgressMode = OptimizationProgressMode.Paused Or m_IsPaused

        If Not l_IsPausing Then
            ' Only a running optimizer is asked to pause, but the windows switch to the pausing
            ' look in every case.
            If m_ProgressInfo.ProgressMode = OptimizationProgressMode.Running Then
                OptSharedXLWatcherUtils.SetRunningState(m_Configuration.PopHandle, EvRunStatus.MarkToPause)
            End If
            ProcessProgressWindowUpdateRequest(True, True)

            'do this last so that the status bars in the windows appear yellow (pausing) at the end
            ProgressWindows_SetPausingConfig()
            ProgressWindows_Stoptimers()
            ' This is set before the optimizer confirms the pause, so a second pause click is
            ' ignored meanwhile.
            m_IsPaused = True
            'the message is not shown until after the optimizer has paused
            'no need to reset the timer - the timer is turned off by the optimizer during the pause
            'XL's response is to call OptWatcherServer_PauseOptimizer, which puts up the "paused" message after hitting the pause in the optimizer
        End If
    End Sub

    Private Sub ProcessStopCommand(p_ParentForm As Form) _
        Handles m_Watcher.CommandStop_Process, m_ProgressSmall.CommandStop_Process

        m_ProgressInfo.Update()
        Dim lastProgressStatus As OptimizationProgressMode = m_ProgressInfo.ProgressMode

        ' The population stays locked while the stop dialog is open. Both exits from this method
        ' unlock it.
        EvPopLock(g_ProductContext, m_Configuration.PopHandle)
        Try

        ' A stop already pending makes a second stop request do nothing.
        If lastProgressStatus = OptimizationProgressMode.StopPending Then Return

        ' need to set fact run should stop in population, state is checked after each trial and causes
        ' an Abort to be called instantly following a trial so if checked simultaneously with the pop lock/lock command
        ' the progress window will not get the chance to display the 'confirm stop dialog' 
        If lastProgressStatus <> OptimizationProgressMode.Paused Then _
        OptSharedXLWatcherUtils.SetRunningState(m_Configuration.PopHandle, EvRunStatus.MarkToPause)

        ProgressWindows_Stoptimers()

        ' While the modal confirmation blocks, this timer asks Excel to update the screen every
        ' 500 ms. Elapsed runs on a thread-pool thread and only sets a flag.
        m_StoppingTimer = New Timers.Timer(500)
        With m_StoppingTimer
            .Enabled = True
            .Start()
        End With

        '19430-Progress Dialog Always on Top
        p_ParentForm.TopMost = True
        Dim l_IsStopping As Boolean = g_ProductContext.DisplayFormYesNoQuery(p_ParentForm, g_ProductContext.ResourceString(Galvator.DT.Core.LocalizedStringCategory.Optimizer, "OptWatcher_StopOptimization", Nothing, Nothing, Nothing, Nothing), Nothing, Nothing)

        ' Timers were stopped before the dialog. They stay stopped if a pause had been requested.
        If Not m_IsPaused Then ProgressWindows_Resumetimers()

        DT.CoreUI.WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)

        m_StoppingTimer.Stop()
        m_StoppingTimer.Enabled = False
        If m_StoppingTimer IsNot Nothing Then
            m_StoppingTimer.Dispose()
        End If
        m_StoppingTimer = Nothing

        m_ProgressInfo.Update()

        If l_IsStopping Then
            OptSharedXLWatcherUtils.SetRunningState(m_Configuration.PopHandle, Galvator.DT.Core.EvLib.EvRunStatus.MarkToStop)
            m_ProgressInfo.StopInitiated()

            ' Timers resume even after a pause so the windows can show the stop in progress.
            ProgressWindows_Resumetimers()
            ProcessProgressWindowUpdateRequest(True, True)

        Else
            ' If the user declines, a run that was Paused goes back to Pending, and any other run
            ' goes back to Running.
            OptSharedXLWatcherUtils.SetRunningState(m_Configuration.PopHandle,
                                                    If(lastProgressStatus = OptimizationProgressMode.Paused,
                                                       EvRunStatus.Paused,
                                                       EvRunStatus.Optimizing))
            ProgressWindowsResumePreviousStatus()

            If Not m_IsPaused Then ProcessProgressWindowUpdateRequest(True, True)
        End If

        Finally
            EvPopUnlock(g_ProductContext, m_Configuration.PopHandle)
        End Try
    End Sub

    Private Sub ProgressWindows_SetRunningConfig()
        m_Watcher.GoToRunningConfig()
        m_ProgressSmall.GoToRunningConfig()
    End Sub

    Private Sub ProgressWindows_SetPausingConfig()
        m_Watcher.GoToPausingConfig()
        m_ProgressSmall.GoToPausingConfig()
    End Sub

    Private Sub ProgressWindowsResumePreviousStatus()
        m_Watcher.RunPauseStopButtonsToPreviousState()
        m_ProgressSmall.RunPauseStopButtonsToPreviousState()
    End Sub

    ''' <summary>
    ''' Only the watcher has a timer. The small window is refreshed through the watcher's
    ''' ProgressWindowsUpdateRequired event.
    ''' </summary>
    Private Sub ProgressWindows_Stoptimers()
        m_Watcher.StopTimer()
    End Sub 'ProgressWindows_Stoptimers

    Private Sub ProgressWindows_Resumetimers()
        m_Watcher.ResumeTimer()
    End Sub 'ProgressWindows_Resumetimers

    Private Sub StoppingTimer_Tick() Handles m_StoppingTimer.Elapsed
        WatcherXLChannel_UpdateScreen = True
    End Sub

#End Region

End Class
