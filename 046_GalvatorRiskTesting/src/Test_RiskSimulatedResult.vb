' Tests read simulated inputs and outputs from XDK.Risk.Simulation.Results and check their
' identity, summary statistics, sample counts, raw samples, regression and correlation
' sensitivities, and scenarios against expected values, each within a tolerance. Every public test
' first opens its workbook through the test helper, then queries results, and closes the workbook
' without saving in a Finally block, so it is closed even if an assertion or call throws. The
' private helpers bundle related assertions and prefix each failure message with a caller-supplied
' description, so one failing field points back to the input or output being checked.
Imports Galvator.Risk.XDK
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Test_RiskSimulatedResult
    Inherits TestSet

    ''' <summary>
    ''' Checks one simulated input, found by its worksheet cell, and one output, found by its name.
    ''' Both come from the Finance.xls workbook.
    ''' </summary>
    Public Shared Sub Test_RiskSimulatedResult_BasicTest(p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing
        Try
            ' wb starts as Nothing so that the Finally block can tell whether the open succeeded
            ' before closing.
            wb = p_TestHelper.OpenTestFile("Finance.xls", True)
            Dim wksInput As Excel.Worksheet = CType(wb.Worksheets("Sheet1"), Excel.Worksheet)

            Dim assert As IAssert = p_TestHelper.Assert
            Dim result As RiskSimulatedResult

            ' Test Input
            result = XDK.Risk.Simulation.Results.GetSimulatedInput(wksInput.Range("C35"))
            ' The input in C35 must report Output = False, item index 15 and simulation index 0,
            ' and its cell must match C35.
            RiskSimulatedResult_AssertBasicInformation(assert, result, "Product Development / 2008", False, wksInput.Range("C35"), 15, 0, "Input C35")
            ' Minimum, maximum, mean, mode and standard deviation are each checked within ±0.5,
            ' while skewness and kurtosis always use ±0.0001. For example, a mean anywhere from
            ' 49949.06 to 49950.06 passes.
            RiskSimulatedResult_AssertSummaryStatistics(assert, result, 15602.41, 78826.58, 49949.56, 55409.8437, 10329.62, -0.136729, 3.668053, "Input C35", 0.5)
            ' Expects all 100 samples to be used, with none counted as errors and none filtered.
            RiskSimulatedResult_AssertSampleCounts(assert, result, 100, 100, 0, 0, "Input C35")

            ' Test Output
            result = XDK.Risk.Simulation.Results.GetSimulatedOutput("NPV (10%)")
            RiskSimulatedResult_AssertBasicInformation(assert, result, "NPV (10%)", True, wksInput.Range("C10"), 10, 0, "Output NPV10%")
            RiskSimulatedResult_AssertSummaryStatistics(assert, result, -39862.45, 1108883.0, 458349.4, 288205.5, 297028.8, 0.3238595, 2.006119, "Output NPV10%", 0.5)
            ' XtoP(0) passes for any value from 0.015 to 0.025.
            assert.EqualDoubles(0.02, result.XtoP(0), "Output NPV10%: XtoP(0)", 0.005)
            ' The inverse lookup PtoX(0.12) passes for any value from 120000 to 130000, a much
            ' wider band than the other checks.
            assert.EqualDoubles(125000.0, result.PtoX(0.12), "Output NPV10%: PToX(.12)", 5000.0)
            RiskSimulatedResult_AssertSampleCounts(assert, result, 100, 100, 0, 0, "NPV10%")
            ' Requests only valid samples. There must be 100 of them, and only the first one is
            ' compared, within ±0.0001.
            RiskSimulatedResult_AssertGetSampleData(assert, result, True, 100, "NPV10%", 0.0001, New Double() {149112.0003})
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' The same output is checked under three coefficient formats. In each format it must return 22
    ''' inputs and an R value of 0.908 ±0.001, and its first coefficient must belong to the input in
    ''' F25. Only the coefficient value differs between the formats.
    ''' </summary>
    Public Shared Sub Test_RiskSimulatedResult_CalculateRegressionSensitivities(p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("Finance.xls", True)
            Dim wksInput As Excel.Worksheet = CType(wb.Worksheets("Sheet1"), Excel.Worksheet)

            ' Test Output
            Dim assert As IAssert = p_TestHelper.Assert

            ' Each tuple pairs an expected coefficient with the cell of the input expected at the
            ' same position in the returned array.
            RiskSensitivityData_Assert(assert, "NPV (10%)", RiskRegressionCoefficientFormat.StandardizedCoefficient, 22, 0.908, 0.001, "A", 0.001, New Tuple(Of Double, Excel.Range)(-199179.791267821, wksInput.Range("F25")))
            RiskSensitivityData_Assert(assert, "NPV (10%)", RiskRegressionCoefficientFormat.StdBCoefficients, 22, 0.908, 0.001, "B", 0.001, New Tuple(Of Double, Excel.Range)(-0.552, wksInput.Range("F25")))

            RiskSensitivityData_Assert(assert, "NPV (10%)", RiskRegressionCoefficientFormat.EquationCoefficients, 22, 0.908, 0.001, "C", 0.001, New Tuple(Of Double, Excel.Range)(-163844.801, wksInput.Range("F25")))

        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the count of correlation sensitivities. The first entry's coefficient must be -0.502
    ''' ±0.001, and its input must map back to H25.
    ''' </summary>
    Public Shared Sub Test_RiskSimulatedResult_CalculateCorrelationSensitivities(p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("Finance.xls", True)
            Dim wksInput As Excel.Worksheet = CType(wb.Worksheets("Sheet1"), Excel.Worksheet)

            ' Test Output
            Dim assert As IAssert = p_TestHelper.Assert
            Dim si1 As RiskSensitivityData() = XDK.Risk.Simulation.Results.GetSimulatedOutput("NPV (10%)").CalculateCorrelationSensitivities()
            Dim l As Integer = si1.Length
            assert.EqualIntegers(22, l, "Num Inputs")

            assert.EqualDoubles(-0.502, si1(0).Coefficient, "Coefficient(0)", 0.001)
            ' The input cell is reached indirectly: the entry's InputIndex is passed to
            ' GetSimulatedInput, and the cell of the input found that way is compared with H25.
            assert.EquivalentExcelRanges(wksInput.Range("H25"), XDK.Risk.Simulation.Results.GetSimulatedInput(si1(0).InputIndex).ExcelCell, "InputCell(0)")
        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try

    End Sub


    ''' <summary>
    ''' Calls CalculateScenarios with the arguments (0.75, 1.0, True). It expects one entry per
    ''' input, 22 in all, and then checks only the first entry.
    ''' </summary>
    Public Shared Sub Test_RiskSimulatedResult_CalculateScenarios(p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("Finance.xls", True)
            Dim wksInput As Excel.Worksheet = CType(wb.Worksheets("Sheet1"), Excel.Worksheet)

            ' Test Output
            Dim assert As IAssert = p_TestHelper.Assert
            Dim si1 As RiskScenarioData() = XDK.Risk.Simulation.Results.GetSimulatedOutput("NPV (10%)").CalculateScenarios(0.75, 1.0, True)
            Dim l As Integer = si1.Length
            assert.EqualIntegers(22, l, "Num Inputs")

            ' The first scenario entry must refer to J25 and have a significance of -1.2247, a
            ' subset percentile of 0.33 and a subset median of -1.0.
            RiskScenarioData_Assert(assert, XDK.Risk.Simulation.Results, si1(0), wksInput.Range("J25"), -1.2247, 0.33, -1.0, "#1")

        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses a workbook whose first output has error samples, to compare sample retrieval with and
    ''' without error values.
    ''' </summary>
    Public Shared Sub Test_RiskSimulatedResult_GetSampleData_WithErrorValues(p_TestHelper As ITestHelper)
        Dim wb As Excel.Workbook = Nothing
        Try
            wb = p_TestHelper.OpenTestFile("OutputWithErrors.xls", True)

            Dim assert As IAssert = p_TestHelper.Assert
            ' GetSampleData(False) keeps error samples, so this length counts all 100 samples.
            Dim iNum As Integer = XDK.Risk.Simulation.Results.GetSimulatedOutput(0).GetSampleData(False).Length
            assert.EqualIntegers(iNum, 100, "NumSamples")

            ' With errors kept, the fifth sample comes back as NaN. The first four values are
            ' still compared within ±0.0001.
            RiskSimulatedResult_AssertGetSampleData(assert, XDK.Risk.Simulation.Results.GetSimulatedOutput(0), False, 100, "Including Errors", 0.0001,
                                                            New Double() {-0.4843, 0.2535, 0.2042, 0.94249, Double.NaN})
            ' With errors excluded, only 50 samples remain. The first four values match the
            ' previous call, and the fifth is the next valid sample, -0.1369, in place of NaN.
            RiskSimulatedResult_AssertGetSampleData(assert, XDK.Risk.Simulation.Results.GetSimulatedOutput(0), True, 50, "Excluding Errors", 0.0001,
                                                        New Double() {-0.4843, 0.2535, 0.2042, 0.94249, -0.1369})

        Finally
            If wb IsNot Nothing Then wb.Close(False)
        End Try
    End Sub


    ''' <summary>
    ''' Checks name, output flag, item index, simulation index and worksheet cell. Each failure
    ''' message is labelled with p_Description plus the field name.
    ''' </summary>
    Private Shared Sub RiskSimulatedResult_AssertBasicInformation(p_Assert As IAssert,
                                                          p_SimResult As RiskSimulatedResult,
                                                          p_ExpectedName As String,
                                                          p_ExpectedIsOutput As Boolean,
                                                          p_ExpectedCell As Excel.Range,
                                                          p_ExpectedItemIndex As Integer,
                                                          p_ExpectedSimIndex As Integer,
                                                   p_Description As String)
        p_Assert.EqualStrings(p_ExpectedName, p_SimResult.Name, p_Description & " - Name", True)
        p_Assert.EqualBooleans(p_ExpectedIsOutput, p_SimResult.IsOutput, p_Description & " - IsOutput")
        p_Assert.EqualIntegers(p_ExpectedItemIndex, p_SimResult.ItemIndex, p_Description & " - ItemIndex")
        p_Assert.EqualIntegers(p_ExpectedSimIndex, p_SimResult.SimIndex, p_Description & " - SimIndex")
        p_Assert.EquivalentExcelRanges(p_ExpectedCell, p_SimResult.ExcelCell, p_Description & " - ExcelCell")
    End Sub

    ''' <summary>
    ''' The first five statistics share one caller-given tolerance because they are in the units of
    ''' the result.
    ''' </summary>
    Private Shared Sub RiskSimulatedResult_AssertSummaryStatistics(p_Assert As IAssert,
                                                                  p_SimResult As RiskSimulatedResult,
                                                                  p_ExpectedMinimum As Double,
                                                                  p_ExpectedMaximum As Double,
                                                                  p_ExpectedMean As Double,
                                                                  p_ExpectedMode As Double,
                                                                  p_ExpectedStdDeviation As Double,
                                                                  p_ExpectedSkewness As Double,
                                                                  p_ExpectedKurtosis As Double,
                                                                  p_Description As String,
                                                                  p_ToleranceForScaledValues As Double)

        p_Assert.EqualDoubles(p_ExpectedMinimum, p_SimResult.Minimum, p_Description & " - Minimum", p_ToleranceForScaledValues)
        p_Assert.EqualDoubles(p_ExpectedMaximum, p_SimResult.Maximum, p_Description & " - Maximum", p_ToleranceForScaledValues)
        p_Assert.EqualDoubles(p_ExpectedMean, p_SimResult.Mean, p_Description & " - Mean", p_ToleranceForScaledValues)
        p_Assert.EqualDoubles(p_ExpectedMode, p_SimResult.Mode, p_Description & " - Mode", p_ToleranceForScaledValues)
        p_Assert.EqualDoubles(p_ExpectedStdDeviation, p_SimResult.StdDeviation, p_Description & " - StdDeviation", p_ToleranceForScaledValues)
        ' Skewness and kurtosis have no units, so they use a fixed tolerance of ±0.0001 whatever
        ' the caller passes.
        p_Assert.EqualDoubles(p_ExpectedSkewness, p_SimResult.Skewness, p_Description & " - Skewness", 0.0001)
        p_Assert.EqualDoubles(p_ExpectedKurtosis, p_SimResult.Kurtosis, p_Description & " - Kurtosis", 0.0001)
    End Sub

    ''' <summary>
    ''' Compares the four sample counters exactly, in the order total, used, error, filtered.
    ''' </summary>
    Private Shared Sub RiskSimulatedResult_AssertSampleCounts(p_Assert As IAssert,
                                                            p_SimResult As RiskSimulatedResult,
                                                            p_ExpectedNumSamplesTotal As Integer,
                                                            p_ExpectedNumSamplesUsed As Integer,
                                                            p_ExpectedNumSamplesError As Integer,
                                                            p_ExpectedNuMSamplesFiltered As Integer,
                                                            p_Description As String)
        p_Assert.EqualIntegers(p_ExpectedNumSamplesTotal, p_SimResult.NumSamplesTotal, p_Description & " - NumSamplesTotal")
        p_Assert.EqualIntegers(p_ExpectedNumSamplesUsed, p_SimResult.NumSamplesUsed, p_Description & " - NumSamplesUsed")
        p_Assert.EqualIntegers(p_ExpectedNumSamplesError, p_SimResult.NumSamplesError, p_Description & " - NumSamplesError")
        p_Assert.EqualIntegers(p_ExpectedNuMSamplesFiltered, p_SimResult.NumSamplesFiltered, p_Description & " - NumSamplesFiltered")
    End Sub

    ''' <summary>
    ''' Checks the array length first, then compares only the leading samples that the caller lists.
    ''' There must not be more tested values than returned samples, or the indexing below throws.
    ''' </summary>
    Private Shared Sub RiskSimulatedResult_AssertGetSampleData(p_Assert As IAssert,
                                                             p_SimResult As RiskSimulatedResult,
                                                             p_ValidSamplesOnly As Boolean,
                                                             p_ExpectedDataCount As Integer,
                                                             p_Description As String,
                                                             p_TestedValueTolerance As Double,
                                                             ParamArray p_TestedValues As Double())
        Dim aSamples As Double() = p_SimResult.GetSampleData(p_ValidSamplesOnly)
        Dim iNum As Integer = aSamples.Length
        p_Assert.EqualIntegers(p_ExpectedDataCount, iNum, p_Description & " - GetSampleData Size of Array")

        ' The loop counts from 1 so that messages read "DataPoint #1". Arrays are indexed at i -
        ' 1.
        For i As Integer = 1 To p_TestedValues.Length
            p_Assert.EqualDoubles(p_TestedValues(i - 1), aSamples(i - 1), p_Description & " - DataPoint #" & i, p_TestedValueTolerance)
        Next
    End Sub


    ''' <summary>
    ''' p_InputName is used to look up the simulated output whose regression sensitivities are
    ''' calculated. The R value that is checked is whatever the call leaves in dRValue.
    ''' </summary>
    Private Shared Sub RiskSensitivityData_Assert(p_Assert As IAssert,
                                                  p_InputName As String,
                                                  p_Format As RiskRegressionCoefficientFormat,
                                                  p_ExpectedNumInputs As Integer,
                                                  p_ExpectedRValue As Double,
                                                  p_RValueTolerance As Double,
                                                  p_Description As String,
                                                  p_CoefficientTolerance As Double,
                                                  ParamArray p_CoefficientsNRanges As Tuple(Of Double, Excel.Range)())

        Dim sResultSet As RiskSensitivityData()
        Dim dRValue As Double
        ' dRValue is passed uninitialised, so the R value assertion tests the value set by this
        ' call.
        sResultSet = XDK.Risk.Simulation.Results.GetSimulatedOutput(p_InputName).CalculateRegressionSensitivities(p_Format, dRValue)
        Dim iCount As Integer = sResultSet.Length
        p_Assert.EqualIntegers(p_ExpectedNumInputs, iCount, p_Description & ": NumInputs")
        p_Assert.EqualDoubles(p_ExpectedRValue, dRValue, p_Description & ": RValue", p_RValueTolerance)

        ' The pairs are matched by position: the l-th tuple is checked against the l-th returned
        ' sensitivity, so the order of the result array matters.
        For l As Integer = 1 To p_CoefficientsNRanges.Length
            p_Assert.EqualDoubles(p_CoefficientsNRanges(l - 1).Item1, sResultSet(l - 1).Coefficient, p_Description & " - Coefficient(" & l & ")", p_CoefficientTolerance)
            p_Assert.EquivalentExcelRanges(p_CoefficientsNRanges(l - 1).Item2, XDK.Risk.Simulation.Results.GetSimulatedInput(sResultSet(l - 1).InputIndex).ExcelCell, p_Description & " - InputCell(" & l & ")")
        Next
    End Sub

    ''' <summary>
    ''' The input is found through the given results collection, not the global one. Significance
    ''' and median are checked within ±0.0001, and the subset percentile within ±0.005.
    ''' </summary>
    Private Shared Sub RiskScenarioData_Assert(p_Assert As IAssert,
                                               p_ResultCollection As RiskSimResults,
                                               p_ScenarioData As RiskScenarioData,
                                               p_ExpectedInputLocation As Excel.Range,
                                               p_ExpectedSignificance As Double,
                                               p_ExceptedSubsetPercentile As Double,
                                               p_ExpectedSubsetMedian As Double,
                                               Optional description As String = "")
        ' InputIndex is turned back into an input through the collection so that its cell can be
        ' compared with the expected location.
        p_Assert.EquivalentExcelRanges(p_ExpectedInputLocation, p_ResultCollection.GetSimulatedInput(p_ScenarioData.InputIndex).ExcelCell, description & "-Input Location")
        p_Assert.EqualDoubles(p_ExpectedSignificance, p_ScenarioData.Significance, description & "-Significance", 0.0001)
        p_Assert.EqualDoubles(p_ExceptedSubsetPercentile, p_ScenarioData.SubsetPercentile, description & "-Subset Percentile", 0.005)
        p_Assert.EqualDoubles(p_ExpectedSubsetMedian, p_ScenarioData.SubsetMedian, description & "-Subset Median", 0.0001)
    End Sub


End Class
