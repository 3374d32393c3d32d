' Defines the row layout used to store a Browse window's state in an Excel worksheet, together
' with the types that read and write that layout. BrowseSerializationRecord maps each setting to a
' fixed column of one row: display mode, sensitivity graph type, two settings blobs and the
' selected scenario, then four graphs. Each graph is stored by SerializedGraph as an options
' string, a core graph string and a curve-reference formula in three adjacent columns. Reading
' goes through the row constructor, which calls SerializedGraph.CreateFromExcelPersistenceCells
' for each graph. Writing goes through PersistToWorkbook, which calls PersistToExcel on each graph
' that is present.
Imports Microsoft.Office.Interop
Imports Galvator.DT.XLUtil

''' <summary>Defines the serialization format used to persist Browse windows.</summary>
''' <remarks>This is persisted in Excel and must not change.</remarks>
Public Class SerializedGraph

    ''' <summary>
    ''' Stores settings specific to this graph type, e.g. sens values, axis text.
    ''' </summary>
    Public ReadOnly Property OptionsSerializationString As String

    ''' <summary>
    ''' Stores settings common to all core-based Browses, e.g. scale, labels, legend.
    ''' </summary>
    Public ReadOnly Property GraphSerializationString As String

    ''' <summary>Any graphs may include references to model cells (particularly simulation Data graphs).</summary>
    Public ReadOnly Property CurveReferences As List(Of DynamicModelReference)


    '''<summary>Creates a persisted record from three specified cells.</summary>
    Friend Shared Function CreateFromExcelPersistenceCells(ByVal p_Context As RiskContext,
                                                           ByVal p_OptionsSerializationCell As Excel.Range,
                                                           ByVal p_GraphSerializationCell As Excel.Range,
                                                           ByVal p_CurveReferenceCell As Excel.Range
                                                           ) As SerializedGraph
        ' Any exception while reading the three cells is swallowed by the empty Catch. A damaged
        ' graph therefore yields Nothing instead of stopping the record constructor from reading
        ' the other graphs.
        Try
            Dim options As String = DT.XLUtil.XLRange.ValueAsString(p_OptionsSerializationCell)
            ' An empty options cell becomes Nothing, so a graph saved with no options reads back
            ' with OptionsSerializationString Nothing, not "". PersistToExcel writes Nothing as
            ' "", which completes this round trip.
            If String.IsNullOrEmpty(options) Then options = vbNullString ' The poor legacy SDK is a mess of different methods for nulls
            Dim gs As String = DT.XLUtil.XLRange.ValueAsString(p_GraphSerializationCell)
            ' The core graph string is required. An empty cell means no graph was stored, so the
            ' result is Nothing even if the options or curve cells hold text.
            If String.IsNullOrEmpty(gs) Then Return Nothing
            Dim curveReferences As List(Of DynamicModelReference) = Nothing
            ' The third cell is read through its Formula, matching PersistToExcel, which writes
            ' the references as a formula. Trimming makes a cell that holds only spaces count as
            ' having no references.
            Dim curveRefFormula As String = CStr(p_CurveReferenceCell.Formula).Trim
            If Not String.IsNullOrWhiteSpace(curveRefFormula) Then
                curveReferences = DynamicModelReference.CreateListFromExcelPersistenceFormula(p_Context, DT.XLUtil.XLRange.ParentWorksheet(p_CurveReferenceCell), curveRefFormula)
                ' A formula that is present but parses to Nothing discards the whole graph. An
                ' empty formula instead keeps the graph, with an empty reference list.
                If curveReferences Is Nothing Then Return Nothing
            End If
            Return New SerializedGraph(options, gs, curveReferences)
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>Creates a serialized graph from the provided serialization strings.  Options may be Nothing.</summary>
    Public Sub New(ByVal p_OptionsSerializationString As String, ByVal p_GraphSerializationString As String, Optional ByVal p_CurveReferences As List(Of DynamicModelReference) = Nothing)
        OptionsSerializationString = p_OptionsSerializationString
        GraphSerializationString = p_GraphSerializationString
        CurveReferences = p_CurveReferences
        ' CurveReferences is never Nothing after construction: a missing list becomes an empty
        ' one, so callers can enumerate it without a null check.
        If CurveReferences Is Nothing Then CurveReferences = New List(Of DynamicModelReference)
    End Sub

    ''' <summary>Saves the data into three specified, adjacent cells on a spreadsheet.</summary>
    Public Sub PersistToExcel(
                ByVal p_OptionsSerializationCell As Excel.Range,
                ByVal p_GraphSerializationCell As Excel.Range,
                ByVal p_CurveReferenceCell As Excel.Range)
        ' Nothing strings are written as empty cells. On reading, an empty options cell returns to
        ' Nothing, and an empty core cell makes the whole graph Nothing.
        p_OptionsSerializationCell.Value = If(OptionsSerializationString Is Nothing, "", Me.OptionsSerializationString)
        p_GraphSerializationCell.Value = If(GraphSerializationString Is Nothing, "", Me.GraphSerializationString)
        ' Written as a formula so that CreateFromExcelPersistenceCells can read it back from the
        ' third cell's Formula.
        p_CurveReferenceCell.Formula = DynamicModelReference.ExcelPersistenceFormula(CurveReferences)
    End Sub
End Class

''' <summary>Defines the serialization format used to persist Browse windows.</summary>
Public Class BrowseSerializationRecord

    ''' <summary>
    ''' Column indexes within the record row, counted from 1. Rows already in workbooks are read
    ''' back by these same constants, so changing one misreads existing records.
    ''' </summary>
    Private Const PERSISTENCE_COLUMN_PRIMARY_REFERENCE As Integer = 1
    Private Const PERSISTENCE_COLUMN_DISPLAY_MODE As Integer = 2
    Private Const PERSISTENCE_COLUMN_SENSITIVITY_GRAPH_TYPE As Integer = 3
    Private Const PERSISTENCE_COLUMN_CONDITIONAL_SENSITIVITY_SETTINGS As Integer = 4
    Private Const PERSISTENCE_COLUMN_SCENARIO_ANALYSIS_SETTINGS As Integer = 5
    Private Const PERSISTENCE_COLUMN_SELECTED_SCENARIO As Integer = 6

    ' Distribution graph
    Private Const PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_OPTIONS_SERIALIZATION As Integer = 10
    ''' <summary>
    ''' Each graph takes three consecutive columns (options, core, curves), and the groups start
    ''' every four columns: 10, 14, 18 and 22.
    ''' </summary>
    Private Const PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_CORE_SERIALIZATION As Integer = 11
    Private Const PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_CURVE_REFERENCES As Integer = 12 ' We can't write values to the third cell of a merge - hence the column gap
    ' Sensitivity tornado graph
    Private Const PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_OPTIONS_SERIALIZATION As Integer = 14
    Private Const PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_CORE_SERIALIZATION As Integer = 15
    Private Const PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_CURVE_REFERENCES As Integer = 16
    ' Scenario tornado graph
    Private Const PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_OPTIONS_SERIALIZATION As Integer = 18
    Private Const PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_CORE_SERIALIZATION As Integer = 19
    Private Const PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_CURVE_REFERENCES As Integer = 20
    ' Sensitivity spider graph
    Private Const PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_OPTIONS_SERIALIZATION As Integer = 22
    Private Const PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_CORE_SERIALIZATION As Integer = 23
    Private Const PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_CURVE_REFERENCES As Integer = 24


    ''' <summary>
    ''' Writes a caption into row 1 of p_Row for each column of the layout. It uses the same
    ''' constants as the data rows, so every caption sits above its value.
    ''' </summary>
    Public Shared Sub WriteWritePersistenceHeaderRow(ByVal p_Row As Excel.Range)
        p_Row.Cell(1, PERSISTENCE_COLUMN_PRIMARY_REFERENCE).Value = "Browse Record"
        p_Row.Cell(1, PERSISTENCE_COLUMN_DISPLAY_MODE).Value = "Display Mode"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SENSITIVITY_GRAPH_TYPE).Value = "Sens Graph Type"
        p_Row.Cell(1, PERSISTENCE_COLUMN_CONDITIONAL_SENSITIVITY_SETTINGS).Value = "Cond Sens Settings"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_ANALYSIS_SETTINGS).Value = "Scenario Settings"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SELECTED_SCENARIO).Value = "Selected Scenario"
        p_Row.Cell(1, PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_OPTIONS_SERIALIZATION).Value = "Distribution Options"
        p_Row.Cell(1, PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_CORE_SERIALIZATION).Value = "Distribution GS"
        p_Row.Cell(1, PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_CURVE_REFERENCES).Value = "Distribution Curves"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_OPTIONS_SERIALIZATION).Value = "Sens Tornado Options"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_CORE_SERIALIZATION).Value = "Sens Tornado GS"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_CURVE_REFERENCES).Value = "Sens Tornado Curves"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_OPTIONS_SERIALIZATION).Value = "Scen Tornado Options"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_CORE_SERIALIZATION).Value = "Scen Tornado GS"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_CURVE_REFERENCES).Value = "Scen Tornado Curves"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_OPTIONS_SERIALIZATION).Value = "Sens Spider Option"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_CORE_SERIALIZATION).Value = "Sens Spider GS"
        p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_CURVE_REFERENCES).Value = "Sens Spider Curves"
    End Sub

    ''' <summary>
    ''' Default record: Distribution display, spider change-in-output-statistic sensitivity type,
    ''' scenario 1, and no settings or graphs.
    ''' </summary>
    Public Sub New()
        DisplayMode = BrowseWindowDisplayMode.Distribution
        SensitivityGraphType = SensitivityGraphType.SpiderChangeInOutputStatistic
        ConditionalSensitivitySettings = Nothing
        ScenarioAnalysisSettings = Nothing
        SelectedScenario = 1
        DistributionGraph = Nothing
        SensitivityTornadoGraph = Nothing
        SensitivitySpiderGraph = Nothing
        ScenarioTornadoGraph = Nothing
    End Sub

    ''' <summary>
    ''' Starts from the same defaults as the parameterless constructor, then overwrites every
    ''' property from the row. Each graph ends up Nothing when its cells are empty or unreadable.
    ''' </summary>
    Public Sub New(p_Context As RiskContext, ByVal p_Row As Excel.Range)
        DisplayMode = BrowseWindowDisplayMode.Distribution
        SensitivityGraphType = SensitivityGraphType.SpiderChangeInOutputStatistic
        ConditionalSensitivitySettings = Nothing
        ScenarioAnalysisSettings = Nothing
        SelectedScenario = 1
        DistributionGraph = Nothing
        SensitivityTornadoGraph = Nothing
        SensitivitySpiderGraph = Nothing
        ScenarioTornadoGraph = Nothing
        ' Cell values are assigned directly to the enum and Integer properties and converted at
        ' run time. A cell that cannot be converted raises an exception out of this constructor,
        ' because only the graph reads are wrapped in a Try.
        DisplayMode = p_Row.Cell(1, PERSISTENCE_COLUMN_DISPLAY_MODE).Value
        SensitivityGraphType = p_Row.Cell(1, PERSISTENCE_COLUMN_SENSITIVITY_GRAPH_TYPE).Value
        ' Each settings blob is parsed by its own type's CreateFromPersistenceString. The scenario
        ' parser also receives the context.
        ConditionalSensitivitySettings = SensitivitySettings.CreateFromPersistenceString(p_Row.Cell(1, PERSISTENCE_COLUMN_CONDITIONAL_SENSITIVITY_SETTINGS).Value)
        ScenarioAnalysisSettings = ScenarioSettings.CreateFromPersistenceString(p_Context, p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_ANALYSIS_SETTINGS).Value)
        SelectedScenario = p_Row.Cell(1, PERSISTENCE_COLUMN_SELECTED_SCENARIO).Value
        ' Each graph is read from its own three-column group, so a failure in one leaves only that
        ' graph Nothing.
        DistributionGraph = SerializedGraph.CreateFromExcelPersistenceCells(p_Context,
            p_Row.Cell(1, PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_OPTIONS_SERIALIZATION),
            p_Row.Cell(1, PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_CORE_SERIALIZATION),
            p_Row.Cell(1, PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_CURVE_REFERENCES))
        SensitivityTornadoGraph = SerializedGraph.CreateFromExcelPersistenceCells(p_Context,
            p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_OPTIONS_SERIALIZATION),
            p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_CORE_SERIALIZATION),
            p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_CURVE_REFERENCES))
        SensitivitySpiderGraph = SerializedGraph.CreateFromExcelPersistenceCells(p_Context,
            p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_OPTIONS_SERIALIZATION),
            p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_CORE_SERIALIZATION),
            p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_CURVE_REFERENCES))
        ScenarioTornadoGraph = SerializedGraph.CreateFromExcelPersistenceCells(p_Context,
            p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_OPTIONS_SERIALIZATION),
            p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_CORE_SERIALIZATION),
            p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_CURVE_REFERENCES))
    End Sub

    ''' <summary>
    ''' Writes to the same columns that the row constructor reads. Settings and graphs that are
    ''' Nothing are skipped, so whatever their cells already hold stays in place.
    ''' </summary>
    Friend Sub PersistToWorkbook(ByVal p_Row As Excel.Range)
        p_Row.Cell(1, PERSISTENCE_COLUMN_DISPLAY_MODE).Value = Me.DisplayMode
        p_Row.Cell(1, PERSISTENCE_COLUMN_SENSITIVITY_GRAPH_TYPE).Value = Me.SensitivityGraphType
        If ConditionalSensitivitySettings IsNot Nothing Then p_Row.Cell(1, PERSISTENCE_COLUMN_CONDITIONAL_SENSITIVITY_SETTINGS).Value = ConditionalSensitivitySettings.SerializeToString
        If ScenarioAnalysisSettings IsNot Nothing Then p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_ANALYSIS_SETTINGS).Value = ScenarioAnalysisSettings.PersistenceString
        p_Row.Cell(1, PERSISTENCE_COLUMN_SELECTED_SCENARIO).Value = Me.SelectedScenario
        If DistributionGraph IsNot Nothing Then DistributionGraph.PersistToExcel(p_Row.Cell(1, PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_OPTIONS_SERIALIZATION),
                                                                                 p_Row.Cell(1, PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_CORE_SERIALIZATION),
                                                                                 p_Row.Cell(1, PERSISTENCE_COLUMN_DISTRIBUTION_GRAPH_CURVE_REFERENCES))
        If SensitivityTornadoGraph IsNot Nothing Then SensitivityTornadoGraph.PersistToExcel(p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_OPTIONS_SERIALIZATION),
                                                                                            p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_CORE_SERIALIZATION),
                                                                                            p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_TORNADO_GRAPH_CURVE_REFERENCES))
        If SensitivitySpiderGraph IsNot Nothing Then SensitivitySpiderGraph.PersistToExcel(p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_OPTIONS_SERIALIZATION),
                                                                                           p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_CORE_SERIALIZATION),
                                                                                           p_Row.Cell(1, PERSISTENCE_COLUMN_SENS_SPIDER_GRAPH_CURVE_REFERENCES))
        If ScenarioTornadoGraph IsNot Nothing Then ScenarioTornadoGraph.PersistToExcel(p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_OPTIONS_SERIALIZATION),
                                                                                       p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_CORE_SERIALIZATION),
                                                                                       p_Row.Cell(1, PERSISTENCE_COLUMN_SCENARIO_TORNADO_GRAPH_CURVE_REFERENCES))
    End Sub

    Public Property DisplayMode As BrowseWindowDisplayMode
    Public Property SensitivityGraphType As SensitivityGraphType
    ''' <summary>Settings for a Conditional Sensitivities run.</summary>
    Public Property ConditionalSensitivitySettings As SensitivitySettings
    ''' <summary>Settings for a Scenario Analysis run.</summary>
    Public Property ScenarioAnalysisSettings As ScenarioSettings
    ''' <summary>Selected scenario index.</summary>
    Public Property SelectedScenario As Integer
    ''' <summary>Public specified how the Distribution graph should be displayed.</summary>
    Public Property DistributionGraph As SerializedGraph
    ''' <summary>Public specified how the Sensitivity Data Level Tornado.</summary>
    Public Property SensitivityTornadoGraph As SerializedGraph
    ''' <summary>Public specified how the Sensitivity Spider graph should be displayed.</summary>
    Public Property SensitivitySpiderGraph As SerializedGraph
    ''' <summary>Public specified how the Scenario Output Tornado Graph should be displayed.</summary>
    Public Property ScenarioTornadoGraph As SerializedGraph

    ''' <summary>Returns true if none of the property options are set (i.e. all Nothing).</summary>
    Public ReadOnly Property InDefaultState As Boolean
        Get
            ' Compares the record against the default values field by field and returns False at
            ' the first difference. SensitivityGraphType is not examined, so records that differ
            ' only in it still report True.
            If Me.DisplayMode <> BrowseWindowDisplayMode.Distribution Then Return False
            If Me.ConditionalSensitivitySettings IsNot Nothing Then Return False
            If Me.ScenarioAnalysisSettings IsNot Nothing Then Return False
            If Me.SelectedScenario <> 0 Then Return False
            If Me.DistributionGraph IsNot Nothing Then Return False
            If Me.SensitivityTornadoGraph IsNot Nothing Then Return False
            If Me.SensitivitySpiderGraph IsNot Nothing Then Return False
            If Me.ScenarioTornadoGraph IsNot Nothing Then Return False
            Return True
        End Get
    End Property

End Class
