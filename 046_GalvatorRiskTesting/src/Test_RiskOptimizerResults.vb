' Tests the optimization results API of a risk library by driving it against Excel workbooks. Each
' public test opens a file through the ITestHelper, gets its model workbook with
' Risk.Optimization.ModelWorkbook, and changes engine and trial-count settings on that object. It
' then runs Optimize or SolveConstraints and checks mwb.Results, the report sheets or the
' adjustable cells through the helper's IAssert. Optimize and SolveConstraints take no workbook
' argument, so results are read afterwards through the mwb obtained before the run. Each workbook
' a test opens or receives is closed in a Finally block with Close(False), so nothing is saved and
' every test starts from the stored file.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil.XLRange
Imports Galvator.DT.XLUtil.XLWorkbook
Imports Galvator.DT.XLUtil.XLWorksheet
Imports Galvator.Risk.XDK
Imports Galvator.Risk.XDK.Risk
Imports Galvator.Risk.XDK.Risk.Optimization
Imports Galvator.Risk.XDK.Risk.Simulation


''' <summary>
''' Test set whose tests are Public Shared Subs that take only an ITestHelper and share the private
''' helper PerformTestsBeforeRunningOptimization.
''' </summary>
Public Class Test_RiskOptimizerResults
    Inherits TestSet

    ''' <summary>
    ''' Runs the pre-run checks on a blank workbook, so a workbook with no optimization settings
    ''' must still give a results object in its initial state.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_PerformTestsBeforeRunningOptimization_BlankWB(ByVal p_TestHelper As ITestHelper)
        Dim WBToTest As Excel.Workbook = Nothing
        Const BlankWBWithoutAtRiskSettings As String = "BlankWBWithoutAtRiskSettings.xlsx"
        Dim mwb As RiskOptimizerModelWorkbook
        Try
            ' WBToTest starts as Nothing, so if opening the file throws, the Finally block skips
            ' Close.
            WBToTest = p_TestHelper.OpenTestFile(BlankWBWithoutAtRiskSettings, False)
            Dim assert As IAssert = p_TestHelper.Assert

            ' The model workbook is obtained without running anything, so Results must reflect the
            ' state before any optimization.
            mwb = Risk.Optimization.ModelWorkbook(WBToTest, False)
            PerformTestsBeforeRunningOptimization(assert, mwb)
        Finally
            ' Close the workbook to cleanup
            If (WBToTest IsNot Nothing) Then
                WBToTest.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same pre-run checks against a saved model file, so model data stored in the file must not
    ''' make Results look as if a run had happened.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_PerformTestsBeforeRunningOptimization_ModelCreatedWith60(ByVal p_TestHelper As ITestHelper)
        Dim WBToTest As Excel.Workbook = Nothing
        Const filename As String = "AirlineRevenueManagementGA60.xlsx"
        Dim mwb As RiskOptimizerModelWorkbook
        Try
            WBToTest = p_TestHelper.OpenTestFile(filename, False)
            Dim assert As IAssert = p_TestHelper.Assert

            mwb = Risk.Optimization.ModelWorkbook(WBToTest, False)
            PerformTestsBeforeRunningOptimization(assert, mwb)
        Finally
            ' Close the workbook to cleanup
            If (WBToTest IsNot Nothing) Then
                WBToTest.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same pre-run checks against another saved model file.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_PerformTestsBeforeRunningOptimization_ModelCreatedWith80(ByVal p_TestHelper As ITestHelper)
        Dim WBToTest As Excel.Workbook = Nothing
        Const filename As String = "RISKOptModelCreatedWith80.xlsx"
        Dim mwb As RiskOptimizerModelWorkbook
        Try
            WBToTest = p_TestHelper.OpenTestFile(filename, False)
            Dim assert As IAssert = p_TestHelper.Assert

            mwb = Risk.Optimization.ModelWorkbook(WBToTest, False)
            PerformTestsBeforeRunningOptimization(assert, mwb)
        Finally
            ' Close the workbook to cleanup
            If (WBToTest IsNot Nothing) Then
                WBToTest.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shared pre-run expectations: StopReason must be None and BestValueWithoutPenalties must be
    ''' exactly 0.0, because the tolerance passed is 0.0.
    ''' </summary>
    Private Shared Sub PerformTestsBeforeRunningOptimization(ByVal assert As IAssert, ByVal mwb As RiskOptimizerModelWorkbook)
        Dim expectedStopReason As RiskOptimizerStopReason = CType(RiskOptimizerStopReason.None, RiskOptimizerStopReason)
        ' Both enum values are converted to Integer for EqualEnums, and the enum type is passed
        ' along with them.
        assert.EqualEnums(CType(expectedStopReason, Integer), CType(mwb.Results.StopReason, Integer), GetType(RiskOptimizerStopReason), "StopReason before running optimization.")

        Dim expectedBestValue As Double = 0.0
        assert.EqualDoubles(expectedBestValue, mwb.Results.BestValueWithoutPenalties, "BestValueWithoutPenalties before running optimization.", 0.0)
    End Sub

    ''' <summary>
    ''' Runs a three-trial genetic algorithm with the Original solution kept, then runs again with
    ''' the Best solution. The checks treat a larger objective as better, so the adjustable cell's
    ''' value must rise above its stored 10.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_Optimization_SimpleGA(ByVal p_TestHelper As ITestHelper)
        Dim WBToTest As Excel.Workbook = Nothing
        Dim adjCell As Excel.Range = Nothing

        Dim mwb As RiskOptimizerModelWorkbook
        Const RiskOptModelSimpleOptimization As String = "RiskOptModelSimpleOptimization.xlsx"
        Try
            WBToTest = p_TestHelper.OpenTestFile(RiskOptModelSimpleOptimization, False)
            ' This range is the adjustable cell read after each run to see which solution was left
            ' in the model.
            adjCell = Cell(Worksheet(WBToTest, "Model"), 1, 2)
            Dim assert As IAssert = p_TestHelper.Assert
            mwb = Risk.Optimization.ModelWorkbook(WBToTest, False)
            ' Engine and trial count are set on mwb before Optimize, so the run uses them; with 3
            ' trials the counts checked below must both equal 3.
            mwb.OptimizationSettings.Engine.OptimizationEngine = RiskOptimizerEngine.GeneticAlgorithm
            mwb.OptimizationSettings.Runtime.TrialCount = 3

            ' Original asks for the starting values to be put back after the run, which the
            ' assertion on adjCell below relies on.
            Risk.Optimization.Optimize(False, "", False, False, False, RiskOptimizerWhichSolution.Original)

            assert.EqualIntegers(CInt(mwb.Results.NumTrials), 3, "Expected number of all trials.")
            assert.EqualIntegers(CInt(mwb.Results.NumValidTrials), 3, "Expected number of valid trials.")
            ' The model's starting objective is expected above 19.9 both with and without
            ' penalties.
            assert.IsTrue(mwb.Results.OriginalValueWithoutPenalties > 19.9, "OriginalValueWithoutPenalties")
            assert.IsTrue(mwb.Results.OriginalValueWithPenalties > 19.9, "OriginalValueWithPenalties")
            ' Best must be strictly greater than Original, so a run that finds no improvement in
            ' its three trials fails this test.
            assert.IsTrue(mwb.Results.BestValueWithoutPenalties > mwb.Results.OriginalValueWithoutPenalties, "BestValueWithoutPenalties better.")
            assert.IsTrue(mwb.Results.BestValueWithPenalties > mwb.Results.OriginalValueWithPenalties, "BestValueWithPenalties better.")

            ' Test that the optimization optimized back to Original Solution (original solution was 10)
            assert.EqualDoubles(10.0, CellToDouble(adjCell, Double.NaN), "Test if original adjustable cell value kept.", 0.0)

            ' Optimize the model with BestSolution
            Risk.Optimization.Optimize(False, "", False, False, False, RiskOptimizerWhichSolution.Best)

            ' Make sure that the Adjustable cell value is better than the original value (original solution was 10)
            assert.IsTrue(CellToDouble(adjCell, Double.NaN) > 10.0, "Test if best adjustable cell value kept.")
        Finally
            ' Close the workbook to cleanup
            If (WBToTest IsNot Nothing) Then
                ' Close(False) discards the values the Best run wrote into the model.
                WBToTest.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks that GenerateOptimizationSummary, given the model workbook as target, appends exactly
    ''' one sheet carrying the report name.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_Optimization_SummaryReport(ByVal p_TestHelper As ITestHelper)
        Dim WBToTest As Excel.Workbook = Nothing
        Dim adjCell As Excel.Range = Nothing
        Dim lastSheet As Excel.Worksheet = Nothing

        Dim mwb As RiskOptimizerModelWorkbook
        Dim numOfWorksheets As Integer
        Const RiskOptModelSimpleOptimization As String = "RiskOptModelSimpleOptimization.xlsx"
        Try
            WBToTest = p_TestHelper.OpenTestFile(RiskOptModelSimpleOptimization, False)
            adjCell = Cell(Worksheet(WBToTest, "Model"), 1, 2)
            Dim assert As IAssert = p_TestHelper.Assert
            mwb = Risk.Optimization.ModelWorkbook(WBToTest, False)
            mwb.OptimizationSettings.Engine.OptimizationEngine = RiskOptimizerEngine.GeneticAlgorithm
            mwb.OptimizationSettings.Runtime.TrialCount = 2

            Risk.Optimization.Optimize(False, "", False, False, False, RiskOptimizerWhichSolution.Original)
            ' The sheet count is taken after Optimize, so any sheets the run itself adds are not
            ' counted as report sheets.
            numOfWorksheets = WBToTest.Worksheets.Count
            mwb.Results.GenerateOptimizationSummary(True, WBToTest)
            ' Worksheets is 1-based, so the item at index Count is the last sheet, where the new
            ' report is expected.
            lastSheet = WBToTest.Worksheets.Item(WBToTest.Worksheets.Count)
            ' The check needs exactly one more sheet: with 5 sheets before, the count must be 6
            ' afterwards.
            assert.EqualIntegers(numOfWorksheets + 1, WBToTest.Worksheets.Count, "Check that at least one additional sheet was created")
            ' The report is recognized by a defined name on the sheet rather than by its sheet
            ' name.
            assert.IsTrue(Galvator.DT.XLUtil.XLWorksheet.DefinedNameExists(lastSheet, "_AtRisk_RiskReport", True), "Check if the last sheet is a report generated after calling the GenerateReport method")

        Finally
            ' Close the workbooks to cleanup
            If (WBToTest IsNot Nothing) Then
                WBToTest.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same check as the summary test but for GenerateLog with False as its first argument.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_Optimization_LogAllTrialsReport(ByVal p_TestHelper As ITestHelper)
        Dim WBToTest As Excel.Workbook = Nothing
        Dim adjCell As Excel.Range = Nothing
        Dim lastSheet As Excel.Worksheet = Nothing

        Dim mwb As RiskOptimizerModelWorkbook
        Dim numOfWorksheets As Integer
        Const RiskOptModelSimpleOptimization As String = "RiskOptModelSimpleOptimization.xlsx"
        Try
            WBToTest = p_TestHelper.OpenTestFile(RiskOptModelSimpleOptimization, False)
            adjCell = Cell(Worksheet(WBToTest, "Model"), 1, 2)
            Dim assert As IAssert = p_TestHelper.Assert
            mwb = Risk.Optimization.ModelWorkbook(WBToTest, False)
            mwb.OptimizationSettings.Engine.OptimizationEngine = RiskOptimizerEngine.GeneticAlgorithm
            mwb.OptimizationSettings.Runtime.TrialCount = 2

            Risk.Optimization.Optimize(False, "", False, False, False, RiskOptimizerWhichSolution.Original)
            numOfWorksheets = WBToTest.Worksheets.Count
            ' Of the two GenerateLog tests, this one passes False as the first argument and the
            ' next one passes True; the other two arguments are the same.
            mwb.Results.GenerateLog(False, True, WBToTest)
            lastSheet = WBToTest.Worksheets.Item(WBToTest.Worksheets.Count)
            assert.EqualIntegers(numOfWorksheets + 1, WBToTest.Worksheets.Count, "Check that at least one additional sheet was created")
            assert.IsTrue(Galvator.DT.XLUtil.XLWorksheet.DefinedNameExists(lastSheet, "_AtRisk_RiskReport", True), "Check if the last sheet is a report generated after calling the GenerateReport method")

        Finally
            ' Close the workbooks to cleanup
            If (WBToTest IsNot Nothing) Then
                WBToTest.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' GenerateLog with True as its first argument, after a run that keeps the Best solution.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_Optimization_LogProgressStepReport(ByVal p_TestHelper As ITestHelper)
        Dim WBToTest As Excel.Workbook = Nothing
        Dim adjCell As Excel.Range = Nothing
        Dim lastSheet As Excel.Worksheet = Nothing

        Dim mwb As RiskOptimizerModelWorkbook
        Dim numOfWorksheets As Integer
        Const RiskOptModelSimpleOptimization As String = "RiskOptModelSimpleOptimization.xlsx"
        Try
            WBToTest = p_TestHelper.OpenTestFile(RiskOptModelSimpleOptimization, False)
            adjCell = Cell(Worksheet(WBToTest, "Model"), 1, 2)
            Dim assert As IAssert = p_TestHelper.Assert
            mwb = Risk.Optimization.ModelWorkbook(WBToTest, False)
            mwb.OptimizationSettings.Engine.OptimizationEngine = RiskOptimizerEngine.GeneticAlgorithm
            mwb.OptimizationSettings.Runtime.TrialCount = 2

            Risk.Optimization.Optimize(False, "", False, False, False, RiskOptimizerWhichSolution.Best)
            numOfWorksheets = WBToTest.Worksheets.Count
            mwb.Results.GenerateLog(True, True, WBToTest)
            lastSheet = WBToTest.Worksheets.Item(WBToTest.Worksheets.Count)
            assert.EqualIntegers(numOfWorksheets + 1, WBToTest.Worksheets.Count, "Check that at least one additional sheet was created")
            assert.IsTrue(Galvator.DT.XLUtil.XLWorksheet.DefinedNameExists(lastSheet, "_AtRisk_RiskReport", True), "Check if the last sheet is a report generated after calling the GenerateReport method")

        Finally
            ' Close the workbooks to cleanup
            If (WBToTest IsNot Nothing) Then
                WBToTest.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds all three reports into a single new workbook: the summary creates it and the two logs
    ''' add to it.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_Optimization_AllReportsMerged(ByVal p_TestHelper As ITestHelper)
        Dim WBToTest As Excel.Workbook = Nothing
        Dim adjCell As Excel.Range = Nothing
        Dim activeSheet As Excel.Worksheet = Nothing
        Dim WBResults As Excel.Workbook = Nothing


        Dim mwb As RiskOptimizerModelWorkbook
        ' The application is needed to count open workbooks before and after the reports are made.
        Dim excelApp As Excel.Application = p_TestHelper.ExcelApplication
        Dim numOfWorkbooks As Integer
        Const RiskOptModelSimpleOptimization As String = "RiskOptModelSimpleOptimization.xlsx"
        Try
            WBToTest = p_TestHelper.OpenTestFile(RiskOptModelSimpleOptimization, False)
            adjCell = Cell(Worksheet(WBToTest, "Model"), 1, 2)
            Dim assert As IAssert = p_TestHelper.Assert
            mwb = Risk.Optimization.ModelWorkbook(WBToTest, False)
            mwb.OptimizationSettings.Engine.OptimizationEngine = RiskOptimizerEngine.GeneticAlgorithm
            mwb.OptimizationSettings.Runtime.TrialCount = 2

            Risk.Optimization.Optimize(False, "", False, False, False, RiskOptimizerWhichSolution.Original)

            ' Counted after the run and before any report, so only workbooks the reports create
            ' are counted.
            numOfWorkbooks = excelApp.Workbooks.Count
            ' With Nothing as the target, the summary is put into a workbook that is returned; the
            ' assertions below expect exactly one new workbook.
            WBResults = mwb.Results.GenerateOptimizationSummary(True, Nothing)
            ' Passing the returned workbook back in makes each log add a sheet to it instead of
            ' creating another workbook, which gives the three sheets checked below.
            WBResults = mwb.Results.GenerateLog(False, True, WBResults)
            WBResults = mwb.Results.GenerateLog(True, True, WBResults)

            ' The first sheet is the one the summary created, since it was generated first.
            activeSheet = WBResults.Worksheets.Item(1)

            assert.EqualIntegers(numOfWorkbooks + 1, excelApp.Workbooks.Count, "Check that a new workbook was created")
            assert.IsTrue(Galvator.DT.XLUtil.XLWorksheet.DefinedNameExists(activeSheet, "_AtRisk_RiskReport", True), "Check if the last sheet is a report generated after calling the GenerateReport method")
            assert.EqualIntegers(3, WBResults.Worksheets.Count, "Check the number of sheets that the new workbook contains, it should be 3")
        Finally
            ' Close the workbooks to cleanup
            If (WBResults IsNot Nothing) Then
                WBResults.Close(False)
            End If

            If (WBToTest IsNot Nothing) Then
                WBToTest.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks that the values kept after a run and those reported by GetAdjustableCellValues agree,
    ''' first for Original and then for Best.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_Optimization_ManageResults(ByVal p_TestHelper As ITestHelper)
        Dim WBToTest As Excel.Workbook = Nothing
        Dim adjCell As Excel.Range = Nothing
        Dim WBTest As Excel.Workbook = Nothing

        Dim excelApp As Excel.Application = p_TestHelper.ExcelApplication

        Dim mwb As RiskOptimizerModelWorkbook
        Dim originalValue As Double
        Const RiskOptModelSimpleOptimization As String = "RiskOptModelSimpleOptimization.xlsx"

        ' Both arrays start as Nothing and are filled by GetAdjustableCellValues; values(0) is
        ' read straight after each call, so it must return at least one value.
        Dim names As Object() = Nothing
        Dim values As Double() = Nothing
        Try
            WBToTest = p_TestHelper.OpenTestFile(RiskOptModelSimpleOptimization, False)
            adjCell = Cell(Worksheet(WBToTest, "Model"), 1, 2)
            mwb = Risk.Optimization.ModelWorkbook(WBToTest, False)
            ' The starting value is taken before the run so it can be compared with the cell once
            ' Original is put back.
            originalValue = adjCell.Value2

            mwb.OptimizationSettings.Engine.OptimizationEngine = CType(0, RiskOptimizerEngine)
            mwb.OptimizationSettings.Runtime.TrialCount = 2

            Risk.Optimization.Optimize(False, "", False, False, False, RiskOptimizerWhichSolution.Original)
            ' Tolerance 0.0 means the kept value must match exactly.
            p_TestHelper.Assert.EqualDoubles(originalValue, adjCell.Value2(), $"Adjustable value is equal to Original value {originalValue}", 0.0)

            mwb.Results.GetAdjustableCellValues(RiskOptimizerWhichSolution.Original, names, values)
            ' values(0) holds the first adjustable cell, which the test takes to be adjCell.
            p_TestHelper.Assert.EqualDoubles(originalValue, values(0), $"Adjustable cells value, obtained from GetAdjustableCellValues method, is equal to Original value {originalValue}", 0.0)

            ' Writes the Best solution into the model, so the cell is then compared with the Best
            ' values rather than the Original ones.
            mwb.Results.PutValuesIntoModelAfterOptimization(RiskOptimizerWhichSolution.Best)
            mwb.Results.GetAdjustableCellValues(RiskOptimizerWhichSolution.Best, names, values)
            ' Cell and reported value must match exactly, which ties
            ' PutValuesIntoModelAfterOptimization to what GetAdjustableCellValues reports for the
            ' same solution.
            p_TestHelper.Assert.EqualDoubles(adjCell.Value2(), values(0), $"Adjustable cells values, obtained from GetAdjustableCellValues method, is equal to Best value {values(0)}", 0.0)


        Finally
            ' Close the workbooks to cleanup
            If (WBTest IsNot Nothing) Then
                WBTest.Close(False)
            End If

            If (WBToTest IsNot Nothing) Then
                WBToTest.Close(False)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Runs the constraint solver with a fixed seed and checks the three adjustable cells of the
    ''' Best solution against expected values.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_ConstraintSolver_Simple(ByVal p_TestHelper As ITestHelper)
        Dim WBToTest As Excel.Workbook = Nothing
        Dim adjCell As Excel.Range = Nothing

        Dim mwb As RiskOptimizerModelWorkbook
        Const RiskOptModelConstraintSolver As String = "RiskOptModelConstraintSolver.xlsx"

        Try

            WBToTest = p_TestHelper.OpenTestFile(RiskOptModelConstraintSolver, False)

            ' The adjustable range starts at row 2, column 1 of Sheet1.
            adjCell = Cell(Worksheet(WBToTest, "Sheet1"), 2, 1)
            ' Resized to three rows by one column, so Cell(adjCell, r, 1) below addresses rows 1
            ' to 3 of this block.
            adjCell = Resize(adjCell, 3, 1)

            Dim assert As IAssert = p_TestHelper.Assert
            mwb = Risk.Optimization.ModelWorkbook(WBToTest, False)

            ' Use a Seed that results in 1 interations and some infeasible trials
            XDK.Risk.Simulation.Settings.RandomSeed = 440779263

            ' 150 trials go with the fixed seed; with another count or seed the expected cell
            ' values would not hold.
            mwb.OptimizationSettings.Runtime.TrialCount = 150
            ' This is a shared setting, not tied to mwb, so it is set back to False after the call
            ' so that later tests run without it.
            XDK.Risk.Optimization.SuppressProgressWindowDuringAutomatedOptimizations = True
            Risk.Optimization.SolveConstraints(False, "", False, False, False, RiskOptimizerWhichSolution.Best)
            XDK.Risk.Optimization.SuppressProgressWindowDuringAutomatedOptimizations = False

            ' Make sure that the Adjustable cell values have been selected properly
            assert.IsTrue(DoubleUtil.EquivalentDoubles(CellToDouble(Cell(adjCell, 1, 1), Double.NaN), 10.503360432, 0.05), "Test if best adjustable cell value matches with 10.503360432.")
            ' Each check allows a difference of 0.05: a result of 0.04 passes, 0.06 fails.
            assert.IsTrue(DoubleUtil.EquivalentDoubles(CellToDouble(Cell(adjCell, 2, 1), Double.NaN), 0.0, 0.05), "Test if best adjustable cell value matches with 0.")
            assert.IsTrue(DoubleUtil.EquivalentDoubles(CellToDouble(Cell(adjCell, 3, 1), Double.NaN), 0.0, 0.05), "Test if best adjustable cell value matches with 0.")

        Finally

            ' Close the workbook to cleanup
            If (WBToTest IsNot Nothing) Then
                WBToTest.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks that ResetWorkbook puts the original adjustable value back after a run that left the
    ''' Best solution in the model.
    ''' </summary>
    Public Shared Sub Test_RiskOptimizerResults_ResetWorkbook(ByVal p_TestHelper As ITestHelper)
        Dim WBToTest As Excel.Workbook = Nothing
        Dim adjCell As Excel.Range = Nothing

        Dim excelApp As Excel.Application = p_TestHelper.ExcelApplication

        Dim mwb As RiskOptimizerModelWorkbook
        Dim originalValue As Double
        Const RiskOptModelSimpleOptimization As String = "RiskOptModelSimpleOptimization.xlsx"
        Try
            WBToTest = p_TestHelper.OpenTestFile(RiskOptModelSimpleOptimization, False)
            adjCell = Cell(Worksheet(WBToTest, "Model"), 1, 2)
            Dim assert As IAssert = p_TestHelper.Assert
            mwb = Risk.Optimization.ModelWorkbook(WBToTest, False)
            ' Read before the run, because the Best run below may change the cell.
            originalValue = adjCell.Value2

            mwb.OptimizationSettings.Engine.OptimizationEngine = CType(0, RiskOptimizerEngine)
            mwb.OptimizationSettings.Runtime.TrialCount = 2

            Risk.Optimization.Optimize(False, "", False, False, False, RiskOptimizerWhichSolution.Best)
            ' Called straight after Optimize, so the next line checks that the reset undoes what
            ' the Best run wrote.
            Risk.Optimization.ResetWorkbook()
            assert.EqualDoubles(originalValue, adjCell.Value2(), $"Adjustable value is equal to Original value {originalValue}", 0.0)


        Finally
            ' Close the workbooks to cleanup
            If (WBToTest IsNot Nothing) Then
                WBToTest.Close(False)
            End If
        End Try

    End Sub

End Class
