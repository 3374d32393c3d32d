Imports Microsoft.Office.Interop
Imports Galvator.DT.Reporting
Imports Galvator.Evolver.Reporting

''' <summary>
''' Builds a finished run by hand, then checks the summary report made from it. The helper sets up
''' the workbook model and its in-memory run copy and fills the run's Results with fixed times,
''' trial counts and per-cell report information. ReportServer.CreateOptimizationReport then writes
''' a summary to a new workbook, and the test gathers every non-empty cell text from it.
''' </summary>
Public Class ReportTests

    ''' <summary>A workbook model whose last run (maximize B1 = 2 * A1 over A1 in 0..10, a day and an hour long) found A1 = 10.</summary>
    Private Function CompletedRun(p_Context As EvolverContext) As OptModelInWorkbook
        Dim l_Workbook = NewUserWorkbook(p_Context)
        Dim l_Sheet As Excel.Worksheet = l_Workbook.Worksheets(1)
        ' The starting value 3 matches the original value recorded for A1 in the report
        ' information below.
        l_Sheet.Range("A1").Value = 3
        l_Sheet.Range("B1").Formula = "=A1*2"
        Dim l_Model = p_Context.KnownWorkbooks(l_Workbook).OptimizerModel
        l_Model.Goal.CellToOptimize = l_Sheet.Range("B1")
        l_Model.Goal.GoalType = OptimizerGoalType.Maximize
        l_Model.AdjustableCellGroups.Add(OptimizerSolvingMethod.Recipe).AdjustableCellRanges.Add(l_Sheet.Range("A1"), 0, Nothing, 10, Nothing)
        Dim l_Run As New OptModelInMemory(l_Model)
        l_Run.CopyFrom(l_Model)
        l_Model.CurrentOptModel = l_Run
        p_Context.OptRunInfo.ModelInWorkbook = l_Model
        With l_Run.Results
            ' 90005 seconds is 90000 seconds, or 25 hours, plus 5 seconds, so the report shows
            ' 25:00:05 instead of rolling over into days.
            .StartTime = New Date(2024, 1, 2, 10, 0, 0) : .FinishTime = .StartTime.AddSeconds(90005) : .OptimizationTimeInSeconds = 90005
            .NumTrials = 40 : .NumValidTrials = 1 : .BestTrialNumber = 17 : .StopReason = OptimizerStopReason.Trials
            With .ReportInformation
                ' These columns run in parallel, one entry per adjustable cell: its address,
                ' number format, original value and best value.
                .AdjustableCellAddressStringsCol.Add("A1") : .AdjustableCellNumberFormatCol.Add("General")
                .AdjustableCellOriginalValCol.Add(3) : .AdjustableCellBestValCol.Add(10)
                .TargetCellNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(p_Context, OptQuantityType.TargetCell, False)
                .RuntimeOptimizationEngine = OptimizerEngine.GeneticAlgorithm
            End With
        End With
        Return l_Model
    End Function

    <Fact>
    Public Sub SummaryReportOfARunGoesToANewWorkbook()
        Dim l_Context = NewContext()
        Dim l_Model = CompletedRun(l_Context)
        ' Taking the count first checks that exactly one workbook is added.
        Dim l_Before = l_Context.ExcelApplication.Workbooks.Count
        ReportServer.CreateOptimizationReport(l_Model, l_Context, OptimizationReport.Summary, ReportExcelWorkbookType.NewWorkbook)
        Assert.Equal(l_Before + 1, l_Context.ExcelApplication.Workbooks.Count)
        ' The new report workbook is the active one.
        Dim l_Report As Excel.Workbook = l_Context.ExcelApplication.ActiveWorkbook
        Dim l_Texts As New List(Of String)
        For Each l_Sheet As Excel.Worksheet In l_Report.Worksheets
            For Each l_Cell As Excel.Range In l_Sheet.UsedRange.Cells
                ' Empty cells are skipped; CStr turns numbers into text, so 40 is matched as "40".
                If l_Cell.Value IsNot Nothing Then l_Texts.Add(CStr(l_Cell.Value))
            Next
        Next
        ' The summary names the goal cell and gives the run's trial counts, best trial and total time (25 hours and 5 seconds).
        Assert.Contains("Sheet1!B1", l_Texts)
        Assert.Contains("40", l_Texts)
        Assert.Contains("17", l_Texts)
        Assert.Contains("25:00:05", l_Texts)
    End Sub

End Class
