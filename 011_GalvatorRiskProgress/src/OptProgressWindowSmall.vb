' Shows a small, always-on-top progress dialog for an optimization or constraint-solver run that
' sits beside the Excel window. The constructor sets the caption, labels, layout and width, and
' for multi-CPU runs starts an initialization timer that fills the progress bar with an estimate
' based on elapsed time. The owner then calls UpdateWindow repeatedly; each call reads the shared
' OptProgressInformation and refreshes the text fields, buttons and progress bar. Button check
' changes become events for the owner to act on, but only when m_PreventEvents is false. Closing
' is cancelled until a stop is under way.
#Region " Imports "

Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.Risk.Main
Imports DevExpress.XtraEditors.Controls

#End Region

Friend Class OptProgressWindowSmall
    Inherits GalvatorForm

#Region " Members "

    ''' <summary>
    ''' True while code is setting button states, so the CheckedChanged handlers do not raise those
    ''' changes as user commands.
    ''' </summary>
    Private m_PreventEvents As Boolean
    Private m_Configuration As OptWatcherConfiguration
    Private m_ProgressInfo As OptProgressInformation
    ''' <summary>
    ''' Makes OnClosing cancel every close request; it is cleared by a stop mode in UpdateWindow or
    ''' by GoToStoppingConfig.
    ''' </summary>
    Private m_PreventClosing As Boolean
    ''' <summary>
    ''' Holds the last mode set by GoToRunningConfig or GoToPausingConfig, which
    ''' RunPauseStopButtonsToPreviousState reapplies.
    ''' </summary>
    Private m_DialogConfiguration As OptimizationProgressMode
    ''' <summary>
    ''' Last known position, compared in the Move handler so that only a real change flags a screen
    ''' update.
    ''' </summary>
    Private m_LastSeenTop As Integer
    Private m_LastSeenLeft As Integer
    Private m_TickCountAtInitialization As Integer
    ''' <summary>
    ''' The share of the bar still left once the expected initialization time has passed; each late
    ''' timer tick shrinks it by 5%.
    ''' </summary>
    Private m_LastRemainingFraction As Double = 0.1

    Private m_NoProgressBar As Boolean
    Private m_HiddenProgressBar As Boolean


    ''' <summary>
    ''' Expected initialization times in milliseconds, used by InitializationTimer_Tick to turn
    ''' elapsed time into a percentage.
    ''' </summary>
    Private Const EXPECTED_INIT_TIME_SINGLE_CPU As Long = 10000
    Private Const EXPECTED_INIT_TIME_MULTI_CPU As Long = 25000


#End Region

#Region " Events "

    Friend Event ShowWatcher()
    Friend Event CommandResume_Process()
    Friend Event CommandPause_Process()
    ''' <summary>
    ''' Passes this form so the handler can use it, for example as an owner.
    ''' </summary>
    Friend Event CommandStop_Process(p_Form As Form)
#End Region

#Region "Window Initialization"

    Public Sub New(p_Configuration As OptWatcherConfiguration, p_ProgressInfo As OptProgressInformation)
        MyBase.New(g_ProductContext)

        g_ProductContext.DebugLog.WriteText("OptProgressWindowSmall constructor: entering", True)

        m_Configuration = p_Configuration

        InitializeComponent()
        g_ProductContext.DebugLog.WriteText("InitializeComponent returned", False)

        StartPosition = FormStartPosition.Manual
        ' Places the form manually from the Excel window handle and the form's height, instead of
        ' using the designer's start position.
        Location = Utilities.DefaultFormLocation(m_Configuration.ExcelHwnd, Height)

        m_ProgressInfo = p_ProgressInfo

        ApplySVGButtonImage(DXCheckButtonStart.ImageOptions, SVGButtonImage.ResumeEnabled, 16)
        ApplySVGButtonImage(DXCheckButtonPause.ImageOptions, SVGButtonImage.PauseEnabled, 16)
        ApplySVGButtonImage(DXCheckButtonStop.ImageOptions, SVGButtonImage.StopEnabled, 16)
        ApplySVGButtonImage(DXButtonShowWatcher.ImageOptions, SVGButtonImage.RiskOptimizeWatcherDisplayWindow, 16)


        If m_Configuration.ConstraintSolverMode Then
            Localizer.SetWindowCaption("ConstraintSolver", Nothing, Nothing, Nothing)
        Else
            Dim l_EFText As String

            ' An efficient frontier run adds "_EF" to the caption key, so it picks a different
            ' localized caption.
            l_EFText = CStr(If(m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier, "_EF", ""))
            If m_Configuration.MCoreOptimization Then
                Localizer.SetWindowCaption($"MultipleCPU{l_EFText}", m_Configuration.MCoreNumWorkerProcesses.ToString, Nothing, Nothing)
            Else
                Localizer.SetWindowCaption($"SingleCPU{l_EFText}", Nothing, Nothing, Nothing)
            End If
        End If

        Localizer.SetControlText(PalTLPLabelIteration, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelTrial, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelRuntime, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelOriginal, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPLabelBest, Nothing, Nothing, Nothing, Nothing, Nothing)

        Localizer.SetControlTooltip(DXButtonShowWatcher, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlTooltip(DXCheckButtonStart, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlTooltip(DXCheckButtonPause, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlTooltip(DXCheckButtonStop, Nothing, Nothing, Nothing, Nothing)

        m_LastSeenTop = Top
        m_LastSeenLeft = Left

        ' Only multi-CPU runs show the initialization estimate; single-CPU runs leave the timer
        ' off.
        If m_Configuration.MCoreOptimization Then InitializationTimer.Enabled = True

        ' Efficient frontier runs hide table rows 4 and 5, then shrink the root panel and the
        ' client area by the returned pixel count so no empty space is left.
        If m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            Dim l_HiddenRowIndices As New List(Of Integer) From {
                    4,
                    5
                }
            Dim l_PixelsNotNeeded As Integer = OptSharedXLWatcherUtils.HideTableLayoutRows(tlpProgressInformation,
                                        l_HiddenRowIndices)
            With DXPanelRoot
                .Height -= l_PixelsNotNeeded
            End With
            ClientSize = New Size(CInt(ClientSize.Width), CInt(ClientSize.Height - l_PixelsNotNeeded))

        End If

        ' Taken after layout is done, this is the zero point for the elapsed time in
        ' InitializationTimer_Tick.
        m_TickCountAtInitialization = Environment.TickCount
        g_ProductContext.DebugLog.IndentSubtract()
        g_ProductContext.DebugLog.WriteText("OptProgressWindowSmall constructor: exiting", False)

        ' With no control box and m_PreventClosing set, the user cannot close the dialog while the
        ' run is active.
        ControlBox = False
        m_PreventClosing = True

        ' Starting in Initializing mode leaves no button checked; while the timer runs, every
        ' button is also disabled.
        UpdateButtons(OptimizationProgressMode.Initializing)

        'NOTE:  As part of the change to using a progress bar, we are increasing the width of the control once (only at the start) to allow
        'for the progress percentage to be measured with the progress bar still present.  
        '
        'The percentage that we use is an estimate, based on prior runs.  If we need to further adjust the width after we start using the progress %
        'rather than the progress bar, we should add code that resumes some code that was previously located in 'InitializeAfterFirstTrial', while
        'removing the increase below.  Left, Top, Width, and Height properties should be adjusted relative to the previously found rectangle, 
        'using another ReadOnly property 'OverallNonClientRectangle'.  Alternately, leave the increase in, but add code that checks to see if 
        'the rectangle is significant, and hide and disable that new portion of the display, as was done in code formerly contained in 'InitializeAfterFirstTrial'

        Dim l_WidthIncreaseFactor As Double

        l_WidthIncreaseFactor = 1.0

        ' Widens the dialog once so that longer text fits. For example, a standard multi-CPU run
        ' in a language other than Japanese gets 1.05, so a 400-pixel client width becomes 420. An
        ' efficient frontier multi-CPU run in Japanese gets 1 + 0.152 + 0.055 + 0.055 = 1.262.
        If m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier AndAlso m_Configuration.MCoreOptimization Then
            l_WidthIncreaseFactor += 0.152
        ElseIf m_Configuration.AnalysisType = OptimizerAnalysisType.Standard And m_Configuration.MCoreOptimization Then
            l_WidthIncreaseFactor += 0.05
        End If

        If Context.Language = Language.Japanese Then
            l_WidthIncreaseFactor += 0.055
            If m_Configuration.MCoreOptimization Then
                l_WidthIncreaseFactor += 0.055
            End If
        End If

        Me.ClientSize = New Size(CInt(Me.ClientSize.Width * l_WidthIncreaseFactor), Me.ClientSize.Height)
        ' The bar has no meaning when the run has neither a trial limit nor a time limit, or in
        ' constraint solver mode. Single-CPU runs hide it at once. Multi-CPU runs keep it while
        ' the initialization estimate shows, and UpdateWindow hides it once the timer stops.
        m_NoProgressBar = Not ((m_Configuration.Runtime_TrialCount > 0) Or (m_Configuration.Runtime_Milliseconds > 0)) Or m_Configuration.ConstraintSolverMode
        If Not m_Configuration.MCoreOptimization And m_NoProgressBar Then
            hideProgressBar()
        End If

        SizeGripStyle = SizeGripStyle.Show

    End Sub

    Public Sub InitializeAfterFirstTrial()
        UpdateButtons(OptimizationProgressMode.Running)
    End Sub

    Public Sub OptProgressWindowSmall_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Keeps the dialog on top, then gives the foreground back to Excel, unless Excel is
        ' minimized, so the dialog does not keep focus.
        WindowAPI.SetTopmost(Handle, True)

        WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)

        If Not WindowAPI.IsMinimized(m_Configuration.ExcelHwnd) Then
            WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
        End If

    End Sub

    Protected Overrides Sub OnClosing(e As ComponentModel.CancelEventArgs)
        ' Refreshes the progress state before the check.
        m_ProgressInfo.Update()

        If m_PreventClosing Then
            e.Cancel = True
        Else
            MyBase.OnClosing(e)

            ' On a real close, drops the topmost style and lets the Excel process take the
            ' foreground again.
            WindowAPI.SetTopmost(Handle, False)

            WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)
            WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)

        End If

    End Sub

    ''' <summary>
    ''' Pulls the current state into the controls. When p_IncludeInterfaceStateChanges is true, it
    ''' also refreshes the buttons, forces a repaint and returns focus to Excel. m_PreventEvents
    ''' stays true throughout, so setting control values is not taken as a user command.
    ''' </summary>
    Public Sub UpdateWindow(p_IncludeInterfaceStateChanges As Boolean)
        Static lastInterfaceStateSeen As OptimizationProgressMode = OptimizationProgressMode.Initializing

        Try
            m_PreventEvents = True
            m_ProgressInfo.Update()

            ' Closing is allowed only while the mode is StopPending or Stopping. Each call
            ' recomputes this, so it replaces any earlier value set by GoToStoppingConfig.
            m_PreventClosing = Not (False _
                Or m_ProgressInfo.ProgressMode = OptimizationProgressMode.StopPending _
                    Or m_ProgressInfo.ProgressMode = OptimizationProgressMode.Stopping)


            'Stop initialization time estimate the first time that an iteration or trial is complete.  1 CPU usually waits for the first
            'iteration, and Multi-CPU usually waits for the first trial

            If InitializationTimer.Enabled Then
                ' The estimate ends once the shared channel reports a trial under way or a
                ' finished iteration. Multi-CPU runs usually reach the first trial first, and
                ' single-CPU runs the first iteration.
                If (False Or (OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay > 0) Or (OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations > 0)) Then
                    InitializationTimer.Enabled = False
                End If
            End If

            If p_IncludeInterfaceStateChanges Or m_ProgressInfo.ProgressMode <> lastInterfaceStateSeen Then
                UpdateButtons(m_ProgressInfo.ProgressMode)
            End If

            ' Once the estimate has ended, the bar shows the real percentage complete or is
            ' hidden. ResetText clears the text so that CustomDisplayText sets it again.
            If Not InitializationTimer.Enabled Then
                DXProgress.ResetText()

                If m_NoProgressBar AndAlso Not InitializationTimer.Enabled Then
                    hideProgressBar()
                Else
                    DXProgress.EditValue = CInt(m_ProgressInfo.PercentComplete)
                End If
            End If



            DXTextIterations.Text = m_ProgressInfo.NumberIterationsToDisplay

            DXTextTrial.Text = m_ProgressInfo.NumberTrialsToDisplay
            DXTextRuntime.Text = m_ProgressInfo.RuntimeToDisplay

            ' Constraint solver mode formats the objective values with its own display routine.
            ' Other runs format them as target-cell quantities.
            If m_Configuration.ConstraintSolverMode Then
                DXTextOriginal.Text = Utilities.ConstraintSolver_ObjFuncValToDisplayString(m_ProgressInfo.OriginalValueWithPenalties, m_Configuration.ConstraintSolverMode)
                DXTextBest.Text = Utilities.ConstraintSolver_ObjFuncValToDisplayString(m_ProgressInfo.BestValueWithPenalties, m_Configuration.ConstraintSolverMode)
            Else
                DXTextOriginal.Text = m_ProgressInfo.FormatOptimizationValue(m_ProgressInfo.OriginalValueWithPenalties, OptQuantityType.TargetCell, -1)
                DXTextBest.Text = m_ProgressInfo.FormatOptimizationValue(m_ProgressInfo.BestValueWithPenalties, OptQuantityType.TargetCell, -1)
            End If

            If p_IncludeInterfaceStateChanges Then

                WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)

                ' Returns focus to Excel on a forced update, but only while running and only when
                ' Excel is not minimized.
                If (m_ProgressInfo.ProgressMode = OptimizationProgressMode.Running) Then
                    If Not WindowAPI.IsMinimized(m_Configuration.ExcelHwnd) Then
                        WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
                    End If
                End If

            End If

        Catch ex As Exception
            ' Errors are logged and swallowed so that a failed refresh does not stop the caller's
            ' update loop.
            g_ProductContext.DebugLog.WriteText("OptProgressWindowSmall.UpdateWindow: " & ex.ToString(), False)
        Finally

            If p_IncludeInterfaceStateChanges Then Me.Refresh()
            ' Reset in Finally so that user clicks raise commands again even after an exception.
            m_PreventEvents = False

        End Try

    End Sub

    ''' <summary>
    ''' Hides table row 0, the bar's row, and shrinks the panel and the form by the freed pixels.
    ''' m_HiddenProgressBar makes repeat calls do nothing, so the form shrinks only once.
    ''' </summary>
    Private Sub hideProgressBar()
        If Not m_HiddenProgressBar Then
            Dim pixelsNotNeeded As Integer = OptSharedXLWatcherUtils.HideTableLayoutRows(tlpProgressInformation, New List(Of Integer) From {0})
            With DXPanelRoot
                .Height -= pixelsNotNeeded
            End With
            Me.ClientSize = New Size(CInt(Me.ClientSize.Width), CInt(Me.ClientSize.Height - pixelsNotNeeded))
            m_HiddenProgressBar = True
        End If
    End Sub

    Private Sub UpdateButtons(p_Mode As OptimizationProgressMode)
        ' The flag is saved and restored instead of cleared, because UpdateWindow calls this while
        ' the flag is already true and needs it to stay true.
        Dim preventEventsAtStart As Boolean = m_PreventEvents

        m_PreventEvents = True

        ' Setting Checked raises CheckedChanged; the flag set above stops those handlers from
        ' turning these changes into commands.
        DXCheckButtonStart.Checked = (p_Mode = OptimizationProgressMode.Running)
        DXCheckButtonPause.Checked = (p_Mode = OptimizationProgressMode.Paused)
        DXCheckButtonStop.Checked = (p_Mode = OptimizationProgressMode.StopPending)

        ' And binds tighter than Or, so this is true only when the mode is not StopPending and the
        ' initialization timer has stopped.
        DXCheckButtonStart.Enabled = (False _
            Or (p_Mode <> OptimizationProgressMode.StopPending) _
            And Not InitializationTimer.Enabled)
        DXCheckButtonPause.Enabled = (False _
            Or (p_Mode <> OptimizationProgressMode.StopPending) _
            And Not InitializationTimer.Enabled)
        DXCheckButtonStop.Enabled = Not InitializationTimer.Enabled

        DXButtonShowWatcher.Enabled = Not InitializationTimer.Enabled

        m_PreventEvents = preventEventsAtStart
    End Sub


    Public Sub GoToRunningConfig()
        m_DialogConfiguration = OptimizationProgressMode.Running

        UpdateButtons(m_DialogConfiguration)
    End Sub

    Public Sub GoToPausingConfig()
        m_DialogConfiguration = OptimizationProgressMode.Paused

        UpdateButtons(m_DialogConfiguration)
    End Sub

    Public Sub GoToStoppingConfig()
        m_PreventClosing = False

    End Sub

    Public Sub RunPauseStopButtonsToPreviousState()
        UpdateButtons(m_DialogConfiguration)

    End Sub

    Public Sub OptProgressWindowSmall_Move(sender As Object, e As EventArgs) Handles Me.Move
        ' Moving the dialog flags the shared channel so that a screen update is requested;
        ' unchanged coordinates are ignored.
        If False Or (m_LastSeenTop <> Top) Or (m_LastSeenLeft <> Left) Then
            OptSharedXLWatcherUtils.WatcherXLChannel_UpdateScreen = True

            m_LastSeenTop = Top
            m_LastSeenLeft = Left
        End If
    End Sub

#End Region

#Region "Buttons and Checkbox Boxes"

    'Form handlers for 3 state buttons

    Private Sub DXCheckStart_CheckedChange(sender As Object, e As EventArgs) Handles DXCheckButtonStart.CheckedChanged
        ' Only a user's click reaches here with the flag false; changes made by UpdateButtons are
        ' ignored.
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
    ''' Clears the active control so the buttons and the read-only text boxes do not keep focus
    ''' after being clicked.
    ''' </summary>
    Private Sub ActionButtons_GotFocus(s As Object, e As EventArgs) Handles DXCheckButtonStart.GotFocus,
                                                                           DXCheckButtonPause.GotFocus,
                                                                           DXCheckButtonStop.GotFocus,
                                                                           DXButtonShowWatcher.GotFocus
        ActiveControl = Nothing
    End Sub


    Private Sub TextBoxGotFocus(sender As Object, e As EventArgs) Handles DXTextIterations.GotFocus, DXTextRuntime.GotFocus, DXTextTrial.GotFocus, DXTextOriginal.GotFocus, DXTextBest.GotFocus
        ActiveControl = Nothing
    End Sub

    Private Sub DXButtonShowWatcher_Click(sender As Object, e As EventArgs) Handles DXButtonShowWatcher.Click
        Static l_PreventEvents As Boolean

        If Not l_PreventEvents Then m_ProgressInfo.WatcherDisplayed = True

        RaiseEvent ShowWatcher()
    End Sub

#End Region

    ''' <summary>
    ''' Chooses the localized bar text for each mode, passing the bar's value as an argument where
    ''' the text shows a percentage. Modes without their own text show the enum name.
    ''' </summary>
    Private Sub DXProgress_CustomDisplayText(sender As Object, e As CustomDisplayTextEventArgs) Handles DXProgress.CustomDisplayText

        Select Case m_ProgressInfo.ProgressMode
            Case OptimizationProgressMode.Running
                e.DisplayText = Localizer.MiscText("Optimizing", CStr(e.Value), Nothing, Nothing)
            Case OptimizationProgressMode.Paused
                e.DisplayText = Localizer.MiscText("Paused", CStr(e.Value), Nothing, Nothing)
            Case OptimizationProgressMode.StopPending
                e.DisplayText = Localizer.MiscText("Stopping", Nothing, Nothing, Nothing)
            Case OptimizationProgressMode.Stopping
                e.DisplayText = Localizer.MiscText("StoppingProgress", CStr(e.Value), Nothing, Nothing)
            Case OptimizationProgressMode.Completed
                e.DisplayText = Localizer.MiscText("Completed", Nothing, Nothing, Nothing)
            Case Else
                e.DisplayText = m_ProgressInfo.ProgressMode.ToString

        End Select

        ' While the estimate is running, the Initializing text replaces whichever mode text was
        ' chosen above.
        If InitializationTimer.Enabled Then e.DisplayText = Localizer.MiscText("Initializing", CStr(e.Value), Nothing, Nothing)


    End Sub

    Private Sub InitializationTimer_Tick(s As Object, e As EventArgs) Handles InitializationTimer.Tick
        ' Skips the tick while the shared channel reports a pending inconsistent-constraints query
        ' or constraint-solver query, so the estimate holds still while that query is open.
        If (False Or (OptSharedXLWatcherUtils.WatcherXLChannel_InconsistentConstraintsQuery > 0) _
        Or (OptSharedXLWatcherUtils.WatcherXLChannel_ConstraintSolverQuery > 0)) Then Exit Sub
        Dim l_ExpectedTotalInitTime As Integer

        If m_Configuration.MCoreOptimization Then
            l_ExpectedTotalInitTime = EXPECTED_INIT_TIME_MULTI_CPU
        Else
            l_ExpectedTotalInitTime = EXPECTED_INIT_TIME_SINGLE_CPU
        End If

        Dim l_ElapsedMillisecondsSinceInit As Integer
        Dim l_Percentage As Double

        l_ElapsedMillisecondsSinceInit = Environment.TickCount - m_TickCountAtInitialization

        ' Up to the expected time, the bar moves in a straight line to 90%; for example, 12,500 ms
        ' of a 25,000 ms multi-CPU estimate gives 45. After that, each tick closes 5% of the
        ' remaining gap. The first late tick gives 0.9 + (0.1 − 0.095) = 90.5%, which CInt shows
        ' as 90, and the next gives 91. The value approaches 100 without reaching it and is capped
        ' at 99.
        If l_ElapsedMillisecondsSinceInit <= l_ExpectedTotalInitTime Then
            l_Percentage = 0.9 * (l_ElapsedMillisecondsSinceInit / l_ExpectedTotalInitTime) * 100

        Else
            m_LastRemainingFraction *= 0.95
            l_Percentage = (0.9 + (0.1 - m_LastRemainingFraction)) * 100
            If l_Percentage > 99 Then l_Percentage = 99
        End If

        DXProgress.EditValue = CInt(l_Percentage)
    End Sub

End Class
