' Holds the report choices for What-If Analysis comparisons and moves them between three stores:
' registry defaults, hard-coded internal defaults and defined names inside a workbook. Every load
' goes through ReadProperties and every save goes through WriteProperties. Both call typed
' ReadValue/WriteValue helpers that first pass each constant key through ResolvedSettingName, so
' one key list gives legacy-named or new-prefixed workbook names and shorter names in other
' stores. The selected output cells are held as Range objects but are persisted and compared as a
' formula string, and the property getter drops ranges that no longer resolve. The query methods
' then turn the flags and selection into report names, model outputs or simulated outputs through
' the RiskContext.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil

''' <summary> Class to hold information regarding reports generated during What-If Analysis comparisons. </summary>
Partial Public Class WhatIfAnalysisReportSettings
    Implements ICloneable
    ''' <summary>
    ''' Shared context used for the registry path, localized strings, range/formula conversion and
    ''' the model and simulation lookups; both constructors set it before anything reads it.
    ''' </summary>
    Private m_Context As RiskContext

    ''' <summary>
    ''' Registry key for saved defaults. Both constructors build it, so SaveAsDefaults works even
    ''' when the settings were loaded from a workbook.
    ''' </summary>
    Dim m_DefaultsRegistryPath As String

    ''' <summary>
    ''' Keys beginning with this prefix keep their exact name when stored in a workbook and have it
    ''' removed when stored anywhere else; see ResolvedSettingName.
    ''' </summary>
    Private Const LEGACY_XLNAME_PREFIX As String = "TopRank"
    Private Const DEFAULTS_REGISTRY_KEY_NAME As String = "What-If Analysis"
    Private Const SECTION_NAME = "Reports"

    ''' <summary>
    ''' The keys below that carry the legacy prefix are the ones GetTopRankNames lists; the three
    ''' unprefixed keys further down get the new workbook prefix instead.
    ''' </summary>
    Private Const NAME_OUTPUT_DETAIL_REPORT As String = "TopRankOutputDetailReport"
    Private Const NAME_SENSITIVITY_GRAPHS_REPORT As String = "TopRankSensitivityGraphs"
    Private Const NAME_SPIDER_GRAPH_REPORT As String = "TopRankSpiderGraphs"
    Private Const NAME_TORNADO_GRAPH_REPORT As String = "TopRankTornadoGraphs"
    Private Const NAME_USE_PERCENT_CHANGE_IN_GRAPHS As String = "TopRankOutputsAsPercentChange"

    Private Const NAME_SELECT_ONLY_TOP_RANKING_INPUTS As String = "TopRankOnlyTopRanking"
    Private Const NAME_SELECT_ONLY_INPUTS_OVER_THRESHOLD As String = "TopRankOnlyInputsOverThreshold"
    Private Const NAME_MAX_INPUTS_PER_GRAPH As String = "TopRankMaxInputsPerGraph"
    Private Const NAME_INPUTS_CHANGE_THRESHOLD As String = "TopRankOnlyInputsChangeThreshold"

    Private Const NAME_SELECT_ALL_OUTPUTS As String = "TopRankReportAllOutputCells"

    Private Const NAME_SUMMARY_REPORT As String = "SummaryReport"
    Private Const NAME_REPORT_DESTINATION As String = "ReportDestination"
    Private Const NAME_SELECTED_OUTPUT_CELLS As String = "SelectedOutputCells"

    ''' <summary>
    ''' Fallbacks passed to every read, returned when the store has no entry for a key.
    ''' </summary>
    Private Const DEFAULT_SUMMARY_REPORT = True
    Private Const DEFAULT_OUTPUT_DETAIL_REPORT = False
    Private Const DEFAULT_SENSITIVITY_GRAPHS_REPORT = False
    Private Const DEFAULT_SPIDER_GRAPH_REPORT = True
    Private Const DEFAULT_TORNADO_GRAPH_REPORT = True
    Private Const DEFAULT_USE_PERCENT_CHANGE_IN_GRAPHS = False
    Private Const DEFAULT_REPORT_DESTINATION = ReportExcelWorkbookType.NewWorkbook
    Private Const DEFAULT_SELECT_ALL_OUTPUTS = True
    Private Const DEFAULT_SELECT_ONLY_TOP_RANKING_INPUTS = True
    Private Const DEFAULT_SELECT_ONLY_INPUTS_OVER_THRESHOLD = True
    Private Const DEFAULT_MAX_INPUTS_PER_GRAPH = 10
    ''' <summary>
    ''' Declared without a type, so this literal is an Integer; ReadProperties wraps it in CDbl to
    ''' reach the Double overload.
    ''' </summary>
    Private Const DEFAULT_INPUTS_CHANGE_THRESHOLD = 0

    ''' <summary>
    ''' Public limits; nothing in this class clamps MaxInputsPerGraph to them, and its setter stores
    ''' any Integer.
    ''' </summary>
    Public Const MAX_NUM_INPUTS_PER_GRAPH As Integer = 32
    Public Const MAX_NUM_INPUTS_PER_TORNADO_GRAPH As Integer = 32
    Public Const MAX_NUM_INPUTS_PER_SPIDER_GRAPH As Integer = 32

    Private m_SummaryReport As Boolean
    Private m_OutputDetailReport As Boolean
    Private m_SensitivityGraphsReport As Boolean
    Private m_SpiderGraphReport As Boolean
    Private m_TornadoGraphReport As Boolean
    Private m_UsePercentChangeInGraphs As Boolean

    Private m_ReportDestination As ReportExcelWorkbookType

    Private m_SelectAllOutputs As Boolean
    ''' <summary>
    ''' Raw ranges as last read or assigned; readers go through the SelectedOutputCells property,
    ''' which filters out ranges that no longer resolve.
    ''' </summary>
    Private m_SelectedOutputCells As Range()

    Private m_SelectOnlyTopRankingInputs As Boolean
    Private m_SelectOnlyInputsOverThreshold As Boolean
    Private m_MaxInputsPerGraph As Integer
    Private m_InputsChangeThreshold As Double

    ''' <summary> Instantiates a What-If Analysis report settings object, reading values from the Excel registry or
    ''' application defaults using a PersistenceStore. </summary>
    ''' <param name="p_Context"> The AddinContext object. </param>
    ''' <param name="p_UseInternalDefaults"> Set to True to force use of internal hard-coded defaults rather than those
    ''' stored in the Excel registry. </param>
    Public Sub New(ByVal p_Context As RiskContext, Optional ByVal p_UseInternalDefaults As Boolean = False)
        m_Context = p_Context
        ' Example: if SettingDefaults(False) returns a base key B, the path becomes B\What-If
        ' Analysis\Reports.
        m_DefaultsRegistryPath = String.Concat(p_Context.SettingDefaults(False), "\" & DEFAULTS_REGISTRY_KEY_NAME & "\" & SECTION_NAME)

        Dim l_Store As PersistenceStore
        ' Both branches end in ReadProperties, so every field is set here; the internal-defaults
        ' store gets no path, and the DEFAULT_ constants are the fallbacks for each read.
        If (p_UseInternalDefaults) Then
            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults, Nothing)
        Else
            l_Store = New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        End If
        ReadProperties(l_Store)
    End Sub

    ''' <summary> Instantiates a What-If Analysis report settings object, reading values from the provided workbook
    ''' using an AddinPersistenceStore. </summary>
    ''' <param name="p_Context"> The AddinContext object. </param>
    ''' <param name="p_Workbook"> The workbook on which the settings are stored. </param>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Workbook As Excel.Workbook)
        m_Context = p_Context
        m_DefaultsRegistryPath = String.Concat(p_Context.SettingDefaults(False), "\" & DEFAULTS_REGISTRY_KEY_NAME & "\" & SECTION_NAME)
        ' Only the workbook is read here; the registry path above is kept for a later
        ' SaveAsDefaults.
        ReadFromWorkbook(p_Workbook)
    End Sub

#Region "Access to Excel Registry as Defaults"

    ''' <summary>
    ''' Writes the current values under the registry path, with names shortened by
    ''' ResolvedSettingName, so later constructions without p_UseInternalDefaults start from them.
    ''' </summary>
    Public Sub SaveAsDefaults()
        Dim PStore = New Core.PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
        WriteProperties(PStore)
    End Sub

#End Region

#Region "Access to Spreadsheet"

    Public Sub SaveToWorkbook(ByVal p_Workbook As Excel.Workbook)
        If p_Workbook Is Nothing Then
            Throw New ArgumentNullException("Workbook")
        End If

        ' The empty third argument together with the empty separator below leaves
        ' ResolvedSettingName as the only source of each defined name.
        Dim PStore As New XLUtil.AddinPersistenceStore(m_Context, p_Workbook, "")
        PStore.NameSeparator = "" 'set the separator to empty so we can control the whole name

        WriteProperties(PStore)
    End Sub

    ''' <summary>
    ''' Overwrites every field, including the selected cells, with the workbook's values, or with
    ''' the DEFAULT_ fallbacks for names not present.
    ''' </summary>
    Public Sub ReadFromWorkbook(ByVal p_Workbook As Excel.Workbook)
        If p_Workbook Is Nothing Then
            Throw New ArgumentNullException("Workbook")
        End If

        Dim PStore As New XLUtil.AddinPersistenceStore(m_Context, p_Workbook, "")
        PStore.NameSeparator = "" 'set the separator to empty so we can control the whole name

        ReadProperties(PStore)
    End Sub

#End Region

    ''' <summary>
    ''' Loads every field from one store. The keys and fallbacks here must stay in step with
    ''' WriteProperties, and legacy keys with GetTopRankNames, or saved settings will not round-trip
    ''' or be found and cleared.
    ''' </summary>
    Private Sub ReadProperties(ByVal p_Store As PersistenceStore)
        ' T is inferred from the default's enum type.
        m_ReportDestination = ReadEnum(p_Store, NAME_REPORT_DESTINATION, DEFAULT_REPORT_DESTINATION)

        m_SummaryReport = ReadValue(p_Store, NAME_SUMMARY_REPORT, DEFAULT_SUMMARY_REPORT)
        m_OutputDetailReport = ReadValue(p_Store, NAME_OUTPUT_DETAIL_REPORT, DEFAULT_OUTPUT_DETAIL_REPORT)
        m_SensitivityGraphsReport = ReadValue(p_Store, NAME_SENSITIVITY_GRAPHS_REPORT, DEFAULT_SENSITIVITY_GRAPHS_REPORT)
        m_SpiderGraphReport = ReadValue(p_Store, NAME_SPIDER_GRAPH_REPORT, DEFAULT_SPIDER_GRAPH_REPORT)
        m_TornadoGraphReport = ReadValue(p_Store, NAME_TORNADO_GRAPH_REPORT, DEFAULT_TORNADO_GRAPH_REPORT)
        m_UsePercentChangeInGraphs = ReadValue(p_Store, NAME_USE_PERCENT_CHANGE_IN_GRAPHS, DEFAULT_USE_PERCENT_CHANGE_IN_GRAPHS)

        m_SelectOnlyTopRankingInputs = ReadValue(p_Store, NAME_SELECT_ONLY_TOP_RANKING_INPUTS, DEFAULT_SELECT_ONLY_TOP_RANKING_INPUTS)
        m_SelectOnlyInputsOverThreshold = ReadValue(p_Store, NAME_SELECT_ONLY_INPUTS_OVER_THRESHOLD, DEFAULT_SELECT_ONLY_INPUTS_OVER_THRESHOLD)
        m_MaxInputsPerGraph = ReadValue(p_Store, NAME_MAX_INPUTS_PER_GRAPH, DEFAULT_MAX_INPUTS_PER_GRAPH)
        ' Without CDbl the Integer overload would be chosen, and the threshold would be read and
        ' returned as an Integer.
        m_InputsChangeThreshold = ReadValue(p_Store, NAME_INPUTS_CHANGE_THRESHOLD, CDbl(DEFAULT_INPUTS_CHANGE_THRESHOLD))

        m_SelectAllOutputs = ReadValue(p_Store, NAME_SELECT_ALL_OUTPUTS, DEFAULT_SELECT_ALL_OUTPUTS)

        Dim l_RangeString As String
        ' An absent entry reads as the empty string.
        l_RangeString = ReadValue(p_Store, NAME_SELECTED_OUTPUT_CELLS, "")
        ' If the parser yields Nothing, an empty array is stored instead, so the
        ' SelectedOutputCells getter always has something to enumerate.
        m_SelectedOutputCells = If(FormulaUtil.ParseStringToRangeOfArray(m_Context, l_RangeString), New Range() {})
    End Sub

    ''' <summary>
    ''' Mirrors ReadProperties key for key, so a store written here reads back into the same values.
    ''' </summary>
    Private Sub WriteProperties(ByVal p_Store As PersistenceStore)
        WriteEnum(p_Store, NAME_REPORT_DESTINATION, m_ReportDestination)

        WriteValue(p_Store, NAME_SUMMARY_REPORT, m_SummaryReport)
        WriteValue(p_Store, NAME_OUTPUT_DETAIL_REPORT, m_OutputDetailReport)
        WriteValue(p_Store, NAME_SENSITIVITY_GRAPHS_REPORT, m_SensitivityGraphsReport)
        WriteValue(p_Store, NAME_SPIDER_GRAPH_REPORT, m_SpiderGraphReport)
        WriteValue(p_Store, NAME_TORNADO_GRAPH_REPORT, m_TornadoGraphReport)
        WriteValue(p_Store, NAME_USE_PERCENT_CHANGE_IN_GRAPHS, m_UsePercentChangeInGraphs)

        WriteValue(p_Store, NAME_SELECT_ONLY_TOP_RANKING_INPUTS, m_SelectOnlyTopRankingInputs)
        WriteValue(p_Store, NAME_SELECT_ONLY_INPUTS_OVER_THRESHOLD, m_SelectOnlyInputsOverThreshold)
        WriteValue(p_Store, NAME_MAX_INPUTS_PER_GRAPH, m_MaxInputsPerGraph)
        WriteValue(p_Store, NAME_INPUTS_CHANGE_THRESHOLD, m_InputsChangeThreshold)

        WriteValue(p_Store, NAME_SELECT_ALL_OUTPUTS, m_SelectAllOutputs)

        ' Uses the filtered property, not the field, so ranges that no longer resolve are not
        ' persisted.
        Dim l_FormulaString As String = FormulaUtil.ParseRangeOfArrayToString(m_Context, SelectedOutputCells, True, False)
        WriteValue(p_Store, NAME_SELECTED_OUTPUT_CELLS, l_FormulaString)
    End Sub

    Public Property SummaryReport As Boolean
        Get
            Return m_SummaryReport
        End Get
        Set(ByVal value As Boolean)
            m_SummaryReport = value
        End Set
    End Property

    Public Property OutputDetailReport As Boolean
        Get
            Return m_OutputDetailReport
        End Get
        Set(ByVal value As Boolean)
            m_OutputDetailReport = value
        End Set
    End Property

    Public Property SensitivityGraphsReport As Boolean
        Get
            Return m_SensitivityGraphsReport
        End Get
        Set(ByVal value As Boolean)
            m_SensitivityGraphsReport = value
        End Set
    End Property

    Public Property SpiderGraphReport As Boolean
        Get
            Return m_SpiderGraphReport
        End Get
        Set(ByVal value As Boolean)
            m_SpiderGraphReport = value
        End Set
    End Property

    Public Property TornadoGraphReport As Boolean
        Get
            Return m_TornadoGraphReport
        End Get
        Set(ByVal value As Boolean)
            m_TornadoGraphReport = value
        End Set
    End Property

    Public Property UsePercentChangeInGraphs As Boolean
        Get
            Return m_UsePercentChangeInGraphs
        End Get
        Set(ByVal value As Boolean)
            m_UsePercentChangeInGraphs = value
        End Set
    End Property

    Public Property ReportDestination As ReportExcelWorkbookType
        Get
            Return m_ReportDestination
        End Get
        Set(ByVal value As ReportExcelWorkbookType)
            m_ReportDestination = value
        End Set
    End Property

    Public Property SelectAllOutputs As Boolean
        Get
            Return m_SelectAllOutputs
        End Get
        Set(ByVal value As Boolean)
            m_SelectAllOutputs = value
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new array from GetValidCells, so changing the returned array does not
    ''' change the setting; the setter stores the passed array itself.
    ''' </summary>
    Public Property SelectedOutputCells As Range()
        Get
            Return GetValidCells(m_SelectedOutputCells).ToArray()
        End Get
        Set(ByVal value As Range())
            m_SelectedOutputCells = value
        End Set
    End Property

    Public Property SelectOnlyTopRankingInputs As Boolean
        Get
            Return m_SelectOnlyTopRankingInputs
        End Get
        Set(ByVal value As Boolean)
            m_SelectOnlyTopRankingInputs = value
        End Set
    End Property

    Public Property SelectOnlyInputsOverThreshold As Boolean
        Get
            Return m_SelectOnlyInputsOverThreshold
        End Get
        Set(ByVal value As Boolean)
            m_SelectOnlyInputsOverThreshold = value
        End Set
    End Property

    Public Property MaxInputsPerGraph As Integer
        Get
            Return m_MaxInputsPerGraph
        End Get
        Set(ByVal value As Integer)
            m_MaxInputsPerGraph = value
        End Set
    End Property

    Public Property InputsChangeThreshold As Double
        Get
            Return m_InputsChangeThreshold
        End Get
        Set(ByVal value As Double)
            m_InputsChangeThreshold = value
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone is shallow: the copy shares m_Context and the same m_SelectedOutputCells
    ''' array with the original, while the value-type fields are copied.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function

    ''' <summary>
    ''' Typed form of the same shallow copy.
    ''' </summary>
    Public Function Clone() As WhatIfAnalysisReportSettings
        Return DirectCast(MemberwiseClone(), WhatIfAnalysisReportSettings)
    End Function

    ''' <summary> Returns whether the two sets of settings are equivalent. </summary>
    ''' <param name="compareTo"> Settings to compare. </param>
    ''' <returns> Boolean value indicating whether the two sets of settings are equivalent. </returns>
    Public Function EquivalentTo(ByVal compareTo As WhatIfAnalysisReportSettings) As Boolean
        ' Compares every persisted field in turn and stops at the first difference; the Double
        ' threshold is compared exactly, with no tolerance.
        Dim b = compareTo

        If b.SummaryReport <> SummaryReport Then Return False
        If b.OutputDetailReport <> OutputDetailReport Then Return False
        If b.SensitivityGraphsReport <> SensitivityGraphsReport Then Return False
        If b.SpiderGraphReport <> SpiderGraphReport Then Return False
        If b.TornadoGraphReport <> TornadoGraphReport Then Return False
        If b.UsePercentChangeInGraphs <> UsePercentChangeInGraphs Then Return False

        If b.ReportDestination <> ReportDestination Then Return False

        If b.SelectAllOutputs <> SelectAllOutputs Then Return False

        If b.SelectOnlyTopRankingInputs <> SelectOnlyTopRankingInputs Then Return False
        If b.SelectOnlyInputsOverThreshold <> SelectOnlyInputsOverThreshold Then Return False
        If b.MaxInputsPerGraph <> MaxInputsPerGraph Then Return False
        If b.InputsChangeThreshold <> InputsChangeThreshold Then Return False

        ' Cells are compared as formula strings. Two arrays holding different Range objects for
        ' the same addresses count as equal, and ranges dropped by the getter on either side are
        ' ignored.
        Dim l_FormulaString1 As String = FormulaUtil.ParseRangeOfArrayToString(m_Context, SelectedOutputCells, True, False)
        Dim l_FormulaString2 As String = FormulaUtil.ParseRangeOfArrayToString(m_Context, b.SelectedOutputCells, True, False)
        If l_FormulaString1 <> l_FormulaString2 Then Return False

        b = Nothing
        Return True
    End Function

#Region "Special Registry Tasks"

    ''' <summary>
    ''' Lists the keys that carry the legacy prefix and so are stored in a workbook under that exact
    ''' name. SummaryReport, ReportDestination and SelectedOutputCells are absent because they are
    ''' stored under the new prefix.
    ''' </summary>
    Private Shared Function GetTopRankNames() As IEnumerable(Of String)
        Return New String() {
            NAME_OUTPUT_DETAIL_REPORT, NAME_SENSITIVITY_GRAPHS_REPORT,
            NAME_SPIDER_GRAPH_REPORT, NAME_TORNADO_GRAPH_REPORT, NAME_USE_PERCENT_CHANGE_IN_GRAPHS,
            NAME_SELECT_ONLY_TOP_RANKING_INPUTS, NAME_SELECT_ONLY_INPUTS_OVER_THRESHOLD,
            NAME_MAX_INPUTS_PER_GRAPH, NAME_INPUTS_CHANGE_THRESHOLD, NAME_SELECT_ALL_OUTPUTS
        }
    End Function

#End Region

#Region "Special Workbook Tasks"

    ''' <summary> Returns whether or not the specified Excel workbook contains any report settings. </summary>
    ''' <param name="p_Workbook"> Workbook to scan for report settings. </param>
    ''' <returns> Boolean value indicating whether or not the specified Excel workbook contains report settings. </returns>
    Public Shared Function WorkbookContainsSettings(ByVal p_Workbook As Excel.Workbook) As Boolean

        'look for @RISK settings names by looking for the @RISK name prefix
        For Each l_Name As Excel.Name In p_Workbook.Names
            ' Any name with the new prefix counts; this is the same prefix ResolvedSettingName
            ' adds for workbook stores.
            If l_Name.Name.StartsWith("_AtRisk_WhatIfSetting_Reports_") Then Return True
        Next

        'look for older-style TopRank names in the workbook.
        For Each l_Name In GetTopRankNames()
            ' This second pass catches the legacy-named keys, which ResolvedSettingName writes to
            ' workbooks without the new prefix.
            If XLWorkbook.DefinedNameExists(p_Workbook, l_Name, False) Then Return True
        Next

        Return False
    End Function

    ''' <summary> Deletes report settings data from the specified workbook. </summary>
    ''' <param name="p_Workbook"> Workbook from which to delete report settings. </param>
    Public Shared Sub ClearSettingsFromWorkbook(ByVal p_Workbook As Excel.Workbook)

        'look for @RISK settings names by looking for the @RISK name prefix
        For Each l_Name As Excel.Name In p_Workbook.Names
            If l_Name.Name.StartsWith("_AtRisk_WhatIfSetting_Reports_") Then
                l_Name.Delete()
            End If
        Next

        'look for older-style TopRank names in the workbook.
        For Each l_Name In GetTopRankNames()
            ' Each legacy name is deleted through a helper that ignores names that are not
            ' present.
            DeleteWorkbookValue(p_Workbook, l_Name)
        Next
    End Sub

    Private Shared Sub DeleteWorkbookValue(ByVal p_Workbook As Excel.Workbook, ByVal p_ItemName As String)
        ' Names.Item raises an error when the name does not exist; swallowing it lets clearing
        ' finish on a workbook that lacks some of these names.
        On Error Resume Next
        p_Workbook.Names.Item(p_ItemName).Delete()
        On Error GoTo 0
    End Sub

#End Region

    ''' <summary> Returns an Excel-localized comma-separated string list of the TopRank reports to be generated. </summary>
    ''' <returns> An Excel-localized comma-separated string list of the TopRank reports. </returns>
    Public Function GetReportNames(ByVal p_Separator As String) As String
        ' Example with separator ", ": Summary and Tornado selected give the Summary text, then ",
        ' ", then the Tornado text. With only Spider selected the string ends in the separator,
        ' which the last line trims. UsePercentChangeInGraphs is a display option and adds
        ' nothing.
        GetReportNames = ""
        ' Each resource key is this constant or literal appended to the
        ' WhatIfAnalysisReportSettings_MiscText_ prefix inside GetMiscTextString.
        If SummaryReport Then GetReportNames = GetReportNames & GetMiscTextString(NAME_SUMMARY_REPORT) & p_Separator
        If OutputDetailReport Then GetReportNames = GetReportNames & GetMiscTextString("OutputDetailReport") & p_Separator
        If SensitivityGraphsReport Then GetReportNames = GetReportNames & GetMiscTextString("SensitivityGraphsReport") & p_Separator
        If SpiderGraphReport Then GetReportNames = GetReportNames & GetMiscTextString("SpiderGraphReport") & p_Separator
        ' The last entry appends no separator. When it is off, the trailing separator left by an
        ' earlier entry is trimmed below.
        If TornadoGraphReport Then GetReportNames = GetReportNames & GetMiscTextString("TornadoGraphReport")
        GetReportNames = StringUtil.RemoveTrailingString(GetReportNames, p_Separator)
    End Function

    ''' <summary> Returns whether or not any reports are selected. </summary>
    ''' <returns> Boolean indicating whether or not any reports are selected. </returns>
    Public Function AnyReportSelected() As Boolean
        ' UsePercentChangeInGraphs is not a report, so it does not count on its own.
        If SummaryReport Then Return True
        If OutputDetailReport Then Return True
        If SensitivityGraphsReport Then Return True
        If SpiderGraphReport Then Return True
        If TornadoGraphReport Then Return True

        Return False
    End Function

    ''' <summary> Returns a list containing each output corresponding to the selected cells in the report settings. </summary>
    ''' <returns> Enumerable list of defined outputs corresponding to the selected Excel cells. </returns>
    Public Function GetSelectedModelOutputs() As IEnumerable(Of ModelOutput)
        Dim l_ModelOutputs As New List(Of ModelOutput)

        ' With all outputs selected, the stored cells are ignored and the result follows model
        ' output index order, from 0 to NumOutputs-1.
        If SelectAllOutputs Then
            For l_Output = 0 To m_Context.ModelScan.NumOutputs - 1
                l_ModelOutputs.Add(m_Context.ModelScan.GetModelOutput(l_Output))
            Next
        Else
            ' Otherwise each cell of each selected range is mapped to the output indices defined
            ' in it. Cells without outputs add nothing, and a cell covered by two selected ranges
            ' adds its outputs twice.
            For Each l_Range In SelectedOutputCells
                For Each l_Cell As Range In l_Range.Cells
                    For Each l_ModelIndex In m_Context.ModelScan.GetModelIndicesByCell(l_Cell, RiskFunctionType.Output, 0)
                        l_ModelOutputs.Add(m_Context.ModelScan.GetModelOutput(l_ModelIndex))
                    Next
                Next
            Next
        End If
        Return l_ModelOutputs
    End Function

    ''' <summary> Returns a list containing each simulated output corresponding to the selected cells in the report
    ''' settings, optionally restricted to a specified simulation. </summary>
    ''' <param name="p_SimulationIndex"> Optional parameter specifying which simulation to use as the source. </param>
    ''' <returns> Enumerable list of defined outputs corresponding to the selected Excel cells. </returns>
    Public Function GetSelectedSimulatedOutputs(Optional ByVal p_SimulationIndex As Integer = -1) As IEnumerable(Of SimulatedOutput)
        Dim l_Result As New List(Of SimulatedOutput)
        Dim l_RangeRef As SimulatedResultReference?

        ' A p_SimulationIndex of -1 means all completed simulations; any other value sets both
        ' bounds to that one index. Example: with 3 completed simulations, -1 gives 0 to 2 and 1
        ' gives 1 to 1. With none completed and -1, the end is -1, the inner loops never run and
        ' the result is empty.
        Dim l_SimBegin As Integer = If(p_SimulationIndex = -1, 0, p_SimulationIndex)
        Dim l_SimEnd As Integer = If(p_SimulationIndex = -1, m_Context.SimulationResults.NumCompletedSimulations - 1, p_SimulationIndex)

        ' Results are grouped by output, then by simulation. Two outputs over three simulations
        ' give output 0 for sims 0, 1 and 2, then output 1 for sims 0, 1 and 2.
        If SelectAllOutputs Then
            For l_Output = 0 To m_Context.SimulationResults.NumOutputs - 1
                For l_Sim As Integer = l_SimBegin To l_SimEnd
                    l_Result.Add(m_Context.SimulationResults.SimulatedOutputResult(l_Output, l_Sim))
                Next
            Next
        Else
            For Each l_Range In SelectedOutputCells
                For Each l_Cell As Range In l_Range.Cells
                    ' A cell with no simulated output gives an empty reference and is skipped;
                    ' otherwise its ItemIndex is the output index used below.
                    l_RangeRef = m_Context.SimulationResults.SimulatedResultReferenceFromCell(l_Cell, SimulatedResultReferenceType.SimulatedOutput, -1, 0, False)
                    If l_RangeRef.HasValue Then
                        For l_Sim As Integer = l_SimBegin To l_SimEnd
                            l_Result.Add(m_Context.SimulationResults.SimulatedOutputResult(l_RangeRef.Value.ItemIndex, l_Sim))
                        Next
                    End If
                Next
            Next
        End If

        Return l_Result
    End Function

    ''' <summary>
    ''' Keeps, in their original order, only ranges that are not Nothing, that have a non-empty
    ''' AddressLocal and that do not raise when read.
    ''' </summary>
    Private Function GetValidCells(ByVal p_Ranges As IEnumerable(Of Range)) As IEnumerable(Of Range)

        Dim l_ValidEnumerable As New List(Of Range)

        For Each l_Range In p_Ranges
            Try
                If l_Range Is Nothing Then Continue For
                ' Reading the address is the test: a range whose cells were deleted raises here
                ' and is caught below.
                If l_Range.AddressLocal() <> "" Then l_ValidEnumerable.Add(l_Range)
            Catch ex As Exception
                ' Do nothing, just don't add this cell.  
                ' Probably an error because this cell was deleted.
            End Try
        Next

        Return l_ValidEnumerable
    End Function

#Region "Localized Strings"

    Private Function GetMiscTextString(ByVal p_PartialResourceKey As String, Optional ByVal p_SubstitutionArg0 As String = Nothing,
                                       Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing,
                                       Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
        ' Example: the key SpiderGraphReport looks up
        ' WhatIfAnalysisReportSettings_MiscText_SpiderGraphReport in the RiskApp category, and the
        ' four optional arguments are passed on for substitution.
        Return m_Context.ResourceString(LocalizedStringCategory.RiskApp, "WhatIfAnalysisReportSettings_MiscText_" & p_PartialResourceKey,
                                        p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

#End Region

#Region "PersistenceStore Tasks"

    ''' <summary>
    ''' Maps a constant key to the name actually stored. In a workbook store,
    ''' TopRankMaxInputsPerGraph stays as it is and SummaryReport becomes
    ''' _AtRisk_WhatIfSetting_Reports_SummaryReport. In any other store the legacy prefix is
    ''' removed, giving MaxInputsPerGraph, while SummaryReport is left unchanged.
    ''' </summary>
    Private Function ResolvedSettingName(ByVal p_Store As PersistenceStore, ByVal p_Name As String) As String
        If p_Store.Location = PersistenceStore.StorageLocation.Workbook Then
            If p_Name.StartsWith(LEGACY_XLNAME_PREFIX) Then
                Return p_Name 'legacy XLAtRisk setting from an older toolbar workbook
            Else
                Return "_AtRisk_WhatIfSetting_Reports_" & p_Name 'new improved @RISK setting
            End If
        Else
            Return StringUtil.RemoveLeadingString(p_Name, LEGACY_XLNAME_PREFIX)  'strip out "TopRank" for better readability
        End If
    End Function

    ''' <summary>
    ''' Each typed overload resolves the name first and passes Nothing as the store's second
    ''' argument. The type of the default chooses the overload, and that fixes the returned type.
    ''' </summary>
    Private Function ReadValue(ByVal p_Store As PersistenceStore, ByVal p_ItemName As String, ByVal p_DefaultValue As String) As String
        p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
        Return p_Store.ReadValue(p_ItemName, Nothing, p_DefaultValue)
    End Function

    Private Function ReadValue(ByVal p_Store As PersistenceStore, ByVal p_ItemName As String, ByVal p_DefaultValue As Boolean) As Boolean
        p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
        Return p_Store.ReadValue(p_ItemName, Nothing, p_DefaultValue)
    End Function

    Private Function ReadValue(ByVal p_Store As PersistenceStore, ByVal p_ItemName As String, ByVal p_DefaultValue As Integer) As Integer
        p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
        Return p_Store.ReadValue(p_ItemName, Nothing, p_DefaultValue)
    End Function

    Private Function ReadValue(ByVal p_Store As PersistenceStore, ByVal p_ItemName As String, ByVal p_DefaultValue As Double) As Double
        p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
        Return p_Store.ReadValue(p_ItemName, Nothing, p_DefaultValue)
    End Function

    Private Function ReadEnum(Of T)(ByVal p_Store As PersistenceStore, ByVal p_ItemName As String, ByVal p_DefaultValue As T) As T
        p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
        Return p_Store.ReadEnum(p_ItemName, Nothing, p_DefaultValue)
    End Function

    ''' <summary>
    ''' The write overloads resolve names exactly as the read overloads do, so a value written to a
    ''' store is read back from the same name.
    ''' </summary>
    Private Sub WriteValue(ByVal p_Store As PersistenceStore, ByVal p_ItemName As String, ByVal p_Value As String)
        p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
        p_Store.WriteValue(p_ItemName, Nothing, p_Value)
    End Sub

    Private Sub WriteValue(ByVal p_Store As PersistenceStore, ByVal p_ItemName As String, ByVal p_Value As Boolean)
        p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
        p_Store.WriteValue(p_ItemName, Nothing, p_Value)
    End Sub

    Private Sub WriteValue(ByVal p_Store As PersistenceStore, ByVal p_ItemName As String, ByVal p_Value As Integer)
        p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
        p_Store.WriteValue(p_ItemName, Nothing, p_Value)
    End Sub

    Private Sub WriteValue(ByVal p_Store As PersistenceStore, ByVal p_ItemName As String, ByVal p_Value As Double)
        p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
        p_Store.WriteValue(p_ItemName, Nothing, p_Value)
    End Sub

    Private Sub WriteEnum(Of T)(ByVal p_Store As PersistenceStore, ByVal p_ItemName As String, ByVal p_Value As T)
        p_ItemName = ResolvedSettingName(p_Store, p_ItemName)
        p_Store.WriteEnum(p_ItemName, Nothing, p_Value)
    End Sub


#End Region

End Class
