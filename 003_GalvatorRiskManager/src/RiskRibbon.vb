' Drives the add-in's ribbon: for each control it decides whether the control is enabled, toggled
' on and visible, and which menu to build when a dynamic menu opens. GetState rebuilds the whole
' state on every call from global objects: the interface mode, the current simulation results, the
' simulation settings and the feature licenses. It first folds these into a few boolean gates,
' then gives each control id a combination of a mode gate and a license flag. GetDynamicMenu maps
' menu ids to menu builders. NotificationBadgeVisible reads back from the ribbon the visibility
' that GetState last gave the notifications menu.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.SRA

''' <summary>
''' The two overrides supply per-control state and dynamic menus to the RibbonController base. Every
''' answer is computed from global objects, so the class keeps no fields of its own.
''' </summary>
Friend Class RiskRibbon
    Inherits RibbonController

    ''' <summary>
    ''' Needs g_Context initialised with its add-in workbook loaded, because the base constructor
    ''' receives that workbook's folder path along with the two fixed names and the True flag.
    ''' </summary>
    Public Sub New()

        MyBase.New(g_Context, g_Context.AddinWorkbook.Path, "RiskRibbon", "RiskInitializeRibbonController", True)

    End Sub

    ''' <summary>
    ''' Builds a new RibbonState on every call instead of updating a cached one, so each control
    ''' reflects the modes, results, settings and licenses at that moment. Flags are computed first,
    ''' and each control below is then a combination of a mode gate and a license check.
    ''' </summary>
    Protected Overrides Function GetState() As RibbonState
        Dim naState As RibbonState = New RibbonState
        Dim loSimSettings As SimulationSettings = g_Application.Simulation.Settings
        ' This single interface mode read feeds the four mode flags below, which are mutually
        ' exclusive. CollapsedSimulation and Simulating only open a few specific controls.
        Dim loInterfaceMode As InterfaceMode = g_ExcelInterface.UIMode

        'Flags set in this routine that should simplify readability and logic.
        Dim hasSimulationResults As Boolean = g_Simulation.Results IsNot Nothing AndAlso (Not g_Simulation.Results.IsWhatIfAnalysis OrElse DebuggingCommands.EnableSimulationResultsMenuForWhatIfAnalysis)
        ' hasSimulationResults, just above, counts what-if results only when the debugging flag is
        ' on. For a what-if run, the result-exploring commands therefore stay disabled, while this
        ' flag turns on the what-if results entries.
        Dim isWhatIfAnalysis As Boolean = g_Simulation.Results IsNot Nothing AndAlso g_Simulation.Results.IsWhatIfAnalysis
        ' Multi-way recalculation data needs what-if results. The null check on WhatIfAnalysis
        ' keeps a what-if result that lacks that object from throwing.
        Dim hasMultiResults As Boolean = isWhatIfAnalysis AndAlso g_Simulation.Results.WhatIfAnalysis IsNot Nothing AndAlso g_Simulation.Results.WhatIfAnalysis.HasMultiWayRecalcs
        Dim isIdleMode As Boolean = loInterfaceMode = InterfaceMode.StandardOperation
        Dim isPausedMode As Boolean = loInterfaceMode = InterfaceMode.Paused
        Dim isCollapsedSimMode As Boolean = loInterfaceMode = InterfaceMode.CollapsedSimulation
        Dim isSimulatingMode As Boolean = (loInterfaceMode = InterfaceMode.Simulating)
        'Logic around the iterations stepping process
        Dim hasIterationStepSelection As Boolean = g_Context.SimulationResults IsNot Nothing AndAlso g_Context.SimulationResults.IterationStepSelection IsNot Nothing
        ' Not binds tighter than And, and And tighter than Or, so this reads isIdleMode Or
        ' (isPausedMode And Not hasIterationStepSelection). Idle mode enables regardless of any
        ' step selection, while paused mode with a step selection gives False.
        Dim enabledInIdlePaused As Boolean = isIdleMode Or isPausedMode And Not hasIterationStepSelection
        ' Gate for commands that read results: it needs idle or paused mode plus results that are
        ' not what-if results, unless the debugging flag is on. Here the parentheses make the mode
        ' test group first, unlike the line above.
        Dim enabledIdlePausedWithROV As Boolean = (isIdleMode Or isPausedMode) And hasSimulationResults
        ' Despite the name, only idle mode qualifies, so paused mode with what-if results leaves
        ' the what-if results menu disabled.
        Dim enabledInIdlePausedWhatIf As Boolean = isIdleMode And isWhatIfAnalysis
        ' Same idle-only rule, further narrowed to what-if results that carry multi-way recalcs.
        Dim enabledInIdlePausedWhatIfDoe As Boolean = isIdleMode And hasMultiResults


        ' Feature packs
        Dim isFeaturePackBAvailable As Boolean = (g_Context.License.Edition >= ProductEdition.ModelStudio)

        ' Time series needs both the edition check and its own pack feature, so an edition that
        ' shows the time series menu can still leave it disabled.
        Dim isTimeSeriesLicensed As Boolean = isFeaturePackBAvailable AndAlso g_Context.PackFeatureIsLicensed(PackFeature.TimeSeries)
        Dim isGoalSeekLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.GoalSeek)
        Dim isStressAnalysisLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.StressAnalysis)
        Dim isAdvancedSensitivityAnalysisLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.AdvancedSensitivityAnalysis)
        ' Or evaluates all three operands, which are already computed above. The result only gates
        ' the separator before the advanced analysis commands.
        Dim isAdvancedAnalysisToolsLicensed As Boolean = isGoalSeekLicensed Or isStressAnalysisLicensed Or isAdvancedSensitivityAnalysisLicensed
        Dim isDistributionArtistLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.DistributionArtist)
        Dim isSensitivityAnalysisLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.SensitivityAnalysis)
        Dim isUtilitiesLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.Utilities)
        Dim isOutputGraphKeyResultsLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.OutputGraphKeyResults)
        Dim isCustomOutputGraphLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.CustomOutputGraph)
        Dim isOutputGraphLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.OutputGraph)
        Dim isOutputGraphAdvancedLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.OutputGraphScenario)
        Dim isOutputGraphForecastingLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.OutputGraphForecasting)
        Dim isCopulaEnabled As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.BivariateCopulas)
        ' This pack feature is refused for the Standard edition even when it is licensed.
        Dim isListOfInputAtRiskFunctionsLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.ListOfInputAtRiskFunctions) AndAlso Not (g_Context.License.Edition = ProductEdition.Standard)
        Dim isReportsLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.Reports)
        Dim isSummaryStatisticsTornadoEnabled As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.RegMatchCorrTornado)
        Dim isContributionsToVarianceTornadoEnabled As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.ContributionToVarianceTornado)
        Dim isSRALicensed As Boolean = g_Context.IsVisibleSRA AndAlso g_Context.PackFeatureIsLicensed(PackFeature.SRA) ' Check license and check that #sra on for c# settings
        Dim isWhatIfAnalysisLicensed As Boolean = g_Context.PackFeatureIsLicensed(PackFeature.WhatIfAnalysis)

        ' Each Add takes a control id, an enabled condition, a toggled condition for toggle-style
        ' commands and a visibility condition, plus optional display text for combo boxes.
        With naState
            Dim hasActiveNotifications As Boolean = g_ExcelInterface.Notifications.HasActiveNotifications
            ' Exactly one of these two menus is visible at a time, and both are always enabled.
            ' GetDynamicMenu builds the same menu for either id, so the two differ only in which
            ' ribbon control is shown.
            .Add("RiskMenu_AtRisk", True, False, Not hasActiveNotifications)
            .Add("RiskMenu_AtRisk_Notifications", True, False, hasActiveNotifications)
            .Add("RiskMenu_WhatIfAnalysis", enabledInIdlePaused, False, isWhatIfAnalysisLicensed)
            .Add("RiskMenu_WhatIfAnalysis_Results", enabledInIdlePausedWhatIf, False, isWhatIfAnalysisLicensed)
            .Add("RiskCommand_WhatIfAnalysis_DataMulti", enabledInIdlePausedWhatIfDoe, False, isWhatIfAnalysisLicensed)
            .Add("RiskMenu_FitDistributions", enabledInIdlePaused, False, True)
            ' Visible from the edition alone, but enabled only when the idle or paused gate holds
            ' and time series is licensed.
            .Add("RiskMenu_TimeSeries", enabledInIdlePaused AndAlso isTimeSeriesLicensed, False, isFeaturePackBAvailable)
            .Add("RiskMenu_InsertFunction", enabledInIdlePaused, False, True)
            .Add("RiskMenu_InsertFunction_TimeSeries", enabledInIdlePaused, False, isFeaturePackBAvailable)
            .Add("RiskMenu_InsertFunction_WhatIfAnalysis", enabledInIdlePaused, False, isWhatIfAnalysisLicensed)
            .Add("RiskSplitButton_Distributions", enabledInIdlePaused, False, True)
            .Add("RiskSplitButton_Output", enabledInIdlePaused, False, True)
            .Add("RiskSplitButton_Correlation", enabledInIdlePaused, False, True)
            .Add("RiskSplitButton_Model", enabledInIdlePaused, False, True)
            .Add("RiskCommand_DistributionArtist", enabledInIdlePaused AndAlso isDistributionArtistLicensed, False, True)
            ' Enabled in every mode, including while simulating. Its toggled state is on only when
            ' the settings say all correlations are disabled.
            .Add("RiskCommand_DisableAllCorrelations", True, g_Context.SimulationSettings.CorrelationEnabledState = Main.CorrelationEnabledState.AllCorrelationsDisabled, True)
            .Add("RiskCommand_DefineTimeSeriesCorrelation", enabledInIdlePaused AndAlso isTimeSeriesLicensed, False, True)
            ' AUTO_NUM_ITERATIONS is the sentinel for an unbounded run. For it the combo shows the
            ' common Infinite string; otherwise it shows the count itself, e.g. 5000 becomes
            ' "5000".
            Dim infinteSim As Boolean = loSimSettings.NumIterations = SimulationSettings.AUTO_NUM_ITERATIONS
            Dim numIterationText As String = If(infinteSim, g_Context.CommonString(DT.Core.CommonString.Infinite), CStr(loSimSettings.NumIterations))
            Dim numSimulationsText As String = CStr(loSimSettings.NumSimulations)
            Dim multicpuMode As MultipleCPUMode = loSimSettings.MultipleCPUMode
            Dim automaticResultsDisplay As AutomaticResultsDisplay = loSimSettings.AutomaticResultsDisplay
            .Add("RiskCommand_SimulationSettingsDialog", enabledInIdlePaused, False, True)
            .Add("RiskComboBox_Iterations", enabledInIdlePaused, False, True, numIterationText)
            ' Disabled whenever iterations are unbounded, even with the sensitivity analysis
            ' license, though it still displays the stored simulation count.
            .Add("RiskComboBox_Simulations", enabledInIdlePaused AndAlso isSensitivityAnalysisLicensed AndAlso Not infinteSim, False, True, numSimulationsText)
            .Add("RiskCommand_StandardRecalc", enabledInIdlePaused, loSimSettings.StdRecalcBehavior = StandardRecalcBehavior.RandomValues, True)
            ' Three ids share one slot: only the entry matching the current multiple CPU mode is
            ' visible. GetDynamicMenu returns the same MultipleCPU menu for each, so the ribbon
            ' shows the current choice.
            .Add("RiskMenu_MultipleCPU_Automatic", enabledInIdlePaused, False, multicpuMode = MultipleCPUMode.Automatic)
            .Add("RiskMenu_MultipleCPU_Enabled", enabledInIdlePaused, False, multicpuMode = MultipleCPUMode.[Enabled])
            .Add("RiskMenu_MultipleCPU_Disabled", enabledInIdlePaused, False, multicpuMode = MultipleCPUMode.[Disabled])
            ' Same pattern for the automatic results display: the visible entry names the current
            ' setting, and all four ids open one menu.
            .Add("RiskMenu_AutomaticResultsView_AutomaticallyShowOutputGraph", enabledInIdlePaused, False, automaticResultsDisplay = AutomaticResultsDisplay.OutputGraph)
            .Add("RiskMenu_AutomaticResultsView_AutomaticallyShowSummary", enabledInIdlePaused, False, automaticResultsDisplay = AutomaticResultsDisplay.SummaryWindow)
            .Add("RiskMenu_AutomaticResultsView_DemoMode", enabledInIdlePaused, False, automaticResultsDisplay = AutomaticResultsDisplay.DemoMode)
            .Add("RiskMenu_AutomaticResultsView_None", enabledInIdlePaused, False, automaticResultsDisplay = AutomaticResultsDisplay.None)
            ' The only simulation command that is also enabled in collapsed simulation mode.
            .Add("RiskCommand_StartSimulation", enabledInIdlePaused Or isCollapsedSimMode, False, True)
            ' The separator is enabled if any one of the three advanced tools is licensed,
            ' matching the three commands that follow.
            .Add("RiskMenuSeparator_Simulate_AdvancedAnalyses", enabledInIdlePaused AndAlso isAdvancedAnalysisToolsLicensed, False, True)
            .Add("RiskCommand_GoalSeekAnalysis", enabledInIdlePaused AndAlso isGoalSeekLicensed, False, True)
            .Add("RiskCommand_StressAnalysis", enabledInIdlePaused AndAlso isStressAnalysisLicensed, False, True)
            .Add("RiskCommand_AdvancedSensitivityAnalysis", enabledInIdlePaused AndAlso isAdvancedSensitivityAnalysisLicensed, False, True)
            .Add("RiskCommand_DefineCopula", enabledInIdlePaused AndAlso isCopulaEnabled, False, True)
            .Add("RiskCommand_FitCopula", enabledInIdlePaused AndAlso isCopulaEnabled, False, True)


            ' Enabled if in the simulator (idle mode) with simulation results,
            ' or if collapsible or normal results browser
            Dim hasActiveFilters As Boolean = g_Simulation.Results IsNot Nothing AndAlso g_Simulation.Results.HasActiveFilter

            .Add("RiskMenu_Explore", enabledIdlePausedWithROV, False, True)
            ' Toggled on exactly while the interface is paused.
            .Add("RiskCommand_BrowseSimulationResults", enabledIdlePausedWithROV, isPausedMode, True)
            .Add("RiskCommand_ShowSimulationSummaryWindow", enabledIdlePausedWithROV, False, True)
            .Add("RiskCommand_DefineFilters", enabledIdlePausedWithROV, hasActiveFilters, True)
            .Add("RiskCommand_ScatterGraph", enabledIdlePausedWithROV AndAlso isOutputGraphLicensed, False, True)
            .Add("RiskCommand_ChangeInOutputStatisticSpiderGraph", enabledIdlePausedWithROV AndAlso isOutputGraphAdvancedLicensed, False, True)
            ' The three scenario graph variants share one condition, so they are enabled or
            ' disabled together.
            .Add("RiskCommand_ScenarioGraph.1", enabledIdlePausedWithROV AndAlso isOutputGraphForecastingLicensed, False, True)
            .Add("RiskCommand_ScenarioGraph.2", enabledIdlePausedWithROV AndAlso isOutputGraphForecastingLicensed, False, True)
            .Add("RiskCommand_ScenarioGraph.3", enabledIdlePausedWithROV AndAlso isOutputGraphForecastingLicensed, False, True)

            .Add("RiskMenu_SummaryGraphs", enabledIdlePausedWithROV, False, True)
            .Add("RiskCommand_SummaryBoxPlot", enabledIdlePausedWithROV AndAlso isOutputGraphKeyResultsLicensed, False, True)
            .Add("RiskCommand_SummaryLetterValue", enabledIdlePausedWithROV AndAlso isCustomOutputGraphLicensed, False, True)
            .Add("RiskCommand_SummaryTrendGraph", enabledIdlePausedWithROV, False, True)

            .Add("RiskCommand_RegressionMappedValuesTornadoGraph", enabledIdlePausedWithROV AndAlso isSummaryStatisticsTornadoEnabled, False, True)
            .Add("RiskCommand_ContributionToVarianceTornado", enabledIdlePausedWithROV AndAlso isContributionsToVarianceTornadoEnabled, False, True)

            ' The Reports menu itself needs only idle or paused mode, but each report except
            ' Multiple also needs results. Multiple is always enabled, so the menu can open with
            ' most items disabled.
            .Add("RiskMenu_Reports", isIdleMode Or isPausedMode, False, True)
            .Add("RiskCommand_Reports_OutputReport", enabledIdlePausedWithROV, False, True)
            .Add("RiskCommand_Reports_InputReport", enabledIdlePausedWithROV, False, True)
            .Add("RiskCommand_Reports_SimulationSummary", enabledIdlePausedWithROV, False, True)
            .Add("RiskCommand_Reports_DetailedStatistics", enabledIdlePausedWithROV, False, True)
            .Add("RiskCommand_Reports_Sensitivities", enabledIdlePausedWithROV, False, True)
            .Add("RiskCommand_Reports_Scenarios", enabledIdlePausedWithROV, False, True)
            .Add("RiskCommand_Reports_SimulationData", enabledIdlePausedWithROV, False, True)
            ' Template sheets also need the Reports license; the other reports here have no
            ' license check beyond the results gate.
            .Add("RiskCommand_Reports_TemplateSheets", enabledIdlePausedWithROV AndAlso isReportsLicensed, False, True)
            .Add("RiskCommand_Reports_Multiple", True, False, True)

            .Add("RiskMenu_BIExport", enabledIdlePausedWithROV, False, True)

            ' Enabled only with the licensed feature under the idle or paused gate, but visible
            ' for two further editions as well. Those editions therefore see it disabled unless it
            ' is licensed.
            .Add("RiskMenu_RISKOptimizer", enabledInIdlePaused AndAlso isListOfInputAtRiskFunctionsLicensed, False, isListOfInputAtRiskFunctionsLicensed OrElse (g_Context.License.Edition = ProductEdition.ModelIntegrator OrElse g_Context.License.Edition = ProductEdition.DecisionToolsSuite))
            ' And does not short-circuit, so HasValidResultsToReport runs on every state refresh,
            ' whatever the mode.
            .Add("RiskMenu_RiskOpt.Reports", (isIdleMode Or isPausedMode) And OptUtilsGeneral.HasValidResultsToReport(g_Context), False, True)
            ' Visibility is decided by the optimizer object rather than by a license flag.
            .Add("RiskCommand_RiskOpt_EfficientFrontierSolutions", enabledInIdlePaused, False, g_RISKOptimizer.EfficientFrontierSolutionsDialogCanBeShown(False))
            ' As above, And means ResetCommandShouldBeShown is called on every refresh, not only
            ' in idle or paused mode.
            .Add("RiskCommand_RiskOpt.ResetWorkbook", (isIdleMode Or isPausedMode) And g_RISKOptimizer.ResetCommandShouldBeShown(), False, True)
            ' The only control that is enabled and shown solely while simulating.
            .Add("RiskCommand_SwapInFunctions", isSimulatingMode, False, isSimulatingMode)

            .Add("RiskMenu_Predict", enabledInIdlePaused, False, True)
            .Add("RiskCommand_Predict_ImportCRA", enabledInIdlePaused, False, True)
            .Add("RiskCommand_Predict_UploadResults", enabledIdlePausedWithROV, False, True)

            ' SRA items are visible whenever the SRA switch is on, but enabled only when the
            ' license is also present.
            .Add("RiskMenu_SRA", enabledInIdlePaused AndAlso isSRALicensed, False, g_Context.IsVisibleSRA)
            .Add("RiskCommand_SRA_Settings", enabledInIdlePaused AndAlso isSRALicensed, False, g_Context.IsVisibleSRA)

            ' Checking for an active workbook first keeps the ActiveWorkbook access below from
            ' running without one. When this test fails, none of the schedule commands are added
            ' to the state.
            If enabledInIdlePaused AndAlso isSRALicensed AndAlso XLApplication.HasActiveWorkbook(g_ExcelApplication) Then
                ' Most schedule commands need the active workbook to be an SRA workbook.
                Dim enabledSRASchedule As Boolean = SRAMain.IsSRAWorkbook(g_Context.ExcelApplication.ActiveWorkbook)

                .Add("RiskCommand_SRA_ReimportScheduleFile", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_ReimportScheduleSilently", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_ClearSchedule", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_ModifyModelDefinition", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_CopyTasks", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_CopySpecial", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_PasteTasks", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_ClearModel", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_ColumnsSettings", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_ScheduleAudit", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_AuditSettings", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_StandardGantt", enabledSRASchedule, False, True)
                ' The probabilistic Gantt items ignore the workbook test and follow probabilistic
                ' data availability instead. They are still only added inside this block.
                .Add("RiskCommand_SRA_ProbabilisticGantt", g_SRAMain.IsProbabilisticDataAvailable(), False, True)
                .Add("RiskCommand_SRA_GanttChartPreferences", enabledSRASchedule, False, True)
                .Add("RiskCommand_SRA_Reports_ProbabilisticGantt", g_SRAMain.IsProbabilisticDataAvailable(), False, True)
            End If

            ' The Data split button needs the Utilities license, while the Utilities menu below
            ' does not.
            .Add("RiskSplitButton_Data", enabledInIdlePaused AndAlso isUtilitiesLicensed, False, True)
            .Add("RiskMenu_Utilities", enabledInIdlePaused, False, True)
            .Add("RiskMenu_Preferences", enabledInIdlePaused, False, True)
            .Add("RiskMenu_Examples", enabledInIdlePaused, False, True)

            ' Toggled on when cell formatting is enabled in the preferences.
            .Add("RiskCommand_ColorCellsToggle", enabledInIdlePaused, g_Context.Preferences.CellFormatting.Enabled, True)
            ' The group's visibility mirrors the news button, which is then added as a whole
            ' object through a separate Add overload.
            .Add("CydavioGroup", True, False, NewsButton.Visible)
            .Add(NewsButton)
        End With
        Return naState
    End Function

    ''' <summary>
    ''' Maps a dynamic menu id to a freshly built menu and returns Nothing for ids not listed.
    ''' Several ids map to one builder because GetState shows them as alternatives in a single slot.
    ''' </summary>
    Protected Overrides Function GetDynamicMenu(p_MenuName As String) As GeneralizedMenu
        Select Case (p_MenuName)
            Case "RiskMenu_AtRisk", "RiskMenu_AtRisk_Notifications"
                Return RiskMenu.ConstructMenu(g_Context)
            Case "RiskMenu_Resources"
                Return RiskResourcesMenu.ConstructMenu(g_Context)
            Case "RiskMenu_FitDistributions"
                Return FittingMenu.ConstructMenu
            Case "RiskMenu_Examples"
                Return ExamplesMenu.ConstructMenu
            Case "RiskMenu_AutomaticResultsView_AutomaticallyShowOutputGraph", "RiskMenu_AutomaticResultsView_AutomaticallyShowSummary", "RiskMenu_AutomaticResultsView_DemoMode", "RiskMenu_AutomaticResultsView_None"
                Return AutomaticResultsMenu.ConstructMenu()
            Case "RiskMenu_MultipleCPU_Automatic", "RiskMenu_MultipleCPU_Enabled", "RiskMenu_MultipleCPU_Disabled"
                Return MultipleCPUMenu.ConstructMenu
            ' Each insert-function submenu uses the same builder with a different function
            ' category, so adding a category means adding one case here.
            Case "RiskMenu_InsertFunction_Special"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.DistributionsSpecial)
            Case "RiskMenu_InsertFunction_Favorites"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.DistributionsFavorites)
            Case "RiskMenu_InsertFunction_Predefined"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.DistributionsPredefined)
            Case "RiskMenu_InsertFunction_RecentlyUsed"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.DistributionsRecent)
            Case "RiskMenu_InsertFunction_Theoretical"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.StatisticsTheoretical)
            Case "RiskMenu_InsertFunction_SimulationResult"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.StatisticsSimResult)
            Case "RiskMenu_InsertFunction_SixSigma"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.StatisticsSixSigma)
            Case "RiskMenu_InsertFunction_Output"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.OutputFunctions)
            Case "RiskMenu_InsertFunction_Fitting"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.FittingFunctions)
            Case "RiskMenu_InsertFunction_TimeSeries"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.TimeSeriesAll)
            Case "RiskMenu_InsertFunction_WhatIfAnalysis"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.WhatIfAnalysisFunctions)
            Case "RiskMenu_InsertFunction_Property"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.PropertyFunctions)
            Case "RiskMenu_InsertFunction_Miscellaneous"
                Return InsertFunctionMenu.ConstructMenu(RiskFunctions.Category.MiscellaneousFunctions)
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the visibility the ribbon last returned for the notifications menu, which GetState
    ''' sets from HasActiveNotifications. It therefore follows the last state the ribbon received
    ''' rather than re-querying notifications.
    ''' </summary>
    Public ReadOnly Property NotificationBadgeVisible As Boolean
        Get
            Return g_ExcelInterface.Ribbon.ControlLastVisibleStateReturned("RiskMenu_AtRisk_Notifications")
        End Get
    End Property

End Class
