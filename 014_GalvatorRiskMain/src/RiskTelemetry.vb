' Records the add-in's usage telemetry by turning calls from its features into events sent through
' the AddinTelemetry base class. Most methods pass a category and action pair to
' RecordEventSimple. The private Category enum becomes the recorded category text through
' CategoryText, so that text, not the enum name, is what the data holds. Window and view events
' instead send a named event such as explore_results or feature_view, with a small dictionary of
' view_type and view_mode properties. Simulations and WhatIf analyses are timed by StartTrace and
' StopTrace calls that pair up under the same category text.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>
''' This class contains all of the code that logs telemetry for @RISK
''' </summary>
Public Class RiskTelemetry : Inherits AddinTelemetry
    Private Const USAGE_DATA_VERSION As Integer = 2

    ''' <summary>
    ''' Passes the context to the base constructor. The shadowing Context property later reads it
    ''' back as a RiskContext to reach members such as Preferences.
    ''' </summary>
    Public Sub New(p_Context As RiskContext)
        MyBase.New(p_Context)
    End Sub

    ''' <summary>
    ''' Feature areas used as telemetry categories. Every use in this class goes through
    ''' CategoryText, so a new member needs a case there unless the Case Else text is wanted.
    ''' Renaming a member that has its own case leaves the recorded text unchanged.
    ''' </summary>
    Private Enum Category
        BrowseWindow
        Correlation
        DataWindow
        DefineCorrelation
        DefineDistribution
        DefineTimeSeries
        DetailsWindow
        Distribution
        DistributionArtist
        Filters
        Fit
        FitCopula
        FitCopulaResults
        FitManager
        FitResults
        Help
        InsertFunction
        ModelList
        Optimize
        OptimizeConstraintSolver
        OptimizeModel
        OptimizeReports
        OptimizeSettings
        OptimizeWatcher
        Output
        Preferences
        Reports
        ResultsSummaryWindow
        ScatterWindow
        ScenariosWindow
        SensitivityWindow
        Simulate
        SimulationSettings
        SRAClearModel
        SRAGraphingOptions
        SRAGraphingPreferences
        SRAImport
        SRAModel
        SRAModel_UsageAddCost
        SRAModel_UsageDelayStart
        SRAModel_UsageManualDistribution
        SRAModel_UsageTruncation
        SRAModifyModel
        SRAProbabilisticGantt
        SRARelationshipFS
        SRARelationshipSS
        SRARelationshipFF
        SRARelationshipSF
        SRAScheduleAudit
        SRASettings
        SRASetupAndSimulation
        SRASimulation
        SRAStandardGantt
        SRAWorkContour
        Swap
        TimeSeries
        TimeSeriesFit
        TimeSeriesResults
        TrendWindow
        Utilities
        XDK
        Dtools
        GoalSeek
        AdvancedSensitivity
        StressAnalysis
        GraphingPreferences
        SRAProbabilisticData
        WhatIf
        WhatIfSettings
        WhatIfAnalysis
        Predict
        ExportToBI
    End Enum

    ''' <summary>
    ''' Overrides the base hook but records nothing beyond what the base call records; add-in
    ''' specific properties would go after that call.
    ''' </summary>
    Protected Overrides Sub RecordProductProperties()
        MyBase.RecordProductProperties()
    End Sub

    ''' <summary>
    ''' Shadows the base Context so callers get it typed as RiskContext, which
    ''' StartTelemetryAtProductBootup needs to read Preferences. Because it shadows rather than
    ''' overrides, code holding an AddinTelemetry reference still sees the base property.
    ''' </summary>
    Public Shadows ReadOnly Property Context() As RiskContext
        Get
            Return MyBase.Context
        End Get
    End Property

    ''' <summary>
    ''' Runs the base startup first and only then records the descending percentiles preference,
    ''' once per bootup and only when that preference is on.
    ''' </summary>
    Public Overrides Sub StartTelemetryAtProductBootup()
        MyBase.StartTelemetryAtProductBootup()

        'record any special settings that need to be recorded after startup
        If Context.Preferences.CumulativeDescendingPercentiles Then
            RecordEvent_Preferences_DescendingPercentiles()
        End If
    End Sub


#Region "Define Distribution / Distribution"
    Public Sub RecordEvent_DefineDistribution_AddEdit(functionNames As IEnumerable(Of String))
    End Sub

    ''' <summary>
    ''' Category.DefineDistribution maps to "DefineDistribution", so this records
    ''' DefineDistribution/AddOverlay; ReplaceWithOverlay below differs only in the action.
    ''' </summary>
    Public Sub RecordEvent_DefineDistribution_AddOverlay()
        RecordEventSimple(CategoryText(Category.DefineDistribution), "AddOverlay")
    End Sub

    Public Sub RecordEvent_DefineDistribution_ReplaceWithOverlay()
        RecordEventSimple(CategoryText(Category.DefineDistribution), "ReplaceWithOverlay")
    End Sub

    ''' <summary>
    ''' Distribution events use a category separate from DefineDistribution, giving
    ''' Distribution/Lock here and Distribution/Remove below.
    ''' </summary>
    Public Sub RecordEvent_Distribution_Lock()
        RecordEventSimple(CategoryText(Category.Distribution), "Lock")
    End Sub

    Public Sub RecordEvent_Distribution_Remove()
        RecordEventSimple(CategoryText(Category.Distribution), "Remove")
    End Sub
#End Region


#Region "Distribution Artist"
    ''' <summary>
    ''' Records DistributionArtist/AddEdit, with category text equal to the enum name.
    ''' </summary>
    Public Sub RecordEvent_DistributionArtist_AddEdit(functionName As String)
        RecordEventSimple(CategoryText(Category.DistributionArtist), "AddEdit")
    End Sub
#End Region

#Region "Output"
    ''' <summary>
    ''' The three AddOutput variants and Output_Remove share the Output category and are told apart
    ''' only by action: AddEditBasic, AddEditRange, AddEditAdvanced and Remove.
    ''' </summary>
    Public Sub RecordEvent_AddOutput_AddEditBasic()
        RecordEventSimple(CategoryText(Category.Output), "AddEditBasic")
    End Sub

    Public Sub RecordEvent_AddOutput_AddEditRange()
        RecordEventSimple(CategoryText(Category.Output), "AddEditRange")
    End Sub

    Public Sub RecordEvent_AddOutput_AddEditAdvanced()
        RecordEventSimple(CategoryText(Category.Output), "AddEditAdvanced")
    End Sub

    Public Sub RecordEvent_Output_Remove()
        RecordEventSimple(CategoryText(Category.Output), "Remove")
    End Sub
#End Region

#Region "Fits"
    ''' <summary>
    ''' FitManager keeps its own category text, unlike the fit run events below, which use the
    ''' DistributionFitting text.
    ''' </summary>
    Public Sub RecordEvent_FitManager_Display()
        RecordEventSimple(CategoryText(Category.FitManager), "Display")
    End Sub

    ''' <summary>
    ''' Category.Fit maps to "DistributionFitting", not "Fit", so this records
    ''' DistributionFitting/Batch; the action is "Batch" even though the method name says RunBatch.
    ''' </summary>
    Public Sub RecordEvent_Fit_RunBatch()
        RecordEventSimple(CategoryText(Category.Fit), "Batch")
    End Sub

    Public Sub RecordEvent_Fit_RunSingle()
        RecordEventSimple(CategoryText(Category.Fit), "RunSingle")
    End Sub

    ''' <summary>
    ''' Recorded under Category.Fit rather than Category.FitResults, so this lands in
    ''' DistributionFitting/WriteFunction next to the run events.
    ''' </summary>
    Public Sub RecordEvent_FitResults_WriteFunction(functionName As String)
        RecordEventSimple(CategoryText(Category.Fit), "WriteFunction")
    End Sub

    ''' <summary>
    ''' Also recorded as DistributionFitting/View, a plain category/action pair, whereas
    ''' DefineCorrelation_View sends a feature_view event with properties.
    ''' </summary>
    Public Sub RecordEvent_FitResults_View(mode As String)

        RecordEventSimple(CategoryText(Category.Fit), "View")
    End Sub
#End Region

#Region "Timeseries"
    Public Sub RecordEvent_DefineTimeSeries_AddEdit(functionName As String)
    End Sub

    ''' <summary>
    ''' Category.TimeSeriesFit maps to "TimeSeriesFitting", giving TimeSeriesFitting/Batch;
    ''' RunSingle below pairs with it under the same text.
    ''' </summary>
    Public Sub RecordEvent_TimeSeriesFit_RunBatch()
        RecordEventSimple(CategoryText(Category.TimeSeriesFit), "Batch")
    End Sub

    Public Sub RecordEvent_TimeSeriesFit_RunSingle()
        RecordEventSimple(CategoryText(Category.TimeSeriesFit), "RunSingle")
    End Sub

    ''' <summary>
    ''' Uses Category.TimeSeriesFit rather than TimeSeriesResults, so the event is
    ''' TimeSeriesFitting/WriteFunction.
    ''' </summary>
    Public Sub RecordEvent_TimeSeriesResults_WriteFunction(functionName As String)
        RecordEventSimple(CategoryText(Category.TimeSeriesFit), "WriteFunction")
    End Sub

    ''' <summary>
    ''' Removal is recorded under the separate TimeSeries category, text "TimeSeries", not under the
    ''' fitting one.
    ''' </summary>
    Public Sub RecordEvent_TimeSeries_Remove()
        RecordEventSimple(CategoryText(Category.TimeSeries), "Remove")
    End Sub
#End Region

#Region "Correlation"
    ''' <summary>
    ''' Both correlation edits are recorded under Category.Correlation, text "Correlation", not
    ''' under DefineCorrelation; the actions are AddEditMatrix and AddEditCopula.
    ''' </summary>
    Public Sub RecordEvent_DefineCorrelation_AddEditMatrix()
        RecordEventSimple(CategoryText(Category.Correlation), "AddEditMatrix")
    End Sub

    Public Sub RecordEvent_DefineCorrelation_AddEditCopula()
        RecordEventSimple(CategoryText(Category.Correlation), "AddEditCopula")
    End Sub

    ''' <summary>
    ''' Sends a feature_view event instead of a category/action pair, with view_type fixed to
    ''' define_correlation. The mode is lowercased before StringUtil.RemoveTrailingString is given
    ''' "view", so the suffix is matched against lowercase text whatever the caller's casing. A
    ''' Nothing mode throws at ToLower.
    ''' </summary>
    Public Sub RecordEvent_DefineCorrelation_View(mode As String)
        RecordEventSimple("feature_view", , New Dictionary(Of String, String) From {
            {"view_type", "define_correlation"}, {"view_mode", StringUtil.RemoveTrailingString(mode.ToLower(), "view")}
        })
    End Sub

    Private Sub RecordEvent_Copula_ViewResults()
        RecordEventSimple(CategoryText(Category.FitCopula), "ViewResults")
    End Sub

    ''' <summary>
    ''' Category.FitCopula maps to "CopulaFitting", so this records CopulaFitting/Run.
    ''' </summary>
    Public Sub RecordEvent_FitCopula_Run()
        RecordEventSimple(CategoryText(Category.FitCopula), "Run")
    End Sub

    ''' <summary>
    ''' Recorded under FitCopula with the action WriteResults, giving CopulaFitting/WriteResults
    ''' even though the method name says WriteFunction.
    ''' </summary>
    Public Sub RecordEvent_FitCopulaResults_WriteFunction(functionName As String)
        RecordEventSimple(CategoryText(Category.FitCopula), "WriteResults")
    End Sub

    ''' <summary>
    ''' Records Correlation/Remove, sharing the Correlation category with the two edit events above.
    ''' </summary>
    Public Sub RecordEvent_Correlation_Remove()
        RecordEventSimple(CategoryText(Category.Correlation), "Remove")
    End Sub

#End Region

#Region "Insert Menu"

    ''' <summary>
    ''' Records InsertFunction/Add, one event per call.
    ''' </summary>
    Public Sub RecordEvent_InsertFunction_Add(functionName As String)
        RecordEventSimple(CategoryText(Category.InsertFunction), "Add")
    End Sub

#End Region

#Region "Simulation Settings"
    ''' <summary>
    ''' ModelList maps to its own name, giving ModelList/Display.
    ''' </summary>
    Public Sub RecordEvent_ModelList_Display()
        RecordEventSimple(CategoryText(Category.ModelList), "Display")
    End Sub

    Public Sub RecordEvent_ModelList_EditInput(ByVal p_NumIssues As Integer)
    End Sub

    ''' <summary>
    ''' SimulationSettings/Edit and SimulationSettings/StandardRecalcToggle below share one category
    ''' and differ only by action.
    ''' </summary>
    Public Sub RecordEvent_SimulationSettings_Edit()
        RecordEventSimple(CategoryText(Category.SimulationSettings), "Edit")
    End Sub

    Public Sub RecordEvent_SimulationSettings_StandardRecalcToggle()
        RecordEventSimple(CategoryText(Category.SimulationSettings), "StandardRecalcToggle")
    End Sub

    Public Sub RecordEvent_SimulationSettings_CorrelationEnabledState()
    End Sub
#End Region

#Region "Simulation"
    ''' <summary>
    ''' Begins a trace command around the simulation. This records the total length of a simulation
    ''' </summary>
    Public Sub RecordEvent_Simulate_Run(ByVal p_TelemetryCustomData As Dictionary(Of String, String))
        ' Opens a trace keyed by the category text "Simulate". RecordEvent_Simulate_Completed and
        ' RecordEvent_Simulate_Cancelled are the calls that pass the same "Simulate" text to
        ' StopTrace, so each run start pairs with one of them.
        StartTrace(CategoryText(Category.Simulate), p_TelemetryCustomData)
    End Sub

    ''' <summary>
    ''' Closes the Simulate trace, adding custom data when given; the parameter defaults to Nothing
    ''' for callers with none.
    ''' </summary>
    Public Sub RecordEvent_Simulate_Completed(Optional ByVal p_TelemetryCustomData As Dictionary(Of String, String) = Nothing)
        StopTrace(CategoryText(Category.Simulate), p_TelemetryCustomData)
    End Sub

    ''' <summary>
    ''' Closes the same Simulate trace as Completed, but passes no custom data argument at all.
    ''' </summary>
    Public Sub RecordEvent_Simulate_Cancelled()
        StopTrace(CategoryText(Category.Simulate))
    End Sub
#End Region

    ''' <summary>
    ''' GoalSeek, AdvancedSensitivity and StressAnalysis each record a Run action under a category
    ''' whose text equals the enum name.
    ''' </summary>
    Public Sub RecordEvent_GoalSeek_Run()
        RecordEventSimple(CategoryText(Category.GoalSeek), "Run")
    End Sub

    Public Sub RecordEvent_AdvancedSensitivity_Run()
        RecordEventSimple(CategoryText(Category.AdvancedSensitivity), "Run")
    End Sub

    Public Sub RecordEvent_StressAnalysis_Run()
        RecordEventSimple(CategoryText(Category.StressAnalysis), "Run")
    End Sub

#Region "Browse Window"
    Public Sub RecordEvent_BrowseWindow_Display()

    End Sub

    ''' <summary>
    ''' Sends an explore_results event with the caller's source view and view passed through
    ''' unchanged. TrendWindow_View lowercases its mode, but here the casing depends on the caller.
    ''' </summary>
    Public Sub RecordEvent_BrowseWindow_View(p_SourceView As String, p_View As String)
        RecordEventSimple("explore_results", , New Dictionary(Of String, String) From {
            {"view_type", p_SourceView},
            {"view_mode", p_View}
        })
    End Sub

    ''' <summary>
    ''' Builds the action by interpolation: a placement of "Sheet" gives
    ''' BrowseWindow/ExportData_Sheet, and a Nothing placement interpolates as empty, giving
    ''' ExportData_. The Scatter and Trend window export events use the same pattern.
    ''' </summary>
    Public Sub RecordEvent_BrowseWindow_ExportData(p_Placement As String)
        RecordEventSimple(CategoryText(Category.BrowseWindow), $"ExportData_{p_Placement}")
    End Sub

    Public Sub RecordEvent_BrowseWindow_CopyData()
        RecordEventSimple(CategoryText(Category.BrowseWindow), "CopyData")
    End Sub

#End Region

#Region "Scatter Window"
    ''' <summary>
    ''' Displaying the scatter window sends explore_results with view_type scatter and no view_mode.
    ''' Its export and copy events use the ScatterWindow category instead.
    ''' </summary>
    Public Sub RecordEvent_ScatterWindow_Display()
        RecordEventSimple("explore_results", , New Dictionary(Of String, String) From {
            {"view_type", "scatter"}
        })
    End Sub

    Public Sub RecordEvent_ScatterWindow_ExportData(p_Placement As String)
        RecordEventSimple(CategoryText(Category.ScatterWindow), $"ExportData_{p_Placement}")
    End Sub

    Public Sub RecordEvent_ScatterWindow_CopyData()
        RecordEventSimple(CategoryText(Category.ScatterWindow), "CopyData")
    End Sub

#End Region

#Region "Results Summary Window"
    ''' <summary>
    ''' Records explore_results with view_type results_summary; the ResultsSummaryWindow category is
    ''' not used for this event.
    ''' </summary>
    Public Sub RecordEvent_ResultsSummaryWindow_Display()
        RecordEventSimple("explore_results", , New Dictionary(Of String, String) From {
            {"view_type", "results_summary"}
        })
    End Sub
#End Region

#Region "Filters"
    ''' <summary>
    ''' Filters/AddEditSingle and Filters/AddEditAll below share the Filters category and differ
    ''' only by action.
    ''' </summary>
    Public Sub RecordEvent_Filters_AddEditSingle()
        RecordEventSimple(CategoryText(Category.Filters), "AddEditSingle")
    End Sub

    Public Sub RecordEvent_Filters_AddEditAll()
        RecordEventSimple(CategoryText(Category.Filters), "AddEditAll")
    End Sub
#End Region

#Region "Trend Window"
    Public Sub RecordEvent_TrendWindow_Display()
    End Sub

    ''' <summary>
    ''' Lowercases the mode before sending it as view_mode, so "Summary" becomes "summary";
    ''' view_type is fixed to summary_trend. A Nothing mode throws at ToLower.
    ''' </summary>
    Public Sub RecordEvent_TrendWindow_View(ByVal p_ViewMode As String)
        RecordEventSimple("explore_results", , New Dictionary(Of String, String) From {
            {"view_type", "summary_trend"},
            {"view_mode", p_ViewMode.ToLower()}
        })
    End Sub

    ''' <summary>
    ''' Recorded as TrendWindow/SummaryManager, under the same category as the trend export and copy
    ''' events.
    ''' </summary>
    Public Sub RecordEvent_TrendWindow_SummaryManager()
        RecordEventSimple(CategoryText(Category.TrendWindow), "SummaryManager")
    End Sub

    Public Sub RecordEvent_TrendWindow_ExportData(p_Placement As String)
        RecordEventSimple(CategoryText(Category.TrendWindow), $"ExportData_{p_Placement}")
    End Sub

    Public Sub RecordEvent_TrendWindow_CopyData()
        RecordEventSimple(CategoryText(Category.TrendWindow), "CopyData")
    End Sub
#End Region

#Region "Data Window"
    ''' <summary>
    ''' The Data, Details, Scenarios and Sensitivity window displays all send explore_results with a
    ''' fixed view_type; the matching enum categories are not used for them.
    ''' </summary>
    Public Sub RecordEvent_DataWindow_Display()
        RecordEventSimple("explore_results", , New Dictionary(Of String, String) From {
            {"view_type", "data"}
        })
    End Sub
#End Region

#Region "Details Window"
    ''' <summary>
    ''' The details window is recorded with view_type statistics rather than a name matching the
    ''' window.
    ''' </summary>
    Public Sub RecordEvent_DetailsWindow_Display()
        RecordEventSimple("explore_results", , New Dictionary(Of String, String) From {
            {"view_type", "statistics"}
        })
    End Sub
#End Region

#Region "Scenarios Window"
    ''' <summary>
    ''' Records explore_results with view_type scenarios.
    ''' </summary>
    Public Sub RecordEvent_ScenariosWindow_Display()
        RecordEventSimple("explore_results", , New Dictionary(Of String, String) From {
            {"view_type", "scenarios"}
        })
    End Sub
#End Region

#Region "Sensitivity Window"
    ''' <summary>
    ''' Records explore_results with view_type sensitivity.
    ''' </summary>
    Public Sub RecordEvent_SensitivityWindow_Display()
        RecordEventSimple("explore_results", , New Dictionary(Of String, String) From {
            {"view_type", "sensitivity"}
        })
    End Sub
#End Region


#Region "Reports"
    ''' <summary>
    ''' Category.Reports maps to "ReportsCreate", and the caller's type string becomes the action
    ''' directly. A type of "Template" therefore records the same pair as
    ''' RecordEvent_Reports_CreateTemplate.
    ''' </summary>
    Public Sub RecordEvent_Reports_Create(type As String, destination As String, p_AutomaticallyGenerated As Boolean)
        RecordEventSimple(CategoryText(Category.Reports), type)
    End Sub
#End Region

#Region "Optimization"
    Public Sub RecordEvent_Optimize_Run()
    End Sub
#End Region

#Region "Swap"
    ''' <summary>
    ''' Swap/SwapOut and Swap/SwapIn share the Swap category; the recorded action casing (SwapOut,
    ''' SwapIn) differs from the method names.
    ''' </summary>
    Public Sub RecordEvent_Swap_Swapout()
        RecordEventSimple(CategoryText(Category.Swap), "SwapOut")
    End Sub

    Public Sub RecordEvent_Swap_Swapin()
        RecordEventSimple(CategoryText(Category.Swap), "SwapIn")
    End Sub
#End Region

#Region "Utilities"
    ''' <summary>
    ''' The three Utilities events record opening a simulation file, saving one, and clearing data
    ''' as actions under the Utilities category.
    ''' </summary>
    Public Sub RecordEvent_Utilities_OpenSimulationFile()
        RecordEventSimple(CategoryText(Category.Utilities), "OpenSimulationFile")
    End Sub

    Public Sub RecordEvent_Utilities_SaveSimulationFile()
        RecordEventSimple(CategoryText(Category.Utilities), "SaveSimulationFile")
    End Sub

    Public Sub RecordEvent_Utilities_ClearData()
        RecordEventSimple(CategoryText(Category.Utilities), "ClearData")
    End Sub
#End Region

#Region "Preferences"
    ''' <summary>
    ''' Called from StartTelemetryAtProductBootup when CumulativeDescendingPercentiles is set. Being
    ''' public, it also lets other callers record the same Preferences/DescendingPercentiles pair.
    ''' </summary>
    Public Sub RecordEvent_Preferences_DescendingPercentiles()
        RecordEventSimple(CategoryText(Category.Preferences), "DescendingPercentiles")
    End Sub

    Public Sub RecordEvent_Preferences_GeneralPreferences()
        RecordEventSimple(CategoryText(Category.Preferences), "GeneralPreferences")
    End Sub

    Public Sub RecordEvent_Preferences_ColorPreferences()
        RecordEventSimple(CategoryText(Category.Preferences), "ColorPreferences")
    End Sub

    Public Sub RecordEvent_Preferences_ColorToggle()
        RecordEventSimple(CategoryText(Category.Preferences), "ColorToggle")
    End Sub

    Public Sub RecordEvent_Preferences_ResetPreferences()
        RecordEventSimple(CategoryText(Category.Preferences), "ResetPreferences")
    End Sub

    ''' <summary>
    ''' Recorded under Category.Preferences with the action GraphPreferences, not under
    ''' GraphingPreferences. The two events below do use the GraphingPreferences category.
    ''' </summary>
    Public Sub RecordEvent_GraphingPreferences_Edit()
        RecordEventSimple(CategoryText(Category.Preferences), "GraphPreferences")
    End Sub

    Public Sub RecordEvent_GraphingPreferences_ComplementaryColor()
        RecordEventSimple(CategoryText(Category.GraphingPreferences), "ComplementaryColor")
    End Sub

    Public Sub RecordEvent_GraphingPreferences_DisablingOutliers()
        RecordEventSimple(CategoryText(Category.GraphingPreferences), "DisablingOutliers")
    End Sub
#End Region

#Region "Help"
    Public Sub RecordEvent_Help_Local(ByVal contextID As String)
    End Sub

    ''' <summary>
    ''' Records Help/Display under the Help category, one event per call.
    ''' </summary>
    Public Sub RecordEvent_Help_Online(ByVal contextID As String)
        RecordEventSimple(CategoryText(Category.Help), "Display")
    End Sub
#End Region

    Public Sub RecordEvent_Dtools_CountEvents(p_Text As String)
    End Sub

#Region "Set up the Optimizer"

    ''' <summary>
    ''' Category.OptimizeModel maps to "OptimizeModel", giving OptimizeModel/AddEdit.
    ''' </summary>
    Public Sub RecordEvent_Optimizer_ModelWindow_AddEdit()
        RecordEventSimple(CategoryText(Category.OptimizeModel), "AddEdit")
    End Sub

    Public Sub RecordEvent_Optimizer_ModelWindow_AdjustableCellsValueContinuous(p_Value As Integer)
    End Sub

    Public Sub RecordEvent_Optimizer_ModelWindow_AdjustableCellsValueInteger(p_Value As Integer)
    End Sub

    Public Sub RecordEvent_Optimizer_ModelWindow_AdjustableCellsValueSteps(p_Value As Integer)
    End Sub

    Public Sub RecordEvent_Optimizer_ModelWindow_RecipeMethod(p_NumberOfGroups As Integer)
    End Sub

    Public Sub RecordEvent_Optimizer_ModelWindow_Budget(p_NumberOfGroups As Integer)
    End Sub

    Public Sub RecordEvent_Optimizer_ModelWindow_Grouping(p_NumberOfGroups As Integer)
    End Sub

    Public Sub RecordEvent_Optimizer_ModelWindow_Order(p_NumberOfGroups As Integer)
    End Sub

    Public Sub RecordEvent_Optimizer_ModelWindow_Project(p_NumberOfGroups As Integer)
    End Sub

    Public Sub RecordEvent_Optimizer_ModelWindow_Schedule(p_NumberOfGroups As Integer)
    End Sub

#Region "Set up optimize settings"

    Public Sub RecordEvent_Optimizer_Optimize_Reset()
    End Sub

#End Region

#Region "When optimize is run"
    Public Sub RecordEvent_Optimizer_Optimize_Run(ByVal p_NumInputs As Integer, ByVal p_NumOutputs As Integer, ByVal p_NumStatFunctions As Integer)
        Dim p_RunData As String = $"{p_NumInputs},{p_NumOutputs},{p_NumStatFunctions}"
    End Sub

    Public Sub RecordEvent_Optimizer_Optimize_StandardOptimization(p_AdjustableRangeCount As Integer)
        Dim p_AdjustableRangeCountRange As String = String.Empty


        Select Case p_AdjustableRangeCount

            Case <= 10

            Case <= 100

            Case Else


        End Select
    End Sub

    Public Sub RecordEvent_Optimizer_Optimize_SoftConstraints(p_ConstraintSoftCount As Integer)
        Dim p_ConstraintSoftCountRange As String = String.Empty

        Select Case p_ConstraintSoftCount

            Case <= 10

            Case <= 100

            Case Else

        End Select
    End Sub

    Public Sub RecordEvent_Optimizer_Optimize_HardConstraints(p_ConstraintHardCount As Integer)
        Dim p_ConstraintHardCountRange As String = String.Empty

        Select Case p_ConstraintHardCount

            Case <= 10

            Case <= 100

            Case Else

        End Select
    End Sub

    Public Sub RecordEvent_Optimizer_Optimize_EfficientFrontier(p_AdjustableCells As Integer)
        Dim p_AdjustableCellsRange As String = String.Empty

        Select Case p_AdjustableCells

            Case <= 10

            Case <= 100

            Case Else

        End Select
    End Sub

    Public Sub RecordEvent_Optimizer_Optimize_SoftConstraintsEF(p_ConstraintSoftCount As Integer)
        Dim p_ConstraintSoftCountRange As String = String.Empty

        Select Case p_ConstraintSoftCount

            Case <= 10

            Case <= 100

            Case Else

        End Select
    End Sub

    Public Sub RecordEvent_Optimizer_Optimize_HardConstraintsEF(p_ConstraintHardCount As Integer)
        Dim p_ConstraintHardCountRange As String = String.Empty

        Select Case p_ConstraintHardCount

            Case <= 10

            Case <= 100

            Case Else

        End Select
    End Sub


    Public Sub RecordEvent_Optimizer_Optimize_ConstraintSolver()

    End Sub

    Public Sub RecordEvent_Optimizer_AutoSelectedGeneticAlgorithm()

    End Sub


    Public Sub RecordEvent_Optimizer_GeneticAlgorithmSelected()

    End Sub

#End Region

#Region "Stopping Optimizer"

    Public Sub RecordEvent_Optimizer_Optimize_StandardStoppingConditions(p_StopReason As String)

    End Sub

    Public Sub RecordEvent_Optimizer_Optimize_EFStoppingConditions(p_StopReason As String)

    End Sub


#End Region

    Public Sub RecordEvent_Optimizer_Optimize_StopOptimization()

    End Sub

    Public Sub RecordEvent_Optimizer_Optimize_StopOptimizationEF()

    End Sub

#Region "Optimizer Settings"

    ''' <summary>
    ''' Records OptimizeSettings/Edit; this category is separate from SimulationSettings, so
    ''' optimizer and simulation settings edits stay apart.
    ''' </summary>
    Public Sub RecordEvent_OptimizerSettings_Edit()
        RecordEventSimple(CategoryText(Category.OptimizeSettings), "Edit")
    End Sub

#End Region

#Region "Optimizer Reports"

    ''' <summary>
    ''' The three optimizer report events share the OptimizeReports category; the last one records
    ''' the action LogProgressStep in the singular.
    ''' </summary>
    Public Sub RecordEvent_OptimizerReports_OptimizationSummary()
        RecordEventSimple(CategoryText(Category.OptimizeReports), "OptimizationSummary")
    End Sub

    Public Sub RecordEvent_OptimizerReports_LogAllTrials()
        RecordEventSimple(CategoryText(Category.OptimizeReports), "LogAllTrials")
    End Sub

    Public Sub RecordEvent_OptimizerReports_LogProgressSteps()
        RecordEventSimple(CategoryText(Category.OptimizeReports), "LogProgressStep")
    End Sub
#End Region

#Region "Optimizer Watcher"

    ''' <summary>
    ''' Opening the watcher is recorded as OptimizeWatcher/Display, a category/action pair, while
    ''' tab visits below are feature_view events.
    ''' </summary>
    Public Sub RecordEvent_Optimizer_Watcher_Display()
        RecordEventSimple(CategoryText(Category.OptimizeWatcher), "Display")
    End Sub

    ''' <summary>
    ''' Watcher tabs (by default the 'setup' tab). The values here would be 'setup', 'progress','results',frontier'
    ''' </summary>
    ''' <param name="p_VisitedTab"></param>
    Public Sub RecordEvent_Optimizer_Watcher_VisitedTab(p_VisitedTab As String)
        ' Sends feature_view with view_type optimize_watcher and the tab lowercased as view_mode,
        ' so "Progress" and "progress" record the same value. A Nothing tab throws at ToLower.
        RecordEventSimple("feature_view", , New Dictionary(Of String, String) From {
            {"view_type", "optimize_watcher"},
            {"view_mode", p_VisitedTab.ToLower()}
        })
    End Sub

#End Region

#Region "Processing results"

    Public Sub RecordEvent_Optimizer_EFSolutions_Display()

    End Sub

#End Region

    Public Sub RecordEvent_Optimizer_ResetResults()

    End Sub
#End Region

#Region "Schedule Risk Analysis"

    ''' <summary>
    ''' Audit runs during and after import share the SRAScheduleAudit category, with the actions
    ''' RunDuringImport and RunAfterImport.
    ''' </summary>
    Public Sub RecordEvent_SRA_Schedule_Audit_Run_During_Import()
        RecordEventSimple(CategoryText(Category.SRAScheduleAudit), "RunDuringImport")
    End Sub

    Public Sub RecordEvent_SRA_Schedule_Audit_Run_After_Import()
        RecordEventSimple(CategoryText(Category.SRAScheduleAudit), "RunAfterImport")
    End Sub

    ''' <summary>
    ''' Each SRA modify-model event records a fixed action under SRAModifyModel, giving
    ''' SRAModifyModel/ModifyDistributions here.
    ''' </summary>
    Public Sub RecordEvent_SRA_Modify_Model_Modify_Distributions(ByVal p_Distribution As String)
        RecordEventSimple(CategoryText(Category.SRAModifyModel), "ModifyDistributions")
    End Sub

    Public Sub RecordEvent_SRA_Modify_Model_Modify_Optimistic()
        RecordEventSimple(CategoryText(Category.SRAModifyModel), "ModifyOptimistic")
    End Sub

    Public Sub RecordEvent_SRA_Modify_Model_Modify_Most_Likely()
        RecordEventSimple(CategoryText(Category.SRAModifyModel), "ModifyMostLikely")
    End Sub

    Public Sub RecordEvent_SRA_Modify_Model_Modify_Pessimistic()
        RecordEventSimple(CategoryText(Category.SRAModifyModel), "ModifyPessimistic")
    End Sub

    Public Sub RecordEvent_SRA_Modify_Model_Modify_Lower_Percentile()
        RecordEventSimple(CategoryText(Category.SRAModifyModel), "ModifyLowerPercentile")
    End Sub

    Public Sub RecordEvent_SRA_Modify_Model_Modify_Upper_Percentile()
        RecordEventSimple(CategoryText(Category.SRAModifyModel), "ModifyUpperPercentile")
    End Sub

    Public Sub RecordEvent_SRA_Modify_Model_Modify_Standard_Deviation()
        RecordEventSimple(CategoryText(Category.SRAModifyModel), "ModifyStandardDeviation")
    End Sub

    Public Sub RecordEvent_SRA_Modify_Model_Modify_Alpha_Options()
        RecordEventSimple(CategoryText(Category.SRAModifyModel), "ModifyAlphaOptions")
    End Sub

    ''' <summary>
    ''' The three output modify events differ only by action: ModifyOutputToSummaryTask,
    ''' ModifyOutputToTasks and ModifyOutputToMilestonesTask.
    ''' </summary>
    Public Sub RecordEvent_SRA_Modify_Model_Modify_Output_Summary_Task(p_ColumnsSelected As String)
        RecordEventSimple(CategoryText(Category.SRAModifyModel), "ModifyOutputToSummaryTask")
    End Sub

    Public Sub RecordEvent_SRA_Modify_Model_Modify_Output_Tasks(p_ColumnsSelected As String)
        RecordEventSimple(CategoryText(Category.SRAModifyModel), "ModifyOutputToTasks")
    End Sub

    Public Sub RecordEvent_SRA_Modify_Model_Modify_Output_Milestones_Task(p_ColumnsSelected As String)
        RecordEventSimple(CategoryText(Category.SRAModifyModel), "ModifyOutputToMilestonesTask")
    End Sub

    ''' <summary>
    ''' Records SRAModel/CopyPasteTasks; CopySpecial further down uses the same SRAModel category.
    ''' </summary>
    Public Sub RecordEvent_SRA_Model_Copy_Paste_Tasks()
        RecordEventSimple(CategoryText(Category.SRAModel), "CopyPasteTasks")
    End Sub

    ''' <summary>
    ''' Clear events use SRAClearModel, and their output actions mirror the modify events' actions
    ''' with a Clear prefix.
    ''' </summary>
    Public Sub RecordEvent_SRA_Clear_Model_Clear_Input_Distribution()
        RecordEventSimple(CategoryText(Category.SRAClearModel), "ClearInputDistribution")
    End Sub

    Public Sub RecordEvent_SRA_Clear_Model_Clear_Manual_Distribution()
        RecordEventSimple(CategoryText(Category.SRAClearModel), "ClearManualDistribution")
    End Sub

    Public Sub RecordEvent_SRA_Clear_Model_Clear_Output_Summary_Task(p_ColumnsSelected As String)
        RecordEventSimple(CategoryText(Category.SRAClearModel), "ClearOutputToSummaryTask")
    End Sub

    Public Sub RecordEvent_SRA_Clear_Model_Clear_Output_Tasks(p_ColumnsSelected As String)
        RecordEventSimple(CategoryText(Category.SRAClearModel), "ClearOutputToTasks")
    End Sub

    Public Sub RecordEvent_SRA_Clear_Model_Clear_Output_Milestones_Task(p_ColumnsSelected As String)
        RecordEventSimple(CategoryText(Category.SRAClearModel), "ClearOutputToMilestonesTask")
    End Sub

    ''' <summary>
    ''' Records SRASettings/Edit; the group and visible column change events near the end of the
    ''' class share this category.
    ''' </summary>
    Public Sub RecordEvent_SRA_Setting_Edit()
        RecordEventSimple(CategoryText(Category.SRASettings), "Edit")
    End Sub

    ''' <summary>
    ''' Standard and probabilistic Gantt events use separate categories, each with Display and
    ''' DisplayStatistics actions.
    ''' </summary>
    Public Sub RecordEvent_SRA_Standard_Gantt_Display()
        RecordEventSimple(CategoryText(Category.SRAStandardGantt), "Display")
    End Sub

    Public Sub RecordEvent_SRA_Standard_Gantt_Display_Statistics()
        RecordEventSimple(CategoryText(Category.SRAStandardGantt), "DisplayStatistics")
    End Sub

    Public Sub RecordEvent_SRA_Probabilistic_Gantt_Display()
        RecordEventSimple(CategoryText(Category.SRAProbabilisticGantt), "Display")
    End Sub

    Public Sub RecordEvent_SRA_Probabilistic_Gantt_Display_Statistics()
        RecordEventSimple(CategoryText(Category.SRAProbabilisticGantt), "DisplayStatistics")
    End Sub

    Public Sub RecordEvent_SRA_Graphing_Preferences_Edit()
        RecordEventSimple(CategoryText(Category.SRAGraphingPreferences), "Edit")
    End Sub

    Public Sub RecordEvent_SRA_Graphing_Options_Edit()
        RecordEventSimple(CategoryText(Category.SRAGraphingOptions), "Edit")
    End Sub

    ''' <summary>
    ''' Appends the time unit to a fixed action prefix, so each distinct unit string becomes its own
    ''' SRAImport action. A Nothing unit leaves the prefix ending in an underscore.
    ''' </summary>
    Public Sub RecordEvent_SRA_Import_Primavera_Time_Unit(ByVal p_TimeUnit As String)
        RecordEventSimple(CategoryText(Category.SRAImport), $"PrimaveraTimeUnit_{p_TimeUnit}")
    End Sub

    ''' <summary>
    ''' Each import duration option below records one fixed SRAImport action; NoneAsDefault covers
    ''' the none option.
    ''' </summary>
    Public Sub RecordEvent_SRA_Import_Percent_Original_Duration()
        RecordEventSimple(CategoryText(Category.SRAImport), "PercentOfOriginalDuration")
    End Sub

    Public Sub RecordEvent_SRA_Import_Percent_Change_Original_Duration()
        RecordEventSimple(CategoryText(Category.SRAImport), "PercentChangeFromOriginalDuration")
    End Sub

    Public Sub RecordEvent_SRA_Import_Explicit_Time_Estimation()
        RecordEventSimple(CategoryText(Category.SRAImport), "ExplicitTimeEstimation")
    End Sub

    Public Sub RecordEvent_SRA_Import_Change_Explicit_Time_Estimation()
        RecordEventSimple(CategoryText(Category.SRAImport), "ChangeFromExplicitTimeEstimation")
    End Sub

    Public Sub RecordEvent_SRA_Import_None_Default()
        RecordEventSimple(CategoryText(Category.SRAImport), "NoneAsDefault")
    End Sub

    Public Sub RecordEvent_SRA_Import_AddInputDistribution(ByVal p_Distribution As String)
        RecordEventSimple(CategoryText(Category.SRAImport), "AddInputDistribution")
    End Sub

    Public Sub RecordEvent_SRA_Import_Add_Output_Summary_Task(ByVal p_Column As String)
        RecordEventSimple(CategoryText(Category.SRAImport), "AddOutputToSummaryTask")
    End Sub

    Public Sub RecordEvent_SRA_Import_Add_Output_Tasks(ByVal p_Column As String)
        RecordEventSimple(CategoryText(Category.SRAImport), "AddOutputToTasks")
    End Sub

    Public Sub RecordEvent_SRA_Import_Add_Output_Milestones_Task(ByVal p_Column As String)
        RecordEventSimple(CategoryText(Category.SRAImport), "AddOutputToMilestonesTask")
    End Sub

    ''' <summary>
    ''' The two schedule import sources are recorded as separate fixed SRAImport actions, here and
    ''' in the method below.
    ''' </summary>
    Public Sub RecordEvent_SRA_Import_MS_Project(ByVal p_FileExtension As String)
        RecordEventSimple(CategoryText(Category.SRAImport), "MSProject")
    End Sub

    Public Sub RecordEvent_SRA_Import_Primavera(ByVal p_FileExtension As String)
        RecordEventSimple(CategoryText(Category.SRAImport), "Primavera")
    End Sub

    ''' <summary>
    ''' Buckets the share of tasks with issues into below 0.1, up to 0.5, and above. For 3 issues in
    ''' 40 tasks, 0.075 gives LessThan10PctOfTasksHaveIssues. For 20 in 40, exactly 0.5 falls in
    ''' 10To50PctOfTasksHaveIssues. For 21 in 40, 0.525 gives MoreThan50PctOfTasksHaveIssues.
    ''' </summary>
    Public Sub RecordEvent_SRA_Schedule_Audit_tasks_have_Issues(p_TaskCount As Integer, p_TaskIssuesCount As Integer)
        ' Nothing is recorded unless both counts are positive. This keeps the division below away
        ' from a zero task count, and an audit with no issues sends no event.
        If p_TaskIssuesCount > 0 And p_TaskCount > 0 Then
            ' VB's / on two Integers yields a Double, so the ratio keeps its fraction instead of
            ' truncating.
            Dim p_PercentageTasksHaveIssues As Double = p_TaskIssuesCount / p_TaskCount

            If p_PercentageTasksHaveIssues < 0.1 Then
                RecordEventSimple(CategoryText(Category.SRAScheduleAudit), "LessThan10PctOfTasksHaveIssues")
            ElseIf p_PercentageTasksHaveIssues <= 0.5 Then
                RecordEventSimple(CategoryText(Category.SRAScheduleAudit), "10To50PctOfTasksHaveIssues")
            Else
                RecordEventSimple(CategoryText(Category.SRAScheduleAudit), "MoreThan50PctOfTasksHaveIssues")
            End If
        End If
    End Sub


    Public Sub RecordEvent_SRA_Settings_Use_Percent_Complete(p_UsePercentComplete As Boolean)

    End Sub

    Public Sub RecordEvent_SRA_Settings_Calculate_Critical_Index(p_UseCalculateCriticalIndex As Boolean)

    End Sub

    Public Sub RecordEvent_SRA_Settings_Calculate_Cost_Calculation(p_UseCalculateCostCalculation As Boolean)

    End Sub

    Public Sub RecordEvent_SRA_Simulation_Models(p_TaskCount As Integer, p_SummaryTaskCount As Integer, p_LinkCount As Integer, p_ResourceCount As Integer, p_SimulationRuntime As TimeSpan)

    End Sub

    Public Sub RecordEvent_SRA_Setup_And_Simulation_Models(p_TaskCount As Integer, p_SummaryTaskCount As Integer, p_LinkCount As Integer, p_ResourceCount As Integer, p_TotalSimulationRuntime As TimeSpan)

    End Sub

    ''' <summary>
    ''' Buckets the resource count: up to 20 is Small, 21 to 100 Medium, above 100 Large. Cases are
    ''' checked in order, so 100 matches &lt;= 100 and 101 falls to Case Else. Zero or negative
    ''' counts land in Small.
    ''' </summary>
    Public Sub RecordEvent_SRA_Import_Number_of_Resources(p_ResourceCount As Integer)
        Select Case p_ResourceCount
            Case <= 20
                RecordEventSimple(CategoryText(Category.SRAImport), "SmallNumberOfResources")

            Case <= 100
                RecordEventSimple(CategoryText(Category.SRAImport), "MediumNumberOfResources")

            Case Else
                RecordEventSimple(CategoryText(Category.SRAImport), "LargeNumberOfResources")

        End Select
    End Sub

    Public Sub RecordEvent_SRA_Simulation_Active_SRA_Models(p_ModelCount As Integer)

    End Sub

    Public Sub RecordEvent_SRA_Simulation_Default_Finish_to_Start_Relationship(p_TaskCount As Integer, p_FinishToStartCount As Integer)

    End Sub

    Public Sub RecordEvent_SRA_Relationship_Start_to_Start_Relationships(p_TaskCount As Integer, p_StartToStartCount As Integer)

    End Sub

    Public Sub RecordEvent_SRA_Relationship_Finish_to_Finish_Relationships(p_TaskCount As Integer, p_FinishToFinishCount As Integer)

    End Sub

    Public Sub RecordEvent_SRA_Relationship_Start_to_Finish_Relationships(p_TaskCount As Integer, p_StartToFinishCount As Integer)

    End Sub

    Public Sub RecordEvent_SRA_Simulation_Non_Flat_WorkCountour_in_Progress_Tasks(p_TaskCount As Integer, p_NonFlatWorkContourInProgressCount As Integer)

    End Sub

    Public Sub RecordEvent_SRA_Simulation_InProgress_Tasks(p_TaskCount As Integer, p_InProgressTaskCount As Integer)

    End Sub

    Public Sub RecordEvent_SRA_Model_Usage_AddCost(p_UsageRatio As Double)

    End Sub

    Public Sub RecordEvent_SRA_Model_Usage_DelayStart(p_UsageRatio As Double)

    End Sub

    Public Sub RecordEvent_SRA_Model_Usage_ManualDistribution(p_UsageRatio As Double)

    End Sub

    Public Sub RecordEvent_SRA_Model_Usage_Truncation(p_UsageRatio As Double)

    End Sub

    ''' <summary>
    ''' Records SRAModel/CopySpecial, under the same category as CopyPasteTasks.
    ''' </summary>
    Public Sub RecordEvent_SRA_Model_CopySpecial()
        RecordEventSimple(CategoryText(Category.SRAModel), "CopySpecial")
    End Sub

    ''' <summary>
    ''' Three SRASettings actions record which layout setting changed: group rows, group columns or
    ''' visible columns.
    ''' </summary>
    Public Sub RecordEvent_SRA_Settings_GroupRowsChanged()
        RecordEventSimple(CategoryText(Category.SRASettings), "GroupRowsChanged")
    End Sub

    Public Sub RecordEvent_SRA_Settings_GroupColumnsChanged()
        RecordEventSimple(CategoryText(Category.SRASettings), "GroupColumnsChanged")
    End Sub

    Public Sub RecordEvent_SRA_Settings_VisibleColumnsChanged()
        RecordEventSimple(CategoryText(Category.SRASettings), "VisibleColumnsChanged")
    End Sub

    ''' <summary>
    ''' The probabilistic Gantt report is recorded under SRAProbabilisticData with the action
    ''' Create, not under the SRAProbabilisticGantt category.
    ''' </summary>
    Public Sub RecordEvent_SRA_Reports_CreateProbabilisticGanttReport()
        RecordEventSimple(CategoryText(Category.SRAProbabilisticData), "Create")
    End Sub

#End Region

#Region "Reports"
    ''' <summary>
    ''' Shares the ReportsCreate category text with RecordEvent_Reports_Create, with the fixed
    ''' action Template.
    ''' </summary>
    Public Sub RecordEvent_Reports_CreateTemplate()
        RecordEventSimple(CategoryText(Category.Reports), "Template")
    End Sub
#End Region

#Region "Export to BI"
    ''' <summary>
    ''' Passes only the category, "ExportResultsToBI", leaving the action to RecordEventSimple's
    ''' optional parameter.
    ''' </summary>
    Public Sub RecordEventExportToBI()
        RecordEventSimple(CategoryText(Category.ExportToBI))
    End Sub
#End Region

#Region "WhatIf"
    ''' <summary>
    ''' WhatIf events use the WhatIf category with underscore-separated actions such as
    ''' Auto_Assign_Inputs; settings edits use the separate WhatIf_Settings text.
    ''' </summary>
    Public Sub RecordEvent_WhatIfAddAutoInputs()
        RecordEventSimple(CategoryText(Category.WhatIf), "Auto_Assign_Inputs")
    End Sub

    Public Sub RecordEvent_WhatIfRemoveAutoInputs()
        RecordEventSimple(CategoryText(Category.WhatIf), "Remove_Auto_Assigned_Inputs")
    End Sub

    Public Sub RecordEvent_WhatIFSettingsEdit()
        RecordEventSimple(CategoryText(Category.WhatIfSettings), "Edit")
    End Sub

    ''' <summary>
    ''' Data_View and Multi_Data_View below are both WhatIf actions, so single and multiple data
    ''' views are told apart only by action.
    ''' </summary>
    Public Sub RecordEvent_WhatIfDataView()
        RecordEventSimple(CategoryText(Category.WhatIf), "Data_View")
    End Sub

    Public Sub RecordEvent_WhatIFMultiDataView()
        RecordEventSimple(CategoryText(Category.WhatIf), "Multi_Data_View")
    End Sub

    ''' <summary>
    ''' Begins a trace command around the WhatIf simulation. This records the total length of a simulation
    ''' </summary>
    Public Sub RecordEvent_WhatIf_Run(p_TelemetryCustomData As Dictionary(Of String, String))
        ' Opens a trace keyed by "WhatIf_Analysis"; RecordEvent_WhatIf_Completed passes the same
        ' text to StopTrace. Unlike the Simulate trace, no cancel method is defined for this one.
        StartTrace(CategoryText(Category.WhatIfAnalysis), p_TelemetryCustomData)
    End Sub

    Public Sub RecordEvent_WhatIf_Completed(p_TelemetryCustomData As Dictionary(Of String, String))
        ' Closes the WhatIf_Analysis trace; the custom data parameter is required here, not
        ' optional as in RecordEvent_Simulate_Completed.
        StopTrace(CategoryText(Category.WhatIfAnalysis), p_TelemetryCustomData)
    End Sub
#End Region

#Region "All Events"

    ''' <summary>
    ''' Maps each category to the text that is recorded. Most cases return the enum name, but Fit
    ''' gives DistributionFitting, Reports gives ReportsCreate and ExportToBI gives
    ''' ExportResultsToBI. Seven members have no case and reach Case Else: the four SRARelationship
    ''' members, SRASetupAndSimulation, SRASimulation and SRAWorkContour.
    ''' </summary>
    Private Function CategoryText(ByVal p_Category As Category) As String
        Select Case p_Category
            Case Category.BrowseWindow
                Return "BrowseWindow"
            Case Category.Correlation
                Return "Correlation"
            Case Category.DataWindow
                Return "DataWindow"
            Case Category.DefineCorrelation
                Return "DefineCorrelation"
            Case Category.DefineDistribution
                Return "DefineDistribution"
            Case Category.DefineTimeSeries
                Return "DefineTimeSeries"
            Case Category.DetailsWindow
                Return "DetailsWindow"
            Case Category.Distribution
                Return "Distribution"
            Case Category.DistributionArtist
                Return "DistributionArtist"
            Case Category.Filters
                Return "Filters"
            Case Category.Fit
                Return "DistributionFitting"
            Case Category.FitCopula
                Return "CopulaFitting"
            Case Category.FitCopulaResults
                ' FitCopulaResults and FitResults return spaced phrases, unlike the neighbouring
                ' fitting categories.
                Return "Fit Copula Results"
            Case Category.FitManager
                Return "FitManager"
            Case Category.FitResults
                Return "Fit Results"
            Case Category.Help
                Return "Help"
            Case Category.InsertFunction
                Return "InsertFunction"
            Case Category.ModelList
                Return "ModelList"
            Case Category.Optimize
                Return "Optimize"
            Case Category.OptimizeConstraintSolver
                Return "OptimizeConstraintSolver"
            Case Category.OptimizeModel
                Return "OptimizeModel"
            Case Category.OptimizeReports
                Return "OptimizeReports"
            Case Category.OptimizeSettings
                Return "OptimizeSettings"
            Case Category.OptimizeWatcher
                Return "OptimizeWatcher"
            Case Category.Output
                Return "Output"
            Case Category.Preferences
                Return "Preferences"
            Case Category.Reports
                Return "ReportsCreate"
            Case Category.ResultsSummaryWindow
                Return "ResultsSummaryWindow"
            Case Category.ScatterWindow
                Return "ScatterWindow"
            Case Category.ScenariosWindow
                Return "ScenariosWindow"
            Case Category.SensitivityWindow
                Return "SensitivityWindow"
            Case Category.Simulate
                Return "Simulate"
            Case Category.SimulationSettings
                Return "SimulationSettings"
            Case Category.Swap
                Return "Swap"
            Case Category.TimeSeries
                Return "TimeSeries"
            Case Category.TimeSeriesFit
                Return "TimeSeriesFitting"
            Case Category.TimeSeriesResults
                Return "TimeSeriesResults"
            Case Category.TrendWindow
                Return "TrendWindow"
            Case Category.Utilities
                Return "Utilities"
            Case Category.XDK
                Return "XDK"
            Case Category.Dtools
                Return "Dtools"
            Case Category.GoalSeek
                Return "GoalSeek"
            Case Category.AdvancedSensitivity
                Return "AdvancedSensitivity"
            Case Category.StressAnalysis
                Return "StressAnalysis"
            Case Category.GraphingPreferences
                Return "GraphingPreferences"
            Case Category.SRAModel_UsageAddCost
                ' The four SRA usage categories return spaced phrases rather than their enum
                ' names.
                Return "SRA Model - Add Cost Usage"
            Case Category.SRAModel_UsageDelayStart
                Return "SRA Model - Delay Start Usage"
            Case Category.SRAModel_UsageManualDistribution
                Return "SRA Model - Manual Distribution Usage"
            Case Category.SRAModel_UsageTruncation
                Return "SRA Model - Truncation Usage"
            Case Category.SRAImport
                Return "SRAImport"
            Case Category.SRAScheduleAudit
                Return "SRAScheduleAudit"
            Case Category.SRAModifyModel
                Return "SRAModifyModel"
            Case Category.SRAModel
                Return "SRAModel"
            Case Category.SRAClearModel
                Return "SRAClearModel"
            Case Category.SRASettings
                Return "SRASettings"
            Case Category.SRAStandardGantt
                Return "SRAStandardGantt"
            Case Category.SRAProbabilisticGantt
                Return "SRAProbabilisticGantt"
            Case Category.SRAGraphingPreferences
                Return "SRAGraphingPreferences"
            Case Category.SRAGraphingOptions
                Return "SRAGraphingOptions"
            Case Category.SRAProbabilisticData
                Return "SRAProbabilisticData"
            Case Category.WhatIf
                Return "WhatIf"
            Case Category.WhatIfSettings
                ' The WhatIf settings and analysis texts use underscores, while the plain WhatIf
                ' category stays "WhatIf".
                Return "WhatIf_Settings"
            Case Category.WhatIfAnalysis
                Return "WhatIf_Analysis"
            Case Category.Predict
                Return "Predict"
            Case Category.ExportToBI
                Return "ExportResultsToBI"
            Case Else
                ' Fallback for members without a case: the enum name is passed to
                ' StringUtil.SplitWordsToPhrase, so for these members the recorded text changes if
                ' the member is renamed.
                Return StringUtil.SplitWordsToPhrase(p_Category.ToString())
        End Select
    End Function

#End Region

#Region "Predict"
    ''' <summary>
    ''' Predict/Import and Predict/Upload share the Predict category and differ only by action.
    ''' </summary>
    Public Sub RecordEvent_PredictImport()
        RecordEventSimple(CategoryText(Category.Predict), "Import")
    End Sub

    Public Sub RecordEvent_PredictUpload()
        RecordEventSimple(CategoryText(Category.Predict), "Upload")
    End Sub
#End Region
End Class
