' Builds the summary tables of an optimization report from the results held in
' ModelInMemory.Results. There are three builders: one for the standard optimizer, one for the
' constraint solver, and BuildEFSummaryTable. Each builder opens a DXTable with BeginInit and adds
' a title row. It then adds label/value rows through GenerateGenericRowVerticalTable and closes
' the table with EndInit before returning it. Counts are formatted as text on the spot. Objective
' values go in as raw objects with a matching formatter array, so the row generator formats them.
' The first two builders also advance an optional progress window.
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

Partial Public Class DXOptimizationReport
    Inherits DXReportObject

    ''' <summary>
    ''' Lays out trial counts first, then two blocks for the original and best values, then timing
    ''' and the stop reason. Each value block holds the value without penalties, the soft-constraint
    ''' penalty and the penalized result. The progress window is advanced three times: after the
    ''' original block, after the best block and after EndInit.
    ''' </summary>
    Private Function BuildOptimizationSummaryTable(p_ProgressWindow As ISimpleProgressWindow) As DXTable

        Dim lTable = New DXTable(True)
        Dim lOptResults = ModelInMemory.Results
        Dim lOptReportInfo = lOptResults.ReportInformation

        With lTable
            .BeginInit()

            ' The target cell's own formatter serves every statistic except Target.
            Dim lDefaultNumberFormatter As DT.XLUtil.OptimizationNumberFormatter = lOptReportInfo.TargetCellNumberFormatter
            ' A new percentage formatter is built on each call, with percentFormat, for when the
            ' goal statistic is Target.
            Dim lPercentageNumberFormatter As New DT.XLUtil.OptimizationNumberFormatter(Context, OptQuantityType.TargetCell, False, False, percentFormat)

            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableTitle_Results")}, {CellType.Header}))

            ' "#,##0" groups thousands with no decimals, so 12345 valid trials shows as 12,345 in
            ' a context with comma grouping.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_ValidTrials"), FormatUtil.FormatSimpleValue(ModelInMemory.Results.NumValidTrials, False, Context, "#,##0", False, True)}, {CellType.Header, CellType.Value}))
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TotalTrials"), FormatUtil.FormatSimpleValue(ModelInMemory.Results.NumTrials, False, Context, "#,##0", False, True)}, {CellType.Header, CellType.Value}))
            ' Value rows pass the raw Double plus a formatter array whose Nothing entry leaves the
            ' label column unformatted. Only the formatter differs between the two branches.
            If ModelInMemory.Goal.StatisticToOptimize <> OptimizerStatistic.Target Then
                .Rows.Add(GenerateGenericRowVerticalTable(New Object() {GetReportLocalizedString("TableItem_OriginalValue"), ModelInMemory.Results.OriginalValueWithoutPenalties}, {Nothing, lDefaultNumberFormatter}, {CellType.Header, CellType.Value}))
            Else
                .Rows.Add(GenerateGenericRowVerticalTable(New Object() {GetReportLocalizedString("TableItem_OriginalValue"), ModelInMemory.Results.OriginalValueWithoutPenalties}, {Nothing, lPercentageNumberFormatter}, {CellType.Header, CellType.Value}))
            End If


            ' The penalty is not stored and is derived as the penalized value minus the
            ' unpenalized one. For example, 105.5 - 100 shows as 5.50 with "0.00", and a zero
            ' penalty shows as 0.00.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_SoftConstraintsPenalties"), FormatUtil.FormatSimpleValue((ModelInMemory.Results.OriginalValueWithPenalties - ModelInMemory.Results.OriginalValueWithoutPenalties), False, Context, "0.00", False, False)}, {CellType.Header, CellType.Value}, 1))
            If ModelInMemory.Goal.StatisticToOptimize <> OptimizerStatistic.Target Then
                ' The result row repeats the statistic test so the penalized value uses the same
                ' formatter as the original value above it.
                .Rows.Add(GenerateGenericRowVerticalTable(New Object() {GetReportLocalizedString("TableItem_Result"), ModelInMemory.Results.OriginalValueWithPenalties}, {Nothing, lDefaultNumberFormatter}, {CellType.Header, CellType.Value}, 1))
            Else
                .Rows.Add(GenerateGenericRowVerticalTable(New Object() {GetReportLocalizedString("TableItem_Result"), ModelInMemory.Results.OriginalValueWithPenalties}, {Nothing, lPercentageNumberFormatter}, {CellType.Header, CellType.Value}, 1))
            End If
            ' Counts one progress step for the finished original-value block.
            Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow)

            If ModelInMemory.Goal.StatisticToOptimize <> OptimizerStatistic.Target Then
                ' The best-value block mirrors the original-value block row for row, reading the
                ' Best* fields instead.
                .Rows.Add(GenerateGenericRowVerticalTable(New Object() {GetReportLocalizedString("TableItem_BestValueFound"), ModelInMemory.Results.BestValueWithoutPenalties}, {Nothing, lDefaultNumberFormatter}, {CellType.Header, CellType.Value}))
            Else
                .Rows.Add(GenerateGenericRowVerticalTable(New Object() {GetReportLocalizedString("TableItem_BestValueFound"), ModelInMemory.Results.BestValueWithoutPenalties}, {Nothing, lPercentageNumberFormatter}, {CellType.Header, CellType.Value}))
            End If
            ' Same derivation as the original penalty: best with penalties minus best without,
            ' with "0.00".
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_SoftConstraintsPenalties"), FormatUtil.FormatSimpleValue((ModelInMemory.Results.BestValueWithPenalties - ModelInMemory.Results.BestValueWithoutPenalties), False, Context, "0.00", False, False)}, {CellType.Header, CellType.Value}, 1))
            If ModelInMemory.Goal.StatisticToOptimize <> OptimizerStatistic.Target Then
                .Rows.Add(GenerateGenericRowVerticalTable(New Object() {GetReportLocalizedString("TableItem_Result"), ModelInMemory.Results.BestValueWithPenalties}, {Nothing, lDefaultNumberFormatter}, {CellType.Header, CellType.Value}, 1))
            Else
                .Rows.Add(GenerateGenericRowVerticalTable(New Object() {GetReportLocalizedString("TableItem_Result"), ModelInMemory.Results.BestValueWithPenalties}, {Nothing, lPercentageNumberFormatter}, {CellType.Header, CellType.Value}, 1))
            End If
            ' Counts one progress step for the finished best-value block.
            Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow)

            ' An empty format string is passed here, unlike the "#,##0" used for the trial counts.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_BestTrialNumber"), FormatUtil.FormatSimpleValue(ModelInMemory.Results.BestTrialNumber, False, Context, "", False, False)}, {CellType.Header, CellType.Value}, 1))
            ' The hours are the total hours, whole days included, as TimeSpan's "hh" would drop
            ' the days. For example, 90,000 seconds (1 day 1 hour) shows as 25:00:00. The same
            ' applies to every other elapsed-time row built this way.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TimeBestValue"), String.Format("{0:00}:{1:mm\:ss}", Math.Floor(TimeSpan.FromSeconds(ModelInMemory.Results.BestTrialSecondsToGet).TotalHours), TimeSpan.FromSeconds(ModelInMemory.Results.BestTrialSecondsToGet))}, {CellType.Header, CellType.Value}, 1))
            ' The stop reason enum is turned into display text for the report Context.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_ReasonOptimizationStopped"), OptUtilsGeneral.StopReasonToDisplayString(Context, ModelInMemory.Results.StopReason)}, {CellType.Header, CellType.Value}))
            ' Start and finish times are passed as OLE Automation date numbers. Their formatting
            ' uses the fixed Language.English rather than the report Context that the other rows
            ' use.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TimeOptimizationStarted"), FormatUtil.FormatSimpleValue(lOptResults.StartTime.ToOADate(), True, Language.English, "", False, False)}, {CellType.Header, CellType.Value}))
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TimeOptimizationFinished"), FormatUtil.FormatSimpleValue(lOptResults.FinishTime.ToOADate(), True, Language.English, "", False, False)}, {CellType.Header, CellType.Value}))
            ' Total run time uses the same hours format. For example, 3,725 seconds gives
            ' TotalHours 1.03, floored to 1, so it shows as 01:02:05. Runs of 100 hours or more
            ' widen the first field, as in 100:00:00.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TotalOptimizationTime"), String.Format("{0:00}:{1:mm\:ss}", Math.Floor(TimeSpan.FromSeconds(lOptResults.OptimizationTimeInSeconds).TotalHours), TimeSpan.FromSeconds(lOptResults.OptimizationTimeInSeconds))}, {CellType.Header, CellType.Value}))
            ' EndInit comes after the last row so the table finishes initializing with all rows in
            ' place.
            .EndInit()
        End With
        ' The third and last progress step for this table.
        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow)
        Return lTable
    End Function

    ''' <summary>
    ''' A shorter variant for constraint-solver runs, declared to return XRTable. It has no
    ''' valid-trial row, no soft-penalty rows and no percentage branch, so every objective row uses
    ''' the target cell formatter. The progress window is advanced twice.
    ''' </summary>
    Private Function BuildConstraintSolverSummaryTable(p_ProgressWindow As ISimpleProgressWindow) As DevExpress.XtraReports.UI.XRTable

        Dim lTable = New DXTable(True)
        Dim lOptResults = ModelInMemory.Results
        Dim lOptReportInfo = lOptResults.ReportInformation

        With lTable
            .BeginInit()

            Dim lDefaultNumberFormatter As DT.XLUtil.OptimizationNumberFormatter = lOptReportInfo.TargetCellNumberFormatter

            ' The title key is the same one the standard optimizer table uses.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableTitle_Results")}, {CellType.Header}))

            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TotalTrials"), FormatUtil.FormatSimpleValue(ModelInMemory.Results.NumTrials, False, Context, "#,##0", False, True)}, {CellType.Header, CellType.Value}))

            ' The objective value is first turned into display text by
            ' ConstraintSolver_ObjFuncValToDisplayString. The default formatter is still passed
            ' alongside it in the formatter array.
            .Rows.Add(GenerateGenericRowVerticalTable(New Object() {GetReportLocalizedString("TableItem_OriginalValue"), OptUtilsGeneral.ConstraintSolver_ObjFuncValToDisplayString(Context, ModelInMemory.Results.OriginalValueWithoutPenalties, True)}, {Nothing, lDefaultNumberFormatter}, {CellType.Header, CellType.Value}))

            ' The best value goes through the same conversion as the original value, so both rows
            ' read alike.
            .Rows.Add(GenerateGenericRowVerticalTable(New Object() {GetReportLocalizedString("TableItem_BestValueFound"), OptUtilsGeneral.ConstraintSolver_ObjFuncValToDisplayString(Context, ModelInMemory.Results.BestValueWithoutPenalties, True)}, {Nothing, lDefaultNumberFormatter}, {CellType.Header, CellType.Value}))

            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_BestTrialNumber"), FormatUtil.FormatSimpleValue(ModelInMemory.Results.BestTrialNumber, False, Context, "", False, False)}, {CellType.Header, CellType.Value}, 1))
            ' Time to best value uses the whole-hours format described in the standard optimizer
            ' table.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TimeBestValue"), String.Format("{0:00}:{1:mm\:ss}", Math.Floor(TimeSpan.FromSeconds(ModelInMemory.Results.BestTrialSecondsToGet).TotalHours), TimeSpan.FromSeconds(ModelInMemory.Results.BestTrialSecondsToGet))}, {CellType.Header, CellType.Value}, 1))
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_ReasonOptimizationStopped"), OptUtilsGeneral.StopReasonToDisplayString(Context, ModelInMemory.Results.StopReason)}, {CellType.Header, CellType.Value}))
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TimeOptimizationStarted"), FormatUtil.FormatSimpleValue(lOptResults.StartTime.ToOADate(), True, Language.English, "", False, False)}, {CellType.Header, CellType.Value}))
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TimeOptimizationFinished"), FormatUtil.FormatSimpleValue(lOptResults.FinishTime.ToOADate(), True, Language.English, "", False, False)}, {CellType.Header, CellType.Value}))
            ' Total run time, in hours:minutes:seconds with the hours not wrapped at 24.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TotalOptimizationTime"), String.Format("{0:00}:{1:mm\:ss}", Math.Floor(TimeSpan.FromSeconds(lOptResults.OptimizationTimeInSeconds).TotalHours), TimeSpan.FromSeconds(lOptResults.OptimizationTimeInSeconds))}, {CellType.Header, CellType.Value}))
            ' Unlike the standard optimizer table, the first progress step is counted before
            ' EndInit rather than between value blocks.
            Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow)
            .EndInit()
        End With
        ' The second progress step for this table, after initialization ends.
        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow)
        Return lTable
    End Function

    ''' <summary>
    ''' Takes no progress window, so it never advances one. It uses two header-only rows, Summary
    ''' and then Trials, with the two trial counts beneath Trials. The stop reason and timing rows
    ''' follow, as in the other tables.
    ''' </summary>
    Private Function BuildEFSummaryTable() As DevExpress.XtraReports.UI.XRTable

        Dim lTable = New DXTable(True)
        Dim lOptResults = ModelInMemory.Results
        Dim lOptReportInfo = lOptResults.ReportInformation

        With lTable
            .BeginInit()
            ' A single-cell header row acts as the table title, in place of the TableTitle_Results
            ' key the other two builders use.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_Summary")}, {CellType.Header}))

            ' A header-only row with no value cell heads the two count rows that follow.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_Trials")}, {CellType.Header}))
            ' Valid and total trial counts both pass 1 as the trailing argument, like the rows
            ' placed under a heading in the other tables.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_ValidSomeConstraining"), FormatUtil.FormatSimpleValue(ModelInMemory.Results.NumValidTrials, False, Context, "#,##0", False, True)}, {CellType.Header, CellType.Value}, 1))
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TotalTrials"), FormatUtil.FormatSimpleValue(ModelInMemory.Results.NumTrials, False, Context, "#,##0", False, True)}, {CellType.Header, CellType.Value}, 1))
            ' The stop reason and the three timing rows match those of the other two tables.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_ReasonOptimizationStopped"), OptUtilsGeneral.StopReasonToDisplayString(Context, ModelInMemory.Results.StopReason)}, {CellType.Header, CellType.Value}))
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TimeOptimizationStarted"), FormatUtil.FormatSimpleValue(lOptResults.StartTime.ToOADate(), True, Language.English, "", False, False)}, {CellType.Header, CellType.Value}))
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TimeOptimizationFinished"), FormatUtil.FormatSimpleValue(lOptResults.FinishTime.ToOADate(), True, Language.English, "", False, False)}, {CellType.Header, CellType.Value}))
            ' Elapsed time here also shows total hours, so 90,000 seconds still reads 25:00:00.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableItem_TotalOptimizationTime"), String.Format("{0:00}:{1:mm\:ss}", Math.Floor(TimeSpan.FromSeconds(lOptResults.OptimizationTimeInSeconds).TotalHours), TimeSpan.FromSeconds(lOptResults.OptimizationTimeInSeconds))}, {CellType.Header, CellType.Value}))
            .EndInit()
        End With
        ' The table is returned already closed by EndInit.
        Return lTable
    End Function

End Class
