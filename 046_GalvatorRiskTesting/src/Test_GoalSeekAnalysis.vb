' Tests the Risk XDK goal-seek analysis: its defaults when created without a workbook, a
' write-then-reload round trip of every setting, rejection of an invalid comparison method, and
' three runs of the analysis against AdvAnalysisModel.xls. Every test that opens the workbook
' works on its active sheet and closes the book unsaved in a Finally block, so written settings
' and edited cells do not carry over to later tests. The run tests set the random seed to 123
' before creating the analysis, so the simulated statistic, and with it the value found, is
' repeatable.
Option Explicit On
Option Strict On

Imports Galvator.Risk.XDK

''' <summary>
''' Each test is a Shared Sub taking the ITestHelper, which supplies the asserts and opens test
''' files; TestException comes from the TestSet base.
''' </summary>
Public Class Test_GoalSeekAnalysis
    Inherits TestSet


    ''' <summary>
    ''' Passing Nothing gives an analysis with no workbook to load from, so every value checked here
    ''' is a built-in default; a tolerance of 0.0 demands an exact match.
    ''' </summary>
    Public Shared Sub Test_GoalSeekAnalysis_DefaultModelSettings(ByVal p_TestHelper As ITestHelper)
        Dim l_Assert As IAssert = p_TestHelper.Assert

        ' Don't need to open a specific test book, create everything from scratch
        Dim l_GSAnalysis As RiskGoalSeekAnalysis = XDK.Risk.Simulation.NewGoalSeekAnalysis(Nothing)

        l_Assert.EquivalentExcelRanges(Nothing, l_GSAnalysis.OutputCell, "OutputCell")
        l_Assert.EqualEnums(RiskStatisticType.Mean, l_GSAnalysis.OutputStatistic, GetType(RiskStatisticType), "OutputStatistic")
        l_Assert.EqualDoubles(0.95, l_GSAnalysis.OutputPercentile, "OutputPercentile", 0.0)
        l_Assert.EqualDoubles(0.0, l_GSAnalysis.OutputTarget, "OutputTarget", 0.0)

        l_Assert.EquivalentExcelRanges(Nothing, l_GSAnalysis.VariationCell, "VariationCell")
        ' Both variation bounds default to infinities, so an unconfigured search range is
        ' unbounded on both sides.
        l_Assert.EqualDoubles(Double.NegativeInfinity, l_GSAnalysis.VariationMinimum, "VariationMinimum", 0.0)
        l_Assert.EqualDoubles(Double.PositiveInfinity, l_GSAnalysis.VariationMaximum, "VariationMaximum", 0.0)

        ' The default comparison method and its 0.01 tolerance are checked together because the
        ' tolerance is read under that method.
        l_Assert.EqualEnums(RiskGoalSeekComparisonMethod.PercentOfTargetValue, l_GSAnalysis.ComparisonMethod, GetType(RiskGoalSeekComparisonMethod), "ComparisonMethod")
        l_Assert.EqualDoubles(0.01, l_GSAnalysis.ComparisonTolerance, "ComparisonTolerance", 0.0)
        l_Assert.EqualBooleans(True, l_GSAnalysis.GenerateCompletedSimulationResults, "GenerateCompletedSimulationResults")
        l_Assert.EqualIntegers(100, l_GSAnalysis.MaximumNumSimulations, "MaximumNumSimulations")

        l_GSAnalysis = Nothing
    End Sub

    ''' <summary>
    ''' Settings must survive WriteSettingsToWorkbook followed by construction of a fresh analysis
    ''' from the same book.
    ''' </summary>
    Public Shared Sub Test_GoalSeekAnalysis_ReadWriteRoundtrip(ByVal p_TestHelper As ITestHelper)
        Dim l_Book As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_Book = p_TestHelper.OpenTestFile("AdvAnalysisModel.xls", False)
            Dim l_Sheet As Microsoft.Office.Interop.Excel.Worksheet = DirectCast(l_Book.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            Dim l_GSAnalysis As RiskGoalSeekAnalysis = XDK.Risk.Simulation.NewGoalSeekAnalysis(Nothing)

            ' Just change every setting to something that is different from its original setting  
            ' so the Write/Read cycle will detect a modification from default.
            l_GSAnalysis.OutputCell = l_Sheet.Range("A6")
            ' Enum values are set by integer cast, and the assert below casts the same integer, so
            ' the check holds whatever member name 9 maps to.
            l_GSAnalysis.OutputStatistic = CType(9, RiskStatisticType)
            l_GSAnalysis.OutputPercentile = 0.9
            l_GSAnalysis.OutputTarget = 40.0

            l_GSAnalysis.VariationCell = l_Sheet.Range("C1")
            ' Finite bounds replace the infinite defaults, so reading back 0 and 1000 shows they
            ' came from the workbook.
            l_GSAnalysis.VariationMinimum = 0.0
            l_GSAnalysis.VariationMaximum = 1000.0

            l_GSAnalysis.ComparisonMethod = CType(1, RiskGoalSeekComparisonMethod)
            l_GSAnalysis.ComparisonTolerance = 0.05
            l_GSAnalysis.GenerateCompletedSimulationResults = False
            l_GSAnalysis.MaximumNumSimulations = 123

            ' write it and read it back
            l_GSAnalysis.WriteSettingsToWorkbook(l_Book)
            ' A second object is built from the book rather than reusing the first, so every value
            ' asserted below must have passed through the workbook.
            Dim l_GSAnalysisAfter As RiskGoalSeekAnalysis = XDK.Risk.Simulation.NewGoalSeekAnalysis(l_Book)

            ' Make sure they are still the same as we originally set them

            l_Assert.EquivalentExcelRanges(l_Sheet.Range("A6"), l_GSAnalysisAfter.OutputCell, "OutputCell")
            l_Assert.EqualEnums(CType(9, RiskStatisticType), l_GSAnalysisAfter.OutputStatistic, GetType(RiskStatisticType), "OutputStatistic")
            l_Assert.EqualDoubles(0.9, l_GSAnalysisAfter.OutputPercentile, "OutputPercentile", 0.0)
            l_Assert.EqualDoubles(40.0, l_GSAnalysisAfter.OutputTarget, "OutputTarget", 0.0)

            l_Assert.EquivalentExcelRanges(l_Sheet.Range("C1"), l_GSAnalysisAfter.VariationCell, "VariationCell")
            l_Assert.EqualDoubles(0.0, l_GSAnalysisAfter.VariationMinimum, "VariationMinimum", 0.0)
            l_Assert.EqualDoubles(1000.0, l_GSAnalysisAfter.VariationMaximum, "VariationMaximum", 0.0)

            l_Assert.EqualEnums(CType(1, RiskGoalSeekComparisonMethod), l_GSAnalysisAfter.ComparisonMethod, GetType(RiskGoalSeekComparisonMethod), "ComparisonMethod")
            l_Assert.EqualDoubles(0.05, l_GSAnalysisAfter.ComparisonTolerance, "ComparisonTolerance", 0.0)
            l_Assert.EqualBooleans(False, l_GSAnalysisAfter.GenerateCompletedSimulationResults, "GenerateCompletedSimulationResults")
            l_Assert.EqualIntegers(123, l_GSAnalysisAfter.MaximumNumSimulations, "MaximumNumSimulations")

            l_GSAnalysisAfter = Nothing
        Finally
            If (l_Book IsNot Nothing) Then
                ' Closing with False discards the written settings, so the file opens with default
                ' contents for the next test.
                l_Book.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The setter itself must reject an enum value outside the defined members, throwing
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Sub Test_GoalSeekAnalysis_ComparisonMethod_BadEnumValue(ByVal p_TestHelper As ITestHelper)
        Dim l_Book As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_Book = p_TestHelper.OpenTestFile("AdvAnalysisModel.xls", False)
            Dim l_Sheet As Microsoft.Office.Interop.Excel.Worksheet = DirectCast(l_Book.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            ' No workbook is needed for setter validation, so the analysis is created from Nothing
            ' even though the book is open.
            Dim l_GSAnalysis As RiskGoalSeekAnalysis = XDK.Risk.Simulation.NewGoalSeekAnalysis(Nothing)

            ' Should throw argument exception
            TestException(p_TestHelper, "Invalid ComparisonMethod",
                          Sub() l_GSAnalysis.ComparisonMethod = CType(123, RiskGoalSeekComparisonMethod),
                          GetType(ArgumentOutOfRangeException))
        Finally
            If (l_Book IsNot Nothing) Then
                l_Book.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' With the seed fixed, a goal of a mean of 45 in A6 must be met by varying C1, and the value
    ''' found is checked.
    ''' </summary>
    Public Shared Sub Test_GoalSeekAnalysis_ReachableGoal(ByVal p_TestHelper As ITestHelper)
        Dim l_Book As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_Book = p_TestHelper.OpenTestFile("AdvAnalysisModel.xls", False)
            Dim l_Sheet As Microsoft.Office.Interop.Excel.Worksheet = DirectCast(l_Book.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            XDK.Risk.Simulation.Settings.RandomSeed = 123

            ' Created from the book, so any stored settings load first; only output, target and
            ' variation cell are set, and the variation bounds are not set here.
            Dim l_GSAnalysis As RiskGoalSeekAnalysis = XDK.Risk.Simulation.NewGoalSeekAnalysis(l_Book)
            l_GSAnalysis.OutputCell = l_Sheet.Range("A6")
            l_GSAnalysis.OutputStatistic = RiskStatisticType.Mean
            l_GSAnalysis.OutputTarget = 45.0
            l_GSAnalysis.VariationCell = l_Sheet.Range("C1")

            ' Should work
            l_Assert.EqualBooleans(True, l_GSAnalysis.RunAnalysis, "Returned value")
            ' RunAnalysis leaves the found input in C1; the expected value depends on seed 123 and
            ' the model, and the 1e-8 tolerance absorbs floating-point noise.
            l_Assert.EqualDoubles(7.49811696696834, DirectCast(l_Sheet.Range("C1").Value(), Double), "C1 Value", 1.0E-08)

            l_GSAnalysis = Nothing
        Finally
            If (l_Book IsNot Nothing) Then
                l_Book.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A target of 4500 cannot be met within the bounds 0 to 100, so RunAnalysis must return False.
    ''' </summary>
    Public Shared Sub Test_GoalSeekAnalysis_UnreachableGoal(ByVal p_TestHelper As ITestHelper)
        Dim l_Book As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_Book = p_TestHelper.OpenTestFile("AdvAnalysisModel.xls", False)
            Dim l_Sheet As Microsoft.Office.Interop.Excel.Worksheet = DirectCast(l_Book.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            XDK.Risk.Simulation.Settings.RandomSeed = 123

            Dim l_GSAnalysis As RiskGoalSeekAnalysis = XDK.Risk.Simulation.NewGoalSeekAnalysis(l_Book)
            l_GSAnalysis.OutputCell = l_Sheet.Range("A6")
            l_GSAnalysis.OutputStatistic = RiskStatisticType.Mean
            l_GSAnalysis.OutputTarget = 4500.0
            l_GSAnalysis.VariationCell = l_Sheet.Range("C1")
            ' These bounds limit the search, which is what makes the goal unreachable in this
            ' model.
            l_GSAnalysis.VariationMinimum = 0.0
            l_GSAnalysis.VariationMaximum = 100.0

            ' This goal should not be reachable in range 0..100 in this model
            l_Assert.EqualBooleans(False, l_GSAnalysis.RunAnalysis, "Returned value")
            ' On failure the test expects C1 to hold exactly 5, which is neither search bound,
            ' rather than the last value tried.
            l_Assert.EqualDoubles(5, DirectCast(l_Sheet.Range("C1").Value(), Double), "C1 Value", 0.0)

            l_GSAnalysis = Nothing
        Finally
            If (l_Book IsNot Nothing) Then
                l_Book.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' When the model evaluates to error values, RunAnalysis must report failure instead of
    ''' converging.
    ''' </summary>
    Public Shared Sub Test_GoalSeekAnalysis_ErrorModel(ByVal p_TestHelper As ITestHelper)
        Dim l_Book As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            Dim l_Assert As IAssert = p_TestHelper.Assert

            l_Book = p_TestHelper.OpenTestFile("AdvAnalysisModel.xls", False)
            Dim l_Sheet As Microsoft.Office.Interop.Excel.Worksheet = DirectCast(l_Book.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            ' C2 is set to #VALUE! before the analysis is created, so the simulated output cannot
            ' produce a usable statistic.
            l_Sheet.Range("C2").Value = "#VALUE!"

            XDK.Risk.Simulation.Settings.RandomSeed = 123

            Dim l_GSAnalysis As RiskGoalSeekAnalysis = XDK.Risk.Simulation.NewGoalSeekAnalysis(l_Book)
            l_GSAnalysis.OutputCell = l_Sheet.Range("A6")
            l_GSAnalysis.OutputStatistic = RiskStatisticType.Mean
            l_GSAnalysis.OutputTarget = 45.0
            l_GSAnalysis.VariationCell = l_Sheet.Range("C1")

            ' Should fail -- model produces error values.
            l_Assert.EqualBooleans(False, l_GSAnalysis.RunAnalysis, "Returned value")

            l_GSAnalysis = Nothing
        Finally
            If (l_Book IsNot Nothing) Then
                l_Book.Close(False)
            End If
        End Try
    End Sub
End Class
