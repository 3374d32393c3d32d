' Shows a small topmost progress window over Excel while an optimization or constraint-solver run
' proceeds. The owner builds it and then calls UpdateWindow repeatedly; each call pulls fresh
' figures from the shared OptProgressInformation and refreshes the buttons, progress bar and value
' fields. Until the watcher channel reports a trial under way, InitializationTimer drives an
' estimated progress value and keeps the action buttons disabled. Button clicks become Friend
' events for the owner to act on, while m_PreventEvents stops check changes made by the form
' itself from raising them. Closing is cancelled until GoToStoppingConfig runs or an update sees a
' stopping mode.
Imports DevExpress.XtraEditors
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reports
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main

Friend Class OptProgressWindowSmall
    Inherits GalvatorForm

    ''' <summary>
    ''' Set while the form changes button check states itself, so the CheckedChanged handlers raise
    ''' no command events for those changes.
    ''' </summary>
    Private m_PreventEvents As Boolean
    Private m_Configuration As OptWatcherConfiguration
    Private m_ProgressInfo As OptProgressInformation
    ''' <summary>
    ''' While True, OnClosing cancels every close request. GoToStoppingConfig clears it, and
    ''' UpdateWindow recomputes it from the progress mode.
    ''' </summary>
    Private m_PreventClosing As Boolean
    ''' <summary>
    ''' Mode last chosen through GoToRunningConfig or GoToPausingConfig, which
    ''' RunPauseStopButtonsToPreviousState reapplies.
    ''' </summary>
    Private m_DialogConfiguration As OptimizationProgressMode
    ''' <summary>
    ''' Last known position. The Move handler compares against it so only a real change of position
    ''' is reported.
    ''' </summary>
    Private m_LastSeenTop As Integer
    Private m_LastSeenLeft As Integer
    ''' <summary>
    ''' Environment.TickCount when construction finished. InitializationTimer_Tick measures elapsed
    ''' initialization time from it.
    ''' </summary>
    Private m_TickCountAtInitialization As Integer
    ''' <summary>
    ''' Share of the bar still left above 90 percent once ten seconds of initialization have passed.
    ''' It shrinks by 5 percent on every later tick.
    ''' </summary>
    Private m_LastRemainingFraction As Double = 0.1
    ''' <summary>
    ''' True when neither a trial count nor a runtime limit is positive, or in constraint-solver
    ''' mode, because then there is no end point to measure progress against.
    ''' </summary>
    Private m_NoProgressBar As Boolean
    ''' <summary>
    ''' Guards hideProgressBar so the progress row's height is taken off only once.
    ''' </summary>
    Private m_HiddenProgressBar As Boolean
    Const EXPECTED_INIT_TIME As Long = 10000

    Public Sub New(p_Configuration As OptWatcherConfiguration, p_ProgressInfo As OptProgressInformation)
        MyBase.New(Globals.g_ProductContext)

        Globals.g_ProductContext.DebugLog.WriteText("OptProgressWindowSmall constructor: entering", True)
        m_Configuration = p_Configuration

        InitializeComponent()
        Globals.g_ProductContext.DebugLog.WriteText("InitializeComponent returned")

        ' A manual start position is needed so the location computed from the Excel window handle
        ' and the form height takes effect.
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = DefaultFormLocation(m_Configuration.ExcelHwnd, Me.Height)

        m_ProgressInfo = p_ProgressInfo

        ApplySVGButtonImage(DXCheckButtonStart.ImageOptions, SVGButtonImage.RunProcess, 16)
        ApplySVGButtonImage(DXCheckButtonPause.ImageOptions, SVGButtonImage.PauseProcess, 16)
        ApplySVGButtonImage(DXCheckButtonStop.ImageOptions, SVGButtonImage.StopProcess, 16)
        ApplySVGButtonImage(DXButtonShowWatcher.ImageOptions, SVGButtonImage.ShowWatcher, 16)
        ApplySVGButtonImage(DXDropDownButtonShowExcelRecalculations.ImageOptions, SVGButtonImage.ShowExcelRecalculations, 16)

        If m_Configuration.ConstraintSolverMode Then
            Localizer.SetWindowCaption("ConstraintSolver")
        Else
            ' An efficient-frontier run gives the caption key "SingleCPU_EF"; any other analysis
            ' type gives "SingleCPU".
            Dim modeExtension As String = If(m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier, "_EF", "")
            Localizer.SetWindowCaption($"SingleCPU{modeExtension}")
        End If

        Localizer.SetControlText(PalTLPLabelTrial)
        Localizer.SetControlText(PalTLPLabelRuntime)
        Localizer.SetControlText(PalTLPLabelOriginal)
        Localizer.SetControlText(PalTLPLabelBest)
        Localizer.SetControlTooltip(DXDropDownButtonShowExcelRecalculations)
        Localizer.SetControlTooltip(DXButtonShowWatcher)
        Localizer.SetControlTooltip(DXCheckButtonStart)
        Localizer.SetControlTooltip(DXCheckButtonPause)
        Localizer.SetControlTooltip(DXCheckButtonStop)

        ' Records a baseline position so the Move handler can tell later movement from the initial
        ' placement.
        m_LastSeenTop = Me.Top
        m_LastSeenLeft = Me.Left

        ' Efficient-frontier runs hide rows 4 and 5 of the information table. The height those
        ' rows freed is subtracted from both the root panel and the client area, so the form
        ' shrinks to fit.
        If m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            Dim rowsToHide As New List(Of Integer) From {4, 5}
            Dim reductionInHeight As Integer = OptSharedXLWatcherUtils.HideTableLayoutRows(tlpProgressInformation, rowsToHide)
            Me.DXPanelRoot.Height -= reductionInHeight
            Me.ClientSize = New Size(Me.ClientSize.Width, Me.ClientSize.Height - reductionInHeight)

        End If

        ' Starting point for the estimated initialization progress.
        m_TickCountAtInitialization = Environment.TickCount
        Globals.g_ProductContext.DebugLog.IndentSubtract()
        Globals.g_ProductContext.DebugLog.WriteText("OptProgressWindowSmall constructor: exiting")
        ' Without a control box, and with closing blocked, the user cannot dismiss the window
        ' mid-run.
        Me.ControlBox = False
        m_PreventClosing = True

        ' In Initializing mode no button is checked, and enabling depends only on whether
        ' InitializationTimer is running.
        UpdateButtons(OptimizationProgressMode.Initializing)

        ' Final delayed setting of the dialog size
        Dim scaleFactor As Double = 1
        ' Japanese text needs a client area 5.5 percent wider, e.g. 300 px becomes CInt(316.5) =
        ' 316 px.
        If Context.Language = DT.Core.Language.Japanese Then
            scaleFactor += 0.055
        End If

        Me.ClientSize = New Size(CInt(Me.ClientSize.Width * scaleFactor), Me.ClientSize.Height)


        ' A run with no progress bar loses row 0 at once, so the form opens at its reduced height.
        m_NoProgressBar = Not (m_Configuration.Runtime_TrialCount > 0 Or m_Configuration.Runtime_Milliseconds > 0) Or
    m_Configuration.ConstraintSolverMode
        If m_NoProgressBar Then
            hideProgressBar()
        End If

        ' turn on grip for resize
        Me.SizeGripStyle = Windows.Forms.SizeGripStyle.Show
    End Sub

    ''' <summary>
    ''' Called once the first trial exists, so the Start button shows as checked.
    ''' </summary>
    Public Sub InitializeAfterFirstTrial()
        UpdateButtons(OptimizationProgressMode.Running)
    End Sub

    ''' <summary>
    ''' Makes the window topmost, then hands the foreground back to Excel unless Excel is minimized.
    ''' The progress window stays visible without keeping the focus.
    ''' </summary>
    Public Sub OptProgressWindowSmall_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        WindowAPI.SetTopmost(Me.Handle, True)
        WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)
        If Not WindowAPI.IsMinimized(m_Configuration.ExcelHwnd) Then
            WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd)
        End If
    End Sub

    ''' <summary>
    ''' Progress info is refreshed first. When closing is allowed, topmost is cleared and the
    ''' foreground returns to the Excel window.
    ''' </summary>
    Protected Overrides Sub OnClosing(e As System.ComponentModel.CancelEventArgs)
        m_ProgressInfo.Update()
        If m_PreventClosing Then
            e.Cancel = True
        Else
            MyBase.OnClosing(e)
            WindowAPI.SetTopmost(Me.Handle, False)
            WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)
            WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd)
        End If
    End Sub

    ''' <summary>
    ''' Buttons are redrawn when the caller requests interface changes or the mode differs from
    ''' total_last_mode; the value fields are rewritten on every call.
    ''' </summary>
    Public Sub UpdateWindow(p_IncludeInterfaceStateChanges As Boolean)
        Static total_last_mode As OptimizationProgressMode = OptimizationProgressMode.Initializing
        Try
            ' Event suppression covers the whole update and is reset in Finally, so an exception
            ' cannot leave command events blocked.
            m_PreventEvents = True

            m_ProgressInfo.Update()
            ' Get rid of the "Do you really want to quit?" dialog when we're done:
            m_PreventClosing = Not (m_ProgressInfo.ProgressMode = OptimizationProgressMode.StopPending Or
                                         m_ProgressInfo.ProgressMode = OptimizationProgressMode.Stopping)

            ' The first trial reported by the watcher channel ends the initialization phase. From
            ' then on, DXProgress shows the real PercentComplete instead of the timer's estimate.
            If InitializationTimer.Enabled Then
                If OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay > 0 Then
                    InitializationTimer.Enabled = False
                End If
            End If

            If (p_IncludeInterfaceStateChanges Or total_last_mode <> m_ProgressInfo.ProgressMode) Then
                UpdateButtons(m_ProgressInfo.ProgressMode)
            End If

            ' The progress bar sets itself off if it's unable to reach 100 percent.
            If Not InitializationTimer.Enabled Then
                ' Localize the progress bar
                DXProgress.ResetText()

                ' hideProgressBar can run on every update because repeat calls do nothing.
                If m_NoProgressBar AndAlso Not InitializationTimer.Enabled Then
                    hideProgressBar()
                Else
                    DXProgress.EditValue = CInt(m_ProgressInfo.PercentComplete)
                End If
            End If

            ' Constraint-solver mode shows the raw trial count, while other modes use the
            ' preformatted display string.
            If m_Configuration.ConstraintSolverMode Then
                DXTextTrial.Text = CStr(m_ProgressInfo.NumTrials)
            Else
                DXTextTrial.Text = m_ProgressInfo.NumberTrialsToDisplay
            End If

            DXTextRuntime.Text = m_ProgressInfo.RuntimeToDisplay
            If m_Configuration.ConstraintSolverMode Then
                DXTextOriginal.Text = ConstraintSolver_ObjFuncValToDisplayString(m_ProgressInfo.OriginalValueWithPenalties, m_Configuration.ConstraintSolverMode)
                DXTextBest.Text = ConstraintSolver_ObjFuncValToDisplayString(m_ProgressInfo.BestValueWithPenalties, m_Configuration.ConstraintSolverMode)
            Else
                DXTextOriginal.Text = m_ProgressInfo.FormatOptimizationValue(m_ProgressInfo.OriginalValueWithPenalties, OptQuantityType.TargetCell)
                DXTextBest.Text = m_ProgressInfo.FormatOptimizationValue(m_ProgressInfo.BestValueWithPenalties, OptQuantityType.TargetCell)
            End If

            ' Make sure we're still on top.
            If (p_IncludeInterfaceStateChanges) Then
                WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)
                If (m_ProgressInfo.ProgressMode = OptimizationProgressMode.Running AndAlso
                    Not WindowAPI.IsMinimized(m_Configuration.ExcelHwnd)) Then
                    WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd)
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed, so a failed refresh does not reach the caller.
            Globals.g_ProductContext.DebugLog.WriteText("OptProgressWindowSmall.UpdateWindow: " & ex.ToString())
        Finally
            ' A full repaint happens only for updates that change the interface.
            If p_IncludeInterfaceStateChanges Then
                Refresh()
            End If
            m_PreventEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Removes table row 0, which holds the progress bar, and shrinks the root panel and the client
    ''' area by the same height.
    ''' </summary>
    Private Sub hideProgressBar()
        If Not m_HiddenProgressBar Then
            Dim reductionInHeight As Integer = OptSharedXLWatcherUtils.HideTableLayoutRows(tlpProgressInformation, New List(Of Integer) From {0})
            Me.DXPanelRoot.Height -= reductionInHeight
            Me.ClientSize = New Size(Me.ClientSize.Width, Me.ClientSize.Height - reductionInHeight)
            m_HiddenProgressBar = True
        End If
    End Sub

    ''' <summary>
    ''' Check states mirror the mode. Start and Pause are disabled during StopPending, and every
    ''' action button is disabled while InitializationTimer runs. The previous m_PreventEvents value
    ''' is restored, so a call from inside UpdateWindow keeps suppression on.
    ''' </summary>
    Private Sub UpdateButtons(p_Mode As OptimizationProgressMode)
        Dim formerValue As Boolean = m_PreventEvents
        m_PreventEvents = True
        DXCheckButtonStart.Checked = (p_Mode = OptimizationProgressMode.Running)
        DXCheckButtonPause.Checked = (p_Mode = OptimizationProgressMode.Paused)
        DXCheckButtonStop.Checked = (p_Mode = OptimizationProgressMode.StopPending)
        DXCheckButtonStart.Enabled = (Not (p_Mode = OptimizationProgressMode.StopPending) And Not InitializationTimer.Enabled)
        DXCheckButtonPause.Enabled = (Not (p_Mode = OptimizationProgressMode.StopPending) And Not InitializationTimer.Enabled)
        DXCheckButtonStop.Enabled = (Not InitializationTimer.Enabled)
        DXButtonShowWatcher.Enabled = (Not InitializationTimer.Enabled)
        DXDropDownButtonShowExcelRecalculations.Enabled = (Not InitializationTimer.Enabled)
        m_PreventEvents = formerValue
    End Sub

    ''' <summary>
    ''' Stores the mode so RunPauseStopButtonsToPreviousState can restore it later.
    ''' </summary>
    Public Sub GoToRunningConfig()
        m_DialogConfiguration = OptimizationProgressMode.Running
        UpdateButtons(m_DialogConfiguration)
    End Sub

    Public Sub GoToPausingConfig()
        m_DialogConfiguration = OptimizationProgressMode.Paused
        UpdateButtons(m_DialogConfiguration)
    End Sub

    ''' <summary>
    ''' Only unblocks closing; the buttons stay as they are.
    ''' </summary>
    Public Sub GoToStoppingConfig()
        ' Permits closing of the dialog.
        m_PreventClosing = False
    End Sub

    ''' <summary>
    ''' Reapplies the stored mode, undoing any check change the user made since then.
    ''' </summary>
    Public Sub RunPauseStopButtonsToPreviousState()
        UpdateButtons(m_DialogConfiguration)
    End Sub

    ''' <summary>
    ''' Only a real change of position sets the shared channel's screen-update flag and records the
    ''' new baseline.
    ''' </summary>
    Public Sub OptProgressWindowSmall_Move(sender As Object, e As EventArgs) Handles MyBase.Move
        If Not (m_LastSeenTop = Me.Top) Or Not (m_LastSeenLeft = Me.Left) Then
            OptSharedXLWatcherUtils.WatcherXLChannel_UpdateScreen = True
            m_LastSeenTop = Me.Top
            m_LastSeenLeft = Me.Left
        End If
    End Sub

#Region "User clicks on buttons."

    ''' <summary>
    ''' Only user clicks reach RaiseEvent, because the form's own check changes happen while
    ''' m_PreventEvents is set.
    ''' </summary>
    Private Sub DXCheckStart_CheckedChange(sender As Object, e As EventArgs) Handles DXCheckButtonStart.CheckedChanged
        If Not m_PreventEvents Then
            RaiseEvent CommandResume_Process()
        End If
    End Sub

    Private Sub DXCheckPause_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButtonPause.CheckedChanged
        If Not m_PreventEvents Then
            RaiseEvent CommandPause_Process()
        End If
    End Sub


    Private Sub DXCheckStop_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButtonStop.CheckedChanged
        If Not m_PreventEvents Then
            RaiseEvent CommandStop_Process(Me)
        End If
    End Sub

    ''' <summary>
    ''' Clearing ActiveControl stops these buttons from keeping the focus.
    ''' </summary>
    Private Sub ActionButtons_GotFocus(s As Object, e As EventArgs) Handles DXCheckButtonStart.GotFocus, DXCheckButtonPause.GotFocus,
        DXCheckButtonStop.GotFocus, DXButtonShowWatcher.GotFocus
        Me.ActiveControl = Nothing
    End Sub


    ''' <summary>
    ''' Clearing ActiveControl stops the read-only value boxes from keeping a caret or focus.
    ''' </summary>
    Private Sub TextBoxGotFocus(sender As Object, e As EventArgs) Handles DXTextTrial.GotFocus, DXTextRuntime.GotFocus,
        DXTextOriginal.GotFocus, DXTextBest.GotFocus
        Me.ActiveControl = Nothing
    End Sub

    ''' <summary>
    ''' Marks the watcher as displayed in the progress info, then asks the owner to show it.
    ''' </summary>
    Private Sub DXButtonShowWatcher_Click(sender As Object, e As EventArgs) Handles DXButtonShowWatcher.Click
        Static InitialShowWatcher As Boolean
        If Not InitialShowWatcher Then
            m_ProgressInfo.WatcherDisplayed = True
        End If
        RaiseEvent ShowWatcher()
    End Sub

#End Region

    ''' <summary>
    ''' Picks the bar text from the progress mode, including the percent value where the text key
    ''' takes it.
    ''' </summary>
    Private Sub DXProgress_CustomDisplayText(sender As Object, e As DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs) Handles DXProgress.CustomDisplayText
        Select Case m_ProgressInfo.ProgressMode
            Case OptimizationProgressMode.Running
                e.DisplayText = Localizer.MiscText("Optimizing", CStr(e.Value))
            Case OptimizationProgressMode.Paused
                e.DisplayText = Localizer.MiscText("Paused", CStr(e.Value))
            Case OptimizationProgressMode.StopPending
                e.DisplayText = Localizer.MiscText("Stopping")
            Case OptimizationProgressMode.Stopping
                e.DisplayText = Localizer.MiscText("StoppingProgress", CStr(e.Value))
            Case OptimizationProgressMode.Completed 'Shouldn't show, but just in case...
                e.DisplayText = Localizer.MiscText("Completed")
            Case Else 'Shouldn't show, but just in case...
                e.DisplayText = m_ProgressInfo.ProgressMode.ToString()
        End Select
        ' The timers are hacky text replacement
        If InitializationTimer.Enabled Then
            e.DisplayText = Localizer.MiscText("Initializing", CStr(e.Value))
        End If
    End Sub

    Friend Event CommandResume_Process()
    Friend Event CommandPause_Process()
    Friend Event CommandStop_Process(p_Form As Form)
    Friend Event ShowWatcher()
    Friend Event CommandShowExcelRecalcuations(p_Option As OptimizerShowRecalculations)

    ''' <summary>
    ''' While the channel reports a pending inconsistent-constraints or constraint-solver query, the
    ''' estimate freezes.
    ''' </summary>
    Private Sub InitializationTimer_Tick(s As Object, e As EventArgs) Handles InitializationTimer.Tick
        If (OptSharedXLWatcherUtils.WatcherXLChannel_InconsistentConstraintsQuery > 0 Or
            OptSharedXLWatcherUtils.WatcherXLChannel_ConstraintSolverQuery > 0) Then
            Exit Sub
        End If
        Dim timerRangeInMS As Integer = 10000
        Dim millisecondsToDate As Integer = Environment.TickCount - m_TickCountAtInitialization
        Dim proportionInitialized As Double
        ' Over the first ten seconds the bar rises linearly to 90 percent; e.g. at 5000 ms it
        ' shows 0.9 × 0.5 × 100 = 45.
        If millisecondsToDate <= timerRangeInMS Then
            proportionInitialized = 0.9 * (millisecondsToDate / timerRangeInMS) * 100
        Else
            ' After ten seconds the first tick gives 0.1 × 0.95 = 0.095, so (0.9 + 0.005) × 100 =
            ' 90.5, shown as CInt 90. Later ticks creep toward 100, capped at 99 so the bar never
            ' looks finished before the first trial.
            m_LastRemainingFraction *= 0.95
            proportionInitialized = (0.9 + (0.1 - m_LastRemainingFraction)) * 100
            If proportionInitialized > 99 Then
                proportionInitialized = 99
            End If

        End If
        DXProgress.EditValue = CInt(proportionInitialized)
    End Sub


    ''' <summary>
    ''' Creates the popup menu on first use and rebuilds its items on every opening, so they are
    ''' built from the current progress info.
    ''' </summary>
    Private Sub DXDropDownButtonShowExcelRecalculations_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonShowExcelRecalculations.ShowDropDownControl
        If DXDropDownButtonShowExcelRecalculations.DropDownControl Is Nothing Then
            ' We don't have a drop-down control yet, so we create one
            DXDropDownButtonShowExcelRecalculations.DropDownControl = New DevExpress.Utils.Menu.DXPopupMenu()
        End If

        Dim dropDownControl As DevExpress.Utils.Menu.DXPopupMenu = CType(DXDropDownButtonShowExcelRecalculations.DropDownControl, DevExpress.Utils.Menu.DXPopupMenu)

        ' Clear existing items in case we are re-opening the drop-down
        dropDownControl.Items.Clear()

        ' Add traditional drop-down submenu
        Dim items As DevExpress.Utils.Menu.DXMenuItemCollection = dropDownControl.Items
        ' Each item's click raises CommandShowExcelRecalcuations with that item's option: off,
        ' best only, or on.
        items.Add(CreateShowExcelRecalculationsMenuItem(Context, m_ProgressInfo, OptimizerShowRecalculations.ShowRecalcOff, Sub(sender2 As Object, e2 As EventArgs) RaiseEvent CommandShowExcelRecalcuations(OptimizerShowRecalculations.ShowRecalcOff), False))
        items.Add(CreateShowExcelRecalculationsMenuItem(Context, m_ProgressInfo, OptimizerShowRecalculations.ShowRecalcBest, Sub(sender2 As Object, e2 As EventArgs) RaiseEvent CommandShowExcelRecalcuations(OptimizerShowRecalculations.ShowRecalcBest), False))
        items.Add(CreateShowExcelRecalculationsMenuItem(Context, m_ProgressInfo, OptimizerShowRecalculations.ShowRecalcOn, Sub(sender2 As Object, e2 As EventArgs) RaiseEvent CommandShowExcelRecalcuations(OptimizerShowRecalculations.ShowRecalcOn), False))
    End Sub
End Class
