' Holds every choice made when setting up a report over simulation results in Excel: the report
' type and its layout subtype, which simulations, inputs, outputs and worksheet ranges to use, and
' how distributions are graphed. Most settings are kept once per report type, and routing
' properties such as SelectedExcelRange, SelectedSimulations and DistributionDisplayFormat read
' and write the store that matches the current ReportType, so ReportType must be set before those
' properties are used. Both constructors capture the context and then call SetDefaults, which
' builds every list and seeds graph formats from the context's preferences. Simulation indices are
' trimmed to completed runs only when they are read, not when they are stored.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation

Partial Public Class ReportSetup
    ''' <summary>
    ''' Supplies preferences, the Excel application and the simulation results. SetDefaults reads
    ''' its Preferences and passes it to new settings objects, so it must be assigned before
    ''' SetDefaults runs, as both constructors do.
    ''' </summary>
    Private m_Context As RiskContext
    ''' <summary>
    ''' Exposed as ReportName. SetDefaults substitutes "RiskReportSetup" only when this is still
    ''' Nothing, so a name given to a constructor survives the reset.
    ''' </summary>
    Private m_ReportSetupName As String
    ''' <summary>
    ''' SetDefaults starts every setup with Excel as the destination and a new workbook as the
    ''' target.
    ''' </summary>
    Private m_ReportDestination As DT.Reporting.ReportDestinationType
    Private m_ReportExcelWorkbookType As DT.Reporting.ReportExcelWorkbookType
    ''' <summary>
    ''' Both of these start at None after SetDefaults and are plain stored values with no routing.
    ''' </summary>
    Private m_ReportSimulationsType As ReportSimulationsType
    Private m_ReportOutputsType As ReportOutputsType
    ''' <summary>
    ''' Base report file name; SetDefaults resets it to "RiskReport".
    ''' </summary>
    Private m_ReportFileName As String
    ''' <summary>
    ''' The key that every type-routed property switches on, including SelectedExcelRange,
    ''' SelectedSimulations, DistributionDisplayFormat and ReportUniversalLayoutStyle. SetDefaults
    ''' leaves it alone, so each constructor sets it after the reset.
    ''' </summary>
    Private m_ReportType As ReportType
    ''' <summary>
    ''' Kept apart from m_ReportType; nothing here copies one into the other.
    ''' </summary>
    Private m_SavedReportType As ReportType

    ''' <summary>
    ''' The inputs and outputs a report shows in bold; the report clears them once it is laid out.
    ''' </summary>
    Public ReadOnly Property BoldInputs As New List(Of SimulatedResult)
    Public ReadOnly Property BoldOutputs As New List(Of SimulatedResult)

    ''' <summary>
    ''' Distribution format for OutputsV8 reports. GetDistributionFormatForReportType also returns
    ''' it for report types that have no format of their own.
    ''' </summary>
    Private m_DistributionDisplayFormat As DistDisplayFormat
    ''' <summary>
    ''' Seeded from the context's preferred sensitivity method.
    ''' </summary>
    Private m_SensitivityTornadoFormat As SensitivityTornadoFormat
    ''' <summary>
    ''' Cumulative overlay for output reports. Like the other overlay fields, it has its own
    ''' property and is not routed by ReportType.
    ''' </summary>
    Private m_CumulativeOverlayFormat As DistSecondaryAxisOverlay

    ''' <summary>
    ''' Format and overlay for InputsV8 reports, seeded from the same preferences as the output
    ''' pair.
    ''' </summary>
    Private m_DistributionDisplayFormatInputs As DistDisplayFormat
    Private m_CumulativeOverlayFormatInputs As DistSecondaryAxisOverlay

    ''' <summary>
    ''' Format and overlay for DetailedStatisticsV8 reports.
    ''' </summary>
    Private m_DistributionDisplayFormatDetails As DistDisplayFormat
    Private m_CumulativeOverlayFormatDetails As DistSecondaryAxisOverlay

    ''' <summary>
    ''' Format and overlay for SummaryStatisticsV8 reports.
    ''' </summary>
    Private m_DistributionDisplayFormatSummary As DistDisplayFormat
    Private m_CumulativeOverlayFormatSummary As DistSecondaryAxisOverlay

    ''' <summary>
    ''' Tornado format kept for sensitivity reports, seeded from the same preference as
    ''' m_SensitivityTornadoFormat.
    ''' </summary>
    Private m_SensitivityTornadoFormatSensitivity As SensitivityTornadoFormat

    ''' <summary>
    ''' SetDefaults resets this to LegacyQuickReportV7. It is a stored value, separate from the
    ''' computed ReportUniversalLayoutStyle property.
    ''' </summary>
    Private m_ReportLayoutStyle As DT.Reporting.ReportLayoutStyle
    Private m_ReportUniversalLayoutStyle As DT.Reporting.ReportUniversalLayoutStyle

    ''' <summary>
    ''' Plain counts that start at zero; nothing in this class derives them from the reference
    ''' lists.
    ''' </summary>
    Private m_NumberOfSimulations As Integer
    Private m_NumberOfOutputs As Integer
    Private m_NumberOfInputs As Integer

    ''' <summary>
    ''' General output and input reference lists. These are the lists that
    ''' OutputResultByIndexAndSimNumber and InputResultByIndexAndSimNumber index into, and they are
    ''' exposed as OutputResultsRef and InputResultsRef.
    ''' </summary>
    Private m_OutputResultRefs As List(Of SimulatedResultReference)
    Private m_InputResultRefs As List(Of SimulatedResultReference)

    ''' <summary>
    ''' Output/input reference pairs follow, one pair per report type (Outputs, Inputs, Summary,
    ''' Details, Sensitivity, Scenarios). Each pair is created empty by SetDefaults, so every type
    ''' keeps its own selection.
    ''' </summary>
    Private m_OutputResultRefsOutputs As List(Of SimulatedResultReference)
    Private m_InputResultRefsOutputs As List(Of SimulatedResultReference)

    ''' <summary>
    ''' The fields carry the spelling "Intputs" while their properties are named
    ''' OutputResultRefsInputs and InputResultRefsInputs.
    ''' </summary>
    Private m_OutputResultRefsIntputs As List(Of SimulatedResultReference)
    Private m_InputResultRefsIntputs As List(Of SimulatedResultReference)

    Private m_OutputResultRefsSummary As List(Of SimulatedResultReference)
    Private m_InputResultRefsSummary As List(Of SimulatedResultReference)

    Private m_OutputResultRefsDetails As List(Of SimulatedResultReference)
    Private m_InputResultRefsSDetails As List(Of SimulatedResultReference)

    Private m_OutputResultRefsSensitivity As List(Of SimulatedResultReference)
    Private m_InputResultRefsSensitivity As List(Of SimulatedResultReference)

    Private m_OutputResultRefsScenarios As List(Of SimulatedResultReference)
    Private m_InputResultRefsScenarios As List(Of SimulatedResultReference)

    ''' <summary>
    ''' SetDefaults does not create the simulation-data reference lists, so they stay Nothing until
    ''' assigned through SimulationDataOutputResultsRef or SimulationDataInputResultsRef.
    ''' </summary>
    Private m_SimulationDataOutputResultRefs As List(Of SimulatedResultReference)
    Private m_SimulationDataInputResultRefs As List(Of SimulatedResultReference)

    Private m_SelectionMode As ReportSelectionMode
    ''' <summary>
    ''' Selection mode per report type. SetDefaults sets each to All, and
    ''' SetSelectedRangeForReportType puts a type back to All whenever its range is cleared to
    ''' Nothing.
    ''' </summary>
    Private m_SelectedOutputMode As ReportSelectionMode
    Private m_SelectedInputMode As ReportSelectionMode
    Private m_SelectedSummaryMode As ReportSelectionMode
    Private m_SelectedDetailsMode As ReportSelectionMode
    Private m_SelectedSensitivityMode As ReportSelectionMode
    Private m_SelectedScenariosMode As ReportSelectionMode
    Private m_SelectedSimulationDataMode As ReportSelectionMode

    ''' <summary>
    ''' Statistics and index lists; SetDefaults creates each empty.
    ''' </summary>
    Private m_StatsList As List(Of ReportStatsType)
    Private m_InputsList As List(Of Integer)
    Private m_OutputsList As List(Of Integer)

    ''' <summary>
    ''' These flags mark which report kinds take part in a multiple report. SetDefaults sets them
    ''' all False when m_ForXDK is True and all True otherwise. GetNumberOfMultipleSelected counts
    ''' seven of them.
    ''' </summary>
    Private m_MultiOutputReports As Boolean
    Private m_MultiInputReports As Boolean
    Private m_MultiSummaryOutputResults As Boolean
    Private m_MultiSummaryInputResults As Boolean
    Private m_MultiSummaryStatisticsFunctions As Boolean
    Private m_MultiDetailedStatistics As Boolean
    Private m_MultiSensitivities As Boolean
    Private m_MultiScenarios As Boolean
    ''' <summary>
    ''' SetDefaults does not assign m_MultiTemplate, so it stays False until MultiTemplate is set.
    ''' </summary>
    Private m_MultiTemplate As Boolean
    Private m_MultiSimulationData As Boolean

    ''' <summary>
    ''' Layout subtype per report type. ReportUniversalLayoutStyle combines the current ReportType
    ''' with the matching subtype, so changing a subtype changes the computed layout at once.
    ''' </summary>
    Private m_ReportOutputsSubType As ReportOutputsSubType
    Private m_ReportInputsSubType As ReportInputsSubType
    Private m_ReportSummarySubType As ReportSummarySubType
    Private m_ReportDetailsSubType As ReportDetailsSubType
    Private m_ReportSensitivitiesSubType As ReportSensitivitiesSubType
    Private m_ReportScenariosSubType As ReportScenariosSubType
    Private m_ReportSimulationDataSubType As ReportSimulationDataSubType

    ''' <summary>
    ''' SetDefaults sets m_MultipleReports to False and both graph-inclusion flags to True.
    ''' </summary>
    Private m_MultipleReports As Boolean
    Private m_IncludeGraphsDetails As Boolean
    Private m_IncludeGraphsSummary As Boolean

    'Excel
    Private m_ExcelRange As Microsoft.Office.Interop.Excel.Range
    ''' <summary>
    ''' Worksheet ranges chosen per report type. Nothing means no range has been picked for that
    ''' type; SetDefaults clears all of them.
    ''' </summary>
    Private m_ExcelRangeOutputs() As Microsoft.Office.Interop.Excel.Range
    Private m_ExcelRangeInputs() As Microsoft.Office.Interop.Excel.Range
    Private m_ExcelRangeSummary() As Microsoft.Office.Interop.Excel.Range
    Private m_ExcelRangeDetails() As Microsoft.Office.Interop.Excel.Range
    Private m_ExcelRangeSensitivity() As Microsoft.Office.Interop.Excel.Range
    Private m_ExcelRangeScenarios() As Microsoft.Office.Interop.Excel.Range
    Private m_ExcelRangeSimulationData() As Microsoft.Office.Interop.Excel.Range

    'EF Scenarios Analysis
    Private m_ScenariosAnalysisSettings As ScenarioSettings

    ''' <summary>
    ''' Two sensitivity settings objects, one general and one for outputs. Each is built from
    ''' m_Context by SetDefaults.
    ''' </summary>
    Private m_SensitivitySettings As SensitivitySettings
    Private m_SensitivitySettingsOutputs As SensitivitySettings
    'automatically generate reports
    Private m_AutomaticallyGenerateReports As Boolean
    ''' <summary>
    ''' Name paired with AutomaticallyGenerateReports, which SetDefaults turns off.
    ''' </summary>
    Private m_AutomaticReportName As String
    'excel worksheet pages
    Private m_ExcelWorksheetPages As List(Of ExcelPage)
    'simulations on which report is shown
    Private m_SelectedSimulationsOutputs As List(Of Integer)
    ''' <summary>
    ''' Simulation index lists per report type. Each starts as {0}. The indices are compared against
    ''' the completed-simulation count, so they count from zero.
    ''' </summary>
    Private m_SelectedSimulationsInputs As List(Of Integer)
    Private m_SelectedSimulationsDetails As List(Of Integer)
    Private m_SelectedSimulationsSummary As List(Of Integer)
    Private m_SelectedSimulationsSensitivities As List(Of Integer)
    Private m_SelectedSimulationsScenarios As List(Of Integer)
    ''' <summary>
    ''' Simulation selection for MultipleV8. It has no property of its own and is reached only
    ''' through SelectedSimulations while ReportType is MultipleV8.
    ''' </summary>
    Private m_MultipleSelectedSimulation As List(Of Integer)
    Private m_SelectedSimulationsSimulationData As List(Of Integer)

    ''' <summary>
    ''' Whether the finished report is opened; SetDefaults turns it on.
    ''' </summary>
    Private m_OpenGeneratedReport As Boolean
    Private m_NonExcelReportFilePath As String

    ''' <summary>
    ''' Time-series band statistics, seeded from the context's trend centerline and trend range
    ''' preferences.
    ''' </summary>
    Private m_CenterlineStatistic As SummaryGraphCenterlineStatistic 'Timeseries
    Private m_InnerBandStatistic As SummaryGraphRange 'Timeseries
    Private m_OuterBandStatistic As SummaryGraphRange 'Timeseries

    ''' <summary>
    ''' m_GenerateReport starts True. m_ForXDK is set only by the second constructor, before
    ''' SetDefaults reads it.
    ''' </summary>
    Private m_GenerateReport As Boolean
    Private m_ForXDK As Boolean = False

    ''' <summary>
    ''' The workbook the report is built from. It is set by the constructors and is read-only from
    ''' outside.
    ''' </summary>
    Private m_SourceWorkbook As Microsoft.Office.Interop.Excel.Workbook
    ''' <summary>
    ''' Simulation-data report options; SetDefaults sets both to False.
    ''' </summary>
    Private m_SimulationDataIncludeFiltersErrorsSummary As Boolean
    Private m_SimulationDataIncludeGraphs As Boolean

    ''' <summary>
    ''' Builds a setup for the current active workbook, with OutputsV8 as the report type and all
    ''' multi-report flags on, because m_ForXDK keeps its False default.
    ''' </summary>
    Public Sub New(p_Context As RiskContext, p_SetupName As String)
        m_ReportSetupName = p_SetupName
        m_Context = p_Context
        'EF
        _HasSimulationResults = False

        ' Without results on the context, WorkbookHasResults is not called and the flag stays
        ' False.
        If p_Context.SimulationResults IsNot Nothing Then
            _HasSimulationResults = p_Context.SimulationResults.WorkbookHasResults(p_Context.ExcelApplication.ActiveWorkbook)
        End If
        ' The reference is taken once here; HasSimulationResults and SimulationSettings are not
        ' refreshed later.
        _SimulationSettings = p_Context.SimulationSettings
        ' SetDefaults needs m_Context and m_ReportSetupName, so it must come after the two
        ' assignments above.
        SetDefaults()
        ' SetDefaults does not touch the report type, so this line alone fixes the starting type.
        Me.m_ReportType = ReportType.OutputsV8
        ' The workbook active at construction time becomes the source; later workbook switches in
        ' Excel do not change it.
        m_SourceWorkbook = m_Context.ExcelApplication.ActiveWorkbook

    End Sub
    ''' <summary>
    ''' Builds a setup for a given workbook and report type. When p_ForXDK is True, SetDefaults
    ''' turns every multi-report flag off.
    ''' </summary>
    Public Sub New(p_Context As RiskContext, p_SetupName As String, p_ReportType As ReportType, p_SourceWorkbook As Microsoft.Office.Interop.Excel.Workbook, Optional p_ForXDK As Boolean = False)
        m_ReportSetupName = p_SetupName
        m_Context = p_Context
        ' This must be assigned before SetDefaults, which branches on m_ForXDK to set the
        ' multi-report flags.
        m_ForXDK = p_ForXDK
        m_SourceWorkbook = p_SourceWorkbook
        'EF
        _HasSimulationResults = False
        ' Results are looked up the same way as in the other constructor, through the context's
        ' Excel application.
        If p_Context.SimulationResults IsNot Nothing Then
            _HasSimulationResults = p_Context.SimulationResults.WorkbookHasResults(p_Context.ExcelApplication.ActiveWorkbook)

        End If
        _SimulationSettings = p_Context.SimulationSettings
        ' This reset runs after the context, name and flag are in place and before the report type
        ' is applied.
        SetDefaults()
        Me.m_ReportType = p_ReportType
    End Sub

    ''' <summary>
    ''' When True, reports are produced automatically under AutomaticReportName; SetDefaults sets it
    ''' to False.
    ''' </summary>
    Property AutomaticallyGenerateReports() As Boolean
        Get
            Return m_AutomaticallyGenerateReports
        End Get
        Set(value As Boolean)
            m_AutomaticallyGenerateReports = value
        End Set
    End Property
    Property AutomaticReportName() As String
        Get
            Return m_AutomaticReportName
        End Get
        Set(value As String)
            m_AutomaticReportName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the ScenarioSettings object SetDefaults built for this setup. The setter replaces
    ''' the whole object rather than copying values into it.
    ''' </summary>
    Property ScenariosAnalysisSetting As ScenarioSettings
        Get
            Return m_ScenariosAnalysisSettings
        End Get
        Set(value As ScenarioSettings)
            m_ScenariosAnalysisSettings = value
        End Set
    End Property
    ''' <summary>
    ''' Settings objects built from the context by SetDefaults. Assigning replaces the object that
    ''' later code reads.
    ''' </summary>
    Property SensitivitySettings() As SensitivitySettings
        Get
            Return m_SensitivitySettings
        End Get
        Set(value As SensitivitySettings)
            m_SensitivitySettings = value
        End Set
    End Property
    Property SensitivitySettingsOutputs() As SensitivitySettings
        Get
            Return m_SensitivitySettingsOutputs
        End Get
        Set(value As SensitivitySettings)
            m_SensitivitySettingsOutputs = value
        End Set
    End Property

    ''' <summary>
    ''' Routes to the range array of the current ReportType. For a type with no array of its own,
    ''' the getter returns the outputs array and the setter stores nothing. Unlike
    ''' SetSelectedRangeForReportType, assigning Nothing here leaves the selection mode unchanged.
    ''' </summary>
    Property SelectedExcelRange() As Microsoft.Office.Interop.Excel.Range()
        Get
            Select Case ReportType
                Case ReportType.OutputsV8
                    Return m_ExcelRangeOutputs
                Case ReportType.InputsV8
                    Return m_ExcelRangeInputs
                Case ReportType.SummaryStatisticsV8
                    Return m_ExcelRangeSummary
                Case ReportType.DetailedStatisticsV8
                    Return m_ExcelRangeDetails
                Case ReportType.SensitivitiesV8
                    Return m_ExcelRangeSensitivity
                Case ReportType.ScenariosV8
                    Return m_ExcelRangeScenarios
                Case ReportType.SimulationData
                    Return m_ExcelRangeSimulationData
                ' For example, reading this while ReportType is MultipleV8 returns
                ' m_ExcelRangeOutputs.
                Case Else
                    Return m_ExcelRangeOutputs
            End Select

        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range())

            Select Case ReportType
                Case ReportType.OutputsV8
                    m_ExcelRangeOutputs = value

                Case ReportType.InputsV8
                    m_ExcelRangeInputs = value

                Case ReportType.SummaryStatisticsV8
                    m_ExcelRangeSummary = value

                Case ReportType.DetailedStatisticsV8
                    m_ExcelRangeDetails = value


                Case ReportType.SensitivitiesV8
                    m_ExcelRangeSensitivity = value


                Case ReportType.ScenariosV8
                    m_ExcelRangeScenarios = value

                Case ReportType.SimulationData
                    m_ExcelRangeSimulationData = value

            End Select

        End Set
    End Property

    ''' <summary>
    ''' These flags default to True through SetDefaults.
    ''' </summary>
    Property IncludeGraphsSummary() As Boolean
        Get
            Return m_IncludeGraphsSummary
        End Get
        Set(value As Boolean)
            m_IncludeGraphsSummary = value
        End Set
    End Property
    Property IncludeGraphsDetails() As Boolean
        Get
            Return m_IncludeGraphsDetails
        End Get
        Set(value As Boolean)
            m_IncludeGraphsDetails = value
        End Set
    End Property


    ''' <summary>
    ''' Subtype properties feed ReportUniversalLayoutStyle. For example, setting SubTypeOutputs to
    ''' SummaryTables while ReportType is OutputsV8 makes the layout OutputsLargeTables.
    ''' </summary>
    Property SubTypeOutputs() As ReportOutputsSubType
        Get
            Return Me.m_ReportOutputsSubType
        End Get
        Set(ByVal Value As ReportOutputsSubType)
            Me.m_ReportOutputsSubType = Value
        End Set
    End Property
    Property SubTypeInputs() As ReportInputsSubType
        Get
            Return Me.m_ReportInputsSubType
        End Get
        Set(ByVal Value As ReportInputsSubType)
            Me.m_ReportInputsSubType = Value
        End Set
    End Property
    Property SubTypeSummary() As ReportSummarySubType
        Get
            Return Me.m_ReportSummarySubType
        End Get
        Set(ByVal Value As ReportSummarySubType)
            Me.m_ReportSummarySubType = Value
        End Set
    End Property
    Property SubTypeDetails() As ReportDetailsSubType
        Get
            Return Me.m_ReportDetailsSubType
        End Get
        Set(ByVal Value As ReportDetailsSubType)
            Me.m_ReportDetailsSubType = Value
        End Set
    End Property
    Property SubTypeSensitivities() As ReportSensitivitiesSubType
        Get
            Return Me.m_ReportSensitivitiesSubType
        End Get
        Set(ByVal Value As ReportSensitivitiesSubType)
            Me.m_ReportSensitivitiesSubType = Value
        End Set
    End Property
    Property SubTypeScenarios() As ReportScenariosSubType
        Get
            Return Me.m_ReportScenariosSubType
        End Get
        Set(ByVal Value As ReportScenariosSubType)
            Me.m_ReportScenariosSubType = Value
        End Set
    End Property
    Property SubTypeSimulationData() As ReportSimulationDataSubType
        Get
            Return Me.m_ReportSimulationDataSubType
        End Get
        Set(ByVal Value As ReportSimulationDataSubType)
            Me.m_ReportSimulationDataSubType = Value
        End Set
    End Property

    ''' <summary>
    ''' The list starts empty after SetDefaults. The getter hands out the list itself, so pages
    ''' added by callers land in this setup.
    ''' </summary>
    Property ExcelPages() As List(Of ExcelPage)
        Get
            Return Me.m_ExcelWorksheetPages
        End Get
        Set(ByVal value As List(Of ExcelPage))
            Me.m_ExcelWorksheetPages = value
        End Set
    End Property

    ''' <summary>
    ''' Describes one generated worksheet. Because it is a Structure, reading an item from
    ''' ExcelPages gives a copy, so changing a field means writing the changed value back into the
    ''' list.
    ''' </summary>
    Structure ExcelPage
        Public ExcelSheetName As String
        Public ExcelSheetIsLandscape As Boolean
        Public RequirePostDevExUpdate As Boolean
        Public SimulationIndex As Integer
        Public IsOutputReport As Boolean
        Public IsOptimizationReport As Boolean
        Public IsSRAReport As Boolean
        Public OptIsLogReport As Boolean
        Public ReportTitle As String
        Public ModelName As String
        Public ProjectName As String
        Public OptIDForEvLogReadRecordVB As Integer
        Public OptIsEFResult As Boolean
    End Structure

    ''' <summary>
    ''' The general lists that the index-lookup functions read. Replacing them changes what p_Index
    ''' refers to in those functions.
    ''' </summary>
    Property InputResultsRef() As List(Of SimulatedResultReference)
        Get
            Return Me.m_InputResultRefs
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_InputResultRefs = Value
        End Set
    End Property
    Property OutputResultsRef() As List(Of SimulatedResultReference)
        Get
            Return Me.m_OutputResultRefs
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_OutputResultRefs = Value
        End Set
    End Property
    ''' <summary>
    ''' Per-type reference lists follow. Each getter returns the stored list itself, so a caller's
    ''' Add or Clear changes this setup directly.
    ''' </summary>
    Property OutputResultRefsOutputs() As List(Of SimulatedResultReference)
        Get
            Return Me.m_OutputResultRefsOutputs
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_OutputResultRefsOutputs = Value
        End Set
    End Property

    Property InputResultRefsOutputs() As List(Of SimulatedResultReference)
        Get
            Return Me.m_InputResultRefsOutputs
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_InputResultRefsOutputs = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the field spelled m_OutputResultRefsIntputs.
    ''' </summary>
    Property OutputResultRefsInputs() As List(Of SimulatedResultReference)
        Get
            Return Me.m_OutputResultRefsIntputs
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_OutputResultRefsIntputs = Value
        End Set
    End Property
    Property InputResultRefsInputs() As List(Of SimulatedResultReference)
        Get
            Return Me.m_InputResultRefsIntputs
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_InputResultRefsIntputs = Value

        End Set
    End Property
    Property InputResultRefsSummary() As List(Of SimulatedResultReference)
        Get
            Return Me.m_InputResultRefsSummary
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_InputResultRefsSummary = Value
        End Set
    End Property

    Property OutputResultRefsSummary() As List(Of SimulatedResultReference)
        Get
            Return Me.m_OutputResultRefsSummary
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_OutputResultRefsSummary = Value
        End Set
    End Property
    Property OutputResultRefsDetails() As List(Of SimulatedResultReference)
        Get
            Return Me.m_OutputResultRefsDetails
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_OutputResultRefsDetails = Value
        End Set
    End Property
    ''' <summary>
    ''' The property keeps the "SDetails" spelling of its field.
    ''' </summary>
    Property InputResultRefsSDetails() As List(Of SimulatedResultReference)
        Get
            Return Me.m_InputResultRefsSDetails
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_InputResultRefsSDetails = Value
        End Set
    End Property

    Property OutputResultRefsSensitivity() As List(Of SimulatedResultReference)
        Get
            Return Me.m_OutputResultRefsSensitivity
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_OutputResultRefsSensitivity = Value
        End Set
    End Property
    Property InputResultRefsSensitivity() As List(Of SimulatedResultReference)
        Get
            Return Me.m_InputResultRefsSensitivity
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_InputResultRefsSensitivity = Value
        End Set
    End Property
    Property OutputResultRefsScenarios() As List(Of SimulatedResultReference)
        Get
            Return Me.m_OutputResultRefsScenarios
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_OutputResultRefsScenarios = Value
        End Set
    End Property
    Property InputResultRefsScenarios() As List(Of SimulatedResultReference)
        Get
            Return Me.m_InputResultRefsScenarios
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_InputResultRefsScenarios = Value
        End Set
    End Property

    ''' <summary>
    ''' These start as Nothing because SetDefaults does not create them.
    ''' </summary>
    Property SimulationDataOutputResultsRef() As List(Of SimulatedResultReference)
        Get
            Return Me.m_SimulationDataOutputResultRefs
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_SimulationDataOutputResultRefs = Value
        End Set
    End Property
    Property SimulationDataInputResultsRef() As List(Of SimulatedResultReference)
        Get
            Return Me.m_SimulationDataInputResultRefs
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            Me.m_SimulationDataInputResultRefs = Value
        End Set
    End Property

    ''' <summary>
    ''' Selection modes per report type, each set to All by SetDefaults. These are plain accessors
    ''' with no link to ReportType routing.
    ''' </summary>
    Property SelectedInputMode() As ReportSelectionMode
        Get
            Return Me.m_SelectedInputMode
        End Get
        Set(ByVal Value As ReportSelectionMode)
            Me.m_SelectedInputMode = Value
        End Set
    End Property
    Property SelectedOutputMode() As ReportSelectionMode
        Get
            Return Me.m_SelectedOutputMode
        End Get
        Set(ByVal Value As ReportSelectionMode)
            Me.m_SelectedOutputMode = Value
        End Set
    End Property

    Property SelectedSummaryMode() As ReportSelectionMode
        Get
            Return Me.m_SelectedSummaryMode
        End Get
        Set(ByVal Value As ReportSelectionMode)
            Me.m_SelectedSummaryMode = Value
        End Set
    End Property

    Property SelectedDetailsMode() As ReportSelectionMode
        Get
            Return Me.m_SelectedDetailsMode
        End Get
        Set(ByVal Value As ReportSelectionMode)
            Me.m_SelectedDetailsMode = Value
        End Set
    End Property

    Property SelectedSensitivityMode() As ReportSelectionMode
        Get
            Return Me.m_SelectedSensitivityMode
        End Get
        Set(ByVal Value As ReportSelectionMode)
            Me.m_SelectedSensitivityMode = Value
        End Set
    End Property

    Property SelectedScenariosMode() As ReportSelectionMode
        Get
            Return Me.m_SelectedScenariosMode
        End Get
        Set(ByVal Value As ReportSelectionMode)
            Me.m_SelectedScenariosMode = Value
        End Set
    End Property
    Property SelectedSimulationDataMode() As ReportSelectionMode
        Get
            Return Me.m_SelectedSimulationDataMode
        End Get
        Set(ByVal value As ReportSelectionMode)
            Me.m_SelectedSimulationDataMode = value
        End Set
    End Property
    ''' <summary>
    ''' Multi-report flags. Their starting values depend on m_ForXDK in SetDefaults, and
    ''' GetNumberOfMultipleSelected counts them.
    ''' </summary>
    Property MultiOutputReports() As Boolean
        Get
            Return Me.m_MultiOutputReports
        End Get
        Set(ByVal value As Boolean)
            Me.m_MultiOutputReports = value
        End Set
    End Property
    Property MultiInputReports() As Boolean
        Get
            Return Me.m_MultiInputReports
        End Get
        Set(ByVal value As Boolean)
            Me.m_MultiInputReports = value
        End Set
    End Property
    Property MultiSummaryOutputResults() As Boolean
        Get
            Return Me.m_MultiSummaryOutputResults
        End Get
        Set(ByVal value As Boolean)
            Me.m_MultiSummaryOutputResults = value
        End Set
    End Property
    Property MultiDetailedStatistics() As Boolean
        Get
            Return Me.m_MultiDetailedStatistics
        End Get
        Set(ByVal value As Boolean)
            Me.m_MultiDetailedStatistics = value
        End Set
    End Property
    Property MultiSensitivities() As Boolean
        Get
            Return Me.m_MultiSensitivities
        End Get
        Set(ByVal value As Boolean)
            Me.m_MultiSensitivities = value
        End Set
    End Property
    Property MultiScenarios() As Boolean
        Get
            Return Me.m_MultiScenarios
        End Get
        Set(ByVal value As Boolean)
            Me.m_MultiScenarios = value
        End Set
    End Property
    Property MultiTemplate() As Boolean
        Get
            Return Me.m_MultiTemplate
        End Get
        Set(ByVal value As Boolean)
            Me.m_MultiTemplate = value
        End Set
    End Property
    ''' <summary>
    ''' MultiSimulationData is set by SetDefaults but is not among the flags
    ''' GetNumberOfMultipleSelected counts.
    ''' </summary>
    Property MultiSimulationData() As Boolean
        Get
            Return Me.m_MultiSimulationData
        End Get
        Set(ByVal value As Boolean)
            Me.m_MultiSimulationData = value
        End Set
    End Property

    ''' <summary>
    ''' Stored counts only; setting them does not resize or check any reference list.
    ''' </summary>
    Property NumberOfOutputs() As Integer
        Get
            Return Me.m_NumberOfOutputs
        End Get
        Set(ByVal Value As Integer)
            Me.m_NumberOfOutputs = Value
        End Set
    End Property
    Property NumberOfInputs() As Integer
        Get
            Return Me.m_NumberOfInputs
        End Get
        Set(ByVal Value As Integer)
            Me.m_NumberOfInputs = Value
        End Set
    End Property

    Property NumberOfSimulations() As Integer
        Get
            Return Me.m_NumberOfSimulations
        End Get
        Set(ByVal Value As Integer)
            Me.m_NumberOfSimulations = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored style, reset to LegacyQuickReportV7 by SetDefaults and separate from
    ''' ReportUniversalLayoutStyle.
    ''' </summary>
    Property ReportLayoutStyle() As DT.Reporting.ReportLayoutStyle
        Get
            Return Me.m_ReportLayoutStyle
        End Get
        Set(ByVal Value As DT.Reporting.ReportLayoutStyle)
            Me.m_ReportLayoutStyle = Value
        End Set
    End Property
    ''' <summary>
    ''' Computed on every read from ReportType and the matching subtype. For example, InputsV8 with
    ''' SubTypeInputs set to TimeSeries gives InputsTimeSeries, and with SetDefaults' subtypes an
    ''' OutputsV8 setup gives OutputsLargeGraphs.
    ''' </summary>
    ReadOnly Property ReportUniversalLayoutStyle() As DT.Reporting.ReportUniversalLayoutStyle
        Get
            Select Case ReportType
                Case ReportType.OutputsV8
                    Select Case SubTypeOutputs
                        Case ReportOutputsSubType.Graphs
                            Return DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeGraphs
                        Case ReportOutputsSubType.Sensitivity
                            Return DT.Reporting.ReportUniversalLayoutStyle.OutputsTornadoGraphAndTable
                        Case ReportOutputsSubType.LegacyQR
                            Return DT.Reporting.ReportUniversalLayoutStyle.OutputsLegacyQuickReportV7
                        Case ReportOutputsSubType.OverlayOutputs
                            Return DT.Reporting.ReportUniversalLayoutStyle.OutputsOverlaidOutputs
                        Case ReportOutputsSubType.OverlaySimulations
                            Return DT.Reporting.ReportUniversalLayoutStyle.OutputsOverlaidSimulations
                        Case ReportOutputsSubType.SummaryTables
                            Return DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeTables
                        ' Any outputs subtype not listed above falls back to the legacy quick
                        ' report layout.
                        Case Else
                            Return DT.Reporting.ReportUniversalLayoutStyle.OutputsLegacyQuickReportV7
                    End Select
                Case ReportType.InputsV8

                    Select Case SubTypeInputs
                        Case ReportInputsSubType.Graphs
                            Return DT.Reporting.ReportUniversalLayoutStyle.InputsLargeGraphs
                        Case ReportInputsSubType.GraphAndTable
                            Return DT.Reporting.ReportUniversalLayoutStyle.InputsDistributionGraphAndTable
                        Case ReportInputsSubType.OverlayResults
                            Return DT.Reporting.ReportUniversalLayoutStyle.InputsOverlaidInputs
                        Case ReportInputsSubType.OverlaySimulations
                            Return DT.Reporting.ReportUniversalLayoutStyle.InputsOverlaidSimulations
                        Case ReportInputsSubType.TimeSeries
                            Return DT.Reporting.ReportUniversalLayoutStyle.InputsTimeSeries
                        ' Unlisted inputs subtypes fall back to the graph-and-table layout, which
                        ' is also the default subtype.
                        Case Else
                            Return DT.Reporting.ReportUniversalLayoutStyle.InputsDistributionGraphAndTable
                    End Select
                Case ReportType.DetailedStatisticsV8

                    Select Case SubTypeDetails
                        Case ReportDetailsSubType.InputsOutputs
                            Return DT.Reporting.ReportUniversalLayoutStyle.DetailsInputsOutputs
                        Case ReportDetailsSubType.Outputs
                            Return DT.Reporting.ReportUniversalLayoutStyle.DetailsOutputs
                        Case ReportDetailsSubType.Inputs
                            Return DT.Reporting.ReportUniversalLayoutStyle.DetailsInputs
                        Case ReportDetailsSubType.InputsOutputsTable
                            Return DT.Reporting.ReportUniversalLayoutStyle.DetailsInputsOutputsTable

                        ' Unlisted details subtypes fall back to the combined inputs-and-outputs
                        ' layout.
                        Case Else
                            Return DT.Reporting.ReportUniversalLayoutStyle.DetailsInputsOutputs
                    End Select
                Case ReportType.SummaryStatisticsV8

                    Select Case SubTypeSummary
                        Case ReportSummarySubType.InputsOutputs
                            Return DT.Reporting.ReportUniversalLayoutStyle.SummaryInputsOutputs
                        Case ReportSummarySubType.Outputs
                            Return DT.Reporting.ReportUniversalLayoutStyle.SummaryOutputs
                        Case ReportSummarySubType.Inputs
                            Return DT.Reporting.ReportUniversalLayoutStyle.SummaryInputs
                        Case ReportSummarySubType.InputsOutputsTable
                            Return DT.Reporting.ReportUniversalLayoutStyle.SummaryInputsOutputsTable
                        ' Unlisted summary subtypes also fall back to the combined
                        ' inputs-and-outputs layout.
                        Case Else
                            Return DT.Reporting.ReportUniversalLayoutStyle.SummaryInputsOutputs
                    End Select

                Case ReportType.SensitivitiesV8
                    Select Case SubTypeSensitivities
                        Case ReportSensitivitiesSubType.Sensitivity
                            Return DT.Reporting.ReportUniversalLayoutStyle.SensitivityTable
                        Case ReportSensitivitiesSubType.SensitivityAndGraph
                            Return DT.Reporting.ReportUniversalLayoutStyle.SensitivityGraphTable
                        Case ReportSensitivitiesSubType.SensitivityScatters
                            Return DT.Reporting.ReportUniversalLayoutStyle.SensitivityScatter
                        Case ReportSensitivitiesSubType.SensitivityScattersAndGraph
                            Return DT.Reporting.ReportUniversalLayoutStyle.SensitivityGraphScatter
                        ' Unlisted sensitivity subtypes fall back to the table-only layout.
                        Case Else
                            Return DT.Reporting.ReportUniversalLayoutStyle.SensitivityTable
                    End Select
                Case ReportType.ScenariosV8
                    Select Case SubTypeScenarios
                        Case ReportScenariosSubType.Scenarios
                            Return DT.Reporting.ReportUniversalLayoutStyle.ScenariosTable
                        Case ReportScenariosSubType.ScenariosAndGraph
                            Return DT.Reporting.ReportUniversalLayoutStyle.ScenariosGraphTable
                        Case ReportScenariosSubType.ScenariosScatters
                            Return DT.Reporting.ReportUniversalLayoutStyle.ScenariosScatter
                        Case ReportScenariosSubType.ScenariosScattersAndGraph
                            Return DT.Reporting.ReportUniversalLayoutStyle.ScenariosGraphScatter
                        ' Unlisted scenario subtypes fall back to the table-only layout.
                        Case Else
                            Return DT.Reporting.ReportUniversalLayoutStyle.ScenariosTable
                    End Select
                ' Simulation-data reports map their three subtypes to the matching layouts.
                Case ReportType.SimulationData
                    Select Case SubTypeSimulationData
                        Case ReportSimulationDataSubType.InputsOutputs
                            Return DT.Reporting.ReportUniversalLayoutStyle.SimulationDataOutputsInputs
                        Case ReportSimulationDataSubType.Outputs
                            Return DT.Reporting.ReportUniversalLayoutStyle.SimulationDataOutputs
                        Case ReportSimulationDataSubType.Inputs
                            Return DT.Reporting.ReportUniversalLayoutStyle.SimulationDataInputs
                    End Select
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Routes to the format of the current ReportType for the four distribution-based report types.
    ''' Any other type reads as DistDisplayFormat.None, which ParseDistributionDisplayFormat turns
    ''' into Automatic, and writes for those types are dropped.
    ''' </summary>
    Property DistributionDisplayFormat() As DistDisplayFormat
        Get
            Select Case ReportType
                Case ReportType.OutputsV8
                    Return m_DistributionDisplayFormat
                Case ReportType.InputsV8
                    Return m_DistributionDisplayFormatInputs
                Case ReportType.SummaryStatisticsV8
                    Return m_DistributionDisplayFormatSummary
                Case ReportType.DetailedStatisticsV8
                    Return m_DistributionDisplayFormatDetails
                Case Else
                    Return DistDisplayFormat.None
            End Select
        End Get
        Set(ByVal value As DistDisplayFormat)
            Select Case ReportType
                Case ReportType.OutputsV8
                    m_DistributionDisplayFormat = value
                Case ReportType.InputsV8
                    m_DistributionDisplayFormatInputs = value
                Case ReportType.SummaryStatisticsV8
                    m_DistributionDisplayFormatSummary = value
                Case ReportType.DetailedStatisticsV8
                    m_DistributionDisplayFormatDetails = value
            End Select
        End Set

    End Property
    ''' <summary>
    ''' The overlay properties are not routed by ReportType; each one always reads and writes its
    ''' own report type's field.
    ''' </summary>
    Property CumulativeOverlayDetailsFormat As DistSecondaryAxisOverlay
        Get
            Return m_CumulativeOverlayFormatDetails
        End Get
        Set(ByVal value As DistSecondaryAxisOverlay)
            m_CumulativeOverlayFormatDetails = value
        End Set
    End Property
    Property CumulativeOverlaySummaryFormat As DistSecondaryAxisOverlay
        Get
            Return m_CumulativeOverlayFormatSummary
        End Get
        Set(ByVal value As DistSecondaryAxisOverlay)
            m_CumulativeOverlayFormatSummary = value
        End Set
    End Property
    Property CumulativeOverlayFormat() As DistSecondaryAxisOverlay
        Get
            Return m_CumulativeOverlayFormat
        End Get
        Set(ByVal value As DistSecondaryAxisOverlay)
            m_CumulativeOverlayFormat = value
        End Set

    End Property

    Property CumulativeOverlayInputsFormat As DistSecondaryAxisOverlay
        Get
            Return m_CumulativeOverlayFormatInputs
        End Get
        Set(ByVal value As DistSecondaryAxisOverlay)
            m_CumulativeOverlayFormatInputs = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the context does not rerun SetDefaults, so settings objects already built keep the
    ''' old context. GetValidSimulationsOnly reads this property, so filtering uses the new one.
    ''' </summary>
    Property Context() As RiskContext
        Get
            Return m_Context
        End Get
        Set(p_NewContext As RiskContext)
            m_Context = p_NewContext
        End Set
    End Property

    ''' <summary>
    ''' Setting the type has no side effects; it only changes which per-type store the routing
    ''' properties use from then on.
    ''' </summary>
    Property ReportType() As ReportType
        Get
            Return Me.m_ReportType
        End Get
        Set(ByVal Value As ReportType)
            Me.m_ReportType = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of ReportType; nothing in this class keeps the two in step.
    ''' </summary>
    Property SavedReportType() As ReportType
        Get
            Return Me.m_SavedReportType
        End Get
        Set(ByVal Value As ReportType)
            Me.m_SavedReportType = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the setup name passed to the constructor.
    ''' </summary>
    Property ReportName() As String
        Get
            Return m_ReportSetupName
        End Get
        Set(ByVal value As String)
            m_ReportSetupName = value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the stored list, so caller edits are kept.
    ''' </summary>
    Property StatsList() As List(Of ReportStatsType)
        Get
            Return Me.m_StatsList
        End Get
        Set(ByVal Value As List(Of ReportStatsType))
            Me.m_StatsList = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer index lists for inputs and outputs, created empty by SetDefaults.
    ''' </summary>
    Property InputsList() As List(Of Integer)
        Get
            Return Me.m_InputsList
        End Get
        Set(ByVal Value As List(Of Integer))
            Me.m_InputsList = Value
        End Set
    End Property

    Property OutputsList() As List(Of Integer)
        Get
            Return Me.m_OutputsList
        End Get
        Set(ByVal Value As List(Of Integer))
            Me.m_OutputsList = Value
        End Set
    End Property

    ''' <summary>
    ''' Both default to None after SetDefaults.
    ''' </summary>
    Property ReportSimulationsType() As ReportSimulationsType
        Get
            Return Me.m_ReportSimulationsType
        End Get
        Set(ByVal Value As ReportSimulationsType)
            Me.m_ReportSimulationsType = Value
        End Set
    End Property

    Property ReportOutputsType() As ReportOutputsType
        Get
            Return Me.m_ReportOutputsType
        End Get
        Set(ByVal Value As ReportOutputsType)
            Me.m_ReportOutputsType = Value
        End Set
    End Property

    ''' <summary>
    ''' File name used for the report output, "RiskReport" by default.
    ''' </summary>
    Property ReportFileName() As String
        Get
            Return Me.m_ReportFileName
        End Get
        Set(ByVal Value As String)
            Me.m_ReportFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Excel.
    ''' </summary>
    Property ReportDestination() As DT.Reporting.ReportDestinationType
        Get
            Return Me.m_ReportDestination
        End Get
        Set(ByVal Value As DT.Reporting.ReportDestinationType)
            Me.m_ReportDestination = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to a new workbook.
    ''' </summary>
    Property ReportWhichExcelWorkbook() As DT.Reporting.ReportExcelWorkbookType
        Get
            Return Me.m_ReportExcelWorkbookType
        End Get
        Set(ByVal Value As DT.Reporting.ReportExcelWorkbookType)
            Me.m_ReportExcelWorkbookType = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw per-type simulation lists, returned unfiltered. SelectedSimulations applies the
    ''' completed-run filter on top of these.
    ''' </summary>
    Property SelectedSimulationsOutputs() As List(Of Integer)
        Get
            Return Me.m_SelectedSimulationsOutputs
        End Get
        Set(ByVal Value As List(Of Integer))
            Me.m_SelectedSimulationsOutputs = Value
        End Set
    End Property
    Property SelectedSimulationsInputs() As List(Of Integer)
        Get
            Return Me.m_SelectedSimulationsInputs
        End Get
        Set(ByVal Value As List(Of Integer))
            Me.m_SelectedSimulationsInputs = Value
        End Set
    End Property
    Property SelectedSimulationsDetails() As List(Of Integer)
        Get
            Return Me.m_SelectedSimulationsDetails
        End Get
        Set(ByVal Value As List(Of Integer))
            Me.m_SelectedSimulationsDetails = Value
        End Set
    End Property
    Property SelectedSimulationsSummary() As List(Of Integer)
        Get
            Return Me.m_SelectedSimulationsSummary
        End Get
        Set(ByVal Value As List(Of Integer))
            Me.m_SelectedSimulationsSummary = Value
        End Set
    End Property
    Property SelectedSimulationsSensitivities() As List(Of Integer)
        Get
            Return Me.m_SelectedSimulationsSensitivities
        End Get
        Set(ByVal Value As List(Of Integer))
            Me.m_SelectedSimulationsSensitivities = Value
        End Set
    End Property
    Property SelectedSimulationsScenarios() As List(Of Integer)
        Get
            Return Me.m_SelectedSimulationsScenarios
        End Get
        Set(ByVal Value As List(Of Integer))
            Me.m_SelectedSimulationsScenarios = Value
        End Set
    End Property

    Property SelectedSimulationsSimulationData() As List(Of Integer)
        Get
            Return Me.m_SelectedSimulationsSimulationData
        End Get
        Set(value As List(Of Integer))
            Me.m_SelectedSimulationsSimulationData = value
        End Set
    End Property

    ''' <summary>
    ''' Routes to the simulation list of the current ReportType and drops indices at or past the
    ''' completed-simulation count. For example, a stored {0, 2, 5} with 3 completed simulations
    ''' reads back as {0, 2}.
    ''' </summary>
    Property SelectedSimulations() As List(Of Integer)
        Get
            Select Case ReportType

                Case ReportType.OutputsV8
                    Return GetValidSimulationsOnly(SelectedSimulationsOutputs)
                Case ReportType.InputsV8
                    Return GetValidSimulationsOnly(SelectedSimulationsInputs)
                Case ReportType.SummaryStatisticsV8
                    Return GetValidSimulationsOnly(SelectedSimulationsSummary)
                Case ReportType.DetailedStatisticsV8
                    Return GetValidSimulationsOnly(SelectedSimulationsDetails)
                Case ReportType.SensitivitiesV8
                    Return GetValidSimulationsOnly(SelectedSimulationsSensitivities)
                Case ReportType.ScenariosV8
                    Return GetValidSimulationsOnly(SelectedSimulationsScenarios)

                Case ReportType.MultipleV8
                    Return GetValidSimulationsOnly(m_MultipleSelectedSimulation)
                Case ReportType.SimulationData
                    Return GetValidSimulationsOnly(SelectedSimulationsSimulationData)
                Case Else
                    ' Other report types get a fresh {0} on every read, so edits to it are lost.
                    Return New List(Of Integer)(New Integer() {0})
            End Select
        End Get
        Set(ByVal value As List(Of Integer))
            Select Case ReportType
                Case ReportType.OutputsV8
                    SelectedSimulationsOutputs = value
                Case ReportType.InputsV8
                    SelectedSimulationsInputs = value
                Case ReportType.SummaryStatisticsV8
                    SelectedSimulationsSummary = value
                Case ReportType.DetailedStatisticsV8
                    SelectedSimulationsDetails = value
                Case ReportType.SensitivitiesV8
                    SelectedSimulationsSensitivities = value
                Case ReportType.ScenariosV8
                    SelectedSimulationsScenarios = value
                Case ReportType.MultipleV8
                    m_MultipleSelectedSimulation = value
                Case ReportType.SimulationData
                    SelectedSimulationsSimulationData = value
                ' Writes for unlisted report types are ignored.
                Case Else

            End Select
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True through SetDefaults.
    ''' </summary>
    Property OpenGeneratedReport() As Boolean
        Get
            Return Me.m_OpenGeneratedReport
        End Get
        Set(ByVal Value As Boolean)
            Me.m_OpenGeneratedReport = Value
        End Set
    End Property
    Private _PreviewMode As Boolean

    ''' <summary>
    ''' SetDefaults does not assign this, so it starts as the Boolean default, False.
    ''' </summary>
    Property PreviewMode() As Boolean
        Get
            Return Me._PreviewMode
        End Get
        Set(ByVal value As Boolean)
            Me._PreviewMode = value
        End Set
    End Property

    ''' <summary>
    ''' Time-series statistics, seeded from the trend preferences in SetDefaults.
    ''' </summary>
    Property TimeSeries_CenterlineStatistic() As SummaryGraphCenterlineStatistic
        Get
            Return Me.m_CenterlineStatistic
        End Get
        Set(ByVal Value As SummaryGraphCenterlineStatistic)
            Me.m_CenterlineStatistic = Value
        End Set
    End Property

    Property TimeSeries_InnerBandStatistic() As SummaryGraphRange
        Get
            Return Me.m_InnerBandStatistic
        End Get
        Set(ByVal Value As SummaryGraphRange)
            Me.m_InnerBandStatistic = Value
        End Set
    End Property

    Property TimeSeries_OuterBandStatistic() As SummaryGraphRange
        Get
            Return Me.m_OuterBandStatistic
        End Get
        Set(ByVal Value As SummaryGraphRange)
            Me.m_OuterBandStatistic = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True through SetDefaults.
    ''' </summary>
    Property GenerateReport As Boolean
        Get
            Return Me.m_GenerateReport
        End Get
        Set(value As Boolean)
            Me.m_GenerateReport = value
        End Set
    End Property

    ''' <summary>
    ''' Fixed at construction: the active workbook for the first constructor, the given one for the
    ''' second.
    ''' </summary>
    Public ReadOnly Property SourceWorkbook As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return m_SourceWorkbook
        End Get

    End Property

#Region "EF"
    ''' <summary>
    ''' Both fields are filled once by the constructors and exposed read-only, so they describe the
    ''' state at construction.
    ''' </summary>
    Private _HasSimulationResults As Boolean
    Private _SimulationSettings As SimulationSettings

    ''' <summary>
    ''' True only if the context had results for its active workbook when this setup was built.
    ''' </summary>
    Public ReadOnly Property HasSimulationResults As Boolean
        Get
            Return _HasSimulationResults
        End Get
    End Property

    ''' <summary>
    ''' The context's settings object as it was at construction.
    ''' </summary>
    Public ReadOnly Property SimulationSettings As SimulationSettings
        Get
            Return _SimulationSettings
        End Get
    End Property
#End Region

#Region "No Input/Output Cells"

    ''' <summary>
    ''' Per-type cell arrays that SetDefaults neither creates nor clears. They start as Nothing and
    ''' keep any assigned value across a SetDefaults call.
    ''' </summary>
    Private _OutputNoOutputCells As Microsoft.Office.Interop.Excel.Range()
    Private _InputNoInputCells As Microsoft.Office.Interop.Excel.Range()
    Private _SummaryNoInputOutputCells As Microsoft.Office.Interop.Excel.Range()
    Private _DetailsNoInputOutputCells As Microsoft.Office.Interop.Excel.Range()
    Private _SensitivityNoOutputCells As Microsoft.Office.Interop.Excel.Range()
    Private _ScenarioNoOutputCells As Microsoft.Office.Interop.Excel.Range()
    Private _SimulationDataNoInputOutputCells As Microsoft.Office.Interop.Excel.Range()


    'Retrieves and Sets the OutputNoOutputCells.
    Property OutputNoOutputCells() As Microsoft.Office.Interop.Excel.Range()
        Get
            Return Me._OutputNoOutputCells
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range())
            Me._OutputNoOutputCells = value
        End Set
    End Property 'OutputNoOutputCells
    'Retrieves and Sets the InputNoInputCells.
    Property InputNoInputCells() As Microsoft.Office.Interop.Excel.Range()
        Get
            Return Me._InputNoInputCells
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range())
            Me._InputNoInputCells = value
        End Set
    End Property 'InputNoInputCells


    'Retrieves and Sets the SummaryNoInputOutputCells.
    Property SummaryNoInputOutputCells() As Microsoft.Office.Interop.Excel.Range()
        Get
            Return Me._SummaryNoInputOutputCells
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range())
            Me._SummaryNoInputOutputCells = value
        End Set
    End Property 'SummaryNoInputOutputCells

    'Retrieves and Sets the DetailsNoInputOutputCells.
    Property DetailsNoInputOutputCells() As Microsoft.Office.Interop.Excel.Range()
        Get
            Return Me._DetailsNoInputOutputCells
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range())
            Me._DetailsNoInputOutputCells = value
        End Set
    End Property 'DetailsNoInputOutputCells


    'Retrieves and Sets the SensitivityNoOutputCells.
    Property SensitivityNoOutputCells() As Microsoft.Office.Interop.Excel.Range()
        Get
            Return Me._SensitivityNoOutputCells
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range())
            Me._SensitivityNoOutputCells = value
        End Set
    End Property 'SensitivityNoOutputCells

    'Retrieves and Sets the ScenarioNoOutputCells.
    Property ScenarioNoOutputCells() As Microsoft.Office.Interop.Excel.Range()
        Get
            Return Me._ScenarioNoOutputCells
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range())
            Me._ScenarioNoOutputCells = value
        End Set
    End Property 'ScenarioNoOutputCells

    'Retrieves and Sets the SimulationDataNoInputOutputCells.
    Property SimulationDataNoInputOutputCells() As Microsoft.Office.Interop.Excel.Range()
        Get
            Return Me._SimulationDataNoInputOutputCells
        End Get
        Set(ByVal value As Microsoft.Office.Interop.Excel.Range())
            Me._SimulationDataNoInputOutputCells = value
        End Set
    End Property 'SimulationDataNoInputOutputCells

    ''' <summary>
    ''' Both options start False after SetDefaults.
    ''' </summary>
    Property SimulationDataIncludeFiltersErrorsSummary() As Boolean
        Get
            Return Me.m_SimulationDataIncludeFiltersErrorsSummary
        End Get
        Set(ByVal Value As Boolean)
            Me.m_SimulationDataIncludeFiltersErrorsSummary = Value
        End Set
    End Property
    Property SimulationDataIncludeGraphs() As Boolean
        Get
            Return Me.m_SimulationDataIncludeGraphs
        End Get
        Set(ByVal Value As Boolean)
            Me.m_SimulationDataIncludeGraphs = Value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Looks up the output reference at p_Index in the general list (OutputResultsRef, not a
    ''' per-type list) and asks the results for that reference in simulation p_SimulationIndex. An
    ''' index outside 0 to Count - 1 makes the list indexer throw.
    ''' </summary>
    Function OutputResultByIndexAndSimNumber(ByRef p_SimulationResults As SimulationResults, ByVal p_Index As Integer, ByVal p_SimulationIndex As Integer) As SimulatedResult
        Dim l_SimulatedResult As SimulatedResult
        l_SimulatedResult = p_SimulationResults.SimulatedResult(m_OutputResultRefs(p_Index), p_SimulationIndex)
        Return l_SimulatedResult
    End Function


    ''' <summary>
    ''' Works the same way against the general input reference list (InputResultsRef).
    ''' </summary>
    Function InputResultByIndexAndSimNumber(ByRef p_SimulationResults As SimulationResults, ByVal p_Index As Integer, ByVal p_SimulationIndex As Integer) As SimulatedResult
        Dim l_SimulatedResult As SimulatedResult
        l_SimulatedResult = p_SimulationResults.SimulatedResult(m_InputResultRefs(p_Index), p_SimulationIndex)
        Return l_SimulatedResult
    End Function


    ''' <summary>
    ''' Converts this setup's format enum to the graphing library's enum. Density becomes
    ''' ProbabilityDensity, and any value not listed, such as None, becomes Automatic.
    ''' </summary>
    Function ParseDistributionDisplayFormat(p_DisplayFormat As DistDisplayFormat) As DT.Graphing.DistributionDisplayFormat
        Select Case p_DisplayFormat
            Case DistDisplayFormat.Automatic
                Return DT.Graphing.DistributionDisplayFormat.Automatic
            Case DistDisplayFormat.Density
                Return DT.Graphing.DistributionDisplayFormat.ProbabilityDensity
            Case DistDisplayFormat.CumulativeAscending
                Return DT.Graphing.DistributionDisplayFormat.CumulativeAscending
            Case DistDisplayFormat.CumulativeDescending
                Return DT.Graphing.DistributionDisplayFormat.CumulativeDescending
            Case DistDisplayFormat.DiscreteProbability
                Return DT.Graphing.DistributionDisplayFormat.DiscreteProbability
            Case DistDisplayFormat.RelativeFrequency
                Return DT.Graphing.DistributionDisplayFormat.RelativeFrequency
            Case Else
                Return DT.Graphing.DistributionDisplayFormat.Automatic

        End Select
    End Function

    ''' <summary>
    ''' Converts the overlay enum to the graphing secondary-axis enum; any value not listed becomes
    ''' None.
    ''' </summary>
    Function ParseCumulativeOverlayFormat(p_OverlayFormat As DistSecondaryAxisOverlay) As DT.Graphing.DistributionSecondaryAxisDisplay
        Select Case p_OverlayFormat
            Case DistSecondaryAxisOverlay.None
                Return DistributionSecondaryAxisDisplay.None
            Case DistSecondaryAxisOverlay.CumulativeAscending
                Return DistributionSecondaryAxisDisplay.CumulativeAscending
            Case DistSecondaryAxisOverlay.CumulativeDescending
                Return DistributionSecondaryAxisDisplay.CumulativeDescending
            Case Else
                Return DistributionSecondaryAxisDisplay.None
        End Select

    End Function

    ''' <summary>
    ''' Resets the setup to its starting state. It needs m_Context to be non-null, because it reads
    ''' m_Context.Preferences and passes the context to new settings objects. It leaves the report
    ''' type, context, source workbook, m_ForXDK and the Bold lists untouched.
    ''' </summary>
    Sub SetDefaults()

        ' Each list is replaced with a new instance, so lists handed out earlier through the
        ' properties no longer belong to this setup.
        m_StatsList = New List(Of ReportStatsType)

        m_InputsList = New List(Of Integer)
        m_OutputsList = New List(Of Integer)


        m_OutputResultRefs = New List(Of SimulatedResultReference)
        m_InputResultRefs = New List(Of SimulatedResultReference)

        m_OutputResultRefsOutputs = New List(Of SimulatedResultReference)
        m_InputResultRefsOutputs = New List(Of SimulatedResultReference)

        m_OutputResultRefsIntputs = New List(Of SimulatedResultReference)
        m_InputResultRefsIntputs = New List(Of SimulatedResultReference)

        m_OutputResultRefsSummary = New List(Of SimulatedResultReference)
        m_InputResultRefsSummary = New List(Of SimulatedResultReference)

        m_OutputResultRefsDetails = New List(Of SimulatedResultReference)
        m_InputResultRefsSDetails = New List(Of SimulatedResultReference)

        m_OutputResultRefsSensitivity = New List(Of SimulatedResultReference)
        m_InputResultRefsSensitivity = New List(Of SimulatedResultReference)

        m_OutputResultRefsScenarios = New List(Of SimulatedResultReference)
        m_InputResultRefsScenarios = New List(Of SimulatedResultReference)

        ' Settings objects are created from the context here and built again further down; the
        ' later assignments are the ones that remain.
        m_ScenariosAnalysisSettings = New ScenarioSettings(m_Context, False)

        m_SensitivitySettings = New SensitivitySettings(m_Context, False)
        m_SensitivitySettingsOutputs = New SensitivitySettings(m_Context, False)


        ' Only a missing name is replaced, so a constructor-supplied name is kept.
        If m_ReportSetupName Is Nothing Then m_ReportSetupName = "RiskReportSetup"
        m_ReportDestination = DT.Reporting.ReportDestinationType.Excel
        m_ReportExcelWorkbookType = DT.Reporting.ReportExcelWorkbookType.NewWorkbook
        m_ReportSimulationsType = ReportSimulationsType.None
        m_ReportOutputsType = ReportOutputsType.None

        m_ReportFileName = "RiskReport"


        Dim l_DistDisplayFormat As DistDisplayFormat
        Dim l_SensitivityTornadoFormat As SensitivityTornadoFormat
        Dim l_DistSecondaryAxisOverlay As DistSecondaryAxisOverlay

        ' Preferences are read once. Later preference changes do not reach this setup until
        ' SetDefaults runs again.
        l_DistDisplayFormat = m_Context.Preferences.Graphing.DistPreferredFormat
        l_SensitivityTornadoFormat = m_Context.Preferences.SensitivityPreferredMethod
        l_DistSecondaryAxisOverlay = m_Context.Preferences.Graphing.DistSecondaryAxisOverlay
        Dim l_ScenarioSettings As New ScenarioSettings(m_Context, False)


        ' Every distribution report type starts with the same preferred format and overlay; after
        ' this they can diverge through their own setters.
        m_DistributionDisplayFormat = l_DistDisplayFormat
        m_SensitivityTornadoFormat = l_SensitivityTornadoFormat
        m_CumulativeOverlayFormat = l_DistSecondaryAxisOverlay

        m_DistributionDisplayFormatInputs = l_DistDisplayFormat
        m_CumulativeOverlayFormatInputs = l_DistSecondaryAxisOverlay

        m_DistributionDisplayFormatDetails = l_DistDisplayFormat
        m_CumulativeOverlayFormatDetails = l_DistSecondaryAxisOverlay

        m_DistributionDisplayFormatSummary = l_DistDisplayFormat
        m_CumulativeOverlayFormatSummary = l_DistSecondaryAxisOverlay

        m_SensitivityTornadoFormat = l_SensitivityTornadoFormat
        m_SensitivityTornadoFormatSensitivity = l_SensitivityTornadoFormat

        m_ScenariosAnalysisSettings = l_ScenarioSettings

        m_SensitivitySettings = New SensitivitySettings(m_Context, False)
        m_SensitivitySettingsOutputs = New SensitivitySettings(m_Context, False)

        m_ReportLayoutStyle = DT.Reporting.ReportLayoutStyle.LegacyQuickReportV7
        m_ReportUniversalLayoutStyle = DT.Reporting.ReportUniversalLayoutStyle.OutputsLegacyQuickReportV7

        m_NumberOfSimulations = 0

        m_NumberOfOutputs = 0
        m_NumberOfInputs = 0

        ' These lists were just created empty, so the Clear calls leave them unchanged.
        m_OutputResultRefs.Clear()
        m_InputResultRefs.Clear()

        m_OutputResultRefsOutputs.Clear()
        m_InputResultRefsOutputs.Clear()

        m_OutputResultRefsIntputs.Clear()
        m_InputResultRefsIntputs.Clear()

        m_OutputResultRefsSummary.Clear()
        m_InputResultRefsSummary.Clear()

        m_OutputResultRefsDetails.Clear()
        m_InputResultRefsSDetails.Clear()

        m_OutputResultRefsSensitivity.Clear()
        m_InputResultRefsSensitivity.Clear()

        m_OutputResultRefsScenarios.Clear()
        m_InputResultRefsScenarios.Clear()

        ' Every per-type selection starts at All, matching the cleared ranges below.
        m_SelectedOutputMode = ReportSelectionMode.All
        m_SelectedInputMode = ReportSelectionMode.All
        m_SelectedSummaryMode = ReportSelectionMode.All
        m_SelectedDetailsMode = ReportSelectionMode.All
        m_SelectedSensitivityMode = ReportSelectionMode.All
        m_SelectedScenariosMode = ReportSelectionMode.All
        m_SelectedSimulationDataMode = ReportSelectionMode.All

        ' No range is selected for any type, so SelectedExcelRange and
        ' GetSelectedRangeForReportType return Nothing until one is assigned.
        m_ExcelRangeOutputs = Nothing
        m_ExcelRangeInputs = Nothing
        m_ExcelRangeSummary = Nothing
        m_ExcelRangeDetails = Nothing
        m_ExcelRangeSensitivity = Nothing
        m_ExcelRangeScenarios = Nothing
        m_ExcelRangeSimulationData = Nothing

        m_SimulationDataIncludeFiltersErrorsSummary = False
        m_SimulationDataIncludeGraphs = False

        m_StatsList.Clear()
        m_InputsList.Clear()
        m_OutputsList.Clear()

        ' When m_ForXDK is True, every multi-report flag starts off; otherwise every one starts
        ' on. MultiTemplate is not part of either branch.
        If m_ForXDK Then
            m_MultiOutputReports = False
            m_MultiInputReports = False
            m_MultiSummaryOutputResults = False
            m_MultiSummaryInputResults = False
            m_MultiSummaryStatisticsFunctions = False
            m_MultiDetailedStatistics = False
            m_MultiSensitivities = False
            m_MultiScenarios = False
            m_MultiSimulationData = False
        Else
            m_MultiOutputReports = True
            m_MultiInputReports = True
            m_MultiSummaryOutputResults = True
            m_MultiSummaryInputResults = True
            m_MultiSummaryStatisticsFunctions = True
            m_MultiDetailedStatistics = True
            m_MultiSensitivities = True
            m_MultiScenarios = True
            m_MultiSimulationData = True
        End If


        ' These subtypes decide the starting layouts. For example, OutputsV8 gives
        ' OutputsLargeGraphs and SensitivitiesV8 gives SensitivityGraphTable.
        m_ReportOutputsSubType = ReportOutputsSubType.Graphs
        m_ReportInputsSubType = ReportInputsSubType.GraphAndTable
        m_ReportSummarySubType = ReportSummarySubType.InputsOutputs
        m_ReportDetailsSubType = ReportDetailsSubType.InputsOutputs
        m_ReportSensitivitiesSubType = ReportSensitivitiesSubType.SensitivityAndGraph
        m_ReportScenariosSubType = ReportScenariosSubType.ScenariosAndGraph
        m_ReportSimulationDataSubType = ReportSimulationDataSubType.InputsOutputs


        ' The outputs list is created here and replaced by the identical {0} list a few lines
        ' below.
        m_SelectedSimulationsOutputs = New List(Of Integer)
        m_SelectedSimulationsOutputs.Add(0)

        m_OpenGeneratedReport = True

        m_MultipleReports = False

        m_IncludeGraphsSummary = True
        m_IncludeGraphsDetails = True

        m_ExcelWorksheetPages = New List(Of ExcelPage)


        m_SelectedSimulationsOutputs = New List(Of Integer)
        m_SelectedSimulationsOutputs.Add(0)

        ' Each report type starts with only simulation 0 selected.
        m_SelectedSimulationsInputs = New List(Of Integer)
        m_SelectedSimulationsInputs.Add(0)

        m_SelectedSimulationsDetails = New List(Of Integer)
        m_SelectedSimulationsDetails.Add(0)

        m_SelectedSimulationsSummary = New List(Of Integer)
        m_SelectedSimulationsSummary.Add(0)

        m_SelectedSimulationsSensitivities = New List(Of Integer)
        m_SelectedSimulationsSensitivities.Add(0)

        m_SelectedSimulationsScenarios = New List(Of Integer)
        m_SelectedSimulationsScenarios.Add(0)

        m_SelectedSimulationsSimulationData = New List(Of Integer)
        m_SelectedSimulationsSimulationData.Add(0)

        ' MultipleV8 starts with simulation 0 as well.
        m_MultipleSelectedSimulation = New List(Of Integer)(New Integer() {0})

        ' Time-series bands come from the trend preferences.
        m_CenterlineStatistic = m_Context.Preferences.Graphing.TrendCenterline
        m_InnerBandStatistic = m_Context.Preferences.Graphing.TrendInnerRange
        m_OuterBandStatistic = m_Context.Preferences.Graphing.TrendOuterRange

        ' Reports are generated by default but not automatically.
        m_GenerateReport = True
        m_AutomaticallyGenerateReports = False

    End Sub

    ''' <summary>
    ''' With no context or no results, the list is returned as is, so the caller gets the stored
    ''' instance itself. Otherwise the filter builds a new list, and changes to it do not reach the
    ''' stored selection.
    ''' </summary>
    Private Function GetValidSimulationsOnly(p_simulationsList As List(Of Integer)) As List(Of Integer)
        If Context Is Nothing Then
            Return p_simulationsList
        Else
            If Context.SimulationResults Is Nothing Then
                Return p_simulationsList
            Else
                ' Keeps indices strictly below NumCompletedSimulations. For example, with 2
                ' completed runs, {0, 1, 3} becomes {0, 1}; with 0 completed runs the result is
                ' empty.
                Return p_simulationsList.Where(Function(x) x < Context.SimulationResults.NumCompletedSimulations).ToList
            End If
        End If
    End Function

    ''' <summary>
    ''' Counts how many of seven multi-report flags are on. With SetDefaults' values this gives 6
    ''' normally (MultiTemplate is still False) and 0 when m_ForXDK is True.
    ''' </summary>
    Function GetNumberOfMultipleSelected() As Integer
        Dim l_Number As Integer = 0

        If m_MultiOutputReports Then
            l_Number = l_Number + 1
        End If
        If m_MultiInputReports Then
            l_Number = l_Number + 1
        End If
        If m_MultiDetailedStatistics Then
            l_Number = l_Number + 1
        End If
        If m_MultiSummaryOutputResults Then
            l_Number = l_Number + 1
        End If
        If m_MultiSensitivities Then
            l_Number = l_Number + 1
        End If
        If m_MultiScenarios Then
            l_Number = l_Number + 1
        End If
        If m_MultiTemplate Then
            l_Number = l_Number + 1
        End If

        Return l_Number
    End Function

    ''' <summary>
    ''' Same routing as SelectedExcelRange but for an explicit type, and it returns Nothing for
    ''' unlisted types instead of the outputs range.
    ''' </summary>
    Function GetSelectedRangeForReportType(p_ReportType As ReportType) As Microsoft.Office.Interop.Excel.Range()

        Select Case p_ReportType
            Case ReportType.OutputsV8
                Return m_ExcelRangeOutputs
            Case ReportType.InputsV8
                Return m_ExcelRangeInputs
            Case ReportType.SummaryStatisticsV8
                Return m_ExcelRangeSummary
            Case ReportType.DetailedStatisticsV8
                Return m_ExcelRangeDetails
            Case ReportType.SensitivitiesV8
                Return m_ExcelRangeSensitivity
            Case ReportType.ScenariosV8
                Return m_ExcelRangeScenarios
            Case ReportType.SimulationData
                Return m_ExcelRangeSimulationData
            Case Else
                Return Nothing
        End Select

    End Function
    ''' <summary>
    ''' Stores the range for the given type. Passing Nothing also puts that type's selection mode
    ''' back to All, so a cleared range never leaves a range-based mode behind. Unlisted types are
    ''' ignored.
    ''' </summary>
    Sub SetSelectedRangeForReportType(p_ReportType As ReportType, p_Range As Microsoft.Office.Interop.Excel.Range())

        Select Case p_ReportType
            Case ReportType.OutputsV8
                m_ExcelRangeOutputs = p_Range
                If p_Range Is Nothing Then m_SelectedOutputMode = ReportSelectionMode.All
            Case ReportType.InputsV8
                m_ExcelRangeInputs = p_Range
                If p_Range Is Nothing Then m_SelectedInputMode = ReportSelectionMode.All
            Case ReportType.SummaryStatisticsV8
                m_ExcelRangeSummary = p_Range
                If p_Range Is Nothing Then m_SelectedSummaryMode = ReportSelectionMode.All
            Case ReportType.DetailedStatisticsV8
                m_ExcelRangeDetails = p_Range
                If p_Range Is Nothing Then m_SelectedDetailsMode = ReportSelectionMode.All
            Case ReportType.SensitivitiesV8
                m_ExcelRangeSensitivity = p_Range
                If p_Range Is Nothing Then m_SelectedSensitivityMode = ReportSelectionMode.All
            Case ReportType.ScenariosV8
                m_ExcelRangeScenarios = p_Range
                If p_Range Is Nothing Then m_SelectedScenariosMode = ReportSelectionMode.All
            Case ReportType.SimulationData
                m_ExcelRangeSimulationData = p_Range
                If p_Range Is Nothing Then m_SelectedSimulationDataMode = ReportSelectionMode.All
        End Select

    End Sub

    ''' <summary>
    ''' Unlike the DistributionDisplayFormat property, unlisted types get the outputs format here
    ''' rather than None.
    ''' </summary>
    Function GetDistributionFormatForReportType(p_ReportType As ReportType) As DistDisplayFormat

        Select Case p_ReportType
            Case ReportType.OutputsV8
                Return m_DistributionDisplayFormat
            Case ReportType.InputsV8
                Return m_DistributionDisplayFormatInputs
            Case ReportType.SummaryStatisticsV8
                Return m_DistributionDisplayFormatSummary
            Case ReportType.DetailedStatisticsV8
                Return m_DistributionDisplayFormatDetails
            Case Else
                Return m_DistributionDisplayFormat
        End Select

    End Function
    ''' <summary>
    ''' Writes for types other than the four distribution-based ones are ignored.
    ''' </summary>
    Sub SetDistributionFormatForReportType(p_ReportType As ReportType, p_Value As DistDisplayFormat)

        Select Case p_ReportType
            Case ReportType.OutputsV8
                m_DistributionDisplayFormat = p_Value
            Case ReportType.InputsV8
                m_DistributionDisplayFormatInputs = p_Value
            Case ReportType.SummaryStatisticsV8
                m_DistributionDisplayFormatSummary = p_Value
            Case ReportType.DetailedStatisticsV8
                m_DistributionDisplayFormatDetails = p_Value
        End Select

    End Sub

    ''' <summary>
    ''' Returns a brand-new setup named "Defaults" from the first constructor. It uses the context's
    ''' current active workbook, ReportType OutputsV8 and all multi-report flags on.
    ''' </summary>
    Function GetDefaultsObject() As ReportSetup
        Return New ReportSetup(Context, "Defaults")
    End Function
End Class
