' Runs a what-if analysis as a native simulation by overriding the SimRunner hooks: the
' constructor forces full recalculation, and PerformRun builds the model data, calls
' Dtools.SetupSim8 and then Dtools.RunSim5 with the number of what-if runs as the iteration count.
' DisplayResultsAndReports generates reports, while HandleRunException and CleanupRun undo what
' the run changed. The fields carry state between these hooks: the saved recalc behavior, the
' model data counts, the telemetry dictionary filled in two stages, and the bad-result mutex flag.
' During the run, UpdateLiveWindows polls the native pause state and live-update period, and it
' can block in a pause loop until the native side clears the pause.
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.Core.RskLib
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
Imports Galvator.Risk.Progress
Imports Galvator.DT.Core.Environment
Imports System.Threading
Imports CoreUI = Galvator.DT.CoreUI
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports Galvator.Risk.Reporting
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.Risk.MainUI

''' <summary>
''' Each instance carries one what-if run, and the recalc behavior it changes in the constructor is
''' put back only by CleanupRun.
''' </summary>
Friend Class WhatIfAnalysisRunner
    Inherits SimRunner
    ''' <summary>
    ''' Saves the current standard recalc behavior and switches to AlwaysCalculate, so every what-if
    ''' recalc fully recalculates the workbook. Excel is updated only when the setting actually
    ''' changes. The saved value is compared and restored in CleanupRun.
    ''' </summary>
    Sub New(ByVal p_SimulationSettings As SimulationSettings, p_WhatIfAnalisisSettings As Main.WhatIfAnalysisSettings)
        MyBase.New(p_SimulationSettings)
        m_WhatIfAnalysisSettings = p_WhatIfAnalisisSettings
        ' Builds one display name per run up front, because SetupSim8 takes the whole name array
        ' at once.
        m_SimulationNames = GetStandardSimulationNames(m_WhatIfAnalysisSettings.NumRuns)
        'backup the SimulationSettings.StdRecalcBehavior -> force to full expensive recalcs
        m_OldStanderdRecalcBehavior = SimulationSettings.StdRecalcBehavior
        If m_OldStanderdRecalcBehavior <> StandardRecalcBehavior.AlwaysCalculate Then
            SimulationSettings.StdRecalcBehavior = StandardRecalcBehavior.AlwaysCalculate
            g_ExcelInterface.Update(False, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Returns an array of exactly p_NumRuns localized names, filled with the 1-based run index and
    ''' the total. With p_NumRuns = 3, the resource is formatted with ("1","3"), ("2","3") and
    ''' ("3","3"). With 0, the array bound is -1, which gives an empty array and skips the loop.
    ''' </summary>
    Private Function GetStandardSimulationNames(p_NumRuns As Integer) As String()
        Dim l_SimulationNames(p_NumRuns - 1) As String
        For l_Index As Integer = 1 To p_NumRuns
            l_SimulationNames(l_Index - 1) = g_Context.ResourceString(LocalizedStringCategory.General, "WhatIfAnalysisRunner_MiscText_RunName", l_Index.ToString, p_NumRuns.ToString)
        Next

        Return l_SimulationNames
    End Function

    Public ReadOnly Property WhatIfAnalysisSettings() As Main.WhatIfAnalysisSettings
        Get
            Return m_WhatIfAnalysisSettings
        End Get
    End Property


    ''' <summary>
    ''' Closes every open results window before the run starts, then refreshes Excel so the
    ''' AlwaysCalculate setting from the constructor takes effect.
    ''' </summary>
    Protected Overrides Sub PrepareForRun()
        CloseAllSimulationResultsWindows(True)
        'update the recalc behavior
        g_ExcelInterface.Update(False, True, False)
    End Sub

    ''' <summary>
    ''' Does setup and the run itself, throwing on each failure or cancel point. The order is: build
    ''' model data, validate it, optionally scan and show status, call SetupSim8, install a new
    ''' in-progress results object, check licensing, start telemetry and the progress window, then
    ''' call RunSim5, complete the results and finish telemetry. The model data and telemetry
    ''' dictionary stored here are read again by CollectWhatIfAnalysisTelemetryData.
    ''' </summary>
    Protected Overrides Sub PerformRun()
        Dim l_DLLExceptionRC As Integer = 0
        Dim l_SetupSimWasCanceled As Short = 0

        'This is important, otherwise TWO auto varies could exist in the model if a previous run produced an error-left a vary behind
        '  For example, if a vary was created in the first selected model and an simulation error occurs and then a second simulation
        '  is run on another model.
        m_ModelData = WhatIfAnalysisCommands.AnalyzeStatusDlg_PutValues(WhatIfAnalysisSettings, WhatIfAnalysisCommands.RefreshLevel.AllWithNewAutoVarys)
        ' With nothing to vary there is no analysis to run, so the run stops here with a
        ' user-visible message before any native setup happens.
        If m_ModelData.TotalInputsToVary = 0 Then
            Throw New PalDisplayableException(g_Context.ResourceString(LocalizedStringCategory.General, "WhatIfAnalysisRunner_MiscText_NoInputsVary"))
        End If
        g_DebugLog.WriteText("WhatIfAnalysisRunner.SetupRun")

        Dim l_WhatIfAnalysisSettings = WhatIfAnalysisSettings
        l_WhatIfAnalysisSettings.BeingUsedInSimulation()

        'Performing a precedent scan if requested in the settings
        If l_WhatIfAnalysisSettings.PerformPrecedentScanAtStart AndAlso
                WhatIfAnalysisCommands.CheckForLengthyScan() = False Then
            Throw New OperationCanceledException
        End If

        'Should I show the Run Status Dialog?
        If l_WhatIfAnalysisSettings.ShowStatusDialogBeforeRunning Then
            WhatIfAnalysisCommands.DisplayStatusDialog(WhatIfAnalysisSettings, m_ModelData)
        End If

        Dim l_ShowProgressWindow As Boolean = l_WhatIfAnalysisSettings.ShowProgressWindow

        ' The values below are fixed simulation settings passed to SetupSim8. The iteration count
        ' comes from NumRuns and the recalc count from the model data. Sampling is fixed to Monte
        ' Carlo with the Mersenne Twister generator, no array sample collection, and the Boolean
        ' options turned into the 1/0 integers the native call takes.
        Dim l_InputsToVaryCount As Integer = 0
        Dim l_OutputsToMeasureCount As Integer = 0
        Dim l_Iterations As Integer = l_WhatIfAnalysisSettings.NumRuns
        Dim l_NumWhatIfRecalcs As Integer = m_ModelData.TotalRecalcs
        Dim l_UserTitle As String = ""
        Dim l_UserSubTitle As String = ""
        Dim l_UserComments As String = ""
        Dim l_UserName As String = ""
        Dim l_RandomNumberGenerator As RandomNumberGenerator = RandomNumberGenerator.MersenneTwister
        Dim l_SamplingType As SamplingTypes = SamplingTypes.MonteCarlo
        Dim l_ArraySamplingType As CollectDistributionSamples = CollectDistributionSamples.None
        Dim l_CollectArrayBins As Integer = 0
        Dim l_Seed As Integer = 0
        Dim l_SeedOption As Integer = 1
        Dim l_PauseOnErrors As Integer = If(l_WhatIfAnalysisSettings.PauseOnOutputErrors, 1, 0)
        Dim l_UseRiskRange As Integer = 0
        Dim l_TargetNumBins As Integer = 0
        Dim l_UseMaxDisplayRange As Integer = 0
        Dim l_MaxDisplayLowCutoff As Integer = 0
        Dim l_MaxDisplayHighCutoff As Integer = 0
        Dim l_UseMaxOutputs As Integer = 0
        Dim l_MaxOutputs As Integer = 0
        Dim l_MakeSRA As Integer = 0
        Dim l_MatrixStabilizerFactor As Integer = 0
        Dim l_DoTempSeries As Integer = 0
        Dim l_CombineMidPerAndTS As Integer = 0
        Dim l_OldRstatFileFormat As Integer = 0
        Dim l_ResultsRecalcBehavior As MacroRecalculationBehavior = MacroRecalculationBehavior.RecalcYesDisplaySimResults
        Dim l_PausedStateEnabled As Integer = 1

        ' The host app stays fully disabled while SetupSim8 runs. Once setup succeeds, it moves to
        ' a state where only child windows are enabled.
        g_Context.AppEnabledState = AppEnabledState.FullyDisabled

        l_DLLExceptionRC = Dtools.SetupSim8(l_InputsToVaryCount, l_OutputsToMeasureCount, l_Iterations, m_SimulationNames, l_NumWhatIfRecalcs,
                                            l_UserTitle, l_UserSubTitle, l_UserComments, l_UserName,
                                            QualifyMacroName(g_ExcelApplication.ActiveWorkbook, m_AfterSimulationPrivateCallback),
                                            l_PauseOnErrors, If(l_WhatIfAnalysisSettings.ShowExcelRecalculations, 1, 0),
                                            l_RandomNumberGenerator, l_Seed, l_SeedOption, l_SamplingType, l_ArraySamplingType, l_CollectArrayBins,
                                            l_UseRiskRange, l_TargetNumBins, l_UseMaxDisplayRange, l_MaxDisplayLowCutoff, l_MaxDisplayHighCutoff,
                                            l_UseMaxOutputs, l_MaxOutputs, l_MakeSRA, l_MatrixStabilizerFactor,
                                            l_DoTempSeries, l_CombineMidPerAndTS, l_OldRstatFileFormat, l_ResultsRecalcBehavior,
                                            If(l_ShowProgressWindow, 1, 0), l_PausedStateEnabled, l_SetupSimWasCanceled)

        g_DebugLog.WriteText($"SetupSim8 Returned --> dllExceptionRC = {l_DLLExceptionRC} setupSimWasCancelled = {l_SetupSimWasCanceled}")

        ' A nonzero return code from the native setup becomes a DtoolsException that carries the
        ' code.
        If l_DLLExceptionRC <> 0 Then
            Throw New DtoolsException(l_DLLExceptionRC)
        End If

        ' The Short cancel flag converts to Boolean here, so any nonzero value means the user
        ' cancelled during setup.
        If l_SetupSimWasCanceled Then
            Throw New OperationCanceledException
        End If

        g_Context.AppEnabledState = AppEnabledState.HostAppDisabledChildWindowsEnabled

        Try
            Dim l_RiskResults As New RunResults(g_Context.NativeContext)
            g_DebugLog.WriteText("Created New DT.Simulation.Excel.RunResults object")
            ' Installs a fresh in-progress results object before the license check and the window
            ' updates that follow.
            g_Context.ChangeSimulationResults(New SimulationResults(g_Context, l_RiskResults, ResultsRunStatus.InProgress, g_Simulation.StoredFilters, False))
            'Make sure we have a license to run the simulation
            Dim l_messageAboutFailures As String = Nothing
            ' If any function used is not licensed, the user sees the header plus the failure
            ' details, and the run stops as cancelled with the same details.
            If g_Simulation.Results.CheckIfFunctionsAreLicensed(l_messageAboutFailures) = False Then
                g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.General, "LicensingMessage_Header_Simulation") &
                                            vbCrLf & vbCrLf &
                                            l_messageAboutFailures, False, Nothing)
                Throw New OperationCanceledException(l_messageAboutFailures)
            End If

            'Update all of the cell callout and performance analysis windows
            UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.SimulationStarted)

            'Record and create the telemetry event
            Try
                Dim l_WhatifResults = g_Simulation.Results
                ' The counts start as "-" placeholders so the started event can be recorded before
                ' they are known. CollectWhatIfAnalysisTelemetryData fills them in after the run
                ' completes and the same dictionary is sent again as the completed event.
                m_TelemetryCustomData = New Dictionary(Of String, String) From {
                    {"simulation_type", "What-If Analysis"},
                    {"runs", "-"},
                    {"recalculations", "-"},
                    {"inputs", "-"},
                    {"outputs", "-"}
                }
                'non-initial values will be filled below with: Sub CollectWhatIfAnalysisTelemetryData
                If m_ModelData.TotalMultiRecalcs > 0 Then
                    m_TelemetryCustomData.Add("multiway_analysis", "")
                End If
                g_Context.Telemetry?.RecordEvent_WhatIf_Run(m_TelemetryCustomData)
            Catch ex As Exception
                'not able to save. recording results is not (critically) important right now with diminished pipe, so in the mean time
                '  why don't we just log the error in our debug-log, don't tell the user.
                g_DebugLog.WriteText($"Error writing telemetry: {ex.Message}")
            End Try

            ' Writes the progress window startup configuration to a temp file and sets the
            ' cross-process flag that lets the progress window start. This happens only when the
            ' setting asks for a progress window.
            If l_ShowProgressWindow Then
                SerializationUtil.SerializeObjectToTempFile(New ProgressWindowStartupConfiguration(False,
                                                                                               g_Context.ExcelHwnd,
                                                                                               Localization.DebugMode,
                                                                                               True,
                                                                                               True))

                ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.ProgressDlgPassword) = True
            End If
        Catch ex As Exception
            'Failed to setup the simulation
            g_DebugLog.WriteText("Exception " & ex.Message & " Preparing to Run Simulation.")
            'in case there was a window shown during setup, we need to close it down
            Dtools.CleanupSim8()
            ' CleanupSim8 is called for any failure here, and the exception is always
            ' rethrown, so execution never reaches RunSim5 after a failed setup.
            Throw
        End Try

        'This is used for the failed iteration
        Dim l_ResultsAvailableForDisplay As Short = 0
        Dim l_SimulationWasCancelled As Short = 0

        g_DebugLog.WriteText("Calling Dtools.RunSim5")
        ' Without a progress window, Excel is made topmost for the length of RunSim5 and then set
        ' back.
        If l_ShowProgressWindow = False Then
            If g_Context.DebugLog.Enabled Then
                g_Context.DebugLog.WriteText("About to set Excel window as TopMost")
            End If
            CoreUI.WindowAPI.SetTopmost(g_Context.ExcelHwnd, True)
        End If

        ' RunSim5 blocks until the native run ends. It reports through its ByRef arguments whether
        ' results exist and whether the run was cancelled.
        l_DLLExceptionRC = Dtools.RunSim5(l_ResultsAvailableForDisplay, l_SimulationWasCancelled)
        'restore topmost Excel settings
        If l_ShowProgressWindow = False Then
            CoreUI.WindowAPI.SetTopmost(g_Context.ExcelHwnd, False)
        End If

        ' The cancel flag is stored before the return code is checked, so it is kept even when the
        ' next line throws.
        m_SimulationWasCancelled = (l_SimulationWasCancelled <> 0)
        g_DebugLog.WriteText(" - dllException = " & l_DLLExceptionRC & " - simulationWasCancelled = " & l_SimulationWasCancelled & "  ResultsAvailableForDisplay = " & l_ResultsAvailableForDisplay)

        If l_DLLExceptionRC <> 0 Then
            Throw New DtoolsException(l_DLLExceptionRC)
        End If

        'Simulation was cancelled, results location is cleared => throw exception so we don't try to show results
        If l_ResultsAvailableForDisplay = 0 Then
            Throw New OperationCanceledException
        End If

        g_Context.SimulationResults.RunComplete(l_SimulationWasCancelled <> 0)

        ' The format prints days.hours:minutes:seconds.milliseconds. For example, 1 minute 5.25
        ' seconds prints as 00.00:01:05.250.
        g_Context.DebugLog.WriteText("Simulation run-time: " & g_Context.SimulationResults.RunTime.ToString("dd\.hh\:mm\:ss\.fff"))

        CollectWhatIfAnalysisTelemetryData()
        'Record the telemetry completed event
        g_Context.Telemetry?.RecordEvent_WhatIf_Completed(m_TelemetryCustomData)

        ' A named mutex that exists for this HVars value sets m_BadResultMutex. The handle opened
        ' only to test this is closed at once. CleanupRun reads the flag to decide whether to
        ' close the results windows and clear the results.
        Dim l_BadResultMutexName As String = "Simulation results available for hVars=" & g_Context.HVars
        Dim l_BadResultHandle As Mutex = Nothing
        m_BadResultMutex = Mutex.TryOpenExisting(l_BadResultMutexName, l_BadResultHandle)
        If m_BadResultMutex Then
            l_BadResultHandle.Close()
            l_BadResultHandle = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills the count placeholders and then adds one key per distinct function, range type and
    ''' distribution found in the input formulas, followed by keys for the report settings. Each
    ''' list is de-duplicated before its keys are added, because Dictionary.Add throws on a repeated
    ''' key.
    ''' </summary>
    Private Sub CollectWhatIfAnalysisTelemetryData()
        m_TelemetryCustomData("runs") = WhatIfAnalysisSettings.NumRuns.ToString()
        m_TelemetryCustomData("recalculations") = m_ModelData.TotalRecalcs.ToString()
        m_TelemetryCustomData("inputs") = m_ModelData.TotalInputsToVary.ToString()
        m_TelemetryCustomData("outputs") = m_ModelData.TotalOutputs.ToString()

        Dim l_Distributions As New List(Of String)
        Dim l_Riskfunctions As New List(Of String)
        Dim l_RangeTypes As New List(Of String)
        Dim l_VaryDistributions As New List(Of String)

        ' Matches any word containing "Vary" in any letter case. It is applied to the function
        ' name before the leading "Risk" is removed.
        Dim l_Risk As String = "\b\w*Vary\w*\b"

        For n As Integer = 0 To Globals.g_Simulation.Results.NativeResults.Inputs.Length - 1
            Dim l_ParsedFormula As ParsedExcelFormula = Globals.g_Simulation.Results.NativeResults.Inputs(n).ParsedFormulaLocal
            ' Only inputs whose parsed formula has risk functions are scanned. For those, each
            ' distribution function is checked.
            If l_ParsedFormula.RiskFunctions.Length > 0 Then
                For i As Integer = 0 To l_ParsedFormula.RiskDistributionFunctions.Length - 1
                    Dim l_RiskFunction As ParsedExcelFormula.Function = l_ParsedFormula.RiskDistributionFunctions(i)
                    Dim l_Name = l_RiskFunction.Name
                    Dim matches As MatchCollection = Regex.Matches(l_Name, l_Risk, RegexOptions.IgnoreCase)
                    l_Name = StringUtil.RemoveLeadingString(l_Name, "Risk")
                    ' For example, RiskVary matches, so it is stored as "Vary" and later becomes
                    ' the key "riskVary". RiskNormal does not match, so it becomes
                    ' "distribution_Normal".
                    If matches IsNot Nothing AndAlso matches.Count > 0 Then
                        If l_Riskfunctions.Contains(l_Name) = False Then
                            l_Riskfunctions.Add(l_Name)
                        End If
                        ' VaryTable is counted as a risk function but adds no range type or vary
                        ' distribution.
                        If l_Name.CompareTo("VaryTable") <> 0 Then
                            ' The fourth argument is read as a RiskVaryRangeType, by name or by
                            ' number. Text that fails to parse is skipped. When fewer than four
                            ' arguments are given, the default range type from the settings is
                            ' recorded instead.
                            If l_RiskFunction.Arguments.Count() >= 4 Then
                                Dim l_RangeType As RiskVaryRangeType
                                If [Enum].TryParse(Of RiskVaryRangeType)(l_RiskFunction.Arguments(3).Text, l_RangeType) AndAlso
                                        l_RangeTypes.Contains(l_RangeType.ToString) = False Then
                                    l_RangeTypes.Add(l_RangeType.ToString)
                                End If
                            ElseIf l_RangeTypes.Contains(WhatIfAnalysisSettings.RangeType.ToString) = False Then
                                l_RangeTypes.Add(WhatIfAnalysisSettings.RangeType.ToString)
                            End If
                            ' The sixth argument, with its quotes removed, names the vary
                            ' distribution, and an empty result is skipped. When fewer than six
                            ' arguments are given, the default distribution type from the settings
                            ' is recorded instead.
                            If l_RiskFunction.Arguments.Count() >= 6 Then
                                Dim l_VaryDistribution As String = l_RiskFunction.Arguments(5).Text
                                l_VaryDistribution = StringUtil.RemoveSurroundingQuotes(l_VaryDistribution, False)
                                If l_VaryDistributions.Contains(l_VaryDistribution) = False AndAlso l_VaryDistribution.Length > 0 Then
                                    l_VaryDistributions.Add(l_VaryDistribution)
                                End If
                            ElseIf l_VaryDistributions.Contains(WhatIfAnalysisSettings.DistributionType.ToString) = False Then
                                l_VaryDistributions.Add(WhatIfAnalysisSettings.DistributionType.ToString)
                            End If
                        End If
                    Else
                        If l_Distributions.Contains(l_Name) = False Then
                            l_Distributions.Add(l_Name)
                        End If
                    End If
                Next
            End If
        Next

        ' Each found item becomes a key with an empty value. The prefix tells which list the item
        ' came from.
        l_Distributions?.ForEach(Sub(item) m_TelemetryCustomData.Add($"distribution_{item}", ""))
        l_Riskfunctions?.ForEach(Sub(item) m_TelemetryCustomData.Add($"risk{item}", ""))
        l_RangeTypes?.ForEach(Sub(item) m_TelemetryCustomData.Add($"rangetype_{item}", ""))
        l_VaryDistributions?.ForEach(Sub(item) m_TelemetryCustomData.Add($"vary_{item}", ""))

        m_TelemetryCustomData.Add("report_setting_select_outputs", If(WhatIfAnalysisSettings.ReportSettings.SelectAllOutputs = True, "all_outputs", "user_selected_outputs"))
        If WhatIfAnalysisSettings.ReportSettings.SelectOnlyTopRankingInputs Then
            m_TelemetryCustomData.Add("report_setting_select_inputs_topranking", WhatIfAnalysisSettings.ReportSettings.MaxInputsPerGraph.ToString)
        End If
        If WhatIfAnalysisSettings.ReportSettings.SelectOnlyInputsOverThreshold Then
            m_TelemetryCustomData.Add("report_setting_select_inputs_changingoutput", WhatIfAnalysisSettings.ReportSettings.InputsChangeThreshold.ToString)
        End If
        If WhatIfAnalysisSettings.ReportSettings.UsePercentChangeInGraphs Then
            m_TelemetryCustomData.Add("report_setting_outputaspercentage", "")
        End If
        m_TelemetryCustomData.Add("report_setting_destination", WhatIfAnalysisSettings.ReportSettings.ReportDestination.ToString)

        'Let's take a look at our selected reports, independent of if the user selected to show them this time
        If WhatIfAnalysisSettings.ReportSettings.SummaryReport Then
            m_TelemetryCustomData.Add("report_summary", "")
        End If
        If WhatIfAnalysisSettings.ReportSettings.OutputDetailReport Then
            m_TelemetryCustomData.Add("report_outputdetail", "")
        End If
        If WhatIfAnalysisSettings.ReportSettings.TornadoGraphReport Then
            m_TelemetryCustomData.Add("report_tornado", "")
        End If
        If WhatIfAnalysisSettings.ReportSettings.SensitivityGraphsReport Then
            m_TelemetryCustomData.Add("report_sensitivitygraphs", "")
        End If
        If WhatIfAnalysisSettings.ReportSettings.SpiderGraphReport Then
            m_TelemetryCustomData.Add("report_spidergraph", "")
        End If

        ' The multi-way report keys are added only when the model has multi-way recalcs, matching
        ' the multiway_analysis key added at start.
        If m_ModelData.TotalMultiRecalcs > 0 Then
            If WhatIfAnalysisSettings.ReportSettings.OutputDetailReport Then
                m_TelemetryCustomData.Add("report_multi_outputdetail", "")
            End If
            If WhatIfAnalysisSettings.ReportSettings.TornadoGraphReport Then
                m_TelemetryCustomData.Add("report_multi_tornado", "")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Closes the progress window first, then tells the results windows the run completed.
    ''' </summary>
    Protected Overrides Sub DisplayResultsAndReports()
        'Tell the Progress Window to 'close'
        CloseProgressWindow()

        'Update All of the simulation results windows
        UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.SimulatedCompleted)

        'Generate the reports
        'can't generate reports for a simulation which was 'cancelled'
        If g_Simulation.Results?.PartialResults = False Then
            WhatIfAnalysisReports.Generate(g_Context, m_WhatIfAnalysisSettings)
        End If

    End Sub

    ''' <summary>
    ''' Auto-varys are removed before the base handling, so a failed run leaves none behind for the
    ''' next run.
    ''' </summary>
    Protected Overrides Sub HandleRunException(ex As Exception)
        'Remove any Auto-Varys that might be in the model
        WhatIfAnalysisCommands.RemoveAutoVarys(WhatIfAnalysisCommands.AutoVaryRemoval.AfterRun)
        MyBase.HandleRunException(ex)
    End Sub

    ''' <summary>
    ''' Cleanup order is: close the progress window, remove auto-varys, clear the results only if
    ''' the bad-result mutex was seen, then restore the recalc behavior. Excel is updated only when
    ''' the recalc setting differs from the saved one.
    ''' </summary>
    Protected Overrides Sub CleanupRun()
        'Tell the Progress Window to 'close'
        CloseProgressWindow()

        'Remove any Auto-Varys that might be in the model
        WhatIfAnalysisCommands.RemoveAutoVarys(WhatIfAnalysisCommands.AutoVaryRemoval.AfterRun)

        'We only close and clear the resource as part of the cleanup if we hit our 'bad result' mutex
        If m_BadResultMutex Then
            CloseAllSimulationResultsWindows(True)
            g_Context.ChangeSimulationResults(Nothing)
        End If

        'restore old standard recalc behavior
        If m_OldStanderdRecalcBehavior <> SimulationSettings.StdRecalcBehavior Then
            SimulationSettings.StdRecalcBehavior = m_OldStanderdRecalcBehavior
            g_ExcelInterface.Update(False, True, False)
        End If

    End Sub

    Protected Overrides Sub CleanupRun2()

    End Sub

    Protected Overrides ReadOnly Property DontReprotectSheetsOnCleanup As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Raises the cross-process stop flag and then waits on a second flag for the native side to
    ''' report that the progress window closed. The 5 and False are passed straight to
    ''' WaitForBooleanFlag.
    ''' </summary>
    Private Sub CloseProgressWindow()
        'set the boolean flag to instruct the progress window to close
        ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.StopCallingRunSim5) = True

        'wait until the dll says the progress window has closed
        ChannelUtil.WaitForBooleanFlag(CrossProcessChannels.ProcessTerminatedIterationResults, 5, False)
    End Sub

    ''' <summary>
    ''' Any pause flag is handled and the live update is skipped for this call. If there is no pause
    ''' and the native period is 0, the period becomes dynamic and is recomputed on each call until
    ''' UpdateDynamicLiveUpdatePeriod returns False. After that it stays fixed, because the native
    ''' period is then nonzero.
    ''' </summary>
    Public Overrides Sub UpdateLiveWindows()
        'Pause/Resume any simulation
        Dim l_PauseState As PauseState = CType(RSK5_GetRealTimeResultsPause(g_Context.HVars), PauseState)

        If Not l_PauseState = PauseState.None Then
            RunningSimulationUpdate_HandlePause(l_PauseState)
            Exit Sub
        ElseIf RSK5_GetRealTimeResultsPeriod(g_Context.HVars) = 0 Then
            m_UpdatePeriodIsDynamic = True
        End If

        If m_UpdatePeriodIsDynamic Then
            m_UpdatePeriodIsDynamic = UpdateDynamicLiveUpdatePeriod()
        End If

        'Update All of the simulation results windows
        UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.LiveUpdateRequest)
    End Sub

    Protected Overrides ReadOnly Property GenericFailureMessage As String
        Get
            Return g_Context.ResourceString(LocalizedStringCategory.General, "WhatIfAnalysisRunner_Message_WhatIfAnalysisFailed")
        End Get
    End Property

    ''' <summary>
    ''' The minimize and unminimize flags are exclusive here, and minimize wins if both are set. A
    ''' standard pause is handled after either of them.
    ''' </summary>
    Private Sub RunningSimulationUpdate_HandlePause(ByVal p_PauseState As PauseState)
        If p_PauseState.HasFlag(PauseState.MinimizeExcel) Then
            MinimizeExcelWindows(True)
        ElseIf p_PauseState.HasFlag(PauseState.UnminimizeExcel) Then
            UnminimizeExcelWindows(True)
        End If

        If p_PauseState.HasFlag(PauseState.StandardPause) Then
            RunningSimulationUpdate_PauseSimulation()
        End If

    End Sub

    ''' <summary>
    ''' Enables the app, screen updating and cell callouts, and refreshes the results windows so the
    ''' user can inspect them while paused. The loop blocks until the native pause state loses its
    ''' StandardPause flag. Screen updating is restored to its saved value, but callout updating is
    ''' always set to False afterwards.
    ''' </summary>
    Private Sub RunningSimulationUpdate_PauseSimulation()
        g_Context.AppEnabledState = AppEnabledState.FullyEnabled
        Dim l_CurrentScreenUpdateState As Boolean = g_ExcelApplication.ScreenUpdating
        g_ExcelApplication.ScreenUpdating = True
        g_Context.CellCalloutUpdatingEnabled = True
        'Update all of the results windows
        UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.LiveUpdateRequest)
        g_SRAMain?.UpdateWindowsDuringSimulation()

        Do
            'keep pausing until told to stop
            Dim l_PauseState As PauseState = CType(RSK5_GetRealTimeResultsPause(g_Context.HVars), PauseState)
            If Not l_PauseState.HasFlag(PauseState.StandardPause) Then
                Exit Do
            End If

            'Changed the pause status while we are still in pause mode
            If l_PauseState.HasFlag(PauseState.MinimizeExcel) Then
                MinimizeExcelWindows(True)
                RSK5_SetRealTimeResultsPause(g_Context.HVars, CType(PauseState.StandardPause, Integer))
            ElseIf l_PauseState.HasFlag(PauseState.UnminimizeExcel) Then
                UnminimizeExcelWindows(True)
                RSK5_SetRealTimeResultsPause(g_Context.HVars, CType(PauseState.StandardPause, Integer))
            End If

            'Let DoEvents() run to start interrupting the pause status
            Application.DoEvents()
            'Run again
        Loop

        g_ExcelApplication.ScreenUpdating = l_CurrentScreenUpdateState
        g_Context.AppEnabledState = AppEnabledState.HostAppDisabledChildWindowsEnabled

        g_Context.CellCalloutUpdatingEnabled = False
    End Sub

    ''' <summary>
    ''' Returns True while the period must still be recomputed and False once it is settled. The
    ''' Finally block writes the period to the native side on every path, including early returns
    ''' and exceptions, so at least the default of 500 is always set.
    ''' </summary>
    Private Function UpdateDynamicLiveUpdatePeriod() As Boolean
        Dim l_LiveUpdatePeriodMS As Integer

        Try
            l_LiveUpdatePeriodMS = 500

            'There are not enough completed iterations to determine the iteration time
            If g_Simulation.Results.NumCompletedIterations(0) < 10 Then
                Return True
            End If

            'Make sure that this is a reasonable number
            Dim l_IterationTime As Double = RSK5_GetIterationTime(g_Context.HVars, 1, 0)
            If l_IterationTime <= 0.0 Then
                Return True
            End If

            ' Example: an iteration time of 0.002 gives 2 here. With 1000 iterations, the maximum
            ' is 2 * 1000 / 4 = 500. The period of 1000 is lowered to 500, stays above 2 and above
            ' 100, so 500 is written and the method returns False.
            Dim l_IterationTimeInSeconds As Double = l_IterationTime * 1000
            '' Ideally we would like 4 updates over the course (avg) simulation
            Dim l_MaxUpdatePeriod As Double = (l_IterationTimeInSeconds * g_Simulation.Results.NumIterations) / 4
            l_LiveUpdatePeriodMS = 1000

            'if the update period is larger than the maximum update period then lower it to that value
            If l_LiveUpdatePeriodMS > l_MaxUpdatePeriod Then
                ' The Double is converted to the Integer period on assignment.
                l_LiveUpdatePeriodMS = l_MaxUpdatePeriod
            End If

            'if the update period is smaller than the iteration time then raise it to that value
            If l_LiveUpdatePeriodMS < l_IterationTimeInSeconds Then
                l_LiveUpdatePeriodMS = l_IterationTimeInSeconds
            End If

            'Raise the update period to at least 100ms even if the calculation time is less than that
            If l_LiveUpdatePeriodMS < 100 Then
                l_LiveUpdatePeriodMS = 100
            End If

            'The AutoUpdate period is dynamic
            Return False

        Finally
            RSK5_SetRealTimeResultsPeriod(g_Context.HVars, l_LiveUpdatePeriodMS)
        End Try

    End Function

    ''' <summary>
    ''' Kept from the constructor and passed to the report generator after the run.
    ''' </summary>
    Private m_WhatIfAnalysisSettings As Main.WhatIfAnalysisSettings
    Private m_UpdatePeriodIsDynamic As Boolean = False
    Private m_SimulationNames As String()
    Private m_AfterSimulationPrivateCallback As String
    ''' <summary>
    ''' Holds the recalc behavior from before the constructor forced AlwaysCalculate. CleanupRun
    ''' restores it.
    ''' </summary>
    Private m_OldStanderdRecalcBehavior As StandardRecalcBehavior
    Private m_SimulationWasCancelled As Boolean
    Private m_BadResultMutex As Boolean

    ''' <summary>
    ''' Filled at the start of PerformRun. Its counts drive the zero-input check, the recalc count
    ''' passed to SetupSim8 and the telemetry counts.
    ''' </summary>
    Private m_ModelData As WhatIfAnalysisModelData = Nothing

    ''' <summary>
    ''' Created in PerformRun just before the started event. CollectWhatIfAnalysisTelemetryData
    ''' updates and extends the same instance for the completed event.
    ''' </summary>
    Private m_TelemetryCustomData As Dictionary(Of String, String) = Nothing

End Class
