Imports System
Imports System.IO
Imports System.Threading
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Timers
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Imports Galvator
Imports Galvator.Evolver.Main
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing


''' <summary>
''' Public members are exposed to COM clients through late-bound IDispatch.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDispatch)> _
Public Class OptWatcherController

    Private WithEvents m_ProgressSmall As OptProgressWindowSmall
    Private WithEvents m_Watcher As OptWatcherWindow
    Private m_ProgressInfo As OptProgressInformation
    Private m_InitializedAfterFirstTrial As Boolean
    Private m_Configuration As OptWatcherConfiguration
    Private WithEvents m_StoppingTimer As Timers.Timer
    Private m_IsPaused As Boolean

#Region "ShowHide windows"
    ''' <summary>
    ''' The progress information is created first because both windows take it. The controller
    ''' starts with the compact window shown.
    ''' </summary>
    Friend Sub New(ByVal p_Configuration As OptWatcherConfiguration)

        g_ProductContext.DebugLog.WriteText("OptWatcherController constructor: entering", False)

        m_Configuration = p_Configuration
        Localization.DebugMode = p_Configuration.DebugLocalization
        m_ProgressInfo = New OptProgressInformation(p_Configuration)

        m_ProgressSmall = New OptProgressWindowSmall(p_Configuration, m_ProgressInfo)
        m_Watcher = New OptWatcherWindow(p_Configuration, m_ProgressInfo)
        ShowProgressSmall()
    End Sub
    Friend Sub ShowWatcher()

        ' Show window
        WindowAPI.SetTopmost(m_Watcher.Handle, True)
        ' Excel's process is allowed to take the foreground, and it is only brought forward when
        ' it is not minimized.
        WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)
        If (Not WindowAPI.IsMinimized(m_Configuration.ExcelHwnd)) Then
            WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
        End If

        ' "Progress" is recorded here and returned as VisitedTabs in the stopping information.
        m_ProgressInfo.VisitedTabs.Add("Progress")

        ' Close related windows
        m_Watcher.Visible = True
        m_ProgressSmall.Visible = False
    End Sub
    Friend Sub ShowProgressSmall()

        WindowAPI.SetTopmost(m_ProgressSmall.Handle, True)
        WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)
        If (Not WindowAPI.IsMinimized(m_Configuration.ExcelHwnd)) Then
            WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
        End If
        m_ProgressSmall.Visible = True

        m_Watcher.Visible = False

    End Sub
#End Region

#Region "MarshalCalls"

    ''' <summary>
    ''' Builds a snapshot for the results summary. m_ProgressInfo is not updated here, so the values
    ''' reflect its last Update.
    ''' </summary>
    Public Function GetWatcherStoppingInformation() As OptWatcherStoppingInformation
        Dim l_WatcherStoppingInformation = New OptWatcherStoppingInformation
        l_WatcherStoppingInformation.TestString = "Hello from OptWatcherStoppingInformation"
        l_WatcherStoppingInformation.BestValue = m_ProgressInfo.BestValueWithPenalties
        l_WatcherStoppingInformation.StatusBarText = m_ProgressInfo.GetStatusString()
        l_WatcherStoppingInformation.NumTrialsDone = m_ProgressInfo.LastTrial
        l_WatcherStoppingInformation.LastProgressStep = m_ProgressInfo.ProgressStep
        l_WatcherStoppingInformation.OriginalValue = m_ProgressInfo.OriginalValueWithPenalties
        l_WatcherStoppingInformation.BestStdDev = m_ProgressInfo.BestStvDev
        l_WatcherStoppingInformation.AllTrialsGraphData = m_ProgressInfo.AllTrialsGraphData
        l_WatcherStoppingInformation.LastTrialsGraphData = m_ProgressInfo.LastTrialsGraphData
        l_WatcherStoppingInformation.FormLocation = m_Watcher.Location
        l_WatcherStoppingInformation.NumValidTrials = m_ProgressInfo.NumValidTrials
        l_WatcherStoppingInformation.NumTrialsShown = m_ProgressInfo.NumTrialsShown
        l_WatcherStoppingInformation.BestTrialNumber = m_ProgressInfo.BestTrialNumber
        l_WatcherStoppingInformation.EFAllTrialsGraphDataArrays = m_ProgressInfo.EFAllTrialsGraphDataArrays
        l_WatcherStoppingInformation.EFGraphData = m_ProgressInfo.EFGraphData
        ' Zero constraining values gives 0 instead of dividing by zero. Otherwise CType rounds to
        ' the nearest integer with ties going to even: 250 trials over 4 values gives 62.5, which
        ' becomes 62, and 70 over 4 gives 17.5, which becomes 18.
        l_WatcherStoppingInformation.EFNumTrialsDone = If(m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count = 0, 0, CType(m_ProgressInfo.LastTrial / m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count, Integer))
        m_ProgressInfo.GetConstraintValues(OptimizerWhichSolution.Best, l_WatcherStoppingInformation.BestConstraintArray)
        m_ProgressInfo.GetConstraintValues(OptimizerWhichSolution.Original, l_WatcherStoppingInformation.OriginalConstraintArray)
        m_ProgressInfo.GetConstraintValues(OptimizerWhichSolution.Last, l_WatcherStoppingInformation.LastConstraintArray)
        l_WatcherStoppingInformation.VisitedTabs = m_ProgressInfo.VisitedTabs
        l_WatcherStoppingInformation.WatcherDisplayed = m_ProgressInfo.WatcherDisplayed

        Return l_WatcherStoppingInformation
    End Function


#End Region

#Region "UtilitiesForEventHandlers"

    Public Sub CloseAndDispose()
        If m_ProgressSmall IsNot Nothing Then
            m_ProgressSmall.GoToStoppingConfig()
            m_ProgressSmall.Close()
            ' Clearing the field makes a second call skip this window.
            m_ProgressSmall = Nothing
        End If

        If m_Watcher IsNot Nothing Then
            'create a picture file from the image on the watcher window, so it can be used on the "Optimization results" dialog of Evolver
            'May 23, 2018: If this throws an exception, continue on
            Try
                ' The image is saved as a 650 by 400 PNG before the watcher is switched and
                ' closed.
                m_Watcher.GraphAllTrials.Graph.SaveImageFile(m_Configuration.ProgressGraphPath, DT.Graphing.ImageFileFormat.Png, 650, 400, False)
            Catch ex As System.Exception
            End Try
            'May 23, 2018: If this throws an exception, continue on
            Try
                m_Watcher.GoToStoppingConfig()
            Catch ex As System.Exception

            End Try
            m_Watcher.Close()
            ' Clearing the field makes a second call skip this window.
            m_Watcher = Nothing
        End If

    End Sub
#End Region

#Region "EventHandlers"
    Private Sub SwitchToWatcher() Handles m_ProgressSmall.ShowWatcher
        ShowWatcher()
    End Sub
    Private Sub SwitchToProgressSmall() Handles m_Watcher.ShowSimpleProgress
        ShowProgressSmall()
    End Sub

    Private Sub InitializeAfterFirstTrial() Handles m_Watcher.InitializeAfterFirstTrialIfReady
        If OptSharedXLWatcherUtils.WatcherXLChannel_FirstTrialInfoAvailable AndAlso Not m_InitializedAfterFirstTrial Then
            ' The flag is set before the initializers run, so this body runs at most once, even if
            ' one of the calls throws.
            m_InitializedAfterFirstTrial = True

            m_ProgressSmall.InitializeAfterFirstTrial()

            Dim l_NumTrialsShown = OptSharedXLWatcherUtils.WatcherXLChannel_GraphAllTrialsInitialNumTrialsShown
            Dim l_NumLastTrialsToShow = OptSharedXLWatcherUtils.WatcherXLChannel_NumLastTrialsToShow
            m_Watcher.InitializeAfterFirstTrial(l_NumTrialsShown, l_NumLastTrialsToShow)
            ' Excel is told about initialization only after both windows have been initialized.
            OptSharedXLWatcherUtils.WatcherXLChannel_InitializedAfterFirstTrial = True

        End If

    End Sub

    Private Sub CheckForXLRequestToAskUserAboutSolverAndProcessTheRequest() Handles m_Watcher.CheckForXLRequestToAskUserAboutSolverAndProcessTheRequest

        Dim l_LastError As Integer
        Dim l_XLQuery As Integer
        Dim l_TimersStopped As Boolean

        Try
            l_XLQuery = OptSharedXLWatcherUtils.WatcherXLChannel_ConstraintSolverQuery
            If l_XLQuery > 0 Then

                If m_ProgressSmall.Visible Then
                    WindowAPI.SetTopmost(m_ProgressSmall.Handle, False)
                End If

                'watcher might be hidden at this point, but may still be counting


                ProgressWindows_Stoptimers()
                l_TimersStopped = True

                ' -2 means cancel and stays unless the user answers yes. Any negative value marks
                ' the query as answered.
                l_LastError = -2 '"Cancel"
                Dim l_Message As String
                If l_XLQuery = 1 Then
                    l_Message = Main.OptUtilsGeneral.GetOptimizerLocalizedString(g_ProductContext, "Message_OneConstraintNotMetOnFirstTrialGA")
                Else
                    l_Message = Main.OptUtilsGeneral.GetOptimizerLocalizedString(g_ProductContext, "Message_ConstraintsNotMetOnFirstTrialGA")
                End If


                If g_ProductContext.DisplayAppYesNoQuery(l_Message) Then l_LastError = -1 '"yes"

                ProgressWindows_Resumetimers()
                l_TimersStopped = False

            End If
        Catch ex As Exception
            ' A failure counts as yes. If reading the channel itself throws, the yes is still
            ' written back below.
            l_LastError = -1 ' yes
            If l_TimersStopped Then ProgressWindows_Resumetimers()
        Finally
            ' The compact window is made topmost again in Finally, so an exception during the
            ' query cannot leave it lowered.
            If l_XLQuery > 0 Then
                If m_ProgressSmall.Visible Then
                    WindowAPI.SetTopmost(m_ProgressSmall.Handle, True)
                End If
            End If
        End Try

        'Set only if it is a yes or cancel.
        'So the query only happens once even if the buttons are pressed multiple times
        If l_LastError < 0 Then
            OptSharedXLWatcherUtils.WatcherXLChannel_ConstraintSolverQuery = l_LastError
        End If

    End Sub

    Private Sub CheckForXLRequestToAskUserWhetherToRunWithPotentiallyInconsistentConstraintsAndProcessTheRequest() Handles m_Watcher.CheckForXLRequestToAskUserWhetherToRunWithPotentiallyInconsistentConstraintsAndProcessTheRequest
        Dim l_LastError As Integer
        Dim l_TimersStopped As Boolean
        Try
            'check for request to ask the user whether to run anyway with potentially inconsistent constraints
            If OptSharedXLWatcherUtils.WatcherXLChannel_InconsistentConstraintsQuery > 0 Then

                'This should make the form modal and wait for the answer before finishing the timer interval and proceding with coding below this line

                l_LastError = -1 ' yes

                ' The watcher timer is stopped while the modal query is shown and resumed after
                ' the answer.
                ProgressWindows_Stoptimers()
                l_TimersStopped = True

                If g_ProductContext.DisplayAppYesNoQuery(Main.OptUtilsGeneral.GetOptimizerLocalizedString(g_ProductContext, "S5201_Message_ConstraintsProbablyCannotBeMet")) Then l_LastError = -1 Else l_LastError = -2

                ProgressWindows_Resumetimers()
                l_TimersStopped = False

            End If

        Catch ex As Exception
            l_LastError = -1 '"yes"
            If l_TimersStopped Then ProgressWindows_Resumetimers()
        End Try

        'Only set if it is a yes or cancel.
        'So the query only happens once even if the buttons are pressed multiple times
        If l_LastError < 0 Then
            OptSharedXLWatcherUtils.WatcherXLChannel_InconsistentConstraintsQuery = l_LastError
        End If
    End Sub

    Private Sub ProcessProgressWindowUpdateRequest(ByVal p_ForceUpdateOfEverything As Boolean, ByVal p_UpdateLastResult As Boolean) Handles m_Watcher.ProgressWindowsUpdateRequired
        Try
            ' The pop lock is held across the info update and both window updates. Finally
            ' releases it even when an update throws, and Catch rethrows the exception unchanged.
            EvLib.EvPopLock(g_ProductContext, m_Configuration.PopHandle)

            If p_UpdateLastResult Then
                m_ProgressInfo.Update()
            End If
            m_ProgressSmall.UpdateWindow(p_ForceUpdateOfEverything)
            m_Watcher.UpdateWindow(p_ForceUpdateOfEverything, p_UpdateLastResult)
        Catch
            Throw
        Finally
            EvLib.EvPopUnlock(g_ProductContext, m_Configuration.PopHandle)
        End Try
    End Sub

    Private Sub ProcessResumeCommand() Handles m_Watcher.CommandResume_Process, m_ProgressSmall.CommandResume_Process
        m_ProgressInfo.Update()

        ' Only a paused run is set back to Running. Otherwise the call just refreshes the windows
        ' and timers.
        If m_ProgressInfo.ProgressMode = OptimizationProgressMode.Paused Then
            OptSharedXLWatcherUtils.SetRunningState(m_Configuration.PopHandle, EvLib.EvRunStatus.Optimizing)
        End If

        ProcessProgressWindowUpdateRequest(True, True)

        ProgressWindows_SetRunningConfig()

        ProgressWindows_Resumetimers()

        m_IsPaused = False

    End Sub

    Private Sub ProcessPauseCommand() Handles m_Watcher.CommandPause_Process, m_ProgressSmall.CommandPause_Process
        m_ProgressInfo.Update()

        ' m_IsPaused also blocks a repeated pause request that arrives while ProgressMode does not
        ' yet read Paused, so the pause steps run once until the next resume.
        If Not (m_ProgressInfo.ProgressMode = OptimizationProgressMode.Paused Or m_IsPaused) Then

            If m_ProgressInfo.ProgressMode = OptimizationProgressMode.Running Then
                OptSharedXLWatcherUtils.SetRunningState(m_Configuration.PopHandle, EvLib.EvRunStatus.MarkToPause)
            End If

            ProcessProgressWindowUpdateRequest(True, True)

            ProgressWindows_SetPausingConfig()

            ProgressWindows_Stoptimers()

            m_IsPaused = True

        End If

    End Sub

    Private Sub ProcessStopCommand(ByVal p_ParentForm As Form) Handles m_Watcher.CommandStop_Process, m_ProgressSmall.CommandStop_Process
        m_ProgressInfo.Update()

        ' The mode is captured before the confirmation dialog, and the No branch restores
        ' PauseDone or Running from this value rather than from the mode after the dialog.
        Dim l_ProgressMode = m_ProgressInfo.ProgressMode 'grab the status of progress at the current update

        ' The lock is held for the whole confirmation dialog and is released at the end of this
        ' method on both branches.
        EvLib.EvPopLock(g_ProductContext, m_Configuration.PopHandle)
        Try

        If l_ProgressMode = OptimizationProgressMode.StopPending Then
            'nothing
        Else
            'Stop the GA as soon as the current trial is done.
            'This is now done so that the GA will show the best trial (if that's the best trial).
            'Otherwise other trials after the best trial get evaluated and the best trial appears
            'as red in the watcher.
            If l_ProgressMode <> OptimizationProgressMode.Paused Then
                OptSharedXLWatcherUtils.SetRunningState(m_Configuration.PopHandle, EvLib.EvRunStatus.MarkToPause)
            End If
            ProgressWindows_Stoptimers()

            'this times out by itself, but doesn't check what happens in between the timeouts, which may occur because of message pump events
            'For now, repeating the StoppingTimer_Tick might take care of losing control, and 500 ms was as low as possible in my testing: it hit actually 250
            m_StoppingTimer = New Timers.Timer(500)

            With m_StoppingTimer
                .Enabled = True
                .Start()
            End With

            'Make the stopping confirmation message appear on top of the main watcher form.
            'The main watcher form is a top-most form, so if the stopping confirmation comes up
            'underneath the main form you can't see it. Also, if the main watcher form were moved
            'so that it was out of the way of the Excel window and the stopping confirmation
            'box comes up underneath the Excel window, then you can't see/hit the stop confirmation box.
            p_ParentForm.TopMost = True
            Dim l_Confirmed As Boolean = g_ProductContext.DisplayFormYesNoQuery(p_ParentForm, g_ProductContext.ResourceString(LocalizedStringCategory.Optimizer, "OptWatcher_StopOptimization"))

            'watcher might be hidden at this point, but may still be counting

            If Not m_IsPaused Then
                ProgressWindows_Resumetimers()
            End If

            'When Evolver is left in a state after stopping, this small
            'function is required.
            WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)

            m_StoppingTimer.Stop()
            m_StoppingTimer.Enabled = False
            If m_StoppingTimer IsNot Nothing Then
                m_StoppingTimer.Dispose()
            End If
            m_StoppingTimer = Nothing

            m_ProgressInfo.Update()

            ' After a confirmed stop, timers resume even if the run was paused, so the windows
            ' keep updating until the stop completes.
            If l_Confirmed Then
                OptSharedXLWatcherUtils.SetRunningState(m_Configuration.PopHandle, EvLib.EvRunStatus.MarkToStop)
                m_ProgressInfo.StopInitiated()
                ProgressWindows_Resumetimers()
                ProcessProgressWindowUpdateRequest(True, True)

            Else
                OptSharedXLWatcherUtils.SetRunningState(m_Configuration.PopHandle, If(l_ProgressMode = OptimizationProgressMode.Paused, EvLib.EvRunStatus.Paused, EvLib.EvRunStatus.Optimizing))
                ProgressWindowsResumePreviousStatus()
                ' A paused run is not refreshed after a declined stop, so the paused display stays
                ' as it was.
                If Not m_IsPaused Then ProcessProgressWindowUpdateRequest(True, True)

            End If
        End If

        Finally
            EvLib.EvPopUnlock(g_ProductContext, m_Configuration.PopHandle)
        End Try

    End Sub

    Private Sub ProcessShowExcelRecalculationsCommand(ByVal p_Option As OptimizerShowRecalculations) Handles m_Watcher.CommandShowExcelRecalcuations, m_ProgressSmall.CommandShowExcelRecalcuations
        m_ProgressInfo.ShowExcelRecalculations = p_Option
        ' The option is kept locally and also written to the channel so the Excel side sees it.
        OptSharedXLWatcherUtils.WatcherXLChannel_ShowExcelRecalculations = p_Option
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

    Private Sub ProgressWindows_Stoptimers()
        m_Watcher.StopTimer()
    End Sub

    Private Sub ProgressWindows_Resumetimers()
        m_Watcher.ResumeTimer()
    End Sub

    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread while the modal dialog is open.
    ''' The handler only sets a channel flag every 500 ms.
    ''' </summary>
    Private Sub StoppingTimer_Tick() Handles m_StoppingTimer.Elapsed
        OptSharedXLWatcherUtils.WatcherXLChannel_UpdateScreen = True
    End Sub

#End Region

End Class
