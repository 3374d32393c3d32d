' Checks the per-distribution results of a fit run on the ContSampleFit data in
' Fit_AllDataTypes.xls: a Uniform fit that succeeds, the same fit with bootstrap enabled, and a
' Pearson6 fit that fails. Each test opens the file, runs PerformFit and picks one result by
' distribution name. It compares that result's function text, moments, goodness-of-fit statistics
' and chi-square bins with expected values, then closes the file unsaved in a Finally block. The
' shared helper at the end checks a single chi-square bin.
Imports Galvator.DT.Core.Library.Testing
Imports Galvator.Risk.XDK

Public Class Test_RiskFitResult
    Inherits TestSet

#Region "Basic Test"

    Public Shared Sub Test_RiskFitResult_BasicTestForValidFit(p_TestHelper As ITestHelper)

        Dim testFile As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            ' Setup -- open the file and run fit
            Dim x = p_TestHelper.Assert
            testFile = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim ws As Microsoft.Office.Interop.Excel.Worksheet =
                CType(testFile.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            Dim fitResults = XDK.Risk.Fits("ContSampleFit").PerformFit()

            ' Exercise
            Dim fitResult = fitResults.Item("Uniform")

            x.EqualStrings("Uniform", fitResult.FitName, "FitName", True)
            x.EqualBooleans(True, fitResult.ValidFit, "ValidFit")
            x.EqualStrings("", fitResult.InvalidFitDescription, "InvalidFitDescription", True)

            ' The fitted Uniform runs from -0.0041039 to 1.0006, slightly wider than the input's
            ' 0.0102 to 0.9863 checked in the FitInput tests; the values below follow from these
            ' two bounds.
            x.EqualStrings("RiskUniform(-0.0041039,1.0006)", fitResult.DistributionFunction, "DistributionFunction", True)
            x.EqualStrings("RiskUniform(-0.0041039,1.0006)", fitResult.DistributionFunctionLocal, "DistributionFunctionLocal", True)
            x.EqualDoubles(-0.0041, fitResult.Minimum, "Minimum", 0.0001)
            x.EqualDoubles(1.0006, fitResult.Maximum, "Maximum", 0.0001)
            x.EqualDoubles(-0.0041, fitResult.Mode, "Mode", 0.0001)
            ' For a uniform distribution the standard deviation is the width over the square root
            ' of 12: (1.0006 + 0.0041) / 3.4641 ≈ 0.2900.
            x.EqualDoubles(0.29, fitResult.StdDeviation, "StdDeviation", 0.0001)
            ' Skewness 0 and kurtosis 1.8 hold for every uniform distribution, which is why these
            ' two are compared with zero tolerance.
            x.EqualDoubles(0.0, fitResult.Skewness, "Skewness", 0.0)
            x.EqualDoubles(1.8, fitResult.Kurtosis, "Kurtosis", 0.0)
            ' XToP is linear for a uniform: (0.4 + 0.0041) / 1.0047 ≈ 0.4022; PToX inverts it:
            ' -0.0041 + 0.95 × 1.0047 ≈ 0.9504.
            x.EqualDoubles(0.402, fitResult.XToP(0.4), "XtoP", 0.0005)
            x.EqualDoubles(0.95, fitResult.PToX(0.95), "PtoX", 0.0005)

            ' Test X2 details
            Dim statValue = fitResult.TestStatistic(RiskFitStatistic.ChiSq)
            x.EqualDoubles(7.9565, statValue.TestValue, "X2 Value", 0.00005)
            ' Without bootstrap only the test value itself is computed; the p-value and the
            ' critical value at 0.5 are expected to be NaN, while the bootstrap test below expects
            ' numbers for the same three statistics.
            x.EqualDoubles(Double.NaN, statValue.PValue, "X2 pValue", 0.00005)
            x.EqualDoubles(Double.NaN, statValue.CriticalValue(0.5), "x2 Critical Value(.5)", 0.00005)

            statValue = fitResult.TestStatistic(RiskFitStatistic.AndersonDarling)
            x.EqualDoubles(0.4513, statValue.TestValue, "AD Value", 0.00005)
            x.EqualDoubles(Double.NaN, statValue.PValue, "AD pValue", 0.00005)
            x.EqualDoubles(Double.NaN, statValue.CriticalValue(0.5), "AD Critical Value(.5)", 0.00005)


            statValue = fitResult.TestStatistic(RiskFitStatistic.KolmogorovSmirnov)
            x.EqualDoubles(0.0665, statValue.TestValue, "KS Value", 0.00005)
            x.EqualDoubles(Double.NaN, statValue.PValue, "KS pValue", 0.00005)
            x.EqualDoubles(Double.NaN, statValue.CriticalValue(0.5), "KS Critical Value(.5)", 0.00005)

            ' Test the chi-sq bins

            x.EqualIntegers(10, fitResult.ChiSqNumBins, "# Chi-Sq Bins")
            ' Bins 1 and 2 are each about (1.0006 + 0.0041) / 10 ≈ 0.1005 wide, spanning -0.0041
            ' to 0.0964 and 0.0964 to 0.1968. A uniform fit expects the same count in bins of
            ' equal width, 6.9 in each, while the data put 4 and 7 in them.
            AssertChiSqBinInformation(x, fitResult.ChiSqBinInformation(0), -0.0041, 0.0964, 4, 6.9, "Bin#1")
            AssertChiSqBinInformation(x, fitResult.ChiSqBinInformation(1), 0.0964, 0.1968, 7, 6.9, "Bin#2")


        Finally
            If testFile IsNot Nothing Then testFile.Close(SaveChanges:=False)
        End Try

    End Sub

    ''' <summary>
    ''' Repeats the valid-fit checks with bootstrap turned on; the fitted bounds, moments, test
    ''' values and bins are expected unchanged, and only the p-values and critical values become
    ''' numbers instead of NaN.
    ''' </summary>
    Public Shared Sub Test_RiskFitResult_TestForValidFit_Bootstrap(p_TestHelper As ITestHelper)

        Dim testFile As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            ' Setup -- open the file and run fit
            Dim x = p_TestHelper.Assert
            testFile = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim ws As Microsoft.Office.Interop.Excel.Worksheet =
                CType(testFile.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            Dim fitDefinition = XDK.Risk.Fits("ContSampleFit")
            ' Set before PerformFit, because the results object, and with it the bootstrap figures
            ' below, is produced by that call.
            fitDefinition.BootstrapEnabled = True
            Dim fitResults = fitDefinition.PerformFit()

            ' Exercise
            Dim fitResult = fitResults.Item("Uniform")

            x.EqualStrings("Uniform", fitResult.FitName, "FitName", True)
            x.EqualBooleans(True, fitResult.ValidFit, "ValidFit")
            x.EqualStrings("", fitResult.InvalidFitDescription, "InvalidFitDescription", True)
            x.EqualStrings("RiskUniform(-0.0041039,1.0006)", fitResult.DistributionFunction, "DistributionFunction", True)
            x.EqualStrings("RiskUniform(-0.0041039,1.0006)", fitResult.DistributionFunctionLocal, "DistributionFunctionLocal", True)
            x.EqualDoubles(-0.0041, fitResult.Minimum, "Minimum", 0.0001)
            x.EqualDoubles(1.0006, fitResult.Maximum, "Maximum", 0.0001)
            x.EqualDoubles(-0.0041, fitResult.Mode, "Mode", 0.0001)
            x.EqualDoubles(0.29, fitResult.StdDeviation, "StdDeviation", 0.0001)
            x.EqualDoubles(0.0, fitResult.Skewness, "Skewness", 0.0)
            x.EqualDoubles(1.8, fitResult.Kurtosis, "Kurtosis", 0.0)
            x.EqualDoubles(0.402, fitResult.XToP(0.4), "XtoP", 0.0005)
            x.EqualDoubles(0.95, fitResult.PToX(0.95), "PtoX", 0.0005)

            ' Test X2 details
            Dim statValue = fitResult.TestStatistic(RiskFitStatistic.ChiSq)
            x.EqualDoubles(7.9565, statValue.TestValue, "X2 Value", 0.00005)
            ' With a tolerance of 0.00005 on these bootstrap figures, the test requires the
            ' bootstrap run to yield the same values every time.
            x.EqualDoubles(.54, statValue.PValue, "X2 pValue", 0.00005)
            x.EqualDoubles(8.2464, statValue.CriticalValue(0.5), "x2 Critical Value(.5)", 0.00005)

            statValue = fitResult.TestStatistic(RiskFitStatistic.AndersonDarling)
            x.EqualDoubles(0.4513, statValue.TestValue, "AD Value", 0.00005)
            x.EqualDoubles(0.74, statValue.PValue, "AD pValue", 0.00005)
            x.EqualDoubles(0.6986, statValue.CriticalValue(0.5), "AD Critical Value(.5)", 0.00005)

            statValue = fitResult.TestStatistic(RiskFitStatistic.KolmogorovSmirnov)
            x.EqualDoubles(0.0665, statValue.TestValue, "KS Value", 0.00005)
            x.EqualDoubles(0.892, statValue.PValue, "KS pValue", 0.00005)
            x.EqualDoubles(0.0985, statValue.CriticalValue(0.5), "KS Critical Value(.5)", 0.00005)

            ' Test the chi-sq bins

            x.EqualIntegers(10, fitResult.ChiSqNumBins, "# Chi-Sq Bins")
            AssertChiSqBinInformation(x, fitResult.ChiSqBinInformation(0), -0.0041, 0.0964, 4, 6.9, "Bin#1")
            AssertChiSqBinInformation(x, fitResult.ChiSqBinInformation(1), 0.0964, 0.1968, 7, 6.9, "Bin#2")


        Finally
            If testFile IsNot Nothing Then testFile.Close(SaveChanges:=False)
        End Try

    End Sub

    ''' <summary>
    ''' Pearson6 is expected to fail on this data with the description "Convergence failed."; a
    ''' failed fit must still appear in the results with empty function strings and NaN for every
    ''' numeric property, XToP and PToX included, rather than throwing.
    ''' </summary>
    Public Shared Sub Test_RiskFitResult_BasicTestForInvalidFit(p_TestHelper As ITestHelper)

        Dim testFile As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            ' Setup -- open the file and run fit
            Dim x = p_TestHelper.Assert
            testFile = p_TestHelper.OpenTestFile("Fit_AllDataTypes.xls", False)

            Dim ws As Microsoft.Office.Interop.Excel.Worksheet =
                CType(testFile.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            Dim fitResults = XDK.Risk.Fits("ContSampleFit").PerformFit()

            ' Exercise
            Dim fitResult = fitResults.Item("Pearson6")

            x.EqualStrings("Pearson6", fitResult.FitName, "FitName", True)
            x.EqualBooleans(False, fitResult.ValidFit, "ValidFit")
            x.EqualStrings("Convergence failed.", fitResult.InvalidFitDescription, "InvalidFitDescription", True)

            x.EqualStrings("", fitResult.DistributionFunction, "DistributionFunction", True)
            x.EqualStrings("", fitResult.DistributionFunctionLocal, "DistributionFunctionLocal", True)
            x.EqualDoubles(Double.NaN, fitResult.Minimum, "Minimum", 0.0001)
            x.EqualDoubles(Double.NaN, fitResult.Maximum, "Maximum", 0.0001)
            x.EqualDoubles(Double.NaN, fitResult.Mode, "Mode", 0.0001)
            x.EqualDoubles(Double.NaN, fitResult.StdDeviation, "StdDeviation", 0.0001)
            x.EqualDoubles(Double.NaN, fitResult.Skewness, "Skewness", 0.0)
            x.EqualDoubles(Double.NaN, fitResult.Kurtosis, "Kurtosis", 0.0)
            x.EqualDoubles(Double.NaN, fitResult.XToP(0.4), "XtoP", 0.0)
            x.EqualDoubles(Double.NaN, fitResult.PToX(0.95), "PtoX", 0.0)
        Finally
            If testFile IsNot Nothing Then testFile.Close(SaveChanges:=False)
        End Try

    End Sub

    ''' <summary>
    ''' Compares one chi-square bin's bounds and its input and fitted occupations using a fixed
    ''' tolerance of 0.0001, suffixing each label with the bin description so a failure names both
    ''' the bin and the field.
    ''' </summary>
    Private Shared Sub AssertChiSqBinInformation(p_Assert As IAssert, p_BinInfo As RiskChiSqBinInformation,
        p_ExpectedMinimum As Double, p_ExpectedMaximum As Double, p_ExpectedInputOccupation As Double, p_ExpectedFitOccupation As Double, p_Description As String)

        p_Assert.EqualDoubles(p_ExpectedMinimum, p_BinInfo.BinMinimum, p_Description & ":Minimum", 0.0001)
        p_Assert.EqualDoubles(p_ExpectedMaximum, p_BinInfo.BinMaximum, p_Description & ":Maximum", 0.0001)
        p_Assert.EqualDoubles(p_ExpectedInputOccupation, p_BinInfo.InputOccupation, p_Description & ":InputOccupation", 0.0001)
        p_Assert.EqualDoubles(p_ExpectedFitOccupation, p_BinInfo.FitOccupation, p_Description & ":FitOccupation", 0.0001)
    End Sub

#End Region

End Class
