' Holds the settings for a stress analysis: one cell to monitor, groups of input cells whose
' distribution functions get varied, the reports to produce and where to put them. The settings
' can be validated, rescanned from the current cell formulas, saved into a workbook and restored
' from it. Saving writes two formats: a labelled-header hidden sheet (V8) and a fixed-column
' hidden sheet (V0) plus hidden workbook names. Loading tries V0 first and falls back to V8. The
' nested AnalysisInput stands for one distribution call inside one cell. InputGroup owns a set of
' ranges, the inputs found in them and how they are varied. All three classes share one
' RiskContext for localization, formula parsing and range helpers.
Imports Galvator.DT.Core
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Native

Partial Public Class StressAnalysisSetup
    ''' <summary>
    ''' Passed on to every InputGroup and AnalysisInput created here; it must be set before
    ''' InitializeStringServer runs, because that method reads it.
    ''' </summary>
    Private m_Context As RiskContext
#Region "Constants"
    ''' <summary>
    ''' Caps the cells per group in three places: InputGroup.Validate, the V8 reader's RangesCount,
    ''' and the V0 writer when it builds placeholder inputs from ranges.
    ''' </summary>
    Public Const MAX_CELLS_IN_INPUT_GROUP As Integer = 20
    ''' <summary>
    ''' Checked in Validate against the sum of enabled inputs over all groups, not per group.
    ''' </summary>
    Public Const MAX_INPUTS_ENABLED As Integer = 20

    ''' <summary>
    ''' The V0 sheet uses fixed column positions; the V8 sheet is found by name and read through
    ''' header labels.
    ''' </summary>
    Private Const PERSISTENCE_WORKSHEETNAME_V0 As String = "stressInfo"
    Private Const PERSISTENCE_WORKSHEETNAME_V8 As String = "_StressInfo_"
    ''' <summary>
    ''' The V8 reader finds each column by matching these labels in a header row, so only the text
    ''' matters when reading; the writer places them at fixed positions.
    ''' </summary>
    Private Const PERSISTENCE_HEADER_MAIN_RECOMMENDEDVERSION As String = "RecommendedVersion"
    Private Const PERSISTENCE_HEADER_MAIN_REQUIREDVERSION As String = "RequiredVersion"
    Private Const PERSISTENCE_HEADER_MAIN_CELLTOMONITOR As String = "CellToMonitor"
    Private Const PERSISTENCE_HEADER_MAIN_STRESSSIMULTANEOUSLY As String = "StressSimultaneously"
    Private Const PERSISTENCE_HEADER_MAIN_INCLUDEDREPORTS As String = "IncludedReports"
    Private Const PERSISTENCE_HEADER_MAIN_REPORTDESTINATION As String = "ReportDestination"
    Private Const PERSISTENCE_HEADER_MAIN_NUMGROUPS As String = "NumGroups"
    Private Const PERSISTENCE_HEADER_MAIN_NUMINPUTS As String = "NumInputs"
    Private Const PERSISTENCE_HEADER_GROUP_RANGESCOUNT As String = "RangesCount"
    Private Const PERSISTENCE_HEADER_GROUP_RANGES As String = "Ranges"
    Private Const PERSISTENCE_HEADER_GROUP_VARIATIONMETHOD As String = "VariationMethod"
    Private Const PERSISTENCE_HEADER_GROUP_LOWERPERCENTILE As String = "LowerPercentile"
    Private Const PERSISTENCE_HEADER_GROUP_UPPERPERCENTILE As String = "UpperPercentile"
    Private Const PERSISTENCE_HEADER_GROUP_USEINDIVIDUALSUBSTITUTIONFUNCTIONS As String = "UseIndividualSubstitutionFunctions"
    Private Const PERSISTENCE_HEADER_GROUP_SUBSTITUTIONFUNCTION As String = "SubstitutionFunction"
    Private Const PERSISTENCE_HEADER_INPUT_GROUPINDEX As String = "GroupIndex"
    Private Const PERSISTENCE_HEADER_INPUT_CELL As String = "Cell"
    Private Const PERSISTENCE_HEADER_INPUT_DISTRIBUTIONPOSITION As String = "DistributionPosition"
    Private Const PERSISTENCE_HEADER_INPUT_ENABLED As String = "Enabled"
    Private Const PERSISTENCE_HEADER_INPUT_SUBSTITUTIONFUNCTIONINDIVIDUAL As String = "SubstitutionFunctionIndividual"

    ''' <summary>
    ''' Both version fields are written as 8.3.0. When the RequiredVersion header is absent, the
    ''' loader compares against 0.0.0 instead.
    ''' </summary>
    Private Const PERSISTENCE_VERSION_000 As String = "0.0.0"
    Private Const PERSISTENCE_VERSION_830 As String = "8.3.0"
#End Region

#Region "Private Properties"
    ''' <summary>
    ''' Supplies the localized messages thrown by SaveSettings when the workbook or the sheet is
    ''' protected.
    ''' </summary>
    Private m_StringServer As StringServer

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Validate requires exactly one cell. The V8 and V0 writers store it as a formula referring to
    ''' this cell's full external address.
    ''' </summary>
    Public Property CellToMonitor As Range

    ''' <summary>
    ''' A group's position in this list is the GroupIndex that V8 input rows store, so reordering
    ''' the list changes which group each saved input belongs to.
    ''' </summary>
    Public Property Inputs As List(Of InputGroup)

    ''' <summary>
    ''' Saved inverted into the "riskATSTsequentialStress" name: True here is stored as False there.
    ''' </summary>
    Public Property StressMultipleInputsSimultaneously As Boolean
    ''' <summary>
    ''' The values are bit flags combined with Or and tested with And. For example, SummaryReport
    ''' (1), BoxWhiskerPlot (2) and ComparisonGraphs (8) combine to 11, and V8 saves that integer.
    ''' </summary>
    Public Enum ReportType
        SummaryReport = 2 ^ 0
        BoxWhiskerPlot = 2 ^ 1
        QuickReport = 2 ^ 2
        ComparisonGraphs = 2 ^ 3
        HistogramsAndCDFs = 2 ^ 4
        ''' <summary>
        ''' Zero means no flag is set. The V8 reader casts any saved integer to this type without
        ''' checking which bits are set.
        ''' </summary>
        None = 0
    End Enum

    Public Property IncludedReports As ReportType

    ''' <summary>
    ''' Only NewWorkbook and ActiveWorkbook pass ValidReportDestination; the V8 reader ignores any
    ''' other saved value.
    ''' </summary>
    Public Property ReportDestination As ReportExcelWorkbookType

    ''' <summary>
    ''' The single gate for destinations, used by Validate and by the V8 reader before it assigns a
    ''' loaded value.
    ''' </summary>
    Private Shared Function ValidReportDestination(ByVal p_ReportDestination As ReportExcelWorkbookType) As Boolean

        Select Case p_ReportDestination
            Case ReportExcelWorkbookType.NewWorkbook, ReportExcelWorkbookType.ActiveWorkbook
                Return True
            Case Else
                Return False
        End Select

    End Function
#End Region

#Region "Constructor + Initialization"
    ''' <summary>
    ''' Builds an empty setup with defaults and no connection to any workbook.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New()

        Me.m_Context = p_Context
        InitializeStringServer()
        InitializeWithDefaults()

    End Sub

    Private Sub InitializeStringServer()
        ' The category and key select the localized strings used in error messages.
        Me.m_StringServer = m_Context.CreateStringServer(LocalizedStringCategory.RiskMain, "StressAnalysis")
    End Sub
    ''' <summary>
    ''' The loading constructor also runs this first, so any field the saved data lacks keeps the
    ''' value set here.
    ''' </summary>
    Private Sub InitializeWithDefaults()
        Me.CellToMonitor = Nothing

        Me.Inputs = New List(Of InputGroup)

        Me.StressMultipleInputsSimultaneously = False
        ' Starts at 1 + 2 + 8 = 11, so the box plot, summary and comparison reports are on and the
        ' others are off.
        Me.IncludedReports = ReportType.SummaryReport Or ReportType.BoxWhiskerPlot Or ReportType.ComparisonGraphs
        Me.ReportDestination = ReportExcelWorkbookType.NewWorkbook
    End Sub

#End Region

#Region "Validation"
    ''' <summary>
    ''' Throws on the first rule broken, in this order: monitor cell, each group (through
    ''' InputGroup.Validate), the enabled-input total, then the report destination.
    ''' </summary>
    Public Sub Validate()
        If Me.CellToMonitor Is Nothing Then
            Throw New Exception("The Cell to Monitor should be specified.")
        End If

        ' Cells.Count counts every cell of a multi-cell or multi-area range, so a block such as
        ' two adjacent cells is rejected here.
        If Me.CellToMonitor.Cells.Count > 1 Then
            Throw New Exception("The Cell to Monitor should not be greater than one cell.")
        End If

        For Each group As InputGroup In Me.Inputs
            group.Validate()
        Next

        ' Runs after the group checks, so a group that fails its own validation is reported before
        ' the total is checked.
        If NumInputsEnabled() > MAX_INPUTS_ENABLED Then
            Throw New Exception($"The number of enabled inputs cannot be greater than {MAX_INPUTS_ENABLED}.")
        End If

        If Not ValidReportDestination(Me.ReportDestination) Then
            Throw New Exception("Invalid report placement.")
        End If
    End Sub
#End Region

#Region "Initial Analysis Inputs Detection"

    ''' <summary>
    ''' Brings each group's inputs in line with the distribution functions now present in its cells.
    ''' Enabled flags and substitution functions are kept for inputs that still match by cell and
    ''' position. p_InvalidInputsWereRemoved tells the caller that a group was dropped or that an
    ''' enabled input vanished.
    ''' </summary>
    Public Sub UpdateListOfInputsInCells(ByRef p_InvalidInputsWereRemoved As Boolean,
                                         Optional ByVal p_CheckIfInputsAreDates As Boolean = False)


        ' Reset first because both the group filter and the matching loop below only ever set it
        ' to True.
        p_InvalidInputsWereRemoved = False
        Dim numInputs As Integer = Me.Inputs.Count
        ' Keeps only groups that have at least one range which is not Nothing and has cells; every
        ' other group is dropped.
        Me.Inputs = Me.Inputs.Where(Function(g) g.Ranges.Where(Function(r) r IsNot Nothing AndAlso r.Cells.Count > 0).Count > 0).ToList
        If Me.Inputs.Count < numInputs Then p_InvalidInputsWereRemoved = True

        For Each currentGroup As InputGroup In Me.Inputs
            Dim detectedInputs As New List(Of AnalysisInput)
            ' Duplicate cells are removed across the group's ranges, so a cell covered by two
            ' overlapping ranges is scanned once and gives its inputs once.
            For Each singleRange As Range In XLRange.RemoveDuplicatedCells(Me.m_Context, currentGroup.Ranges, -1, False)
                For Each cell As Range In singleRange
                    ' Cells holding array formulas are skipped, so they never produce inputs.
                    If CBool(cell.HasArray) Then Continue For

                    ' Counts the distribution functions found in this one cell's formula, in the
                    ' order the parser returns them.
                    Dim pos As Integer = 0
                    Dim cellFormulaLocal As String = XLRange.GetFormulaXLocal(Me.m_Context, cell, False)
                    ' Using disposes the parsed formula after each cell. The True flag goes with
                    ' the local formula text read just above.
                    Using parsedFormula As New ParsedExcelFormula(Me.m_Context.NativeContext, True, cellFormulaLocal)

                        For Each parsedFunction As ParsedExcelFormula.RiskDistributionFunction In parsedFormula.RiskDistributionFunctions
                            ' The token's start and length select exactly the distribution call's
                            ' text from the local formula; that text is stored as FormulaLocal.
                            Dim textFormRange As New TextSegment(parsedFunction.Token.Position.Start,
                                                              parsedFunction.Token.Length)

                            Dim distributionFormula As String = textFormRange.TextSubstring(cellFormulaLocal)

                            ' The temporary input exists only to get a default name, and it
                            ' receives pos before the increment. For the second function in a cell
                            ' it gets 1, while the stored AnalysisInput gets DistributionPosition
                            ' 2, so saved positions start at 1.
                            Dim tempInput As New UnscannedModelInput(Me.m_Context, cell, textFormRange, distributionFormula, pos, False)
                            pos += 1

                            ' New inputs start disabled. The join below restores Enabled for
                            ' inputs that existed before.
                            detectedInputs.Add(New AnalysisInput(Me.m_Context) With {.Cell = cell, .DistributionPosition = pos, .Enabled = False, .ResolvedDefaultName = tempInput.Name(True),
                            .FormulaLocal = distributionFormula})

                        Next
                    End Using
                Next
            Next

            ' This is a left outer join of the old inputs to the newly found ones. The key is the
            ' external A1 address, which includes the workbook and sheet, together with
            ' DistributionPosition. Each old input yields its matches, or one pair with newInput
            ' Nothing. New inputs with no old partner keep their defaults.
            For Each inputPair In From oldInput As AnalysisInput In currentGroup.SingleInputs _
                                  Group Join newInput As AnalysisInput In detectedInputs _
                                  On oldInput?.Cell?.Address(, , XlReferenceStyle.xlA1, True) Equals newInput.Cell.Address(, , XlReferenceStyle.xlA1, True) And oldInput?.DistributionPosition Equals newInput.DistributionPosition _
                                  Into newInputsList = Group _
                                  From newInput In newInputsList.DefaultIfEmpty _
                                  Select oldInput, newInput

                ' An old input with no match has disappeared from the cells. Only losing an
                ' enabled one is reported; disabled ones vanish silently.
                If inputPair.newInput Is Nothing Then
                    If inputPair.oldInput.Enabled Then
                        p_InvalidInputsWereRemoved = True
                    End If
                    Continue For
                End If
                ' Copies Enabled and both substitution-function fields. Cell, position, formula
                ' text and name stay as just scanned.
                inputPair.newInput.UpdateFieldsFrom(inputPair.oldInput)

            Next

            ' The freshly scanned list replaces the old one. Its order follows the cells and
            ' functions as found, not the old list's order.
            currentGroup.SingleInputs = detectedInputs
        Next
    End Sub
#End Region

#Region "Restoring from Saved"
    ''' <summary>
    ''' Sums InputGroup.NumInputsEnabled over all groups. Validate compares this total with
    ''' MAX_INPUTS_ENABLED.
    ''' </summary>
    Public Function NumInputsEnabled() As Integer
        Return Me.Inputs.Sum(Function(g) g.NumInputsEnabled())
    End Function
#End Region

#Region "Restoring from Saved V8"
    ''' <summary>
    ''' Restores a setup from the workbook's saved sheets. p_LoadedFromWorkbook becomes True only
    ''' when a format was actually read; otherwise the object keeps the defaults.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_Workbook As Workbook,
                   Optional ByRef p_LoadedFromWorkbook As Boolean = False)

        MyBase.New
        ' Both arguments are checked before anything else runs, so no partly built object is ever
        ' used.
        If p_Context Is Nothing Then Throw New ArgumentException("p_Context should not be null.")

        If p_Workbook Is Nothing Then Throw New ArgumentException("p_Workbook should not be null.")

        p_LoadedFromWorkbook = False

        Me.m_Context = p_Context
        InitializeStringServer()
        ' Defaults are set before loading, so any field the saved data lacks or cannot parse keeps
        ' its default value.
        InitializeWithDefaults()

        Dim savedWorksheetV0 As Worksheet = p_Workbook.Worksheet(PERSISTENCE_WORKSHEETNAME_V0)

        If savedWorksheetV0 IsNot Nothing Then
            ' TryCast turns a number or an empty cell into Nothing, which fails the comparison
            ' below, so only that exact text in A1 selects the V0 loader.
            Dim firstCellFormula As String = TryCast(savedWorksheetV0.Cell(1, 1)?.Value2, String)

            If firstCellFormula = "selectionIndex" Then
                'it is the right worksheet
                LoadSettingsV0(p_Workbook, savedWorksheetV0)
                p_LoadedFromWorkbook = True
                ' Once V0 has loaded, the V8 sheet is not examined, even if it exists.
                Exit Sub
            End If
        End If

        Dim savedWorksheetV8 As Worksheet = p_Workbook.Worksheet(PERSISTENCE_WORKSHEETNAME_V8)

        If savedWorksheetV8 IsNot Nothing Then
            ' Maps each label in row 1 to its column number. The main values are then read from
            ' row 2 in the same columns.
            Dim currIndices As Dictionary(Of String, Integer) = GetLabelIndices(savedWorksheetV8.Range("1:1"))

            Try
                Dim dataRowMain As Range = CType(savedWorksheetV8.Rows(2), Range)

                If currIndices.ContainsKey(PERSISTENCE_HEADER_MAIN_RECOMMENDEDVERSION) Then
                    Dim recVerStr As String = dataRowMain.Cell(currIndices(PERSISTENCE_HEADER_MAIN_RECOMMENDEDVERSION)).Value.ToString
                End If
                ' When the RequiredVersion column is missing, 0.0.0 is used as the required
                ' version.
                Dim reqVerStr As String = If(currIndices.ContainsKey(PERSISTENCE_HEADER_MAIN_REQUIREDVERSION), dataRowMain.Cell(currIndices(PERSISTENCE_HEADER_MAIN_REQUIREDVERSION)).Value.ToString, PERSISTENCE_VERSION_000)
                Dim reqVer As New ProductVersion(reqVerStr, 0)

                ' A file that requires a newer version than the one running is not read at all;
                ' the defaults stay and the flag stays False.
                If reqVer > Me.m_Context.Version Then Exit Sub

                LoadSettingsFromWorksheetV8(dataRowMain, currIndices)
                ' Set only if the reader returns without throwing. Any exception in this block is
                ' swallowed, so fields already assigned before a failure stay assigned, but the
                ' flag remains False.
                p_LoadedFromWorkbook = True
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns a map from label to 1-based column, read from the first row of the range. Blank
    ''' cells are skipped and a repeated label keeps its rightmost column. A whole-row reference
    ''' such as "1:1" is wider than p_MaxNumCols, so it is trimmed to that many columns first; a
    ''' narrower range lowers the limit to its own width.
    ''' </summary>
    Private Function GetLabelIndices(ByVal p_HeaderRow As Range, Optional ByVal p_MaxNumCols As Integer = 100) As Dictionary(Of String, Integer)
        If p_HeaderRow.Columns.Count > p_MaxNumCols Then
            p_HeaderRow = XLRange.Resize(p_HeaderRow, Integer.MinValue, p_MaxNumCols)
        Else
            p_MaxNumCols = p_HeaderRow.Columns.Count
        End If

        Dim currIdx As New Dictionary(Of String, Integer)
        ' Value2 of a multi-cell range is a 1-based two-dimensional array, so row 1 and column i
        ' address the i-th header cell.
        Dim rng = DirectCast(p_HeaderRow.Value2, Object(,))
        For i As Integer = 1 To p_MaxNumCols
            ' An empty cell gives Nothing, which CStr turns into an empty string; the whitespace
            ' test below then skips it.
            Dim label = CStr(rng(1, i))
            If Not String.IsNullOrWhiteSpace(label) Then currIdx(label) = i
        Next

        Return currIdx
    End Function

    ''' <summary>
    ''' Reads the V8 layout that SaveSettingsToWorksheetV8 writes: main values in row 2, group
    ''' headers in row 4, one row per group, one blank row, input headers, then one row per input.
    ''' With two groups, the group rows are 5 and 6, the input headers are in row 8 and the inputs
    ''' start in row 9.
    ''' </summary>
    Private Sub LoadSettingsFromWorksheetV8(ByVal p_DataRowMain As Range, ByVal p_IndicesMain As Dictionary(Of String, Integer))
        Dim index As Integer

        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_CELLTOMONITOR, index) Then
            ' A property passed ByRef is copied back after the call, so when parsing fails the
            ' property keeps its current value.
            TryGetRangeFromCell(p_DataRowMain.Cell(index), Me.CellToMonitor)
        End If

        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_STRESSSIMULTANEOUSLY, index) Then
            TryGetBoolFromCell(p_DataRowMain.Cell(index), Me.StressMultipleInputsSimultaneously)
        End If

        Dim intValue As Integer

        ' The integer is cast to the flag type as stored, without masking unknown bits.
        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_INCLUDEDREPORTS, index) AndAlso
            TryGetIntFromCell(p_DataRowMain.Cell(index), intValue) Then

            Me.IncludedReports = CType(intValue, ReportType)
        End If

        ' The value is applied only when it is one of the two accepted destinations; otherwise the
        ' default NewWorkbook stays.
        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_REPORTDESTINATION, index) AndAlso
            TryGetIntFromCell(p_DataRowMain.Cell(index), intValue) AndAlso
            ValidReportDestination(CType(intValue, ReportExcelWorkbookType)) Then

            Me.ReportDestination = CType(intValue, ReportExcelWorkbookType)
        End If

        ' Missing or unreadable counts stay 0, and then no group or input rows are read.
        Dim numInputGroups As Integer = 0
        Dim numIndividualInputs As Integer = 0

        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_NUMGROUPS, index) Then
            TryGetIntFromCell(p_DataRowMain.Cell(index), numInputGroups)
        End If
        If p_IndicesMain.TryGetValue(PERSISTENCE_HEADER_MAIN_NUMINPUTS, index) Then
            TryGetIntFromCell(p_DataRowMain.Cell(index), numIndividualInputs)
        End If

        Dim dataRow As Range = p_DataRowMain.Offset(2, 0)

        ' Cleared so that the loaded groups are the only ones present, and their list positions
        ' match the group indices saved in the input rows.
        Me.Inputs = New List(Of InputGroup)

        ' The group header row is two rows below the main values, which is row 4.
        Dim inputGroupIndices As Dictionary(Of String, Integer) = GetLabelIndices(dataRow, 100)

        If (numInputGroups > 0) Then
            ' At most 100 group rows are read, whatever count was saved.
            For i As Integer = 0 To Math.Min(numInputGroups, 100) - 1
                dataRow = dataRow.Offset(1, 0)

                Dim group As New InputGroup(Me.m_Context)

                ' The group is added before its fields are read, so its list index always equals
                ' its row order. Input rows depend on that when they look up their GroupIndex.
                Me.Inputs.Add(group)

                ' Range addresses sit in consecutive columns starting at the Ranges header. With
                ' that header in column 7 and a count of 3, columns 7, 8 and 9 are read.
                If inputGroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_RANGESCOUNT, index) AndAlso
                    TryGetIntFromCell(dataRow.Cell(index), intValue) Then

                    If inputGroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_RANGES, index) Then
                        ' Clamped to 20, so a larger saved count reads only the first 20 columns.
                        If intValue > MAX_CELLS_IN_INPUT_GROUP Then intValue = MAX_CELLS_IN_INPUT_GROUP

                        If intValue > 0 Then
                            ' When the count is zero or negative, Ranges is left as the
                            ' constructor set it, and InputGroup's defaults do not assign Ranges.
                            ReDim group.Ranges(intValue - 1)

                            For k As Integer = 0 To intValue - 1
                                TryGetRangeFromCell(dataRow.Cell(index + k), group.Ranges(k))
                            Next
                            ' Entries that failed to parse are still Nothing here and are removed,
                            ' so Ranges may end up shorter than the saved count.
                            group.Ranges = group.Ranges.Where(Function(r) r IsNot Nothing).ToArray
                        End If
                    End If
                End If

                If inputGroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_VARIATIONMETHOD, index) AndAlso
                    TryGetIntFromCell(dataRow.Cell(index), intValue) Then

                    ' The integer is converted implicitly. A value matching neither case leaves
                    ' VariationMethod and the percentiles at their defaults.
                    Dim variationMethod As VariationMethodEnum = intValue

                    Select Case variationMethod
                        Case VariationMethodEnum.PercentileRange
                            group.VariationMethod = variationMethod

                            If inputGroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_LOWERPERCENTILE, index) Then
                                TryGetDoubleFromCell(dataRow.Cell(index), group.LowerPercentile)
                            End If

                            If inputGroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_UPPERPERCENTILE, index) Then
                                TryGetDoubleFromCell(dataRow.Cell(index), group.UpperPercentile)
                            End If


                        Case VariationMethodEnum.SubstituteFunction
                            group.VariationMethod = variationMethod

                            If inputGroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_USEINDIVIDUALSUBSTITUTIONFUNCTIONS, index) Then
                                TryGetBoolFromCell(dataRow.Cell(index), group.UseIndividualSubstitutionFunctions)
                            End If

                            ' The group-level function is read only when individual functions are
                            ' off, matching the condition under which the writer stores it.
                            If Not group.UseIndividualSubstitutionFunctions Then
                                ' < Not defined for individual distribution formulas

                                If inputGroupIndices.TryGetValue(PERSISTENCE_HEADER_GROUP_SUBSTITUTIONFUNCTION, index) Then
                                    ' The writer prefixed the text with an apostrophe; Excel
                                    ' treats that prefix as a text marker that is not part of
                                    ' Value2, so the formula comes back without it.
                                    group.SubstitutionFunction = dataRow.Cell(index).Value2
                                End If

                            End If
                    End Select
                End If

            Next

        End If

        If (numIndividualInputs > 0) Then
            dataRow = dataRow.Offset(2, 0)

            Dim inputIndices As Dictionary(Of String, Integer)
            Try
                ' The input header row is computed from the main row as 4 + numInputGroups rows
                ' down, which matches the writer's layout of headers, group rows and one blank
                ' row.
                dataRow = p_DataRowMain.Offset(4 + numInputGroups, 0)
            Catch ex As Exception
                'exception if overlapped the wb limit

            End Try
            inputIndices = GetLabelIndices(dataRow, 100)

            ' At most 200 input rows are read.
            For i As Integer = 0 To Math.Min(numIndividualInputs, 200) - 1
                dataRow = dataRow.Offset(1, 0)

                Dim input As New AnalysisInput(Me.m_Context)
                Dim group As InputGroup = Nothing
                ' Rows whose GroupIndex is missing, unreadable or outside 0 to Inputs.Count − 1
                ' are skipped and create no input. With three groups, only 0, 1 and 2 are
                ' accepted.
                If inputIndices.TryGetValue(PERSISTENCE_HEADER_INPUT_GROUPINDEX, index) AndAlso
                   TryGetIntFromCell(dataRow.Cell(index), intValue) AndAlso
                   intValue >= 0 AndAlso intValue < Me.Inputs.Count Then

                    group = Me.Inputs(intValue)
                    group.SingleInputs.Add(input)

                    If inputIndices.TryGetValue(PERSISTENCE_HEADER_INPUT_CELL, index) Then
                        TryGetRangeFromCell(dataRow.Cell(index), input.Cell)
                    End If

                    ' Positions start at 1, so 1 is the fallback when the column is missing.
                    input.DistributionPosition = 1
                    If inputIndices.TryGetValue(PERSISTENCE_HEADER_INPUT_DISTRIBUTIONPOSITION, index) Then
                        TryGetIntFromCell(dataRow.Cell(index), input.DistributionPosition)
                    End If

                    If inputIndices.TryGetValue(PERSISTENCE_HEADER_INPUT_ENABLED, index) Then
                        TryGetBoolFromCell(dataRow.Cell(index), input.Enabled)
                    End If

                    ' The per-input function is read only if the input's group uses individual
                    ' functions. This relies on the group rows having been read before the input
                    ' rows.
                    If group.UseIndividualSubstitutionFunctions AndAlso
                       inputIndices.TryGetValue(PERSISTENCE_HEADER_INPUT_SUBSTITUTIONFUNCTIONINDIVIDUAL, index) Then
                        input.SubstitutionFunctionIndividual = dataRow.Cell(index).Value2

                    End If
                End If
            Next

        End If
    End Sub
#End Region
#Region "Restoring from Saved V0"
    ''' <summary>
    ''' Names and the sheet are read independently. The names carry report and mode flags, and the
    ''' sheet carries the monitor cell and the inputs.
    ''' </summary>
    Private Sub LoadSettingsV0(ByVal p_Workbook As Workbook, ByVal p_Worksheet As Worksheet)
        LoadSettingsFromDefinedNamesV0(p_Workbook)
        LoadSettingsFromWorksheetV0(p_Worksheet)
    End Sub
    ''' <summary>
    ''' Reads the fixed-column V0 layout that SaveSettingsToWorksheetV0 writes. E2 holds the monitor
    ''' cell, B3 the row count, row 4 the headers, and one input per row from row 5. Consecutive
    ''' rows form one group until a row meets the closing test below, and the first row of each run
    ''' sets the group's variation settings.
    ''' </summary>
    Private Sub LoadSettingsFromWorksheetV0(ByVal p_Worksheet As Worksheet)
        Dim rng As Range = Nothing
        If TryGetRangeFromCell(p_Worksheet.Range("E2"), rng) Then
            Me.CellToMonitor = rng
        End If

        Dim numGroups As Integer
        ' B3 holds the stressTotal written by the V0 writer, meaning the number of input rows, not
        ' the number of groups.
        If (TryGetIntFromCell(p_Worksheet.Range("B3"), numGroups) AndAlso (numGroups >= 1)) Then

            Dim dataRow As Range = CType(p_Worksheet.Rows(4), Range)

            Dim group As InputGroup = Nothing

            For i As Integer = 1 To numGroups

                dataRow = dataRow.Offset(1, 0)

                ' A new group starts on the first row of each run. Only that row's column 19 and
                ' percentile columns 12 and 13 decide the group's method and range.
                If group Is Nothing Then

                    group = New InputGroup(Me.m_Context)

                    Dim variationMethodStr As String = dataRow.Cell(19).Value2
                    ' Column 19 is labelled "newDistribution" by the writer. If it has any text,
                    ' the group uses a substitute function; if it is blank, the group uses a
                    ' percentile range.
                    group.VariationMethod = If(String.IsNullOrWhiteSpace(variationMethodStr), VariationMethodEnum.PercentileRange, VariationMethodEnum.SubstituteFunction)

                    If group.VariationMethod = VariationMethodEnum.PercentileRange Then
                        Dim dblValue As Double

                        If TryGetDoubleFromCell(dataRow.Cell(12), dblValue) Then
                            group.LowerPercentile = dblValue
                        End If

                        If TryGetDoubleFromCell(dataRow.Cell(13), dblValue) Then
                            group.UpperPercentile = dblValue
                        End If
                    End If
                End If

                Dim input As New AnalysisInput(Me.m_Context)
                group.SingleInputs.Add(input)

                ' rng is reused from earlier reads. When parsing fails, the input's Cell is simply
                ' not assigned.
                If TryGetRangeFromCell(dataRow.Cell(5), rng) Then
                    input.Cell = rng
                End If

                Dim boolValue As Boolean

                ' Column 2 is "checkSelected". When it cannot be read, the input defaults to
                ' enabled.
                If TryGetBoolFromCell(dataRow.Cell(2), boolValue) Then
                    input.Enabled = boolValue
                Else
                    input.Enabled = True
                End If

                Dim intValue As Integer
                ' Column 17 is "formulaIndex", used as the 1-based position of the distribution
                ' call in the cell.
                If TryGetIntFromCell(dataRow.Cell(17), intValue) Then
                    input.DistributionPosition = intValue
                Else
                    input.DistributionPosition = 1
                End If

                If group.VariationMethod = VariationMethodEnum.SubstituteFunction Then

                    Dim formula As String = dataRow.Cell(19).Value2

                    ' Only a function that parses as non-local formula text is kept; otherwise the
                    ' input keeps its empty default.
                    If ValidateFormulaBasicCorrectness(Me.m_Context, formula, False) Then
                        input.SubstitutionFunctionIndividual = formula
                    End If
                End If
                ' Column 15 is the run length and column 16 is the row's 0-based place in the run.
                ' The defaults 1 and 0 make a row with unreadable values close a group on its own.
                Dim first As Integer = 1
                Dim last As Integer = 0

                TryGetIntFromCell(dataRow.Cell(15), first)
                TryGetIntFromCell(dataRow.Cell(16), last)

                ' Closes the group when the place in the run is at least the run length minus 1.
                ' For a run of 3 with places 0, 1 and 2, the test is false on the first two rows
                ' and true on the third (2 ≥ 2).
                If (last >= first - 1) Then
                    'single group


                    Try
                        ' V0 rows hold only single cells, so Ranges is rebuilt from the input
                        ' cells: duplicates are removed, then cells are merged into areas per
                        ' sheet. If this throws, Ranges keeps its previous value.
                        group.Ranges = XLRange.RemoveDuplicatedCells(Me.m_Context, group.SingleInputs.Select(Function(inp) inp.Cell).ToArray, -1, False)
                        group.Ranges = MergeCellsIntoAreas(group.Ranges)
                    Catch ex As Exception
                    End Try

                    Dim inputSubstitutionFunction As String = group.SingleInputs.FirstOrDefault?.SubstitutionFunctionIndividual
                    ' Individual functions are used only when the inputs disagree. If every input
                    ' carries the same text, including all empty, that text becomes the single
                    ' group function.
                    group.UseIndividualSubstitutionFunctions = Not group.SingleInputs.All(Function(x) x?.SubstitutionFunctionIndividual = inputSubstitutionFunction)

                    If Not group.UseIndividualSubstitutionFunctions Then
                        group.SubstitutionFunction = inputSubstitutionFunction
                    End If
                    ' A group is added only when a row closes it. Rows of a run that is still open
                    ' after the last row are not kept.
                    Me.Inputs.Add(group)

                    ' Reset so that the next row starts a new group.
                    group = Nothing
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Counts a formula as correct if the parser accepts it without throwing. p_Local is passed
    ''' straight through as the parser's flag, the same flag UpdateListOfInputsInCells sets True for
    ''' local text. It is Shared so that InputGroup.Validate can call it.
    ''' </summary>
    Private Shared Function ValidateFormulaBasicCorrectness(ByVal p_Context As RiskContext, ByVal p_Formula As String, ByVal p_Local As Boolean) As Boolean
        Try
            Dim parsedFormula As New ParsedExcelFormula(p_Context.NativeContext, p_Local, p_Formula)
            parsedFormula.Dispose()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Excel can only form a union of ranges on the same sheet, so ranges are grouped by parent
    ''' worksheet first. Each sheet's ranges are unioned, and every area of that union becomes one
    ''' entry of the result.
    ''' </summary>
    Private Function MergeCellsIntoAreas(ByVal p_Ranges As Range()) As Range()
        Dim resRanges As New List(Of Range)

        Dim areasEnumerable = From inputRange In p_Ranges Group By RangeWorksheet = XLRange.ParentWorksheet(inputRange) Into Group

        For Each areas In areasEnumerable
            Dim rng As Range = Nothing
            For Each singleRng In areas.Group
                ' The accumulator starts as Nothing, so the first call receives Nothing together
                ' with the first range.
                rng = XLRange.Union(rng, singleRng)

            Next

            If rng IsNot Nothing Then
                For Each area As Range In rng.Areas
                    resRanges.Add(area)
                Next
            End If
        Next

        Return resRanges.ToArray
    End Function

    ''' <summary>
    ''' Each name that is present sets or clears exactly one setting. An absent or unreadable name
    ''' leaves the current value, which here is the default.
    ''' </summary>
    Private Sub LoadSettingsFromDefinedNamesV0(ByVal p_Workbook As Workbook)
        Dim val As Boolean
        If TryGetExcelNameBoolean(p_Workbook, "riskATSTsequentialStress", val) Then
            ' The stored flag is inverted, so True means inputs were stressed one at a time.
            Me.StressMultipleInputsSimultaneously = Not (val)
        End If

        If TryGetExcelNameBoolean(p_Workbook, "riskATSTsummaryReport", val) Then
            If val Then
                Me.IncludedReports = Me.IncludedReports Or ReportType.SummaryReport
            Else
                Me.IncludedReports = Me.IncludedReports And Not ReportType.SummaryReport
            End If
        End If

        If TryGetExcelNameBoolean(p_Workbook, "riskATSTboxGraph", val) Then
            If val Then
                Me.IncludedReports = Me.IncludedReports Or ReportType.BoxWhiskerPlot
            Else
                Me.IncludedReports = Me.IncludedReports And Not ReportType.BoxWhiskerPlot
            End If
        End If

        If TryGetExcelNameBoolean(p_Workbook, "riskATSThistogramGraph", val) Then
            If val Then
                Me.IncludedReports = Me.IncludedReports Or ReportType.HistogramsAndCDFs
            Else
                Me.IncludedReports = Me.IncludedReports And Not ReportType.HistogramsAndCDFs
            End If
        End If

        If TryGetExcelNameBoolean(p_Workbook, "riskATSTcomparisonGraph", val) Then
            If val Then
                Me.IncludedReports = Me.IncludedReports Or ReportType.ComparisonGraphs
            Else
                Me.IncludedReports = Me.IncludedReports And Not ReportType.ComparisonGraphs
            End If
        End If

        If TryGetExcelNameBoolean(p_Workbook, "riskATSTprintReport", val) Then
            If val Then
                Me.IncludedReports = Me.IncludedReports Or ReportType.QuickReport
            Else
                Me.IncludedReports = Me.IncludedReports And Not ReportType.QuickReport
            End If
        End If

        ' This one name fully decides the destination: True selects the active workbook, and False
        ' selects a new workbook.
        If TryGetExcelNameBoolean(p_Workbook, "riskATSTreportsInActiveBook", val) Then
            If val Then
                Me.ReportDestination = ReportExcelWorkbookType.ActiveWorkbook
            Else
                Me.ReportDestination = ReportExcelWorkbookType.NewWorkbook
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the name's R1C1 definition, for example "=TRUE", strips the leading "=" and converts
    ''' the rest to Boolean. A missing name or non-Boolean text throws inside the Try, returns False
    ''' and leaves p_Value unchanged.
    ''' </summary>
    Private Function TryGetExcelNameBoolean(ByVal p_Workbook As Workbook, ByVal p_Name As String, ByRef p_Value As Boolean) As Boolean
        Try
            Dim nameFormulaExt As String = TryCast(p_Workbook.Names.Item(p_Name).RefersToR1C1, String)
            p_Value = StringUtil.RemoveLeadingString(nameFormulaExt, "=")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The writers store references as formulas such as "=" followed by an address, so the formula
    ''' text is read rather than the cell's value. It is resolved against the cell's own sheet. On
    ''' failure, p_Value is left unchanged.
    ''' </summary>
    Private Function TryGetRangeFromCell(ByVal p_Cell As Range, ByRef p_Value As Range) As Boolean
        Try
            p_Value = XLRange.FromUSEnglishString(XLRange.GetFormulaX(Me.m_Context, p_Cell, False), XLRange.ParentWorksheet(p_Cell))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' CInt rounds halves to even, so 2.5 reads as 2. An empty cell gives Nothing, which CInt turns
    ''' into 0 with a True result. Text that is not numeric throws and returns False.
    ''' </summary>
    Private Function TryGetIntFromCell(ByVal p_Cell As Range, ByRef p_Value As Integer) As Boolean
        Try
            p_Value = CInt(p_Cell.Value2)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' As with the integer reader, a blank cell reads as 0 and counts as a success.
    ''' </summary>
    Private Function TryGetDoubleFromCell(ByVal p_Cell As Range, ByRef p_Value As Double) As Boolean
        Try
            p_Value = CDbl(p_Cell.Value2)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A blank cell converts to False and counts as a success, so a missing flag reads as False,
    ''' not as a failure.
    ''' </summary>
    Private Function TryGetBoolFromCell(ByVal p_Cell As Range, ByRef p_Value As Boolean) As Boolean
        Try
            p_Value = CBool(p_Cell.Value2)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region
#Region "Saving"
    ''' <summary>
    ''' Writes the V8 sheet, the hidden V0 names and the V0 sheet, in that order. Recalculation is
    ''' switched to manual for the duration and restored in Finally even if a write throws. V0
    ''' output is skipped quietly when it cannot be written, while V8 problems throw a localized
    ''' message.
    ''' </summary>
    Public Sub SaveSettings(ByVal p_Workbook As Workbook)
        If p_Workbook Is Nothing Then Throw New ArgumentNullException("Workbook")

        Dim oldCalculationStatus = p_Workbook.Application.Calculation

        If oldCalculationStatus <> XlCalculation.xlCalculationManual Then
            p_Workbook.Application.Calculation = XlCalculation.xlCalculationManual
        End If

        Try
            Dim persistenceWorksheetV0 As Worksheet = p_Workbook.Worksheet(PERSISTENCE_WORKSHEETNAME_V0)
            Dim persistenceWorksheetV8 As Worksheet = p_Workbook.Worksheet(PERSISTENCE_WORKSHEETNAME_V8)
            If persistenceWorksheetV0 Is Nothing Then
                If Not p_Workbook.ProtectStructure Then
                    ' Adds one sheet, renames it and hides it. This happens only when the workbook
                    ' structure is unprotected.
                    persistenceWorksheetV0 = p_Workbook.Worksheets.Add(,, 1)
                    persistenceWorksheetV0.Name = PERSISTENCE_WORKSHEETNAME_V0

                    persistenceWorksheetV0.Visible = XlSheetVisibility.xlSheetHidden
                End If
            ElseIf persistenceWorksheetV0.ProtectContents AndAlso Not persistenceWorksheetV0.ProtectionMode Then
                persistenceWorksheetV0 = Nothing
            End If

            If persistenceWorksheetV8 Is Nothing Then
                If p_Workbook.ProtectStructure Then
                    Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CouldntSaveSettingsProtectedWorkbook", Nothing, Nothing, Nothing))
                Else
                    persistenceWorksheetV8 = p_Workbook.Worksheets.Add(,, 1)
                    persistenceWorksheetV8.Name = PERSISTENCE_WORKSHEETNAME_V8

                    persistenceWorksheetV8.Visible = XlSheetVisibility.xlSheetHidden

                End If
            ElseIf persistenceWorksheetV8.ProtectContents AndAlso Not persistenceWorksheetV8.ProtectionMode Then
                ' For V8 the same protected case is reported to the user instead of being skipped.
                Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CouldntSaveSettingsProtectedWorksheet", Nothing, Nothing, Nothing))
            End If

            If persistenceWorksheetV8 IsNot Nothing Then
                SaveSettingsToWorksheetV8(persistenceWorksheetV8)
            End If

            SaveGeneralSettingsToDefinedNamesV0(p_Workbook)

            If persistenceWorksheetV0 IsNot Nothing Then
                SaveSettingsToWorksheetV0(persistenceWorksheetV0)
            End If
        Finally
            ' Calculation is restored only if this method changed it.
            If oldCalculationStatus <> XlCalculation.xlCalculationManual Then
                p_Workbook.Application.Calculation = oldCalculationStatus
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the V8 layout that LoadSettingsFromWorksheetV8 reads. Inputs are first flattened into
    ''' pairs of input and group index, so each input row can point back to its group. Rows 1 to 7 +
    ''' groups + inputs are cleared first; with two groups and three inputs that is rows 1 to 12,
    ''' and the inputs land in rows 9 to 11.
    ''' </summary>
    Private Sub SaveSettingsToWorksheetV8(ByVal p_PersistenceWorksheet As Worksheet)

        Dim cellInputs As New List(Of Tuple(Of AnalysisInput, Integer))

        For i As Integer = 0 To Me.Inputs.Count - 1
            For Each singleInput As AnalysisInput In Me.Inputs(i).SingleInputs
                cellInputs.Add(New Tuple(Of AnalysisInput, Integer)(singleInput, i))
            Next
        Next

        Dim dataRowMain As Range = CType(p_PersistenceWorksheet.Rows(1), Range)
        Dim mainRange As Range = XLRange.Resize(dataRowMain, 7 + Me.Inputs.Count + cellInputs.Count, Integer.MinValue)
        mainRange.Clear()

        dataRowMain.Cell(1).Value2 = PERSISTENCE_HEADER_MAIN_RECOMMENDEDVERSION
        dataRowMain.Cell(2).Value2 = PERSISTENCE_HEADER_MAIN_REQUIREDVERSION
        dataRowMain.Cell(3).Value2 = PERSISTENCE_HEADER_MAIN_CELLTOMONITOR
        dataRowMain.Cell(4).Value2 = PERSISTENCE_HEADER_MAIN_STRESSSIMULTANEOUSLY
        dataRowMain.Cell(5).Value2 = PERSISTENCE_HEADER_MAIN_INCLUDEDREPORTS
        dataRowMain.Cell(6).Value2 = PERSISTENCE_HEADER_MAIN_REPORTDESTINATION
        dataRowMain.Cell(7).Value2 = PERSISTENCE_HEADER_MAIN_NUMGROUPS
        dataRowMain.Cell(8).Value2 = PERSISTENCE_HEADER_MAIN_NUMINPUTS
        dataRowMain = dataRowMain.Offset(1, 0)

        ' The loader skips the sheet when RequiredVersion is newer than the running version, so
        ' this value sets the oldest version that will read this layout.
        dataRowMain.Cell(1).Value2 = PERSISTENCE_VERSION_830
        dataRowMain.Cell(2).Value2 = PERSISTENCE_VERSION_830

        If Me.CellToMonitor IsNot Nothing Then
            ' The reference is stored as a formula with the full external address, which
            ' TryGetRangeFromCell reads back from the formula text.
            XLRange.SetFormulaX(Me.m_Context, dataRowMain.Cell(3), "=" & Me.CellToMonitor.Address(, , XlReferenceStyle.xlA1, True))
        End If

        dataRowMain.Cell(4).Value2 = Me.StressMultipleInputsSimultaneously
        ' The combined flags are stored as one integer, for example 11 for the defaults.
        dataRowMain.Cell(5).Value2 = Me.IncludedReports
        dataRowMain.Cell(6).Value2 = CInt(Me.ReportDestination)
        dataRowMain.Cell(7).Value2 = Me.Inputs.Count
        dataRowMain.Cell(8).Value2 = cellInputs.Count

        Dim dataRow As Range = dataRowMain.Offset(2, 0)
        ' These column positions matter only for writing, because the reader matches labels.
        ' Ranges must stay last, since a group's addresses spread to the right over RangesCount
        ' columns.
        Dim variationMethodIndex As Integer = 1
        Dim lowerPercentileIndex As Integer = variationMethodIndex + 1
        Dim upperPercentileIndex As Integer = lowerPercentileIndex + 1
        Dim useIndividualSubstitutionFunctionsIndex As Integer = upperPercentileIndex + 1
        Dim substitutionFunctionIndex As Integer = useIndividualSubstitutionFunctionsIndex + 1
        Dim rangesCountIndex As Integer = substitutionFunctionIndex + 1
        Dim rangesIndex As Integer = rangesCountIndex + 1

        dataRow.Cell(variationMethodIndex).Value2 = PERSISTENCE_HEADER_GROUP_VARIATIONMETHOD
        dataRow.Cell(lowerPercentileIndex).Value2 = PERSISTENCE_HEADER_GROUP_LOWERPERCENTILE
        dataRow.Cell(upperPercentileIndex).Value2 = PERSISTENCE_HEADER_GROUP_UPPERPERCENTILE
        dataRow.Cell(useIndividualSubstitutionFunctionsIndex).Value2 = PERSISTENCE_HEADER_GROUP_USEINDIVIDUALSUBSTITUTIONFUNCTIONS
        dataRow.Cell(substitutionFunctionIndex).Value2 = PERSISTENCE_HEADER_GROUP_SUBSTITUTIONFUNCTION
        dataRow.Cell(rangesCountIndex).Value2 = PERSISTENCE_HEADER_GROUP_RANGESCOUNT
        dataRow.Cell(rangesIndex).Value2 = PERSISTENCE_HEADER_GROUP_RANGES

        dataRow = dataRow.Offset(1, 0)

        For i As Integer = 0 To Me.Inputs.Count - 1
            Dim group As InputGroup = Me.Inputs(i)

            dataRow.Cell(rangesCountIndex).Value2 = group.Ranges.Count
            For j As Integer = 0 To group.Ranges.Count - 1
                ' Each range is written as its own formula cell, one column per range, starting at
                ' the Ranges column.
                XLRange.SetFormulaX(Me.m_Context, dataRow.Cell(rangesIndex + j), "=" & group.Ranges(j).Address(, , XlReferenceStyle.xlA1, True))
            Next
            dataRow.Cell(variationMethodIndex).Value2 = CInt(group.VariationMethod)

            Select Case group.VariationMethod
                Case VariationMethodEnum.PercentileRange
                    dataRow.Cell(lowerPercentileIndex).Value2 = group.LowerPercentile
                    dataRow.Cell(upperPercentileIndex).Value2 = group.UpperPercentile
                Case VariationMethodEnum.SubstituteFunction
                    dataRow.Cell(useIndividualSubstitutionFunctionsIndex).Value2 = group.UseIndividualSubstitutionFunctions

                    If Not group.UseIndividualSubstitutionFunctions Then
                        ' The leading apostrophe makes Excel keep the text as text instead of
                        ' evaluating it as a formula. Excel drops that mark from Value2 when the
                        ' text is read back.
                        dataRow.Cell(substitutionFunctionIndex).Value2 = "'" & group.SubstitutionFunction
                    End If
            End Select

            dataRow = dataRow.Offset(1, 0)
        Next

        ' One blank row separates the group block from the input headers, which puts those headers
        ' 4 + group count rows below row 2, where the reader looks.
        dataRow = dataRow.Offset(1, 0)

        dataRow.Cell(1).Value2 = PERSISTENCE_HEADER_INPUT_GROUPINDEX
        dataRow.Cell(2).Value2 = PERSISTENCE_HEADER_INPUT_CELL
        dataRow.Cell(3).Value2 = PERSISTENCE_HEADER_INPUT_DISTRIBUTIONPOSITION
        dataRow.Cell(4).Value2 = PERSISTENCE_HEADER_INPUT_ENABLED
        dataRow.Cell(5).Value2 = PERSISTENCE_HEADER_INPUT_SUBSTITUTIONFUNCTIONINDIVIDUAL

        dataRow = dataRow.Offset(1, 0)

        For Each cellInput As Tuple(Of AnalysisInput, Integer) In cellInputs
            Dim singleInput As AnalysisInput = cellInput.Item1
            Dim groupIndex As Integer = cellInput.Item2

            ' The index is the group's position in Inputs, the value the reader checks against its
            ' own count of loaded groups.
            dataRow.Cell(1).Value2 = groupIndex
            XLRange.SetFormulaX(Me.m_Context, dataRow.Cell(2), "=" & singleInput.Cell.Address(, , XlReferenceStyle.xlA1, True))
            dataRow.Cell(3).Value2 = singleInput.DistributionPosition
            dataRow.Cell(4).Value2 = singleInput.Enabled
            If Me.Inputs(groupIndex).UseIndividualSubstitutionFunctions Then
                dataRow.Cell(5).Value2 = "'" & singleInput.SubstitutionFunctionIndividual
            End If
            dataRow = dataRow.Offset(1, 0)

        Next
    End Sub

    ''' <summary>
    ''' Each name is created hidden, with its value passed as the tenth argument, the R1C1
    ''' definition. TryGetExcelNameBoolean later reads that definition back as "=TRUE" or "=FALSE".
    ''' The output-statistic and baseline names are written with fixed values and are not read by
    ''' this class.
    ''' </summary>
    Private Sub SaveGeneralSettingsToDefinedNamesV0(ByVal p_Workbook As Workbook)

        p_Workbook.Names.Add("riskATSTsequentialStress", , False,
                             , , , , , , Not Me.StressMultipleInputsSimultaneously)
        p_Workbook.Names.Add("riskATSToutputStatistic", , False,
                             , , , , , , 4)
        p_Workbook.Names.Add("riskATSTbaselineRequested", , False,
                             , , , , , , True)
        p_Workbook.Names.Add("riskATSTsummaryReport", , False,
                             , , , , , , (Me.IncludedReports And ReportType.SummaryReport) <> 0)
        p_Workbook.Names.Add("riskATSTboxGraph", , False,
                             , , , , , , (Me.IncludedReports And ReportType.BoxWhiskerPlot) <> 0)
        p_Workbook.Names.Add("riskATSThistogramGraph", , False,
                             , , , , , , (Me.IncludedReports And ReportType.HistogramsAndCDFs) <> 0)
        p_Workbook.Names.Add("riskATSTcomparisonGraph", , False,
                             , , , , , , (Me.IncludedReports And ReportType.ComparisonGraphs) <> 0)
        p_Workbook.Names.Add("riskATSTprintReport", , False,
                             , , , , , , (Me.IncludedReports And ReportType.QuickReport) <> 0)
        p_Workbook.Names.Add("riskATSTreportsInActiveBook", , False,
                             , , , , , , Me.ReportDestination = ReportExcelWorkbookType.ActiveWorkbook)

    End Sub

    ''' <summary>
    ''' Writes the V0 layout. Each group is split into a run of enabled inputs followed by a run of
    ''' disabled ones, and each run carries its own place and length columns. Because the V0 reader
    ''' closes a group at the end of every run, a group with both kinds of input is read back as two
    ''' groups.
    ''' </summary>
    Private Sub SaveSettingsToWorksheetV0(ByVal p_PersistenceWorksheet As Worksheet)
        Dim cellInputs As New List(Of Tuple(Of InputGroup, List(Of AnalysisInput)))
        Dim stressTotal As Integer = 0

        For Each group As InputGroup In Me.Inputs
            Dim enabled As List(Of AnalysisInput) = group.SingleInputs.Where(Function(x) x.Enabled).ToList
            Dim disabled As List(Of AnalysisInput) = group.SingleInputs.Where(Function(x) Not x.Enabled).ToList

            ' A group with no scanned inputs gets placeholder inputs, one per distinct cell of its
            ' ranges (up to 20), all disabled and at position 1.
            If (enabled.Count + disabled.Count) = 0 Then
                'backward compatibility
                For Each singleRange As Range In XLRange.RemoveDuplicatedCells(Me.m_Context, group.Ranges, MAX_CELLS_IN_INPUT_GROUP, False)

                    For Each singleCell As Range In singleRange.Cells
                        disabled.Add(New AnalysisInput(Me.m_Context) With {.Cell = singleCell, .DistributionPosition = 1})
                    Next

                Next
            End If
            If enabled.Count > 0 Then
                cellInputs.Add(New Tuple(Of InputGroup, List(Of AnalysisInput))(group, enabled))
            End If
            If disabled.Count > 0 Then
                cellInputs.Add(New Tuple(Of InputGroup, List(Of AnalysisInput))(group, disabled))
            End If

            stressTotal += enabled.Count + disabled.Count
        Next

        ' With nothing to write, the sheet is left as it was, not cleared.
        If stressTotal = 0 Then Exit Sub

        Dim dataRow As Range = p_PersistenceWorksheet.Rows(1)
        ' Clears rows 1 to 5 + stressTotal, which covers the four header rows and every input row.
        Dim inRangeRow As Range = XLRange.Resize(dataRow, 5 + stressTotal, Integer.MinValue)
        inRangeRow.Clear()
        dataRow.Cell(5).Value2 = "cellAddress"
        dataRow.Cell(7).Value2 = "originalName"
        dataRow.Cell(18).Value2 = "ioIndex"

        dataRow = dataRow.Offset(1, 0)
        If Me.CellToMonitor IsNot Nothing Then
            ' E2 is where LoadSettingsFromWorksheetV0 reads the monitor cell back.
            XLRange.SetFormulaX(Me.m_Context, dataRow.Cell(5), "=" & Me.CellToMonitor.Address(, , XlReferenceStyle.xlA1, True))
        End If
        dataRow.Cell(18).Value2 = 0

        dataRow = dataRow.Offset(1, 0)
        dataRow.Cell(1).Value2 = "stressTotal: "
        ' B3 holds the row count that the V0 reader uses as its loop limit.
        dataRow.Cell(2).Value2 = stressTotal
        dataRow.Cell(3).Value2 = False

        dataRow = dataRow.Offset(1, 0)
        ' Header row 4. The V0 reader relies on the positions of columns 2, 5, 12, 13, 15, 16, 17
        ' and 19, not on these labels.
        dataRow.Cell(1).Value2 = "selectionIndex"
        dataRow.Cell(17).Value2 = "formulaIndex"
        dataRow.Cell(5).Value2 = "cellAddress"
        dataRow.Cell(6).Value2 = "rangeAddress"
        dataRow.Cell(3).Value2 = "bookName"
        dataRow.Cell(4).Value2 = "sheetName"
        dataRow.Cell(7).Value2 = "originalName"
        dataRow.Cell(8).Value2 = "originalDistribution"
        dataRow.Cell(9).Value2 = "originalFormula"
        dataRow.Cell(10).Value2 = "originalStressName"
        dataRow.Cell(18).Value2 = "ioIndex"
        dataRow.Cell(2).Value2 = "checkSelected"
        dataRow.Cell(12).Value2 = "minPercent"
        dataRow.Cell(13).Value2 = "maxPercent"
        dataRow.Cell(19).Value2 = "newDistribution"
        dataRow.Cell(14).Value2 = "isInput"
        dataRow.Cell(11).Value2 = "analysisString"
        dataRow.Cell(16).Value2 = "groupIndex"
        dataRow.Cell(15).Value2 = "groupCount"

        Dim totalCounter As Integer = 0

        For Each cellInput As Tuple(Of InputGroup, List(Of AnalysisInput)) In cellInputs

            Dim group As InputGroup = cellInput.Item1
            Dim cellInputList As List(Of AnalysisInput) = cellInput.Item2
            ' All of the group's ranges are joined with the Excel list separator and qualified
            ' relative to the persistence sheet; every row of the run repeats this text.
            Dim rangesAsAdrDisplayString As String = String.Join(Me.m_Context.ExcelLocalization.ListSeparator,
                                                                    group.Ranges.Select(Function(r As Range)
                                                                                            Return XLRange.DequalifiedAddress(r, p_PersistenceWorksheet, True, False, False)
                                                                                        End Function))
            ' Restarts at 0 for each run, giving the 0-based place in column 16 that closes the
            ' group when it reaches the run length minus 1.
            Dim counter As Integer = 0
            For Each singleInput As AnalysisInput In cellInputList
                totalCounter += 1
                dataRow = dataRow.Offset(1, 0)

                dataRow.Cell(1).Value2 = totalCounter
                dataRow.Cell(17).Value2 = singleInput.DistributionPosition
                XLRange.SetFormulaX(Me.m_Context, dataRow.Cell(5), "=" & singleInput.Cell.Address(, , XlReferenceStyle.xlA1, True))

                dataRow.Cell(6).Value2 = "'" & rangesAsAdrDisplayString
                dataRow.Cell(7).Value2 = singleInput.ResolvedDefaultName
                dataRow.Cell(9).Value2 = "'" & CStr(singleInput.Cell.Formula)
                dataRow.Cell(18).Value2 = 0

                dataRow.Cell(2).Value2 = singleInput.Enabled

                If group.VariationMethod = VariationMethodEnum.PercentileRange Then
                    dataRow.Cell(12).Value2 = group.LowerPercentile
                    dataRow.Cell(13).Value2 = group.UpperPercentile
                Else
                    ' Substitute-function groups store zeros in the percentile columns.
                    dataRow.Cell(12).Value2 = 0
                    dataRow.Cell(13).Value2 = 0
                End If

                If group.VariationMethod = VariationMethodEnum.SubstituteFunction Then
                    If group.UseIndividualSubstitutionFunctions Then
                        dataRow.Cell(19).Value2 = "'" & singleInput.SubstitutionFunctionIndividual

                    Else
                        dataRow.Cell(19).Value2 = "'" & group.SubstitutionFunction
                    End If
                End If

                dataRow.Cell(14).Value2 = True
                ' Stores the group's readable description of this input's variation, as produced
                ' by VariationSummary.
                dataRow.Cell(11).Value2 = group.VariationSummary(singleInput)
                dataRow.Cell(16).Value2 = counter
                ' The run length goes in column 15. Together with the counter in column 16 it
                ' marks where the V0 reader ends each group.
                dataRow.Cell(15).Value2 = cellInputList.Count

                counter += 1
            Next

        Next
    End Sub
#End Region
    ''' <summary>
    ''' Removes both persistence sheets and every related name. This includes names this class never
    ''' writes: "riskATSTreportsSelected" and "riskStress1TF" through "riskStress99TF".
    ''' </summary>
    Public Shared Sub ClearWorkbookInformation(ByVal p_Workbook As Workbook)
        'Clear worksheet
        p_Workbook.DeleteWorksheetIfExists(PERSISTENCE_WORKSHEETNAME_V8)
        p_Workbook.DeleteWorksheetIfExists(PERSISTENCE_WORKSHEETNAME_V0)

        Dim definedNames() As String = {"riskATSTsequentialStress", "riskATSToutputStatistic", "riskATSTbaselineRequested", "riskATSTsummaryReport", "riskATSTboxGraph", "riskATSThistogramGraph", "riskATSTcomparisonGraph", "riskATSTreportsSelected", "riskATSTreportsInActiveBook", "riskATSTprintReport"}
        For Each definedName As String In definedNames
            p_Workbook.DefinedNameDeleteIfExists(definedName)
        Next

        For j As Integer = 1 To 99
            Dim nameF As String = "riskStress" & j & "TF"
            p_Workbook.DefinedNameDeleteIfExists(nameF)
        Next
    End Sub

    Partial Public Class AnalysisInput
        ''' <summary>
        ''' Needed for formula translation in the substitution-function getters.
        ''' </summary>
        Private m_Context As RiskContext
#Region "Properties"
        Public Property Cell As Range
        Public Property DistributionPosition As Integer
        Public Property Enabled As Boolean

        ''' <summary>
        ''' The substitution function is kept in two forms, US syntax and local syntax. Nothing on
        ''' one side means that side is stale and will be translated from the other on first read.
        ''' Both start as empty strings, so nothing needs translating at first.
        ''' </summary>
        Private m_SubstitutionFunctionIndividual As String = ""
        Private m_SubstitutionFunctionIndividualLocal As String = ""

        ''' <summary>
        ''' Setting a new value clears the local form so it is retranslated later. VB string
        ''' equality treats Nothing as equal to "", so the Is Nothing test is what lets an empty
        ''' value replace a stale field.
        ''' </summary>
        Public Property SubstitutionFunctionIndividual As String
            Set(value As String)
                If value Is Nothing Then value = ""

                If Not value = Me.m_SubstitutionFunctionIndividual OrElse Me.m_SubstitutionFunctionIndividual Is Nothing Then
                    Me.m_SubstitutionFunctionIndividual = value
                    Me.m_SubstitutionFunctionIndividualLocal = Nothing
                End If
            End Set
            Get
                If Me.m_SubstitutionFunctionIndividual Is Nothing Then
                    ' Translated once from the local form and cached until either setter changes a
                    ' value.
                    Me.m_SubstitutionFunctionIndividual = m_Context.ExcelLocalization.TranslateFormula(Me.m_SubstitutionFunctionIndividualLocal, TranslateFormulaMode.LocalToUS)
                End If
                Return Me.m_SubstitutionFunctionIndividual

            End Get
        End Property

        ''' <summary>
        ''' Mirrors SubstitutionFunctionIndividual with the roles of the two forms swapped.
        ''' </summary>
        Public Property SubstitutionFunctionIndividualLocal As String
            Set(value As String)
                If value Is Nothing Then value = ""

                If Not value = Me.m_SubstitutionFunctionIndividualLocal OrElse Me.m_SubstitutionFunctionIndividualLocal Is Nothing Then
                    Me.m_SubstitutionFunctionIndividualLocal = value
                    Me.m_SubstitutionFunctionIndividual = Nothing
                End If
            End Set
            Get
                If Me.m_SubstitutionFunctionIndividualLocal Is Nothing Then
                    Me.m_SubstitutionFunctionIndividualLocal = m_Context.ExcelLocalization.TranslateFormula(Me.m_SubstitutionFunctionIndividual, TranslateFormulaMode.USToLocal)
                End If
                Return Me.m_SubstitutionFunctionIndividualLocal
            End Get
        End Property

        ''' <summary>
        ''' The distribution call's own text, cut from the cell's local formula during scanning.
        ''' </summary>
        Public Property FormulaLocal As String
        ''' <summary>
        ''' Written to the V0 "originalName" column.
        ''' </summary>
        Public Property ResolvedDefaultName As String
#End Region

#Region "Initialization"
        Public Sub New(ByVal p_Context As RiskContext)
            Me.m_Context = p_Context
        End Sub

        ''' <summary>
        ''' Copies the substitution function through the local-form getter, which may translate it
        ''' first, so the copy starts with only its local form filled in.
        ''' </summary>
        Public Sub New(ByVal p_Original As AnalysisInput)
            With p_Original
                Me.m_Context = .m_Context

                Me.Cell = .Cell
                Me.DistributionPosition = .DistributionPosition
                Me.Enabled = .Enabled
                Me.SubstitutionFunctionIndividualLocal = .SubstitutionFunctionIndividualLocal
                Me.FormulaLocal = .FormulaLocal
                Me.ResolvedDefaultName = .ResolvedDefaultName
            End With
        End Sub
#End Region

#Region "Fields Update"
        ''' <summary>
        ''' Copies the raw fields, including their stale Nothing markers, so no translation happens.
        ''' Cell, position, FormulaLocal and the name stay as this object already had them.
        ''' </summary>
        Public Sub UpdateFieldsFrom(ByVal p_Source As AnalysisInput)
            With p_Source
                Me.Enabled = .Enabled
                Me.m_SubstitutionFunctionIndividual = .m_SubstitutionFunctionIndividual
                Me.m_SubstitutionFunctionIndividualLocal = .m_SubstitutionFunctionIndividualLocal
            End With
        End Sub
#End Region

#Region "Validate"

        Public Sub Validate()
            If Me.Cell Is Nothing Then
                Throw New Exception("Cell reference for an input not specified.")
            End If
        End Sub

        ''' <summary>
        ''' Prefers a visible defined name for the cell. Otherwise it formats a localized default
        ''' name with the relative address, for example "B3" rather than "$B$3".
        ''' </summary>
        Public Shared Function GetCellName(ByVal p_Context As RiskContext, ByVal p_Cell As Range) As String
            Dim name As String = XLRange.GetExcelDefinedNameIfVisible(p_Cell, True)
            If String.IsNullOrWhiteSpace(name) Then
                name = p_Context.ResourceString(LocalizedStringCategory.RiskMain, "StressAnalysis_Input_DefaultName", p_Cell.Address(False, False, XlReferenceStyle.xlA1), Nothing, Nothing, Nothing)
            End If

            Return name
        End Function

#End Region
    End Class

    ''' <summary>
    ''' Saved in V8 as its integer value, 0 for PercentileRange and 1 for SubstituteFunction.
    ''' </summary>
    Public Enum VariationMethodEnum
        PercentileRange
        SubstituteFunction
    End Enum

    Partial Public Class InputGroup
        ''' <summary>
        ''' Used for localized strings, formula translation and formula validation.
        ''' </summary>
        Private m_Context As RiskContext
#Region "Private Properties"
        Private m_StringServer As StringServer

#End Region

#Region "Properties"
        ''' <summary>
        ''' Not set by the defaults; the loaders or the caller must assign it, and Validate throws
        ''' while it is Nothing.
        ''' </summary>
        Public Property Ranges As Range()
        Public Property SingleInputs As List(Of AnalysisInput)

        Public Property VariationMethod As VariationMethodEnum

        Public Property LowerPercentile As Double
        Public Property UpperPercentile As Double

        ''' <summary>
        ''' Uses the same two-form caching as the substitution function on AnalysisInput.
        ''' </summary>
        Private m_SubstitutionFunction As String = ""
        Private m_SubstitutionFunctionLocal As String = ""
        ''' <summary>
        ''' Changing the US form clears the local form. The Is Nothing test lets an empty value
        ''' replace a stale field, since "" = Nothing is True in VB.
        ''' </summary>
        Public Property SubstitutionFunction As String
            Set(value As String)
                If value Is Nothing Then value = ""

                If Not value = Me.m_SubstitutionFunction OrElse Me.m_SubstitutionFunction Is Nothing Then
                    Me.m_SubstitutionFunction = value
                    Me.m_SubstitutionFunctionLocal = Nothing
                End If
            End Set
            Get
                If Me.m_SubstitutionFunction Is Nothing Then
                    Me.m_SubstitutionFunction = m_Context.ExcelLocalization.TranslateFormula(Me.m_SubstitutionFunctionLocal, TranslateFormulaMode.LocalToUS)
                End If
                Return Me.m_SubstitutionFunction
            End Get
        End Property
        ''' <summary>
        ''' Mirrors SubstitutionFunction with the roles of the two forms swapped.
        ''' </summary>
        Public Property SubstitutionFunctionLocal As String
            Set(value As String)
                If value Is Nothing Then value = ""

                If Not value = Me.m_SubstitutionFunctionLocal OrElse Me.m_SubstitutionFunctionLocal Is Nothing Then
                    Me.m_SubstitutionFunctionLocal = value
                    Me.m_SubstitutionFunction = Nothing
                End If
            End Set
            Get
                If Me.m_SubstitutionFunctionLocal Is Nothing Then
                    Me.m_SubstitutionFunctionLocal = m_Context.ExcelLocalization.TranslateFormula(Me.m_SubstitutionFunction, TranslateFormulaMode.USToLocal)
                End If
                Return Me.m_SubstitutionFunctionLocal
            End Get
        End Property
        Public Property UseIndividualSubstitutionFunctions As Boolean
#End Region

#Region "Initialization"
        ''' <summary>
        ''' The context must be assigned before InitializeStringServer, which reads it.
        ''' </summary>
        Public Sub New(ByVal p_Context As RiskContext)
            MyBase.New()
            Me.m_Context = p_Context
            InitializeStringServer()
            InitializeWithDefaults()
        End Sub

        Private Sub InitializeWithDefaults()
            Me.SingleInputs = New List(Of AnalysisInput)
            Me.VariationMethod = VariationMethodEnum.PercentileRange
            Me.LowerPercentile = 0.0
            ' New groups vary inputs between percentiles 0.0 and 0.05.
            Me.UpperPercentile = 0.05
            Me.UseIndividualSubstitutionFunctions = False
        End Sub
        Private Sub InitializeStringServer()
            Me.m_StringServer = m_Context.CreateStringServer(LocalizedStringCategory.RiskMain, "StressAnalysis_InputGroup")
        End Sub

        ''' <summary>
        ''' The copy gets its own array of ranges and its own AnalysisInput copies, so changing the
        ''' copy's lists does not affect the original. The substitution function is carried over
        ''' through its local form.
        ''' </summary>
        Public Sub New(ByVal p_Original As InputGroup)
            With p_Original
                Me.m_Context = .m_Context
                InitializeStringServer()

                Me.Ranges = .Ranges.ToArray

                Me.SingleInputs = .SingleInputs.Select(Function(x) New AnalysisInput(x)).ToList
                Me.VariationMethod = .VariationMethod
                Me.LowerPercentile = .LowerPercentile
                Me.UpperPercentile = .UpperPercentile
                Me.SubstitutionFunctionLocal = .SubstitutionFunctionLocal

                Me.UseIndividualSubstitutionFunctions = .UseIndividualSubstitutionFunctions
            End With
        End Sub
        Public Function NumInputsEnabled() As Integer
            Return Me.SingleInputs.Where(Function(x) x.Enabled).Count
        End Function

#End Region

#Region "Access Methods"
        ''' <summary>
        ''' Uses the shortened location text, so more than three ranges show only the first two.
        ''' </summary>
        Public Function Summary() As String
            Dim strRange As String = LocationDisplayString(True)

            Return m_StringServer.ResourceString("InputsInCell", strRange, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' When cut off is requested and there are more than three ranges, only the first two are
        ''' joined, followed by "...". With four ranges and "," as the separator the result is "r1,
        ''' r2, ..."; exactly three ranges are all shown.
        ''' </summary>
        Public Function LocationDisplayString(ByVal p_CutOffAfterCoupleOfRanges As Boolean) As String
            Dim sl As String = m_Context.ExcelLocalization.ListSeparator

            If p_CutOffAfterCoupleOfRanges AndAlso Me.Ranges.Length > 3 Then
                Return String.Join(sl & " ", Me.Ranges.Take(2).Select(New Func(Of Range, String)(AddressOf XLRange.ToDialogDisplayString))) & sl & " ..."
            Else
                Return String.Join(sl & " ", Me.Ranges.Select(New Func(Of Range, String)(AddressOf XLRange.ToDialogDisplayString)))
            End If
        End Function

        ''' <summary>
        ''' A percentile group gives a localized text built from both percentile labels. A
        ''' substitute-function group returns the local-syntax formula, either the input's own or
        ''' the group's, depending on the flag.
        ''' </summary>
        Public Function VariationSummary(ByVal p_SingleInput As AnalysisInput) As String
            Select Case Me.VariationMethod
                Case VariationMethodEnum.PercentileRange
                    Return m_StringServer.ResourceString("VariationSummary_PercentileRange", FormatUtil.FormatPercentileLabel(Me.LowerPercentile, False), FormatUtil.FormatPercentileLabel(Me.UpperPercentile, False), Nothing)
                Case VariationMethodEnum.SubstituteFunction
                    If Me.UseIndividualSubstitutionFunctions Then
                        Return p_SingleInput.SubstitutionFunctionIndividualLocal
                    Else
                        Return Me.SubstitutionFunctionLocal
                    End If
                Case Else
                    Return ""
            End Select
        End Function

#End Region
#Region "Validate"
        ''' <summary>
        ''' Checks run in this order and stop at the first failure: the inputs list, each input, the
        ''' variation settings, Ranges, the cell cap, then emptiness.
        ''' </summary>
        Public Sub Validate()
            If Me.SingleInputs Is Nothing Then
                Throw New Exception("Error in object StressAnalysis. SingleInputs Is Nothing")
            End If

            For Each input As AnalysisInput In Me.SingleInputs
                input.Validate()
            Next

            Select Case Me.VariationMethod
                Case VariationMethodEnum.PercentileRange
                    If Double.IsNaN(Me.LowerPercentile) OrElse Double.IsInfinity(Me.LowerPercentile) Then
                        Throw New Exception("Invalid value of lower percentile.")
                    End If
                    If Double.IsNaN(Me.UpperPercentile) OrElse Double.IsInfinity(Me.UpperPercentile) Then
                        Throw New Exception("Invalid value of upper percentile.")
                    End If
                    ' Lower and upper may be equal. NaN has already been excluded, so this plain
                    ' comparison is reliable.
                    If Not Me.LowerPercentile <= Me.UpperPercentile Then
                        Throw New Exception("Upper percentile should be greater than or equal to variation minimum.")
                    End If

                Case VariationMethodEnum.SubstituteFunction
                    If Me.UseIndividualSubstitutionFunctions Then
                        For Each input As AnalysisInput In Me.SingleInputs
                            If String.IsNullOrWhiteSpace(input.SubstitutionFunctionIndividual) Then
                                Throw New Exception("Empty substitution function.")
                            End If
                            ' Individual functions are validated in US syntax (p_Local False), the
                            ' same form they are stored in.
                            If Not StressAnalysisSetup.ValidateFormulaBasicCorrectness(Me.m_Context, input.SubstitutionFunctionIndividual, False) Then
                                Throw New Exception("Invalid substitution function.")
                            End If
                        Next
                    Else
                        If String.IsNullOrWhiteSpace(Me.SubstitutionFunction) Then
                            Throw New Exception("Empty substitution function.")
                        End If
                        If Not StressAnalysisSetup.ValidateFormulaBasicCorrectness(Me.m_Context, Me.SubstitutionFunction, False) Then
                            Throw New Exception("Invalid substitution function.")
                        End If
                    End If

            End Select

            If Me.Ranges Is Nothing Then
                Throw New Exception("Error in object StressSenitivityAnalysis. Ranges Is Nothing")
            End If

            Dim limited As Boolean = False

            ' The limited flag comes back True when the distinct cells exceed 20, and the group is
            ' then rejected.
            Dim distinctRanges As Range() = XLRange.RemoveDuplicatedCells(Me.m_Context, Me.Ranges, MAX_CELLS_IN_INPUT_GROUP, limited)

            If limited Then
                Throw New Exception($"A group of inputs cannot contain more than {MAX_CELLS_IN_INPUT_GROUP} cells.")
            End If

            ' A group counts as empty only when its ranges have no cells at all and it has no
            ' scanned inputs either.
            If distinctRanges.Select(Function(r) r.Cells.Count).DefaultIfEmpty(0).Sum = 0 And Me.SingleInputs.Count = 0 Then
                Throw New Exception("Empty group of inputs.")
            End If

        End Sub
#End Region
    End Class
End Class
