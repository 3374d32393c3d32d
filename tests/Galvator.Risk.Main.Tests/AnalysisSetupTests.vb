''' <summary>Stress analysis settings kept in the model workbook between sessions, as the Stress Analysis dialog saves them.</summary>
Public Class AnalysisSetupTests

    <Fact>
    Public Sub StressSetupIsSavedInTheWorkbookAndCleared()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Setup As New StressAnalysisSetup(l_Context) With {.CellToMonitor = l_Workbook.Worksheets(1).Range("D10"),
                                                               .StressMultipleInputsSimultaneously = True,
                                                               .ReportDestination = Galvator.DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook}
        l_Setup.SaveSettings(l_Workbook)

        Dim l_Loaded As Boolean
        Dim l_Read As New StressAnalysisSetup(l_Context, l_Workbook, l_Loaded)
        Assert.True(l_Loaded)
        Assert.Equal("$D$10", l_Read.CellToMonitor.Address)
        Assert.True(l_Read.StressMultipleInputsSimultaneously)
        Assert.Equal(Galvator.DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook, l_Read.ReportDestination)

        ' Settings written for a newer version than the running one are left alone.
        Dim l_Older As New StressAnalysisSetup(NewRiskContext("8.0.0"), l_Workbook, l_Loaded)
        Assert.False(l_Loaded)

        StressAnalysisSetup.ClearWorkbookInformation(l_Workbook)
        Dim l_Cleared As New StressAnalysisSetup(l_Context, l_Workbook, l_Loaded)
        Assert.False(l_Loaded)
        Assert.Null(l_Cleared.CellToMonitor)
    End Sub

End Class
