Imports Microsoft.Office.Interop

''' <summary>The stress analysis dialog and its input group dialog.</summary>
Public Class StressDialogsTests

    <Fact>
    Public Sub AnalysisDialogShowsTheGroupsAndReturnsTheSetup()
        Dim l_Context = NewRiskContext()
        ' The first sheet of a new workbook gives real ranges for the monitored cell and for the
        ' inputs.
        Dim l_Sheet As Excel.Worksheet = l_Context.ExcelApplication.Workbooks.Add().Worksheets(1)
        Dim l_Setup As New StressAnalysisSetup(l_Context) With {.CellToMonitor = l_Sheet.Range("C1")}
        ' One input group spans A1:A2, and each of its cells gets one single input.
        Dim l_Group As New StressAnalysisSetup.InputGroup(l_Context) With {.Ranges = {l_Sheet.Range("A1:A2")}}
        For Each l_Address In {"A1", "A2"}
            ' Each input is enabled, uses a normal distribution at position 1 and is named after
            ' its own address, which gives the group two entries.
            l_Group.SingleInputs.Add(New StressAnalysisSetup.AnalysisInput(l_Context) With {.Cell = l_Sheet.Range(l_Address), .DistributionPosition = 1, .Enabled = True,
                                     .FormulaLocal = "RiskNormal(10,1)", .ResolvedDefaultName = l_Address})
        Next
        l_Setup.Inputs.Add(l_Group)
        Using l_Dialog As New StressAnalysisDialog(l_Context)
            l_Dialog.SetDialogState(l_Setup)
            l_Dialog.Show()
            l_Dialog.DXCheckIncludeQuickReport.Checked = True
            l_Dialog.DXCheckIncludeBoxWhiskerPlot.Checked = False
            ' Index 1 of the radio group turns on stressing inputs simultaneously.
            l_Dialog.PalRadioGroupStressInputsSimulataneously.SelectedIndex = 1
            ' GetDialogState creates the result and hands it back by reference, so the variable
            ' starts as Nothing.
            Dim l_Result As StressAnalysisSetup = Nothing
            l_Dialog.GetDialogState(l_Result)
            ' "$C$1" is Excel's absolute address for C1.
            Assert.Equal("$C$1", l_Result.CellToMonitor.Address)
            Assert.Equal(2, l_Result.Inputs.Single().SingleInputs.Count)
            Assert.True(l_Result.StressMultipleInputsSimultaneously)
            ' Ticking the quick report and unticking the box-whisker plot should leave exactly
            ' Summary, Quick and ComparisonGraphs. The test touches neither of the other two
            ' flags.
            Assert.Equal(StressAnalysisSetup.ReportType.SummaryReport Or StressAnalysisSetup.ReportType.QuickReport Or StressAnalysisSetup.ReportType.ComparisonGraphs,
                         l_Result.IncludedReports)
        End Using
    End Sub

End Class
