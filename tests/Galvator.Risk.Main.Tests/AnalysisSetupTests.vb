''' <summary>Stress analysis settings kept in the model workbook between sessions, as the Stress Analysis dialog saves them.</summary>
Public Class AnalysisSetupTests

    <Fact>
    Public Sub StressSetupIsSavedInTheWorkbookAndCleared()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        ' Three settings are saved and read back below: the monitored cell, the
        ' simultaneous-stress flag and the report destination.
        Dim l_Setup As New StressAnalysisSetup(l_Context) With {.CellToMonitor = l_Workbook.Worksheets(1).Range("D10"),
                                                               .StressMultipleInputsSimultaneously = True,
                                                               .ReportDestination = Galvator.DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook}
        l_Setup.SaveSettings(l_Workbook)

        Dim l_Loaded As Boolean
        ' Passing a workbook to the constructor reads the saved settings, and l_Loaded reports
        ' through ByRef whether they were taken.
        Dim l_Read As New StressAnalysisSetup(l_Context, l_Workbook, l_Loaded)
        Assert.True(l_Loaded)
        Assert.Equal("$D$10", l_Read.CellToMonitor.Address)
        Assert.True(l_Read.StressMultipleInputsSimultaneously)
        Assert.Equal(Galvator.DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook, l_Read.ReportDestination)

        ' Settings written for a newer version than the running one are left alone.
        Dim l_Older As New StressAnalysisSetup(NewRiskContext("8.0.0"), l_Workbook, l_Loaded)
        ' The context made with "8.0.0" counts as older than the version that saved, so it reports
        ' nothing loaded.
        Assert.False(l_Loaded)

        ' After clearing, a read loads nothing and CellToMonitor stays Nothing.
        StressAnalysisSetup.ClearWorkbookInformation(l_Workbook)
        Dim l_Cleared As New StressAnalysisSetup(l_Context, l_Workbook, l_Loaded)
        Assert.False(l_Loaded)
        Assert.Null(l_Cleared.CellToMonitor)
    End Sub

    <Fact>
    Public Sub StressSetupWithInputsButNoCellToMonitorIsSaved()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Cell = l_Workbook.Worksheets(1).Range("B2")
        Dim l_Group As New StressAnalysisSetup.InputGroup(l_Context) With {.Ranges = {l_Cell}}
        l_Group.SingleInputs.Add(New StressAnalysisSetup.AnalysisInput(l_Context) With {.Cell = l_Cell, .Enabled = True, .DistributionPosition = 1})
        Dim l_Setup As New StressAnalysisSetup(l_Context) With {.Inputs = New List(Of StressAnalysisSetup.InputGroup) From {l_Group}}
        ' The settings are saved even with no cell to monitor.
        l_Setup.SaveSettings(l_Workbook)

        Dim l_Loaded As Boolean
        Dim l_Read As New StressAnalysisSetup(l_Context, l_Workbook, l_Loaded)
        Assert.True(l_Loaded)
        Assert.Null(l_Read.CellToMonitor)
        ' The group comes back with the null monitor cell.
        Assert.Single(l_Read.Inputs)
    End Sub

    <Fact>
    Public Sub ClearingASubstitutionFormulaClearsBothForms()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Group As New StressAnalysisSetup.InputGroup(l_Context)
        l_Group.SubstitutionFunction = "=RiskNormal(10,1)"
        ' Setting either form of the substitution formula to "" clears the other form too. Only
        ' the empty case is checked here.
        l_Group.SubstitutionFunctionLocal = ""
        Assert.Equal("", l_Group.SubstitutionFunction)

        l_Group.SubstitutionFunctionLocal = "=RiskNormal(10,1)"
        ' The same rule holds in the other direction.
        l_Group.SubstitutionFunction = ""
        Assert.Equal("", l_Group.SubstitutionFunctionLocal)

        Dim l_Input As New StressAnalysisSetup.AnalysisInput(l_Context)
        l_Input.SubstitutionFunctionIndividual = "=RiskNormal(10,1)"
        ' An individual input's pair of forms follows the same rule.
        l_Input.SubstitutionFunctionIndividualLocal = ""
        Assert.Equal("", l_Input.SubstitutionFunctionIndividual)
    End Sub

End Class
