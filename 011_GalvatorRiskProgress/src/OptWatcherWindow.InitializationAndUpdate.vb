' Sets up and refreshes a window that watches a running optimization, with tabs for progress
' graphs, summary and log grids, population and diversity views, a constraint solver view and
' stopping options. The constructor positions the form and calls Initialize, which builds every
' tab, shows only the tabs that fit the engine and mode, keeps the secondary tabs disabled, enters
' the running configuration and starts the update timer. InitializeAfterFirstTrial later enables
' those tabs and sets m_GotInitializedAfterFirstTrial, which UpdateWindow requires before it
' refreshes any tab content. GoToRunningConfig, GoToPausingConfig and GoToStoppingConfig store a
' mode in m_DialogConfiguration and call Configure, which turns that mode into button and tab
' states. m_DisableEvents is set True while controls are changed in code and set back to False
' afterwards.
Option Strict On
Option Explicit On

Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Partial Friend Class OptWatcherWindow
    Inherits GalvatorForm
    Implements IOptWatcherWindowStopped

#Region "Events"

    Friend Event CommandResume_Process As CommandResume_ProcessEventHandler
    Friend Event CommandPause_Process As CommandPause_ProcessEventHandler
    Friend Event CommandStop_Process As CommandStop_ProcessEventHandler

#End Region

#Region "Class Level Variables"

    Private m_PopulationGenes As New Dictionary(Of Integer, Double())
    ''' <summary>
    ''' Set True by the constructor and by Initialize, and set False only by GoToStoppingConfig in
    ''' this file.
    ''' </summary>
    Private m_PreventClosing As Boolean = True
    Private m_HardConstraintIndexes As New Dictionary(Of Integer, Integer)
    Private m_IDForEvLogReadRecordVB As Integer = -1

#End Region

#Region "Constructor and Initialization"

    ''' <summary>
    ''' Location is computed from Me.Height, so it must follow InitializeComponent, which gives the
    ''' form its designed size; Initialize then assigns the same configuration and progress fields
    ''' again and always passes True for modal stopping options.
    ''' </summary>
    Public Sub New(p_Configuration As OptWatcherConfiguration, p_ProgressInfo As OptProgressInformation)
        MyBase.New(Globals.g_ProductContext)

        ' This call is required by the Windows Form Designer. 
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call. 
        m_Configuration = p_Configuration
        m_ProgressInfo = p_ProgressInfo
        ' With Manual start position the form keeps the Location assigned next instead of being
        ' placed by the default start position.
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = Utilities.DefaultFormLocation(m_Configuration.ExcelHwnd, Me.Height)
        m_PreventClosing = True
        Initialize(p_Configuration, p_ProgressInfo, True)
    End Sub


    ''' <summary>
    ''' Any error jumps to L0, which skips every remaining step, so a failure part way through can
    ''' leave the timer off and the handlers unattached while events are still re-enabled.
    ''' </summary>
    Sub Initialize(ByVal p_Configuration As OptWatcherConfiguration, ByVal p_ProgressInfo As OptProgressInformation, ByVal p_AlwaysShowStoppingOptionsModally As Boolean)
        DebugLog.WriteText("WATCHER: entering OptWatcherWindow.Initialize", False)

        On Error GoTo L0

        m_Configuration = p_Configuration
        m_ProgressInfo = p_ProgressInfo
        m_AlwaysShowStoppingOptionsModally = p_AlwaysShowStoppingOptionsModally
        ' Events stay suppressed for the whole setup and are cleared either at the end of the
        ' normal path or at L0.
        m_DisableEvents = True
        m_PreventClosing = True
        ' Any comparison with NaN is False, so the first real best value can never compare equal
        ' to this starting value.
        m_LastSeenBestValue = Double.NaN

        ' Disable Summary, Log, Population and Diversity Tabs until we get the
        ' first trial from the serial solver, process, pUtility.exe.
        EnableOrDisableTabsExceptProgressAndStopping(False)

        ' Adjust form for runtime
        Call AdjustFormForRuntime()

        ' FORM LOCALIZATION
        ApplyFormLocalization()

        ' Initialize progress tab
        DebugLog.WriteText("WATCHER: about to call ProgressTab_Initialize", False)
        Call ProgressTab_Initialize()
        DebugLog.WriteText("WATCHER: ProgressTab_Initialize returned", False)

        Call DXGridAdjustableCellValues_Initialize()
        DebugLog.WriteText("WATCHER: GridInitialize Me.SGGridSummary, False returned", False)
        Dim PopulationTabVisible As Boolean
        ' UpdateWindow repeats this same engine test, so both places must agree on when population
        ' and diversity data exist.
        PopulationTabVisible = (m_Configuration.OptimizationEngine = Main.OptimizerEngine.GeneticAlgorithm)
        If PopulationTabVisible = True Then
            Call DXGridPopulation_Initialize()
            DebugLog.WriteText($"WATCHER: GridInitialize {Me.DXGridPopulation.Name}, True returned", False)
            ColorGraph_Initialize()
            DebugLog.WriteText("WATCHER: ColorGraph_Initialize returned", False)
        End If
        Call LoggingTab_Initialize()
        DebugLog.WriteText("WATCHER: LoggingTab_Initialize returned", False)

        ' don't bother initializing the constraint solver tab unless we're artificial mode
        If m_Configuration.ConstraintSolverMode Then
            ConstraintSolverTab_Initialize()
        End If
        ' set the ConstraintSolver tab visibility depending on artificial distribution mode
        DXTabPageConstraintSolver.PageVisible = m_Configuration.ConstraintSolverMode
        If m_Configuration.ConstraintSolverMode Then
            DXTabControlWatcher.SelectedTabPage = DXTabPageConstraintSolver
        Else
            DXTabControlWatcher.SelectedTabPage = DXTabPageProgress
        End If
        ' These pages become visible here but stay disabled, because their PageEnabled was set
        ' False at the start of Initialize.
        DXTabPagePopulation.PageVisible = PopulationTabVisible
        DXTabPageDiversity.PageVisible = PopulationTabVisible

        UpdateHelpContextID()

        ' Events are re-enabled before GoToRunningConfig, because Configure sets and clears the
        ' flag itself.
        m_DisableEvents = False

        ' Running mode gives visible Start, Pause and Stop buttons, Start checked, Pause unchecked
        ' and the stopping tab disabled.
        GoToRunningConfig()
        ' Storing the current position means TellXLToUpdateScreenIfDialogMoved reacts only to
        ' moves made after this point.
        m_LastSeenTop = Me.Top
        m_LastSeenLeft = Me.Left

        DebugLog.WriteText("OptWatcherWindow.Initialize: About to call Me.TimerUpdate.Enabled = True", False)
        ' The timer is started only after all tabs and the running configuration are in place.
        Me.UpdateTimer.Enabled = True
        ' Removing the control box hides the title bar minimize, maximize and close buttons, so
        ' the window cannot be closed from there.
        Me.ControlBox = False

        ' svg button images
        MyBase.ApplySVGButtonImage(DXButtonHelp.ImageOptions, SVGButtonImage.Help, 16)
        MyBase.ApplySVGButtonImage(DXButtonHideWatcher.ImageOptions, SVGButtonImage.Minimize, 16)
        MyBase.ApplySVGButtonImage(DXCheckButtonStart.ImageOptions, SVGButtonImage.Go, 16)
        MyBase.ApplySVGButtonImage(DXCheckButtonPause.ImageOptions, SVGButtonImage.Pause, 16)
        MyBase.ApplySVGButtonImage(DXCheckButtonStop.ImageOptions, SVGButtonImage.Stop, 16)

        DXButtonOK.Visible = False

        ' All four grids share one popup menu handler, so a change to that handler affects each
        ' grid.
        AddHandler Me.DXGridViewSummary.PopupMenuShowing,
            New PopupMenuShowingEventHandler(AddressOf DXGridView_PopupMenuShowing)
        AddHandler Me.DXGridViewLog.PopupMenuShowing,
            New PopupMenuShowingEventHandler(AddressOf DXGridView_PopupMenuShowing)
        AddHandler Me.DXGridViewPopulation.PopupMenuShowing,
            New PopupMenuShowingEventHandler(AddressOf DXGridView_PopupMenuShowing)
        AddHandler Me.DXGridViewConstraintSolver.PopupMenuShowing,
            New PopupMenuShowingEventHandler(AddressOf DXGridView_PopupMenuShowing)
        Exit Sub

' Reached only through an error, since the normal path exits just above; events are re-enabled so
' the form is not left with them suppressed.
L0:

        m_DisableEvents = False
        If Err.Number <> 0 Then
            DebugLog.WriteText($"Error in Watcher Initialize method: {Err.Description} ({Err.Number})", False)
            ProductContext.DisplayAppException(New PalException($"Error in Watcher Initialize method: {Err.Description} ({Err.Number})"), Err.Description, False)
        End If
    End Sub


    ''' <summary>
    ''' The stopping options group gets its standard text or its "EF" variant depending on the
    ''' analysis type, and the constraint solver labels are localized only for standard analysis in
    ''' constraint solver mode.
    ''' </summary>
    Public Sub ApplyFormLocalization(Optional changingLanguage As Boolean = False)
        ' window caption
        MyBase.Localizer.SetWindowCaption()
        ' button tooltips
        MyBase.Localizer.SetControlTooltip(Me.DXButtonHideWatcher)
        MyBase.Localizer.SetControlTooltip(Me.DXCheckButtonStart)
        MyBase.Localizer.SetControlTooltip(Me.DXCheckButtonPause)
        MyBase.Localizer.SetControlTooltip(Me.DXCheckButtonStop)

        ' buttons
        Me.DXButtonOK.Text = DirectCast(MyBase.Context, Galvator.DT.Core.ProductContext).CommonString(CommonString.OK)

        MyBase.Localizer.SetTabCaptions(DXTabControlWatcher)
        MyBase.Localizer.SetControlText(PalTLPLabelAdjustableCellValues)
        MyBase.Localizer.SetControlText(PalTLPLabelLogTrials)

        MyBase.Localizer.SetControlText(PalTLPLabelDiversityLegend)
        If m_Configuration.AnalysisType = Risk.Main.OptimizerAnalysisType.Standard Then
            MyBase.Localizer.SetControlText(PalGroupStoppingOptions)
            If m_Configuration.ConstraintSolverMode Then
                MyBase.Localizer.SetControlText(PalTLPLabelRandomNumberConstraintSolver)
                MyBase.Localizer.SetControlText(PalTLPCheckEditConstraintSolverSeed)
            End If
        Else
            MyBase.Localizer.SetControlText(PalGroupStoppingOptions, "EF")
        End If
        MyBase.Localizer.SetControlText(PalTLPCheckEditRestoreOriginalAdjustableCellValues)
        MyBase.Localizer.SetControlText(PalTLPLabelRestorOriginalValuesLegend)
        MyBase.Localizer.SetControlText(PalTLPLabelReportsToGenerate)
        MyBase.Localizer.SetControlText(PalTLPCheckEditOptimizationSummary)
        MyBase.Localizer.SetControlText(PalTLPCheckEditLogAllTrials)
        MyBase.Localizer.SetControlText(PalTLPCheckEditLogProgressSteps)

    End Sub

    Private Sub AdjustFormForRuntime()
    End Sub

    ''' <summary>
    ''' With Resume Next each step is attempted even if an earlier one fails.
    ''' </summary>
    Sub InitializeAfterFirstTrial(ByVal p_GraphAllTrialsInitialNumTrialsShown As Integer, ByVal p_NumLastTrialsToShow As Integer)

        On Error Resume Next

        ProgressTab_InitializeAfterFirstTrial(p_GraphAllTrialsInitialNumTrialsShown, p_NumLastTrialsToShow)

        'Enable these Tabs now (they were disabled in Initialize)

        EnableOrDisableTabsExceptProgressAndStopping(True)

        ' The flag is set before the event is raised, so anything the event triggers already finds
        ' the window initialized and passes the gate in UpdateWindow.
        m_GotInitializedAfterFirstTrial = True
        RaiseEvent ProgressWindowsUpdateRequired(True, False)

        DebugLog.WriteText("InitializeAfterFirstTrial, updated form", False)
        ProgressTab_ShowGraphs()

        Me.Refresh()

        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Stopping is neither Running nor Paused, so Configure hides Start, Pause and Stop and enables
    ''' the stopping tab; Configure clears m_DisableEvents on exit, so it is set again around the
    ''' tab switch.
    ''' </summary>
    Friend Sub GoToStoppingConfig()
        m_DialogConfiguration = OptimizationProgressMode.Stopping
        m_PreventClosing = False
        Configure()
        m_DisableEvents = True
        DXTabControlWatcher.SelectedTabPage = DXTabPageStoppingOptions
        m_DisableEvents = False
    End Sub

    Friend Sub GoToPausingConfig()
        m_DialogConfiguration = OptimizationProgressMode.Paused
        Configure()
    End Sub

    Friend Sub GoToRunningConfig()

        m_DialogConfiguration = OptimizationProgressMode.Running
        Configure()
    End Sub

    ''' <summary>
    ''' Example: Paused shows all three buttons with Pause checked and Start unchecked; StopPending
    ''' hides all three and sets the two disable flags, which this method never clears again.
    ''' </summary>
    Private Sub Configure()

        On Error Resume Next
        m_DisableEvents = True
        DXCheckButtonStart.Visible = ((m_DialogConfiguration = OptimizationProgressMode.Running) Or (m_DialogConfiguration = OptimizationProgressMode.Paused))
        DXCheckButtonPause.Visible = ((m_DialogConfiguration = OptimizationProgressMode.Running) Or (m_DialogConfiguration = OptimizationProgressMode.Paused))
        DXCheckButtonStop.Visible = ((m_DialogConfiguration = OptimizationProgressMode.Running) Or (m_DialogConfiguration = OptimizationProgressMode.Paused))

        ' disable the checkbox and resumbit button if the user clicked on "stop" button
        If (m_DialogConfiguration = OptimizationProgressMode.StopPending) Then
            m_DisableCheckExcelUpdate = True
            m_DisableCommandMinimizeWatcher = True
        End If

        DXCheckButtonStart.Checked = (m_DialogConfiguration = OptimizationProgressMode.Running)
        DXCheckButtonPause.Checked = (m_DialogConfiguration = OptimizationProgressMode.Paused)
        ' Only the Stopping mode enables the stopping options tab; every other mode disables it.
        DXTabPageStoppingOptions.PageEnabled = (m_DialogConfiguration = OptimizationProgressMode.Stopping)
        ' Refresh repaints at once so the new button states appear even while the optimization
        ' keeps the message loop busy.
        Me.Refresh()
        m_DisableEvents = False

        On Error GoTo 0
    End Sub


    ''' <summary>
    ''' Affects only Summary, Log, Population and Diversity; the Progress, Stopping Options and
    ''' Constraint Solver pages keep their state.
    ''' </summary>
    Friend Sub EnableOrDisableTabsExceptProgressAndStopping(p_Enable As Boolean)
        DXTabPageSummary.PageEnabled = p_Enable
        DXTabPageLog.PageEnabled = p_Enable
        DXTabPagePopulation.PageEnabled = p_Enable
        DXTabPageDiversity.PageEnabled = p_Enable
    End Sub

#End Region
    Friend Sub SetNumberOfTimesToUpdateScreen(ByRef p_Val As Long)
        m_NumberOfTimesToUpdateScreen = p_Val
    End Sub
    ''' <summary>
    ''' All three flags are the inverse of the argument: passing False disables the Excel update
    ''' check, the run, pause and stop commands and the minimize command.
    ''' </summary>
    Friend Sub ControlsAfterStopClickedDisableEnable(p_Enable As Boolean)
        On Error Resume Next

        m_DisableCheckExcelUpdate = Not p_Enable
        m_DisableRunPauseStop = Not p_Enable
        m_DisableCommandMinimizeWatcher = Not p_Enable
        On Error GoTo 0
    End Sub
    ''' <summary>
    ''' With Resume Next a failing step does not stop later ones; Err still holds an error at the
    ''' end, which is logged once before the method exits.
    ''' </summary>
    Sub UpdateWindow(forceUpdateOfEverything As Boolean, updateLastResult As Boolean)


        On Error Resume Next
        Dim NumberFormat As String
        Dim LogTrialsCount As Integer

        DebugLog.WriteText("OptWatcherWindow.Update: Entering", False)
        m_DisableEvents = True
        LogTrialsCount = 0
        ' Nothing is refreshed until at least one trial exists and InitializeAfterFirstTrial has
        ' run; the number format and all trials data below are still updated either way.
        If m_ProgressInfo.NumTrials >= 1 And m_GotInitializedAfterFirstTrial Then
            Call UpdateHelpContextID()

            ' Update Status
            Call StatusBar_Update()

            ' Update progress tabs
            Call ProgressTab_UpdateProgressStepInfo()
            ' Without forceUpdateOfEverything only the visible tab gets its full refresh, which
            ' keeps the cost of updating hidden tabs down.
            If forceUpdateOfEverything Or Me.DXTabControlWatcher.SelectedTabPage Is Me.DXTabPageProgress Then
                Call ProgressTab_Update()
            End If
            ' XtraGrid doesn't like to be updated in a formatted cell when the window is not visible so we force the summary grid to be refreshed
            DXGridSummary.RefreshDataSource()

            ' Update population tabs (PS only)
            Dim PopulationTabVisible As Boolean
            PopulationTabVisible = (m_Configuration.OptimizationEngine = Main.OptimizerEngine.GeneticAlgorithm)
            If PopulationTabVisible = True Then
                ' Example: a population size of 5000 shows 1024 rows, while a size of 200 shows
                ' all 200.
                Const MaxPopSizeToShow As Integer = 1024
                If forceUpdateOfEverything Or Me.DXTabControlWatcher.SelectedTabPage Is Me.DXTabPagePopulation Then
                    Dim PopSize As Integer = Math.Min(m_Configuration.PopulationSize, MaxPopSizeToShow)
                    Call PopulationTable_Update(PopSize)
                End If
                If forceUpdateOfEverything Or Me.DXTabControlWatcher.SelectedTabPage Is Me.DXTabPageDiversity Then
                    Call ColorGraph_Update(False)
                End If
            End If

            ' Log tab and time until show graphs after first cycle is complete to occur
            If m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then
                ' When the combo's selected value is 0 the log shows the trial count; otherwise it
                ' shows the progress step count, or the record count from EFGetRecordCount for
                ' efficient frontier analysis.
                If Me.PalEnumComboLogTrials.SelectedEnum = 0 Then
                    LogTrialsCount = m_ProgressInfo.NumTrials
                Else
                    LogTrialsCount = m_ProgressInfo.ProgressStep
                End If
            Else
                If Me.PalEnumComboLogTrials.SelectedEnum = 0 Then
                    LogTrialsCount = m_ProgressInfo.NumTrials
                Else
                    LogTrialsCount = EFGetRecordCount()
                End If
            End If
            LoggingTab_Update(LogTrialsCount)

            ' update constraint solver tab
            If m_Configuration.ConstraintSolverMode Then
                ConstraintSolverTab_Update()
            End If

        End If

        ' Events are re-enabled before the format section, which runs even when the gate above was
        ' not passed.
        m_DisableEvents = False

        ' for now make the watcher show the normal target cell format

        DebugLog.WriteText("WATCHER, ProgressTab_Initialize, about to set number format of Y axes", False)
        ' Constraint solver mode always uses a rounded thousands format; standard analysis formats
        ' like the best value, taken from the stopping information while in stop mode; efficient
        ' frontier formats like 0.0 so its graphs show values to the hundredths.
        If Not m_Configuration.ConstraintSolverMode Then
            If m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then
                If m_OptimizationStopMode Then
                    NumberFormat = m_StoppingInformation.TargetFormatter.ExcelNumberFormatEquivalent(m_StoppingInformation.BestValue)
                Else
                    NumberFormat = m_ProgressInfo.TargetFormatter.ExcelNumberFormatEquivalent(m_ProgressInfo.BestValueWithPenalties)
                End If
            Else ' EF
                If m_OptimizationStopMode Then
                    NumberFormat = m_StoppingInformation.TargetFormatter.ExcelNumberFormatEquivalent(0.0) ' to make the EF watcher graphs have values to the 1/100th place
                Else
                    NumberFormat = m_ProgressInfo.TargetFormatter.ExcelNumberFormatEquivalent(0.0)
                End If
            End If
        Else
            NumberFormat = "#,##0" ' for constraint solver mode, show rounded values
        End If
        ' Both progress graphs get the same Y axis format.
        Me.PalGraphLastTrials_ProgressConstrainingValues.Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = NumberFormat
        Me.PalGraphAllTrials_EfficientFrontier.Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = NumberFormat
        DebugLog.WriteText("WATCHER, ProgressTab_Initialize, done setting number format of Y axes", False)

        ' The all trials series is rebuilt on every update except in efficient frontier analysis.
        If Not m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            Call UpdateAllTrialsGraphData()
        End If

        If Err.Number <> 0 Then
            DebugLog.WriteText($"Error in OptWatcherWindow.Update method: {Err.Description} ({Err.Number})", False)
        End If
        On Error GoTo 0
        DebugLog.WriteText("OptWatcherWindow.Update: Exiting", False)
    End Sub

    ''' <summary>
    ''' Fills m_AllTrialsData as a 2 by N array, with trial numbers in row 0 and values with
    ''' penalties in row 1, one column per trial in order.
    ''' </summary>
    Private Sub UpdateAllTrialsGraphData()
        Dim OriginalValue As Double = m_ProgressInfo.OriginalValueWithPenalties

        ' With no trials yet, the graph gets a single point at trial 1 holding the original value.
        If m_ProgressInfo.NumTrials = 0 Then
            m_AllTrialsData = New Double(1, 0) {}
            m_AllTrialsData(0, 0) = 1.0
            m_AllTrialsData(1, 0) = OriginalValue
            Exit Sub
        End If

        ' collect unique "all trials" entries 
        Dim AllTrialInfos As New Dictionary(Of Integer, Double)

        ' read them in (in chronological order - i.e. lowest prog step to highest)
        For ns = 0 To OptSharedXLWatcherUtils.Log_GetProgressStep(MyBase.Context, m_Configuration.LogPath) - 1
            ' One record is read for each progress step; a step whose record is Nothing is
            ' skipped, and Add raises an error if two steps report the same trial number.
            Dim trialInfo As OptTrialInfo = GetOptimizationRecord(ns, 0)
            If trialInfo IsNot Nothing Then ' deal with error
                AllTrialInfos.Add(trialInfo.Trial, trialInfo.ValueWithPenalties)
            End If
        Next

        ' If no record was read, Min throws on the empty dictionary and m_AllTrialsData keeps its
        ' earlier contents.
        Dim StartTrialNumber As Integer = AllTrialInfos.Min(Function(x) x.Key)
        ' Example: with NumTrials 50 and the first logged trial 10, the upper bound is 40, giving
        ' 41 columns for trials 10 to 50.
        m_AllTrialsData = New Double(1, m_ProgressInfo.NumTrials - 1 - (StartTrialNumber - 1)) {}
        Dim ArrayIdx As Integer = 0
        Dim lastValue As Double = OriginalValue

        ' the array we're populating with data for the graph is in chronological order, starting with the first trial found in the log.
        ' Look at AllTrialInfos to get values (sometimes they might not be present
        ' if there are errors in the model that occur intermittently)

        For ArrayIdx = 0 To UBound(m_AllTrialsData, 2)
            Dim trialNumber As Integer = StartTrialNumber + ArrayIdx
            m_AllTrialsData(0, ArrayIdx) = trialNumber
            If AllTrialInfos.ContainsKey(trialNumber) Then
                m_AllTrialsData(1, ArrayIdx) = AllTrialInfos(trialNumber)
                lastValue = AllTrialInfos(trialNumber)
            Else
                ' just use what we last saw
                m_AllTrialsData(1, ArrayIdx) = lastValue
            End If
        Next
    End Sub

    ''' <summary>
    ''' Raises the screen update flag only when the position really changed, then stores the new
    ''' position so the same move is not reported twice.
    ''' </summary>
    Friend Sub TellXLToUpdateScreenIfDialogMoved() Handles Me.Move
        If m_LastSeenTop <> Me.Top Or m_LastSeenLeft <> Me.Left Then
            OptSharedXLWatcherUtils.WatcherXLChannel_UpdateScreen = True
            m_LastSeenTop = Me.Top
            m_LastSeenLeft = Me.Left
        End If
    End Sub

    ''' <summary>
    ''' Errors from building the status string are ignored, so the label can keep its old text.
    ''' </summary>
    Friend Sub StatusBar_Update()
        On Error Resume Next
        Me.PalTLPLabelOptimizationStatus.Text = m_ProgressInfo.GetStatusString()
        On Error GoTo 0
    End Sub

#Region "Progress Tab"

    ''' <summary>
    ''' The graph library is initialized before either setup path creates graphs, and info panels
    ''' are turned off on both graph controls for either analysis type.
    ''' </summary>
    Friend Sub ProgressTab_Initialize()

        Call GraphLibrary.InitializeLibrary()

        If m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then

            ProgressTabInitialize_Standard()
        Else
            ProgressTabInitialize_EF()
        End If

        Me.PalGraphAllTrials_EfficientFrontier.InfoPanelEnabled = False
        Me.PalGraphLastTrials_ProgressConstrainingValues.InfoPanelEnabled = False
    End Sub


    ''' <summary>
    ''' Any error jumps to L0, skipping the later setup steps; the normal path also falls through to
    ''' L0, where Err.Number tells the two apart.
    ''' </summary>
    Private Sub ProgressTabInitialize_Standard()

        On Error GoTo L0

        ' Populate Progress Steps Lists
        m_ProgressStepsTrialNumbers = New List(Of Double)
        m_ProgressStepsValues = New List(Of Double)


        ' Initialize graphs 
        m_GraphLastTrials = New LineGraph(GraphUsage.Normal, String.Empty, DirectCast(ProductContext, Galvator.DT.Core.ProductContext))
        m_GraphAllTrials = New LineGraph(GraphUsage.Normal, String.Empty, DirectCast(ProductContext, Galvator.DT.Core.ProductContext))

        DebugLog.WriteText("WATCHER, ProgressTab_Initialize, created and initialized graphs", False)

        If m_Configuration.WatermarkedGraphs Then
            m_GraphLastTrials.PlotArea.WatermarkText = m_Configuration.WatermarkText
            m_GraphAllTrials.PlotArea.WatermarkText = m_Configuration.WatermarkText
        End If

        DebugLog.WriteText("WATCHER, ProgressTab_Initialize, checked if student watermark should be added", False)

        ' From here on the controls hold these graph objects, so the Legend and YAxis settings
        ' below act on m_GraphLastTrials and m_GraphAllTrials.
        Me.PalGraphLastTrials_ProgressConstrainingValues.Graph = m_GraphLastTrials
        DebugLog.WriteText("WATCHER, ProgressTab_Initialize, assigned first graph to control", False)
        Me.PalGraphAllTrials_EfficientFrontier.Graph = m_GraphAllTrials
        DebugLog.WriteText("WATCHER, ProgressTab_Initialize, assigned graphs to controls", False)

        DebugLog.WriteText("WATCHER, ProgressTab_Initialize, set graph control RightClickEnabled properties", False)

        ' The graphs stay hidden here; InitializeAfterFirstTrial later calls
        ' ProgressTab_ShowGraphs.
        Me.PalGraphLastTrials_ProgressConstrainingValues.Visible = False
        Me.PalGraphAllTrials_EfficientFrontier.Visible = False
        DebugLog.WriteText("WATCHER, ProgressTab_Initialize, set graph visibility", False)

        ' Status Message
        MyBase.Localizer.SetControlText(Me.PalTLPLabelOptimizationStatus)
        DebugLog.WriteText("WATCHER, ProgressTab_Initialize, set status message", False)

        DebugLog.WriteText("WATCHER, ProgressTab_Initialize, assigned HelpFilePath", False)

        Me.PalGraphLastTrials_ProgressConstrainingValues.Graph.Legend.Visible = False
        Me.PalGraphAllTrials_EfficientFrontier.Graph.Legend.Visible = False
        DebugLog.WriteText("WATCHER, ProgressTab_Initialize, set Legend.Visible", False)

        ' Date scaling is used only when target values are dates and the statistic is neither
        ' Value nor Target.
        If (m_Configuration.TargetCellValuesTreatedAsDates = True) And
           ((m_Configuration.TargetDistributionStatistic <> OptimizerStatistic.Value) And (m_Configuration.TargetDistributionStatistic <> OptimizerStatistic.Target)) Then
            DebugLog.WriteText("WATCHER, ProgressTab_Initialize, about to set DateScaling", False)
            Me.PalGraphLastTrials_ProgressConstrainingValues.Graph.YAxis.DateScaling = True
            Me.PalGraphAllTrials_EfficientFrontier.Graph.YAxis.DateScaling = True
            DebugLog.WriteText("WATCHER, ProgressTab_Initialize, set DateScaling", False)
        End If

L0:

        If Err.Number <> 0 Then
            DebugLog.WriteText($"Error initializing progress tab in Watcher: {Err.Description}", False)
        End If
    End Sub

#End Region


End Class
