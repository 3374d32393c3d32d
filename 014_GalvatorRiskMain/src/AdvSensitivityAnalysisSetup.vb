' Holds the settings of an advanced sensitivity analysis: the cell to monitor, the statistic
' tracked on it, the report choices, and input groups whose cells or distribution functions are
' stepped through variation values. It validates and counts these settings and persists them in an
' Excel workbook. The workbook constructor loads from one of two hidden-sheet layouts. The V0
' sheet is recognised by "selectionIndex" in A1 and read together with workbook defined names;
' otherwise the V8 sheet is read, with its columns found by header label. SaveSettings writes the
' V8 sheet, the defined names and, when it can be written, the V0 sheet, all under manual
' calculation. UpdateListOfInputsInCells rebuilds each group's inputs from its ranges while
' keeping the user's enabled flags and alternate names.
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil.XLRange
Imports Galvator.DT.Graphing

Partial Public Class AdvSensitivityAnalysisSetup
    ''' <summary>
    ''' Supplies localization, string servers, the product version and formula helpers; every
    ''' constructor sets it before any other member runs.
    ''' </summary>
    Private m_Context As RiskContext

#Region "Constants"

    ''' <summary>
    ''' Upper bound on steps or variation values per group; Validate requires between 2 and this
    ''' many, and counts read from a workbook are clamped to it. The V8 layout reserves 20 columns
    ''' each for variation values and analysis names, matching this limit.
    ''' </summary>
    Public Const MAX_NUM_STEPS As Integer = 20

    ''' <summary>
    ''' Caps the distinct cells a group may cover (checked by Validate through
    ''' RemoveDuplicatedCells) and the number of ranges read back from a V8 sheet; the V0 loader
    ''' also clamps its step count with it.
    ''' </summary>
    Public Const MAX_CELLS_IN_INPUT_GROUP As Integer = 20
    ''' <summary>
    ''' Limit on enabled inputs summed over all groups, checked at the end of the top-level
    ''' Validate.
    ''' </summary>
    Public Const MAX_INPUTS_ENABLED As Integer = 20

    ''' <summary>
    ''' Name of the hidden sheet with the fixed-column V0 layout; the loader treats it as V0 only
    ''' when its A1 holds the text "selectionIndex".
    ''' </summary>
    Private Const PERSISTENCE_WORKSHEETNAME_V0 As String = "senseInfo"
    ''' <summary>
    ''' Name of the hidden sheet with the header-labelled V8 layout, looked at only when no V0 sheet
    ''' is recognised.
    ''' </summary>
    Private Const PERSISTENCE_WORKSHEETNAME_V8 As String = "_AdvSensInfo_"

    'General definitions
    Private Const PERSISTENCE_HEADER_MAIN_RECOMMENDEDVERSION As String = "RecommendedVersion"
    ''' <summary>
    ''' Labels written in row 1 of the V8 sheet. On load each label is looked up to find its column,
    ''' so the text of these constants, not the column order, ties saving and loading together.
    ''' </summary>
    Private Const PERSISTENCE_HEADER_MAIN_REQUIREDVERSION As String = "RequiredVersion"
    Private Const PERSISTENCE_HEADER_MAIN_CELLTOMONITOR As String = "CellToMonitor"
    Private Const PERSISTENCE_HEADER_MAIN_TRACKINGSTATISTIC As String = "TrackingStatistic"
    Private Const PERSISTENCE_HEADER_MAIN_TRACKINGSTATISTICPERCENTILE As String = "TrackingStatisticPercentile"
    Private Const PERSISTENCE_HEADER_MAIN_INCLUDESIMTABLES As String = "IncludeSimtables"
    Private Const PERSISTENCE_HEADER_MAIN_INCLUDEDREPORTS As String = "IncludedReports"
    Private Const PERSISTENCE_HEADER_MAIN_REPORTDESTINATION As String = "ReportDestination"
    Private Const PERSISTENCE_HEADER_MAIN_NUMGROUPS As String = "NumGroups"
    Private Const PERSISTENCE_HEADER_MAIN_NUMINPUTS As String = "NumInputs"

    ''' <summary>
    ''' Labels of the group table header row in the V8 sheet; a label of a multi-column field such
    ''' as Ranges, VariationValues or AnalysisNames marks only the first of its consecutive columns.
    ''' </summary>
    Private Const PERSISTENCE_HEADER_GROUP_INPUTTYPE As String = "InputType"
    Private Const PERSISTENCE_HEADER_GROUP_RANGESCOUNT As String = "RangesCount"
    Private Const PERSISTENCE_HEADER_GROUP_RANGES As String = "Ranges"
    Private Const PERSISTENCE_HEADER_GROUP_BASEVALUEISAUTO As String = "BaseValueIsAuto"
    Private Const PERSISTENCE_HEADER_GROUP_BASEVALUE As String = "BaseValue"
    Private Const PERSISTENCE_HEADER_GROUP_FIXDISTRIBUTIONWHENNOTSTEPPING As String = "FixDistributionWhenNotStepping"
    Private Const PERSISTENCE_HEADER_GROUP_VARIATIONMETHOD As String = "VariationMethod"
    Private Const PERSISTENCE_HEADER_GROUP_NUMSTEPS As String = "NumSteps"
    Private Const PERSISTENCE_HEADER_GROUP_VARIATIONMINIMUM As String = "VariationMinimum"
    Private Const PERSISTENCE_HEADER_GROUP_VARIATIONMAXIMUM As String = "VariationMaximum"
    Private Const PERSISTENCE_HEADER_GROUP_VARIATIONTABLERANGE As String = "VariationTableRange"
    Private Const PERSISTENCE_HEADER_GROUP_VARIATIONVALUES As String = "VariationValues"
    Private Const PERSISTENCE_HEADER_GROUP_ANALYSISNAMESCOUNT As String = "AnalysisNamesCount"
    Private Const PERSISTENCE_HEADER_GROUP_ANALYSISNAMES As String = "AnalysisNames"
    Private Const PERSISTENCE_HEADER_GROUP_ANALYSISNAMESRANGE As String = "AnalysisNamesRange"
    Private Const PERSISTENCE_HEADER_GROUP_ISDATE As String = "IsDate"


    ''' <summary>
    ''' Labels of the inputs table header row; each later row holds one input, linked to its group
    ''' by the zero-based GroupIndex.
    ''' </summary>
    Private Const PERSISTENCE_HEADER_INPUT_GROUPINDEX As String = "GroupIndex"
    Private Const PERSISTENCE_HEADER_INPUT_CELL As String = "Cell"
    Private Const PERSISTENCE_HEADER_INPUT_ENABLED As String = "Enabled"
    Private Const PERSISTENCE_HEADER_INPUT_DISTRIBUTIONPOSITION As String = "DistributionPosition"
    Private Const PERSISTENCE_HEADER_INPUT_ALTERNATENAME As String = "AlternateName"

    ''' <summary>
    ''' Used in place of a version string when the V8 sheet has no version column.
    ''' </summary>
    Private Const PERSISTENCE_VERSION_000 As String = "0.0.0"
    ''' <summary>
    ''' Written as both the recommended and the required version by SaveSettingsToWorksheetV8; a
    ''' workbook whose required version exceeds m_Context.Version is not loaded.
    ''' </summary>
    Private Const PERSISTENCE_VERSION_820 As String = "8.2.0"

#End Region

#Region "Public Enums"

    ''' <summary>
    ''' Cell-based inputs vary a cell's value; distribution-based inputs address one distribution
    ''' function inside a cell's formula through DistributionPosition. The V0 sheet stores this as
    ''' the Boolean isInput, where True means distribution-based.
    ''' </summary>
    Public Enum InputTypeEnum As Integer
        CellBasedInput = 0
        DistributionBasedInput = 1
    End Enum

    ''' <summary>
    ''' Persisted as integers in the V8 sheet. The V0 sheet stores the first six as their value plus
    ''' one, so DistributionPercentiles (3) is written as 4; NoVariation and Continuous have no V0
    ''' code.
    ''' </summary>
    Public Enum VariationMethodEnum As Integer
        PercentChangeFromBaseValue = 0
        ActualChangeFromBaseValue = 1
        MinMaxRange = 2
        DistributionPercentiles = 3
        ValuesFromTable = 4
        ValuesFromExcelRange = 5
        NoVariation = 6
        Continuous = 7
    End Enum

    ''' <summary>
    ''' Bit flags, so several reports combine with Or and are tested with And; the default Summary,
    ''' PercentilesGraph, PercentChangeGraph and Tornado set sums to 1 + 16 + 32 + 64 = 113.
    ''' </summary>
    Public Enum ReportType As Integer
        SummaryReport = 1
        BoxWhiskerPlot = 2
        InputGraphs = 4
        QuickReport = 8
        PercentilesGraph = 16
        PercentChangeGraph = 32
        Tornado = 64
        InputsRank = 128
        NoReports = 0
    End Enum
#End Region

#Region "Public Data"

    ''' <summary>
    ''' Resolves localized messages under the AdvSensitivityAnalysis key, such as the errors
    ''' SaveSettings throws for protected workbooks or sheets.
    ''' </summary>
    Private m_StringServer As StringServer

    ''' <summary>
    ''' One varied item of a group: either a cell, or a single distribution function inside a cell's
    ''' formula chosen by DistributionPosition.
    ''' </summary>
    Public Class AnalysisInput
        Public Property Cell As Excel.Range
        ' If AlternateName remains unchanged, it will be displayed depending on Settings.DisplayCellReferencesInsteadOfNames
        ' It should be set to Nothing if the original defined name was used.
        Public Property AlternateName As String
        ''' <summary>
        ''' Zero for cell-based inputs; for distribution-based inputs the one-based index of the
        ''' function in the cell's formula, as UpdateListOfInputsInCells assigns it.
        ''' </summary>
        Public Property DistributionPosition As Integer
        ''' <summary>
        ''' Only enabled inputs count toward simulations and toward MAX_INPUTS_ENABLED; inputs found
        ''' by UpdateListOfInputsInCells start disabled unless a matching old input was enabled.
        ''' </summary>
        Public Property Enabled As Boolean
        ''' <summary>
        ''' The cell's local-language formula for cell-based inputs, or only the text of the one
        ''' distribution function for distribution-based inputs.
        ''' </summary>
        Public Property FormulaLocal As String
        ' The name of the defined name if any or the alternate name if CellAddresses are used ( xlA1 style)
        Public Property ResolvedDefaultName As String
        ' The resolved base distribution value
        Public Property ResolvedBaseValue As Double
        Public Property NumberFormatter As DistributionNumberFormatter

        ''' <summary>
        ''' NaN marks the base value as not yet resolved.
        ''' </summary>
        Public Sub New()
            ResolvedBaseValue = Double.NaN
        End Sub

        ''' <summary>
        ''' Field-by-field copy; the Excel range and the number formatter are object references, so
        ''' the copy shares them with the original.
        ''' </summary>
        Public Sub New(p_Original As AnalysisInput)
            With p_Original
                Cell = .Cell
                AlternateName = .AlternateName
                DistributionPosition = .DistributionPosition
                Enabled = .Enabled
                FormulaLocal = .FormulaLocal
                ResolvedDefaultName = .ResolvedDefaultName
                ResolvedBaseValue = .ResolvedBaseValue
                NumberFormatter = .NumberFormatter
            End With
        End Sub

        ''' <summary>
        ''' Only requires a cell; position, names and formula text are not checked.
        ''' </summary>
        Public Sub Validate()
            If (Cell Is Nothing) Then Throw New Exception("Cell reference for an input not specified.")
        End Sub

        ''' <summary>
        ''' Returns the cell's visible defined name when there is one, otherwise the localized
        ''' default label built from the relative A1 address, such as B7 rather than $B$7.
        ''' </summary>
        Public Shared Function GetCellName(p_Context As RiskContext, p_Cell As Excel.Range) As String
            GetCellName = GetExcelDefinedNameIfVisible(p_Cell)
            If String.IsNullOrWhiteSpace(GetCellName) Then
                GetCellName = p_Context.ResourceString(LocalizedStringCategory.SIM, "AdvSensitivityAnalysis_Input_DefaultName",
                                                       p_Cell.Address(RowAbsolute:=False, ColumnAbsolute:=False, ReferenceStyle:=Excel.XlReferenceStyle.xlA1))
            End If
        End Function
    End Class

    Partial Public Class InputGroup
        ''' <summary>
        ''' A group of ranges varied with one shared method and parameter set; SingleInputs lists
        ''' the per-cell or per-distribution inputs that UpdateListOfInputsInCells derives from
        ''' Ranges.
        ''' </summary>
        Private m_Context As RiskContext
        Private m_StringServer As StringServer
        ''' <summary>
        ''' Worksheet areas defining the group; they may overlap, and duplicated cells are removed
        ''' whenever the group is counted or expanded.
        ''' </summary>
        Public Property Ranges As Excel.Range()
        Public Property InputType As AdvSensitivityAnalysisSetup.InputTypeEnum
        Public Property SingleInputs As List(Of AnalysisInput)
        ''' <summary>
        ''' NaN means the base is taken from each cell itself and is saved as BaseValueIsAuto;
        ''' infinity is rejected by Validate.
        ''' </summary>
        Public Property BaseValue As Double
        Public Property VariationMethod As VariationMethodEnum
        ''' <summary>
        ''' For percent change these are fractions (-0.1 means -10%), for actual change they are
        ''' offsets added to the base, and for MinMaxRange they are the end values themselves.
        ''' </summary>
        Public Property VariationMinimum As Double
        Public Property VariationMaximum As Double
        ''' <summary>
        ''' Used by the three interpolating methods only; the other methods take their step count
        ''' from VariationValues or VariationTableRange.
        ''' </summary>
        Public Property NumSteps As Integer
        ''' <summary>
        ''' Percentiles as fractions from 0 to 1 for DistributionPercentiles, or the values
        ''' themselves for ValuesFromTable.
        ''' </summary>
        Public Property VariationValues As Double()
        Public Property VariationTableRange As Excel.Range
        Public Property AnalysisNames As String()
        Public Property AnalysisNamesRange As Excel.Range
        Public Property FixDistributionsWhenNotStepping As Boolean
        ''' <summary>
        ''' Nothing means undetermined; UpdateListOfInputsInCells fills it from the first input
        ''' found when asked, and the V8 sheet stores Nothing as the text Null.
        ''' </summary>
        Public Property ValuesAreDates As Boolean?

        ''' <summary>
        ''' A new group starts as distribution-based with the seven default percentiles and an
        ''' automatic base.
        ''' </summary>
        Public Sub New(p_Context As RiskContext)
            m_Context = p_Context
            InitializeStringServer()
            InitializeWithDefaults()
        End Sub

        Private Sub InitializeWithDefaults()
            InputType = InputTypeEnum.DistributionBasedInput
            SingleInputs = New List(Of AnalysisInput)
            BaseValue = Double.NaN
            VariationMethod = VariationMethodEnum.DistributionPercentiles
            ' Seven percentiles from 1% to 99%, so a new group with three enabled inputs counts 21
            ' simulations.
            VariationValues = {0.01, 0.05, 0.25, 0.5, 0.75, 0.95, 0.99}
            FixDistributionsWhenNotStepping = False
            ValuesAreDates = Nothing
        End Sub

        Private Sub InitializeStringServer()
            m_StringServer = m_Context.CreateStringServer(LocalizedStringCategory.SIM, "AdvSensitivityAnalysis_InputGroup")
        End Sub

        ''' <summary>
        ''' Copies the arrays and creates new AnalysisInput objects, so editing the copy's lists
        ''' leaves the original untouched; Excel ranges stay shared references and the string server
        ''' is created anew.
        ''' </summary>
        Public Sub New(p_Original As InputGroup)
            With p_Original
                m_Context = .m_Context
                InitializeStringServer()
                Ranges = .Ranges.ToArray
                InputType = .InputType
                SingleInputs = .SingleInputs.Select(Function(x) New AnalysisInput(x)).ToList
                BaseValue = .BaseValue
                VariationMethod = .VariationMethod
                VariationMinimum = .VariationMinimum
                VariationMaximum = .VariationMaximum
                NumSteps = .NumSteps
                VariationValues = .VariationValues.ToArray
                VariationTableRange = .VariationTableRange
                AnalysisNames = .AnalysisNames?.ToArray
                AnalysisNamesRange = .AnalysisNamesRange
                FixDistributionsWhenNotStepping = .FixDistributionsWhenNotStepping
                ValuesAreDates = .ValuesAreDates
            End With
        End Sub

        ''' <summary>
        ''' Enabled inputs times values per input. For example, 3 enabled inputs with MinMaxRange
        ''' and NumSteps 5 give 15, and with the default seven percentiles they give 21. NoVariation
        ''' and Continuous match no case and count one run per enabled input.
        ''' </summary>
        Public Function TotalNumSimulations() As Integer
            Dim NumCells = SingleInputs.Where(Function(x) x.Enabled).Count
            ' A group without enabled inputs contributes nothing, whatever its variation settings.
            If NumCells = 0 Then
                Return 0
            End If
            Select Case VariationMethod
                Case VariationMethodEnum.PercentChangeFromBaseValue, VariationMethodEnum.ActualChangeFromBaseValue, VariationMethodEnum.MinMaxRange
                    NumCells = NumCells * NumSteps
                Case VariationMethodEnum.DistributionPercentiles, VariationMethodEnum.ValuesFromTable
                    NumCells = NumCells * VariationValues.Count
                Case VariationMethodEnum.ValuesFromExcelRange
                    ' Every cell of the table range is a value, so a 2x3 range gives six runs per
                    ' input.
                    NumCells = NumCells * VariationTableRange.Cells.Count
            End Select
            Return NumCells
        End Function

        Public Function NumInputsEnabled() As Integer
            Return SingleInputs.Where(Function(x) x.Enabled).Count
        End Function

        ''' <summary>
        ''' Joins the localized location text and the variation text with a comma; the location is
        ''' cut off after two ranges when there are more than three.
        ''' </summary>
        Public Function Summary() As String
            Dim LocationString = LocationDisplayString(True)
            Dim Suffix As String
            If InputType = InputTypeEnum.CellBasedInput Then
                ' Reuses the input-cell header constant, whose text is Cell, to form the resource
                ' key CellBasedInputs, so renaming that constant also changes this key.
                Suffix = PERSISTENCE_HEADER_INPUT_CELL
            Else
                Suffix = "Distribution"
            End If
            Summary = m_StringServer.ResourceString(Suffix & "BasedInputs", LocationString)
            ' Since this is sequential SA, only one variation at a time...
            Dim VariationString = VariationSummary()
            Summary = Summary & ", " & VariationString
        End Function

        ''' <summary>
        ''' Joins the ranges' display strings with the Excel list separator plus a space. With the
        ''' cut-off and four or more ranges, only the first two appear, followed by the separator
        ''' and an ellipsis; exactly three ranges are all shown.
        ''' </summary>
        Public Function LocationDisplayString(p_CutOffAfterCoupleOfRanges As Boolean) As String
            Dim Separator As String = m_Context.ExcelLocalization.ListSeparator
            If p_CutOffAfterCoupleOfRanges AndAlso Ranges.Length > 3 Then
                LocationDisplayString = String.Concat(String.Join(Separator & " ", Ranges.Take(2).Select(AddressOf XLRange.ToDialogDisplayString)), Separator, " ...")
            Else
                LocationDisplayString = String.Join(Separator & " ", Ranges.Select(AddressOf XLRange.ToDialogDisplayString))
            End If
        End Function

        ''' <summary>
        ''' Returns the localized description of the variation parameters; percent changes are
        ''' scaled by 100, so -0.1 and 0.2 read -10% and 20%, and methods without a case give an
        ''' empty string.
        ''' </summary>
        Public Function VariationSummary() As String
            Dim ParameterString As String
            Select Case VariationMethod
                Case VariationMethodEnum.PercentChangeFromBaseValue
                    ParameterString = m_StringServer.ResourceString("VariationSummary_PercentChangeFromBaseValue", VariationMinimum * 100 & "%", VariationMaximum * 100 & "%")
                Case VariationMethodEnum.ActualChangeFromBaseValue
                    ParameterString = m_StringServer.ResourceString("VariationSummary_ActualChangeFromBaseValue", CStr(VariationMinimum), CStr(VariationMaximum))
                Case VariationMethodEnum.MinMaxRange
                    ParameterString = m_StringServer.ResourceString("VariationSummary_MinMaxRange", CStr(VariationMinimum), CStr(VariationMaximum))
                Case VariationMethodEnum.DistributionPercentiles
                    ' Shows only the smallest and largest percentile, each formatted as a
                    ' percentile label.
                    ParameterString = m_StringServer.ResourceString("VariationSummary_DistributionPercentiles", FormatUtil.FormatPercentileLabel(VariationValues.Min, False), FormatUtil.FormatPercentileLabel(VariationValues.Max, False))
                Case VariationMethodEnum.ValuesFromTable
                    ParameterString = m_StringServer.ResourceString("VariationSummary_ValuesFromTable", CStr(VariationValues.Min), CStr(VariationValues.Max))
                Case VariationMethodEnum.ValuesFromExcelRange
                    ParameterString = m_StringServer.ResourceString("VariationSummary_ValuesFromExcelRange", VariationTableRange.ToDialogDisplayString())
                Case Else
                    ParameterString = ""
            End Select
            VariationSummary = ParameterString
        End Function

        ''' <summary>
        ''' Throws on the first broken rule: a known input type, a finite base, method-specific
        ''' checks, at most MAX_NUM_STEPS analysis names, a cell on every single input, and at most
        ''' MAX_CELLS_IN_INPUT_GROUP distinct cells in a group that is not empty.
        ''' </summary>
        Public Sub Validate()
            If Not ValidInputType(InputType) Then Throw New Exception("Invalid input type.")
            ' NaN passes here because it stands for a base taken from the cell.
            If Double.IsInfinity(BaseValue) Then Throw New Exception("Base value cannot be infinity.")
            Select Case VariationMethod
                Case VariationMethodEnum.PercentChangeFromBaseValue,
                     VariationMethodEnum.ActualChangeFromBaseValue,
                     VariationMethodEnum.MinMaxRange
                    If Double.IsNaN(VariationMinimum) OrElse Double.IsInfinity(VariationMinimum) Then Throw New Exception("Invalid value of variation minimum.")
                    If Double.IsNaN(VariationMaximum) OrElse Double.IsInfinity(VariationMaximum) Then Throw New Exception("Invalid value of variation maximum.")
                    ' Equal ends are rejected as well, so interpolation always spans a non-zero
                    ' interval.
                    If Not VariationMinimum < VariationMaximum Then Throw New Exception("Variation maximum should be greater than variation minimum.")
                    ' At least two steps keep the divisor n - 1 used when interpolating steps for
                    ' the V0 sheet above zero.
                    If NumSteps < 2 OrElse NumSteps > MAX_NUM_STEPS Then Throw New Exception($"Number of steps should be between {2} and {MAX_NUM_STEPS}")
                Case VariationMethodEnum.ValuesFromTable
                    If VariationValues Is Nothing Then Throw New Exception("Variation values not specified.")
                    ' Both bounds are inclusive, so 2 to 20 values pass.
                    If VariationValues.Length < 2 OrElse VariationValues.Length > MAX_NUM_STEPS Then Throw New Exception($"Number of variation values should be between {2} and {MAX_NUM_STEPS}")
                    For Each Value In VariationValues
                        If Double.IsNaN(Value) OrElse Double.IsInfinity(Value) Then Throw New Exception("Invalid variation value.")
                    Next
                    ' Compares only the extremes, so {1, 1, 2} passes while {3, 3} fails.
                    If VariationValues.Max = VariationValues.Min Then Throw New Exception("At least 2 different variation values are required.")
                Case VariationMethodEnum.DistributionPercentiles
                    If VariationValues Is Nothing Then Throw New Exception("Variation percentiles not specified.")
                    If VariationValues.Length < 2 OrElse VariationValues.Length > MAX_NUM_STEPS Then Throw New Exception($"Number of variation percentiles should be between {2} and {MAX_NUM_STEPS}")
                    For Each Value In VariationValues
                        If Double.IsNaN(Value) OrElse Double.IsInfinity(Value) Then Throw New Exception("Invalid variation percentile.")
                        ' Percentiles are fractions, so 0.95 is the 95th percentile and 95 is
                        ' rejected.
                        If Value < 0 OrElse Value > 1 Then Throw New Exception("Variation percentile should be between 0% and 100%.")
                    Next
                    If VariationValues.Max = VariationValues.Min Then Throw New Exception("At least 2 different variation percentiles are required.")
                Case VariationMethodEnum.ValuesFromExcelRange
                    If VariationTableRange Is Nothing Then Throw New Exception("Variation table range not specified.")
                    If VariationTableRange.Cells.Count < 2 OrElse VariationTableRange.Cells.Count > MAX_NUM_STEPS Then Throw New Exception($"Number of cells in variation table range should be between {2} and {MAX_NUM_STEPS}")
                ' NoVariation and Continuous also fall here, so a group using either never
                ' validates.
                Case Else
                    Throw New Exception("Invalid variation method.")
            End Select
            ' Only the count is limited; the names themselves may be blank.
            If AnalysisNames IsNot Nothing AndAlso AnalysisNames.Count > MAX_NUM_STEPS Then
                Throw New Exception("The number of custom analysis names must not be grater than " & MAX_NUM_STEPS)
            End If
            If SingleInputs Is Nothing Then Throw New Exception("Error in object AdvSenitivityAnalysis. SingleInputs Is Nothing")
            For Each AnalysisInput In SingleInputs
                AnalysisInput.Validate()
            Next
            If Ranges Is Nothing Then Throw New Exception("Error in object AdvSenitivityAnalysis. Ranges Is Nothing")
            Dim GotTooManyCells As Boolean
            ' The flag comes back True when the distinct cells of all ranges exceed
            ' MAX_CELLS_IN_INPUT_GROUP.
            Dim CompleteRanges = XLRange.RemoveDuplicatedCells(m_Context, Ranges, MAX_CELLS_IN_INPUT_GROUP, GotTooManyCells)
            If GotTooManyCells Then Throw New Exception($"A group of inputs cannot contain more than {MAX_CELLS_IN_INPUT_GROUP} cells.")
            ' The group fails only when its ranges hold no cells and it also has no single inputs.
            If CompleteRanges.Select(Function(r) r.Cells.Count).DefaultIfEmpty(0).Sum = 0 And SingleInputs.Count = 0 Then Throw New Exception("Empty group of inputs.")
        End Sub

    End Class

#End Region

#Region "Public Settings"

    ''' <summary>
    ''' Must be exactly one cell for Validate; both sheet layouts store it as a formula holding its
    ''' external A1 address.
    ''' </summary>
    Public Property CellToMonitor As Excel.Range
    ''' <summary>
    ''' Statistic of the monitored cell's results; only the ten values accepted by
    ''' ValidTrackingStatistic survive loading from a V8 sheet.
    ''' </summary>
    Public Property TrackingStatistic As DistributionStatistic = DistributionStatistic.Median
    ''' <summary>
    ''' A fraction from 0 to 1, checked, used and saved only when TrackingStatistic is Percentile.
    ''' </summary>
    Public Property TrackingStatisticPercentile As Double
    Public Property IncludeSimtables As Boolean
    ''' <summary>
    ''' Order matters: a group's position in this list is the GroupIndex that links inputs to it in
    ''' the V8 sheet.
    ''' </summary>
    Public Property Inputs As List(Of InputGroup)

    ''' <summary>
    ''' A combination of ReportType flags, e.g. 113 for the default set.
    ''' </summary>
    Public Property IncludedReports As ReportType

    ''' <summary>
    ''' Output result to individualized output document or global output
    ''' document.
    ''' </summary>
    Public Property ReportDestination As ReportExcelWorkbookType

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Settings with defaults only, nothing read from a workbook.
    ''' </summary>
    Public Sub New(p_Context As RiskContext)
        m_Context = p_Context
        InitializeStringServer()
        InitializeWithDefaults()
    End Sub

    Private Sub InitializeStringServer()
        ' DirectCast requires the context to be a ProductContext at runtime; any other RiskContext
        ' makes construction throw InvalidCastException.
        m_StringServer = DirectCast(m_Context, ProductContext).CreateStringServer(LocalizedStringCategory.SIM, "AdvSensitivityAnalysis")
    End Sub

    ''' <summary>
    ''' Shared by both constructors, so the workbook constructor starts from these values and each
    ''' loader changes only what it can read.
    ''' </summary>
    Private Sub InitializeWithDefaults()
        CellToMonitor = Nothing
        TrackingStatistic = DistributionStatistic.Median
        TrackingStatisticPercentile = 0.5
        IncludeSimtables = False
        Inputs = New List(Of InputGroup)
        IncludedReports = ReportType.SummaryReport _
                                             Or ReportType.PercentChangeGraph _
                                             Or ReportType.PercentilesGraph _
                                             Or ReportType.Tornado
        ReportDestination = ReportExcelWorkbookType.NewWorkbook
    End Sub

    ''' <summary>
    ''' Throws on the first broken rule; each group's own checks run before the cross-group rules on
    ''' the monitored cell and on the enabled-input total.
    ''' </summary>
    Public Sub Validate()
        If CellToMonitor Is Nothing Then Throw New Exception("The Cell to Monitor should be specified.")
        ' Cells.Count counts every cell, so a range like A1:B1 is rejected.
        If CellToMonitor.Cells.Count > 1 Then Throw New Exception("The Cell to Monitor should not be greater than one cell.")
        If Not ValidTrackingStatistic(TrackingStatistic) Then Throw New Exception("Invalid Tracking Statistic.")
        If TrackingStatistic = DistributionStatistic.Percentile Then
            ' NaN and values outside 0 to 1 are rejected, so a 95th percentile must be given as
            ' 0.95.
            If Double.IsNaN(TrackingStatisticPercentile) OrElse TrackingStatisticPercentile > 1 OrElse TrackingStatisticPercentile < 0 Then Throw New Exception("The Percentile should be a number between 0 and 1.")
        End If
        For Each InputGroup In Inputs
            InputGroup.Validate()
            If InputGroup.InputType = InputTypeEnum.CellBasedInput Then
                For Each SingleInput In InputGroup.SingleInputs
                    ' Only enabled cell-based inputs are compared; a distribution inside the
                    ' monitored cell, or a disabled input on it, is allowed.
                    If SingleInput.Enabled AndAlso XLRange.Equivalent(SingleInput.Cell, CellToMonitor) Then
                        Throw New Exception("An input must be different than the Cell to Monitor.")
                    End If
                Next
            End If
        Next
        ' A total over all groups: three groups with 8 enabled inputs each give 24, which fails.
        If NumInputsEnabled() > MAX_INPUTS_ENABLED Then
            Throw New Exception($"The number of enabled inputs cannot be greater than {MAX_INPUTS_ENABLED}.")
        End If
        If Not ValidReportDestination(ReportDestination) Then Throw New Exception("Invalid report placement.")
    End Sub

    ''' <summary>
    ''' Accepts the same ten statistics that TrackingStatisticEncode maps; the V8 loader discards
    ''' any other stored value.
    ''' </summary>
    Private Shared Function ValidTrackingStatistic(p_Statistic As DistributionStatistic) As Boolean
        Select Case p_Statistic
            Case DistributionStatistic.Minimum,
                 DistributionStatistic.Maximum,
                 DistributionStatistic.Mean,
                 DistributionStatistic.Mode,
                 DistributionStatistic.StdDeviation,
                 DistributionStatistic.Variance,
                 DistributionStatistic.Median,
                 DistributionStatistic.Percentile,
                 DistributionStatistic.Skewness,
                 DistributionStatistic.Kurtosis
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Only new-workbook and active-workbook placement pass.
    ''' </summary>
    Private Shared Function ValidReportDestination(p_ReportDestination As ReportExcelWorkbookType) As Boolean
        Select Case p_ReportDestination
            Case ReportExcelWorkbookType.NewWorkbook,
                 ReportExcelWorkbookType.ActiveWorkbook
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Shared Function ValidInputType(p_InputType As InputTypeEnum) As Boolean
        Select Case p_InputType
            Case InputTypeEnum.CellBasedInput, InputTypeEnum.DistributionBasedInput
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Sum of every group's TotalNumSimulations.
    ''' </summary>
    Public Function TotalNumSimulations() As Integer
        Return Inputs.Sum(Function(g) g.TotalNumSimulations)
    End Function

    Public Function NumInputsEnabled() As Integer
        Return Inputs.Sum(Function(g) g.NumInputsEnabled)
    End Function

    ''' <summary>
    ''' Rebuilds every group's SingleInputs from its current ranges and formulas, keeping Enabled
    ''' and AlternateName of inputs that still exist. The flag is set when a whole group is dropped
    ''' or an enabled input vanished; vanished disabled inputs do not set it.
    ''' </summary>
    Public Sub UpdateListOfInputsInCells(ByRef p_InvalidInputsWereRemoved As Boolean, Optional p_CheckIfInputsAreDates As Boolean = False)
        p_InvalidInputsWereRemoved = False
        Dim NumGroupsOld As Integer = Inputs.Count
        ' The are groups that contain at least one valid cell
        Inputs = Inputs.Where(Function(g) g.Ranges.Where(Function(r) r IsNot Nothing AndAlso r.Cells.Count > 0).Count > 0).ToList
        If Inputs.Count < NumGroupsOld Then p_InvalidInputsWereRemoved = True
        ' Go through the list of inputs and check that all cells still in the ranges are in this list and that their formulas haven't been deleted.
        ' This list will be updated to remove invalid cells.
        For Each G In Inputs
            ' New inputs are built from scratch and matched to the old ones afterwards, so their
            ' order follows the cells of the ranges, not the old list.
            Dim NewSingleInputs = New List(Of AnalysisInput)
            ' Duplicates are removed first so a cell covered by two overlapping ranges yields its
            ' inputs once, which keeps the match below to at most one partner per old input.
            Dim NewRangeDistinct = XLRange.RemoveDuplicatedCells(m_Context, G.Ranges)
            For Each R In NewRangeDistinct
                For Each Cell As Excel.Range In R
                    If G.InputType = InputTypeEnum.CellBasedInput Then
                        ' Cell-based inputs always use position 0 and start disabled; the match
                        ' below restores Enabled from the old input.
                        NewSingleInputs.Add(New AnalysisInput With {.Cell = Cell,
                                                                    .DistributionPosition = 0,
                                                                    .Enabled = False,
                                                                    .ResolvedDefaultName = AnalysisInput.GetCellName(m_Context, Cell),
                                                                    .FormulaLocal = XLRange.GetFormulaXLocal(m_Context, Cell)})
                        ' Only the first cell examined decides ValuesAreDates, and only when it
                        ' was still unknown and the caller asked for the check.
                        Dim xIsDate? = G.ValuesAreDates
                        If p_CheckIfInputsAreDates Then
                            If Not xIsDate.HasValue Then
                                G.ValuesAreDates = XLRange.IsDateType(Cell)
                            End If
                        End If
                    Else
                        ' Cells holding array formulas are skipped and produce no distribution
                        ' inputs.
                        If Not Cell.HasArray Then
                            Dim DistributionPosition As Integer = 0
                            Dim ExcelFormula As String = XLRange.GetFormulaXLocal(m_Context, Cell)
                            ' Parses the local-language formula to find each distribution function
                            ' call and its span in the formula text.
                            Using ParsedFormula As New DT.ParseExcelFormula.ParsedExcelFormula(m_Context.NativeContext, True, ExcelFormula)
                                For Each ParsedDistributionFunction In ParsedFormula.RiskDistributionFunctions
                                    Dim distSegment = New TextSegment(ParsedDistributionFunction.Token.Position.Start, ParsedDistributionFunction.Token.Length)
                                    Dim distText = distSegment.TextSubstring(ExcelFormula)

                                    ' Create temp model input
                                    Dim modelInput As New UnscannedModelInput(m_Context, Cell, distSegment, distText, DistributionPosition, False)
                                    ' The temporary model input above receives the zero-based
                                    ' index, while the stored input gets the incremented one-based
                                    ' position: the first function in a formula is 1, the second
                                    ' 2.
                                    DistributionPosition += 1

                                    ' FormulaLocal holds only this function's text, and the
                                    ' default name comes from the temporary model input.
                                    NewSingleInputs.Add(New AnalysisInput With {.Cell = Cell,
                                                                                .DistributionPosition = DistributionPosition,
                                                                                .Enabled = False,
                                                                                .ResolvedDefaultName = modelInput.Name(),
                                                                                .FormulaLocal = distText})
                                    ' Same first-found rule as for cells, taking the model input's
                                    ' date-formatting flag.
                                    Dim xIsDate? = G.ValuesAreDates
                                    If p_CheckIfInputsAreDates Then
                                        If Not xIsDate.HasValue Then
                                            G.ValuesAreDates = modelInput.UseDateFormatting
                                        End If
                                    End If
                                Next
                            End Using
                        End If
                    End If
                Next
            Next
            ' Now we need to match inputs from NewSingleInputs and inputs from G.SingleInputs.
            For Each KV In From oldInput In G.SingleInputs _
                           Group Join newInput In NewSingleInputs _
                               On oldInput?.Cell?.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, [External]:=True) Equals newInput.Cell.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, [External]:=True) _
                               And oldInput?.DistributionPosition Equals New Integer?(newInput.DistributionPosition) _
                               Into newInputsList = Group _
                           From newInput In newInputsList.DefaultIfEmpty() _
                           Select oldInput, newInput
                ' The query above is a left outer join of old to new inputs on external A1 address
                ' and position, so each old input appears with newInput Nothing when its cell or
                ' function no longer exists. An old input with no Cell yields a Nothing key and
                ' always lands in this branch.
                If KV.newInput Is Nothing Then
                    ' Only the loss of an enabled input is reported to the caller.
                    If KV.oldInput.Enabled Then p_InvalidInputsWereRemoved = True
                Else
                    ' Carries the user's choices over to the matching new input; new inputs
                    ' without an old partner stay disabled.
                    KV.newInput.Enabled = KV.oldInput.Enabled
                    ' Blank alternate names are not carried over.
                    If Not String.IsNullOrWhiteSpace(KV.oldInput.AlternateName) Then KV.newInput.AlternateName = KV.oldInput.AlternateName
                End If
            Next
            ' Assign a new list of single inputs to the group.
            G.SingleInputs = NewSingleInputs
        Next
    End Sub

    ''' <summary>
    ''' Starts from defaults, then loads from a V0 sheet with "selectionIndex" in A1 if present,
    ''' otherwise from the V8 sheet. p_LoadedFromWorkbook is True only when a loader ran to the end.
    ''' A missing V8 sheet, a too-new required version or any exception during V8 loading leaves it
    ''' False, possibly with part of the settings already read.
    ''' </summary>
    Public Sub New(p_Context As RiskContext, p_Workbook As Excel.Workbook, Optional ByRef p_LoadedFromWorkbook As Boolean = False, Optional p_RemoveDistributionNamesFromV0Settings As Boolean = False)
        If p_Context Is Nothing Then Throw New ArgumentException("p_Context should not be null.")
        If p_Workbook Is Nothing Then Throw New ArgumentException("p_Workbook should not be null.")
        p_LoadedFromWorkbook = False
        m_Context = p_Context
        InitializeStringServer()
        InitializeWithDefaults()
        Dim PersistenceWorksheetV0 As Excel.Worksheet = XLWorkbook.Worksheet(p_Workbook, PERSISTENCE_WORKSHEETNAME_V0)
        ' TryCast gives Nothing for a non-text A1, so only the exact text matches.
        ' SaveSettingsToWorksheetV0 below writes "selectionIndex" in row 4 and leaves A1 empty, so
        ' a workbook saved by this class is read through the V8 branch.
        If PersistenceWorksheetV0 IsNot Nothing AndAlso TryCast(XLRange.Cell(PersistenceWorksheetV0, 1, 1)?.Value2, String) = "selectionIndex" Then
            LoadSettingsV0(p_Workbook, PersistenceWorksheetV0, p_RemoveDistributionNamesFromV0Settings)
            p_LoadedFromWorkbook = True
        Else
            Dim PersistenceWorksheetV8 As Excel.Worksheet = XLWorkbook.Worksheet(p_Workbook, PERSISTENCE_WORKSHEETNAME_V8)
            If PersistenceWorksheetV8 IsNot Nothing Then
                ' Row 1 holds the main headers, and their columns are looked up by label.
                Dim LabelIndices = GetLabelIndices(PersistenceWorksheetV8.Range("1:1"))
                Try
                    ' Row 2 holds the main values written under those headers.
                    Dim DataRowMain = CType(PersistenceWorksheetV8.Rows(2), Excel.Range)
                    Dim RecommendedVersion As String = If(LabelIndices.ContainsKey(PERSISTENCE_HEADER_MAIN_RECOMMENDEDVERSION),
                                                          XLRange.Cell(DataRowMain, LabelIndices.Item(PERSISTENCE_HEADER_MAIN_RECOMMENDEDVERSION)).Value.ToString,
                                                          PERSISTENCE_VERSION_000)
                    ' A missing header makes 0.0.0 the version compared.
                    Dim RequiredVersion = New ProductVersion(If(LabelIndices.ContainsKey(PERSISTENCE_HEADER_MAIN_REQUIREDVERSION),
                                                                XLRange.Cell(DataRowMain, LabelIndices.Item(PERSISTENCE_HEADER_MAIN_REQUIREDVERSION)).Value.ToString,
                                                                PERSISTENCE_VERSION_000))
                    ' Returns before anything is read, keeping the defaults and leaving
                    ' p_LoadedFromWorkbook False.
                    If RequiredVersion > m_Context.Version Then
                        Exit Sub
                    End If
                    LoadSettingsFromWorksheetV8(DataRowMain, LabelIndices)
                    p_LoadedFromWorkbook = True
                Catch ex As Exception

                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Given a single row range, create a dictionary for easy lookup from a named column definition to the index of that column.
    ''' </summary>
    ''' <param name="p_HeaderRow">
    ''' </param>
    ''' <param name="p_MaxNumCols">
    ''' We don't expect a massive parameter table, so use a limit to the columns we consider, to reduce the likelihood of slow processing in odd cases
    ''' </param>
    Private Function GetLabelIndices(p_HeaderRow As Excel.Range, Optional p_MaxNumCols As Integer = 100) As Dictionary(Of String, Integer)
        ' Either trims the row to p_MaxNumCols columns or lowers p_MaxNumCols to the row width, so
        ' the loop below stays inside the array.
        If p_HeaderRow.Columns.Count > p_MaxNumCols Then
            p_HeaderRow = XLRange.Resize(p_HeaderRow, , p_MaxNumCols)
        Else
            p_MaxNumCols = p_HeaderRow.Columns.Count
        End If
        Dim LabelIndices = New Dictionary(Of String, Integer)
        ' Value2 of a multi-cell range is a one-based two-dimensional array, hence the (1, i)
        ' indexing.
        Dim HeaderArray = CType(p_HeaderRow.Value2, Object(,))
        For i As Integer = 1 To p_MaxNumCols
            Dim Label As String = HeaderArray(1, i)
            If Not String.IsNullOrWhiteSpace(Label) Then
                ' A repeated label maps to its rightmost column, and blank headers are skipped.
                LabelIndices(Label) = i
            End If
        Next
        Return LabelIndices
    End Function

    ''' <summary>
    ''' Reads the V8 layout: main values from row 2, a group table whose header is two rows below,
    ''' then an inputs table, every column located by label. A value is applied only when its label
    ''' exists and the cell parses, so missing or bad cells keep defaults. The loops stop at 100
    ''' groups and 200 inputs.
    ''' </summary>
    Private Sub LoadSettingsFromWorksheetV8(p_DataRowMain As Excel.Range, p_IndicesMain As Dictionary(Of String, Integer))
        Dim ValueInt As Integer
        Dim ValueBool As Boolean
        Dim ColIndex As Integer

        ' Each TryGet helper leaves its ByRef target untouched on failure; passing a property such
        ' as CellToMonitor works because VB copies it in and back, so an unreadable cell keeps the
        ' default.
        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_CELLTOMONITOR, ColIndex) Then
            TryGetRangeFromCell(XLRange.Cell(p_DataRowMain, ColIndex), CellToMonitor)
        End If
        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_TRACKINGSTATISTIC, ColIndex) Then
            ' ValueInt is converted implicitly to the enum for the check and the assignment; codes
            ' outside the ten accepted statistics are ignored.
            If TryGetIntFromCell(XLRange.Cell(p_DataRowMain, ColIndex), ValueInt) AndAlso ValidTrackingStatistic(ValueInt) Then
                TrackingStatistic = ValueInt
            End If
        End If
        ' Tested after the statistic is loaded, so the percentile is read only when the stored
        ' statistic is Percentile.
        If TrackingStatistic = DistributionStatistic.Percentile Then
            If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_TRACKINGSTATISTICPERCENTILE, ColIndex) Then
                TryGetDoubleFromCell(XLRange.Cell(p_DataRowMain, ColIndex), TrackingStatisticPercentile)
            End If
        End If
        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_INCLUDESIMTABLES, ColIndex) Then
            TryGetBoolFromCell(XLRange.Cell(p_DataRowMain, ColIndex), IncludeSimtables)
        End If
        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_INCLUDEDREPORTS, ColIndex) Then
            If TryGetIntFromCell(XLRange.Cell(p_DataRowMain, ColIndex), ValueInt) Then
                ' Taken as the stored sum of flags, e.g. 113, without checking which bits are set.
                IncludedReports = ValueInt
            End If
        End If
        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_REPORTDESTINATION, ColIndex) Then
            If TryGetIntFromCell(XLRange.Cell(p_DataRowMain, ColIndex), ValueInt) AndAlso ValidReportDestination(ValueInt) Then
                ReportDestination = ValueInt
            End If
        End If

        Dim NumGroups As Integer = 0
        Dim NumInputs As Integer = 0

        ' These counts drive the two table loops; a missing or unreadable count stays 0 and that
        ' table is skipped.
        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_NUMGROUPS, ColIndex) Then
            TryGetIntFromCell(XLRange.Cell(p_DataRowMain, ColIndex), NumGroups)
        End If
        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_NUMINPUTS, ColIndex) Then
            TryGetIntFromCell(XLRange.Cell(p_DataRowMain, ColIndex), NumInputs)
        End If

        ' Row 4, two rows below the main values, is the group table header.
        Dim DataRowVars = XLRange.Offset(p_DataRowMain, 2)

        Inputs = New List(Of InputGroup)
        Dim GroupIndices As Dictionary(Of String, Integer) = GetLabelIndices(DataRowVars)
        If NumGroups > 0 Then
            ' Each pass first moves one row down, so group i (zero-based) is read from row 5 + i.
            For Index As Integer = 0 To Math.Min(NumGroups, 100) - 1
                DataRowVars = XLRange.Offset(DataRowVars, 1)
                ' Loads inputs and add to inputs list
                Dim NewInputGroup As New InputGroup(m_Context)
                ' Added before its fields are read, so its list position equals the GroupIndex
                ' stored with its inputs.
                Inputs.Add(NewInputGroup)
                If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_INPUTTYPE, ColIndex) AndAlso
                                             TryGetIntFromCell(XLRange.Cell(DataRowVars, ColIndex), ValueInt) AndAlso
                                             ValidInputType(ValueInt) Then
                    NewInputGroup.InputType = ValueInt
                End If
                Dim RangesCount As Integer
                ' Requires a readable count and the Ranges label; the ranges then occupy
                ' consecutive columns starting at that label's column.
                If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_RANGESCOUNT, ColIndex) AndAlso
                                             TryGetIntFromCell(XLRange.Cell(DataRowVars, ColIndex), RangesCount) AndAlso
                                             GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_RANGES, ColIndex) Then
                    ' Clamped to MAX_CELLS_IN_INPUT_GROUP, the 20 columns reserved for ranges.
                    If RangesCount > MAX_CELLS_IN_INPUT_GROUP Then RangesCount = MAX_CELLS_IN_INPUT_GROUP
                    If RangesCount > 0 Then
                        ' ReDim leaves every slot Nothing, which stays so when its cell fails to
                        ' parse.
                        ReDim NewInputGroup.Ranges(0 To RangesCount - 1)
                        For i = 0 To RangesCount - 1
                            TryGetRangeFromCell(XLRange.Cell(DataRowVars, ColIndex + i), NewInputGroup.Ranges(i))
                        Next
                        ' Drops the unparsed slots, so 3 stored ranges with one unreadable load as
                        ' an array of 2.
                        NewInputGroup.Ranges = NewInputGroup.Ranges.Where(Function(r) r IsNot Nothing).ToArray
                    End If
                End If
                ' A True auto flag wins; BaseValue is read only when the flag is missing,
                ' unreadable or False, and an empty BaseValue cell reads as 0 because
                ' CDbl(Nothing) is 0.
                If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_BASEVALUEISAUTO, ColIndex) AndAlso
                                        TryGetBoolFromCell(XLRange.Cell(DataRowVars, ColIndex), ValueBool) AndAlso
                                        ValueBool <> False Then
                    NewInputGroup.BaseValue = Double.NaN
                ElseIf GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_BASEVALUE, ColIndex) Then
                    TryGetDoubleFromCell(XLRange.Cell(DataRowVars, ColIndex), NewInputGroup.BaseValue)
                End If
                If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_FIXDISTRIBUTIONWHENNOTSTEPPING, ColIndex) Then
                    TryGetBoolFromCell(XLRange.Cell(DataRowVars, ColIndex), NewInputGroup.FixDistributionsWhenNotStepping)
                End If
                ' Only the six persisted methods are accepted; any other code keeps the default
                ' DistributionPercentiles and reads no step data.
                If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_VARIATIONMETHOD, ColIndex) AndAlso
                                        TryGetIntFromCell(XLRange.Cell(DataRowVars, ColIndex), ValueInt) Then
                    Select Case ValueInt
                        Case VariationMethodEnum.PercentChangeFromBaseValue, VariationMethodEnum.ActualChangeFromBaseValue, VariationMethodEnum.MinMaxRange
                            NewInputGroup.VariationMethod = ValueInt
                            If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_NUMSTEPS, ColIndex) Then
                                ' A stored NumSteps of 0 or 1 loads as it is; Validate rejects it
                                ' later.
                                TryGetIntFromCell(XLRange.Cell(DataRowVars, ColIndex), NewInputGroup.NumSteps)
                            End If
                            If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_VARIATIONMINIMUM, ColIndex) Then
                                TryGetDoubleFromCell(XLRange.Cell(DataRowVars, ColIndex), NewInputGroup.VariationMinimum)
                            End If
                            If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_VARIATIONMAXIMUM, ColIndex) Then
                                TryGetDoubleFromCell(XLRange.Cell(DataRowVars, ColIndex), NewInputGroup.VariationMaximum)
                            End If
                        Case VariationMethodEnum.DistributionPercentiles, VariationMethodEnum.ValuesFromTable
                            NewInputGroup.VariationMethod = ValueInt
                            ' For these methods the NumSteps column carries the number of values,
                            ' written there as VariationValues.Count.
                            If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_NUMSTEPS, ColIndex) AndAlso
                                TryGetIntFromCell(XLRange.Cell(DataRowVars, ColIndex), ValueInt) Then
                                Dim VariationNumPercentiles = ValueInt
                                If VariationNumPercentiles > MAX_NUM_STEPS Then VariationNumPercentiles = MAX_NUM_STEPS
                                If VariationNumPercentiles > 0 AndAlso GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_VARIATIONVALUES, ColIndex) Then
                                    ' Slots start as NaN so an unreadable cell stays NaN for
                                    ' Validate to reject; a count of 0 keeps the default
                                    ' percentiles.
                                    NewInputGroup.VariationValues = Enumerable.Repeat(Double.NaN, VariationNumPercentiles).ToArray
                                    For ValueIndex As Integer = 0 To VariationNumPercentiles - 1
                                        TryGetDoubleFromCell(XLRange.Cell(DataRowVars, ColIndex + ValueIndex), NewInputGroup.VariationValues(ValueIndex))
                                    Next
                                End If
                            End If
                        Case VariationMethodEnum.ValuesFromExcelRange
                            NewInputGroup.VariationMethod = ValueInt
                            ' The range is stored as an =address formula and parsed back by
                            ' TryGetRangeFromCell.
                            If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_VARIATIONTABLERANGE, ColIndex) Then
                                TryGetRangeFromCell(XLRange.Cell(DataRowVars, ColIndex), NewInputGroup.VariationTableRange)
                            End If
                    End Select
                End If

                If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_ANALYSISNAMESCOUNT, ColIndex) AndAlso
                                        TryGetIntFromCell(XLRange.Cell(DataRowVars, ColIndex), ValueInt) Then
                    ' Clamped to 20 names; a count of 0 or a missing names label sets
                    ' AnalysisNames to Nothing.
                    Dim AnalysisNamesCount As Integer = Math.Min(ValueInt, MAX_NUM_STEPS)
                    If AnalysisNamesCount > 0 AndAlso GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_ANALYSISNAMES, ColIndex) Then
                        ReDim NewInputGroup.AnalysisNames(0 To AnalysisNamesCount - 1)
                        For NameIndex As Integer = 0 To AnalysisNamesCount - 1
                            ' Value2 omits the leading apostrophe written on save, so the name
                            ' comes back as entered; an empty cell gives Nothing.
                            NewInputGroup.AnalysisNames(NameIndex) = CStr(XLRange.Cell(DataRowVars, ColIndex + NameIndex).Value2)
                        Next
                    Else
                        NewInputGroup.AnalysisNames = Nothing
                    End If
                End If
                If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_ANALYSISNAMESRANGE, ColIndex) Then
                    TryGetRangeFromCell(XLRange.Cell(DataRowVars, ColIndex), NewInputGroup.AnalysisNamesRange)
                End If
                ' Saved as True, False or the text Null; CBool("Null") throws inside the helper,
                ' so Null reads back as Nothing, while an empty cell reads as False.
                If GroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_ISDATE, ColIndex) Then
                    If TryGetBoolFromCell(XLRange.Cell(DataRowVars, ColIndex), ValueBool) Then
                        NewInputGroup.ValuesAreDates = ValueBool
                    Else
                        NewInputGroup.ValuesAreDates = Nothing
                    End If
                End If
            Next
        End If

        If NumInputs > 0 Then
            ' Two rows below the last group row: the blank row, then the inputs header.
            DataRowVars = XLRange.Offset(DataRowVars, 2)
            Dim InputIndices As Dictionary(Of String, Integer)
            '' Skip the few rows of this sub-table produced by save versions before 8.2.0.1, which will later be put to shame by the next version 
            Try
                ' Recomputes that row from the main row as row 2 + 4 + NumGroups, e.g. row 9 for
                ' three groups. This matches the saved layout of two main rows, a blank row, the
                ' group header, the groups, another blank row and the inputs header. When the
                ' offset succeeds it replaces the row computed above.
                DataRowVars = XLRange.Offset(p_DataRowMain, 4 + NumGroups)
            Catch
            End Try

            InputIndices = GetLabelIndices(DataRowVars)
            ' Each input row is one below the previous, starting right under the inputs header.
            For Index As Integer = 0 To Math.Min(NumInputs, 200) - 1
                DataRowVars = XLRange.Offset(DataRowVars, 1)
                Dim singleInput = New AnalysisInput()
                Dim theInputGroup As InputGroup = Nothing
                Dim GroupIndex As Integer
                ' Rows whose GroupIndex is missing or outside the loaded groups are skipped and
                ' added nowhere.
                If InputIndices.TryGetValue(PERSISTENCE_HEADER_INPUT_GROUPINDEX, ColIndex) AndAlso
                                            TryGetIntFromCell(XLRange.Cell(DataRowVars, ColIndex), GroupIndex) AndAlso GroupIndex >= 0 AndAlso GroupIndex < Inputs.Count Then
                    theInputGroup = Inputs(GroupIndex)
                    ' The input joins its group before its fields are read, so a row whose cell
                    ' fails to parse leaves an input without a Cell, which Validate rejects.
                    theInputGroup.SingleInputs.Add(singleInput)
                    If InputIndices.TryGetValue(PERSISTENCE_HEADER_INPUT_CELL, ColIndex) Then
                        TryGetRangeFromCell(XLRange.Cell(DataRowVars, ColIndex), singleInput.Cell)
                    End If
                    If InputIndices.TryGetValue(PERSISTENCE_HEADER_INPUT_ENABLED, ColIndex) Then
                        TryGetBoolFromCell(XLRange.Cell(DataRowVars, ColIndex), singleInput.Enabled)
                    End If
                    ' Distribution inputs default to position 1, the first function, when the
                    ' column is absent; cell-based inputs are forced to 0 to match the positions
                    ' UpdateListOfInputsInCells assigns.
                    If theInputGroup.InputType = InputTypeEnum.DistributionBasedInput Then
                        'default base position if not specified
                        singleInput.DistributionPosition = 1
                        If InputIndices.TryGetValue(PERSISTENCE_HEADER_INPUT_DISTRIBUTIONPOSITION, ColIndex) Then
                            TryGetIntFromCell(XLRange.Cell(DataRowVars, ColIndex), singleInput.DistributionPosition)
                        End If
                    Else
                        singleInput.DistributionPosition = 0
                    End If
                    If InputIndices.TryGetValue(PERSISTENCE_HEADER_INPUT_ALTERNATENAME, ColIndex) Then
                        Dim Value As String = CStr(XLRange.Cell(DataRowVars, ColIndex).Value2)
                        ' A blank name leaves AlternateName Nothing.
                        If Not String.IsNullOrWhiteSpace(Value) Then singleInput.AlternateName = Value
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads report options and the tracked statistic from workbook defined names first, then
    ''' groups and inputs from the V0 sheet, both starting from the defaults.
    ''' </summary>
    Private Sub LoadSettingsV0(p_Workbook As Excel.Workbook, p_Worksheet As Excel.Worksheet, p_RemoveDistributionNamesFromV0Settings As Boolean)
        LoadSettingsFromDefinedNamesV0(p_Workbook)
        LoadSettingsFromWorksheetV0(p_Worksheet, p_RemoveDistributionNamesFromV0Settings)
    End Sub

    Private Sub LoadSettingsFromWorksheetV0(p_Worksheet As Excel.Worksheet, p_RemoveDistributionNamesFromV0Settings As Boolean)
        Dim TempBool As Boolean
        Dim TempInt As Integer
        Dim TempDouble As Double
        Dim TempRange As Excel.Range = Nothing

        ' E2 holds the monitored cell, written there as a formula by SaveSettingsToWorksheetV0.
        If TryGetRangeFromCell(p_Worksheet.Range("E2"), TempRange) Then
            CellToMonitor = TempRange
        End If

        ' The v0 saving method only saved the V0 string to the sheet if the local decimal separator was the same as the US English one.
        ' Code must be added here to accomodate the change if that rule is ever removed.

        Dim DecimalSeparatorV0 As String = CStr(p_Worksheet.Range("C3").Value2)
        ' C3 holds the decimal separator in effect when the numbers below were written as text;
        ' TryGetDoubleFromCellLocal swaps it for this local one before converting.
        Dim DecimalSeparatorLocal As String = m_Context.ExcelLocalization.DecimalSeparator

        ' B3 holds the number of input rows; they start at row 5, one input per row, under the
        ' header row 4.
        If TryGetIntFromCell(p_Worksheet.Range("B3"), TempInt) AndAlso TempInt >= 1 Then
            Dim DataRowVars As Excel.Range = CType(p_Worksheet.Rows(4), Excel.Range)
            Dim InputGroup As InputGroup = Nothing
            ' VB evaluates the loop bound once, so reusing TempInt for other cells inside the loop
            ' does not change how many rows are read.
            For Index As Integer = 1 To TempInt
                DataRowVars = XLRange.Offset(DataRowVars, 1)
                ' A group is created on the first row after the previous group closed, and its
                ' settings come from that row only; further rows of the group only add inputs.
                If InputGroup Is Nothing Then
                    InputGroup = New InputGroup(m_Context)

                    ' Input type
                    If TryGetBoolFromCell(XLRange.Cell(DataRowVars, 1, 15), TempBool) Then
                        ' isInput in column 15: True gives distribution-based (1), False
                        ' cell-based (0).
                        InputGroup.InputType = If(TempBool, 1, 0)
                    End If
                    ' For the input group
                    If TryGetIntFromCell(XLRange.Cell(DataRowVars, 26), TempInt) Then
                        ' intervalMode codes 1 to 6 map to the first six methods; other codes keep
                        ' the default.
                        Select Case TempInt
                            Case 1
                                InputGroup.VariationMethod = VariationMethodEnum.PercentChangeFromBaseValue
                            Case 2
                                InputGroup.VariationMethod = VariationMethodEnum.ActualChangeFromBaseValue
                            Case 3
                                InputGroup.VariationMethod = VariationMethodEnum.MinMaxRange
                            Case 4
                                InputGroup.VariationMethod = VariationMethodEnum.DistributionPercentiles
                            Case 5
                                InputGroup.VariationMethod = VariationMethodEnum.ValuesFromTable
                            Case 6
                                InputGroup.VariationMethod = VariationMethodEnum.ValuesFromExcelRange
                        End Select
                    End If
                    Dim VariationNumSteps As Integer = 0
                    If TryGetIntFromCell(XLRange.Cell(DataRowVars, 13), TempInt) Then
                        ' The step count is clamped with MAX_CELLS_IN_INPUT_GROUP, both limits
                        ' being 20.
                        If TempInt > MAX_CELLS_IN_INPUT_GROUP Then TempInt = MAX_CELLS_IN_INPUT_GROUP
                        VariationNumSteps = TempInt
                    End If
                    ' useCellBase True makes the base automatic (NaN); otherwise baseValue in
                    ' column 12 is parsed with the separator swap.
                    If (TryGetBoolFromCell(XLRange.Cell(DataRowVars, 27), TempBool) AndAlso TempBool <> False) Then
                        InputGroup.BaseValue = Double.NaN
                    Else
                        If TryGetDoubleFromCellLocal(XLRange.Cell(DataRowVars, 12), DecimalSeparatorV0, DecimalSeparatorLocal, TempDouble) Then
                            InputGroup.BaseValue = TempDouble
                        End If
                    End If
                    If TryGetBoolFromCell(XLRange.Cell(DataRowVars, 14), TempBool) Then
                        ' The sheet stores whether distributions vary when not stepping, the
                        ' inverse of FixDistributionsWhenNotStepping.
                        InputGroup.FixDistributionsWhenNotStepping = Not TempBool
                    End If

                    Select Case InputGroup.VariationMethod
                        Case VariationMethodEnum.PercentChangeFromBaseValue
                            '(column (Percent) was changed to read only but this info must be collected to show the actual percentages)
                            If VariationNumSteps > 0 Then InputGroup.NumSteps = VariationNumSteps
                            ' Percentages were written as text such as -10%, which
                            ' TryGetDoubleFromCellLocal turns back into -0.1.
                            If TryGetDoubleFromCellLocal(XLRange.Cell(DataRowVars, 8), DecimalSeparatorV0, DecimalSeparatorLocal, TempDouble) Then InputGroup.VariationMinimum = TempDouble
                            If TryGetDoubleFromCellLocal(XLRange.Cell(DataRowVars, 9), DecimalSeparatorV0, DecimalSeparatorLocal, TempDouble) Then InputGroup.VariationMaximum = TempDouble
                        Case VariationMethodEnum.ActualChangeFromBaseValue, VariationMethodEnum.MinMaxRange
                            If VariationNumSteps > 0 Then InputGroup.NumSteps = VariationNumSteps
                            If TryGetDoubleFromCellLocal(XLRange.Cell(DataRowVars, 10), DecimalSeparatorV0, DecimalSeparatorLocal, TempDouble) Then InputGroup.VariationMinimum = TempDouble
                            If TryGetDoubleFromCellLocal(XLRange.Cell(DataRowVars, 11), DecimalSeparatorV0, DecimalSeparatorLocal, TempDouble) Then InputGroup.VariationMaximum = TempDouble
                        Case VariationMethodEnum.DistributionPercentiles
                            If VariationNumSteps > 0 Then
                                ' Values start as NaN and unreadable cells are filtered out, so 5
                                ' stored percentiles with one bad cell load as 4.
                                Dim percentiles = Enumerable.Repeat(Double.NaN, VariationNumSteps).ToArray
                                For ValueIndex As Integer = 0 To VariationNumSteps - 1
                                    TryGetDoubleFromCellLocal(XLRange.Cell(DataRowVars, 29 + ValueIndex), DecimalSeparatorV0, DecimalSeparatorLocal, percentiles(ValueIndex))
                                Next
                                InputGroup.VariationValues = percentiles.Where(Function(x) Not Double.IsNaN(x)).ToArray
                            End If
                        Case VariationMethodEnum.ValuesFromTable
                            If VariationNumSteps > 0 Then
                                Dim valuesFromTable = Enumerable.Repeat(Double.NaN, VariationNumSteps).ToArray
                                For ValueIndex As Integer = 0 To VariationNumSteps - 1
                                    ' Table values start at column 54, the columns the V0 save
                                    ' also fills with interpolated values for the other methods.
                                    TryGetDoubleFromCellLocal(XLRange.Cell(DataRowVars, 54 + ValueIndex), DecimalSeparatorV0, DecimalSeparatorLocal, valuesFromTable(ValueIndex))
                                Next
                                InputGroup.VariationValues = valuesFromTable.Where(Function(x) Not Double.IsNaN(x)).ToArray
                            End If
                        Case VariationMethodEnum.ValuesFromExcelRange
                            'Read from Excel Range
                            If TryGetRangeFromCell(XLRange.Cell(DataRowVars, 28), TempRange) Then InputGroup.VariationTableRange = TempRange
                    End Select
                    ' Analysis names
                    Dim V0AnalysisNames As String() = Nothing
                    If VariationNumSteps > 0 Then
                        ' One name per step is read from column 79 onward; the names are kept only
                        ' when the first one is not blank.
                        ReDim V0AnalysisNames(0 To VariationNumSteps - 1)
                        For id As Integer = 0 To VariationNumSteps - 1
                            V0AnalysisNames(id) = CStr(XLRange.Cell(DataRowVars, 79 + id).Value2)
                        Next
                        If Not String.IsNullOrWhiteSpace(V0AnalysisNames(0)) Then InputGroup.AnalysisNames = V0AnalysisNames
                    End If

                End If
                Dim NewAnalysisInput = New AnalysisInput
                InputGroup.SingleInputs.Add(NewAnalysisInput)
                ' The input cell comes from column 5 of its row.
                If TryGetRangeFromCell(XLRange.Cell(DataRowVars, 1, 5), TempRange) Then NewAnalysisInput.Cell = TempRange
                If TryGetBoolFromCell(XLRange.Cell(DataRowVars, 2), TempBool) Then
                    NewAnalysisInput.Enabled = TempBool
                Else
                    ' A missing or unreadable checkSelected cell means enabled.
                    NewAnalysisInput.Enabled = True
                End If
                If InputGroup.InputType = InputTypeEnum.DistributionBasedInput Then
                    ' formulaIndex in column 18 gives the position, defaulting to 1; cell-based
                    ' inputs keep the 0 set by the constructor.
                    If TryGetIntFromCell(XLRange.Cell(DataRowVars, 18), TempInt) Then
                        NewAnalysisInput.DistributionPosition = TempInt
                    Else
                        NewAnalysisInput.DistributionPosition = 1
                    End If
                End If

                ' Remove distribution names if required, previous saving logic
                If Not p_RemoveDistributionNamesFromV0Settings OrElse InputGroup.InputType = InputTypeEnum.CellBasedInput Then
                    ' With p_RemoveDistributionNamesFromV0Settings set, alternate names of
                    ' distribution inputs are dropped; names of cell-based inputs are always kept.
                    Dim AltName = CStr(XLRange.Cell(DataRowVars, 20).Value2)
                    If Not String.IsNullOrWhiteSpace(AltName) Then NewAnalysisInput.AlternateName = AltName
                End If
                Dim FirstCol = 1
                Dim LastCol = 0
                TryGetIntFromCell(XLRange.Cell(DataRowVars, 16), FirstCol)
                TryGetIntFromCell(XLRange.Cell(DataRowVars, 17), LastCol)
                ' Compares groupIndex (column 17) with groupCount (column 16) to close the group
                ' on its last row: with 3 inputs the rows carry 0, 1, 2 and count 3, and 2 >= 2
                ' closes it. If neither cell parses, 0 >= 0 closes the group after every row.
                If LastCol >= FirstCol - 1 Then
                    Try
                        ' Add Ranges and clean up repeated ranges.
                        InputGroup.Ranges = XLRange.RemoveDuplicatedCells(m_Context, InputGroup.SingleInputs.Select(Function(inp) inp.Cell).ToArray)
                        ' Merge range cells.
                        InputGroup.Ranges = MergeCellsIntoAreas(InputGroup.Ranges)
                    Catch

                    End Try
                    ' A failure while rebuilding Ranges is swallowed, so the group is still added,
                    ' with Ranges left Nothing.
                    Inputs.Add(InputGroup)
                    ' Clearing it makes the next row start a new group.
                    InputGroup = Nothing
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Groups the cells by worksheet, unions each worksheet's cells, and returns every area of each
    ''' union as its own range; the worksheets follow the order in which they first appear.
    ''' </summary>
    Private Function MergeCellsIntoAreas(p_Ranges As Excel.Range()) As Excel.Range()
        Dim RangesMerged As New List(Of Excel.Range)
        ' Group ranges by worksheet, and merge cells from each worksheet into the same range
        ' This step also changes the order of the ranges, but this shouldn't be a problem
        For Each G In p_Ranges.GroupBy(Function(range) XLRange.ParentWorksheet(range),
                                       Function(RangeWorksheet, WorksheetRanges) New With {RangeWorksheet, .Group = WorksheetRanges})
            Dim R As Excel.Range = Nothing
            For Each Cell As Excel.Range In G.Group
                ' R starts as Nothing, so the first call unions Nothing with the first cell.
                R = XLRange.Union(R, Cell)
            Next
            If R Is Nothing Then Continue For
            For Each A As Excel.Range In R.Areas
                RangesMerged.Add(A)
            Next
        Next
        Return RangesMerged.ToArray
    End Function

    ''' <summary>
    ''' Each setting is applied only when its defined name exists and converts; absent names keep
    ''' the values from InitializeWithDefaults.
    ''' </summary>
    Private Sub LoadSettingsFromDefinedNamesV0(p_Workbook As Excel.Workbook)
        ' Read general settings for reports
        Dim TempBool As Boolean
        Dim InputStatisticInt As Integer
        Dim InputStatisticPercentile As Double

        ' Sets or clears one bit; a False summary flag turns the default 113 into 112, and the
        ' same pattern follows for each report.
        If TryGetExcelNameBoolean(p_Workbook, "riskATSSsummaryReport", TempBool) Then
            If TempBool Then
                IncludedReports = IncludedReports Or ReportType.SummaryReport
            Else
                IncludedReports = IncludedReports And Not ReportType.SummaryReport
            End If
        End If
        If TryGetExcelNameBoolean(p_Workbook, "riskATSSinputsGraphs", TempBool) Then
            If TempBool Then
                IncludedReports = IncludedReports Or ReportType.InputGraphs
            Else
                IncludedReports = IncludedReports And Not ReportType.InputGraphs
            End If
        End If
        If TryGetExcelNameBoolean(p_Workbook, "riskATSSboxGraph", TempBool) Then
            If TempBool Then
                IncludedReports = IncludedReports Or ReportType.BoxWhiskerPlot
            Else
                IncludedReports = IncludedReports And Not ReportType.BoxWhiskerPlot
            End If
        End If
        If TryGetExcelNameBoolean(p_Workbook, "riskATSSprintReport", TempBool) Then
            If TempBool Then
                IncludedReports = IncludedReports Or ReportType.QuickReport
            Else
                IncludedReports = IncludedReports And Not ReportType.QuickReport
            End If
        End If
        If TryGetExcelNameBoolean(p_Workbook, "riskATSSpercentChangeGraph", TempBool) Then
            If TempBool Then
                IncludedReports = IncludedReports Or ReportType.PercentChangeGraph
            Else
                IncludedReports = IncludedReports And Not ReportType.PercentChangeGraph
            End If
        End If
        If TryGetExcelNameBoolean(p_Workbook, "riskATSSpercentileGraph", TempBool) Then
            If TempBool Then
                IncludedReports = IncludedReports Or ReportType.PercentilesGraph
            Else
                IncludedReports = IncludedReports And Not ReportType.PercentilesGraph
            End If
        End If
        If TryGetExcelNameBoolean(p_Workbook, "riskATSStornadoGraph", TempBool) Then
            If TempBool Then
                IncludedReports = IncludedReports Or ReportType.Tornado
            Else
                IncludedReports = IncludedReports And Not ReportType.Tornado
            End If
        End If
        ' True places reports in the active workbook, False in a new one.
        If TryGetExcelNameBoolean(p_Workbook, "riskATSSreportsInActiveBook", TempBool) Then
            If TempBool Then
                ReportDestination = ReportExcelWorkbookType.ActiveWorkbook
            Else
                ReportDestination = ReportExcelWorkbookType.NewWorkbook
            End If
        End If
        If TryGetExcelNameInt(p_Workbook, "riskATSSoutputStatistic", InputStatisticInt) Then
            ' Codes 0 to 9 invert TrackingStatisticEncode; any other code keeps the current
            ' statistic.
            Select Case InputStatisticInt
                Case 0 : TrackingStatistic = DistributionStatistic.Minimum
                Case 1 : TrackingStatistic = DistributionStatistic.Mean
                Case 2 : TrackingStatistic = DistributionStatistic.Mode
                Case 3 : TrackingStatistic = DistributionStatistic.Median
                Case 4 : TrackingStatistic = DistributionStatistic.Maximum
                Case 5 : TrackingStatistic = DistributionStatistic.StdDeviation
                Case 6 : TrackingStatistic = DistributionStatistic.Percentile
                Case 7 : TrackingStatistic = DistributionStatistic.Variance
                Case 8 : TrackingStatistic = DistributionStatistic.Skewness
                Case 9 : TrackingStatistic = DistributionStatistic.Kurtosis
            End Select
        End If
        ' Read only for the Percentile statistic, so a leftover percentile name is ignored
        ' otherwise.
        If TrackingStatistic = DistributionStatistic.Percentile AndAlso TryGetExcelNameDouble(p_Workbook, "riskATSSpercentileValue", InputStatisticPercentile) Then
            TrackingStatisticPercentile = InputStatisticPercentile
        End If
        If TryGetExcelNameBoolean(p_Workbook, "riskATSSincludeSimtables", TempBool) Then IncludeSimtables = TempBool
    End Sub

    ''' <summary>
    ''' Takes the name's R1C1 reference text, such as =TRUE, strips the leading = and converts it;
    ''' any failure, including a missing name, returns False with p_Value unchanged.
    ''' </summary>
    Private Function TryGetExcelNameBoolean(p_Workbook As Excel.Workbook, p_Name As String, ByRef p_Value As Boolean) As Boolean
        Try
            Dim ref As String = TryCast(p_Workbook.Names.Item(p_Name).RefersToR1C1, String)
            p_Value = CType(StringUtil.RemoveLeadingString(ref, "="), Boolean)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as TryGetExcelNameBoolean, converting to Double.
    ''' </summary>
    Private Function TryGetExcelNameDouble(p_Workbook As Excel.Workbook, p_Name As String, ByRef p_Value As Double) As Boolean
        Try
            Dim ref As String = TryCast(p_Workbook.Names.Item(p_Name).RefersToR1C1, String)
            p_Value = CType(StringUtil.RemoveLeadingString(ref, "="), Double)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, converting to Integer.
    ''' </summary>
    Private Function TryGetExcelNameInt(p_Workbook As Excel.Workbook, p_Name As String, ByRef p_Value As Integer) As Boolean
        Try
            Dim ref As String = TryCast(p_Workbook.Names.Item(p_Name).RefersToR1C1, String)
            p_Value = CType(StringUtil.RemoveLeadingString(ref, "="), Integer)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function



    ''' <summary>
    ''' Parses the cell's formula, such as the =address formulas the save methods write, as a range
    ''' relative to the cell's worksheet; on failure p_Value is untouched and False is returned.
    ''' </summary>
    Private Function TryGetRangeFromCell(p_Cell As Excel.Range, ByRef p_Value As Excel.Range) As Boolean
        Try
            p_Value = XLRange.FromUSEnglishString(XLRange.GetFormulaX(m_Context, p_Cell), XLRange.ParentWorksheet(p_Cell))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' CInt rounds to even, so 2.5 becomes 2, and an empty cell gives 0 with True; values out of
    ''' Integer range fail.
    ''' </summary>
    Private Function TryGetIntFromCell(p_Cell As Excel.Range, ByRef p_Value As Integer) As Boolean
        Try
            p_Value = CInt(p_Cell.Value2)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' An empty cell converts to 0 and counts as success; text that is not a number fails.
    ''' </summary>
    Private Function TryGetDoubleFromCell(p_Cell As Excel.Range, ByRef p_Value As Double) As Boolean
        Try
            p_Value = CDbl(p_Cell.Value2)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Numbers convert as non-zero True, and the texts True and False convert too; an empty cell
    ''' reads as False with success.
    ''' </summary>
    Private Function TryGetBoolFromCell(p_Cell As Excel.Range, ByRef p_Value As Boolean) As Boolean
        Try
            p_Value = CBool(p_Cell.Value2)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the saved decimal separator with the local one, trims, and divides by 100 when the
    ''' text ends in %: -10% gives -0.1, while 25 gives 25.
    ''' </summary>
    Private Function TryGetDoubleFromCellLocal(p_Cell As Excel.Range, p_OldDecimalSeparator As String, p_NewDecimalSeparator As String, ByRef p_Value As Double) As Boolean
        Try
            'Value may be a percentage
            Dim TempString = CStr(p_Cell.Value2).Replace(p_OldDecimalSeparator, p_NewDecimalSeparator).Trim
            Dim Percentage = TempString.EndsWith("%")
            If Percentage Then
                TempString = StringUtil.RemoveTrailingString(TempString, "%")
            End If
            p_Value = CDbl(TempString)
            If Percentage Then
                p_Value = p_Value / 100
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Saving to workbook"

    ''' <summary>
    ''' Saves with calculation set to manual, restoring the previous mode in Finally even when
    ''' saving throws. The V0 sheet is skipped without error when it cannot be created or written. A
    ''' V8 sheet that cannot be created or written throws a displayable error before any setting is
    ''' written.
    ''' </summary>
    Public Sub SaveSettings(p_Workbook As Excel.Workbook)
        If p_Workbook Is Nothing Then Throw New ArgumentNullException("Workbook")
        Dim SaveCalculationMode = p_Workbook.Application.Calculation
        If SaveCalculationMode <> Excel.XlCalculation.xlCalculationManual Then
            p_Workbook.Application.Calculation = Excel.XlCalculation.xlCalculationManual
        End If
        Try
            Dim PersistenceWorksheet As Excel.Worksheet = XLWorkbook.Worksheet(p_Workbook, PERSISTENCE_WORKSHEETNAME_V0)
            Dim SenseWorksheet As Excel.Worksheet = XLWorkbook.Worksheet(p_Workbook, PERSISTENCE_WORKSHEETNAME_V8)
            If PersistenceWorksheet Is Nothing Then
                If Not p_Workbook.ProtectStructure Then
                    ' The third argument of Add is the count, so one sheet is added, then renamed
                    ' and hidden.
                    PersistenceWorksheet = CType(p_Workbook.Worksheets.Add(, , 1), Excel.Worksheet)
                    PersistenceWorksheet.Name = PERSISTENCE_WORKSHEETNAME_V0
                    PersistenceWorksheet.Visible = Excel.XlSheetVisibility.xlSheetHidden
                End If
            Else
                ' ProtectionMode is True for user-interface-only protection, which code may still
                ' write through; any other content protection makes the V0 save be skipped.
                If PersistenceWorksheet.ProtectContents AndAlso Not PersistenceWorksheet.ProtectionMode Then
                    PersistenceWorksheet = Nothing
                End If
            End If
            If SenseWorksheet Is Nothing Then
                If p_Workbook.ProtectStructure Then
                    Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CouldntSaveSettingsProtectedWorkbook"))
                End If
                SenseWorksheet = CType(p_Workbook.Worksheets.Add(, , 1), Excel.Worksheet)
                SenseWorksheet.Name = PERSISTENCE_WORKSHEETNAME_V8
                SenseWorksheet.Visible = Excel.XlSheetVisibility.xlSheetHidden
            Else
                If SenseWorksheet.ProtectContents AndAlso Not SenseWorksheet.ProtectionMode Then
                    Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CouldntSaveSettingsProtectedWorksheet"))
                End If
            End If
            ' Always set here, since a missing V8 sheet is either created or an exception is
            ' thrown.
            If SenseWorksheet IsNot Nothing Then
                SaveSettingsToWorksheetV8(SenseWorksheet)
            End If
            ' The defined names are written even when the V0 sheet is skipped.
            SaveGeneralSettingsToDefinedNamesV0(p_Workbook)
            If PersistenceWorksheet IsNot Nothing Then
                SaveSettingsToWorksheetV0(PersistenceWorksheet)
            End If
        Finally
            If SaveCalculationMode <> Excel.XlCalculation.xlCalculationManual Then
                p_Workbook.Application.Calculation = SaveCalculationMode
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the V8 layout from row 1: main headers and values in rows 1 and 2, the group header
    ''' in row 4 with one row per group, a blank row, then an inputs header with one row per input.
    ''' The loader finds columns by label, so positions here may change as long as labels stay.
    ''' </summary>
    Private Sub SaveSettingsToWorksheetV8(p_PersistenceWorksheet As Excel.Worksheet)
        ' Get information of inputs
        Dim OrderedSingleInputs As New List(Of Tuple(Of AnalysisInput, Integer))
        ' Flattens the inputs with their zero-based group index, which becomes the GroupIndex
        ' column.
        For GroupIndex = 0 To Inputs.Count - 1
            For Each SingleInput In Inputs(GroupIndex).SingleInputs
                OrderedSingleInputs.Add(New Tuple(Of AnalysisInput, Integer)(SingleInput, GroupIndex))
            Next
        Next

        ' Save information of inputs

        Dim DataRowMain As Excel.Range = CType(p_PersistenceWorksheet.Rows(1), Excel.Range)
        ' Clears 7 + groups + inputs rows from row 1, covering the 6 + groups + inputs rows
        ' written below, so a shorter save leaves no rows from an earlier one.
        XLRange.Resize(DataRowMain, 7 + Inputs.Count + OrderedSingleInputs.Count(), Int32.MinValue).Clear()

        ' Create headers
        XLRange.Cell(DataRowMain, 1).Value2 = PERSISTENCE_HEADER_MAIN_RECOMMENDEDVERSION        '' +++ To be used in future versions
        XLRange.Cell(DataRowMain, 2).Value2 = PERSISTENCE_HEADER_MAIN_REQUIREDVERSION           '' +++ To be used in future versions
        XLRange.Cell(DataRowMain, 3).Value2 = PERSISTENCE_HEADER_MAIN_CELLTOMONITOR
        XLRange.Cell(DataRowMain, 4).Value2 = PERSISTENCE_HEADER_MAIN_TRACKINGSTATISTIC
        XLRange.Cell(DataRowMain, 5).Value2 = PERSISTENCE_HEADER_MAIN_TRACKINGSTATISTICPERCENTILE
        XLRange.Cell(DataRowMain, 6).Value2 = PERSISTENCE_HEADER_MAIN_INCLUDESIMTABLES
        XLRange.Cell(DataRowMain, 7).Value2 = PERSISTENCE_HEADER_MAIN_INCLUDEDREPORTS
        XLRange.Cell(DataRowMain, 8).Value2 = PERSISTENCE_HEADER_MAIN_REPORTDESTINATION
        XLRange.Cell(DataRowMain, 9).Value2 = PERSISTENCE_HEADER_MAIN_NUMGROUPS
        XLRange.Cell(DataRowMain, 10).Value2 = PERSISTENCE_HEADER_MAIN_NUMINPUTS

        DataRowMain = XLRange.Offset(DataRowMain, 1)

        '' Version numbers column

        XLRange.Cell(DataRowMain, 1).Value2 = PERSISTENCE_VERSION_820
        XLRange.Cell(DataRowMain, 2).Value2 = PERSISTENCE_VERSION_820

        '' Main entries

        If CellToMonitor IsNot Nothing Then XLRange.SetFormulaX(m_Context, XLRange.Cell(DataRowMain, 3), "=" & CellToMonitor.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, [External]:=True))
        XLRange.Cell(DataRowMain, 4).Value2 = CInt(TrackingStatistic)
        ' Left empty otherwise, matching the loader, which reads it only for Percentile.
        If TrackingStatistic = DistributionStatistic.Percentile Then XLRange.Cell(DataRowMain, 5).Value2 = TrackingStatisticPercentile
        XLRange.Cell(DataRowMain, 6).Value2 = IncludeSimtables
        ' Written as the flag sum, e.g. 113.
        XLRange.Cell(DataRowMain, 7).Value2 = IncludedReports
        XLRange.Cell(DataRowMain, 8).Value2 = CInt(ReportDestination)
        XLRange.Cell(DataRowMain, 9).Value2 = Inputs.Count
        XLRange.Cell(DataRowMain, 10).Value2 = OrderedSingleInputs.Count()

        ' Skips a blank row, so the group header lands in row 4.
        DataRowMain = XLRange.Offset(DataRowMain, 2)

        '' Labels
        Dim GroupsOffset As Integer = 1
        ' Column plan: InputType 1, BaseValueIsAuto 2, BaseValue 3, FixDistributions 4,
        ' VariationMethod 5, NumSteps 6, minimum 7, maximum 8, table range 9, values 10 to 29,
        ' RangesCount 30, ranges 31 to 50, AnalysisNamesCount 51, names 52 to 71,
        ' AnalysisNamesRange 72, IsDate 73.
        Dim InputType_index As Integer = GroupsOffset
        Dim BaseValueIsAuto_index As Integer = InputType_index + 1
        Dim BaseValue_index As Integer = BaseValueIsAuto_index + 1
        Dim FixDistributions_index As Integer = BaseValue_index + 1
        Dim VariationMethod_index As Integer = FixDistributions_index + 1
        Dim VariationNumSteps_index As Integer = VariationMethod_index + 1
        Dim VariationMinimum_index As Integer = VariationNumSteps_index + 1
        Dim VariationMaximum_index As Integer = VariationMinimum_index + 1
        Dim VariationTableRange_index As Integer = VariationMaximum_index + 1
        Dim VariationPercentiles_index As Integer = VariationTableRange_index + 1
        ' Twenty value columns are reserved, matching the MAX_NUM_STEPS limit that Validate
        ' enforces.
        Dim RangesCount_index As Integer = VariationPercentiles_index + 20
        Dim Ranges_index As Integer = RangesCount_index + 1 '20 addresses
        Dim AnalysisNamesCount_index As Integer = Ranges_index + 20
        Dim AnalysisNames_index As Integer = AnalysisNamesCount_index + 1 '20 names
        Dim AnalysisNamesRange_index As Integer = AnalysisNames_index + 20
        Dim IsDates_index As Integer = AnalysisNamesRange_index + 1

        XLRange.Cell(DataRowMain, InputType_index).Value2 = PERSISTENCE_HEADER_GROUP_INPUTTYPE
        XLRange.Cell(DataRowMain, BaseValueIsAuto_index).Value2 = PERSISTENCE_HEADER_GROUP_BASEVALUEISAUTO
        XLRange.Cell(DataRowMain, BaseValue_index).Value2 = PERSISTENCE_HEADER_GROUP_BASEVALUE
        XLRange.Cell(DataRowMain, FixDistributions_index).Value2 = PERSISTENCE_HEADER_GROUP_FIXDISTRIBUTIONWHENNOTSTEPPING
        XLRange.Cell(DataRowMain, VariationMethod_index).Value2 = PERSISTENCE_HEADER_GROUP_VARIATIONMETHOD
        XLRange.Cell(DataRowMain, VariationNumSteps_index).Value2 = PERSISTENCE_HEADER_GROUP_NUMSTEPS
        XLRange.Cell(DataRowMain, VariationMinimum_index).Value2 = PERSISTENCE_HEADER_GROUP_VARIATIONMINIMUM
        XLRange.Cell(DataRowMain, VariationMaximum_index).Value2 = PERSISTENCE_HEADER_GROUP_VARIATIONMAXIMUM
        XLRange.Cell(DataRowMain, VariationTableRange_index).Value2 = PERSISTENCE_HEADER_GROUP_VARIATIONTABLERANGE
        XLRange.Cell(DataRowMain, VariationPercentiles_index).Value2 = PERSISTENCE_HEADER_GROUP_VARIATIONVALUES
        XLRange.Cell(DataRowMain, RangesCount_index).Value2 = PERSISTENCE_HEADER_GROUP_RANGESCOUNT
        XLRange.Cell(DataRowMain, Ranges_index).Value2 = PERSISTENCE_HEADER_GROUP_RANGES
        XLRange.Cell(DataRowMain, AnalysisNamesCount_index).Value2 = PERSISTENCE_HEADER_GROUP_ANALYSISNAMESCOUNT
        XLRange.Cell(DataRowMain, AnalysisNames_index).Value2 = PERSISTENCE_HEADER_GROUP_ANALYSISNAMES
        XLRange.Cell(DataRowMain, AnalysisNamesRange_index).Value2 = PERSISTENCE_HEADER_GROUP_ANALYSISNAMESRANGE
        XLRange.Cell(DataRowMain, IsDates_index).Value2 = PERSISTENCE_HEADER_GROUP_ISDATE

        DataRowMain = XLRange.Offset(DataRowMain, 1)

        '' Groups Table
        For inputGroupIndex As Integer = 0 To Inputs.Count - 1
            Dim theInputGroup = Inputs(inputGroupIndex)
            ' General properties for the group
            XLRange.Cell(DataRowMain, InputType_index).Value2 = CInt(theInputGroup.InputType)
            ' Ranges follow in consecutive columns from Ranges_index, one =address formula each.
            XLRange.Cell(DataRowMain, RangesCount_index).Value2 = theInputGroup.Ranges.Count
            For index = 0 To theInputGroup.Ranges.Count - 1
                XLRange.SetFormulaX(m_Context, XLRange.Cell(DataRowMain, Ranges_index + index), "=" & theInputGroup.Ranges(index).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, [External]:=True))
            Next
            ' An automatic (NaN) base is stored as the flag only, with the base value cell left
            ' empty.
            Dim ValueIsAuto As Boolean = Double.IsNaN(theInputGroup.BaseValue)
            XLRange.Cell(DataRowMain, BaseValueIsAuto_index).Value2 = ValueIsAuto
            If Not ValueIsAuto Then XLRange.Cell(DataRowMain, BaseValue_index).Value2 = theInputGroup.BaseValue
            XLRange.Cell(DataRowMain, FixDistributions_index).Value2 = theInputGroup.FixDistributionsWhenNotStepping
            XLRange.Cell(DataRowMain, VariationMethod_index).Value2 = CInt(theInputGroup.VariationMethod)
            Select Case theInputGroup.VariationMethod
                Case VariationMethodEnum.PercentChangeFromBaseValue, VariationMethodEnum.ActualChangeFromBaseValue, VariationMethodEnum.MinMaxRange
                    XLRange.Cell(DataRowMain, VariationNumSteps_index).Value2 = theInputGroup.NumSteps
                    XLRange.Cell(DataRowMain, VariationMinimum_index).Value2 = theInputGroup.VariationMinimum
                    XLRange.Cell(DataRowMain, VariationMaximum_index).Value2 = theInputGroup.VariationMaximum
                Case VariationMethodEnum.DistributionPercentiles, VariationMethodEnum.ValuesFromTable
                    ' For these methods the NumSteps column carries the value count, and the
                    ' values fill the columns from 10 onward.
                    XLRange.Cell(DataRowMain, VariationNumSteps_index).Value2 = theInputGroup.VariationValues.Count
                    For index As Integer = 0 To theInputGroup.VariationValues.Count - 1
                        XLRange.Cell(DataRowMain, VariationPercentiles_index + index).Value2 = theInputGroup.VariationValues(index)
                    Next
                Case VariationMethodEnum.ValuesFromExcelRange
                    XLRange.SetFormulaX(m_Context, XLRange.Cell(DataRowMain, VariationTableRange_index), "=" & theInputGroup.VariationTableRange.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, [External]:=True))
            End Select
            If theInputGroup.AnalysisNames Is Nothing Then
                XLRange.Cell(DataRowMain, AnalysisNamesCount_index).Value2 = 0
            Else
                XLRange.Cell(DataRowMain, AnalysisNamesCount_index).Value2 = theInputGroup.AnalysisNames.Count
                For index As Integer = 0 To theInputGroup.AnalysisNames.Count - 1
                    ' The leading apostrophe makes Excel keep a name such as 12 or TRUE as text,
                    ' so it reads back unchanged.
                    XLRange.Cell(DataRowMain, AnalysisNames_index + index).Value2 = "'" & theInputGroup.AnalysisNames(index)
                Next
            End If
            If theInputGroup.AnalysisNamesRange IsNot Nothing Then
                XLRange.SetFormulaX(m_Context, XLRange.Cell(DataRowMain, AnalysisNamesRange_index), "=" & theInputGroup.AnalysisNamesRange.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, [External]:=True))
            End If
            ' The two-argument If returns the Boolean when it has a value, otherwise the text
            ' Null, which the loader turns back into Nothing.
            XLRange.Cell(DataRowMain, IsDates_index).Value2 = If(theInputGroup.ValuesAreDates, "Null")

            DataRowMain = XLRange.Offset(DataRowMain, 1)
        Next

        ' One blank row after the last group; with three groups the inputs header lands in row 9.
        DataRowMain = XLRange.Offset(DataRowMain, 1)

        '' Inputs Table Header

        XLRange.Cell(DataRowMain, 1).Value2 = PERSISTENCE_HEADER_INPUT_GROUPINDEX
        XLRange.Cell(DataRowMain, 2).Value2 = PERSISTENCE_HEADER_INPUT_CELL
        XLRange.Cell(DataRowMain, 3).Value2 = PERSISTENCE_HEADER_INPUT_ENABLED
        XLRange.Cell(DataRowMain, 4).Value2 = PERSISTENCE_HEADER_INPUT_DISTRIBUTIONPOSITION
        XLRange.Cell(DataRowMain, 5).Value2 = PERSISTENCE_HEADER_INPUT_ALTERNATENAME

        DataRowMain = XLRange.Offset(DataRowMain, 1)

        '' Inputs Table Content

        For Each orderedInput In OrderedSingleInputs
            Dim aSingleInput = orderedInput.Item1
            Dim inputGroupIndex = orderedInput.Item2

            XLRange.Cell(DataRowMain, 1).Value2 = inputGroupIndex
            XLRange.SetFormulaX(m_Context, XLRange.Cell(DataRowMain, 2), "=" & aSingleInput.Cell.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, [External]:=True))
            XLRange.Cell(DataRowMain, 3).Value2 = aSingleInput.Enabled
            ' Positions are written only for distribution inputs; the loader forces 0 for
            ' cell-based ones.
            If Inputs(inputGroupIndex).InputType = InputTypeEnum.DistributionBasedInput Then XLRange.Cell(DataRowMain, 4).Value2 = aSingleInput.DistributionPosition
            If Not String.IsNullOrWhiteSpace(aSingleInput.AlternateName) Then XLRange.Cell(DataRowMain, 5).Value2 = aSingleInput.AlternateName

            DataRowMain = XLRange.Offset(DataRowMain, 1)
        Next

    End Sub

    ''' <summary>
    ''' Stores each setting as a hidden workbook name whose R1C1 reference is a constant, such as
    ''' =TRUE, which LoadSettingsFromDefinedNamesV0 reads back.
    ''' </summary>
    Private Sub SaveGeneralSettingsToDefinedNamesV0(p_Workbook As Excel.Workbook)
        ' Save general parameters.
        p_Workbook.Names.Add("riskATSSsummaryReport", , False, , , , , , , (IncludedReports And ReportType.SummaryReport) <> 0)
        p_Workbook.Names.Add("riskATSSboxGraph", , False, , , , , , , (IncludedReports And ReportType.BoxWhiskerPlot) <> 0)
        p_Workbook.Names.Add("riskATSSpercentChangeGraph", , False, , , , , , , (IncludedReports And ReportType.PercentChangeGraph) <> 0)
        p_Workbook.Names.Add("riskATSSpercentileGraph", , False, , , , , , , (IncludedReports And ReportType.PercentilesGraph) <> 0)
        p_Workbook.Names.Add("riskATSSinputsGraphs", , False, , , , , , , (IncludedReports And ReportType.InputGraphs) <> 0)
        p_Workbook.Names.Add("riskATSStornadoGraph", , False, , , , , , , (IncludedReports And ReportType.Tornado) <> 0)

        p_Workbook.Names.Add("riskATSSreportsInActiveBook", , False, , , , , , , ReportDestination = ReportExcelWorkbookType.ActiveWorkbook)

        ' Encoded 0 to 9, the codes LoadSettingsFromDefinedNamesV0 decodes.
        p_Workbook.Names.Add("riskATSSoutputStatistic", , False, , , , , , , TrackingStatisticEncode(TrackingStatistic))
        ' Written only for Percentile; for other statistics an existing percentile name is left as
        ' it is.
        If TrackingStatistic = DistributionStatistic.Percentile Then p_Workbook.Names.Add("riskATSSpercentileValue", , False, , , , , , , TrackingStatisticPercentile)

        p_Workbook.Names.Add("riskATSSprintReport", , False, , , , , , , (IncludedReports And ReportType.QuickReport) <> 0)
        p_Workbook.Names.Add("riskATSSincludeSimtables", , False, , , , , , , IncludeSimtables)
    End Sub

    ''' <summary>
    ''' Writes the fixed-column V0 layout: rows 1 and 2 carry the monitored cell, row 3 the input
    ''' count and decimal separator, row 4 the column headers, and from row 5 one row per input
    ''' repeating its group's settings. When no group yields any input, the sheet is neither cleared
    ''' nor written.
    ''' </summary>
    Private Sub SaveSettingsToWorksheetV0(p_PersistenceWorksheet As Excel.Worksheet)
        ' Get information of inputs
        Dim singleInputsInfo = New List(Of Tuple(Of AdvSensitivityAnalysisSetup.InputGroup, List(Of AdvSensitivityAnalysisSetup.AnalysisInput)))
        Dim TotalNumSingleInputs As Integer = 0
        For Each InputGroup In Inputs
            ' Selected Inputs means enabled inputs. Old version of sensitivity analysis.
            Dim SelectedInputs As List(Of AnalysisInput) = InputGroup.SingleInputs.Where(Function(x) x.Enabled).ToList
            ' A group without enabled inputs writes all its inputs; a group without any inputs
            ' writes one per distinct cell of its ranges, at position 1.
            If SelectedInputs.Count = 0 Then SelectedInputs = InputGroup.SingleInputs.ToList
            If SelectedInputs.Count = 0 Then
                Dim GotTooManyCells As Boolean = False
                ' Limited to MAX_CELLS_IN_INPUT_GROUP cells.
                For Each Range In XLRange.RemoveDuplicatedCells(m_Context, InputGroup.Ranges, MAX_CELLS_IN_INPUT_GROUP, GotTooManyCells)
                    For Each Cell As Excel.Range In Range.Cells
                        SelectedInputs.Add(New AnalysisInput With {.Cell = Cell,
                                                                   .DistributionPosition = 1})
                    Next
                Next
            End If
            singleInputsInfo.Add(New Tuple(Of AdvSensitivityAnalysisSetup.InputGroup, List(Of AdvSensitivityAnalysisSetup.AnalysisInput))(InputGroup, SelectedInputs))
            TotalNumSingleInputs += SelectedInputs.Count
        Next

        ' Save information of inputs
        If TotalNumSingleInputs <> 0 Then
            Dim singleParameterRange As Excel.Range = CType(p_PersistenceWorksheet.Rows(1), Excel.Range)
            ' Clears 4 + inputs rows: the four header rows plus one row per input.
            XLRange.Resize(singleParameterRange, 4 + TotalNumSingleInputs, Int32.MinValue).Clear()
            XLRange.Cell(singleParameterRange, 5).Value2 = "cellAddress"              '' retain blanks for legacy columns
            XLRange.Cell(singleParameterRange, 19).Value2 = "ioIndex"               '' retain blanks for legacy columns
            singleParameterRange = XLRange.Offset(singleParameterRange, 1)
            If CellToMonitor IsNot Nothing Then XLRange.SetFormulaX(m_Context, XLRange.Cell(singleParameterRange, 5), "=" & CellToMonitor.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, [External]:=True))
            XLRange.Cell(singleParameterRange, 19).Value2 = 0
            singleParameterRange = XLRange.Offset(singleParameterRange, 1)
            XLRange.Cell(singleParameterRange, 1).Value2 = "senseTotal: "                   '' signals new version  +++ was "selTotal: "
            XLRange.Cell(singleParameterRange, 2).Value2 = TotalNumSingleInputs
            ' Lets the loader swap this separator for its own when parsing the numbers written as
            ' text below.
            XLRange.Cell(singleParameterRange, 3).Value2 = m_Context.ExcelLocalization.DecimalSeparator 'Symbols for the unique input generated in v8

            singleParameterRange = XLRange.Offset(singleParameterRange, 1)

            XLRange.Cell(singleParameterRange, 1).Value2 = "selectionIndex"
            XLRange.Cell(singleParameterRange, 18).Value2 = "formulaIndex"                 '' distribution function index (JIT modified)
            XLRange.Cell(singleParameterRange, 5).Value2 = "cellAddress"              '' retain blanks for legacy columns
            XLRange.Cell(singleParameterRange, 6).Value2 = "rangeAddress"   'rangeAddress  (JIT modified)         '' retain blanks for legacy columns
            XLRange.Cell(singleParameterRange, 3).Value2 = "bookName"                     '' retain blanks for legacy columns
            XLRange.Cell(singleParameterRange, 4).Value2 = "sheetName"  'sheetName  (JIT modified)             '' retain blanks for legacy columns
            XLRange.Cell(singleParameterRange, 19).Value2 = "ioIndex"               '' retain blanks for legacy columns
            XLRange.Cell(singleParameterRange, 2).Value2 = "checkSelected"                '' parameter selected (Boolean)
            XLRange.Cell(singleParameterRange, 12).Value2 = "baseValue"                   '' input base value
            XLRange.Cell(singleParameterRange, 27).Value2 = "useCellBase"                 '' base is value of cell
            XLRange.Cell(singleParameterRange, 8).Value2 = "minPercent"
            XLRange.Cell(singleParameterRange, 9).Value2 = "maxPercent"
            XLRange.Cell(singleParameterRange, 10).Value2 = "minValue"
            XLRange.Cell(singleParameterRange, 11).Value2 = "maxValue"
            XLRange.Cell(singleParameterRange, 13).Value2 = "numIntervals"                '' was 'intervals'
            XLRange.Cell(singleParameterRange, 25).Value2 = "intIndex"              '' retain blanks for legacy columns
            XLRange.Cell(singleParameterRange, 14).Value2 = "varyWhenStepping"
            XLRange.Cell(singleParameterRange, 26).Value2 = "intervalMode"
            XLRange.Cell(singleParameterRange, 28).Value2 = "tableRange"
            XLRange.Cell(singleParameterRange, 15).Value2 = "isInput"
            XLRange.Cell(singleParameterRange, 7).Value2 = "analysisString"
            XLRange.Cell(singleParameterRange, 17).Value2 = "groupIndex"                  '' retain blanks for legacy columns
            XLRange.Cell(singleParameterRange, 16).Value2 = "groupCount"                  '' retain blanks for legacy columns

            Dim NumSelInserted As Integer = 0
            For Each input As Tuple(Of AdvSensitivityAnalysisSetup.InputGroup, List(Of AdvSensitivityAnalysisSetup.AnalysisInput)) In singleInputsInfo
                Dim theAnalysisGroup = input.Item1
                Dim selectedRanges As List(Of AnalysisInput) = input.Item2
                ' The group's ranges, with addresses relative to this sheet, joined by the list
                ' separator and repeated on every input row of the group in column 6.
                Dim cellsLocationV0 As String = String.Join(m_Context.ExcelLocalization.ListSeparator, theAnalysisGroup.Ranges.Select(Function(range) XLRange.DequalifiedAddress(range, p_PersistenceWorksheet, True, False, False)))
                Dim numSelInGroupInserted As Integer = 0
                For Each selection In selectedRanges
                    ' --- info about selected cell ----------------------------------------------------------------

                    NumSelInserted = NumSelInserted + 1
                    singleParameterRange = XLRange.Offset(singleParameterRange, 1)
                    XLRange.Cell(singleParameterRange, 1).Value2 = NumSelInserted
                    ' formulaIndex: 1 for cell-based inputs, otherwise the distribution position.
                    XLRange.Cell(singleParameterRange, 18).Value2 = If(theAnalysisGroup.InputType = InputTypeEnum.CellBasedInput, 1, selection.DistributionPosition)
                    XLRange.SetFormulaX(m_Context, XLRange.Cell(singleParameterRange, 5), "=" & selection.Cell.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, [External]:=True))
                    XLRange.Cell(singleParameterRange, 6).Value2 = "'" & cellsLocationV0
                    ' Column 3 holds 0 when the input lies in the workbook being saved, otherwise
                    ' that workbook's name.
                    If p_PersistenceWorksheet.Parent Is selection.Cell.Worksheet.Parent Then
                        XLRange.Cell(singleParameterRange, 3).Value2 = 0
                    Else
                        XLRange.Cell(singleParameterRange, 3).Value2 = TryCast(selection.Cell.Worksheet.Parent, Excel.Workbook)?.Name
                    End If
                    XLRange.Cell(singleParameterRange, 4).Value2 = selection.Cell.Worksheet.Name
                    XLRange.Cell(singleParameterRange, 19).Value2 = 0
                    XLRange.Cell(singleParameterRange, 20).Value2 = selection.AlternateName
                    XLRange.Cell(singleParameterRange, 21).Value2 = "'" & CStr(selection.Cell.Formula)
                    XLRange.Cell(singleParameterRange, 2).Value2 = selection.Enabled

                    ' --- info associated to the input group ----------------------------------------------
                    Dim base As Double
                    ' An automatic base is resolved from this input's cell value; a non-numeric
                    ' cell leaves it NaN, and the base column stays empty.
                    base = theAnalysisGroup.BaseValue
                    If Double.IsNaN(base) Then
                        ' get value from cell formula
                        Try
                            base = CDbl(selection.Cell.Value2)
                        Catch ex As Exception
                            'leave at NA
                        End Try
                    End If

                    If Not Double.IsNaN(base) Then XLRange.Cell(singleParameterRange, 12).Value2 = "'" & base               '' input base value
                    ' Records whether the base is automatic, whether or not a value could be
                    ' resolved.
                    XLRange.Cell(singleParameterRange, 27).Value2 = Double.IsNaN(theAnalysisGroup.BaseValue)            '' base is value of cell

                    If theAnalysisGroup.VariationMethod = VariationMethodEnum.PercentChangeFromBaseValue Then
                        XLRange.Cell(singleParameterRange, 8).Value2 = "'" & 100 * theAnalysisGroup.VariationMinimum & "%"    '' input base value, string to avoid locale recognition
                        XLRange.Cell(singleParameterRange, 9).Value2 = "'" & 100 * theAnalysisGroup.VariationMaximum & "%"
                    End If
                    If theAnalysisGroup.VariationMethod = VariationMethodEnum.ActualChangeFromBaseValue OrElse theAnalysisGroup.VariationMethod = VariationMethodEnum.MinMaxRange Then
                        XLRange.Cell(singleParameterRange, 10).Value2 = "'" & theAnalysisGroup.VariationMinimum     '' input base value, string to avoid locale recognition
                        XLRange.Cell(singleParameterRange, 11).Value2 = "'" & theAnalysisGroup.VariationMaximum     '' input base value, string to avoid locale recognition
                    End If
                    Dim varNumSteps As Integer
                    If theAnalysisGroup.VariationMethod = VariationMethodEnum.ActualChangeFromBaseValue OrElse theAnalysisGroup.VariationMethod = VariationMethodEnum.MinMaxRange OrElse theAnalysisGroup.VariationMethod = VariationMethodEnum.PercentChangeFromBaseValue Then
                        varNumSteps = theAnalysisGroup.NumSteps
                    ElseIf theAnalysisGroup.VariationMethod = VariationMethodEnum.DistributionPercentiles OrElse theAnalysisGroup.VariationMethod = VariationMethodEnum.ValuesFromTable Then
                        ' NoVariation and Continuous match none of these branches and write 0
                        ' steps.
                        varNumSteps = theAnalysisGroup.VariationValues.Length
                    ElseIf theAnalysisGroup.VariationMethod = VariationMethodEnum.ValuesFromExcelRange Then
                        varNumSteps = theAnalysisGroup.VariationTableRange.Cells.Count
                    End If
                    XLRange.Cell(singleParameterRange, 13).Value2 = varNumSteps     '' varied during sensitivity
                    XLRange.Cell(singleParameterRange, 14).Value2 = Not theAnalysisGroup.FixDistributionsWhenNotStepping         '' should distro be sampled when not stepping
                    ' Nothing as an Integer is 0, the code written for methods without a V0 code.
                    Dim intervalModeIndex As Integer = Nothing
                    Select Case theAnalysisGroup.VariationMethod
                        Case VariationMethodEnum.PercentChangeFromBaseValue
                            intervalModeIndex = 1
                        Case VariationMethodEnum.ActualChangeFromBaseValue
                            intervalModeIndex = 2
                        Case VariationMethodEnum.MinMaxRange
                            intervalModeIndex = 3
                        Case VariationMethodEnum.DistributionPercentiles
                            intervalModeIndex = 4
                        Case VariationMethodEnum.ValuesFromTable
                            intervalModeIndex = 5
                        Case VariationMethodEnum.ValuesFromExcelRange
                            intervalModeIndex = 6
                    End Select
                    XLRange.Cell(singleParameterRange, 26).Value2 = intervalModeIndex
                    If theAnalysisGroup.VariationMethod = VariationMethodEnum.ValuesFromExcelRange AndAlso theAnalysisGroup.VariationTableRange IsNot Nothing Then
                        ' Writes =CELL("address", range), so the cell shows the range's address as
                        ' its result.
                        XLRange.SetFormulaX(m_Context, XLRange.Cell(singleParameterRange, 28), "=CELL(""address""," & theAnalysisGroup.VariationTableRange.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, [External]:=True) & ")")
                    End If
                    XLRange.Cell(singleParameterRange, 15).Value2 = theAnalysisGroup.InputType = InputTypeEnum.DistributionBasedInput 'isInput: used to be param.IsInput
                    XLRange.Cell(singleParameterRange, 7).Value2 = theAnalysisGroup.VariationSummary()
                    ' Zero-based position within the group and the group size, which the loader
                    ' compares to find where the group ends.
                    XLRange.Cell(singleParameterRange, 17).Value2 = numSelInGroupInserted
                    XLRange.Cell(singleParameterRange, 16).Value2 = selectedRanges.Count

                    ' --- lists of percentiles, parameter values and relative equivalent cell addresses ---------------------------
                    If theAnalysisGroup.VariationMethod = VariationMethodEnum.PercentChangeFromBaseValue Then
                        ' Interpolates evenly: 5 steps from -0.2 to 0.2 give -0.2, -0.1, 0, 0.1,
                        ' 0.2, and with base 100 the values 80, 90, 100, 110, 120.
                        For index As Integer = 0 To varNumSteps - 1
                            Dim percIndex As Double = index / (varNumSteps - 1)
                            XLRange.Cell(singleParameterRange, 29 + index).Value2 = "'" & (1 - percIndex) * theAnalysisGroup.VariationMinimum + percIndex * theAnalysisGroup.VariationMaximum
                        Next
                        If Not Double.IsNaN(base) Then
                            Dim xmin As Double = base * (1 + theAnalysisGroup.VariationMinimum)
                            Dim xmax As Double = base * (1 + theAnalysisGroup.VariationMaximum)
                            For index As Integer = 0 To varNumSteps - 1
                                Dim percIndex As Double = index / (varNumSteps - 1)
                                XLRange.Cell(singleParameterRange, 54 + index).Value2 = "'" & (1 - percIndex) * xmin + percIndex * xmax
                            Next
                        End If
                    End If
                    ' Stores the offsets relative to the base and as absolute values: base 50,
                    ' minimum -10, maximum 10 and 3 steps give -0.2, 0, 0.2 and 40, 50, 60.
                    ' Skipped when no base could be resolved.
                    If theAnalysisGroup.VariationMethod = VariationMethodEnum.ActualChangeFromBaseValue AndAlso Not Double.IsNaN(base) Then
                        Dim mincs As Double = theAnalysisGroup.VariationMinimum / base
                        Dim maxcs As Double = theAnalysisGroup.VariationMaximum / base
                        For index As Integer = 0 To varNumSteps - 1
                            Dim percIndex As Double = index / (varNumSteps - 1)
                            XLRange.Cell(singleParameterRange, 29 + index).Value2 = "'" & (1 - percIndex) * mincs + percIndex * maxcs
                        Next
                        Dim xmin As Double = base + theAnalysisGroup.VariationMinimum
                        Dim xmax As Double = base + theAnalysisGroup.VariationMaximum
                        For index As Integer = 0 To varNumSteps - 1
                            Dim percIndex As Double = index / (varNumSteps - 1)
                            XLRange.Cell(singleParameterRange, 54 + index).Value2 = "'" & (1 - percIndex) * xmin + percIndex * xmax
                        Next
                    End If
                    ' The values themselves are interpolated between minimum and maximum.
                    If theAnalysisGroup.VariationMethod = VariationMethodEnum.MinMaxRange Then
                        For index As Integer = 0 To varNumSteps - 1
                            Dim percIndex As Double = index / (varNumSteps - 1)
                            XLRange.Cell(singleParameterRange, 54 + index).Value2 = "'" & (1 - percIndex) * theAnalysisGroup.VariationMinimum + percIndex * theAnalysisGroup.VariationMaximum
                        Next
                    End If
                    If theAnalysisGroup.VariationMethod = VariationMethodEnum.DistributionPercentiles Then
                        For index As Integer = 0 To varNumSteps - 1
                            ' Percentiles are written as text such as 5%, which the loader reads
                            ' back as 0.05.
                            XLRange.Cell(singleParameterRange, 29 + index).Value2 = "'" & (100 * theAnalysisGroup.VariationValues(index)) & "%"
                        Next
                    End If
                    If theAnalysisGroup.VariationMethod = VariationMethodEnum.ValuesFromTable Then
                        For index As Integer = 0 To varNumSteps - 1
                            XLRange.Cell(singleParameterRange, 54 + index).Value2 = "'" & theAnalysisGroup.VariationValues(index)
                        Next
                    End If
                    If theAnalysisGroup.VariationMethod = VariationMethodEnum.ValuesFromExcelRange Then
                        For index As Integer = 0 To varNumSteps - 1
                            Try
                                ' Only table cells that convert to a number are copied; others
                                ' leave their column empty.
                                XLRange.Cell(singleParameterRange, 54 + index).Value2 = "'" & CDbl(DirectCast(theAnalysisGroup.VariationTableRange.Cells(index + 1), Excel.Range).Value2)
                            Catch ex As Exception
                            End Try
                        Next
                    End If
                    ' A names range takes precedence over typed names; each name cell is linked by
                    ' formula, up to 20.
                    If theAnalysisGroup.AnalysisNamesRange IsNot Nothing Then
                        For index As Integer = 0 To Math.Min(theAnalysisGroup.AnalysisNamesRange.Cells.Count, AdvSensitivityAnalysisSetup.MAX_CELLS_IN_INPUT_GROUP) - 1
                            XLRange.SetFormulaX(m_Context, XLRange.Cell(singleParameterRange, 79 + index), "=" & DirectCast(theAnalysisGroup.AnalysisNamesRange.Cells(index + 1), Excel.Range).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, [External]:=True))
                        Next
                    ElseIf theAnalysisGroup.AnalysisNames IsNot Nothing AndAlso theAnalysisGroup.AnalysisNames.Length > 0 Then
                        For index As Integer = 0 To Math.Min(theAnalysisGroup.AnalysisNames.Length, AdvSensitivityAnalysisSetup.MAX_CELLS_IN_INPUT_GROUP) - 1
                            XLRange.Cell(singleParameterRange, 79 + index).Value2 = "'" & theAnalysisGroup.AnalysisNames(index)
                        Next
                    End If
                    ' Advances the index that feeds the groupIndex column.
                    numSelInGroupInserted = numSelInGroupInserted + 1
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for statistics outside the ten known ones.
    ''' </summary>
    Private Function TrackingStatisticEncode(p_Statistic As DistributionStatistic) As Integer?
        Select Case p_Statistic
            Case DistributionStatistic.Minimum : Return 0
            Case DistributionStatistic.Mean : Return 1
            Case DistributionStatistic.Mode : Return 2
            Case DistributionStatistic.Median : Return 3
            Case DistributionStatistic.Maximum : Return 4
            Case DistributionStatistic.StdDeviation : Return 5
            Case DistributionStatistic.Percentile : Return 6
            Case DistributionStatistic.Variance : Return 7
            Case DistributionStatistic.Skewness : Return 8
            Case DistributionStatistic.Kurtosis : Return 9
            Case Else : Return Nothing
        End Select
    End Function

#End Region

#Region "Clear settings from workbook"

    ''' <summary>
    ''' Deletes both sheets and the listed defined names; the list also holds
    ''' riskATSSreportsSelected, which neither the save nor the load methods here use.
    ''' </summary>
    Public Shared Sub ClearWorkbookInformation(p_Workbook As Excel.Workbook)
        XLWorkbook.DeleteWorksheetIfExists(p_Workbook, PERSISTENCE_WORKSHEETNAME_V8)
        XLWorkbook.DeleteWorksheetIfExists(p_Workbook, PERSISTENCE_WORKSHEETNAME_V0)
        Dim DefinedNames = New String() {"riskATSSsummaryReport", "riskATSSboxGraph", "riskATSSpercentChangeGraph", "riskATSSpercentileGraph",
                                         "riskATSSinputsGraphs", "riskATSStornadoGraph", "riskATSSreportsSelected", "riskATSSreportsInActiveBook",
                                         "riskATSSoutputStatistic", "riskATSSincludeSimtables", "riskATSSprintReport", "riskATSSpercentileValue"}
        For Each DefinedName In DefinedNames
            XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, DefinedName)
        Next
    End Sub

#End Region

End Class
