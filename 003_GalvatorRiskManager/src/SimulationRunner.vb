Imports System.Threading
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Progress
Imports Galvator.Risk.Reporting
Imports Galvator.Risk.SRA

''' <summary>
''' Sets up and runs the simulation through DTReads.  Also closes results windows and shows progress window before
''' the simulation is run, and shows final results windows after the run.
''' </summary>
''' <remarks></remarks>
Partial Friend Class SimulationRunner
	Inherits SimRunner

	Private m_AdvancedAnalysisType As String = Nothing
    'Private Instance Variables
    Private m_SimulationNames As String()
	Private m_AdvancedAnalysisCollectDistributionSamples As CollectDistributionSamples
	Private m_AfterSimulationPrivateCallback As String
	Private m_SimulationWasCancelled As Boolean
	Private m_BadResultMutex As Boolean

	Private m_ProgressWindow As ProgressWindow = Nothing

    'If LiveUpdatePeriod is dynamically computed and we should change the period in the simulation
	Private m_UpdatePeriodIsDynamic As Boolean = False

	'this flag indicates that we are performing advanced analysis (multi-sim)
	Private m_IsAdvancedAnalysis As Boolean = False

	Public Sub New(ByVal p_Settings As SimulationSettings)
		MyBase.New(p_Settings)
		m_SimulationNames = GetStandardSimulationNames()
		m_AfterSimulationPrivateCallback = Nothing
	End Sub

	''' <summary>
	''' Advanced Analysis constructor
	''' </summary>
	''' <param name="p_Settings"></param>
	''' <param name="p_SimulationNames"></param>
	''' <param name="p_CollectDistributionSamples"></param>
	''' <remarks></remarks>
	Public Sub New(ByVal p_Settings As SimulationSettings,
                   ByRef p_SimulationNames As String(),
                   ByVal p_CollectDistributionSamples As CollectDistributionSamples,
                   ByVal p_AfterSimulationPrivateCallback As String, ByVal p_AdvAnalysisPerformed As String)
		' The names array is stored, not copied, so later changes by the caller are seen here.
		MyBase.New(p_Settings)

		'indicate that we are doing advanced analysis (multi-sim)
		m_IsAdvancedAnalysis = True

		'save advanced analysis specific parameters
		m_SimulationNames = p_SimulationNames
		m_AdvancedAnalysisCollectDistributionSamples = p_CollectDistributionSamples
		m_AfterSimulationPrivateCallback = p_AfterSimulationPrivateCallback
        m_AdvancedAnalysisType = p_AdvAnalysisPerformed

	End Sub

	'converts the standard Simulation Names into a String array
	Private Function GetStandardSimulationNames() As String()
        ' Every simulation first gets its 1-based default name. Custom names override only when
        ' there is more than one simulation. Null or blank entries keep the default, extra entries
        ' are ignored, and names are trimmed. Example: 3 simulations with {"A", " ", Nothing} give
        ' "A" and the defaults for 2 and 3.
        Dim l_AdvAnalysisSimNames As String() =
            New String(0 To SimulationSettings.NumSimulations - 1) {}

        'provide the standard names for the simulations
        For i As Integer = 1 To SimulationSettings.NumSimulations
			l_AdvAnalysisSimNames(i - 1) = Galvator.Risk.Main.SimulationSettings.DefaultSimName(g_Context, i)
		Next i

		'user may have specified specific names for any or all simulations
		If SimulationSettings.NumSimulations > 1 Then
			Dim l_SimNames As String() = SimulationSettings.SimulationNames
			If l_SimNames IsNot Nothing Then
				'overwrite the text based names with the customized sim names
				For i As Integer = 0 To Math.Min(l_SimNames.Length, SimulationSettings.NumSimulations) - 1
					If (l_SimNames(i) IsNot Nothing) AndAlso (l_SimNames(i).Trim <> "") Then
						l_AdvAnalysisSimNames(i) = l_SimNames(i).Trim()
					End If
				Next i
			End If
		End If

		'return the filled in array
		Return l_AdvAnalysisSimNames

	End Function

    Protected Overrides Sub PrepareForRun()
		If (m_IsAdvancedAnalysis = True) Then

			'close all windows, but wait for Excel messages to clear before interacting w/ Excel object model
			CloseAllSimulationResultsWindows(True)

            g_ExcelInterface.Update(False, True, False)

        Else
            ' Browsing stops before the run whenever Excel will be minimized or browse mode is
            ' active.
            If SimulationSettings.MinimizeExcel Or (SimulationSettings.AutomaticResultsDisplay = AutomaticResultsDisplay.OutputGraph) Then
				'this will happen quickly in VBA
				g_ExcelInterface.StopBrowsingResults(False)
			End If

			UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.OldResultsDying)

		End If
    End Sub

    Protected Overrides Sub PerformRun()
        Dim l_ExceptionResult As Integer = 0
        Dim l_UserCancelSim As Short = 0
        Dim l_Succeeded As Short
        Dim l_UserCancelledSim As Short
		Dim l_DisableConvergence As Boolean
		Dim l_EnableSmartSensitivityAnalysis As Integer

        g_DebugLog.WriteText("SimulationRunner.SetupRun", False)

		' convert -1 to negative max Num Iterations to use in calculations/dllRoutines
		Dim l_Settings As Galvator.Risk.Main.SimulationSettings = Me.SimulationSettings
		Dim l_SimIterations As Integer = Me.SimulationSettings.NumIterations
		' -1 means run until converged. The native call gets the negated maximum instead, e.g.
		' MaxAutoIterations 50000 is passed as -50000.
		If l_SimIterations = Galvator.Risk.Main.SimulationSettings.AUTO_NUM_ITERATIONS Then
			' converge is just number of iterations, but use negative max for calculations
			l_SimIterations = -Me.SimulationSettings.MaxAutoIterations
		End If

		' In advanced analysis the simulation count comes from the names array, not from the
		' settings.
		Dim simCount As Integer = If(m_IsAdvancedAnalysis, m_SimulationNames.Count, Me.SimulationSettings.NumSimulations)

		'just turn-off all smart updating if doing advanced analysis(even with 1 simulation)
		If (m_IsAdvancedAnalysis = True) Then
			' Advanced analysis always passes 0 for this flag. Otherwise the flag is set when
			' convergence testing is enabled, and also whenever iterations are automatic (-1).
			l_DisableConvergence = False
		Else
			l_DisableConvergence = l_Settings.ConvergenceTestingEnabled
			If l_Settings.NumIterations = Galvator.Risk.Main.SimulationSettings.AUTO_NUM_ITERATIONS Then
				l_DisableConvergence = True
			End If
		End If

        Dim collectDistributionSamples As CollectDistributionSamples
		' Advanced analysis uses the sample collection passed to its constructor, not the user
		' setting.
		collectDistributionSamples = If(m_IsAdvancedAnalysis, m_AdvancedAnalysisCollectDistributionSamples, l_Settings.CollectDistributionSamples)

        ' Seeds are reset for every simulation in advanced analysis, or when the user did not ask
        ' for seeds to change between simulations.
        Dim resetAllRandomSeeds As Boolean = m_IsAdvancedAnalysis OrElse Not l_Settings.RandomSeedChangesForMultipleSimulations

        ' Pausing on output errors is never enabled for advanced analysis.
        Dim pauseOnOutputErrors As Boolean = Not m_IsAdvancedAnalysis AndAlso l_Settings.PauseOnOutputErrors
        ' The progress bar is also shown whenever results are displayed during the simulation,
        ' even if the progress window setting is off.
        Dim showProgressBar As Boolean = l_Settings.ShowSimulationProgressWindow OrElse l_Settings.AutomaticResultsDisplay = AutomaticResultsDisplay.DuringSimulation

        ' prevents immediate recalcs during Advanced Analysis whenever add-in is calling Excel. 
        ' Workbooks.Add blocks events when a workbook template is passed in the path, so
        ' changes made in the SmartResizeNewCopy don't trigger recalcs
        g_Context.AppEnabledState = AppEnabledState.ConvOptDialogBox

        l_EnableSmartSensitivityAnalysis = If(l_Settings.SmartSensitivityAnalysisEnabled, 1, 0)

        ' don't turn on smart sensitivity analysis if just simulating (not SRA)
        If g_Context.PackFeatureIsLicensed(PackFeature.R8SPA) = False Then
            ' The setting is overridden to 0 unless the R8SPA pack feature is licensed.
            l_EnableSmartSensitivityAnalysis = 0
        End If

		'setup the sim via dtReads.dll
		l_ExceptionResult = Dtools.SetupSim8(DetermineMultiCoreUsage(),
                                    If(g_Context.PackFeatureIsLicensed(PackFeature.ModelAudit), 0, 2), 'useAll
                                    simCount,
                                    m_SimulationNames, 'an array of simulation names
                                    l_SimIterations, '-1 is a valid value for this argument, it means converge
                                    PrepareMacroDefinition(l_Settings.MacroBeforeSimulationEnabled, l_Settings.MacroBeforeSimulation, False),
                                    PrepareMacroDefinition(l_Settings.MacroBeforeRecalculationEnabled, l_Settings.MacroBeforeRecalculation, False),
                                    PrepareMacroDefinition(l_Settings.MacroAfterRecalculationEnabled, l_Settings.MacroAfterRecalculation, True),
                                    PrepareMacroDefinition(l_Settings.MacroAfterSimulationEnabled, l_Settings.MacroAfterSimulation, False),
                                    QualifyMacroName(g_ExcelApplication.ActiveWorkbook, m_AfterSimulationPrivateCallback), 'contains callback
                                    If(pauseOnOutputErrors, 1, 0),
                                    If((l_Settings.ShowExcelRecalculations = True) And (l_Settings.MinimizeExcel = False), 1, 0),
                                    l_Settings.RandomNumberGenerator,
                                    If(l_Settings.RandomSeed = Galvator.Risk.Main.SimulationSettings.AUTO_SEED, 0, l_Settings.RandomSeed),
                                    If(resetAllRandomSeeds, 1, 0),
                                    l_Settings.SamplingType,
                                    collectDistributionSamples,
                                    DetermineInitialLiveUpdatePeriod(),
                                    If(l_DisableConvergence, 1, 0),
                                    l_Settings.ConvergenceTestingPeriod,
                                    If(l_Settings.ConvergenceTestAllOutputs, 1, 0),
                                    l_Settings.ConvergenceTolerance,
                                    l_Settings.ConvergenceConfidenceLevel,
                                    If(l_Settings.ConvergencePerformMeanTest, 1, 0),
                                    If(l_Settings.ConvergencePerformStdDeviationTest, 1, 0),
                                    If(l_Settings.ConvergencePerformPercentileTest, 1, 0),
                                    l_Settings.ConvergencePercentileToTest,
                                    If(m_IsAdvancedAnalysis, 1, 0),
                                    l_EnableSmartSensitivityAnalysis, 'SmartSensitivityAnalysisFlag
                                    l_Settings.StatisticFunctionUpdating,
                                    If(Me.SimulationSettings.MacroMode = MacroMode.VBAMacro, l_Settings.MacroRecalculationBehavior, 1),
                                    If(showProgressBar, 0, 1),
                                    l_Settings.CorrelationEnabledState,
                                    l_UserCancelSim)
		l_Settings = Nothing

        g_DebugLog.WriteText("SetupSim8 Returned --> dllExceptionRC = " & l_ExceptionResult & " setupSimWasCancelled = " & l_UserCancelSim, False)
        ' Any non-zero code is a native failure. A cancel during setup is reported separately.
        ' Both throws leave AppEnabledState at ConvOptDialogBox, because SimulationRunning is set
        ' only after setup succeeds.
        If l_ExceptionResult Then
            Throw New DT.XLUtil.DtoolsException(l_ExceptionResult)
        ElseIf l_UserCancelSim Then
            Throw New OperationCanceledException
        End If
        g_Context.AppEnabledState = AppEnabledState.HostAppDisabledChildWindowsEnabled

        Try


            'Create a new run results object
            Dim results As New DT.Simulation.Excel.RunResults(g_Context.NativeContext)
            g_DebugLog.WriteText("Created New DT.Simulation.Excel.RunResults object", False)

            'we want the results to tell the native results object (that we just created)
            'to update its own status flags
            g_Context.ChangeSimulationResults(New SimulationResults(g_Context, results, ResultsRunStatus.InProgress, g_Simulation.StoredFilters, False))

            Dim funcLicensingMessage As String = Nothing
            If Not g_Simulation.Results.CheckIfFunctionsAreLicensed(funcLicensingMessage) Then
				g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.RiskManager, "LicensingMessage_Header_Simulation", Nothing, Nothing, Nothing, Nothing) & vbCrLf & vbCrLf & funcLicensingMessage, False, Nothing)
                ' Thrown so the catch below calls CleanupSim8 before the cancellation propagates.
                Throw New OperationCanceledException(funcLicensingMessage)
            End If

            'Actually update the simulation windows to indicate that the simulation is starting
            UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.SimulationStarted)

            'and create live update result windows, if necessary
            If ((Not SimulationSettings.MinimizeExcel) AndAlso SimulationSettings.LiveUpdate) And (m_IsAdvancedAnalysis = False) Then
                'results window creation requires remoting to control invoking
                CreateAutomaticResultWindows(True, False, False)
            End If

            'Write legacy telemetry event
            Try
                Dim simulationResults As SimulationResults = g_Simulation.Results
                If m_IsAdvancedAnalysis Then
                    TelemetryCustomData.Add("simulation_type", "Advanced Analysis")
                    TelemetryCustomData.Add("advanced_analysis_type", m_AdvancedAnalysisType)
                Else
                    ' KnownWorkbook may give Nothing, which GetSimulationType reports as
                    ' "Standard".
                    TelemetryCustomData.Add("simulation_type", GetSimulationType(g_Context.KnownWorkbook(g_Context.ExcelApplication.ActiveWorkbook)))
                End If
                TelemetryCustomData.Add("simulations", simulationResults.NumSimulations.ToString)
                TelemetryCustomData.Add("iterations", simulationResults.NumIterations.ToString)
                If simulationResults.NumInputs > 0 Then
                    TelemetryCustomData.Add("inputs", simulationResults.NumInputs.ToString)
                End If
                If simulationResults.NumOutputs > 0 Then
                    TelemetryCustomData.Add("outputs", simulationResults.NumOutputs.ToString)
                End If
                Dim NumSimResultStatFunctions As Integer = simulationResults.NumSimResultStatFunctions + simulationResults.NumSixSigmaStatFunctions
                If NumSimResultStatFunctions > 0 Then
                    TelemetryCustomData.Add("statistic_functions", NumSimResultStatFunctions.ToString)
                End If
                If simulationResults.CorrelationEnabledState = CorrelationEnabledState.AllCorrelationsDisabled Then
                    TelemetryCustomData.Add("simulation_setting_disabling_correlations", "true")
                End If
                g_Context.Telemetry.RecordEvent_Simulate_Run(TelemetryCustomData)
                simulationResults = Nothing
            Catch ex As Exception
                g_DebugLog.WriteText($"Error writing telemetry: {ex.Message}", False)
            End Try

            'if we aren't showing interative results during the simulation,
            'then we should show the progress window (so that the user isn't "distracted" by Excel updates)
            If (showProgressBar) Then
				Dim isSRA = (g_SRAMain IsNot Nothing) AndAlso (g_SRAMain.OperationState = SRA.OperationState.GeneratingReport)
                ' The startup configuration is written before the cross-process show flag is
                ' raised. The first argument is True when iterations are automatic, and the window
                ' is flagged as advanced for advanced analysis or while SRA phase reports run.
                SerializationUtil.SerializeObjectToTempFile(New ProgressWindowStartupConfiguration(SimulationSettings.NumIterations = Galvator.Risk.Main.SimulationSettings.AUTO_NUM_ITERATIONS, g_Context.ExcelHwnd, Localization.DebugMode, m_IsAdvancedAnalysis Or isSRA, False))
                ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CreateProgressWindowInProgressProcessRequested) = True
            End If


        Catch ex As Exception
            g_DebugLog.WriteText($"Exception {ex.Message} Preparing to Run Simulation.", False)
            ' CleanupSim8 is called for any failure here, and the exception is always
            ' rethrown, so execution never reaches RunSim5 after a failed setup.
            Dtools.CleanupSim8()
            Throw
        End Try

		l_Succeeded = 0
        l_UserCancelledSim = 0

        g_DebugLog.WriteText("Calling Dtools.RunSim5", False)

        'Run the simulation in DTReads.dll, which calls DTools.RunSim5
        If Not showProgressBar Then
            ' Excel is kept topmost only for runs without a progress window, and is reset right
            ' after RunSim5 returns.
            If g_Context.DebugLog.Enabled Then g_Context.DebugLog.WriteText("About to set Excel window as TopMost", False)
            'If yes, set the window as topmost so it is above other apps when minimized from @RISK.
            WindowAPI.SetTopmost(g_Context.ExcelHwnd, True)

        End If

		l_ExceptionResult = Dtools.RunSim5(l_Succeeded, l_UserCancelledSim)

		If Not showProgressBar Then
			'set Excel back to normal
			WindowAPI.SetTopmost(g_Context.ExcelHwnd, False)
		End If

		' Recorded before the error checks, so the cancel state is kept even when the checks below
		' throw.
		m_SimulationWasCancelled = (l_UserCancelledSim <> 0)
        g_DebugLog.WriteText($" - dllException = {l_ExceptionResult} - simulationWasCancelled = {l_UserCancelledSim}  ResultsAvailableForDisplay = {l_Succeeded}", False)

        'we should do some basic error checking here before we find out when we try to read the results
        'did DTools.RunSim5 return with an exception?
        If l_ExceptionResult Then
            Throw New DT.XLUtil.DtoolsException(l_ExceptionResult)
        ElseIf l_Succeeded = 0 Then
            Throw New OperationCanceledException
        End If


        'Tell the simulation results we are completed...this will update any stoplights
        g_Context.SimulationResults.RunComplete(l_UserCancelledSim <> 0)

        g_Context.DebugLog.WriteText($"Simulation run-time: {g_Context.SimulationResults.RunTime.ToString("dd\.hh\:mm\:ss\.fff")}", False)
        If g_Context.Preferences.EnableAtRiskAgentUsage Then
            SimulationStatsSheetWriter.WriteStatsSheet(g_Context)
        Else
            g_DebugLog.WriteText($"@RISK Agent usage is disabled, skipping writing stats sheet.", False)
        End If
        CollectSimTelemetryData()
        g_Context.Telemetry.RecordEvent_Simulate_Completed(TelemetryCustomData)

		'Let HVARS code know that there are simulation results available
		Dim mutexString As String = "Simulation results available for hVars=" & g_Context.HVars
		Dim BadResultMutex As Mutex = Nothing
		m_BadResultMutex = Mutex.TryOpenExisting(mutexString, BadResultMutex)
		If m_BadResultMutex Then
			'Success.  It must be that an exception was thrown in cleanupSim.
			BadResultMutex.Close()
			BadResultMutex = Nothing
		End If

	End Sub

    Private Sub CollectSimTelemetryData()
        Dim l_NumStandardRiskModels As Integer = 0
        Dim l_NumSRAModels As Integer = 0
        Dim l_NumOtherModels As Integer = 0
        Call CountRiskModels(l_NumStandardRiskModels, l_NumSRAModels, l_NumOtherModels)
        If l_NumStandardRiskModels > 0 Then
            TelemetryCustomData.Add("standard_simulated_models", l_NumStandardRiskModels.ToString)
        End If
        If l_NumSRAModels > 0 Then
            TelemetryCustomData.Add("sra_simulated_models", l_NumSRAModels.ToString)
        End If
        If l_NumOtherModels > 0 Then
            TelemetryCustomData.Add("other_simulated_models", l_NumOtherModels.ToString)
        End If
        Dim l_NumCorrelations As Integer = g_Context.SimulationResults.CountCorrelations
        If l_NumCorrelations > 0 Then
            TelemetryCustomData.Add("correlation_matrices", l_NumCorrelations.ToString)
        End If

        Dim l_InputDistributionFunctions As New List(Of String)
        Dim l_InputTimeSeriesFunctions As New List(Of String)
        For i As Integer = 0 To g_Simulation.Results.NativeResults.Inputs.Length - 1
            Dim parsedFormula As DT.ParseExcelFormula.ParsedExcelFormula = g_Simulation.Results.NativeResults.Inputs(i).ParsedFormulaLocal
            ' Distribution and time-series names are gathered only from inputs that contain risk
            ' functions. Each name is added once, after the "Risk" prefix is removed.
            If parsedFormula.RiskFunctions.Length > 0 Then
                For j As Integer = 0 To parsedFormula.RiskDistributionFunctions.Length - 1
                    Dim l_FunctionName As String = parsedFormula.RiskDistributionFunctions(j).Name
                    l_FunctionName = StringUtil.RemoveLeadingString(l_FunctionName, "Risk")
                    If l_InputDistributionFunctions.Contains(l_FunctionName) = False Then l_InputDistributionFunctions.Add(l_FunctionName)
                Next
                For j As Integer = 0 To parsedFormula.RiskTimeSeriesFunctions.Length - 1
                    Dim l_FunctionName As String = parsedFormula.RiskTimeSeriesFunctions(j).Name
                    l_FunctionName = StringUtil.RemoveLeadingString(l_FunctionName, "Risk")
                    If l_InputTimeSeriesFunctions.Contains(l_FunctionName) = False Then l_InputTimeSeriesFunctions.Add(l_FunctionName)
                Next
            End If
        Next
        l_InputDistributionFunctions?.ForEach(Sub(item) TelemetryCustomData.Add($"model_distribution_{item}", ""))
        l_InputTimeSeriesFunctions?.ForEach(Sub(item) TelemetryCustomData.Add($"model_timeserie_{item}", ""))
        g_SRAMain?.SimulationEndTelemetry(TelemetryCustomData)
    End Sub

    Private Sub CountRiskModels(ByRef p_StandardModels As Integer, ByRef p_SRAModels As Integer, ByRef p_OtherModels As Integer)
        p_StandardModels = 0
        p_SRAModels = 0
        p_OtherModels = 0
        ' Standard Risk Models must have optimizer paramters, and SRA Models are added later to the workbook (and might not have them at creation time)
        Dim l_NumWorkbooks As Integer = g_Context.ExcelApplication.Workbooks.Count
        For Each kwb In g_Context.KnownWorkbooks
            If SRA.SRAMain.IsSRAWorkbook(kwb.Workbook) Then
                p_SRAModels += 1
            ElseIf kwb.OptimizerModel.HiddenSheetExists = False Then
                p_StandardModels += 1
            Else
                p_OtherModels += 1
            End If
        Next
        ' Overwrites the count from the loop: every open workbook that is neither standard nor SRA
        ' is counted as other, including workbooks not in KnownWorkbooks. Example: 5 open, 2
        ' standard, 1 SRA gives 3 - wait, 5 - 2 - 1 = 2 other.
        p_OtherModels = l_NumWorkbooks - p_StandardModels - p_SRAModels
    End Sub

    Private Function GetSimulationType(p_RiskWorkbook As RiskWorkbook) As String
        Dim l_IsSRA As Boolean = True
        ' A Nothing workbook is reported as "Standard". Because l_IsSRA is True, "SRA" is returned
        ' only when IsSRAWorkbook returns True.
        Return If(p_RiskWorkbook Is Nothing, "Standard", If(l_IsSRA = SRAMain.IsSRAWorkbook(p_RiskWorkbook.Workbook), "SRA", "Standard"))
    End Function

    ''' <summary>
    ''' Any of the first four conditions forces single-core (0). Otherwise all processors gives -1.
    ''' A user count of 1 gives 0, a count of -1 gives -2, and any other count is passed as is, e.g.
    ''' 4 gives 4. Modes other than these two give 0.
    ''' </summary>
    Private Function DetermineMultiCoreUsage() As Integer
		' only allow multicore usage if not showing results (during simulation) and not running optimizations (after each iteration) and not an SRA model (since it has custom .mc2)
        Return If(SimulationSettings.AutomaticResultsDisplay = AutomaticResultsDisplay.DuringSimulation, 0, If(m_IsAdvancedAnalysis, 0,
               If(SimulationSettings.MacroMode = MacroMode.EvolverTool, 0, If(SRAMain.SRAModelExists(g_Context), 0,
               If(SimulationSettings.MultipleCPUMode = MultipleCPUMode.Automatic, -1, If(SimulationSettings.MultipleCPUMode = MultipleCPUMode.Enabled,
               If(SimulationSettings.MultipleCPUCount = 1, 0, If(SimulationSettings.MultipleCPUCount = Galvator.Risk.Main.SimulationSettings.AUTO_NUM_CPUS, -2, SimulationSettings.MultipleCPUCount)), 0))))))
    End Function

    ''' <summary>
    ''' In Excel-macro mode each enabled macro is qualified with the active workbook, and a disabled
    ''' one gives "". In other modes only the after-recalculation slot gets a built-in command, and
    ''' every other slot gets "".
    ''' </summary>
    Private Function PrepareMacroDefinition(ByVal p_UserSettingMacroEnabled As Boolean, ByVal p_UserSettingMacroName As String, ByVal p_IsAfterIterMacro As Boolean) As String
		If (Me.SimulationSettings.MacroMode = MacroMode.VBAMacro) Then
			If (p_UserSettingMacroEnabled = True) Then
				Return QualifyMacroName(g_ExcelApplication.ActiveWorkbook, p_UserSettingMacroName)
			Else
				Return ""
			End If
        ElseIf p_IsAfterIterMacro Then
            Select Case Me.SimulationSettings.MacroMode
                Case MacroMode.GoalSeekTool
                    Dim results As String
                    ' Fields are tab-separated and each is followed by a tab: changing cell,
                    ' target cell, then target value. The value is formatted through
                    ' DoubleToInvariantText.
                    results = "PalGoalSeekMacro:" & vbTab
                    results &= Me.SimulationSettings.GoalSeekChangingCell().Address(External:=True) & vbTab
                    results &= Me.SimulationSettings.GoalSeekTargetCell().Address(External:=True) & vbTab
                    results &= StringUtil.DoubleToInvariantText(Me.SimulationSettings.GoalSeekTargetValue) & vbTab
                    Return results

                Case MacroMode.EvolverTool
                    Return "PalEvolverMacro:" & vbTab

                Case MacroMode.SolverTool
                    Return "PalSolverMacro:" & vbTab

                Case Else
                    Return ""

            End Select
        Else
            Return ""
        End If

    End Function

    Private Function DetermineInitialLiveUpdatePeriod() As Integer
        ' -2 is passed when Excel is minimized or live update is off, and 10 when results are
        ' shown during the simulation. 0 is passed otherwise and is replaced later by
        ' UpdateDynamicLiveUpdatePeriod.
        If SimulationSettings.MinimizeExcel Then Return -2
        If SimulationSettings.AutomaticResultsDisplay = AutomaticResultsDisplay.DuringSimulation Then Return 10
        Return If(SimulationSettings.LiveUpdate, 0, -2)
    End Function

    Protected Overrides Sub DisplayResultsAndReports()

        'Close the progress window if still showing
        CloseProgressWindow()

        UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.SimulatedCompleted)

        If g_Simulation.Results IsNot Nothing Then
            ' Results windows open automatically only for a normal run that produced no automatic
            ' reports.
            Dim wereReportsGenerated As Boolean = ReportServer.GenerateAutomaticReportsAfterSimulation(g_Simulation.Results)

            'load all results windows
            If Not m_IsAdvancedAnalysis And Not wereReportsGenerated Then
                CreateAutomaticResultWindows(False, False, False)
            End If
        End If

    End Sub

    Protected Overrides Sub CleanupRun()
        'Progress window should be closed (by DT), but sometimes not, so let's make sure it gets closed.
        CloseProgressWindow()
		If m_BadResultMutex Then
			CloseAllSimulationResultsWindows(True)
			g_Context.ChangeSimulationResults(Nothing)
		End If
	End Sub

	Protected Overrides Sub CleanupRun2()
		' do nothing
	End Sub

	Protected Overrides ReadOnly Property DontReprotectSheetsOnCleanup As Boolean
		Get
			' Do not reprotect worksheets if doing advanced analysis (we changed wb, didn't unprotect it)
			Return m_IsAdvancedAnalysis
		End Get
	End Property

	Private Sub CloseProgressWindow()
        ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CloseProgressWindowInProgressProcessRequested) = True
	End Sub

	Public Overrides Sub UpdateLiveWindows()

		' The native pause value is read as PauseState flags.
		Dim l_State_Pause As Progress.PauseState = CType(RskLib.RSK5_GetRealTimeResultsPause(g_Context.HVars), Progress.PauseState)

		'If simulation is paused or needs to be unpaused, handle that
		If l_State_Pause Then
			RunningSimulationUpdate_HandlePause(l_State_Pause)
			Return
		End If

		'check to see if we need to dynamically compute an update period
		If RskLib.RSK5_GetRealTimeResultsPeriod(g_Context.HVars) = 0 Then
			m_UpdatePeriodIsDynamic = True
		End If
		If m_UpdatePeriodIsDynamic Then m_UpdatePeriodIsDynamic = UpdateDynamicLiveUpdatePeriod()

		'update all results windows associated with this simulation that have live update enabled
		'(Note that this will also update any stoplight callouts associated with this simulation)
		UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.LiveUpdateRequest)
		g_SRAMain?.UpdateWindowsDuringSimulation()
	End Sub

	Protected Overrides ReadOnly Property GenericFailureMessage As String
		Get
			Return g_Context.ResourceString(LocalizedStringCategory.RiskManager, "SimRunner_Message_TheSimulationFailed", Nothing, Nothing, Nothing, Nothing)
		End Get
	End Property

	Private Sub RunningSimulationUpdate_HandlePause(p_PauseState As PauseState)
		'Minimize Excel windows if that option was selected by the user
		If p_PauseState.HasFlag(PauseState.MinimizeExcel) Then
			MinimizeExcelWindows(True)

			' Unminimize Excel windows if that option was selected by the user
		ElseIf p_PauseState.HasFlag(PauseState.UnminimizeExcel) Then
			UnminimizeExcelWindows(True)
		End If

		'pause the simulation if the user selected the pause button.
		If p_PauseState.HasFlag(PauseState.StandardPause) Then

			RunningSimulationUpdate_PauseSimulation()

		End If
	End Sub

	''' <summary>
	''' The AppEnabledState and callout updating changes here are undone after the loop, in reverse
	''' order.
	''' </summary>
	Private Sub RunningSimulationUpdate_PauseSimulation()

        'Disable Excel/Risk6 events during iterative recalculation
        g_Context.AppEnabledState = AppEnabledState.SimulationPaused

        'Save previous screen updating state, and turn screen updating on temporarily
        Dim l_ScreenUpdatingState As Boolean = g_ExcelApplication.ScreenUpdating
		' Screen updating is forced on so the workbook can be viewed while paused. The saved value
		' is put back only after the loop exits normally.
		g_ExcelApplication.ScreenUpdating = True

		'simulation will pause, so cell callout windows may indicate different
		' values if there is an Excel thread, so must inform them to refresh (if open)
		g_Context.CellCalloutUpdatingEnabled = True
        UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.LiveUpdateRequest)
        g_SRAMain?.UpdateWindowsDuringSimulation()
        ' Stays in this loop until the pause flag is cleared. Hide and show requests made while
        ' paused are still acted on, and the pause state is then written back as 1. DoEvents keeps
        ' the message pump running so the pause can be released.
        While True
			Dim l_PauseState As Galvator.Risk.Progress.PauseState = CType(RskLib.RSK5_GetRealTimeResultsPause(g_Context.HVars), Galvator.Risk.Progress.PauseState)
			If l_PauseState.HasFlag(PauseState.StandardPause) Then
				If l_PauseState.HasFlag(PauseState.MinimizeExcel) Then
					MinimizeExcelWindows(True)
					RskLib.RSK5_SetRealTimeResultsPause(g_Context.HVars, 1)
				ElseIf l_PauseState.HasFlag(PauseState.UnminimizeExcel) Then
					UnminimizeExcelWindows(True)
					RskLib.RSK5_SetRealTimeResultsPause(g_Context.HVars, 1)
				End If
			Else
				Exit While
			End If
			System.Windows.Forms.Application.DoEvents()
		End While

		'Restore screen updating to original value
		g_ExcelApplication.ScreenUpdating = l_ScreenUpdatingState

        'Re-enable the running state now that the simulation resumes
        g_Context.AppEnabledState = AppEnabledState.HostAppDisabledChildWindowsEnabled
        g_Context.CellCalloutUpdatingEnabled = False
    End Sub

	Private Function UpdateDynamicLiveUpdatePeriod() As Boolean
        Dim LiveUpdatePeriod As Integer
        Try

            LiveUpdatePeriod = 500
            ' The iteration time from the native call is scaled by 1000 below before it is used as
            ' a period.
            Dim DoNewIter As Double
            ' Until the first simulation has 10 completed iterations the timing is not used. True
            ' keeps the period marked dynamic, so this is tried again on the next live update.
            If g_Simulation.Results.NumCompletedIterations(0) < 10 Then
                Return True
            End If
            DoNewIter = RskLib.RSK5_GetIterationTime(g_Context.HVars, 1, 0)
            If DoNewIter <= 0 Then
                Return True
            End If
            Dim OneIterInterval As Double
            Dim max_period, min_period As Double
            OneIterInterval = DoNewIter * 1000  ' updated time is in "clock ticks" ("tics" in @RISK)

            max_period = OneIterInterval * g_Simulation.Results.NumIterations / 4.0  ' cap on max time between updates. "/4" to do at least 4 updates.
            LiveUpdatePeriod = 1000 ' default
            ' Worked example: an iteration time of 0.002 gives OneIterInterval = 2; with 1000
            ' iterations max_period = 2 * 1000 / 4 = 500, so the 1000 default drops to 500. It
            ' stays above the 2 floor and the 100 floor, and 500 is written back. Each clamp runs
            ' after the one before it, so the floor of 100 wins over max_period for short runs.
            If LiveUpdatePeriod > max_period Then LiveUpdatePeriod = CInt(max_period)
            min_period = OneIterInterval    ' one at a time
            If LiveUpdatePeriod < min_period Then LiveUpdatePeriod = CInt(min_period)
            If LiveUpdatePeriod < 100 Then LiveUpdatePeriod = 100  ' don't update too often, otherwise details & chart options update slows action
            ' False clears m_UpdatePeriodIsDynamic in UpdateLiveWindows, so the period is computed
            ' once. It is computed again only if the native period reads back as 0.
            Return False

        Finally
            ' Runs on every exit path, so the native period is always rewritten. Early returns and
            ' exceptions leave 500, the value set before any check.
            RskLib.RSK5_SetRealTimeResultsPeriod(g_Context.HVars, LiveUpdatePeriod)
        End Try
    End Function
End Class
