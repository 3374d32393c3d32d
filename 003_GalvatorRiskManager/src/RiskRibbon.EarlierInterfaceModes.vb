' Supplies the add-in's ribbon with its current state and its dynamic menus. GetState reads the
' simulation settings, the interface mode, the current results and the notifications, and derives
' a few enable flags from them. It then registers each ribbon control by id in a RibbonState with
' flags and, for the two combo boxes, display text. GetDynamicMenu maps a menu id to the builder
' for that menu, and NotificationBadgeVisible asks the ribbon about the notifications entry.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

Friend Class RiskRibbon
    Inherits RibbonController

    Public Sub New()
        MyBase.New(g_Context, g_Context.AddinWorkbook.Path, "RiskRibbon", "RiskInitializeRibbonController", "RiskRibbonEvent_CommandClick", True)
    End Sub

    Protected Overrides Function GetState() As RibbonState
        Dim state As RibbonState = New RibbonState

        Dim simset As SimulationSettings = g_Application.Simulation.Settings
        Dim interfaceMode As InterfaceMode = g_ExcelInterface.UIMode

        'Determine enables
        Dim resultsAvailable As Boolean = g_Simulation.Results IsNot Nothing
        ' These compare one mode value, so at most one of the four flags is True.
        Dim currentModeEditable As Boolean = interfaceMode = InterfaceMode.RiskWorksheetDesign
        Dim currentModeSimulation As Boolean = interfaceMode = InterfaceMode.RiskWorksheetSimulation
        Dim currentModeOptimizing As Boolean = interfaceMode = InterfaceMode.RiskWorksheetOptimization
        Dim demoMode As Boolean = interfaceMode = InterfaceMode.RiskWorksheetDemo
        ' AndAlso keeps the step-selection read from running when there are no results.
        Dim inStep As Boolean = g_Context.SimulationResults IsNot Nothing AndAlso g_Context.SimulationResults.IterationStepSelection IsNot Nothing
        ' And binds tighter than Or, so this is Editable Or (Simulation And Not inStep): in design
        ' mode with a step selected it stays True, while in simulation mode the same selection
        ' makes it False; any other mode gives False.
        Dim dataAtRisk As Boolean = currentModeEditable Or currentModeSimulation And Not inStep
        ' Unlike dataAtRisk, the parentheses apply the results check to both modes, and inStep
        ' plays no part.
        Dim dataResults As Boolean = (currentModeEditable Or currentModeSimulation) And resultsAvailable
        Dim notificationsExist As Boolean = g_ExcelInterface.Notifications.HasActiveNotifications

        ' Both at-risk entries get the same menu from GetDynamicMenu; exactly one of them receives
        ' True in its last flag, depending on whether notifications exist.
        state.Add("RiskMenu_AtRisk", True, False, Not notificationsExist)

        state.Add("RiskMenu_AtRisk_Notifications", True, False, notificationsExist)

        state.Add("RiskSplitButton_Distributions", dataAtRisk, False, True)
        state.Add("RiskSplitButton_Output", dataAtRisk, False, True)

        'Need to add it with the menu
        state.Add("RiskMenu_FitDistributions", dataAtRisk, False, True)

        ' Time series keeps dataAtRisk as its first flag and puts the edition check in the last
        ' flag, whereas the time-series correlation command below folds the edition into its first
        ' flag.
        state.Add("RiskMenu_TimeSeries", dataAtRisk, False, g_Context.License.Edition = ProductEdition.Professional)

        ' This entry passes only three arguments; its second is True exactly when all correlations
        ' are disabled.
        state.Add("RiskCommand_DisableAllCorrelations", True, g_Context.SimulationSettings.CorrelationEnabledState = CorrelationEnabledState.AllCorrelationsDisabled)

        state.Add("RiskMenu_InsertFunction", dataAtRisk, False, True)
        state.Add("RiskSplitButton_Correlation", dataAtRisk, False, True)
        state.Add("RiskCommand_DefineTimeSeriesCorrelation", dataAtRisk AndAlso (g_Context.License.Edition = ProductEdition.Professional), False, True)
        state.Add("RiskSplitButton_Model", dataAtRisk, False, True)

        Dim iterations As String
        ' A count of -1 is shown as the context's infinite text, while for example 1000 is shown
        ' as "1000"; in the infinite case the simulations combo also gets False in its first flag.
        Dim iMaxIterValue As Boolean = simset.NumIterations = -1
        If iMaxIterValue Then
            iterations = g_Context.CommonString(CommonString.Infinite)
        Else
            iterations = CStr(simset.NumIterations)
        End If
        Dim sims As String = CStr(simset.NumSimulations)
        Dim mcpum As MultipleCPUMode = simset.MultipleCPUMode
        Dim ardis As AutomaticResultsDisplay = simset.AutomaticResultsDisplay

        state.Add("RiskCommand_SimulationSettingsDialog", dataAtRisk, False, True)
        state.Add("RiskComboBox_Iterations", dataAtRisk, False, True, iterations)
        state.Add("RiskComboBox_Simulations", dataAtRisk And Not iMaxIterValue, False, True, sims)
        state.Add("RiskCommand_StandardRecalc", dataAtRisk, simset.StdRecalcBehavior = StandardRecalcBehavior.RandomValues)
        state.Add("RiskMenu_MultipleCPU_Automatic", dataAtRisk, False, mcpum = MultipleCPUMode.Automatic)
        state.Add("RiskMenu_MultipleCPU_Enabled", dataAtRisk, False, mcpum = MultipleCPUMode.Enabled)
        state.Add("RiskMenu_MultipleCPU_Disabled", dataAtRisk, False, mcpum = MultipleCPUMode.Disabled)
        state.Add("RiskMenu_AutomaticResultsView_AutomaticallyShowOutputGraph", dataAtRisk, False, ardis = AutomaticResultsDisplay.CumulativeGraph)
        state.Add("RiskMenu_AutomaticResultsView_AutomaticallyShowSummary", dataAtRisk, False, ardis = AutomaticResultsDisplay.SummaryWindow)
        state.Add("RiskMenu_AutomaticResultsView_DemoMode", dataAtRisk, False, ardis = AutomaticResultsDisplay.DemoMode)
        state.Add("RiskMenu_AutomaticResultsView_None", dataAtRisk, False, ardis = AutomaticResultsDisplay.None)
        ' Starting is also allowed in optimization mode, where dataAtRisk itself is always False.
        state.Add("RiskCommand_StartSimulation", dataAtRisk Or currentModeOptimizing, False, True)

        'analysis menu items
        Dim hasFilter As Boolean = (g_Simulation.Results IsNot Nothing) AndAlso g_Simulation.Results.HasActiveFilter
        state.Add("RiskMenu_Explore", dataResults, False, True)
        ' The second flag here follows simulation mode rather than the results.
        state.Add("RiskCommand_BrowseSimulationResults", dataResults, currentModeSimulation, True)
        state.Add("RiskCommand_ShowSimulationSummaryWindow", dataResults, False, True)
        state.Add("RiskCommand_DefineFilters", dataResults, hasFilter, True)
        state.Add("RiskMenu_SummaryGraphs", dataResults, False, True)
        state.Add("RiskCommand_SummaryBoxPlot", dataResults, False, True)
        state.Add("RiskCommand_SummaryLetterValue", dataResults, False, True)
        state.Add("RiskCommand_SummaryTrendGraph", dataResults, False, True)
        ' The reports menu depends only on the mode, while each report command below also requires
        ' results; the Multiple command is always passed True.
        state.Add("RiskMenu_Reports", currentModeEditable Or currentModeSimulation, False, True)
        state.Add("RiskCommand_Reports_OutputReport", dataResults, False, True)
        state.Add("RiskCommand_Reports_InputReport", dataResults, False, True)
        state.Add("RiskCommand_Reports_SimulationSummary", dataResults, False, True)
        state.Add("RiskCommand_Reports_DetailedStatistics", dataResults, False, True)
        state.Add("RiskCommand_Reports_Sensitivities", dataResults, False, True)
        state.Add("RiskCommand_Reports_Scenarios", dataResults, False, True)
        state.Add("RiskCommand_Reports_SimulationData", dataResults, False, True)
        state.Add("RiskCommand_Reports_TemplateSheets", dataResults, False, True)
        state.Add("RiskCommand_Reports_Multiple", True, False, True)

        'RISK Optimizer
        state.Add("RiskMenu_RISKOptimizer", dataAtRisk, False, g_RISKOptimizer.FeatureAvailable)
        state.Add("RiskCommand_RiskOpt_EfficientFrontierSolutions", dataAtRisk, False, g_RISKOptimizer.EfficientFrontierSolutionsDialogCanBeShown(False))
        ' Reset depends on the mode and the optimizer's own check, not on dataAtRisk, so a step
        ' selection does not turn it off.
        state.Add("RiskCommand_RiskOpt_ResetWorkbook", (currentModeEditable Or currentModeSimulation) And g_RISKOptimizer.ResetCommandShouldBeShown, False, True)
        ' Both flags follow demo mode, a mode in which every dataAtRisk-based entry is False.
        state.Add("RiskCommand_SwapInFunctions", demoMode, False, demoMode)
        state.Add("RiskMenu_Utilities", dataAtRisk, False, True)
        state.Add("RiskSplitButton_Data", dataAtRisk, False, True)
        state.Add("RiskMenu_Preferences", dataAtRisk, False, True)
        state.Add("RiskMenu_Examples", dataAtRisk, False, True)
        state.Add("RiskCommand_ShowRISKOptimizerDeveloperKitHelp", g_RISKOptimizer.FeatureAvailable, False, True)

        state.Add("RiskCommand_ColorCellsToggle", dataAtRisk, g_Context.Preferences.CellFormatting.Enabled)

        Return state
    End Function

    Protected Overrides Function GetDynamicMenu(ByVal p_MenuName As String) As GeneralizedMenu
        ' Several ids share one builder, so each choice in a group gets the whole group's menu; an
        ' id not listed gets Nothing.
        Select Case p_MenuName
            Case "RiskMenu_AtRisk", "RiskMenu_AtRisk_Notifications"
                Return AtRiskMenu.ConstructMenu()
            Case "RiskMenu_InsertFunction"
                Return InsertFunctionMenu.ConstructMenu()
            Case "RiskMenu_FitDistributions"
                Return FittingMenu.ConstructMenu()
            Case "RiskMenu_Examples"
                Return ExamplesMenu.ConstructMenu()
            Case "RiskMenu_AutomaticResultsView_AutomaticallyShowOutputGraph", "RiskMenu_AutomaticResultsView_AutomaticallyShowSummary", "RiskMenu_AutomaticResultsView_DemoMode", "RiskMenu_AutomaticResultsView_None"
                Return AutomaticResultsMenu.ConstructMenu()
            Case "RiskMenu_MultipleCPU_Automatic", "RiskMenu_MultipleCPU_Enabled", "RiskMenu_MultipleCPU_Disabled"
                Return MultipleCPUMenu.ConstructMenu()
            Case "RiskMenu_DeveloperKitHelp"
                Return DeveloperKitHelpMenu.ConstructMenu()
            Case Else
                Return Nothing
        End Select
    End Function

    Public ReadOnly Property NotificationBadgeVisible As Boolean
        Get
            ' The value comes from the ribbon's record for this control id; no notification check
            ' is made here.
            Return g_ExcelInterface.Ribbon.ControlLastVisibleStateReturned("RiskMenu_AtRisk_Notifications")
        End Get
    End Property

End Class
