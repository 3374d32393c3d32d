Imports Microsoft.Office.Interop

''' <summary>The RISKOptimizer summary report of a finished run, as the Risk manager makes it into a new workbook.</summary>
Public Class OptimizationReportTests

    ''' <summary>A workbook model whose last run (maximize B1 = 2 * A1 over A1 in 0..10) found A1 = 10.</summary>
    Private Function CompletedRun(p_Context As RiskContext) As OptModelInWorkbook
        Dim l_Workbook = p_Context.ExcelApplication.Workbooks.Add()
        Dim l_Sheet As Excel.Worksheet = l_Workbook.Worksheets(1)
        l_Sheet.Range("A1").Value = 3
        l_Sheet.Range("B1").Formula = "=A1*2"
        Dim l_Model As New OptModelInWorkbook(p_Context, l_Workbook)
        Dim l_Run As New OptModelInMemory(p_Context, l_Workbook, True)
        l_Run.Goal.CellToOptimize = l_Sheet.Range("B1")
        l_Run.Goal.GoalType = OptimizerGoalType.Maximize
        l_Model.CurrentOptModel = l_Run
        p_Context.OptRunInfo = New OptRunInfo() With {.ModelInWorkbook = l_Model}
        With l_Run.Results
            .StartTime = New Date(2024, 1, 2, 10, 0, 0) : .FinishTime = .StartTime.AddSeconds(5) : .OptimizationTimeInSeconds = 5
            .NumTrials = 40 : .NumValidTrials = 1 : .BestTrialNumber = 17 : .StopReason = OptimizerStopReason.Trials
            With .ReportInformation
                .AdjustableCellAddressStringsCol.Add("A1") : .AdjustableCellNumberFormatCol.Add("General")
                .AdjustableCellOriginalValCol.Add(3) : .AdjustableCellBestValCol.Add(10)
                .TargetCellNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(p_Context, OptQuantityType.TargetCell, False)
            End With
        End With
        Return l_Model
    End Function

    ''' <summary>Every cell text of the active workbook.</summary>
    Private Function ActiveWorkbookTexts(p_Context As RiskContext) As List(Of String)
        Dim l_Texts As New List(Of String)
        For Each l_Sheet As Excel.Worksheet In p_Context.ExcelApplication.ActiveWorkbook.Worksheets
            For Each l_Cell As Excel.Range In l_Sheet.UsedRange.Cells
                If l_Cell.Value IsNot Nothing Then l_Texts.Add(CStr(l_Cell.Value))
            Next
        Next
        Return l_Texts
    End Function

    <Fact>
    Public Sub RunTimesOfADayOrMoreCountTheDaysInTheHours()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Model = CompletedRun(l_Context)
        ' 27 hours in all; the best trial came after 1 day, 2 hours, 3 minutes and 4 seconds.
        l_Model.CurrentOptModel.Results.OptimizationTimeInSeconds = 97200
        l_Model.CurrentOptModel.Results.BestTrialSecondsToGet = 93784
        ReportServer.CreateOptimizationReport(l_Model, l_Context, OptimizationReport.Summary, ReportExcelWorkbookType.NewWorkbook)
        Dim l_Texts = ActiveWorkbookTexts(l_Context)
        Assert.Contains("27:00:00", l_Texts)
        Assert.Contains("26:03:04", l_Texts)
    End Sub

End Class
