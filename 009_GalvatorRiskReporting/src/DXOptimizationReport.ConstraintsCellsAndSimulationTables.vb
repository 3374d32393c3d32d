' Builds three vertical label/value report tables for the optimization report: constraints,
' adjustable cell groups and simulation settings. Each builder creates an XRTable, wraps its row
' additions in BeginInit/EndInit, adds a localized header row first and then label/value rows
' through GenerateGenericRowVerticalTable. The data comes from ModelResults.ReportInformation,
' ModelInMemory and its Results, and the text is localized through Context and
' GetReportLocalizedString. A Boolean passed to the row generator marks the first row of each
' entry so that a separating line is drawn above it.
Imports System.Linq
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Partial Public Class DXOptimizationReport
    Inherits DXReportObject

#Region "Variables"
    ' Report string resource keys of the adjustable cells table.
    Private Const STR_TABLETITLE_ADJUSTABLECELLS As String = "TableTitle_AdjustableCells"
    Private Const STR_TABLEITEM_GROUPDESCRIPTION As String = "TableItem_GroupDescription"
    Private Const STR_TABLEITEM_SOLVINGMETHOD As String = "TableItem_SolvingMethod"
    Private Const STR_TABLEITEM_GROUPNAMES As String = "TableItem_GroupNames"
    Private Const STR_TABLEITEM_PROJECTORSCHEDULECONSTRAINTS As String = "TableItem_ProjectOrScheduleConstraints"
    Private Const STR_TABLEITEM_NUMBERTIMEBLOCKS As String = "TableItem_NumberTimeBlocks"
    Private Const STR_TABLEITEM_CELLRANGE As String = "TableItem_CellRange"

#End Region

#Region "Table Generation Methods"

    ''' <summary>
    ''' Walks the parallel AtomicConstraint* collections by one shared index, so every collection
    ''' read here must have an entry for each index of AtomicConstraintTypes. Rows are buffered per
    ''' constraint and then split into two lists, so the table shows all Hard constraints first and
    ''' then all the others, each group in its original order.
    ''' </summary>
    Private Function BuildConstraintsTable() As XRTable

        Dim ReportTable As New XRTable
        With ReportTable

            .BeginInit()

            .Rows.Add(GenerateGenericRowVerticalTable(
                      New String() {GetReportLocalizedString("TableTitle_Constraints")},
                      {CellType.Header}))

            Dim EqualityConstraintsRows As New List(Of XRTableRow)
            Dim InequalityConstraintsRows As New List(Of XRTableRow)
            ' Computed before the loop so that the first non-Hard constraint gets a separator line
            ' whenever a Hard block will be printed above it, even when that Hard constraint comes
            ' later in the source order.
            Dim HasEqualityConstraints As Boolean = ModelResults.ReportInformation.AtomicConstraintTypes.Contains(OptimizerConstraintType.Hard)

            For ConstraintIndex As Integer = 0 To ModelResults.ReportInformation.AtomicConstraintTypes.Count - 1

                ' Holds only this constraint's rows so they stay together when they are moved into
                ' the Hard or non-Hard list below.
                Dim ConstraintRows As New List(Of XRTableRow)

                ' Example with types [Soft, Hard, Soft]: the Soft at index 0 sees an empty
                ' inequality list but HasEqualityConstraints is True, so it gets True; the Hard at
                ' index 1 sees an empty equality list and gets False; the Soft at index 2 sees one
                ' buffered row and gets True. The printed Hard constraint comes first with no
                ' line, and both Soft constraints get one.
                Dim ShowBorder As Boolean = If(ModelResults.ReportInformation.AtomicConstraintTypes(ConstraintIndex) = OptimizerConstraintType.Hard,
                    EqualityConstraintsRows.Count > 0, InequalityConstraintsRows.Count > 0 OrElse HasEqualityConstraints)      ' For all constraints except the first printed, show line above

                ConstraintRows.Add(GenerateGenericRowVerticalTable(
                   New String() {GetReportLocalizedString("TableItem_ConstraintsDescription"), ModelResults.ReportInformation.AtomicConstraintDescriptions(ConstraintIndex)},
                   {CellType.Label, CellType.Value}, , ShowBorder))

                ConstraintRows.Add(GenerateGenericRowVerticalTable(
                   New String() {GetReportLocalizedString("TableItem_ConstraintsDefinition"), ModelResults.ReportInformation.AtomicConstraintDefinitions(ConstraintIndex)},
                   {CellType.Label, CellType.Value}, , False))

                ConstraintRows.Add(GenerateGenericRowVerticalTable(
                    New String() {GetReportLocalizedString("TableItem_ConstraintsConstraintType"), OptUtilsGeneral.ConstraintTypeToDisplayString(Context, ModelResults.ReportInformation.AtomicConstraintTypes(ConstraintIndex))},
                    {CellType.Label, CellType.Value}, , False))

                ' The precision row appears only for Hard constraints, and only when the report is
                ' not in ConstraintSolverMode.
                If (ModelResults.ReportInformation.AtomicConstraintTypes(ConstraintIndex) = OptimizerConstraintType.Hard) Then
                    If Not ConstraintSolverMode Then

                        ConstraintRows.Add(GenerateGenericRowVerticalTable(
                                 New String() {GetReportLocalizedString("TableItem_Precision"), FormatUtil.FormatSimpleValue(ModelResults.ReportInformation.AtomicConstraintPrecision(ConstraintIndex), False, CType(Context, ProductContext))},
                                 {CellType.Label, CellType.Value}, , False))
                    End If

                End If

                ConstraintRows.Add(GenerateGenericRowVerticalTable(
                  New String() {GetReportLocalizedString("TableItem_ConstraintsEvaluationTime"), OptUtilsGeneral.EvaluationTimeShortToDisplayString(Context, ModelResults.ReportInformation.AtomicConstraintEvalTimes(ConstraintIndex))},
                  {CellType.Label, CellType.Value}, , False))

                ' The satisfied-percentage row is left out in ConstraintSolverMode. When there are
                ' no trials the value stays Double.NaN and the per-trial collection is not read.
                If Not ConstraintSolverMode Then
                    Dim ConstraintSatisfiedPercentage As Double = Double.NaN
                    If ModelInMemory.Results.NumTrials > 0R Then
                        ConstraintSatisfiedPercentage = ModelResults.ReportInformation.AtomicConstraintSatisfiedPercentTrials(ConstraintIndex)
                    End If

                    ' The label column gets Nothing as its formatter, so only the value column
                    ' uses this percent pattern.
                    Dim PctNumberFormat As New DT.XLUtil.OptimizationNumberFormatter(CType(Context, ProductContext), OptQuantityType.TargetCell, False, False, "#,0.00%")

                    ConstraintRows.Add(GenerateGenericRowVerticalTable(
                             New Object() {GetReportLocalizedString("TableItem_ConstraintsSatisfiedPctTrials"), ConstraintSatisfiedPercentage},
                             New DT.XLUtil.OptimizationNumberFormatter() {Nothing, PctNumberFormat},
                             {CellType.Label, CellType.Value}, 0))
                End If
                ' Only Soft constraints get a penalty-function row. A type that is neither Hard
                ' nor Soft gets neither a precision row nor a penalty row, and it is still placed
                ' in the non-Hard list.
                If ModelResults.ReportInformation.AtomicConstraintTypes(ConstraintIndex) = OptimizerConstraintType.Soft Then
                    ConstraintRows.Add(GenerateGenericRowVerticalTable(
               New String() {GetReportLocalizedString("TableItem_PenaltyFunction"), ModelResults.ReportInformation.AtomicConstraintPenaltyFunctions(ConstraintIndex)},
               {CellType.Label, CellType.Value}, , False))
                End If

                If (ModelResults.ReportInformation.AtomicConstraintTypes(ConstraintIndex) = OptimizerConstraintType.Hard) Then
                    EqualityConstraintsRows.AddRange(ConstraintRows)
                Else
                    InequalityConstraintsRows.AddRange(ConstraintRows)
                End If

            Next ConstraintIndex
            ' Appending here sets the final order: header, then every Hard constraint, then every
            ' other constraint.
            .Rows.AddRange(EqualityConstraintsRows.ToArray)
            .Rows.AddRange(InequalityConstraintsRows.ToArray)

            .EndInit()

        End With

        Return ReportTable

    End Function

    ''' <summary>
    ''' Emits one block for each enabled adjustable cell group and skips disabled groups and
    ''' disabled cell ranges entirely. Which extra rows a group gets depends on its SolvingMethod:
    ''' Grouping adds group names, Project and Schedule add a constraint range, and Schedule also
    ''' adds a time-block count.
    ''' </summary>
    Private Function BuildAdjustableCellsTable() As XRTable

        Dim ReportTable As New XRTable

        With ReportTable
            .BeginInit()

            .Rows.Add(GenerateGenericRowVerticalTable(
                      New String() {GetReportLocalizedString(STR_TABLETITLE_ADJUSTABLECELLS)},
                      {CellType.Header}))

            For i As Integer = 0 To ModelInMemory.AdjustableCellGroups.Count - 1
                Dim GroupInMemory As OptAdjustableCellGroupInMemory = ModelInMemory.AdjustableCellGroups(i)
                ' The border is based on the group's position in the full list, disabled groups
                ' included. If group 0 is disabled, the first printed group (i = 1) still gets a
                ' line above it.
                Dim ShowBorder As Boolean = (i > 0)      ' For all guesses except the first, show line above

                If GroupInMemory.Enabled Then

                    .Rows.Add(GenerateGenericRowVerticalTable(
                         New String() {GetReportLocalizedString(STR_TABLEITEM_GROUPDESCRIPTION), GroupInMemory.Description},
                         {CellType.Label, CellType.Value}, , ShowBorder))

                    .Rows.Add(GenerateGenericRowVerticalTable(
                         New String() {GetReportLocalizedString(STR_TABLEITEM_SOLVINGMETHOD), OptUtilsGeneral.SolvingMethodToDisplayString(Context, GroupInMemory.SolvingMethod)},
                         {CellType.Label, CellType.Value}, , False))

                    If GroupInMemory.SolvingMethod = OptimizerSolvingMethod.Grouping Then
                        ' Starts empty so the row is still printed, with a blank value, when no
                        ' group name range is set.
                        Dim GroupNamesAddress As String = ""
                        If (GroupInMemory.GroupNameRange IsNot Nothing) Then
                            ' The range address is resolved against the model's workbook through
                            ' GetWorkbookDequalifiedAddress, not printed raw.
                            GroupNamesAddress = XLRange.GetWorkbookDequalifiedAddress(GroupInMemory.GroupNameRange, ModelInMemory.ExcelWorkbook)
                        End If

                        .Rows.Add(Me.GenerateGenericRowVerticalTable(
                            New String() {GetReportLocalizedString(STR_TABLEITEM_GROUPNAMES), GroupNamesAddress},
                            {CellType.Label, CellType.Value}, , False))

                    End If

                    ' Project and Schedule groups share the constraint-range row. When
                    ' ConstraintRange is Nothing the value is left empty.
                    If (GroupInMemory.SolvingMethod = OptimizerSolvingMethod.Project) Or (GroupInMemory.SolvingMethod = OptimizerSolvingMethod.Schedule) Then
                        Dim GroupConstraintsAddress As String = ""
                        If (GroupInMemory.ConstraintRange IsNot Nothing) Then
                            GroupConstraintsAddress = XLRange.GetWorkbookDequalifiedAddress(GroupInMemory.ConstraintRange, ModelInMemory.ExcelWorkbook)
                        End If

                        .Rows.Add(Me.GenerateGenericRowVerticalTable(
                            New String() {GetReportLocalizedString(STR_TABLEITEM_PROJECTORSCHEDULECONSTRAINTS), GroupConstraintsAddress},
                            {CellType.Label, CellType.Value}, , False))

                    End If

                    ' Schedule groups add a time-block count after the constraint-range row, so a
                    ' Schedule group shows both rows.
                    If GroupInMemory.SolvingMethod = OptimizerSolvingMethod.Schedule Then
                        .Rows.Add(GenerateGenericRowVerticalTable(
                                  New String() {GetReportLocalizedString(STR_TABLEITEM_NUMBERTIMEBLOCKS), FormatUtil.FormatSimpleValue(GroupInMemory.NumTimeBlocks, False, CType(Context, ProductContext))},
                                  {CellType.Label, CellType.Value}, , False))
                    End If

                    ' Add Each of the Cell Ranges
                    For Each CellRangeInMemory As OptAdjustableCellRangeInMemory In GroupInMemory.AdjustableCellRanges
                        If CellRangeInMemory.Enabled Then

                            ' GetReportDisplayString is given both the range and its owning group,
                            ' so the text comes from that helper and not from a plain address.
                            Dim RangeAddress As String = GetReportDisplayString(CellRangeInMemory, GroupInMemory)
                            .Rows.Add(GenerateGenericRowVerticalTable(
                                      New String() {GetReportLocalizedString(STR_TABLEITEM_CELLRANGE), RangeAddress},
                                      {CellType.Label, CellType.Value}, , False))
                        End If
                    Next CellRangeInMemory

                End If
            Next i

            .EndInit()
        End With

        Return ReportTable

    End Function

    ''' <summary>
    ''' Builds a fixed header plus six setting rows from ModelInMemory.Results.ReportInformation. No
    ''' row depends on the solver mode.
    ''' </summary>
    Private Function BuildSimulationSettingsTable() As XRTable

        Dim ReportTable As New XRTable

        With ReportTable

            .BeginInit()

            .Rows.Add(GenerateGenericRowVerticalTable(
                      New String() {GetReportLocalizedString("TableTitle_SimulationSettings")},
                      {CellType.Header}))

            Dim NumIterations As String = ""
            ' A value of -1 means the iteration count was not overridden and prints the common
            ' "not overridden" string. Any other value uses the "#,##0" pattern, so 5000 prints
            ' with a thousands separator.
            If ModelInMemory.Results.ReportInformation.Simulation_NumIterations = -1 Then
                NumIterations = Context.CommonString(CommonString.STR_COMMON_NOTOVERRIDDEN)
            Else
                NumIterations = FormatUtil.FormatSimpleValue(ModelInMemory.Results.ReportInformation.Simulation_NumIterations, False, Context, "#,##0", False, True)
            End If
            ' Unlike the later rows, this call passes no border flag and relies on the row
            ' generator's default for that parameter.
            .Rows.Add(GenerateGenericRowVerticalTable(
                      New String() {GetReportLocalizedString("TableItem_NumberIterations"), NumIterations},
                      {CellType.Label, CellType.Value}))

            .Rows.Add(GenerateGenericRowVerticalTable(
                      New String() {GetReportLocalizedString("TableItem_SamplingType"), EnumText.SamplingType(Context, ModelInMemory.Results.ReportInformation.Simulation_SamplingType)},
                      {CellType.Label, CellType.Value}, , False))

            .Rows.Add(GenerateGenericRowVerticalTable(
                      New String() {GetReportLocalizedString("TableItem_RandomGenerator"), EnumText.RandomNumberGenerator(Context, ModelInMemory.Results.ReportInformation.Simulation_RandomNumberGenerator)},
                      {CellType.Label, CellType.Value}, , False))

            Dim RandomSeedGenerator As String = ""
            ' When the seed is automatic, the seed number is inserted into the localized
            ' TableValue_RandomSeed text. A fixed seed prints as its bare number.
            If ModelInMemory.Results.ReportInformation.RandomNumberSeedIsAuto Then
                RandomSeedGenerator = GetReportLocalizedString("TableValue_RandomSeed", ModelInMemory.Results.ReportInformation.RandomNumberSeed.ToString)
            Else
                RandomSeedGenerator = ModelInMemory.Results.ReportInformation.RandomNumberSeed.ToString
            End If
            .Rows.Add(GenerateGenericRowVerticalTable(
                      New String() {GetReportLocalizedString("TableItem_RandomGeneratorSeed"), RandomSeedGenerator},
                      {CellType.Label, CellType.Value}, , False))

            ' These literal TRUE/FALSE values are not run through localization, unlike the other
            ' values in this table.
            Dim RandomSeedChanges = If(ModelInMemory.Results.ReportInformation.Simulation_RandomSeedChangesForMultipleSimulations = True, "TRUE", "FALSE")
            .Rows.Add(GenerateGenericRowVerticalTable(
                      New String() {GetReportLocalizedString("TableItem_RandomSeedChanges"), RandomSeedChanges},
                      {CellType.Label, CellType.Value}, , False))

            .EndInit()

        End With

        Return ReportTable

    End Function

#End Region

End Class
