' Two tests build the same stress analysis on the active sheet of a freshly opened test workbook:
' output cell A6, a set of report flags, and three inputs that reference cells A1 to A4. The
' round-trip test writes those settings into the workbook, builds a second analysis from the same
' workbook, and asserts that every value it checks comes back. It uses AssertReferenceInfo to
' compare each stored input reference. The run test records which workbooks are already open, runs
' the analysis with reports placed in a new workbook, and then closes every workbook that was not
' in that record. Each test closes its workbooks without saving, inside a Finally block.
Option Strict On
Option Explicit On

Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Imports Galvator.Risk
Imports Galvator.Risk.Manager
Imports Galvator.Risk.XDK

Imports Excel = Microsoft.Office.Interop.Excel

Public Class Test_RiskStressAnalysis
    Inherits TestSet

#Region "Test Methods"

''' <summary>
''' Builds the analysis in memory, persists it with WriteSettingsToWorkbook, and reloads it through
''' NewStressAnalysis(l_Workbook). Passing or failing depends only on the reloaded object matching
''' the values set here.
''' </summary>
Public Shared Sub Test_RiskStressAnalysis_ReadWriteRoundTrip(p_TestHelper As ITestHelper)
    ' This is declared outside the Try so the Finally block can reach it. It stays Nothing if
    ' OpenTestFile fails, and in that case nothing is closed.
    Dim l_Workbook As Excel.Workbook = Nothing

    Try
        Dim l_Assert As IAssert = p_TestHelper.Assert
        With l_Assert
            '--------------------------------------------------------------------------------------------
            '   Setup and open our test workbook
            '--------------------------------------------------------------------------------------------
            l_Workbook = p_TestHelper.OpenTestFile("AdvAnalysisModel.xls", False)
            ' Every range used below comes from this sheet, so the write and the read-back refer
            ' to the same cells.
            Dim l_Sheet1 As Excel.Worksheet = CType(l_Workbook.ActiveSheet, Excel.Worksheet)

            '--------------------------------------------------------------------------------------------
            '   Create a StressAnalysis object and set some test properties
            '--------------------------------------------------------------------------------------------
            Dim l_StressAnalysis = Risk.Simulation.NewStressAnalysis(Nothing)
            l_StressAnalysis.OutputCell = l_Sheet1.Range("A6")
            l_StressAnalysis.IncludeBoxWhiskerPlot = True
            ' The flags mix True and False, so a property that is always read back as one fixed
            ' value fails at least one of the asserts below.
            l_StressAnalysis.IncludeComparisonGraphs = False
            l_StressAnalysis.IncludeHistogramsAndCDFs = True
            l_StressAnalysis.IncludeQuickReport = False
            l_StressAnalysis.IncludeSummaryReport = True
            l_StressAnalysis.StressMultipleInputsSimulataneously = True
            l_StressAnalysis.ReportPlacement = RiskExcelReportPlacement.RiskExcelReportDestinationSameIndividualSheet

            '   Set up three inputs
            '       Input0:     Target A1 at function position 2
            '       Input1:     Target A2 with Substitution 5
            '       Input2:     No single target, input references A3 and A4
            Dim l_Input0 = l_StressAnalysis.Inputs.Add(l_Sheet1.Range("A1"), 2)
            ' Input0 was created with target A1 at function position 2. The asserts later expect
            ' exactly one reference with those values.
            l_Input0.Enabled = True
            l_Input0.StressMethod = RiskStressMethod.PercentileRange
            l_Input0.PercentileMin = 0.05
            l_Input0.PercentileMax = 0.1

            ' Input1 is disabled, and the asserts expect Enabled to read back as False. An enabled
            ' flag that is not persisted would therefore be caught.
            Dim l_Input1 = l_StressAnalysis.Inputs.Add(l_Sheet1.Range("A2"), 1)
            l_Input1.Enabled = False
            l_Input1.StressMethod = RiskStressMethod.SubstituteFunction
            l_Input1.SubstitutionFunction = "=5"

            ' Input2 is created with no target, so its references come only from the two
            ' AddInputReference calls. The asserts expect a count of 2, with A3 at index 0 and A4
            ' at index 1, so the call order here must be preserved.
            Dim l_Input2 = l_StressAnalysis.Inputs.Add(Nothing, 1)
            l_Input2.AddInputReference(l_Sheet1.Range("A3"), 1)
            l_Input2.AddInputReference(l_Sheet1.Range("A4"), 1)

            '--------------------------------------------------------------------------------------------
            '   Write the settings to the workbook and create a new StressAnalysis object by reading the
            '   settings back from the workbook
            '--------------------------------------------------------------------------------------------
            l_StressAnalysis.WriteSettingsToWorkbook(l_Workbook)
            ' The order matters because this read sees only what WriteSettingsToWorkbook has just
            ' stored. The analysis created earlier with Nothing started from no workbook at all.
            Dim l_StressAnalysis2 = Risk.Simulation.NewStressAnalysis(l_Workbook)

            '--------------------------------------------------------------------------------------------
            '   Assert that settings for the StressAnalysis
            '--------------------------------------------------------------------------------------------
            .EquivalentExcelRanges(l_Sheet1.Range("A6"), l_StressAnalysis2.OutputCell, "OutputCell")
            .EqualBooleans(True, l_StressAnalysis2.IncludeBoxWhiskerPlot, "IncludeBoxWhiskerPlot")
            .EqualBooleans(False, l_StressAnalysis2.IncludeComparisonGraphs, "IncludeComparisonGraphs")
            .EqualBooleans(True, l_StressAnalysis2.IncludeHistogramsAndCDFs, "IncludeHistogramsAndCDFs")
            .EqualBooleans(False, l_StressAnalysis2.IncludeQuickReport, "IncludeQuickReport")
            .EqualBooleans(True, l_StressAnalysis2.IncludeSummaryReport, "IncludeSummaryReport")
            .EqualBooleans(True, l_StressAnalysis2.StressMultipleInputsSimulataneously, "StressMultipleInputsSimulataneously")
            .EqualEnums(RiskExcelReportPlacement.RiskExcelReportDestinationSameIndividualSheet,
                        l_StressAnalysis2.ReportPlacement, GetType(RiskExcelReportPlacement), "ReportPlacement")
            ' A count of 3 means the input created with a Nothing target must also survive the
            ' write and read-back.
            .EqualIntegers(3, l_StressAnalysis2.Inputs.Count, "Inputs.Count")

            '   Assert input 0
            .EqualBooleans(True, l_StressAnalysis2.Inputs(0).Enabled, "Input0 : Enabled")
            .EqualEnums(RiskStressMethod.PercentileRange, l_StressAnalysis2.Inputs(0).StressMethod, GetType(RiskStressMethod), "Input0 : StressMethod")
            ' Input0 came from a single Add call, so it holds one reference, at index 0.
            .EqualIntegers(1, l_StressAnalysis2.Inputs(0).InputReferenceCount, "Input0: InputReferenceCount")
            AssertReferenceInfo(l_Assert, l_StressAnalysis2.Inputs(0), 0, l_Sheet1.Range("A1"), 2, "Input0")
            'Assert input 1
            .EqualBooleans(False, l_StressAnalysis2.Inputs(1).Enabled, "Input1 : Enabled")
            .EqualEnums(RiskStressMethod.SubstituteFunction, l_StressAnalysis2.Inputs(1).StressMethod, GetType(RiskStressMethod), "Input1 : StressMethod")
            .EqualIntegers(1, l_StressAnalysis2.Inputs(1).InputReferenceCount, "Input1: InputReferenceCount")
            AssertReferenceInfo(l_Assert, l_StressAnalysis2.Inputs(1), 0, l_Sheet1.Range("A2"), 1, "Input1")
            'Assert input 2
            .EqualIntegers(2, l_StressAnalysis2.Inputs(2).InputReferenceCount, "Input2: InputReferenceCount")
            AssertReferenceInfo(l_Assert, l_StressAnalysis2.Inputs(2), 0, l_Sheet1.Range("A3"), 1, "Input2")
            AssertReferenceInfo(l_Assert, l_StressAnalysis2.Inputs(2), 1, l_Sheet1.Range("A4"), 1, "Input2")
            ' Releasing the reloaded object before cleanup leaves only the workbook itself to be
            ' closed in the Finally block.
            l_StressAnalysis2 = Nothing
        End With
    Finally
        ' Close(False) discards changes, so the settings written during the test are not saved
        ' into the test file.
        If l_Workbook IsNot Nothing Then
            l_Workbook.Close(False)
        End If
    End Try
End Sub
''' <summary>
''' Fetches reference p_Index from the input through GetInputReferenceInfo's output arguments, then
''' asserts both its cell and its function position. Failure messages carry the description, for
''' example "Input2  : InputReference 1 CellRange".
''' </summary>
Private Shared Sub AssertReferenceInfo(p_Assert As IAssert, p_InputObject As RiskStressInput, p_Index As Integer, _
                                 p_ExpectedCell As Excel.Range, p_ExpectedFuncPosition As Integer, p_Description As String)
    Dim l_CellRange As Excel.Range = Nothing
    Dim l_FuncPosition As Integer
    ' Appending to the by-value parameter changes only this local copy, so the caller's label can
    ' be reused for each index.
    p_Description &= "  : InputReference " & p_Index
    ' l_CellRange and l_FuncPosition are filled by this call and are only read after it returns.
    p_InputObject.GetInputReferenceInfo(p_Index, l_CellRange, l_FuncPosition)

    p_Assert.EquivalentExcelRanges(p_ExpectedCell, l_CellRange, p_Description & " CellRange")
    p_Assert.EqualIntegers(p_ExpectedFuncPosition, l_FuncPosition, p_Description & " FuncPos")

End Sub

''' <summary>
''' Configures the same three inputs but turns on all five report flags and uses NewWorkbook
''' placement, then calls RunAnalysis. Nothing about the results is asserted, so the test fails only
''' if a call throws.
''' </summary>
Public Shared Sub Test_RiskStressAnalysis_RunAnalysis(p_TestHelper As ITestHelper)
    Dim l_Workbook As Excel.Workbook = Nothing
    ' This stays Nothing until the snapshot is taken. If the test fails earlier, the Finally block
    ' skips the sweep of new workbooks and closes only l_Workbook.
    Dim l_WorkBooksBefore As HashSet(Of Excel.Workbook) = Nothing
    Try
        With p_TestHelper.Assert
            '--------------------------------------------------------------------------------------------
            '   Setup and open our test workbook
            '--------------------------------------------------------------------------------------------
            l_Workbook = p_TestHelper.OpenTestFile("AdvAnalysisModel.xls", False)
            Dim l_Sheet1 As Excel.Worksheet = CType(l_Workbook.ActiveSheet, Excel.Worksheet)

            '--------------------------------------------------------------------------------------------
            '   Set up a list of the Workbooks currently open so we can close any new ones we open
            '--------------------------------------------------------------------------------------------
            l_WorkBooksBefore = New HashSet(Of Excel.Workbook)
            ' The snapshot is taken after the test file opens, so the test file is in the set. The
            ' sweep below leaves it alone, and it is closed separately at the end.
            For Each l_TempWorkBook As Excel.Workbook In p_TestHelper.ExcelApplication.Workbooks
                l_WorkBooksBefore.Add(l_TempWorkBook)
            Next

            '--------------------------------------------------------------------------------------------
            '   Create a StressAnalysis object and set some test properties
            '--------------------------------------------------------------------------------------------
            Dim l_StressAnalysis = Risk.Simulation.NewStressAnalysis(Nothing)
            l_StressAnalysis.OutputCell = l_Sheet1.Range("A6")
            l_StressAnalysis.IncludeBoxWhiskerPlot = True
            l_StressAnalysis.IncludeComparisonGraphs = True
            l_StressAnalysis.IncludeHistogramsAndCDFs = True
            l_StressAnalysis.IncludeQuickReport = True
            l_StressAnalysis.IncludeSummaryReport = True
            l_StressAnalysis.StressMultipleInputsSimulataneously = True
            ' NewWorkbook placement means the reports can open workbooks that are not in the
            ' snapshot, and the Finally sweep closes those.
            l_StressAnalysis.ReportPlacement = RiskExcelReportPlacement.NewWorkbook

            '   Set up three inputs
            '       Input0:     Target A1 at function position 2
            '       Input1:     Target A2 with Substitution 5
            '       Input2:     No single target, input references A3 and A4
            Dim l_Input0 = l_StressAnalysis.Inputs.Add(l_Sheet1.Range("A1"), 2)
            l_Input0.Enabled = True
            l_Input0.StressMethod = RiskStressMethod.PercentileRange
            l_Input0.PercentileMin = 0.05
            l_Input0.PercentileMax = 0.1

            Dim l_Input1 = l_StressAnalysis.Inputs.Add(l_Sheet1.Range("A2"), 1)
            l_Input1.Enabled = False
            l_Input1.StressMethod = RiskStressMethod.SubstituteFunction
            l_Input1.SubstitutionFunction = "=5"

            Dim l_Input2 = l_StressAnalysis.Inputs.Add(Nothing, 1)
            l_Input2.AddInputReference(l_Sheet1.Range("A3"), 1)
            l_Input2.AddInputReference(l_Sheet1.Range("A4"), 1)

            '--------------------------------------------------------------------------------------------
            '   Run the analysis
            '--------------------------------------------------------------------------------------------
            l_StressAnalysis.RunAnalysis()

        End With

    Finally
        '   Close any workbooks that were opened during the test
        If l_WorkBooksBefore IsNot Nothing Then
            ' The Workbooks collection is 1-based, and closing a workbook shifts the ones after
            ' it. Walking from Count down to 1 keeps every index that has not been visited yet
            ' valid.
            For l_Index As Integer = p_TestHelper.ExcelApplication.Workbooks.Count To 1 Step -1
                Dim l_TempWorkBook As Excel.Workbook = p_TestHelper.ExcelApplication.Workbooks(l_Index)
                ' Only workbooks that are absent from the snapshot are closed, so workbooks the
                ' user had open before the test stay open.
                If Not l_WorkBooksBefore.Contains(l_TempWorkBook) Then
                    l_TempWorkBook.Close(False)
                End If
            Next
        End If
        '   Close our original workbook
        If l_Workbook IsNot Nothing Then
            ' The test workbook was in the snapshot, so the sweep above skipped it. It is closed
            ' here, again without saving.
            l_Workbook.Close(False)
        End If
    End Try
End Sub

#End Region

#Region "Private functions"
#End Region

End Class
