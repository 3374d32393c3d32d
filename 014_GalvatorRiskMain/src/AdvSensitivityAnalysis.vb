' Runs a sensitivity analysis on an Excel risk model. For each chosen input it builds a series of
' test values and rewrites the input cells so that each simulation of one multi-simulation run
' uses one test value. It then runs the simulations and writes report sheets and charts showing
' how a tracked statistic of the monitored output responds. The call order is ValidateAndPrepare,
' then PerformAnalysis if that returned True, then CleanUp, which puts back the original cell
' contents, recalc setting and Excel interface state. The steps share three pieces of state:
' m_SimulationsInfo (one entry per simulation in run order), m_InputsAnalyzed (one entry per
' enabled input, pointing at its block of simulations) and m_FormulaHelpers (one per input cell).
' The nested FormulaHelper and ConditionMaker build IF and RiskLock wrappers keyed on the current
' simulation number, which read test values from a scratch worksheet through an INDEX formula.
Imports Galvator.DT.CoreUI, Galvator.DT.Reporting, Galvator.DT.XLUtil, Galvator.DT.Core, Galvator.DT.Graphing, Galvator.DT.Simulation, Galvator.DT.ParseExcelFormula, Galvator.DT.Native, System.Drawing, Galvator.DT.TimeSeries, Galvator.DT.Risk.Data
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Globalization, System.Windows.Forms, System.Reflection

Partial Public Class AdvSensitivityAnalysis
    ''' <summary>
    ''' Interface state captured by XLApplication.SetInterfaceState during ValidateAndPrepare.
    ''' CleanUp restores it only when it is not Nothing, so CleanUp can still run when preparation
    ''' stopped before that point.
    ''' </summary>
    Private m_ExcelState As InterfaceState
    ''' <summary>
    ''' Stays Nothing when IncludedReports is NoReports, and is set back to Nothing by
    ''' RemoveReportWorkbook after a run that did not complete. When it exists, the scratch
    ''' worksheet is added to it instead of to a new workbook of its own.
    ''' </summary>
    Private m_ReportWorkbook As ExcelReportWorkbook
    Private m_Context As RiskContext

#Region "Events"
    ''' <summary>
    ''' Raised when the monitored cell lacks a formula or an output function and the user agreed, or
    ''' m_CalledFromXDK is set. The handler receives the cell that should become an output.
    ''' </summary>
    Public Event AddOutput(p_Source As AdvSensitivityAnalysis, p_Cell As Excel.Range)
    ''' <summary>
    ''' Raised once by PerformAnalysis to run every simulation in one batch. The handler reports how
    ''' the run ended through the ByRef p_CompletionStatus, and only CompletedSuccessfully leads to
    ''' reports being built.
    ''' </summary>
    Public Event StartSimulation(p_EventCaller As Object, p_NumSimulations As Integer, p_SimulationNames() As String, p_CollectSamples As CollectDistributionSamples, p_ActionBetweenSimulations As Action, ByRef p_CompletionStatus As SimulationCompletionStatus)
    ''' <summary>
    ''' Raised after ValidateAndPrepare switches the standard recalc behavior and again in CleanUp
    ''' after it is put back, so the interface shows the current setting both times.
    ''' </summary>
    Public Event UpdateExcelInterface(p_UpdateOpenWindows As Boolean, p_IncludeAsyncRibbonRefresh As Boolean, p_DoNotRecalculateExcel As Boolean)
#End Region

#Region "Members and Constructor"
    Const STANDARD_CHART_WIDTH As Double = 428
    Const STANDARD_CHART_HEIGHT As Double = 300
    Const NUMBER_OF_ROWS_FOR_GRAPH As Integer = 22 'At zoom of 100%, how many rows of Excel does it take to fill a standard-height chart
    Const DEFAULT_CURVE_WEIGHT As Double = 1.25

    Private m_StringServer As StringServer

    Private m_Settings As AdvSensitivityAnalysisSetup
    Private m_CalledFromXDK As Boolean
    ''' <summary>
    ''' One helper per input cell, keyed by the cell's external A1 address (workbook and sheet
    ''' included). Several distributions in the same cell therefore share one helper, one set of
    ''' conditions and one substituted formula.
    ''' </summary>
    Private m_FormulaHelpers As Dictionary(Of String, FormulaHelper)
    ''' <summary>
    ''' Window state of a new report workbook saved just before it is minimized; FinalizeReport puts
    ''' it back.
    ''' </summary>
    Private m_ReportWorkbookWindowState As Excel.XlWindowState
    ''' <summary>
    ''' Scratch sheet filled by PerformFormulaSubstitutions. Column A holds every test value, B1
    ''' picks the current one, and column C keeps original constants of input cells. The substituted
    ''' formulas point at B1 and column C.
    ''' </summary>
    Private m_TemporaryWorksheet As Excel.Worksheet
    Private m_RegionalDateFormat As String

    ''' <summary>
    ''' One entry per simulation in run order. Entry i belongs to simulation number i + 1, the
    ''' number the substituted formulas compare with RiskCurrentSim(TRUE) and the row the INDEX
    ''' formula in B1 reads.
    ''' </summary>
    Private m_SimulationsInfo() As SingleSimulationInfo
    ''' <summary>
    ''' One entry per enabled input. Each points to its contiguous block of m_SimulationsInfo
    ''' through FirstSimulationIndex and NumberOfSteps, and every per-input report slices the
    ''' simulations this way.
    ''' </summary>
    Private m_InputsAnalyzed As List(Of SimulationInputInfo)
    ''' <summary>
    ''' Built from the monitored cell's number format and the output's spread across all
    ''' simulations. CreateReports sets it before any report reads it.
    ''' </summary>
    Private m_OutputNumberFormatter As DistributionNumberFormatter
    ''' <summary>
    ''' Nothing until ValidateAndPrepare records the recalc setting. CleanUp writes the setting back
    ''' only when it was recorded and differs from the current one.
    ''' </summary>
    Private m_BackupStanderdRecalcBehavior As StandardRecalcBehavior?
    ''' <summary>
    ''' Stays Nothing unless IncludeSimtables is set. Otherwise it holds one single-input group per
    ''' usable SIMTABLE function found by ScanSimtables, and these groups are walked after the
    ''' configured groups.
    ''' </summary>
    Private m_SimTableFunctions As List(Of AdvSensitivityAnalysisSetup.InputGroup)

    ''' <summary>
    ''' Created by InitializeProgressWindow at the start of report creation. UpdateProgressText and
    ''' ProgressWindowMoveForward use it without a Nothing check, so they belong between
    ''' InitializeProgressWindow and CloseProgressWindow.
    ''' </summary>
    Private m_ProgressWindow As ISimpleProgressWindow
    ''' <summary>
    ''' Context and settings are both required; either one being Nothing throws ArgumentException
    ''' before any state is set. p_CalledFromXDK makes ValidateOutput treat its yes/no questions
    ''' about the monitored cell as answered yes, without showing them.
    ''' </summary>
    Public Sub New(p_Context As RiskContext, p_Settings As AdvSensitivityAnalysisSetup, p_CalledFromXDK As Boolean)
        If p_Context Is Nothing Then
            Throw New ArgumentException("p_Context must not be null.")
        End If
        If p_Settings Is Nothing Then
            Throw New ArgumentException("p_Settings must not be null.")
        End If

        m_Context = p_Context
        m_StringServer = m_Context.CreateStringServer(LocalizedStringCategory.AdvSensitivityAnalysis, "AdvSensitivityAnalysis")
        m_Settings = p_Settings
        m_CalledFromXDK = p_CalledFromXDK
        m_FormulaHelpers = New Dictionary(Of String, FormulaHelper)
    End Sub
#End Region

#Region "Validation and preparation before analysis"
    ''' <summary>
    ''' Runs every check and preparation step and returns False when the user declines a prompt;
    ''' problems meant for the user are thrown as PalDisplayableException. The order matters: the
    ''' output is checked before test values are built, SIMTABLE groups are added before the test
    ''' values, and the report workbook exists before formula substitution so the scratch sheet can
    ''' go into it. Formulas are rewritten last, after the user confirmed. The recalc setting and
    ''' interface state change partway through, so putting them back is left to CleanUp even when
    ''' this returns False or throws.
    ''' </summary>
    Public Function ValidateAndPrepare(p_ShowConfirmationPrompt As Boolean) As Boolean
        m_Settings.Validate()

        ' Early rejection when nothing is configured and no SIMTABLE scan was asked for. When the
        ' scan is asked for, ValidateAndPrepareTestValues repeats the check after the scan has
        ' added its groups.
        If m_Settings.TotalNumSimulations() = 0 AndAlso m_Settings.IncludeSimtables = False Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("Message_AtLeastOneInputRequired"))
        End If

        ' The run needs a fixed iteration count: the confirmation prompt multiplies NumIterations
        ' by the simulation count, and an automatic count is rejected here.
        If m_Context.SimulationSettings.NumIterations = SimulationSettings.AUTO_NUM_ITERATIONS Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CannotRunWithNumIterationsAuto"))
        End If

        Dim activeBook As Excel.Workbook = m_Context.ExcelApplication.ActiveWorkbook
        ' Reports can't be added to a workbook whose structure is protected, so this check applies
        ' only when reports go to the active workbook and at least one report is requested. With
        ' no active workbook the check passes.
        If m_Settings.ReportDestination = ReportExcelWorkbookType.ActiveWorkbook AndAlso m_Settings.IncludedReports <> AdvSensitivityAnalysisSetup.ReportType.NoReports Then
            If If(activeBook Is Nothing, False, activeBook.ProtectStructure) Then
                Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CannotCreateReportWorkbookProtected"))
            End If
        End If

        ' The setting is recorded even when it is left unchanged, so CleanUp always has a value to
        ' compare against.
        m_BackupStanderdRecalcBehavior = m_Context.SimulationSettings.StdRecalcBehavior
        ' Any behavior whose value isn't 0 is replaced by StaticValues for the whole analysis, and
        ' the interface is refreshed to show the change.
        If m_BackupStanderdRecalcBehavior <> 0 Then
            m_Context.SimulationSettings.StdRecalcBehavior = StandardRecalcBehavior.StaticValues
            RaiseEvent UpdateExcelInterface(False, True, False)
        End If
        ' From here on the Excel interface state is changed; m_ExcelState holds what CleanUp
        ' restores.
        m_ExcelState = XLApplication.SetInterfaceState(m_Context.ExcelApplication, "", True, True, True, True, False, False)

        ' A False here means the user declined to add an output. Nothing in the workbook has been
        ' rewritten yet at this point.
        If ValidateOutput() = False Then
            Return False
        End If

        If m_Settings.IncludeSimtables = True Then
            ScanSimtables()
        End If

        If ValidateAndPrepareTestValues() = False Then
            Return False
        End If

        ' The prompt comes after the test values are built because it reports the simulation count
        ' taken from m_SimulationsInfo. Declining leaves every formula untouched, since
        ' substitution has not run yet.
        If p_ShowConfirmationPrompt AndAlso InitialUserPrompt() = False Then
            Return False
        End If
        ' CreateReportWorkbook runs before PerformFormulaSubstitutions so that
        ' CreateTemporaryWorksheet can put the scratch sheet inside the report workbook instead of
        ' opening an extra workbook.
        CreateReportWorkbook()
        PerformFormulaSubstitutions()
        ObtainDateFormatting()
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the monitored cell already holds an output, or when one was requested
    ''' through the AddOutput event; returns False when the user declined. A cell counts as having
    ''' an output only if it has a formula and FunctionUtilities finds an output function in it.
    ''' </summary>
    Private Function ValidateOutput() As Boolean
        Dim monitoredCellHasFormula As Boolean = m_Settings.CellToMonitor.HasFormula
        Dim hasOutput As Boolean = monitoredCellHasFormula AndAlso FunctionUtilities.GetRiskOutputInCell(m_Context, m_Settings.CellToMonitor, False) IsNot Nothing

        ' A protected formula or an array formula can't have an output added, so both cases throw
        ' before any question is shown.
        If hasOutput = False AndAlso XLRange.FormulaIsProtected(m_Settings.CellToMonitor) Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CellToMonitorIsProtectedAndDoesntHaveOutput"))
        End If

        If hasOutput = False AndAlso m_Settings.CellToMonitor.HasArray Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CellToMonitorHasArrayAndDoesntHaveOutput"))
        End If

        ' A cell with no formula at all and a formula without an output function get different
        ' messages. In both cases a yes, or m_CalledFromXDK, raises AddOutput, and a no ends the
        ' preparation.
        If monitoredCellHasFormula = False Then
            If m_CalledFromXDK OrElse m_Context.DisplayAppYesNoQuery(m_StringServer.ResourceString("Message_CellToMonitorDoesntHaveFormula")) Then
                AddOutputToCell(m_Settings.CellToMonitor)
            Else
                Return False
            End If
        ElseIf hasOutput = False Then
            If m_CalledFromXDK OrElse m_Context.DisplayAppYesNoQuery(m_StringServer.ResourceString("Message_CellToMonitorDoesntHaveOutput")) Then
                AddOutputToCell(m_Settings.CellToMonitor)
            Else
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub AddOutputToCell(p_Cell As Excel.Range)
        RaiseEvent AddOutput(Me, p_Cell)
    End Sub

    ''' <summary>
    ''' Finds each SIMTABLE function in the model and turns it into its own input group, whose test
    ''' values are the function's table of values. A new model scan runs first so the list of inputs
    ''' is current. An exception while handling one function skips only that function, through the
    ''' empty Catch.
    ''' </summary>
    Private Sub ScanSimtables()
        m_Context.PerformModelScan(False, True, False, False)
        m_SimTableFunctions = New List(Of AdvSensitivityAnalysisSetup.InputGroup)
        ' Names of the simulations already configured. Blank entries are replaced with default
        ' names below, and the list grows until each table value has a name.
        Dim analysisNames As List(Of String) = m_Context.SimulationSettings.SimulationNames?.ToList

        If analysisNames Is Nothing Then
            analysisNames = New List(Of String)
        End If

        For cntSimName = 0 To analysisNames.Count - 1
            If String.IsNullOrWhiteSpace(analysisNames(cntSimName)) Then
                analysisNames(cntSimName) = SimulationSettings.DefaultSimName(m_Context, cntSimName + 1)
            End If
        Next
        For cntInputs = 0 To m_Context.ModelScan.NumInputs - 1
            Dim modelInput As ModelInput = m_Context.ModelScan.GetModelInput(cntInputs)
            If modelInput.FunctionName = "SIMTABLE" Then
                Try
                    Dim inputName As String = modelInput.Name(True)
                    ' An input named "Price" becomes "Price (" + localized simtable label + ")". A
                    ' blank name leaves only the parenthesized label.
                    inputName = If(String.IsNullOrWhiteSpace(inputName), "", inputName & " ") + "(" + m_StringServer.ResourceString("InputNameSimtable") + ")"
                    Dim values As IEnumerable(Of Double)
                    Dim argumentText As String = Nothing
                    Using pxf As New ParsedExcelFormula(m_Context.NativeContext, False, modelInput.PDFFunction)
                        ' Only the first argument of the first distribution function in the parsed
                        ' PDF formula is read; it is taken as the table of values.
                        argumentText = CType(pxf.RiskDistributionFunctions(0), ParsedExcelFormula.Function).Arguments(0).Text.Trim
                    End Using

                    If argumentText Is Nothing Then
                        Continue For
                    End If
                    ' An array constant such as "{10,20;30}" becomes "10,20;30" and is split on
                    ' both comma and semicolon. Row and column arrays both give 10, 20 and 30,
                    ' each parsed with invariant culture.
                    argumentText = StringUtil.RemoveLeadingString((StringUtil.RemoveTrailingString(argumentText, "}")), "{")
                    values = argumentText.Split(New Char() {","c, ";"c}).Select(Function(x) StringUtil.InvariantTextToDouble(x))

                    ' Text that doesn't parse shows up here as NaN or infinity, and the whole
                    ' table is then skipped rather than partly used.
                    If values.Any(Function(x) Double.IsNaN(x) OrElse Double.IsInfinity(x)) Then
                        Continue For
                    End If

                    ' One value gives nothing to vary, so tables with fewer than two entries are
                    ' ignored.
                    If values.Count < 2 Then
                        Continue For
                    End If
                    ' Two configured names and a five-value table add default names for
                    ' simulations 3, 4 and 5. The list is shared across tables, so a later, longer
                    ' table extends it further.
                    While analysisNames.Count < values.Count
                        analysisNames.Add(SimulationSettings.DefaultSimName(m_Context, analysisNames.Count + 1))
                    End While
                    ' Table values are used directly, and distributions are not fixed outside this
                    ' group's simulations. Simulation k of each SIMTABLE group takes the k-th
                    ' shared analysis name.
                    Dim newGroup As New AdvSensitivityAnalysisSetup.InputGroup(m_Context)
                    newGroup.InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.DistributionBasedInput
                    newGroup.VariationMethod = AdvSensitivityAnalysisSetup.VariationMethodEnum.ValuesFromTable
                    newGroup.VariationValues = values.ToArray
                    newGroup.FixDistributionsWhenNotStepping = False
                    newGroup.AnalysisNames = analysisNames.Take(values.Count).ToArray

                    ' DistributionPosition is 1-based, hence InputIndexInFormula + 1, which
                    ' matches how FormulaHelper numbers the distributions in a cell.
                    newGroup.SingleInputs = New List(Of AdvSensitivityAnalysisSetup.AnalysisInput)(New AdvSensitivityAnalysisSetup.AnalysisInput() {
                              New AdvSensitivityAnalysisSetup.AnalysisInput() With {.Enabled = True, .Cell = modelInput.Cell, .DistributionPosition = modelInput.InputIndexInFormula + 1, .AlternateName = inputName}
                          })

                    newGroup.Ranges = New Excel.Range() {modelInput.Cell}
                    m_SimTableFunctions.Add(newGroup)
                Catch ex As Exception

                End Try
            End If
        Next

    End Sub

    ''' <summary>
    ''' Walks each enabled input of each group, configured groups first and then SIMTABLE groups.
    ''' For each it computes test values and display names, registers the simulation numbers it owns
    ''' with its cell's FormulaHelper, and fills m_SimulationsInfo and m_InputsAnalyzed. Inputs take
    ''' consecutive simulation slots in walking order. Returns False only when ValidateInputCell
    ''' rejects a cell; configuration errors throw.
    ''' </summary>
    Private Function ValidateAndPrepareTestValues() As Boolean 'Test values are the value that will be entered into recalculated cells for this simulation

        Dim groups As IEnumerable(Of AdvSensitivityAnalysisSetup.InputGroup) = If(m_SimTableFunctions Is Nothing, m_Settings.Inputs, m_Settings.Inputs.Concat(m_SimTableFunctions))
        ' Configured groups totalling 6 simulations plus a SIMTABLE of 4 values give 10 slots.
        Dim numSimsTotal As Integer = m_Settings.TotalNumSimulations + If(m_SimTableFunctions Is Nothing, 0, m_SimTableFunctions.Sum(Function(x) x.VariationValues.Count))
        Dim simIndex As Integer = 0

        If numSimsTotal = 0 Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("Message_AtLeastOneInputRequired"))
        End If

        ' The loop fills the array contiguously, so the counts produced per enabled input below
        ' have to add up to numSimsTotal.
        ReDim m_SimulationsInfo(numSimsTotal - 1)
        m_InputsAnalyzed = New List(Of SimulationInputInfo)
        For Each group As AdvSensitivityAnalysisSetup.InputGroup In groups

            For Each analysisInput As AdvSensitivityAnalysisSetup.AnalysisInput In group.SingleInputs

                If analysisInput.Enabled Then
                    ' The external address keeps cells that share an address on different sheets
                    ' or workbooks apart.
                    Dim cellAddressKey As String = analysisInput.Cell.Address(Missing.Value, Missing.Value, Excel.XlReferenceStyle.xlA1, True)
                    Dim helper As FormulaHelper = Nothing
                    ' Validation and helper creation happen once per cell. A second input in the
                    ' same cell reuses the helper and adds its conditions to it.
                    If m_FormulaHelpers.TryGetValue(cellAddressKey, helper) = False Then
                        If ValidateInputCell(analysisInput.Cell) = False Then
                            Return False
                        End If
                        helper = New FormulaHelper(m_Context, analysisInput.Cell)
                        m_FormulaHelpers.Add(cellAddressKey, helper)
                    End If

                    ' DistributionPosition is 1-based. A cell without a formula reports zero
                    ' distributions, so any distribution-based input placed on such a cell fails
                    ' here.
                    If group.InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.DistributionBasedInput AndAlso analysisInput.DistributionPosition > helper.NumDistributionsInCell Then
                        Throw New PalDisplayableException(m_StringServer.ResourceString("Message_DistributionPositionTooBig", analysisInput.Cell.ToDialogDisplayString()))
                    End If

                    ' Names are tried in this order: the explicit alternate name, then the input's
                    ' default name, then a name taken from the cell or from the distribution.
                    Dim resolvedInputName As String = analysisInput.AlternateName
                    If String.IsNullOrWhiteSpace(resolvedInputName) Then
                        resolvedInputName = analysisInput.ResolvedDefaultName
                    End If

                    If String.IsNullOrWhiteSpace(resolvedInputName) Then
                        If group.InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.CellBasedInput Then
                            resolvedInputName = AdvSensitivityAnalysisSetup.AnalysisInput.GetCellName(m_Context, analysisInput.Cell)
                        Else
                            resolvedInputName = helper.GetDistributionName(analysisInput.DistributionPosition)
                        End If
                    End If

                    ' An explicit setting on the group wins. Otherwise a cell-based input uses the
                    ' cell's own date check and a distribution-based input asks the helper.
                    Dim resolvedInputIsDate As Boolean
                    If group.ValuesAreDates.HasValue Then
                        resolvedInputIsDate = group.ValuesAreDates.Value
                    Else
                        If group.InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.CellBasedInput Then
                            resolvedInputIsDate = XLRange.IsDateType(analysisInput.Cell)
                        Else
                            resolvedInputIsDate = helper.IsDateFormattedDistribution(analysisInput.DistributionPosition)
                        End If
                    End If
                    ' NaN on the group means no base was set there. The input's own base is tried
                    ' next, and evaluation below is the last resort.
                    Dim resolvedBaseValue As Double = group.BaseValue
                    If (Double.IsNaN(resolvedBaseValue)) Then
                        resolvedBaseValue = analysisInput.ResolvedBaseValue
                    End If
                    If (Double.IsNaN(resolvedBaseValue)) Then
                        ' The base value is evaluated only when something needs it: fixing
                        ' distributions outside their steps, no variation, percent or actual
                        ' change from base, or the inputs-rank report. In those cases a base
                        ' that still can't be obtained is an error.
                        If group.FixDistributionsWhenNotStepping OrElse group.VariationMethod = AdvSensitivityAnalysisSetup.VariationMethodEnum.NoVariation OrElse group.VariationMethod = AdvSensitivityAnalysisSetup.VariationMethodEnum.PercentChangeFromBaseValue OrElse group.VariationMethod = AdvSensitivityAnalysisSetup.VariationMethodEnum.ActualChangeFromBaseValue OrElse m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.InputsRank Then
                            If group.InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.CellBasedInput Then
                                resolvedBaseValue = helper.BaseValueForCell()
                            Else
                                resolvedBaseValue = helper.BaseValueForDistribution(analysisInput.DistributionPosition)
                            End If
                            If Double.IsNaN(resolvedBaseValue) Then
                                Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CouldntObtainBaseValue", analysisInput.Cell.ToDialogDisplayString()))
                            End If
                        End If
                    End If

                    Dim testValues() As Double = Nothing
                    Dim testValueNames() As String = Nothing

                    ' Evenly spaced values from p_Min to p_Max inclusive, computed with Decimal
                    ' fractions. For min 0.1, max 0.3 and 3 steps, the fractions 0, 0.5 and 1 give
                    ' 0.1, 0.2 and 0.3. p_NumSteps must be at least 2, because p_NumSteps - 1 is
                    ' the divisor.
                    Dim calculateRange As Func(Of Double, Double, Integer, Double()) =
                          Function(p_Min As Double, p_Max As Double, p_NumSteps As Integer) As Double()
                              Dim decimalMin As Decimal = Convert.ToDecimal(p_Min)
                              Dim decimalMax As Decimal = Convert.ToDecimal(p_Max)
                              Dim decimalNumSteps As Decimal = Convert.ToDecimal(p_NumSteps - 1)
                              Dim values(p_NumSteps - 1) As Double

                              For cntValue = 0 To p_NumSteps - 1
                                  Dim percentageAcross As Decimal = Convert.ToDecimal(cntValue) / decimalNumSteps

                                  values(cntValue) = Convert.ToDouble(decimalMin) * (1 - Convert.ToDouble(percentageAcross)) + Convert.ToDouble(decimalMax * percentageAcross)
                              Next
                              Return values
                          End Function

                    ' Smallest positive gap between the sorted values, ignoring duplicates. {5, 1,
                    ' 3, 3} sorts to 1, 3, 3, 5 with gaps 2, 0 and 2, giving 2. Fewer than two
                    ' distinct values give positive infinity, which callers replace.
                    Dim minimumDeltaBetweenValues As Func(Of IEnumerable(Of Double), Double) =
                          Function(p_Array As IEnumerable(Of Double)) As Double
                              Dim sortedList() As Double = p_Array.OrderBy(Function(x) x).ToArray
                              Dim smallestDelta As Double = Double.PositiveInfinity
                              For cnt = 0 To sortedList.Length - 2
                                  Dim delta As Double = sortedList(cnt + 1) - sortedList(cnt)
                                  If delta < smallestDelta AndAlso delta > 0 Then
                                      smallestDelta = delta
                                  End If
                              Next
                              Return smallestDelta
                          End Function

                    Dim numberFormatter As DistributionNumberFormatter
                    Dim excelNumberFormat As String
                    Select Case group.VariationMethod
                        ' Min and max are fractions of the base. Base 200 with -0.1 to 0.1 in 3
                        ' steps gives fractions -0.1, 0 and 0.1 and test values 180, 200 and 220.
                        ' Names get a sign plus 10, 0 and 10 with a percent sign; a zero change
                        ' takes "+".
                        Case AdvSensitivityAnalysisSetup.VariationMethodEnum.PercentChangeFromBaseValue
                            Dim percentValues As Double() = calculateRange(group.VariationMinimum, group.VariationMaximum, group.NumSteps)
                            Dim rangeFromMinToMax As Double = 100 * (percentValues.Last - percentValues.First)

                            rangeFromMinToMax = rangeFromMinToMax * 100

                            testValues = percentValues.Select(Function(p) resolvedBaseValue * (1 + p)).ToArray
                            testValueNames = percentValues.Select(Function(p) m_StringServer.ResourceString("DefaultAnalysisName_ChangeFromBase", If(p >= 0, "+", "-"), FormatUtil.FormatDistributedValue(Math.Abs(p * 100), rangeFromMinToMax, False, m_Context.Language) + "%")).ToArray

                        ' Min and max are absolute offsets from the base: base 200 with -5 to 5 in
                        ' 3 steps gives 195, 200 and 205.
                        Case AdvSensitivityAnalysisSetup.VariationMethodEnum.ActualChangeFromBaseValue
                            Dim actualValues As Double() = calculateRange(group.VariationMinimum, group.VariationMaximum, group.NumSteps)
                            Dim rangeFromMinToMax As Double = actualValues.Last - actualValues.First

                            rangeFromMinToMax = rangeFromMinToMax * 100

                            testValues = actualValues.Select(Function(d) resolvedBaseValue + d).ToArray
                            testValueNames = actualValues.Select(Function(d) m_StringServer.ResourceString("DefaultAnalysisName_ChangeFromBase", If(d >= 0, "+", "-"), FormatUtil.FormatDistributedValue(Math.Abs(d), rangeFromMinToMax, False, m_Context.Language))).ToArray

                        ' Test values span min to max directly. For dates the formatting range is
                        ' the size of one step rather than the full span: 45000 to 45010 in 3
                        ' steps gives 45000, 45005 and 45010, and a range of 10 / 2 * 100.001 =
                        ' 500.005.
                        Case AdvSensitivityAnalysisSetup.VariationMethodEnum.MinMaxRange
                            testValues = calculateRange(group.VariationMinimum, group.VariationMaximum, group.NumSteps)

                            Dim rangeFromMinToMax As Double = testValues.Last - testValues.First
                            If resolvedInputIsDate Then
                                rangeFromMinToMax = rangeFromMinToMax / (group.NumSteps - 1) * 100.001 'Heavy hammer to make sure we round to the right day - assume dates are whole

                            Else
                                rangeFromMinToMax = rangeFromMinToMax * 100
                            End If
                            testValueNames = testValues.Select(Function(v) m_StringServer.ResourceString("DefaultAnalysisName_Value", FormatUtil.FormatDistributedValue(v, rangeFromMinToMax, resolvedInputIsDate, m_Context.Language))).ToArray

                        ' Test values are the distribution's inverse cumulative values at the
                        ' group's percentiles. They keep the order of VariationValues, so the
                        ' percentile names built next line up with them. A cell-based input has no
                        ' distribution and is rejected.
                        Case AdvSensitivityAnalysisSetup.VariationMethodEnum.DistributionPercentiles
                            If group.InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.CellBasedInput Then
                                Throw New PalDisplayableException(m_StringServer.ResourceString("Message_VariationMethodPercentilesForCellBasedInput"))
                            End If
                            testValues = helper.PercentilesForDistribution(analysisInput.DistributionPosition, group.VariationValues)
                            testValueNames = group.VariationValues.Select(Function(p) m_StringServer.ResourceString("DefaultAnalysisName_Percentile", FormatUtil.FormatPercentileLabel(p))).ToArray

                        ' Values are used as given. For dates the formatting range comes from the
                        ' smallest positive gap between values, and 10 is used when all values are
                        ' equal.
                        Case AdvSensitivityAnalysisSetup.VariationMethodEnum.ValuesFromTable
                            testValues = group.VariationValues
                            Dim rangeFromMinToMax As Double
                            If resolvedInputIsDate Then
                                rangeFromMinToMax = minimumDeltaBetweenValues(testValues)
                                If Double.IsInfinity(rangeFromMinToMax) Then
                                    rangeFromMinToMax = 10
                                End If
                                rangeFromMinToMax = rangeFromMinToMax * 100.001
                            Else
                                rangeFromMinToMax = testValues.Max - testValues.Min
                                rangeFromMinToMax = rangeFromMinToMax * 100
                            End If
                            testValueNames = testValues.Select(Function(v) m_StringServer.ResourceString("DefaultAnalysisName_Table", FormatUtil.FormatDistributedValue(v, rangeFromMinToMax, resolvedInputIsDate, m_Context.Language))).ToArray

                        ' Values are read from the group's worksheet range, and a non-numeric
                        ' interior cell throws. Step k is named after the k-th cell of the range:
                        ' a visible defined name of that cell when it has one, otherwise a
                        ' generated name.
                        Case AdvSensitivityAnalysisSetup.VariationMethodEnum.ValuesFromExcelRange
                            Dim rangeHasNonNumericInteriorCell As Boolean = False
                            testValues = XLRange.Get2DDoubleArray(group.VariationTableRange, False, True, False, rangeHasNonNumericInteriorCell).Cast(Of Double).ToArray
                            If rangeHasNonNumericInteriorCell Then
                                Throw New PalDisplayableException(m_StringServer.ResourceString("Message_NonNumericValueInRangeOfValues", analysisInput.Cell.ToDialogDisplayString))
                            End If
                            Dim rangeFromMinToMax As Double
                            If resolvedInputIsDate Then
                                rangeFromMinToMax = minimumDeltaBetweenValues(testValues)
                                If Double.IsInfinity(rangeFromMinToMax) Then
                                    rangeFromMinToMax = 10
                                End If
                                rangeFromMinToMax = rangeFromMinToMax * 100.001
                            Else
                                rangeFromMinToMax = testValues.Max - testValues.Min
                                rangeFromMinToMax = rangeFromMinToMax * 100
                            End If
                            ReDim testValueNames(testValues.Length - 1)
                            For cntValue = 0 To testValues.Length - 1
                                Dim testValueName As String = XLRange.GetExcelDefinedNameIfVisible(group.VariationTableRange.Cells(cntValue + 1), True)
                                If String.IsNullOrWhiteSpace(testValueName) Then
                                    testValueName = m_StringServer.ResourceString("DefaultAnalysisName_Range", FormatUtil.FormatDistributedValue(testValues(cntValue), rangeFromMinToMax, resolvedInputIsDate, m_Context.Language))
                                End If
                                testValueNames(cntValue) = testValueName
                            Next

                    End Select
                    ' The formatter follows the input cell's number format and the span of its
                    ' test values, and the Excel format is picked for the larger magnitude. Values
                    ' from -50 to 200 give a span of 250 and a magnitude of 200.
                    numberFormatter = NumberFormatterForCell(analysisInput.Cell, testValues.Max - testValues.Min)
                    excelNumberFormat = numberFormatter.ExcelNumberFormatEquivalent(Math.Max(Math.Abs(testValues.Min), Math.Abs(testValues.Max)))

                    ' Explicit analysis names replace generated ones position by position. Blank
                    ' entries keep the generated name, and names beyond the step count are
                    ' ignored.
                    If group.AnalysisNames IsNot Nothing Then
                        For cntRecord = 0 To Math.Min(group.AnalysisNames.Count, testValueNames.Count) - 1
                            If String.IsNullOrWhiteSpace(group.AnalysisNames(cntRecord)) = False Then
                                testValueNames(cntRecord) = group.AnalysisNames(cntRecord)
                            End If
                        Next
                    End If

                    ' Names read from a worksheet range override both. A cell whose value can't be
                    ' read as text is skipped by the empty Catch.
                    If group.AnalysisNamesRange IsNot Nothing Then
                        For cntRecord = 0 To Math.Min(group.AnalysisNamesRange.Cells.Count, testValueNames.Count) - 1
                            Try
                                Dim aValue As String = CType(group.AnalysisNamesRange.Cells(cntRecord + 1), Excel.Range).Value2
                                If String.IsNullOrWhiteSpace(aValue) = False Then
                                    testValueNames(cntRecord) = aValue
                                End If
                            Catch ex As Exception

                            End Try
                        Next
                    End If

                    ' Simulation numbers are 1-based and inclusive. An input whose block starts at
                    ' index 0 with 3 steps owns simulations 1 to 3, and the next input with 4
                    ' steps owns 4 to 7.
                    helper.AddConditions(analysisInput, group, simIndex + 1, simIndex + testValues.Length, resolvedBaseValue)

                    For cntTestValue = 0 To testValues.Length - 1
                        ' Every step gets its own entry, so the display name, test value and
                        ' formats travel with the simulation into each report.
                        m_SimulationsInfo(simIndex + cntTestValue) = New SingleSimulationInfo(group, analysisInput, cntTestValue, testValues(cntTestValue), testValueNames(cntTestValue), resolvedInputName, resolvedInputIsDate, excelNumberFormat, numberFormatter)
                    Next
                    ' Records the start and length of the block so the reports can take this
                    ' input's slice of m_SimulationsInfo.
                    m_InputsAnalyzed.Add(New SimulationInputInfo(analysisInput, group, simIndex, testValues.Length, resolvedInputName, resolvedBaseValue, resolvedInputIsDate, excelNumberFormat, numberFormatter))

                    ' Moves the cursor past this input's block; the next enabled input starts
                    ' right after it.
                    simIndex = simIndex + testValues.Length
                End If

            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Lists the simulation count, the iterations per simulation and their product (12 simulations
    ''' at 1000 iterations give 12000) and returns whether the user chose to continue.
    ''' </summary>
    Private Function InitialUserPrompt() As Boolean
        Dim numSimulations As Integer = m_SimulationsInfo.Length
        Dim numIterations As Integer = m_Context.SimulationSettings.NumIterations
        Dim numTotalIterations As Integer = numSimulations * numIterations

        Dim message As String = String.Join(vbCrLf, New String() {
          m_StringServer.ResourceString("Message_InitialUserPrompt_CurrentSettings"),
          "",
          vbTab + m_StringServer.ResourceString("Message_InitialUserPrompt_Simulations", numSimulations),
          vbTab + m_StringServer.ResourceString("Message_InitialUserPrompt_IterationsPerSim", numIterations),
          vbTab + m_StringServer.ResourceString("Message_InitialUserPrompt_TotalIterations", numTotalIterations),
          "",
          m_StringServer.ResourceString("Message_InitialUserPrompt_Continue")
      })
        Return m_Context.DisplayAppOKCancelQuery(message, DisplayAlertsOffQueryAction.ReturnTrue)
    End Function

    ''' <summary>
    ''' Writes each test value to column A of the scratch sheet in simulation order and puts in B1 a
    ''' formula that picks the current simulation's row. Each FormulaHelper then rewrites its own
    ''' cell to refer to B1. This needs m_SimulationsInfo and m_FormulaHelpers, both filled by
    ''' ValidateAndPrepareTestValues.
    ''' </summary>
    Private Sub PerformFormulaSubstitutions()
        CreateTemporaryWorksheet()
        Dim numSimulations As Integer = m_SimulationsInfo.Length

        Dim testValueArray(numSimulations - 1, 0) As Double
        For cntRow = 0 To numSimulations - 1
            testValueArray(cntRow, 0) = m_SimulationsInfo(cntRow).TestValue
        Next

        Dim testValues As Excel.Range = m_TemporaryWorksheet.Range("A1:A" & testValueArray.GetLength(0).ToString)
        testValues.Value2 = testValueArray

        Dim stepValueCell As Excel.Range = m_TemporaryWorksheet.Range("B1")
        ' INDEX is 1-based, so simulation number n reads row n, which holds m_SimulationsInfo(n -
        ' 1).TestValue.
        stepValueCell.Formula = "=INDEX(" + testValues.Address(Missing.Value, Missing.Value, Excel.XlReferenceStyle.xlA1, Missing.Value) + ",RiskCurrentSim(TRUE))"

        Dim counter As Integer = 0
        ' Each helper gets its own row in column C (C1, C2 and so on) for keeping the original
        ' constant of a cell that has no formula.
        For Each formulaHelper As FormulaHelper In m_FormulaHelpers.Values
            counter += 1
            Dim temporaryContentCell As Excel.Range = m_TemporaryWorksheet.Range("C" + counter.ToString)
            formulaHelper.MakeSubstitutions(stepValueCell, temporaryContentCell)
        Next
    End Sub

    ''' <summary>
    ''' Rejects array formulas, asks once per analysis about cells in conflict with a dynamic-array
    ''' spill, and unprotects a protected sheet. Returns False when the user declines or the sheet
    ''' can't be unprotected.
    ''' </summary>
    Private Function ValidateInputCell(p_Cell As Excel.Range) As Boolean
        If p_Cell.HasArray Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CannotCreateInputArrayFormula"))
        End If

        ' A Static local in an instance method keeps its value across calls on the same object.
        ' After one yes, later spill conflicts in this analysis are accepted without asking again.
        Static alreadyShown As Boolean = False
        If alreadyShown = False Then
            If XLRange.HasSpill(m_Context, p_Cell) Then
                If m_Context.DisplayAppYesNoQuery(m_StringServer.ResourceString("Message_InputConfictWithDynamicArray"), DisplayAlertsOffQueryAction.ReturnTrue) Then
                    alreadyShown = True
                Else
                    Return False
                End If
            End If
        End If

        If XLRange.FormulaIsProtected(p_Cell) AndAlso m_Context.ProtectedSheetManager.UnprotectSheet(p_Cell.Worksheet, Nothing) = False Then
            Return False
        End If

        Return True
    End Function

    Private Sub ObtainDateFormatting()
        m_RegionalDateFormat = "m/d/yyyy"
    End Sub

#End Region

#Region "Main analysis"

    ''' <summary>
    ''' Builds one display name per simulation ("Price" plus "+10%" becomes "Price +10%") and raises
    ''' StartSimulation for all of them. Reports are built only on a successful run; otherwise a new
    ''' report workbook is closed unsaved. Cells stay substituted until CleanUp.
    ''' </summary>
    Public Sub PerformAnalysis()

        Dim testValueNames() As String = m_SimulationsInfo.Select(Function(info) If(String.IsNullOrWhiteSpace(info.ResolvedInputName), "", info.ResolvedInputName + " ") + info.AnalysisName).ToArray
        Dim status As SimulationCompletionStatus
        RaiseEvent StartSimulation(Me, testValueNames.Length, testValueNames, CollectDistributionSamples.All, Nothing, status)

        If status = SimulationCompletionStatus.CompletedSuccessfully Then
            CreateReports()
        Else
            RemoveReportWorkbook()
        End If
    End Sub
#End Region

#Region "Wrap-up, clean-up, and others"

    ''' <summary>
    ''' Creates the sheet only once. With a report workbook, the sheet is appended after that
    ''' workbook's last sheet. Without one, a new one-sheet workbook is created and its window
    ''' minimized.
    ''' </summary>
    Private Sub CreateTemporaryWorksheet()
        If m_TemporaryWorksheet Is Nothing Then
            If m_ReportWorkbook IsNot Nothing Then
                Dim xlReportWorkbook As Excel.Workbook = m_ReportWorkbook.ExcelWorkbook
                m_TemporaryWorksheet = CType(xlReportWorkbook.Worksheets.Add(Missing.Value, xlReportWorkbook.Sheets(xlReportWorkbook.Sheets.Count), 1, Missing.Value), Excel.Worksheet)
            Else
                Dim numSheets As Integer = m_Context.ExcelApplication.SheetsInNewWorkbook
                m_Context.ExcelApplication.SheetsInNewWorkbook = 1 'Temporarily set "Number of Sheets in New Workbook to 1 so that we can create a new book with just 1 worksheet
                Dim xlWorkBook As Excel.Workbook = Galvator.DT.XLUtil.XLWorkbook.Create(m_Context.ExcelApplication)
                m_Context.ExcelApplication.SheetsInNewWorkbook = numSheets 'Reset "Number of Sheets in New Workbook to previous setting
                m_TemporaryWorksheet = CType(xlWorkBook.Worksheets(1), Excel.Worksheet)
                xlWorkBook.Windows(1).WindowState = Excel.XlWindowState.xlMinimized
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the scratch sheet is the only sheet in its workbook, the whole workbook is closed
    ''' without prompts; otherwise only the sheet is deleted. Errors are swallowed.
    ''' </summary>
    Private Sub RemoveTemporaryWorksheet()
        If m_TemporaryWorksheet IsNot Nothing Then
            Try
                Dim workbook As Excel.Workbook = XLWorksheet.ParentWorkbook(m_TemporaryWorksheet)
                If workbook.Sheets.Count = 1 Then
                    XLWorkbook.CloseSilently(workbook)
                Else
                    XLWorksheet.DeleteSilently(m_TemporaryWorksheet)
                End If
                m_TemporaryWorksheet = Nothing
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' For a new report workbook, the window state is saved and the window minimized while the
    ''' analysis runs; FinalizeReport brings it back.
    ''' </summary>
    Private Sub CreateReportWorkbook()
        If m_Settings.IncludedReports <> AdvSensitivityAnalysisSetup.ReportType.NoReports Then
            m_ReportWorkbook = New ExcelReportWorkbook(m_Context, m_Settings.ReportDestination)
            If m_Settings.ReportDestination = ReportExcelWorkbookType.NewWorkbook Then
                m_ReportWorkbookWindowState = m_ReportWorkbook.ExcelWorkbook.Windows(1).WindowState
                m_ReportWorkbook.ExcelWorkbook.Windows(1).WindowState = Excel.XlWindowState.xlMinimized
            End If
        End If
    End Sub

    ''' <summary>
    ''' Activates the first report sheet that was created and restores the saved window state of a
    ''' new report workbook. CleanUp calls it last.
    ''' </summary>
    Private Sub FinalizeReport()
        If m_ReportWorkbook IsNot Nothing Then
            m_ReportWorkbook.ActivateFirstWorksheetCreated()
            If m_Settings.ReportDestination = ReportExcelWorkbookType.NewWorkbook Then
                m_ReportWorkbook.ExcelWorkbook.Windows(1).WindowState = m_ReportWorkbookWindowState
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a new report workbook is closed, without saving; sheets already added to the active
    ''' workbook are left in place. The reference is dropped either way.
    ''' </summary>
    Private Sub RemoveReportWorkbook()
        If m_ReportWorkbook IsNot Nothing Then
            Try
                If m_Settings.ReportDestination = ReportExcelWorkbookType.NewWorkbook Then
                    m_ReportWorkbook.ExcelWorkbook.Close(SaveChanges:=False)
                End If
            Catch ex As Exception

            Finally
                m_ReportWorkbook = Nothing
            End Try
        End If
    End Sub

#End Region

#Region "Report Generation"

    ''' <summary>
    ''' Builds each requested report in a fixed order inside one progress window. The output
    ''' formatter is set and the tracked statistic of each simulation is stored first, because most
    ''' reports read Result and m_OutputNumberFormatter. IncludedReports is a set of flags tested
    ''' with And.
    ''' </summary>
    Private Sub CreateReports()
        Dim numReportsToCreate As Integer = NumberOfReportsToCreate()
        If numReportsToCreate = 0 Then
            Return
        End If

        InitializeProgressWindow(m_StringServer.ResourceString("ProgressBarText_CreatingReports"), numReportsToCreate)
        ' Reference to the monitored output's results. The output's display name is read from the
        ' result of the first simulation.
        Dim outputReference As SimulatedResultReference = m_Context.SimulationResults.SimulatedResultReferenceFromCell(m_Settings.CellToMonitor, SimulatedResultReferenceType.SimulatedOutput, -1, 0, False).Value
        Dim outputName As String = m_Context.SimulationResults.SimulatedResult(outputReference, 0).Name(True)
        ' For a percentile statistic, the label adds the percentile in parentheses after the
        ' statistic's name.
        Dim statisticName As String = m_Context.EnumString(m_Settings.TrackingStatistic)
        If m_Settings.TrackingStatistic = DistributionStatistic.Percentile Then
            statisticName = statisticName + "(" + FormatUtil.FormatPercentileLabel(m_Settings.TrackingStatisticPercentile) + ")"
        End If
        SetOutputNumberFormatter(outputReference)
        ' Must run before the reports, which read Result for every simulation.
        SaveMonitoredValues(outputReference)
        If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.SummaryReport Then
            CreateSummaryReport(outputReference, outputName)
        End If

        If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.QuickReport Then
            CreateSummaryQuickReport(outputReference, outputName, statisticName)
            CreateInputGraphsQuickReport(outputReference, outputName, statisticName)
        End If

        If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.PercentilesGraph Then
            CreatePercentileGraphReport(outputName, statisticName)
        End If

        If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.PercentChangeGraph Then
            CreatePercentChangeGraphReport(outputName, statisticName)
        End If

        ' Input graphs and box-whisker plots share one sheet per input, so either flag produces
        ' those sheets.
        If m_Settings.IncludedReports And (AdvSensitivityAnalysisSetup.ReportType.InputGraphs Or AdvSensitivityAnalysisSetup.ReportType.BoxWhiskerPlot) Then
            CreateInputGraphsReport(outputReference, outputName, statisticName)
        End If

        If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.Tornado Then
            CreateTornadoReport(outputName, statisticName)
        End If

        CloseProgressWindow()
    End Sub

    ''' <summary>
    ''' Stores the tracked statistic of the output for each simulation in Result, using the
    ''' percentile setting when it applies. Simulation results are indexed in the same order as
    ''' m_SimulationsInfo.
    ''' </summary>
    Private Sub SaveMonitoredValues(p_OutputReference As SimulatedResultReference)
        For cntValue = 0 To m_SimulationsInfo.Length - 1
            m_SimulationsInfo(cntValue).Result = m_Context.SimulationResults.SimulatedResult(p_OutputReference, cntValue).Statistic(m_Settings.TrackingStatistic, m_Settings.TrackingStatisticPercentile)
        Next
    End Sub

    ''' <summary>
    ''' Counts progress steps, and the count has to match the ProgressWindowMoveForward calls. Each
    ''' single-sheet report counts one, the quick report one plus one per input, and input graphs
    ''' one per input. A summary, a quick report with 3 inputs and a tornado give 1 + 4 + 1 = 6.
    ''' </summary>
    Private Function NumberOfReportsToCreate() As Integer
        Dim total As Integer = 0
        If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.SummaryReport Then
            total = total + 1
        End If
        If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.QuickReport Then
            total = total + 1 + m_InputsAnalyzed.Count
        End If
        If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.PercentilesGraph Then
            total = total + 1
        End If
        If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.PercentChangeGraph Then
            total = total + 1
        End If
        If m_Settings.IncludedReports And (AdvSensitivityAnalysisSetup.ReportType.InputGraphs Or AdvSensitivityAnalysisSetup.ReportType.BoxWhiskerPlot) Then
            total = total + m_InputsAnalyzed.Count
        End If
        If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.Tornado Then
            total = total + 1
        End If
        Return total
    End Function

    ''' <summary>
    ''' maxRange ends as the smallest minimum and minRange as the largest maximum across
    ''' simulations, so their difference is the output's overall span. Simulations spanning 10 to 50
    ''' and 20 to 80 give 80 - 10 = 70. A NaN or infinite span falls back to 0.
    ''' </summary>
    Private Sub SetOutputNumberFormatter(p_OutputReference As SimulatedResultReference)
        Dim maxRange As Double = Double.PositiveInfinity
        Dim minRange As Double = Double.NegativeInfinity
        For cntValue = 0 To m_SimulationsInfo.Length - 1
            Dim min As Double = m_Context.SimulationResults.SimulatedResult(p_OutputReference, cntValue).Statistic(DistributionStatistic.Minimum)
            Dim max As Double = m_Context.SimulationResults.SimulatedResult(p_OutputReference, cntValue).Statistic(DistributionStatistic.Maximum)
            If min < maxRange Then
                maxRange = min
            End If
            If max > minRange Then
                minRange = max
            End If
        Next
        Dim deltaRange As Double = minRange - maxRange
        If Double.IsInfinity(deltaRange) OrElse Double.IsNaN(deltaRange) Then
            deltaRange = 0
        End If
        m_OutputNumberFormatter = NumberFormatterForCell(m_Settings.CellToMonitor, deltaRange)
    End Sub

    ''' <summary>
    ''' Parses the cell's Excel number format into its category and currency placement, then builds
    ''' a formatter for values spread over p_DistributiedRange. NaN means no range was given.
    ''' </summary>
    Private Function NumberFormatterForCell(p_Cell As Excel.Range, Optional p_DistributiedRange As Double = Double.NaN) As Core.DistributionNumberFormatter
        Dim excelNumberFormat As String = p_Cell.NumberFormat.ToString
        Dim parsedNumberFormat As ParsedExcelNumberFormat = New ParsedExcelNumberFormat(excelNumberFormat)
        Return New DistributionNumberFormatter(m_Context, p_DistributiedRange, parsedNumberFormat.Category, parsedNumberFormat.CurrencySymbol, parsedNumberFormat.CurrencySymbolAfterText)
    End Function

    ''' <summary>
    ''' One row per simulation, giving where the input is, its test value and a fixed set of output
    ''' statistics. Row 0 holds the two section headings, row 1 the column headings, and data starts
    ''' at row 2. Columns 0 to 5 describe the input and column 6 onward the output, which is where
    ''' the divider of 6 goes.
    ''' </summary>
    Private Sub CreateSummaryReport(p_OutputReference As SimulatedResultReference, p_OutputName As String)
        UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingSummaryReport"))
        Dim reportSheet As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_Summary_Worksheet"))

        reportSheet.ApplyDefaults()
        reportSheet.AddHeaderRange(m_StringServer.ResourceString("Report_Summary_Title"), SVGButtonImage.ReportWorksheetReportEq, New String() {
                              m_StringServer.ResourceString("ReportHeaderInfo_Output") & vbTab & p_OutputName,
                              m_StringServer.ResourceString("ReportHeaderInfo_InputsAnalyzed") & vbTab & m_InputsAnalyzed.Count,
                              m_StringServer.ResourceString("ReportHeaderInfo_Simulations") & vbTab & m_SimulationsInfo.Length
          })
        reportSheet.AddSpacingColumn()
        ' The 5th and 95th percentiles always have columns. A tracked percentile other than those
        ' two adds one more column at the end.
        Dim includePercentileStat As Boolean = m_Settings.TrackingStatistic = DistributionStatistic.Percentile AndAlso m_Settings.TrackingStatisticPercentile <> 0.05 AndAlso m_Settings.TrackingStatisticPercentile <> 0.95
        Dim rows As Integer = 2 + m_SimulationsInfo.Length
        Dim columns As Integer = 17 + If(includePercentileStat, 1, 0)
        Dim reportData(rows - 1, columns - 1) As Object
        Dim numberFormatRanges As New List(Of Tuple(Of Integer, Integer, Integer, Integer, String)) 'First item: Row number of top cell, second: Column number of top cell, third: Number of rows spanned, fourth: Number of columns spanned, fifth: Value of number format
        ' The test values of each input (column 5) get that input's number format over its block
        ' of rows; row numbers are shifted by the two heading rows.
        For cntInput = 0 To m_InputsAnalyzed.Count - 1
            Dim inputNumberFormat As String = m_InputsAnalyzed(cntInput).ExcelNumberFormat
            Dim rowNumber As Integer = 2 + m_InputsAnalyzed(cntInput).FirstSimulationIndex
            Dim columnNumber As Integer = 5
            Dim rowsSpanned As Integer = m_InputsAnalyzed(cntInput).NumberOfSteps
            Dim columnsSpanned As Integer = 1
            numberFormatRanges.Add(New Tuple(Of Integer, Integer, Integer, Integer, String)(rowNumber, columnNumber, rowsSpanned, columnsSpanned, inputNumberFormat))
        Next

        ' Each statistic column gets the output formatter's format for that statistic, from row 2
        ' down through every simulation.
        Dim placeStatisticInformation = Sub(p_ColumnIndex As Integer, p_Statistic As DistributionStatistic)
                                            numberFormatRanges.Add(New Tuple(Of Integer, Integer, Integer, Integer, String)(2, p_ColumnIndex, m_SimulationsInfo.Length, 1, m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, p_Statistic)))
                                        End Sub
        placeStatisticInformation(6, DistributionStatistic.Mean)
        placeStatisticInformation(7, DistributionStatistic.Minimum)
        placeStatisticInformation(8, DistributionStatistic.Maximum)
        placeStatisticInformation(9, DistributionStatistic.Median)
        placeStatisticInformation(10, DistributionStatistic.Mode)
        placeStatisticInformation(11, DistributionStatistic.StdDeviation)
        placeStatisticInformation(12, DistributionStatistic.Variance)
        placeStatisticInformation(13, DistributionStatistic.Skewness)
        placeStatisticInformation(14, DistributionStatistic.Kurtosis)
        placeStatisticInformation(15, DistributionStatistic.Percentile)
        placeStatisticInformation(16, DistributionStatistic.Percentile)
        If includePercentileStat Then
            placeStatisticInformation(17, DistributionStatistic.Percentile)
        End If

        reportData(0, 0) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Input")
        reportData(0, 6) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Output", p_OutputName)
        reportData(1, 0) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Name")
        reportData(1, 1) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Book")
        reportData(1, 2) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Sheet")
        reportData(1, 3) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Cell")
        reportData(1, 4) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Analysis")
        reportData(1, 5) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Value")
        reportData(1, 6) = m_Context.EnumString(DistributionStatistic.Mean)
        reportData(1, 7) = m_Context.EnumString(DistributionStatistic.Minimum)
        reportData(1, 8) = m_Context.EnumString(DistributionStatistic.Maximum)
        reportData(1, 9) = m_Context.EnumString(DistributionStatistic.Median)
        reportData(1, 10) = m_Context.EnumString(DistributionStatistic.Mode)
        reportData(1, 11) = m_Context.EnumString(DistributionStatistic.StdDeviation)
        reportData(1, 12) = m_Context.EnumString(DistributionStatistic.Variance)
        reportData(1, 13) = m_Context.EnumString(DistributionStatistic.Skewness)
        reportData(1, 14) = m_Context.EnumString(DistributionStatistic.Kurtosis)
        reportData(1, 15) = FormatUtil.FormatPercentileLabel(0.05)
        reportData(1, 16) = FormatUtil.FormatPercentileLabel(0.95)
        If includePercentileStat Then
            reportData(1, 17) = FormatUtil.FormatPercentileLabel(m_Settings.TrackingStatisticPercentile)
        End If

        ' Data row r + 2 holds simulation r, so the table keeps the run order and inputs appear in
        ' contiguous blocks.
        For cntReportRow = 0 To m_SimulationsInfo.Length - 1

            Dim simulationResult As SimulatedResult = m_Context.SimulationResults.SimulatedResult(p_OutputReference, cntReportRow)
            reportData(2 + cntReportRow, 0) = m_SimulationsInfo(cntReportRow).ResolvedInputName
            reportData(2 + cntReportRow, 1) = CType(m_SimulationsInfo(cntReportRow).SingleInput.Cell.Worksheet.Parent, Excel.Workbook).Name
            reportData(2 + cntReportRow, 2) = m_SimulationsInfo(cntReportRow).SingleInput.Cell.Worksheet.Name
            reportData(2 + cntReportRow, 3) = m_SimulationsInfo(cntReportRow).SingleInput.Cell.Address(False, False, Excel.XlReferenceStyle.xlA1, System.Reflection.Missing.Value)
            reportData(2 + cntReportRow, 4) = m_SimulationsInfo(cntReportRow).AnalysisName
            reportData(2 + cntReportRow, 5) = DoubleToExcel(m_SimulationsInfo(cntReportRow).TestValue)
            reportData(2 + cntReportRow, 6) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.Mean))
            reportData(2 + cntReportRow, 7) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.Minimum))
            reportData(2 + cntReportRow, 8) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.Maximum))
            reportData(2 + cntReportRow, 9) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.Median))
            reportData(2 + cntReportRow, 10) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.Mode))
            reportData(2 + cntReportRow, 11) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.StdDeviation))
            reportData(2 + cntReportRow, 12) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.Variance))
            reportData(2 + cntReportRow, 13) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.Skewness))
            reportData(2 + cntReportRow, 14) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.Kurtosis))
            reportData(2 + cntReportRow, 15) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.Percentile, 0.05))
            reportData(2 + cntReportRow, 16) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.Percentile, 0.95))
            If includePercentileStat Then
                reportData(2 + cntReportRow, 17) = DoubleToExcel(simulationResult.Statistic(DistributionStatistic.Percentile, m_Settings.TrackingStatisticPercentile))
            End If
        Next

        ' Columns 5 through the last statistic column are right-aligned, below the heading rows.
        Dim rightAlignedColumns As New List(Of Tuple(Of Integer, Integer))(New Tuple(Of Integer, Integer)() {New Tuple(Of Integer, Integer)(5, If(includePercentileStat, 17, 16))})

        Dim tableRange As Excel.Range = Nothing
        PutSummaryTableOntoReport(reportSheet, reportData, 6, numberFormatRanges, rightAlignedColumns, tableRange)

        ' tableRange is filled by PutSummaryTableOntoReport through its ByRef argument.
        tableRange.Columns.AutoFit()
        ProgressWindowMoveForward(1)
    End Sub

    ''' <summary>
    ''' Puts the percent-change chart at the top and the ranked summary table below it. The chart
    ''' rows are reserved before the table is written so the table starts beneath them. The chart is
    ''' drawn afterwards at the reserved cell, and its data table goes below the summary table.
    ''' </summary>
    Private Sub CreateSummaryQuickReport(p_OutputReference As SimulatedResultReference, p_OutputName As String, p_MonitoredStatisticName As String)
        UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingSummaryQR"))
        Dim reportSheet As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_SummaryQR_Worksheet"))

        reportSheet.ApplyDefaults()
        reportSheet.AddHeaderRange(m_StringServer.ResourceString("Report_SummaryQR_Title"), SVGButtonImage.ReportWorksheetReportEq, New String() {
                              m_StringServer.ResourceString("ReportHeaderInfo_Output") & vbTab & p_OutputName,
                              m_StringServer.ResourceString("ReportHeaderInfo_InputsAnalyzed") & vbTab & m_InputsAnalyzed.Count,
                              m_StringServer.ResourceString("ReportHeaderInfo_Simulations") & vbTab & m_SimulationsInfo.Length
          })
        reportSheet.AddSpacingColumn()

        Dim pctChangeData As List(Of Tuple(Of String, Tuple(Of Double, Double)())) = PercentChangeGraphData()

        Dim pctChangeStartCell As Excel.Range = Nothing
        If pctChangeData.Count > 0 Then
            pctChangeStartCell = reportSheet.CurrentCell
            reportSheet.AddSeparatorRows(NUMBER_OF_ROWS_FOR_GRAPH)
        End If

        Dim dividerIndex As Integer
        Dim numberFormatRanges As List(Of Tuple(Of Integer, Integer, Integer, Integer, String)) = Nothing 'First item: Row number of top cell, second: Column number of top cell, third: Number of rows spanned, fourth: Number of columns spanned, fifth: Value of number format
        Dim rightAlignedColumns As List(Of Tuple(Of Integer, Integer)) = Nothing 'First item: Starting index of columns to right align, second: Ending index of columns to right align (note that column indexing is zero-based)

        Dim summaryTable(,) As Object = CreateSummaryTableForQuickReport(p_OutputReference, p_MonitoredStatisticName, dividerIndex, numberFormatRanges, rightAlignedColumns)
        Dim tableRange As Excel.Range = Nothing
        PutSummaryTableOntoReport(reportSheet, summaryTable, dividerIndex, numberFormatRanges, rightAlignedColumns, tableRange)

        Dim pctChangeRange As Excel.Range = Nothing
        If pctChangeData.Count > 0 Then
            CreatePercentChangeChart(reportSheet, pctChangeStartCell, p_OutputName, p_MonitoredStatisticName, pctChangeData, pctChangeRange)
        End If

        ' AutoFit covers the bounding rectangle of the summary table and the chart's data table.
        ' With no chart data, pctChangeRange stays Nothing and only the table is fitted.
        MergeRangesIntoRectangle(tableRange, pctChangeRange).Columns.AutoFit()
        ProgressWindowMoveForward(1)

    End Sub

    ''' <summary>
    ''' Writes a 2D array at the sheet's current cell, with two merged heading sections split at
    ''' p_DividerPosition, then applies number formats and right alignment block by block. Row and
    ''' column numbers in p_NumberFormatFields and p_RightAlignedColumns are zero-based offsets from
    ''' the table's top-left cell, and alignment starts at row 2, below the headings. Values are
    ''' written last, and the written range is returned through p_TableRange.
    ''' </summary>
    Private Sub PutSummaryTableOntoReport(p_ReportPage As ExcelReportWorksheet, p_TableValues As Object(,), p_DividerPosition As Integer, p_NumberFormatFields As List(Of Tuple(Of Integer, Integer, Integer, Integer, String)), p_RightAlignedColumns As List(Of Tuple(Of Integer, Integer)), ByRef p_TableRange As Excel.Range)
        Dim tableRange As Excel.Range = XLRange.Resize(p_ReportPage.CurrentCell, p_TableValues.GetLength(0), p_TableValues.GetLength(1))

        p_ReportPage.FormatTable(tableRange, True, 2, 0, True)
        ' Moves past the table plus one blank row, so whatever is added next doesn't touch it.
        p_ReportPage.AdvanceCurrentCell(p_TableValues.GetLength(0) + 1)
        ' Draws a thin vertical line after the input columns.
        XLRange.Resize(tableRange, p_NewColumnSize:=p_DividerPosition).Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlThin
        Dim inputColumnHeaderCell As Excel.Range = XLRange.Resize(tableRange, p_NewRowSize:=1, p_NewColumnSize:=p_DividerPosition)
        inputColumnHeaderCell.Merge()
        inputColumnHeaderCell.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        Dim outputColumnHeaderCell As Excel.Range = XLRange.Offset(XLRange.Resize(tableRange, 1, p_TableValues.GetLength(1) - p_DividerPosition), p_ColumnOffset:=p_DividerPosition)
        outputColumnHeaderCell.Merge()
        outputColumnHeaderCell.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

        For Each rangeInfo In p_NumberFormatFields
            Dim rowNumber As Integer = rangeInfo.Item1
            Dim columnNumber As Integer = rangeInfo.Item2
            Dim numRows As Integer = rangeInfo.Item3
            Dim numColumns As Integer = rangeInfo.Item4
            Dim numberFormat As String = rangeInfo.Item5
            XLRange.Offset(XLRange.Resize(tableRange, numRows, numColumns), rowNumber, columnNumber).NumberFormat = numberFormat
        Next

        For Each elem In p_RightAlignedColumns
            Dim rowNumber As Integer = 2
            Dim numRows As Integer = p_TableValues.GetLength(0) - 2
            Dim columnNumber As Integer = elem.Item1
            Dim numColumns As Integer = elem.Item2 - elem.Item1 + 1 'first column of elem to last corresponds to index number to number of columns, use list of 'not included index to number of columns for percentile columns (included in the end)
            XLRange.Offset(XLRange.Resize(tableRange, numRows, numColumns), rowNumber, columnNumber).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
        Next

        tableRange.Value2 = p_TableValues
        p_TableRange = tableRange
    End Sub

    ''' <summary>
    ''' Builds the quick report's table: four input columns and four output columns, with rows
    ''' sorted from the highest tracked value to the lowest. The tracked statistic takes the place
    ''' of Mean, Minimum or Maximum when it is one of those; otherwise it takes the last slot,
    ''' StdDeviation.
    ''' </summary>
    Private Function CreateSummaryTableForQuickReport(p_OutputReference As SimulatedResultReference, p_MonitoredStatisticName As String, ByRef p_DivideAfterColumns As Integer, ByRef p_NumberFormatRanges As List(Of Tuple(Of Integer, Integer, Integer, Integer, String)), ByRef p_RightAlignedColumns As List(Of Tuple(Of Integer, Integer))) As Object(,)
        'First item: Row number of top cell, second: Column number of top cell, third: Number of rows spanned, fourth: Number of columns spanned, fifth: Value of number format
        'First item: Starting index of columns to right align, second: Ending index of columns to right align (note that column indexing is zero-based)
        p_DivideAfterColumns = 4

        'Retrieve input, output, and output statistic information from p_OutputReference and the object's member variables
        Dim simValues(m_SimulationsInfo.Length - 1)() As Object

        Dim statisticsToInclude() As DistributionStatistic? = {DistributionStatistic.Mean, DistributionStatistic.Minimum, DistributionStatistic.Maximum, DistributionStatistic.StdDeviation}

        'Retrieve informtation regarding the monitored statistic
        Dim indexOfStatisticA As Integer = 3 'When monitoring a statistic that we're not currently retrieving, place its value in the last position
        Dim statisticAIndex As DistributionStatistic? = m_Settings.TrackingStatistic
        ' Only the first three slots are tested, so any other tracked statistic leaves
        ' indexOfStatisticA at 3. Tracking Maximum sets slot 2 to Nothing, so column 6 shows the
        ' tracked value under p_MonitoredStatisticName.
        For cntTestStatistic = 0 To 2
            If statisticAIndex = statisticsToInclude(cntTestStatistic) Then
                indexOfStatisticA = cntTestStatistic
            End If
        Next
        statisticsToInclude(indexOfStatisticA) = Nothing

        'The array of statistics to include, stored as column headers in this code
        Dim reportColumnHeadings() As Object = {m_StringServer.ResourceString("Report_SummaryQR_ColumnHeader_Name"), m_StringServer.ResourceString("Report_SummaryQR_ColumnHeader_Book"),
                                            m_StringServer.ResourceString("Report_SummaryQR_ColumnHeader_Analysis"), m_StringServer.ResourceString("Report_SummaryQR_ColumnHeader_Value"),
                                            Nothing, Nothing, Nothing, Nothing, "Sort", "IsDate"}

        'The names for the statistics come from the statisticsToInclude array that was manipulated earlier
        For cntStatistic = 0 To 3
            ' A Nothing slot marks the tracked statistic and takes its display name.
            reportColumnHeadings(4 + cntStatistic) = If(statisticsToInclude(cntStatistic).HasValue, m_Context.EnumString(statisticsToInclude(cntStatistic).Value), p_MonitoredStatisticName)
        Next

        ' Cycle through each analysis so that the information can be saved. Each analysis is saved as a variable of type object() and is stored for later use
        ' regardless of what kind of information is being saved for that analysis
        For cntAnalysis = 0 To m_SimulationsInfo.Length - 1

            Dim simResult As SimulatedResult = m_Context.SimulationResults.SimulatedResult(p_OutputReference, cntAnalysis)
            ' Ten entries per row: 0 to 3 are input columns, 4 to 7 output columns, 8 the tracked
            ' value used as the sort key, and 9 the input's number format. Only the first eight go
            ' onto the sheet.
            Dim simValue(9) As Object
            Dim inputName As String = m_SimulationsInfo(cntAnalysis).ResolvedInputName

            If String.IsNullOrWhiteSpace(inputName) Then
                inputName = m_SimulationsInfo(cntAnalysis).SingleInput.Cell.Address(False, False, Excel.XlReferenceStyle.xlA1, System.Reflection.Missing.Value)
            End If

            simValue(0) = inputName
            simValue(1) = CType(m_SimulationsInfo(cntAnalysis).SingleInput.Cell.Worksheet.Parent, Excel.Workbook).Name
            simValue(2) = m_SimulationsInfo(cntAnalysis).AnalysisName
            simValue(3) = DoubleToExcel(m_SimulationsInfo(cntAnalysis).TestValue)

            Dim monitoredOutput As Double = m_SimulationsInfo(cntAnalysis).Result
            For cntStatistic = 0 To 3
                ' The tracked slot uses the stored Result instead of computing the statistic
                ' again.
                simValue(4 + cntStatistic) = DoubleToExcel(If(statisticsToInclude(cntStatistic).HasValue, simResult.Statistic(CType(statisticsToInclude(cntStatistic), DistributionStatistic)), monitoredOutput))
            Next
            simValue(8) = monitoredOutput
            simValue(9) = m_SimulationsInfo(cntAnalysis).InputExcelNumberFormat

            simValues(cntAnalysis) = simValue
        Next

        'Sorts the array of analyses in descending order by the monitored output
        simValues = simValues.OrderBy(Function(r) -CType(r(8), Double)).ToArray
        ' Two heading rows plus one row per simulation, in eight columns; the divider after column
        ' 4 matches p_DivideAfterColumns.
        Dim summaryTable(simValues.Length + 1, 7) As Object

        summaryTable(0, 0) = m_StringServer.ResourceString("Report_SummaryQR_ColumnHeader_InputsRankedBy", p_MonitoredStatisticName)
        summaryTable(0, 4) = m_StringServer.ResourceString("Report_SummaryQR_ColumnHeader_Output")

        For cntColumn = 0 To 7
            summaryTable(1, cntColumn) = reportColumnHeadings(cntColumn)
        Next

        For cntRow = 0 To simValues.Length - 1
            For cntColumn = 0 To 7
                summaryTable(2 + cntRow, cntColumn) = simValues(cntRow)(cntColumn)
            Next
        Next

        'Build the p_NumberFormatRanges argument for PutSummaryTableOntoReport
        p_NumberFormatRanges = New List(Of Tuple(Of Integer, Integer, Integer, Integer, String))

        'Number format ranges need to be set for each cell that may contain a date
        For cntRow = 0 To simValues.Length - 1
            ' Sorting mixes the inputs, so each row's test value gets its own one-cell number
            ' format from entry 9 instead of one block per input.
            Dim inputNumberFormat As String = simValues(cntRow)(9)
            Dim rowNumber As Integer = 2 + cntRow
            Dim columnNumber As Integer = 3
            Dim rowsSpanned As Integer = 1
            Dim columnsSpanned As Integer = 1
            p_NumberFormatRanges.Add(New Tuple(Of Integer, Integer, Integer, Integer, String)(rowNumber, columnNumber, rowsSpanned, columnsSpanned, inputNumberFormat))
        Next

        For cntNumCol = 0 To 3
            ' If with two arguments returns the slot when it has a value and the tracked statistic
            ' when it is Nothing.
            Dim outputNumberFormat As String = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, If(statisticsToInclude(cntNumCol), m_Settings.TrackingStatistic))
            Dim rowNumber As Integer = 2
            Dim columnNumber As Integer = 4 + cntNumCol
            Dim rowsSpanned As Integer = simValues.Length
            Dim columnsSpanned As Integer = 1
            p_NumberFormatRanges.Add(New Tuple(Of Integer, Integer, Integer, Integer, String)(rowNumber, columnNumber, rowsSpanned, columnsSpanned, outputNumberFormat))
        Next

        'Corrects the values that need to be right-aligned
        p_RightAlignedColumns = New List(Of Tuple(Of Integer, Integer))(New Tuple(Of Integer, Integer)() {New Tuple(Of Integer, Integer)(3, 7)})

        Return summaryTable
    End Function

    ''' <summary>
    ''' Plots the tracked statistic against percentile, only for inputs varied by distribution
    ''' percentiles. Each input's pairs are sorted by percentile, because tuple comparison looks at
    ''' Item1 first. When no input qualifies, a message is written instead of a chart, but the step
    ''' still counts for progress.
    ''' </summary>
    Private Sub CreatePercentileGraphReport(p_OutputName As String, p_MonitoredStatisticName As String)
        UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingPercentileGraph"))

        Dim percentages As New List(Of Tuple(Of String, Tuple(Of Double, Double)())) 'The "Item1" tuples in each pair is the input's name, the item2 tuples are the pairs of (percentile, monitored statistic value) that are then used to create the chart

        For Each inputInfo As SimulationInputInfo In m_InputsAnalyzed
            If inputInfo.Group.InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.DistributionBasedInput AndAlso inputInfo.Group.VariationMethod = AdvSensitivityAnalysisSetup.VariationMethodEnum.DistributionPercentiles Then
                'If the input is distribution-based and percentile variation is used for its set of analyses, then add this to the percentages list. Percentile information will be indicated on the report
                Dim inputName As String = inputInfo.ResolvedInputName
                Dim firstSimulationIndex As Integer = inputInfo.FirstSimulationIndex
                Dim numSteps As Integer = inputInfo.NumberOfSteps
                Dim ptc(numSteps - 1) As Tuple(Of Double, Double)

                For cntStep = 0 To numSteps - 1
                    Dim percentile As Double = inputInfo.Group.VariationValues(cntStep)
                    Dim monitoredValue As Double = m_SimulationsInfo(firstSimulationIndex + cntStep).Result
                    ptc(cntStep) = New Tuple(Of Double, Double)(percentile, monitoredValue)
                Next
                Array.Sort(ptc)
                percentages.Add(New Tuple(Of String, Tuple(Of Double, Double)())(inputName, ptc))
            End If
        Next

        Dim reportSheet As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_PercentileGraph_Worksheet"))

        reportSheet.ApplyDefaults()
        reportSheet.AddHeaderRange(m_StringServer.ResourceString("Report_PercentileGraph_Title"), SVGButtonImage.ReportWorksheetReportEq, New String() {
                              m_StringServer.ResourceString("ReportHeaderInfo_Output") & vbTab & p_OutputName,
                              m_StringServer.ResourceString("ReportHeaderInfo_InputsAnalyzed") & vbTab & m_InputsAnalyzed.Count,
                              m_StringServer.ResourceString("ReportHeaderInfo_InputsInThisGraph") & vbTab & percentages.Count,
                              m_StringServer.ResourceString("ReportHeaderInfo_Simulations") & vbTab & m_SimulationsInfo.Length
          })
        reportSheet.AddSpacingColumn()

        If percentages.Count = 0 Then
            reportSheet.CurrentCell.Value2 = m_StringServer.ResourceString("Report_PercentileGraph_Message_NoInputs")
        Else
            Dim chartCell As Excel.Range = reportSheet.CurrentCell
            ' Chart rows are reserved first; the chart's data table is then written below them and
            ' the chart anchored at chartCell.
            reportSheet.AddSeparatorRows(NUMBER_OF_ROWS_FOR_GRAPH)

            Dim tableCells As Excel.Range = Nothing
            CreatePercentileChart(reportSheet, chartCell, p_OutputName, p_MonitoredStatisticName, percentages, tableCells)
            tableCells.Columns.AutoFit()
        End If
        ProgressWindowMoveForward(1)

    End Sub

    ''' <summary>
    ''' Same layout as the percentile graph, fed by PercentChangeGraphData. Inputs without a usable
    ''' base value are left out, and the header reports how many made it into the graph.
    ''' </summary>
    Private Sub CreatePercentChangeGraphReport(p_OutputName As String, p_MonitoredStatisticName As String)
        UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingPercentChangeGraph"))

        'First item: input'sName, second: list of (percent change from base, monitored statistic value). Note that percent change is used rather than analysis value so that the Y-axis is consistent amongst different variables
        Dim percentages As List(Of Tuple(Of String, Tuple(Of Double, Double)())) = PercentChangeGraphData()

        Dim reportSheet As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_PercentChangeGraph_Worksheet"))

        reportSheet.ApplyDefaults()
        reportSheet.AddHeaderRange(m_StringServer.ResourceString("Report_PercentChangeGraph_Title"), SVGButtonImage.ReportWorksheetReportEq, New String() {
                              m_StringServer.ResourceString("ReportHeaderInfo_Output") & vbTab & p_OutputName,
                              m_StringServer.ResourceString("ReportHeaderInfo_InputsAnalyzed") & vbTab & m_InputsAnalyzed.Count,
                              m_StringServer.ResourceString("ReportHeaderInfo_InputsInThisGraph") & vbTab & percentages.Count,
                              m_StringServer.ResourceString("ReportHeaderInfo_Simulations") & vbTab & m_SimulationsInfo.Length
          })
        reportSheet.AddSpacingColumn()

        If percentages.Count = 0 Then
            reportSheet.CurrentCell.Value2 = m_StringServer.ResourceString("Report_PercentChangeGraph_Message_NoInputs")
        Else
            Dim chartCell As Excel.Range = reportSheet.CurrentCell
            reportSheet.AddSeparatorRows(NUMBER_OF_ROWS_FOR_GRAPH)

            Dim tableCells As Excel.Range = Nothing
            CreatePercentChangeChart(reportSheet, chartCell, p_OutputName, p_MonitoredStatisticName, percentages, tableCells)

            tableCells.Columns.AutoFit()
        End If
        ProgressWindowMoveForward(1)
    End Sub

    Private Function PercentChangeGraphData() As List(Of Tuple(Of String, Tuple(Of Double, Double)())) 'First item: input's name, second: list of (percent change from base, monitored statistic value). Note that percent change is used rather than analysis value so that the Y-axis is consistent amongst different variables
        ' Only inputs with a base that is neither NaN nor zero are included, since the change is
        ' the test value divided by the base, minus 1. Base 200 and test value 220 give 0.1. Each
        ' input's pairs are sorted by change.
        Dim percentages As New List(Of Tuple(Of String, Tuple(Of Double, Double)()))

        For Each inputInfo As SimulationInputInfo In m_InputsAnalyzed
            If Double.IsNaN(inputInfo.ResolvedBaseValue) = False AndAlso inputInfo.ResolvedBaseValue <> 0 Then
                Dim inputName As String = inputInfo.ResolvedInputName
                Dim baseValue As Double = inputInfo.ResolvedBaseValue
                Dim firstSimulationIndex As Integer = inputInfo.FirstSimulationIndex
                Dim numSteps As Integer = inputInfo.NumberOfSteps
                Dim ptc(numSteps - 1) As Tuple(Of Double, Double)

                For cntStep = 0 To numSteps - 1
                    Dim percentChangeFromBase As Double = m_SimulationsInfo(firstSimulationIndex + cntStep).TestValue / baseValue - 1
                    Dim monitoredValue As Double = m_SimulationsInfo(firstSimulationIndex + cntStep).Result
                    ptc(cntStep) = New Tuple(Of Double, Double)(percentChangeFromBase, monitoredValue)
                Next
                Array.Sort(ptc)
                percentages.Add(New Tuple(Of String, Tuple(Of Double, Double)())(inputName, ptc))
            End If
        Next
        Return percentages
    End Function

    ''' <summary>
    ''' One sheet per input. Each has a chart area on top (the output's cumulative curves across the
    ''' input's steps) and a table of the steps with mean, minimum, maximum, 5th and 95th
    ''' percentiles and standard deviation. Blank input names fall back to the cell address, which
    ''' also names the sheet.
    ''' </summary>
    Private Sub CreateInputGraphsQuickReport(p_OutputReference As SimulatedResultReference, p_OutputName As String, p_MonitoredStatisticName As String)
        For Each inputInfo As SimulationInputInfo In m_InputsAnalyzed
            Dim inputName As String = inputInfo.ResolvedInputName
            If String.IsNullOrWhiteSpace(inputName) Then
                inputName = inputInfo.AnalysisInput.Cell.Address(False, False, Excel.XlReferenceStyle.xlA1, System.Reflection.Missing.Value)
            End If
            Dim firstSimulationIndex As Integer = inputInfo.FirstSimulationIndex
            Dim numSteps As Integer = inputInfo.NumberOfSteps
            Dim variationInfoName As String = inputInfo.Group.VariationSummary
            Dim inputNumberFormat As String = inputInfo.ExcelNumberFormat
            Dim resolvedBase As Double = inputInfo.ResolvedBaseValue
            ' The base is formatted with the input's own formatter, so it reads like the test
            ' values.
            Dim resolvedBaseName As String = inputInfo.NumberFormatter.FormatDistributedValue(resolvedBase, False, True)

            UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingInputQR", inputName))
            Dim reportSheet As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_InputQR_Worksheet", inputName))

            reportSheet.ApplyDefaults()
            reportSheet.AddHeaderRange(m_StringServer.ResourceString("Report_InputQR_Title"), SVGButtonImage.ReportWorksheetReportEq, New String() {
                                  m_StringServer.ResourceString("ReportHeaderInfo_Output") & vbTab & p_OutputName,
                                  m_StringServer.ResourceString("ReportHeaderInfo_Input") & vbTab & inputName,
                                  m_StringServer.ResourceString("ReportHeaderInfo_TypeOfAnalysis") & vbTab & variationInfoName,
                                  m_StringServer.ResourceString("ReportHeaderInfo_NumberOfSteps") & vbTab & numSteps,
                                  m_StringServer.ResourceString("ReportHeaderInfo_BaseValue") & vbTab & resolvedBaseName
              })
            reportSheet.AddSpacingColumn()

            Dim chartCell As Excel.Range = reportSheet.CurrentCell
            reportSheet.AddSeparatorRows(NUMBER_OF_ROWS_FOR_GRAPH)

            ' Two heading rows plus one row per step. Columns 0 and 1 describe the input and 2 to
            ' 7 the output, hence a divider of 2.
            Dim summaryTable(numSteps + 1, 7) As Object

            Dim numberFormatRanges As New List(Of Tuple(Of Integer, Integer, Integer, Integer, String)) 'First item: Row number of top cell, second: Column number of top cell, third: Number of rows spanned, fourth: Number of columns spanned, fifth: Value of number format
            Dim rightAlignedColumns As List(Of Tuple(Of Integer, Integer)) = Nothing

            ' The test-value column gets the input's number format; the output columns get the
            ' formats added just below.
            numberFormatRanges.Add(New Tuple(Of Integer, Integer, Integer, Integer, String)(2, 1, numSteps, 1, inputNumberFormat))

            Dim placeStatisticInformation = Sub(p_ColumnIndex As Integer, p_Statistic As DistributionStatistic)
                                                numberFormatRanges.Add(New Tuple(Of Integer, Integer, Integer, Integer, String)(2, p_ColumnIndex, numSteps, 1, m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, p_Statistic)))
                                            End Sub
            placeStatisticInformation(2, DistributionStatistic.Mean)
            placeStatisticInformation(3, DistributionStatistic.Minimum)
            placeStatisticInformation(4, DistributionStatistic.Maximum)
            placeStatisticInformation(5, DistributionStatistic.Percentile)
            placeStatisticInformation(6, DistributionStatistic.Percentile)
            placeStatisticInformation(7, DistributionStatistic.StdDeviation)

            summaryTable(0, 0) = m_StringServer.ResourceString("Report_InputQR_ColumnHeader_Input")
            summaryTable(0, 2) = m_StringServer.ResourceString("Report_InputQR_ColumnHeader_Output")
            summaryTable(1, 0) = m_StringServer.ResourceString("Report_InputQR_ColumnHeader_Analysis")
            summaryTable(1, 1) = m_StringServer.ResourceString("Report_InputQR_ColumnHeader_Value")
            summaryTable(1, 2) = m_Context.EnumString(DistributionStatistic.Mean)
            summaryTable(1, 3) = m_Context.EnumString(DistributionStatistic.Minimum)
            summaryTable(1, 4) = m_Context.EnumString(DistributionStatistic.Maximum)
            summaryTable(1, 5) = FormatUtil.FormatPercentileLabel(0.05)
            summaryTable(1, 6) = FormatUtil.FormatPercentileLabel(0.95)
            summaryTable(1, 7) = m_Context.EnumString(DistributionStatistic.StdDeviation)

            For cntTestValue = 0 To numSteps - 1
                Dim simResult As SimulatedResult = m_Context.SimulationResults.SimulatedResult(p_OutputReference, firstSimulationIndex + cntTestValue)
                summaryTable(2 + cntTestValue, 0) = m_SimulationsInfo(firstSimulationIndex + cntTestValue).AnalysisName
                summaryTable(2 + cntTestValue, 1) = DoubleToExcel(m_SimulationsInfo(firstSimulationIndex + cntTestValue).TestValue)
                summaryTable(2 + cntTestValue, 2) = DoubleToExcel(simResult.Statistic(DistributionStatistic.Mean))
                summaryTable(2 + cntTestValue, 3) = DoubleToExcel(simResult.Statistic(DistributionStatistic.Minimum))
                summaryTable(2 + cntTestValue, 4) = DoubleToExcel(simResult.Statistic(DistributionStatistic.Maximum))
                summaryTable(2 + cntTestValue, 5) = DoubleToExcel(simResult.Statistic(DistributionStatistic.Percentile, 0.05))
                summaryTable(2 + cntTestValue, 6) = DoubleToExcel(simResult.Statistic(DistributionStatistic.Percentile, 0.95))
                summaryTable(2 + cntTestValue, 7) = DoubleToExcel(simResult.Statistic(DistributionStatistic.StdDeviation))
            Next

            rightAlignedColumns = New List(Of Tuple(Of Integer, Integer))(New Tuple(Of Integer, Integer)() {New Tuple(Of Integer, Integer)(1, 7)})

            Dim summaryTableRange As Excel.Range = Nothing
            PutSummaryTableOntoReport(reportSheet, summaryTable, 2, numberFormatRanges, rightAlignedColumns, summaryTableRange)

            Dim cumulativeOverlaidTable As Excel.Range = Nothing
            ' The chart is drawn after the table, so its cumulative data table is written below
            ' the summary table while the chart sits in the reserved rows above.
            CreateCumulativeOverlayChart(reportSheet, chartCell, firstSimulationIndex, numSteps, p_OutputReference, p_OutputName, p_MonitoredStatisticName, inputName, cumulativeOverlaidTable)

            MergeRangesIntoRectangle(summaryTableRange, cumulativeOverlaidTable).Columns.AutoFit()
            ProgressWindowMoveForward(1)

        Next
    End Sub

    ''' <summary>
    ''' One sheet per input, named after it. Chart space is reserved in a fixed order (input-output
    ''' chart, cumulative overlay, then box-whisker), depending on which flags are set. Each chart's
    ''' data table goes below all the reserved rows.
    ''' </summary>
    Private Sub CreateInputGraphsReport(p_OutputReference As SimulatedResultReference, p_OutputName As String, p_MonitoredStatisticName As String)
        For Each inputInfo In m_InputsAnalyzed
            Dim inputName As String = inputInfo.ResolvedInputName
            If String.IsNullOrWhiteSpace(inputName) Then
                inputName = inputInfo.AnalysisInput.Cell.Address(False, False, Excel.XlReferenceStyle.xlA1, System.Reflection.Missing.Value)
            End If
            Dim firstSimulationIndex As Integer = inputInfo.FirstSimulationIndex
            Dim numSteps As Integer = inputInfo.NumberOfSteps
            Dim inputNumberFormat As String = inputInfo.ExcelNumberFormat

            UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingInputGraphs", inputName))
            Dim reportSheet As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(inputName)

            reportSheet.ApplyDefaults()
            reportSheet.AddHeaderRange(m_StringServer.ResourceString("Report_InputGraphs_Title"), SVGButtonImage.ReportWorksheetReportEq, New String() {
                                  m_StringServer.ResourceString("ReportHeaderInfo_Output") & vbTab & p_OutputName,
                                  m_StringServer.ResourceString("ReportHeaderInfo_Input") & vbTab & inputName,
                                  m_StringServer.ResourceString("ReportHeaderInfo_NumberOfSteps") & vbTab & numSteps
              })
            reportSheet.AddSpacingColumn()

            Dim chartCellX As Excel.Range = Nothing
            Dim chartCellY As Excel.Range = Nothing
            Dim chartCellC As Excel.Range = Nothing
            If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.InputGraphs Then
                chartCellX = reportSheet.CurrentCell
                reportSheet.AddSeparatorRows(NUMBER_OF_ROWS_FOR_GRAPH)
                chartCellY = reportSheet.CurrentCell
                reportSheet.AddSeparatorRows(NUMBER_OF_ROWS_FOR_GRAPH)
            End If
            If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.BoxWhiskerPlot Then
                chartCellC = reportSheet.CurrentCell
                reportSheet.AddSeparatorRows(NUMBER_OF_ROWS_FOR_GRAPH)
            End If

            Dim xyTableRange As Excel.Range = Nothing
            Dim cumuOverlaidTableRange As Excel.Range = Nothing
            Dim boxWhiskerTableRange As Excel.Range = Nothing

            If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.InputGraphs Then
                CreateSimpleInputOutputChart(reportSheet, chartCellX, firstSimulationIndex, numSteps, p_OutputName, p_MonitoredStatisticName, inputName, inputNumberFormat, xyTableRange)
                CreateCumulativeOverlayChart(reportSheet, chartCellY, firstSimulationIndex, numSteps, p_OutputReference, p_OutputName, p_MonitoredStatisticName, inputName, cumuOverlaidTableRange)
            End If
            If m_Settings.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.BoxWhiskerPlot Then
                CreateBoxWhiskerChart(reportSheet, chartCellC, firstSimulationIndex, numSteps, p_OutputReference, p_OutputName, inputName, boxWhiskerTableRange)
            End If

            ' Ranges for charts that weren't requested stay Nothing, and MergeRangesIntoRectangle
            ' passes the other range through in that case.
            MergeRangesIntoRectangle(xyTableRange, MergeRangesIntoRectangle(cumuOverlaidTableRange, boxWhiskerTableRange)).Columns.AutoFit()
            ProgressWindowMoveForward(1)
        Next
    End Sub

    ''' <summary>
    ''' Reserves rows for the chart; CreateTornadoChart then writes the table below them and draws
    ''' the chart at the reserved cell.
    ''' </summary>
    Private Sub CreateTornadoReport(p_OutputName As String, p_MonitoredStatisticName As String)
        UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingTornado"))

        Dim reportSheet As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_Tornado_Worksheet"))

        reportSheet.ApplyDefaults()
        reportSheet.AddHeaderRange(m_StringServer.ResourceString("Report_Tornado_Title"), SVGButtonImage.ReportWorksheetReportEq, New String() {
                              m_StringServer.ResourceString("ReportHeaderInfo_Output") & vbTab & p_OutputName,
                              m_StringServer.ResourceString("ReportHeaderInfo_InputsAnalyzed") & vbTab & m_InputsAnalyzed.Count,
                              m_StringServer.ResourceString("ReportHeaderInfo_Simulations") & vbTab & m_SimulationsInfo.Length
          })
        reportSheet.AddSpacingColumn()

        Dim chartCell As Excel.Range = reportSheet.CurrentCell
        reportSheet.AddSeparatorRows(NUMBER_OF_ROWS_FOR_GRAPH)

        Dim tableCells As Excel.Range = Nothing
        CreateTornadoChart(reportSheet, chartCell, p_OutputName, p_MonitoredStatisticName, tableCells)
        tableCells.Columns.AutoFit()
        ProgressWindowMoveForward(1)
    End Sub


    ''' <summary>
    ''' Excel can't store NaN or infinity, so those become the text "#N/A"; other values pass
    ''' through as Double.
    ''' </summary>
    Private Function DoubleToExcel(p_Value As Double) As Object
        If Double.IsNaN(p_Value) OrElse Double.IsInfinity(p_Value) Then Return "#N/A"
        Return p_Value
    End Function

    ''' <summary>
    ''' Smallest rectangle on p_Range1's sheet that contains both ranges; a Nothing range yields the
    ''' other one. For A1:B3 and D2:E10, columns run from 1 to max(3, 6) - 1 = 5 and rows from 1 to
    ''' max(4, 11) - 1 = 10, giving A1:E10.
    ''' </summary>
    Private Function MergeRangesIntoRectangle(p_Range1 As Excel.Range, p_Range2 As Excel.Range) As Excel.Range
        If (p_Range1 Is Nothing) Then
            Return p_Range2
        ElseIf (p_Range2 Is Nothing) Then
            Return p_Range1
        Else
            Dim firstColumnNumber As Integer = Math.Min(p_Range1.Column, p_Range2.Column)
            Dim lastColumnNumber As Integer = Math.Max(p_Range1.Column + p_Range1.Columns.Count, p_Range2.Column + p_Range2.Columns.Count) - 1
            Dim firstRowNumber As Integer = Math.Min(p_Range1.Row, p_Range2.Row)
            Dim lastRowNumber As Integer = Math.Max(p_Range1.Row + p_Range1.Rows.Count, p_Range2.Row + p_Range2.Rows.Count) - 1

            Dim wksht As Excel.Worksheet = p_Range1.Worksheet
            Return wksht.Range(wksht.Cells(firstRowNumber, firstColumnNumber), wksht.Cells(lastRowNumber, lastColumnNumber))
        End If
    End Function

    ''' <summary>
    ''' The percentile and percent-change charts share the spider chart builder and differ only in
    ''' their titles and column heading. The Y axis uses the monitored cell's local number format.
    ''' </summary>
    Private Sub CreatePercentileChart(p_ReportPage As ExcelReportWorksheet, p_AnchorCellForChart As Excel.Range, p_OutputName As String, p_MonitoredStatisticName As String, p_PercentChangeData As List(Of Tuple(Of String, Tuple(Of Double, Double)())), ByRef p_TableRange As Excel.Range)
        Dim chartTitle As String = m_StringServer.ResourceString("Chart_Percentile_ChartTitle", p_MonitoredStatisticName, p_OutputName)
        Dim xAxisTitle As String = m_StringServer.ResourceString("Chart_Percentile_XAxisTitle")
        Dim yAxisTitle As String = m_StringServer.ResourceString("Chart_Percentile_YAxisTitle", p_MonitoredStatisticName, p_OutputName)
        Dim independentVariableName As String = m_StringServer.ResourceString("Chart_Percentile_ColumnHeader_Percentile")
        Dim dependentVariableName As String = p_MonitoredStatisticName
        Dim monitoredCellNumberFormat As String = m_Settings.CellToMonitor.NumberFormatLocal?.ToString

        AdvancedToolsGraphs.CreateSpiderChart(m_Context, p_ReportPage, p_AnchorCellForChart, p_PercentChangeData, chartTitle, xAxisTitle, yAxisTitle, True, independentVariableName, dependentVariableName, monitoredCellNumberFormat, p_TableRange)
    End Sub

    Private Sub CreatePercentChangeChart(p_ReportPage As ExcelReportWorksheet, p_AnchorCellForChart As Excel.Range, p_OutputName As String, p_MonitoredStatisticName As String, p_PercentChangeData As List(Of Tuple(Of String, Tuple(Of Double, Double)())), ByRef p_TableRange As Excel.Range)
        Dim chartTitle As String = m_StringServer.ResourceString("Chart_PercentChange_ChartTitle", p_MonitoredStatisticName, p_OutputName)
        Dim xAxisTitle As String = m_StringServer.ResourceString("Chart_PercentChange_XAxisTitle")
        Dim yAxisTitle As String = m_StringServer.ResourceString("Chart_PercentChange_YAxisTitle", p_MonitoredStatisticName, p_OutputName)
        Dim independentVariableName As String = m_StringServer.ResourceString("Chart_PercentChange_ColumnHeader_PercChange")
        Dim dependentVariableName As String = p_MonitoredStatisticName
        Dim monitoredCellNumberFormat As String = m_Settings.CellToMonitor.NumberFormatLocal?.ToString

        AdvancedToolsGraphs.CreateSpiderChart(m_Context, p_ReportPage, p_AnchorCellForChart, p_PercentChangeData, chartTitle, xAxisTitle, yAxisTitle, True, independentVariableName, dependentVariableName, monitoredCellNumberFormat, p_TableRange)

    End Sub

    ''' <summary>
    ''' Writes a two-column table of (test value, tracked result) sorted by test value and draws a
    ''' chart from it. The input's format is applied to the x column and read back as
    ''' NumberFormatLocal, so the chart gets both formats in the local form.
    ''' </summary>
    Private Sub CreateSimpleInputOutputChart(p_InputReportPage As ExcelReportWorksheet, p_AnchorCellForChart As Excel.Range, p_FirstSimulationIndex As Integer, p_NumSteps As Integer, p_OutputName As String, p_MonitoredStatisticName As String, p_InputName As String, p_InputNumberFormat As String, ByRef p_TableRange As Excel.Range)

        Dim tornadoScatter(p_NumSteps - 1) As Tuple(Of Double, Double)
        For cntTestValue = 0 To p_NumSteps - 1
            Dim testValueX As Double = m_SimulationsInfo(p_FirstSimulationIndex + cntTestValue).TestValue
            Dim testValueY As Double = m_SimulationsInfo(p_FirstSimulationIndex + cntTestValue).Result
            tornadoScatter(cntTestValue) = New Tuple(Of Double, Double)(testValueX, testValueY)
        Next
        ' Array.Sort on tuples orders by Item1, the test value, and then by Item2.
        Array.Sort(tornadoScatter)

        Dim tableCell As Excel.Range = XLRange.Resize(p_InputReportPage.CurrentCell, p_NumSteps + 1, 2)
        Dim tableValues(p_NumSteps, 1) As Object
        p_InputReportPage.FormatTable(tableCell, True, 1, 0, False)
        p_InputReportPage.AdvanceCurrentCell(tableValues.GetLength(0) + 1)

        tableValues(0, 0) = "x"
        tableValues(0, 1) = p_MonitoredStatisticName + "(y)"
        For cntTestValue = 0 To p_NumSteps - 1
            tableValues(cntTestValue + 1, 0) = DoubleToExcel(tornadoScatter(cntTestValue).Item1)
            tableValues(cntTestValue + 1, 1) = DoubleToExcel(tornadoScatter(cntTestValue).Item2)
        Next
        tableCell.Value2 = tableValues

        Dim outputNumberFormat As String = m_Settings.CellToMonitor.NumberFormatLocal?.ToString
        Dim rangeOfXValues As Excel.Range = XLRange.Offset(XLRange.Resize(tableCell, p_NumSteps, 1), 1)
        rangeOfXValues.NumberFormat = p_InputNumberFormat
        Dim inputNumberFormat As String = rangeOfXValues.NumberFormatLocal?.ToString
        rangeOfXValues = Nothing

        XLRange.Offset(XLRange.Resize(tableCell, p_NumSteps, 1), 1, 1).NumberFormatLocal = outputNumberFormat
        XLRange.Offset(XLRange.Resize(tableCell, p_NumSteps, 2), 1).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight

        Dim chartTitle As String = m_StringServer.ResourceString("Chart_SimpleInput_ChartTitle", p_MonitoredStatisticName, p_OutputName, p_InputName)
        Dim xAxisTitle As String = p_InputName
        Dim yAxisTitle As String = m_StringServer.ResourceString("Chart_SimpleInput_YAxisTitle", p_MonitoredStatisticName, p_OutputName)
        ' NaN is treated as 0 for the axis limits, so Min and Max don't come out as NaN.
        Dim xMin As Double = tornadoScatter.Min(Function(x) If(Double.IsNaN(x.Item1), 0, x.Item1))
        Dim xMax As Double = tornadoScatter.Max(Function(x) If(Double.IsNaN(x.Item1), 0, x.Item1))
        Dim yMin As Double = tornadoScatter.Min(Function(x) If(Double.IsNaN(x.Item2), 0, x.Item2))
        Dim yMax As Double = tornadoScatter.Max(Function(x) If(Double.IsNaN(x.Item2), 0, x.Item2))

        AdvancedToolsGraphs.CreateSimpleChart(m_Context, p_AnchorCellForChart, chartTitle, tableCell, xMin, xMax, yMin, yMax, xAxisTitle, inputNumberFormat, yAxisTitle, outputNumberFormat, True)

        p_TableRange = tableCell
    End Sub

    ''' <summary>
    ''' For each step of one input, tabulates the output's cumulative probability at 501 evenly
    ''' spaced x values shared by all steps, and overlays those curves in one chart. Column 0 of the
    ''' table holds the x grid and column k the probabilities for step k.
    ''' </summary>
    Private Sub CreateCumulativeOverlayChart(p_InputReportPage As ExcelReportWorksheet, p_AnchorCellForChart As Excel.Range, p_FirstSimulationIndex As Integer, p_NumSteps As Integer, p_OutputReference As SimulatedResultReference, p_OutputName As String, p_MonitoredStatisticName As String, p_InputName As String, ByRef p_TableRange As Excel.Range)
        Dim minX As Double = Double.PositiveInfinity
        Dim maxX As Double = Double.NegativeInfinity

        'Initial loop: Get the highest maximum and the lowest minimum
        For cntStep = 0 To p_NumSteps - 1
            Dim current As SimulatedResult = m_Context.SimulationResults.SimulatedResult(p_OutputReference, p_FirstSimulationIndex + cntStep)
            Dim currentMin As Double = current.Statistic(DistributionStatistic.Minimum)
            Dim currentMax As Double = current.Statistic(DistributionStatistic.Maximum)
            ' NaN minima or maxima are skipped so a simulation without values doesn't spoil the
            ' shared range.
            If Not Double.IsNaN(currentMin) Then
                minX = Math.Min(minX, currentMin)
            End If
            If Not Double.IsNaN(currentMax) Then
                maxX = Math.Max(maxX, currentMax)
            End If
        Next

        ' When each step has the same single value, the range is widened by 1% on each side, or by
        ' 0.1 when the value is 0: min = max = 50 gives 49.5 to 50.5. Otherwise only the lower end
        ' is moved down, by a fixed fraction of the span.
        If minX = maxX Then
            Dim step1 As Double = If(minX = 0, 0.1, Math.Abs(0.01 * minX))
            minX -= step1
            maxX += step1
        Else
            Dim step2 As Double = 0.002004008016032064
            minX -= step2 * (maxX - minX)
        End If

        ' 502 rows: one heading row plus the 501 grid points; one column for the grid plus one per
        ' step.
        Dim cdfData As Excel.Range = XLRange.Resize(p_InputReportPage.CurrentCell, 502, 1 + p_NumSteps)
        Dim cdfValues(501, p_NumSteps) As Object
        p_InputReportPage.FormatTable(cdfData, True, 1, 1, False)
        p_InputReportPage.AdvanceCurrentCell(cdfValues.GetLength(0) + 1)
        Dim yValue(500) As Double

        cdfValues(0, 0) = "y"
        ' minX 0 and maxX 100 give x values 0, 0.2, 0.4 and so on up to 100 in rows 1 to 501.
        For cntY = 1 To 501
            Dim percent As Double = (cntY - 1) / 500
            Dim y As Double = (1 - percent) * minX + (percent * maxX)
            cdfValues(cntY, 0) = DoubleToExcel(y)
            yValue(cntY - 1) = y
        Next

        For cntStep = 1 To p_NumSteps
            cdfValues(0, cntStep) = "p" + cntStep.ToString
            ' XtoP_RoundDown returns one probability per grid value, in the order of yValue.
            Dim percentages() As Double = m_Context.SimulationResults.SimulatedResult(p_OutputReference, p_FirstSimulationIndex + cntStep - 1).XtoP_RoundDown(yValue)
            For cntY = 1 To 501
                cdfValues(cntY, cntStep) = DoubleToExcel(percentages(cntY - 1))
            Next
        Next

        cdfData.Value2 = cdfValues

        Dim yValueCells As Excel.Range = XLRange.Offset(XLRange.Resize(cdfData, 501, 1), 1)

        Dim pValueCells(p_NumSteps - 1)() As Excel.Range

        For cntSimulation = 0 To p_NumSteps - 1
            ' Each series is a pair of ranges: the shared x column and that step's probability
            ' column.
            pValueCells(cntSimulation) = New Excel.Range() {yValueCells, XLRange.Offset(yValueCells, 0, cntSimulation + 1)}
        Next

        XLRange.Offset(XLRange.Resize(cdfData, 501, 1 + p_NumSteps), 1).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight

        ' The x grid holds output values, so it takes the output formatter's format.
        yValueCells.NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0)

        Dim chartTitle As String = m_StringServer.ResourceString("Chart_CumulativeOverlay_ChartTitle", p_OutputName, p_InputName)
        Dim seriesNames() As String = m_SimulationsInfo.Skip(p_FirstSimulationIndex).Take(p_NumSteps).Select(Function(info) info.AnalysisName).ToArray
        Dim xAxisTitle As String = p_OutputName
        Dim yAxisTitle As String = m_StringServer.ResourceString("Chart_CumulativeOverlay_YAxisTitle")

        AdvancedToolsGraphs.CreateCDFChartOverlaid(m_Context, p_AnchorCellForChart, chartTitle, pValueCells, seriesNames, minX, maxX, m_OutputNumberFormatter, False, xAxisTitle, yAxisTitle)
        p_TableRange = cdfData
    End Sub

    ''' <summary>
    ''' The box-whisker builder gets one result per step of the input, with the steps' analysis
    ''' names as categories, and writes its own data table.
    ''' </summary>
    Private Sub CreateBoxWhiskerChart(p_InputReportPage As ExcelReportWorksheet, p_AnchorCellForChart As Excel.Range, p_FirstSimulationIndex As Integer, p_NumSteps As Integer, p_OutputReference As SimulatedResultReference, p_OutputName As String, p_InputName As String, ByRef p_TableRange As Excel.Range)
        Dim chartTitle As String = m_StringServer.ResourceString("Chart_BoxWhisker_ChartTitle", p_OutputName, p_InputName)
        Dim categories() As String = m_SimulationsInfo.Skip(p_FirstSimulationIndex).Take(p_NumSteps).Select(Function(simInfo) simInfo.AnalysisName).ToArray
        Dim simResultArray(p_NumSteps - 1) As SimulatedResult
        For cntSimulation = 0 To p_NumSteps - 1
            simResultArray(cntSimulation) = m_Context.SimulationResults.SimulatedResult(p_OutputReference, p_FirstSimulationIndex + cntSimulation)
        Next

        AdvancedToolsGraphs.CreateBoxWhiskerChart(m_Context, p_InputReportPage, p_AnchorCellForChart, chartTitle, categories, simResultArray, m_OutputNumberFormatter, p_TableRange)
    End Sub

    ''' <summary>
    ''' One bar per input, spanning the lowest and highest tracked result across its steps. Sorting
    ''' by min minus max puts the widest range first: ranges of 30, 50 and 10 come out as 50, 30,
    ''' 10.
    ''' </summary>
    Private Sub CreateTornadoChart(p_ReportPage As ExcelReportWorksheet, p_AnchorCellForChart As Excel.Range, p_OutputName As String, p_MonitoredStatisticName As String, ByRef p_TableRange As Excel.Range)

        Dim tornadoBars As New List(Of Tuple(Of String, Double, Double)) 'First item: input's name, second: min output value, third: max output value
        For Each inputInfo As SimulationInputInfo In m_InputsAnalyzed
            Dim inputName As String = inputInfo.ResolvedInputName
            Dim simulationResults() As Double = m_SimulationsInfo.Skip(inputInfo.FirstSimulationIndex).Take(inputInfo.NumberOfSteps).Select(Function(s) s.Result).ToArray
            tornadoBars.Add(New Tuple(Of String, Double, Double)(inputName, simulationResults.Min, simulationResults.Max))
        Next
        tornadoBars = tornadoBars.OrderBy(Function(x) x.Item2 - x.Item3).ToList
        Dim numRowsToInclude As Integer = tornadoBars.Count

        Dim tableCells As Excel.Range = XLRange.Resize(p_ReportPage.CurrentCell, numRowsToInclude + 1, 4)
        Dim tableValues(numRowsToInclude, 3) As Object
        p_ReportPage.FormatTable(tableCells, True, 1, 1, False)
        p_ReportPage.AdvanceCurrentCell(tableValues.GetLength(0) + 1)

        tableValues(0, 0) = m_StringServer.ResourceString("Chart_Tornado_ColumnHeader_Input")
        tableValues(0, 1) = m_Context.EnumString(DistributionStatistic.Minimum)
        tableValues(0, 2) = m_Context.EnumString(DistributionStatistic.Maximum)
        tableValues(0, 3) = m_Context.EnumString(DistributionStatistic.Range)
        For cnt = 0 To numRowsToInclude - 1
            tableValues(cnt + 1, 0) = tornadoBars(cnt).Item1
            tableValues(cnt + 1, 1) = DoubleToExcel(tornadoBars(cnt).Item2)
            tableValues(cnt + 1, 2) = DoubleToExcel(tornadoBars(cnt).Item3)
            tableValues(cnt + 1, 3) = DoubleToExcel(tornadoBars(cnt).Item3 - tornadoBars(cnt).Item2)
        Next
        tableCells.Value2 = tableValues

        ' The minimum and maximum columns use the tracked statistic's format.
        XLRange.Offset(XLRange.Resize(tableCells, numRowsToInclude, 2), 1, 1).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, m_Settings.TrackingStatistic)
        Dim thirdColumnStatistic As DistributionStatistic = m_Settings.TrackingStatistic
        ' Statistics whose enum value is at most Mode's, and Percentile, use Range's format for
        ' the range column. Any other tracked statistic keeps its own format there.
        If thirdColumnStatistic <= DistributionStatistic.Mode OrElse thirdColumnStatistic = DistributionStatistic.Percentile Then
            thirdColumnStatistic = DistributionStatistic.Range
        End If
        XLRange.Offset(XLRange.Resize(tableCells, numRowsToInclude, 1), 1, 3).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, thirdColumnStatistic)
        XLRange.Offset(XLRange.Resize(tableCells, numRowsToInclude, 3), 1, 1).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight

        ' The chart reads the data rows column by column: names, minimum, maximum and range.
        Dim inputNameCells As Excel.Range = XLRange.Offset(XLRange.Resize(tableCells, numRowsToInclude, 1), 1, 0)
        Dim minOutputCells As Excel.Range = XLRange.Offset(inputNameCells, 0, 1)
        Dim maxOutputCells As Excel.Range = XLRange.Offset(inputNameCells, 0, 2)
        Dim rangeOutputCells As Excel.Range = XLRange.Offset(inputNameCells, 0, 3)

        Dim chartTitle As String = m_StringServer.ResourceString("Chart_Tornado_ChartTitle")
        Dim yAxisTitle As String = m_StringServer.ResourceString("Chart_Tornado_XAxisTitle", p_MonitoredStatisticName, p_OutputName)
        ' The value axis runs from the lowest minimum to the highest maximum over all bars.
        Dim independentVariableValueMinimum As Double = tornadoBars.Min(Function(x) x.Item2)
        Dim independentVariableValueMaximum As Double = tornadoBars.Max(Function(x) x.Item3)
        Dim dependentVariableCategoryNumberFormat As String = m_Settings.CellToMonitor.NumberFormatLocal?.ToString

        AdvancedToolsGraphs.CreateTornadoChart(m_Context, p_AnchorCellForChart, chartTitle, yAxisTitle, dependentVariableCategoryNumberFormat, independentVariableValueMinimum, independentVariableValueMaximum, numRowsToInclude,
                                               inputNameCells, minOutputCells, maxOutputCells, rangeOutputCells, Double.MinValue, Nothing, Nothing)

        p_TableRange = tableCells
    End Sub

#End Region

#Region "Progress Window"

    ''' <summary>
    ''' Opens the window, sets its step count and processes pending window messages, so the window
    ''' is drawn before the long report work starts.
    ''' </summary>
    Public Sub InitializeProgressWindow(p_ProgressText As String, p_NumSteps As Integer)
        m_ProgressWindow = m_Context.ShowSimpleProgressWindow(p_ProgressText)
        m_ProgressWindow.CurrentCount = 0
        m_ProgressWindow.MaxCount = p_NumSteps
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub UpdateProgressText(p_ProgressText As String)
        m_ProgressWindow.ProgressText = p_ProgressText
    End Sub

    Public Sub ProgressWindowMoveForward(Optional p_NumSteps As Integer = 1)
        m_ProgressWindow.CurrentCount += p_NumSteps
    End Sub

    ''' <summary>
    ''' Calling it again does nothing, so both CreateReports and CleanUp can call it.
    ''' </summary>
    Public Sub CloseProgressWindow()
        If m_ProgressWindow IsNot Nothing Then
            m_ProgressWindow.Close()
            m_ProgressWindow = Nothing
        End If
    End Sub

#End Region

#Region "Clean up"

    ''' <summary>
    ''' Undoes what ValidateAndPrepare changed. Cell contents come back from their saved text first,
    ''' then the scratch sheet is removed, the recalc setting restored and the interface refreshed.
    ''' The saved Excel interface state, the progress window and report activation follow. Each step
    ''' skips what was never created, so this also runs after preparation stopped early.
    ''' </summary>
    Public Sub CleanUp()
        If m_FormulaHelpers IsNot Nothing Then
            For Each formulaHelper As FormulaHelper In m_FormulaHelpers.Values
                formulaHelper.CleanUp()
            Next
        End If
        RemoveTemporaryWorksheet()

        If m_BackupStanderdRecalcBehavior IsNot Nothing Then
            If m_BackupStanderdRecalcBehavior <> m_Context.SimulationSettings.StdRecalcBehavior Then
                m_Context.SimulationSettings.StdRecalcBehavior = CType(m_BackupStanderdRecalcBehavior, StandardRecalcBehavior)
            End If
        End If
        RaiseEvent UpdateExcelInterface(False, True, False)

        If m_ExcelState IsNot Nothing Then
            m_ExcelState.Restore(m_Context.ExcelApplication, False)
        End If

        CloseProgressWindow()
        FinalizeReport()
    End Sub

    Partial Private Class FormulaHelper
        ''' <summary>
        ''' FormulaHelper keeps one input cell's original content and parsed distribution functions,
        ''' plus one ConditionMaker per target, and produces the substituted formula from them.
        ''' </summary>
        Private m_Context As RiskContext
        ''' <summary>
        ''' A formula cell is parsed and its distribution functions counted. A constant cell keeps
        ''' its value, except a cell inside another cell's spill, whose value belongs to the spill
        ''' parent and is not kept.
        ''' </summary>
        Public Sub New(p_Context As RiskContext, p_Cell As Excel.Range)
            m_Context = p_Context
            m_Cell = p_Cell
            If m_Cell.HasFormula Then
                m_FormulaOriginal = m_Cell.GetFormulaX(m_Context, False)
                m_ParsedFormula = New ParsedExcelFormula(m_Context.NativeContext, False, m_FormulaOriginal)
                m_NumDistributions = m_ParsedFormula.RiskDistributionFunctions.Count(Function(x) True)
                m_ValueOriginal = Nothing
            Else
                m_FormulaOriginal = Nothing
                m_ParsedFormula = Nothing
                m_NumDistributions = 0
                Dim spillParent As Excel.Range = XLRange.SpillParent(m_Context, m_Cell)
                If spillParent Is Nothing OrElse XLRange.Equivalent(spillParent, m_Cell) Then
                    m_ValueOriginal = m_Cell.Value2
                Else
                    m_ValueOriginal = Nothing
                End If
            End If
            ' Slot 0 targets the whole cell, and slots 1 to N match the 1-based
            ' DistributionPosition. With no distributions only slot 0 exists, and
            ' m_ResolvedFunctions is an empty array.
            ReDim m_ConditionMakers(m_NumDistributions)
            For cntConditionMaker = 0 To m_NumDistributions
                m_ConditionMakers(cntConditionMaker) = New ConditionMaker
            Next
            ReDim m_ResolvedFunctions(m_NumDistributions - 1)
        End Sub

        ''' <summary>
        ''' A cell-based input makes the whole cell step over the block, and every distribution in
        ''' the cell gets the same block as an error range. A distribution-based input makes only
        ''' that distribution's slot step. The fix flag and base value go with the stepping slot.
        ''' </summary>
        Public Sub AddConditions(p_AnalysisInput As AdvSensitivityAnalysisSetup.AnalysisInput, p_Group As AdvSensitivityAnalysisSetup.InputGroup, p_FirstSimulation As Integer, p_LastSimulation As Integer, p_BaseValue As Double)
            If p_Group.InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.CellBasedInput Then
                m_ConditionMakers(0).AddCondition(p_FirstSimulation, p_LastSimulation, True, p_Group.FixDistributionsWhenNotStepping, p_BaseValue)
                For cntMaker = 1 To m_NumDistributions
                    m_ConditionMakers(cntMaker).AddCondition(p_FirstSimulation, p_LastSimulation, False)
                Next
            Else
                m_ConditionMakers(p_AnalysisInput.DistributionPosition).AddCondition(p_FirstSimulation, p_LastSimulation, True, p_Group.FixDistributionsWhenNotStepping, p_BaseValue)
            End If
        End Sub

        ''' <summary>
        ''' Value2 is converted to Double. A value that can't be converted throws inside and yields
        ''' NaN.
        ''' </summary>
        Public Function BaseValueForCell() As Double
            Try
                Return m_Cell.Value2
            Catch ex As Exception
                Return Double.NaN
            End Try
        End Function

        ''' <summary>
        ''' Evaluates the distribution's resolved formula on the cell's sheet through a temporary
        ''' defined name. RiskDoingEvaluate is set during the evaluation and restored in Finally. An
        ''' Excel error value or any exception gives NaN.
        ''' </summary>
        Public Function BaseValueForDistribution(p_Index As Integer) As Double
            Try
                Dim formula As String = ResolveFunction(p_Index)
                Dim localFormula As String = m_Context.ExcelLocalization.TranslateFormula(formula, TranslateFormulaMode.USToLocal)
                Dim wksht As Excel.Worksheet = m_Cell.ParentWorksheet()

                Dim oldRiskDoingEvaluate As Boolean = Dtools.RiskDoingEvaluate(True)
                Try
                    wksht.Names.Add("riskAdvToolsEvaluateDistribution", , , , , , , "=" + localFormula)
                    Dim value As Object = wksht.Evaluate("riskAdvToolsEvaluateDistribution")
                    wksht.Names.Item("riskAdvToolsEvaluateDistribution").Delete()
                    If XLApplication.IsExcelErrorValue(value) = False Then
                        Return CType(value, Double)
                    Else
                        Return Double.NaN
                    End If
                Finally
                    Dtools.RiskDoingEvaluate(oldRiskDoingEvaluate)
                End Try
            Catch ex As Exception
                Return Double.NaN
            End Try
        End Function

        ''' <summary>
        ''' Resolves the distribution and returns its value at each percentile in the order given:
        ''' labels 0.1, 0.5 and 0.9 give three x values in that order.
        ''' </summary>
        Public Function PercentilesForDistribution(p_Index As Integer, p_PLabels() As Double) As Double()
            Dim formula As String = ResolveFunction(p_Index)
            Dim paramDistribution As New DT.Core.Distribution(formula)

            Dim analysisValues(p_PLabels.Length - 1) As Double
            For cntP = 0 To p_PLabels.Length - 1
                analysisValues(cntP) = paramDistribution.PToX(p_PLabels(cntP))
            Next

            Return analysisValues
        End Function

        ''' <summary>
        ''' Resolved formulas are cached by 1-based index, so each distribution is resolved once
        ''' even when both its base value and its percentiles are needed.
        ''' </summary>
        Public Function ResolveFunction(p_Index As Integer) As String
            If m_ResolvedFunctions(p_Index - 1) Is Nothing Then
                Dim unresolvedFunction As String = CType(m_ParsedFormula.RiskDistributionFunctions(p_Index - 1), ParsedExcelFormula.Function).Text
                m_ResolvedFunctions(p_Index - 1) = FunctionUtilities.ResolveRiskFunctionIntoPDFFunction(m_Context, unresolvedFunction, False, m_Cell, True)
            End If
            Return m_ResolvedFunctions(p_Index - 1)
        End Function

        ''' <summary>
        ''' Reads the first argument of the property function that GetPropertyFunction returns for
        ''' Units and evaluates it in the cell's context; the result of that evaluation is the
        ''' answer.
        ''' </summary>
        Public Function IsDateFormattedDistribution(p_Index As Integer) As Boolean
            Dim distributionFunction As ParsedExcelFormula.RiskDistributionFunction = m_ParsedFormula.RiskDistributionFunctions(p_Index - 1)
            Try
                Dim formattedArgumentText As String = CType(ParsedExcelFormulaHelper.GetPropertyFunction(m_Context, distributionFunction, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Units, 1), ParsedExcelFormula.Function).Arguments(0).Text
                Return ModelScan.EvaluateFormula(m_Context, m_Cell, formattedArgumentText, False)
            Catch ex As Exception
                'Error path - if for some reason we end up trying to reinterpret something that succeeds in parsing but fails in determining NumberFormat as an argument - then assume that the distribution isn't date-formatted
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Zero for a constant cell, otherwise the number of distribution functions the parser
        ''' found.
        ''' </summary>
        Public Function NumDistributionsInCell() As Integer
            If Me.m_ParsedFormula Is Nothing Then
                Return 0
            Else
                Return m_ParsedFormula.RiskDistributionFunctions.Length
            End If
        End Function

        ''' <summary>
        ''' Rewrites the cell so that, depending on the simulation number, it returns the step value
        ''' from the scratch sheet, an error, the fixed base value or its original result. Slot 0's
        ''' conditions wrap the whole expression. Each distribution slot's conditions go into that
        ''' distribution's lock property, which is added or extended. Insertions are gathered as
        ''' (position, text) pairs against the original formula and applied together at the end.
        ''' </summary>
        Public Sub MakeSubstitutions(p_StepValueCell As Excel.Range, p_TemporaryContentCell As Excel.Range)
            Dim stepValueCellAddress As String = p_StepValueCell.AddressLocal(Missing.Value, Missing.Value, Excel.XlReferenceStyle.xlA1, True)
            ' IF without an else part returns #N/A when RiskCurrentIter() is above zero and FALSE
            ' otherwise.
            Dim errorString As String = "IF(RiskCurrentIter()>0,NA())"
            Dim stepString As String = m_ConditionMakers(0).CreateConditionsString(True)
            Dim errorStepString As String = m_ConditionMakers(0).CreateConditionsString(False)
            Dim lockBaseValueString As String

            ' A constant cell gets a formula built from scratch. With stepping simulations 1 to 3
            ' and no fixing, the result is
            ' "=IF(AND(RiskCurrentSim(TRUE)>=1,RiskCurrentSim(TRUE)<=3),<B1 address>,<C cell
            ' address>)", and the C cell now holds the original value.
            If m_FormulaOriginal Is Nothing Then
                If m_ConditionMakers(0).FixDistributionWhenNotStepping Then
                    lockBaseValueString = m_ConditionMakers(0).BaseValueFormula
                Else
                    p_TemporaryContentCell.Value2 = m_ValueOriginal
                    lockBaseValueString = p_TemporaryContentCell.Address(Missing.Value, Missing.Value, Excel.XlReferenceStyle.xlA1, True)
                End If
                ' The wrapping order means stepping is checked first, then the error ranges, then
                ' the fallback.
                If errorStepString IsNot Nothing Then
                    lockBaseValueString = "IF(" + errorStepString + "," + errorString + "," + lockBaseValueString + ")"
                End If
                If stepString IsNot Nothing Then
                    lockBaseValueString = "IF(" + stepString + "," + stepValueCellAddress + "," + lockBaseValueString + ")"
                End If
                lockBaseValueString = "=" + lockBaseValueString

                m_Cell.SetFormulaX(m_Context, lockBaseValueString)
                Return
            End If

            Dim insertions As New List(Of Tuple(Of Integer, String))

            ' A formula cell with whole-cell conditions gets text inserted right after the first
            ' "=" and at the end. With stepping 1 to 3, "=A1*2" becomes "=IF(AND(...),<step
            ' cell>,A1*2)". With fixing, the inner part becomes "IF(TRUE,<base>,A1*2)", which
            ' returns the base while the original stays in the formula text.
            If stepString IsNot Nothing OrElse errorStepString IsNot Nothing Then
                Dim preString As String = ""
                Dim postString As String = ""
                Dim firstIndex As Integer = m_FormulaOriginal.IndexOf("="c) + 1
                Dim lastIndex As Integer = m_FormulaOriginal.Length
                lockBaseValueString = If(m_ConditionMakers(0).FixDistributionWhenNotStepping, m_ConditionMakers(0).BaseValueFormula, Nothing)

                If errorStepString IsNot Nothing Then
                    preString = "IF(" + errorStepString + "," + errorString + ","
                    postString = ")"
                End If

                If stepString IsNot Nothing Then
                    preString = "IF(" + stepString + "," + stepValueCellAddress + "," + preString
                    postString += ")"
                End If

                If lockBaseValueString IsNot Nothing Then
                    preString += "IF(TRUE," + lockBaseValueString + ","
                    postString = ")" + postString
                End If

                insertions.Add(New Tuple(Of Integer, String)(firstIndex, preString))
                insertions.Add(New Tuple(Of Integer, String)(lastIndex, postString))
            End If

            ' Each distribution slot with conditions gets a lock. Without an existing lock, a
            ' RiskLock call becomes a new last argument, such as ",RiskLock(IF(AND(...),<step
            ' cell>,FALSE))". An existing empty lock gets the expression inside its parentheses,
            ' and an existing lock argument is wrapped in place. The innermost value is the base,
            ' or FALSE or TRUE when no base is fixed.
            For cntFunction = 1 To m_NumDistributions
                Dim stepConditionString As String = m_ConditionMakers(cntFunction).CreateConditionsString(True)
                Dim notStepConditionString As String = m_ConditionMakers(cntFunction).CreateConditionsString(False)

                If stepConditionString IsNot Nothing OrElse notStepConditionString IsNot Nothing Then
                    lockBaseValueString = If(m_ConditionMakers(cntFunction).FixDistributionWhenNotStepping, m_ConditionMakers(cntFunction).BaseValueFormula, Nothing)
                    Dim preString As String = ""
                    Dim postString As String = ""

                    If notStepConditionString IsNot Nothing Then
                        preString = "IF(" + notStepConditionString + "," + errorString + ","
                        postString = ")"
                    End If

                    If stepConditionString IsNot Nothing Then
                        preString = "IF(" + stepConditionString + "," + stepValueCellAddress + "," + preString
                        postString += ")"
                    End If

                    Dim distributionObject As ParsedExcelFormula.RiskDistributionFunction = m_ParsedFormula.RiskDistributionFunctions(cntFunction - 1)
                    If distributionObject.HasPropertyFunction(ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Lock) = False Then
                        Dim arguments As ParsedExcelFormula.Function.Argument() = distributionObject.Arguments
                        ' For a function with no arguments, the insert goes at its closing
                        ' parenthesis; otherwise it goes right after the last argument.
                        Dim indexOfInsert As Integer = If(arguments.Length = 0, distributionObject.Token.Position.Start + distributionObject.Text.IndexOf(")"c), arguments.Last.Token.Position.End)
                        Dim needsComma As Boolean = If(arguments.Length = 0, False, arguments.Last.Token.Length <> 0)
                        Dim toInsert As String = If(needsComma, ",", "") + "RiskLock(" + preString + If(lockBaseValueString, "FALSE") + postString + ")"
                        insertions.Add(New Tuple(Of Integer, String)(indexOfInsert, toInsert))
                    Else
                        Dim lockFunction As ParsedExcelFormula.RiskFunction = distributionObject.PropertyFunctionInstances(ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Lock)(0)
                        Dim arguments As ParsedExcelFormula.Function.Argument() = lockFunction.Arguments
                        If arguments.Length = 0 Then
                            Dim indexOfInsert As Integer = lockFunction.Token.Position.Start + lockFunction.Text.IndexOf(")"c)
                            Dim toInsert As String = preString + If(lockBaseValueString, "TRUE") + postString
                            insertions.Add(New Tuple(Of Integer, String)(indexOfInsert, toInsert))
                        Else
                            Dim indexOfPreInsert As Integer = arguments(0).Token.Position.Start
                            Dim indexOfPostInsert As Integer = arguments(0).Token.Position.End
                            If lockBaseValueString IsNot Nothing Then
                                preString = preString + "IF(TRUE," + lockBaseValueString + ","
                                postString = ")" + postString
                            End If
                            insertions.Add(New Tuple(Of Integer, String)(indexOfPreInsert, preString))
                            insertions.Add(New Tuple(Of Integer, String)(indexOfPostInsert, postString))
                        End If
                    End If
                End If
            Next

            Dim newFormula As String = m_FormulaOriginal
            ' Sorting and then reversing applies insertions from the end of the formula backwards,
            ' so each insert leaves the positions of the remaining ones unchanged.
            insertions.Sort()
            insertions.Reverse()
            For Each insertTuple In insertions
                Dim insertIndex As Integer = insertTuple.Item1
                Dim insertString As String = insertTuple.Item2
                newFormula = newFormula.Substring(0, insertIndex) + insertString + newFormula.Substring(insertIndex)
            Next

            m_Cell.SetFormulaX(m_Context, newFormula)
        End Sub

        ''' <summary>
        ''' Puts back the original formula text or constant and disposes the parsed formula. Methods
        ''' that read the parsed formula must be called before this.
        ''' </summary>
        Public Sub CleanUp()
            If m_FormulaOriginal IsNot Nothing Then
                m_Cell.SetFormulaX(m_Context, m_FormulaOriginal)
            Else
                m_Cell.Value2 = m_ValueOriginal
            End If

            If m_ParsedFormula IsNot Nothing Then
                m_ParsedFormula.Dispose()
                m_ParsedFormula = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Builds a name for the 1-based distribution from its local-language text through
        ''' UnscannedModelInput. Any failure gives Nothing, so the input ends up without a name.
        ''' </summary>
        Public Function GetDistributionName(p_Index As Integer) As String
            Try
                Dim formulaPart As String = CType(m_ParsedFormula.RiskDistributionFunctions(p_Index - 1), ParsedExcelFormula.Function).Text
                Dim localFormula As String = m_Context.ExcelLocalization.TranslateFormula(formulaPart, TranslateFormulaMode.USToLocal)
                Return New UnscannedModelInput(m_Context, m_Cell, Nothing, localFormula, p_Index - 1, False).Name(True)
            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        Private m_Cell As Excel.Range
        Private m_FormulaOriginal As String
        Private m_ValueOriginal As Object
        Private m_ParsedFormula As ParsedExcelFormula

        Private m_NumDistributions As Integer
        Private m_ConditionMakers() As ConditionMaker
        Private m_ResolvedFunctions() As String

        ''' <summary>
        ''' ConditionMaker collects, for one target (the whole cell or one distribution), the
        ''' simulation ranges where it steps and those where it must give an error. It also records
        ''' whether the target is fixed to a base value outside its stepping ranges.
        ''' </summary>
        Private Class ConditionMaker
            Public Sub New()
                m_FixDistributionWhenNotStepping = False
                m_BaseValue = Double.NaN
                m_SteppingSimulationRanges = New List(Of Tuple(Of Integer, Integer))
                m_ErrorSimulationRanges = New List(Of Tuple(Of Integer, Integer))
            End Sub

            ''' <summary>
            ''' Ranges are inclusive, 1-based simulation numbers. Once any call asks for fixing, the
            ''' flag stays set, and the base value from the latest such call is kept.
            ''' </summary>
            Public Sub AddCondition(p_FirstSimulation As Integer, p_LastSimulation As Integer, p_Stepping As Boolean, Optional p_FixDistributionsWhenNotStepping As Boolean = False, Optional p_BaseValue As Double = Double.NaN)
                Dim listToAddTo As List(Of Tuple(Of Integer, Integer)) = If(p_Stepping, m_SteppingSimulationRanges, m_ErrorSimulationRanges)
                listToAddTo.Add(New Tuple(Of Integer, Integer)(p_FirstSimulation, p_LastSimulation))
                If p_FixDistributionsWhenNotStepping Then
                    m_FixDistributionWhenNotStepping = True
                    m_BaseValue = p_BaseValue
                End If
            End Sub

            ''' <summary>
            ''' Returns Nothing when there are no ranges of the requested kind, which callers use to
            ''' skip that wrapper. Ranges (1,3) and (7,9) give
            ''' "OR(AND(RiskCurrentSim(TRUE)&gt;=1,RiskCurrentSim(TRUE)&lt;=3),AND(RiskCurrentSim(TRUE)&gt;=7,RiskCurrentSim(TRUE)&lt;=9))";
            ''' a single range gives just its AND.
            ''' </summary>
            Public Function CreateConditionsString(p_Stepping As Boolean) As String
                Dim listToCheck As List(Of Tuple(Of Integer, Integer)) = If(p_Stepping, m_SteppingSimulationRanges, m_ErrorSimulationRanges)
                If listToCheck.Count = 0 Then
                    Return Nothing
                Else
                    Dim simulationConditions As IEnumerable(Of String) = listToCheck.Select(Function(x) ("AND(RiskCurrentSim(TRUE)>=" + x.Item1.ToString + ",RiskCurrentSim(TRUE)<=" + x.Item2.ToString + ")"))
                    If simulationConditions.Count = 1 Then
                        Return simulationConditions(0)
                    Else
                        Return "OR(" + String.Join(",", simulationConditions) + ")"
                    End If
                End If
            End Function

            ''' <summary>
            ''' Invariant culture keeps "." as the decimal separator: 1234.5 stays "1234.5" whatever
            ''' the regional setting.
            ''' </summary>
            Public Function BaseValueFormula() As String
                Return m_BaseValue.ToString(CultureInfo.InvariantCulture)
            End Function

            Public ReadOnly Property FixDistributionWhenNotStepping As Boolean
                Get
                    Return m_FixDistributionWhenNotStepping
                End Get
            End Property

            Private m_FixDistributionWhenNotStepping As Boolean
            Private m_BaseValue As Double
            Private m_SteppingSimulationRanges As List(Of Tuple(Of Integer, Integer))
            Private m_ErrorSimulationRanges As List(Of Tuple(Of Integer, Integer))
        End Class

    End Class

    ''' <summary>
    ''' One per simulation. Result is filled after the run by SaveMonitoredValues, and StepNumber is
    ''' the 0-based position within its input's block.
    ''' </summary>
    Private Class SingleSimulationInfo
        Public Property Group As AdvSensitivityAnalysisSetup.InputGroup
        Public Property SingleInput As AdvSensitivityAnalysisSetup.AnalysisInput
        Public Property StepNumber As Integer
        Public Property TestValue As Double
        Public Property AnalysisName As String
        Public Property ResolvedInputName As String
        Public Property Result As Double
        Public Property InputIsDate As Boolean
        Public Property InputExcelNumberFormat As String
        Public Property InputNumberFormatter As DistributionNumberFormatter

        Public Sub New(p_Group As AdvSensitivityAnalysisSetup.InputGroup, p_SingleInput As AdvSensitivityAnalysisSetup.AnalysisInput, p_StepNumber As Integer, p_TestValue As Double, p_AnalysisName As String, p_ResolvedInputName As String, p_InputIsDate As Boolean, p_InputExcelNumberFormat As String, p_InputNumberFormatter As DistributionNumberFormatter)
            Me.Group = p_Group
            Me.SingleInput = p_SingleInput
            Me.StepNumber = p_StepNumber
            Me.TestValue = p_TestValue
            Me.AnalysisName = p_AnalysisName
            Me.ResolvedInputName = p_ResolvedInputName
            Me.InputIsDate = p_InputIsDate
            Me.InputExcelNumberFormat = p_InputExcelNumberFormat
            Me.InputNumberFormatter = p_InputNumberFormatter
        End Sub

    End Class

    ''' <summary>
    ''' One per enabled input. FirstSimulationIndex is a 0-based index into m_SimulationsInfo, and
    ''' the input owns NumberOfSteps consecutive entries from there. ResolvedBaseValue stays NaN
    ''' when no base was needed and none was set.
    ''' </summary>
    Private Class SimulationInputInfo
        Public Property AnalysisInput As AdvSensitivityAnalysisSetup.AnalysisInput
        Public Property Group As AdvSensitivityAnalysisSetup.InputGroup
        Public Property FirstSimulationIndex As Integer
        Public Property NumberOfSteps As Integer
        Public Property ResolvedInputName As String
        Public Property ResolvedBaseValue As Double
        Public Property IsDate As Boolean
        Public Property ExcelNumberFormat As String
        Public Property NumberFormatter As DistributionNumberFormatter


        Public Sub New(p_AnalysisInput As AdvSensitivityAnalysisSetup.AnalysisInput, p_Group As AdvSensitivityAnalysisSetup.InputGroup, p_FirstSimulationIndex As Integer, p_NumberOfSteps As Integer, p_ResolvedInputName As String, p_ResolvedBaseValue As Double, p_IsDate As Boolean, p_ExcelNumberFormat As String, p_NumberFormatter As DistributionNumberFormatter)
            Me.AnalysisInput = p_AnalysisInput
            Me.Group = p_Group
            Me.FirstSimulationIndex = p_FirstSimulationIndex
            Me.NumberOfSteps = p_NumberOfSteps
            Me.ResolvedInputName = p_ResolvedInputName
            Me.ResolvedBaseValue = p_ResolvedBaseValue
            Me.IsDate = p_IsDate
            Me.ExcelNumberFormat = p_ExcelNumberFormat
            Me.NumberFormatter = p_NumberFormatter
        End Sub

    End Class

#End Region

End Class
