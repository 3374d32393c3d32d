Imports Galvator.DT.Reporting
Imports Galvator.Risk.Optimization
Imports Galvator.Risk.Progress
Imports Galvator.Risk.Reporting
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Imports System.Threading

''' <summary>
''' Supports simulating a workbook containing Risk inputs and outputs
''' </summary>
Friend Class SimulationRunner
	Inherits SimRunner

	Public Sub New(ByVal p_Settings As SimulationSettings)
		MyBase.New(p_Settings)
		m_SimulationNames = GetStandardSimulationNames()
		m_AfterSimulationPrivateCallback = Nothing
	End Sub

	Public Sub New(p_Settings As SimulationSettings, ByRef p_SimulationNames As String(), p_CollectDistributionSamples As CollectDistributionSamples, p_AfterSimulationPrivateCallback As String)
		MyBase.New(p_Settings)
		m_IsAdvancedAnalysis = True
		m_SimulationNames = p_SimulationNames
		m_AdvancedAnalysisCollectDistributionSamples = p_CollectDistributionSamples
		m_AfterSimulationPrivateCallback = p_AfterSimulationPrivateCallback
	End Sub

	''' <summary>
	''' Every simulation gets its default name. Only when there are several simulations are
	''' defaults replaced by non-blank, trimmed custom names, and extra custom names are
	''' ignored. For example, 3 simulations with names {"A", " ", Nothing} give "A", default 2
	''' and default 3. Zero simulations give an empty array.
	''' </summary>
	Private Function GetStandardSimulationNames() As String()
		Dim l_SimulationNames(SimulationSettings.NumSimulations - 1) As String
		Dim l_Index As Integer

		For l_Index = 1 To SimulationSettings.NumSimulations
			l_SimulationNames(l_Index - 1) = SimulationSettings.DefaultSimName(Globals.g_Context, l_Index)
		Next

		If (SimulationSettings.NumSimulations > 1) Then
			Dim l_SimNames As String() = SimulationSettings.SimulationNames
			If (Not l_SimNames Is Nothing) Then
				For l_Index = 0 To Math.Min(l_SimNames.Length, SimulationSettings.NumSimulations) - 1
					If Not (l_SimNames(l_Index) Is Nothing OrElse l_SimNames(l_Index).Trim() = "") Then
						l_SimulationNames(l_Index) = l_SimNames(l_Index).Trim()
					End If
				Next
			End If
		End If

		Return l_SimulationNames
	End Function

	Protected Overrides Sub PrepareForRun()
		If (True = m_IsAdvancedAnalysis) Then
			' Advanced analysis closes all result windows instead of marking the old results
			' as dying.
			CloseAllSimulationResultsWindows()

			'Update and reformat the current workbook
			Globals.g_ExcelInterface.Update(False, True, False)
		Else
			'Turn off browsing of results before simulation - we don't want to start any more browsing 
			If (SimulationSettings.MinimizeExcel Or AutomaticResultsDisplay.SummaryWindow = SimulationSettings.AutomaticResultsDisplay) Then
				Globals.g_ExcelInterface.StopBrowsingResults(False)
			End If

			UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.OldResultsDying)
		End If
	End Sub

	Protected Overrides Sub PerformRun()
		Dim l_DLLException As Integer = 0
		Dim l_CancelSetup As Integer = 0

		Globals.g_DebugLog.WriteText("SimulationRunner.SetupRun", False)

		Dim l_SimSettings As SimulationSettings = SimulationSettings

		'Now gather all the informaiton from the SimSettings object and the system that need to be passed in to RunSim 5
		'NumIterations <= 0 means do auto-iterate, which is -1 * auto-iteration value when RunSim5 is called
		Dim l_NumIterations As Integer = SimulationSettings.NumIterations
		' The engine reads a negative iteration count as auto-iterate with that many
		' iterations at most. For example, MaxAutoIterations 50000 is passed as -50000.
		If (-1 = l_NumIterations) Then
			l_NumIterations = -SimulationSettings.MaxAutoIterations
		End If

		' In advanced analysis, the simulation count comes from the names array supplied by
		' the caller.
		Dim l_NumSimulations As Integer = If(m_IsAdvancedAnalysis, m_SimulationNames.Count, SimulationSettings.NumSimulations)

		Dim l_TestConvergence As Boolean
		If (m_IsAdvancedAnalysis) Then
			l_TestConvergence = False
		Else
			' Auto-iterate depends on convergence testing, so it is forced on regardless of
			' the user setting.
			If (l_SimSettings.NumIterations = -1) Then
				l_TestConvergence = True
			Else
				l_TestConvergence = l_SimSettings.ConvergenceTestingEnabled
			End If
		End If

		Dim collectDistributionSamplesType As Main.CollectDistributionSamples
		If (m_IsAdvancedAnalysis) Then
			collectDistributionSamplesType = m_AdvancedAnalysisCollectDistributionSamples
		Else
			collectDistributionSamplesType = l_SimSettings.CollectDistributionSamples
		End If

		' Advanced analysis always uses the same seed for every simulation.
		Dim l_UseFixedSeedForAllSims As Boolean = m_IsAdvancedAnalysis OrElse Not l_SimSettings.RandomSeedChangesForMultipleSimulations
		Dim l_PauseOnOutputErrors As Boolean = Not m_IsAdvancedAnalysis AndAlso l_SimSettings.PauseOnOutputErrors
		' Live display always needs the progress window. SetupSim8 receives the negation of
		' this flag.
		Dim l_UseProgressWindow As Boolean = l_SimSettings.ShowSimulationProgressWindow OrElse l_SimSettings.AutomaticResultsDisplay = AutomaticResultsDisplay.Live

		Globals.g_Context.AppEnabledState = AppEnabledState.DuringSetup
		' Arguments are positional, so their order and count must match the SetupSim8
		' parameter list exactly. Inserting or reordering an entry shifts every later setting.
		l_DLLException = CInt(XLApplication.CallVBAObjectByName(Globals.g_Context.ExcelApplication, Globals.g_Context.AddinCallbacks, "SetupSim8", CallType.Method, New Object() {
DetermineMultiCoreUsage(),
l_NumSimulations,
m_SimulationNames,
l_NumIterations,
PrepareMacroDefinition(l_SimSettings.MacroBeforeSimulationEnabled, l_SimSettings.MacroBeforeSimulation, False),
PrepareMacroDefinition(l_SimSettings.MacroBeforeRecalculationEnabled, l_SimSettings.MacroBeforeRecalculation, False),
PrepareMacroDefinition(l_SimSettings.MacroAfterRecalculationEnabled, l_SimSettings.MacroAfterRecalculation, True),
PrepareMacroDefinition(l_SimSettings.MacroAfterSimulationEnabled, l_SimSettings.MacroAfterSimulation, False),
QualifyMacroName(Globals.g_ExcelApplication.ActiveWorkbook, m_AfterSimulationPrivateCallback),
If(l_PauseOnOutputErrors, 1, 0),
If(l_SimSettings.ShowExcelRecalculations And Not l_SimSettings.MinimizeExcel, 1, 0),
l_SimSettings.RandomNumberGenerator,
IIf(l_SimSettings.RandomSeed = -1, 0, l_SimSettings.RandomSeed),
If(l_UseFixedSeedForAllSims, 1, 0),
l_SimSettings.SamplingType,
collectDistributionSamplesType,
DetermineInitialLiveUpdatePeriod(),
l_TestConvergence,
l_SimSettings.ConvergenceTestingPeriod,
IIf(l_SimSettings.ConvergenceTestAllOutputs, 1, 0),
l_SimSettings.ConvergenceTolerance,
l_SimSettings.ConvergenceConfidenceLevel,
IIf(l_SimSettings.ConvergencePerformMeanTest, 1, 0),
IIf(l_SimSettings.ConvergencePerformStdDeviationTest, 1, 0),
IIf(l_SimSettings.ConvergencePerformPercentileTest, 1, 0),
l_SimSettings.ConvergencePercentileToTest,
IIf(m_IsAdvancedAnalysis, 1, 0),
IIf(l_SimSettings.SmartSensitivityAnalysisEnabled, 1, 0),
l_SimSettings.StatisticFunctionUpdating,
If(SimulationSettings.MacroMode = MacroMode.None, l_SimSettings.MacroRecalculationBehavior, MacroRecalculationBehavior.IterateMacro),
Not l_UseProgressWindow,
CLng(l_SimSettings.CorrelationEnabledState),
l_CancelSetup}))

		l_SimSettings = Nothing

		' A return of 1234567890 from SetupSim8 is not an engine error; it means setup was
		' cancelled, and it becomes an OperationCanceledException below. The argument array
		' holds a boxed copy of l_CancelSetup, so this return code is the only way
		' l_CancelSetup becomes nonzero here.
		If (l_DLLException = 1234567890) Then
			l_CancelSetup = 1
			l_DLLException = 0
		End If

		Globals.g_DebugLog.WriteText("SetupSim8 Returned --> dllExceptionRC = " & l_DLLException & " setupSimWasCancelled = " & l_CancelSetup, False)

		If (l_DLLException <> 0) Then
			Throw New DtoolsException(l_DLLException)
		ElseIf (l_CancelSetup <> 0) Then
			Throw New OperationCanceledException
		End If

		Globals.g_Context.AppEnabledState = AppEnabledState.DuringRun

		' Failures from here on are only logged, not rethrown, so RunSim5 still runs once
		' setup has succeeded, even if result windows or the progress window could not be
		' created.
		Try
			'create template DT.Simulation.Excel.RunResults object
			Dim l_ResultHolder As New RunResults(Globals.g_Context.NativeContext)

			Globals.g_DebugLog.WriteText("Created New DT.Simulation.Excel.RunResults object", False)

			Globals.g_Context.ChangeSimulationResults(New SimulationResults(Globals.g_Context, l_ResultHolder,
					ResultsRunStatus.ResultsAreInDefaultState, Globals.g_Simulation.StoredFilters))

			UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.SimulationStarted)

			' Live result windows are opened before the run only when Excel stays visible.
			If (Not SimulationSettings.MinimizeExcel AndAlso SimulationSettings.LiveUpdate) And (Not m_IsAdvancedAnalysis) Then
				CreateAutomaticResultWindows(True, False, False)
			End If

			Try
				Dim l_Results As SimulationResults = Globals.g_Simulation.Results
				' A telemetry failure is logged and never stops the run.
				Globals.g_Context.Telemetry.RecordEvent_Simulate_Run(
					l_Results.NumSimulations,
					l_Results.NumIterations,
					l_Results.NumOutputs,
					l_Results.NumInputs,
					l_Results.NumSimResultStatFunctions + l_Results.NumSixSigmaStatFunctions,
					DirectCast(l_Results.NativeResults, ExcelModelData).Workbooks.Length)
				l_Results = Nothing
			Catch exc As Exception
				Globals.g_DebugLog.WriteText("Error writing telemetry: " & exc.Message, False)
			End Try

			If (l_UseProgressWindow) Then
				Dim l_StartupConfig As New ProgressWindowStartupConfiguration(
					(SimulationSettings.NumIterations = -1),
					Globals.g_Context.ExcelHwnd,
					Localization.DebugMode,
					m_IsAdvancedAnalysis)
				' The window is late-bound and must be released through CloseProgressWindow.
				' Both DisplayResultsAndReports and CleanupRun call it, and the null check
				' makes the second call do nothing.
				m_ProgressWindow = CallByName(Globals.g_RiskProgress, "CreateProgressWindowController", CallType.Method, l_StartupConfig)
				CallByName(m_ProgressWindow, "Visible", CallType.Let, True)
			End If

		Catch exc As Exception
			Globals.g_DebugLog.WriteText("Exception " & exc.Message & " Preparing to Run Simulation.", False)
		End Try

		Dim l_ResultsAvailableForDisplay As Short = 0
		Dim l_SimWasCancelled As Short = 0

		Globals.g_DebugLog.WriteText("Calling Dtools.RunSim5", False)

		l_DLLException = Dtools.RunSim5(l_ResultsAvailableForDisplay, l_SimWasCancelled)

		' Set before either throw below so the base class can see a cancellation. With no
		' engine error, zero ResultsAvailableForDisplay is treated as a cancellation even if
		' the cancel flag is clear.
		m_SimulationWasCancelled = (l_SimWasCancelled <> 0)

		Globals.g_DebugLog.WriteText(" - dllException = " & l_DLLException &
												" - simulationWasCancelled = " & CInt(l_SimWasCancelled) &
												"  ResultsAvailableForDisplay = " & CInt(l_ResultsAvailableForDisplay), False)

		If (l_DLLException <> 0) Then
			Throw New DtoolsException(l_DLLException)
		ElseIf (l_ResultsAvailableForDisplay = 0) Then
			Throw New OperationCanceledException
		End If

		Globals.g_Context.SimulationResults.RunComplete(l_SimWasCancelled <> 0)

		Globals.g_Context.Telemetry.RecordEvent_Simulate_Completed(CInt(Globals.g_Context.SimulationResults.RunTime.TotalSeconds))

		Dim l_MutexName As String = "Simulation results available for hVars=" & Globals.g_Context.HVars
		Dim l_MenuMutex As Mutex = Nothing

		' TryOpenExisting only opens a handle to a mutex created elsewhere. The handle is
		' closed at once and nothing is acquired.
		If Mutex.TryOpenExisting(l_MutexName, l_MenuMutex) Then
			l_MenuMutex.Close()
			l_MenuMutex = Nothing
		End If

	End Sub

	''' <summary>
	''' Returns 0 for single-core, -1 for all CPUs, or a core count. Live display, advanced
	''' analysis and Evolver always force single-core.
	''' </summary>
	Private Function DetermineMultiCoreUsage() As Integer
		If (AutomaticResultsDisplay.Live = SimulationSettings.AutomaticResultsDisplay) Then
			'Do not use threads if a progress window is enabled (backend issue)
			Return 0
		ElseIf (m_IsAdvancedAnalysis) Then
			'Do not use threads if we are doing an Advanced Analysis (backend issue)
			Return 0
		ElseIf (MacroMode.Evolver = SimulationSettings.MacroMode) Then
			'Currently we are unable to support multi-core simulations using Evolver.
			Return 0
		End If

		Dim l_MultipleCPUMode As MultipleCPUMode = SimulationSettings.MultipleCPUMode
		Select Case l_MultipleCPUMode
			Case MultipleCPUMode.UseAllCPUs
				Return -1
			Case MultipleCPUMode.UseSelectedNumberOfCPUs
				Dim l_NumCores As Integer = SimulationSettings.MultipleCPUCount
				' A count of 1 means single-core (0), and -1 is passed as -2. Any other count
				' passes through, so 4 stays 4.
				Return If(l_NumCores = 1, 0, If(l_NumCores = -1, -2, l_NumCores))
			Case MultipleCPUMode.DoNotUseMultipleCPUs
				Return 0
			Case Else
				Return 0
		End Select
	End Function

	''' <summary>
	''' When a macro mode is active, user macros are ignored. Only the after-recalculation slot
	''' gets the built-in macro string, which is tab-separated with a trailing tab.
	''' </summary>
	Private Function PrepareMacroDefinition(p_UserSettingMacroEnabled As Boolean, p_UserSettingMacroName As String, p_IsAfterIterMacro As Boolean) As String

		If (SimulationSettings.MacroMode = MacroMode.None) Then
			If (p_UserSettingMacroEnabled) Then
				Return QualifyMacroName(Globals.g_ExcelApplication.ActiveWorkbook, p_UserSettingMacroName)
			Else
				Return ""
			End If
		ElseIf (p_IsAfterIterMacro) Then
			Select Case SimulationSettings.MacroMode
				Case MacroMode.GoalSeek
					' Invariant text keeps the decimal separator the same regardless of the
					' Excel locale.
					Return "PalGoalSeekMacro:" & vbTab &
								SimulationSettings.GoalSeekChangingCell.Address(External:=True) & vbTab &
								SimulationSettings.GoalSeekTargetCell.Address(External:=True) & vbTab &
								StringUtil.DoubleToInvariantText(SimulationSettings.GoalSeekTargetValue) & vbTab

				Case MacroMode.Evolver
					Return "PalEvolverMacro:" & vbTab

				Case MacroMode.Solver
					Return "PalSolverMacro:" & vbTab

				Case Else
					Return ""
			End Select
		Else
			Return ""
		End If

	End Function

	''' <summary>
	''' The values mean: -2 disables updates, 10 is a fixed period, and 0 requests the dynamic
	''' period computed later.
	''' </summary>
	Private Function DetermineInitialLiveUpdatePeriod() As Integer
		If (SimulationSettings.MinimizeExcel) Then
			'If we're minimizing Excel then we don't need live results
			Return -2        'Disable the auto-update
		ElseIf (SimulationSettings.AutomaticResultsDisplay = AutomaticResultsDisplay.Live) Then
			Return 10        'Live results update every 10 iterations
		ElseIf (SimulationSettings.LiveUpdate) Then
			Return 0         'Live updates are on, but turn off auto-update because new iterations per second hasn't kicked in yet
		Else
			Return -2        'No live updates
		End If
	End Function

	Protected Overrides Sub DisplayResultsAndReports()

		CloseProgressWindow()

		UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.SimulatedCompleted)

		' Automatic result windows appear only when automatic reports were not generated.
		If (Globals.g_Simulation.Results IsNot Nothing) Then
			Dim l_AutoGenReportOnSuc As Boolean = ReportServer.GenerateAutomaticReportsAfterSimulation(Globals.g_Simulation.Results)
			If (Not m_IsAdvancedAnalysis And Not l_AutoGenReportOnSuc) Then
				CreateAutomaticResultWindows(False, False, False)
			End If
		End If
	End Sub

	Protected Overrides Sub CleanupRun()
		CloseProgressWindow()

		If (True = m_BadResultMutex) Then
			' Results are dropped and their windows closed only when m_BadResultMutex is True.
			Globals.g_Context.ChangeSimulationResults(CType(Nothing, SimulationResults))

			CloseAllSimulationResultsWindows()
		End If
	End Sub

	Protected Overrides Sub CleanupRun2()
		'Do nothing - overrides Base Class - base class contains actions we don't want executed for a simulationRunner
	End Sub

	Protected Overrides ReadOnly Property DontReprotectSheetsOnCleanup As Boolean
		Get
			Return m_IsAdvancedAnalysis
		End Get
	End Property

	Private Sub CloseProgressWindow()

		If (m_ProgressWindow IsNot Nothing) Then
			CallByName(m_ProgressWindow, "CloseAndDispose", CallType.Method)
			m_ProgressWindow = Nothing
		End If

	End Sub

	Public Overrides Sub UpdateLiveWindows()
		Dim l_PauseStat As PauseState = CType(RskLib.RSK5_GetRealTimeResultsPause(Globals.g_Context.HVars), PauseState)
		' While paused, the live refresh is skipped for this tick and the pause handling runs
		' instead.
		If (Not l_PauseStat = PauseState.Run) Then
			RunningSimulationUpdate_HandlePause(l_PauseStat)
			Exit Sub
		End If

		' A period of 0 switches to dynamic mode, which then stays on until
		' UpdateDynamicLiveUpdatePeriod returns False.
		Dim l_UpdateTime As Integer = RskLib.RSK5_GetRealTimeResultsPeriod(Globals.g_Context.HVars)
		If (l_UpdateTime = 0) Then
			'Starting in V8, we use a "dynamic" update period. 0 means use the dynamic method.
			m_UpdatePeriodIsDynamic = True
		End If

		If (m_UpdatePeriodIsDynamic) Then
			m_UpdatePeriodIsDynamic = UpdateDynamicLiveUpdatePeriod()
		End If

		UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.LiveUpdateRequest)
	End Sub

	Protected Overrides ReadOnly Property GenericFailureMessage As String
		Get
			Return Globals.g_Context.ResourceString(LocalizedStringCategory.Failures, "SimRunner_Message_TheSimulationFailed")
		End Get
	End Property

	Private Sub RunningSimulationUpdate_HandlePause(p_PauseState As PauseState)
		If (p_PauseState.HasFlag(PauseState.PauseEntireApplication)) Then
			MinimizeExcelWindows(True)
		ElseIf (p_PauseState.HasFlag(PauseState.ResumeExcel)) Then
			UnminimizeExcelWindows(True)
		End If

		If (p_PauseState.HasFlag(PauseState.PauseSimulation)) Then
			RunningSimulationUpdate_PauseSimulation()
		End If
	End Sub

	Private Sub RunningSimulationUpdate_PauseSimulation()
		Globals.g_Context.AppEnabledState = AppEnabledState.DuringPause
		Dim l_OrigScreenUpdate As Boolean = Globals.g_ExcelApplication.ScreenUpdating
		Globals.g_ExcelApplication.ScreenUpdating = True
		Globals.g_Context.CellCalloutUpdatingEnabled = True
		UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.LiveUpdateRequest)

		' Blocks here, pumping messages, until the engine clears PauseSimulation.
		' ScreenUpdating is forced on for the pause and restored afterwards.
		Do
			Dim l_PauseStat As PauseState = CType(RskLib.RSK5_GetRealTimeResultsPause(Globals.g_Context.HVars), PauseState)

			If (Not l_PauseStat.HasFlag(PauseState.PauseSimulation)) Then
				Exit Do
			End If

			If (l_PauseStat.HasFlag(PauseState.PauseEntireApplication)) Then
				MinimizeExcelWindows(True)
				' Writing PauseSimulation alone clears the minimize and resume flags, so each
				' request acts once instead of on every poll.
				RskLib.RSK5_SetRealTimeResultsPause(Globals.g_Context.HVars, CInt(PauseState.PauseSimulation))    'A hack to keep the Live Windows button in sync with the Pause/Resume button
			ElseIf (l_PauseStat.HasFlag(PauseState.ResumeExcel)) Then
				UnminimizeExcelWindows(True)
				RskLib.RSK5_SetRealTimeResultsPause(Globals.g_Context.HVars, CInt(PauseState.PauseSimulation))    'A hack to keep the Live Windows button in sync with the Pause/Resume button
			End If

			Application.DoEvents()
		Loop

		Globals.g_ExcelApplication.ScreenUpdating = l_OrigScreenUpdate
		Globals.g_Context.AppEnabledState = AppEnabledState.DuringRun
		Globals.g_Context.CellCalloutUpdatingEnabled = False
	End Sub

	''' <summary>
	''' Returns True while the period is still dynamic. The Finally block always writes
	''' l_NewPeriod, so the early returns write the 500 default each time. Example: 2 ms per
	''' iteration and 1000 iterations give a quarter run time of 500 ms, which stays 500 after
	''' the 1000 cap and the 100 floor. At 0.05 ms per iteration the quarter is 12.5 ms, which
	''' is raised to the 100 ms floor.
	''' </summary>
	Private Function UpdateDynamicLiveUpdatePeriod() As Boolean
		'This algorithm reproduces the logic we had in V6. It updates the results every N iterations, 
		'where N is determined based on the cost to update the results. We want N to be small enough to see progress when the user
		'is watching, but large enough to have an exponential distribution of updates (i.e. if the UI is updated lots of times early
		'in the simulation to show results coming in, we don't want that to significantly slow down the sim.)

		Dim l_NewPeriod As Integer

		Try
			Const DEFAULT_LIVEUPDATE_PERIOD As Integer = 500
			l_NewPeriod = DEFAULT_LIVEUPDATE_PERIOD
			'The above number is a sane one to use if the following logic can't derive a valid one. We could make
			'this logic improve over time, but that is not necessary at this time.

			If (Globals.g_Simulation.Results.NumCompletedIterations(0) < 10) Then
				'If we haven't done enough iterations for the update time to be stable, then wait.
				Return True             'Still dynamic
			End If

			'Here's our rule:
			'The period is at most a quarter of the expected run time and at most a second,
			'but never shorter than one iteration or 100 milliseconds.
			Dim iterTimeSec As Double = RskLib.RSK5_GetIterationTime(Globals.g_Context.HVars, 1, 0)
			If (iterTimeSec <= 0) Then
				Return True
			End If
			Dim iterTimeMsec As Double = iterTimeSec * 1000.0  'milliseconds per iteration
			' Despite the name, this is a quarter of the expected total run time in
			' milliseconds, taken as an upper bound.
			Dim minIterPeriod As Double = iterTimeMsec * Globals.g_Simulation.Results.NumIterations / 4.0

			Const MAX_PERIOD_MSEC As Integer = 1000
			l_NewPeriod = MAX_PERIOD_MSEC 'Will be replaced by calculated lesser modifier if necessary.

			If (l_NewPeriod > minIterPeriod) Then
				l_NewPeriod = CInt(minIterPeriod)
			End If

			If (l_NewPeriod < iterTimeMsec) Then
				l_NewPeriod = CInt(iterTimeMsec)
			End If

			If (l_NewPeriod < 100) Then
				l_NewPeriod = 100
			End If

			'no longer dynamic - after the above computation, this value never changes again
			Return False
		Finally
			RskLib.RSK5_SetRealTimeResultsPeriod(Globals.g_Context.HVars, l_NewPeriod)
		End Try
	End Function

	Private m_ProgressWindow As Object = Nothing
	Private m_UpdatePeriodIsDynamic As Boolean = False
	Private m_IsAdvancedAnalysis As Boolean = False
	Private m_SimulationNames As String()
	Private m_AdvancedAnalysisCollectDistributionSamples As CollectDistributionSamples
	Private m_AfterSimulationPrivateCallback As String
End Class
