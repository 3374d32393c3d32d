Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The reports of a what-if analysis, written after the run: a summary sheet (mean, standard
''' deviation, minimum and maximum of each selected output in each simulation) and an output
''' detail sheet (5th, 50th and 95th percentiles), in the active or a new workbook.
''' </summary>
Friend NotInheritable Class WhatIfAnalysisReports

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so it is used only through
    ''' the shared Generate.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Sub Generate(ByVal p_Context As RiskContext, ByVal p_Settings As WhatIfAnalysisSettings)
        Dim l_Report As WhatIfAnalysisReportSettings = p_Settings.ReportSettings
        ' Nothing is written, and no workbook is added, when there are no report settings or
        ' neither report is chosen.
        If l_Report Is Nothing OrElse Not (l_Report.SummaryReport OrElse l_Report.OutputDetailReport) Then Return
        ' The list is built once, so both sheets show the same outputs in the same row order.
        Dim l_Outputs As List(Of SimulatedOutput) = l_Report.GetSelectedSimulatedOutputs(-1).ToList()
        If l_Outputs.Count = 0 Then Return

        Dim l_Workbook As Excel.Workbook = If(l_Report.ReportDestination = ReportExcelWorkbookType.NewWorkbook,
                                               p_Context.ExcelApplication.Workbooks.Add(), p_Context.ExcelApplication.ActiveWorkbook)
        If l_Report.SummaryReport Then
            ' WriteSheet places values by position, so the statistic order here must match the
            ' heading order.
            WriteSheet(l_Workbook, "What-If Summary", l_Outputs,
                       {"Mean", "Std. Deviation", "Minimum", "Maximum"},
                       Function(o) {o.Statistic(DistributionStatistic.Mean), o.Statistic(DistributionStatistic.StdDeviation),
                                    o.Statistic(DistributionStatistic.Minimum), o.Statistic(DistributionStatistic.Maximum)})
        End If
        If l_Report.OutputDetailReport Then
            WriteSheet(l_Workbook, "What-If Output Detail", l_Outputs,
                       {"5%", "50%", "95%"},
                       Function(o) {o.Statistic(DistributionStatistic.Percentile, 0.05), o.Statistic(DistributionStatistic.Percentile, 0.5),
                                    o.Statistic(DistributionStatistic.Percentile, 0.95)})
        End If
    End Sub

    ''' <summary>
    ''' One row per output and simulation: output, simulation name, then the statistics.
    ''' </summary>
    Private Shared Sub WriteSheet(ByVal p_Workbook As Excel.Workbook, ByVal p_Name As String, ByVal p_Outputs As List(Of SimulatedOutput),
                                  ByVal p_Headings As String(), ByVal p_Values As Func(Of SimulatedOutput, Double()))
        Dim l_Sheet As Excel.Worksheet = CType(p_Workbook.Worksheets.Add(), Excel.Worksheet)
        l_Sheet.Name = XLWorksheet.GenerateUniqueName(p_Workbook, p_Name)
        ' VB array bounds are upper indexes, so the array has one heading row plus one row per
        ' output, and two label columns plus one per heading; 3 outputs with 4 headings give 4
        ' rows by 6 columns.
        Dim l_Data(p_Outputs.Count, p_Headings.Length + 1) As Object
        l_Data(0, 0) = "Output"
        l_Data(0, 1) = "Simulation"
        For l_Col As Integer = 0 To p_Headings.Length - 1
            l_Data(0, l_Col + 2) = p_Headings(l_Col)
        Next
        For l_Row As Integer = 0 To p_Outputs.Count - 1
            Dim l_Output As SimulatedOutput = p_Outputs(l_Row)
            l_Data(l_Row + 1, 0) = l_Output.Name
            l_Data(l_Row + 1, 1) = l_Output.SimulationName
            Dim l_Values As Double() = p_Values(l_Output)
            ' The delegate must not return more values than there are headings; with fewer, the
            ' remaining cells stay empty.
            For l_Col As Integer = 0 To l_Values.Length - 1
                l_Data(l_Row + 1, l_Col + 2) = l_Values(l_Col)
            Next
        Next
        ' The range is resized to the array's exact shape from A1 (4 by 6 in the example), so the
        ' whole table is written in one Value assignment rather than cell by cell.
        XLRange.Resize(l_Sheet.Range("A1"), p_Outputs.Count + 1, p_Headings.Length + 2).Value = l_Data
    End Sub

End Class
