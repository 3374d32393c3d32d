Imports Microsoft.Office.Interop

''' <summary>
''' Each test opens a sample workbook, configures and runs the optimizer through XDK.Evolver, checks
''' the Results of the OptModelWorkbook, and always closes the workbook unsaved in Finally.
''' </summary>
Public Class Test_Evolver_ModelOptimizationResults
    Inherits Testing.TestSet

    ''' <summary>
    ''' This is the workbook-internal defined name a generated report sheet carries. The report
    ''' tests find their sheet by its presence.
    ''' </summary>
    Private Const _EVOLVER_REPORT_INTERNAL_RANGENAME = "_Evolver_EvolverReport"

#Region "Properties Tests"

    ''' <summary>
    ''' The same pre-run checks run on a workbook with no saved settings and on a sample model. This
    ''' shows the defaults do not depend on what the file contains.
    ''' </summary>
    Public Shared Sub Test_OptimizerResults_PerformTestsBeforeRunningOptimization_BlankWB(ByVal p_TestHelper As ITestHelper)

        Dim wb As Excel.Workbook = Nothing
        Try
            'Arrange:
            wb = p_TestHelper.OpenTestFile("BlankWBWithoutSettings.xlsx")
            With p_TestHelper.Assert
                Dim mwb As XDK.OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

                'Act & Verify:
                PerformTestsBeforeRunningOptimization(p_TestHelper.Assert, mwb)
            End With
        Finally
            ' Closing with False discards all changes. The sample file stays as it was for the
            ' next test that opens it.
            If (wb IsNot Nothing) Then wb.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_OptimizerResults_PerformTestsBeforeRunningOptimization(ByVal p_TestHelper As ITestHelper)

        Dim wb As Excel.Workbook = Nothing
        Try
            'Arrange:
            wb = p_TestHelper.OpenTestFile("99 Budget Allocation.xlsx")
            With p_TestHelper.Assert
                Dim mwb As XDK.OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

                'Act & Verify:
                PerformTestsBeforeRunningOptimization(p_TestHelper.Assert, mwb)
            End With
        Finally
            If (wb IsNot Nothing) Then wb.Close(False)
        End Try
    End Sub

    Private Shared Sub PerformTestsBeforeRunningOptimization(ByVal assert As IAssert,
                                                              ByVal mwb As XDK.OptModelWorkbook)

        ' Before any run, StopReason must be Nothing and the best value exactly 0.0. No cached
        ' result may leak into a freshly opened workbook.
        assert.EqualEnums(XDK.OptStopReason.None,
            mwb.Results.StopReason,
            GetType(XDK.OptStopReason),
             "StopReason before running optimization.")

        assert.EqualDoubles(0.0,
            mwb.Results.BestValueWithoutPenalties,
            "BestValueWithoutPenalties before running optimization.",
            0.0)

    End Sub

    Public Shared Sub Test_OptimizerResults_Optimization_SimpleGA(ByVal p_TestHelper As ITestHelper)

        Dim wb As Excel.Workbook = Nothing
        Dim adjustableCellsArray As Excel.Range = Nothing
        Try
            'Arrange:
            wb = p_TestHelper.OpenTestFile("99 Budget Allocation.xlsX")
            Dim modelWS As Excel.Worksheet = Galvator.DT.XLUtil.XLWorkbook.Worksheet(wb, "Model")
            adjustableCellsArray = Galvator.DT.XLUtil.XLRange.Cell(modelWS, 4, 5)
            ' The loops below walk Cells.Count items and read column 0 of the captured array for
            ' each one. This range must therefore stay one column wide.
            adjustableCellsArray = Galvator.DT.XLUtil.XLRange.Resize(adjustableCellsArray, 5)

            With p_TestHelper.Assert
                Dim mwb As XDK.OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

                ' These values are captured before any Optimize call, so both later comparisons
                ' measure against the workbook as opened. The array is zero-based and read with
                ' column 0 only, which treats the range as a single column.
                Dim originalAdjustableCellValues As Double(,) = Galvator.DT.XLUtil.XLRange.Get2DDoubleArray(adjustableCellsArray, True, True)
                'set one sim annealing and GA optimizer as active optimizers:
                mwb.OptimizationSettings.Engine.OptimizationEngine = XDK.OptEngine.GeneticAlgorithm
                'Set trial count to 100 and stop optimization after 100 trials:
                mwb.OptimizationSettings.Runtime.TrialCount = 100.0
                ' Without this flag set, TrialCount alone is not what ends the run, and the exact
                ' trial count checked below would not be fixed.
                mwb.OptimizationSettings.Runtime.TrialCountStoppingCondition = True

                'Act:
                XDK.Evolver.Optimize(False)

                'Verify:
                .EqualIntegers(CInt(mwb.Results.NumTrials), 100, "Expected number of all trials.")
                .IsTrue(CInt(mwb.Results.NumValidTrials) > 0, "At least 1 trial is valid.")

                ' -2030 is the objective of the sample workbook as it opens, compared with zero
                ' tolerance. The values with and without penalties are both -2030, so the original
                ' solution is expected to carry no penalty.
                .EqualDoubles(mwb.Results.OriginalValueWithoutPenalties, -2030.0, "OriginalValueWithoutPenalties", 0.0)
                .EqualDoubles(mwb.Results.OriginalValueWithPenalties, -2030.0, "OriginalValueWithPenalties", 0.0)
                ' A strictly greater value counts as better here. The 100 trials must improve on
                ' the original, not just match it.
                .IsTrue(mwb.Results.BestValueWithoutPenalties > mwb.Results.OriginalValueWithoutPenalties, "BestValueWithoutPenalties better.")
                .IsTrue(mwb.Results.BestValueWithPenalties > mwb.Results.OriginalValueWithPenalties, "BestValueWithPenalties better.")

                Dim isAdjustableCellsValueKeptAfterOptimization As Boolean = True
                For rowIndex As Integer = 1 To (adjustableCellsArray.Cells.Count)
                    ' The flag stays True only while every cell still holds its original
                    ' value. A single changed cell turns it False. Shared Equals on boxed
                    ' Doubles compares exactly, with no tolerance.
                    isAdjustableCellsValueKeptAfterOptimization = isAdjustableCellsValueKeptAfterOptimization And
                        Equals(originalAdjustableCellValues(rowIndex - 1, 0), Galvator.DT.XLUtil.XLRange.CellToDouble(Galvator.DT.XLUtil.XLRange.Cell(adjustableCellsArray, rowIndex)))
                Next
                .EqualBooleans(True, isAdjustableCellsValueKeptAfterOptimization, "Test if original adjustable cell values kept after running an optimization.")

                'Call Optimize once again, but this time
                'put the Best values into model at end of optimization process:
                XDK.Evolver.Optimize(False,,,,, XDK.OptWhichSolution.BestSolution)
                Dim bestSolutionChanged As Boolean = False
                For rowIndex As Integer = 1 To (adjustableCellsArray.Cells.Count)
                    'Adjustable cell values are different from the original if the solution changed
                    bestSolutionChanged = bestSolutionChanged Or
                        originalAdjustableCellValues(rowIndex - 1, 0) <> Galvator.DT.XLUtil.XLRange.CellToDouble(Galvator.DT.XLUtil.XLRange.Cell(adjustableCellsArray, rowIndex))
                Next
                .EqualBooleans(bestSolutionChanged, True, "Test if adjustable cell values changes after the optimization.")
                'Close the wb
            End With
        Finally
            If (wb IsNot Nothing) Then wb.Close(False)
        End Try
    End Sub

#End Region

#Region "Methods Tests"

    Public Shared Sub Test_OptimizerResults_Optimization_SummaryReport(ByVal p_TestHelper As ITestHelper)
        '----------------------------------------------------------------------------------------------
        'Abstract: 'GenerateOptimizationSummary' method:
        'Create an optimization summary report & show it in a new sheet
        'in the active workbook if it is not <c>Nothing</c> otherwise create
        'a new sheet in a new workbook.
        'Return the workbook containing the optimization summary.
        '
        'Public Function GenerateOptimizationSummary(ByVal GenerateNewIfNeeded As Boolean, ByVal theWorkbook As Excel.Workbook) As Excel.Workbook
        'Will be tested indeed:
        'Public Sub GenerateSummaryReportDefault()
        '----------------------------------------------------------------------------------------------

        Dim wb As Excel.Workbook = Nothing
        Dim addedSheet As Excel.Worksheet = Nothing
        Try
            'Arrange:
            wb = p_TestHelper.OpenTestFile("99 Budget Allocation.xlsX")
            With p_TestHelper.Assert

                Dim mwb As XDK.OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

                'Run some GA-optimization and obtain results:
                'Set one the Genetic Algorithm optimizer as an active optimizer:
                mwb.OptimizationSettings.Engine.OptimizationEngine = XDK.OptEngine.GeneticAlgorithm
                mwb.OptimizationSettings.Runtime.TrialCount = 100.0
                mwb.OptimizationSettings.Runtime.TrialCountStoppingCondition = True
                XDK.Evolver.Optimize(False)


                ' The count is taken after Optimize, so only the sheet added by the report call is
                ' counted in the check below.
                Dim sheetsInWB As Integer = wb.Worksheets.Count
                'CASE I:
                'Generate a report about the solver i.e. 'Solver Report'
                'into the current Workbook, generating a new one if needed:
                mwb.Results.GenerateOptimizationSummary(True, wb)
                'Make a reference to the newly created sheet with Report
                addedSheet = CType(wb.ActiveSheet, Excel.Worksheet)
                .EqualIntegers(sheetsInWB + 1, wb.Worksheets.Count, "Check that at least one additional sheet was created")
                Dim reportExists As Boolean = DT.XLUtil.XLWorksheet.DefinedNameExists(addedSheet, _EVOLVER_REPORT_INTERNAL_RANGENAME, True)
                'Test if the last sheet is a report generated after calling the GenerateReport method
                .IsTrue(reportExists, "Check if the last sheet is a report generated after calling the GenerateReport method")
            End With
        Finally
            If (wb IsNot Nothing) Then wb.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_OptimizerResults_Optimization_LogAllTrialsReport(ByVal p_TestHelper As ITestHelper)
        '----------------------------------------------------------------------------------------------
        'Abstract: 'GenerateLog' method:
        'Create and display a log (including in the case of a multi-trial optimization
        'reports of each trial and best adjustable cell values) for the
        'specified OptModelWorkbook. A log report contains levels of detail
        'depending on the argument <RuntimeOnly>.
        '
        'Public Function GenerateLog(ByVal LogProgressStepOnly As Boolean, ByVal GenerateNewIfNeeded As Boolean, ByVal TheWorkbook As Excel.Workbook) As Excel.Workbook
        'This is a test for log created when RuntimeOnly parameter is set to FALSE:
        '----------------------------------------------------------------------------------------------

        Dim wb As Excel.Workbook = Nothing
        Dim addedSheet As Excel.Worksheet = Nothing
        Try
            'Arrange:
            wb = p_TestHelper.OpenTestFile("Traveling Salesperson Variation.xlsx")
            With p_TestHelper.Assert

                Dim mwb As XDK.OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

                'Run some GA-optimization and obtain results:
                'Set one the Genetic Algorithm optimizer as an active optimizer:
                mwb.OptimizationSettings.Engine.OptimizationEngine = XDK.OptEngine.GeneticAlgorithm
                mwb.OptimizationSettings.Runtime.TrialCount = 100.0
                mwb.OptimizationSettings.Runtime.TrialCountStoppingCondition = True
                'Due to the problem difficulty, only large number of trials can help to reach that the optimal value (below):
                '693.968986 (0.0)
                XDK.Evolver.Optimize(False)

                ' This count is taken after the run, so the check below counts only the log sheet.
                Dim sheetsInWB As Integer = wb.Worksheets.Count
                'CASE I:
                'Generate a log (last best trial or all trials report) into the newly (auto) created WB report 
                'in the case that MAXIMUM IMPROVEMENT OPTION is the ACTIVE TERMINATION OPTION:
                mwb.Results.GenerateLog(False, True, wb)
                'Make a reference to the newly created sheet with Log
                addedSheet = CType(wb.ActiveSheet, Excel.Worksheet)
                .EqualIntegers(sheetsInWB + 1, wb.Worksheets.Count, "Check that at least one additional sheet was created")
                Dim reportExists As Boolean = DT.XLUtil.XLWorksheet.DefinedNameExists(addedSheet, _EVOLVER_REPORT_INTERNAL_RANGENAME, True)
                'Test if the last sheet is a report generated after calling the GenerateReport method
                .IsTrue(reportExists, "Check if the last sheet is a report generated after calling the GenerateReport method")

            End With
        Finally
            If (wb IsNot Nothing) Then wb.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_OptimizerResults_Optimization_LogProgressStepReport(ByVal p_TestHelper As ITestHelper)
        '----------------------------------------------------------------------------------------------
        'Abstract: 'GenerateLog' method:
        'Create and display a log (including in the case of a multi-trial optimization
        'reports of each trial and best adjustable cell values) for the
        'specified OptModelWorkbook. A log report contains levels of detail
        'depending on the argument <RuntimeOnly>.
        '
        'Public Function GenerateLog(ByVal LogProgressStepOnly As Boolean, ByVal GenerateNewIfNeeded As Boolean, ByVal TheWorkbook As Excel.Workbook) As Excel.Workbook
        'This is a test for log created when LogProgressStepOnly parameter is set to TRUE:
        '----------------------------------------------------------------------------------------------

        Dim wb As Excel.Workbook = Nothing
        Dim addedSheet As Excel.Worksheet = Nothing
        Try
            'Arrange:
            wb = p_TestHelper.OpenTestFile("Traveling Salesperson Variation.xlsx")
            With p_TestHelper.Assert

                Dim mwb As XDK.OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

                'Run some GA-optimization and obtain results:
                'Set one the Genetic Algorithm optimizer as an active optimizer:
                mwb.OptimizationSettings.Engine.OptimizationEngine = XDK.OptEngine.GeneticAlgorithm
                mwb.OptimizationSettings.Runtime.TrialCount = 100.0
                mwb.OptimizationSettings.Runtime.TrialCountStoppingCondition = True
                'Due to the problem difficulty, only large number of trials can help to reach that the optimal value (below):
                '693.968986 (0.0)
                XDK.Evolver.Optimize(False,,,,, XDK.OptWhichSolution.BestSolution)

                ' This count is taken after the run, so the check below counts only the log sheet.
                Dim sheetsInWB As Integer = wb.Worksheets.Count
                'CASE II:
                'Generate a log (last best trial or all trials report) into the newly (auto) created WB report
                'in the case that MAXIMUM PROGRESS STEP OPTION is an ACTIVE TERMINATION OPTION:
                mwb.Results.GenerateLog(True, True, wb)
                'Make a reference to the newly created sheet with Log
                addedSheet = CType(wb.ActiveSheet, Excel.Worksheet)
                .EqualIntegers(sheetsInWB + 1, wb.Worksheets.Count, "Check that at least one additional sheet was created")
                Dim reportExists As Boolean = DT.XLUtil.XLWorksheet.DefinedNameExists(addedSheet, _EVOLVER_REPORT_INTERNAL_RANGENAME, True)
                'Test if the last sheet is a report generated after calling the GenerateReport method
                .IsTrue(reportExists, "Check if the last sheet is a report generated after calling the GenerateReport method")
            End With
        Finally
            If (wb IsNot Nothing) Then wb.Close(False)
        End Try
    End Sub

    Public Shared Sub Test_OptimizerResults_Optimization_AllReportsMerged(ByVal p_TestHelper As ITestHelper)
        '----------------------------------------------------------------------------------------------
        'Abstract:
        'Generate the optimization summary and both kinds of logs into one new workbook
        'and verify that the new workbook contains all three report sheets.
        '----------------------------------------------------------------------------------------------

        Dim wb As Excel.Workbook = Nothing
        Dim addedSheet As Excel.Worksheet = Nothing
        Dim resultWB As Excel.Workbook = Nothing
        Dim excelApp As Excel.Application = p_TestHelper.ExcelApplication
        Try
            'Arrange:
            wb = p_TestHelper.OpenTestFile("Worker Scheduling.xlsx")
            With p_TestHelper.Assert

                Dim mwb As XDK.OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

                'Run some GA-optimization and obtain results:
                'Set one the Genetic Algorithm optimizer as an active optimizer:
                mwb.OptimizationSettings.Engine.OptimizationEngine = XDK.OptEngine.GeneticAlgorithm
                mwb.OptimizationSettings.Runtime.TrialCount = 100.0
                mwb.OptimizationSettings.Runtime.TrialCountStoppingCondition = True
                XDK.Evolver.Optimize(False)

                ' The count is taken after the run and before any report is generated. All three
                ' report calls together must then add exactly one workbook.
                Dim workbooksCount As Integer = excelApp.Workbooks.Count
                'Generate the summary into a new workbook and add both logs to it:
                resultWB = mwb.Results.GenerateOptimizationSummary(True, Nothing)
                resultWB = mwb.Results.GenerateLog(False, True, resultWB)
                resultWB = mwb.Results.GenerateLog(True, True, resultWB)
                'Make a reference to the first sheet of the new workbook
                addedSheet = CType(resultWB.Worksheets(1), Excel.Worksheet)
                .EqualIntegers(workbooksCount + 1, excelApp.Workbooks.Count, "Check that a new workbook was created")
                .IsTrue(DT.XLUtil.XLWorksheet.DefinedNameExists(addedSheet, _EVOLVER_REPORT_INTERNAL_RANGENAME, True), "Check if the last sheet is a report generated after calling the GenerateReport method")
                ' Three sheets means one summary and two logs. This holds only if the new workbook
                ' starts with no sheet besides the summary.
                .EqualIntegers(3, resultWB.Worksheets.Count, "Check the number of sheets that the new workbook contains, it should be 3")
            End With
        Finally
            'Close the result workbook and the test workbook:
            If (resultWB IsNot Nothing) Then resultWB.Close(False)
            If (wb IsNot Nothing) Then wb.Close(False)
        End Try
    End Sub

#Region "Managing of Optimization Results"

    Public Shared Sub Test_OptimizerResults_Optimization_ManageResults(ByVal p_TestHelper As ITestHelper)
        '----------------------------------------------------------------------------------------------
        'Abstract: 
        'TEST TYPE:
        'This is an automated test.
        '
        'MORE INFO:
        'This test verifies that original adjustable cell values were not changed during the
        'optimization process if the result at the end of optimization is restored
        '('BestSolution', 'LastBestSolution', 'SolverChooses' options are not chosen):
        ', XDK.OptWhichSolution.OriginalSolution 
        'If we select one of the following options:
        ', XDK.OptWhichSolution.BestSolution
        ', XDK.OptWhichSolution.LastBestSolution
        'this test verifies that these values were changed at the end of the optimization process.
        'BUSINESS PROCESS:
        'Each optimization engine has a search strategy het generates subsequent solutions during
        'the optimization process. Before starting the optimization process original adjustable
        'cell values are stored in a memory and at the end of the optimization depends on the UI
        'option which restores the selected model internal values.
        'User selected restoring the original solution ('OOriginalSolution' option):
        'This test verifies that no adjustable cell value is changed during the optimization
        'process doesn't give a new solution (better or worse depending on the problem)
        '--- ACTIONS ---
        '(1) Set up the "Simulated Annealing" engine as the active engine.
        '(2) Set trial count to 100 and stop optimization after 100 trials.
        '(3) After running the model and reaching the stop condition place original adjustable
        ' cell values back in the model and compare it to the original that were backed up before
        ' starting any optimization:
        ' a) 'BestSolution', 'LastBestSolution', 'SolverChooses'
        ' The best solution or the last best solution depends on the termination condition
        ' option and 'BestSolution', 'LastBestSolution' options only. In case of 'SolverChooses',
        ' its decision how to put things into the model after the optimization process brings
        ' a new solution back in the model (which is in general different from the original one):
        ' Or after running an optimization and reaching the stop condition place NEW adjustable
        ' cell values (obtained at the end of the optimization, which looks like the best ones,
        ' but in fact it depends on the "search strategy" used by the given engine) back in the
        ' model and compare it to the original adjustable cell values. It is important to compare
        ' new and original because of the fact that the best solution might be found earlier in
        ' the run prior to the termination of the optimization due to the set termination condition:
        ' b) 'OriginalSolution'
        ' ideally the best optimizer would return the set of input values that resulted in the best
        ' possible output value when called with this parameter; however, if the best solution was
        ' not known because no optimization had been done, it would evaluate the model internally
        ' without changing the model, and so return the set of input values before the optimization.
        '(4) It will verify that original and changed are different if cases:
        ' "Best Solution, Last Best Solution, Solver Chooses" were selected
        '----------------------------------------------------------------------------------------------

        Dim wb As Excel.Workbook = Nothing
        Dim ws As Excel.Worksheet = Nothing
        Dim adjustableCellsArray As Excel.Range = Nothing
        Dim resultWB As Excel.Workbook = Nothing
        Dim excelApp As Excel.Application = p_TestHelper.ExcelApplication
        Dim originalAdjustableCellsNames As Object() = Nothing
        Dim originalAdjustableCellValues As Double() = Nothing
        Try
            'Arrange:
            wb = p_TestHelper.OpenTestFile("Worker Scheduling.xlsx")
            ws = DT.XLUtil.XLWorkbook.Worksheet(wb, "Model")
            ' C8:J14 is 7 rows by 8 columns, 56 adjustable cells. The nested loops below cover
            ' that whole block.
            adjustableCellsArray = DT.XLUtil.XLRange.FromUSEnglishString("C8:J14", ws)
            With p_TestHelper.Assert
                Dim mwb As XDK.OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

                'STEP 1:
                'Backup original adjustable cell values using standard methods. In this case
                'the reason to use Excel approach is to avoid the use of the MES in the test:
                Dim originalAdjustableCellValuesArr(,) As Double = DT.XLUtil.XLRange.Get2DDoubleArray(adjustableCellsArray, False, True)

                'STEP 2:
                'Run some optimization:
                'set the simulated annealing optimizer as an active optimizer:
                mwb.OptimizationSettings.Engine.OptimizationEngine = XDK.OptEngine.SimulatedAnnealing
                'Set trial count to 100 and stop optimization after 100 trials:
                mwb.OptimizationSettings.Runtime.TrialCount = 100.0
                mwb.OptimizationSettings.Runtime.TrialCountStoppingCondition = True
                'Run the model.
                XDK.Evolver.Optimize(False)

                'STEP 3:
                'Verify : changed and original solutions are equal:
                Dim areEqual As Boolean = True
                Dim changedAdjustableCellValuesArr(,) As Double = DT.XLUtil.XLRange.Get2DDoubleArray(adjustableCellsArray, False, True)
                ' Get2DDoubleArray returns a zero-based array. UBound of dimension 1 is the last
                ' row and UBound of dimension 2 is the last column.
                For rowIndex As Integer = 0 To UBound(changedAdjustableCellValuesArr, 1)
                    For colIndex As Integer = 0 To UBound(changedAdjustableCellValuesArr, 2)
                        areEqual = areEqual And Equals(originalAdjustableCellValuesArr(rowIndex, colIndex), changedAdjustableCellValuesArr(rowIndex, colIndex))
                    Next
                Next
                p_TestHelper.Assert.EqualBooleans(True, areEqual, "Adjustable cells value is equal to Original values")

                'STEP 4:
                'Getting NEW adjustable cells values and comparing to the ORIGINAL - when the option
                'OriginalSolution is selected:
                mwb.Results.GetAdjustableCellValues(XDK.OptWhichSolution.OriginalSolution, originalAdjustableCellsNames, originalAdjustableCellValues)
                Dim isOriginalSolutionRestored As Boolean = True
                ' parameterIndex walks the cells row by row, with columns in the inner loop, so
                ' the flat array from GetAdjustableCellValues is expected in that order. In
                ' C8:J14, index 0 is C8, index 7 is J8 and index 8 is C9. The last index is 55,
                ' because 7 rows times 8 columns gives 56 cells.
                Dim parameterIndex As Integer = 0
                For rowIndex As Integer = 0 To UBound(changedAdjustableCellValuesArr, 1)
                    For colIndex As Integer = 0 To UBound(changedAdjustableCellValuesArr, 2)
                        isOriginalSolutionRestored = isOriginalSolutionRestored And
                            Equals(originalAdjustableCellValuesArr(rowIndex, colIndex), originalAdjustableCellValues(parameterIndex))
                        parameterIndex = parameterIndex + 1
                    Next
                Next
                p_TestHelper.Assert.EqualBooleans(True, isOriginalSolutionRestored, "All adjustable cells values obtained from GetAdjustableCellValues method are equal to Original values")

                'Obtaining and placing NEW adjustable cells values at the request of the user:
                'Select option to put best solution into model at end of optimization:
                mwb.Results.PutValuesIntoModelAfterOptimization(XDK.OptWhichSolution.BestSolution)
                ' Getting NEW adjustable cells values from the current model and compare to the best solutions 
                ' obtained from the EVOLV_Results data holder:
                mwb.Results.GetAdjustableCellValues(XDK.OptWhichSolution.BestSolution, originalAdjustableCellsNames, originalAdjustableCellValues)
                ' This is read after PutValuesIntoModelAfterOptimization, so it reflects what was
                ' put into the model, not what the run left there.
                Dim newAdjustableCellValuesArr(,) As Double = DT.XLUtil.XLRange.Get2DDoubleArray(adjustableCellsArray, False, True)

                Dim isNewSolutionTheBest As Boolean = True
                parameterIndex = 0
                ' The bounds come from changedAdjustableCellValuesArr. This works only because all
                ' three arrays are read from the same C8:J14 range and so share one shape.
                For rowIndex As Integer = 0 To UBound(changedAdjustableCellValuesArr, 1)
                    For colIndex As Integer = 0 To UBound(changedAdjustableCellValuesArr, 2)
                        isNewSolutionTheBest = isNewSolutionTheBest And
                            Equals(newAdjustableCellValuesArr(rowIndex, colIndex), originalAdjustableCellValues(parameterIndex))
                        parameterIndex = parameterIndex + 1
                    Next
                Next
                p_TestHelper.Assert.EqualBooleans(True, isNewSolutionTheBest, "All adjustable cells values obtained from GetAdjustableCellValues method is equal to Best values")
            End With
        Finally

            'STEP 5:
            'Close the result workbook that was created after the Width Workbook was opened:
            If (resultWB IsNot Nothing) Then resultWB.Close(False)
            If (wb IsNot Nothing) Then wb.Close(False)

        End Try
    End Sub

#End Region

#End Region

#Region "Solver Tests"

    Public Shared Sub Test_OptimizerResults_ConstraintSolver_Simple(ByVal p_TestHelper As ITestHelper)
        '------------------------------------------------------------------------------------
        'Test type: Silent Test.

        'Abstract:
        'This silent test demonstrates the importance of generating an initial population
        'of solution randomly allocated from the feasible region(s) of the solution space.
        'In most cases it is not a problem to find a reasonable random feasible solution.
        'However, in cases with narrow feasible region(s), e.g. if the feasible region has
        'the shape of an extended and tangled string, chances for initial population
        'members to reach feasible space dramatically decrease. In such cases, the optimization
        'speed can reduce dramatically. This is due to the fact that the Constraint Solver
        'is actually working within a feasible space while optimizer is exploring a full space
        'of solutions - including both feasible and infeasible regions. Of course, one of the
        'conditions to guarantee the optimality in a case of non-linear, e.g. Real Options problems,
        'is to explore the full space of solutions using a genetic algorithm. However, in cases
        'you know a priori that your problem is a conventional Euclidean optimization, the full
        'exploration of a space of solutions is not an issue any more. It means that you can tell
        'the genetic algorithm to initially populate from the feasible space and keep exploring
        'solutions only within the feasible space ("closed GA" by your or intelligent "open GA").
        '------------------------------------------------------------------------------------

        Dim wb As Excel.Workbook = Nothing
        Dim adjustableCellsArray As Excel.Range = Nothing

        Try
            'Arrange:
            wb = p_TestHelper.OpenTestFile("OptModelConstraintSolver.xlsx")
            Dim modelWS As Excel.Worksheet = DT.XLUtil.XLWorkbook.Worksheet(wb, "Sheet1")
            adjustableCellsArray = DT.XLUtil.XLRange.Cell(modelWS, 2, 1)
            ' This is a 3-by-1 block. The checks below read it at rows 1 to 3 of column 1.
            adjustableCellsArray = DT.XLUtil.XLRange.Resize(adjustableCellsArray, 3, 1)

            With p_TestHelper.Assert
                Dim mwb As XDK.OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)
                'setting the RandomNumberSeed property without turning off RandomNumberSeedIsAuto property
                'will result in inability to setting the number:
                mwb.OptimizationSettings.Engine.RandomNumberSeedIsAuto = False
                'To verify that the solver is always getting the same solution used the same user seed:
                mwb.OptimizationSettings.Engine.RandomNumberSeed = 440779263
                'set the trial count to 150 and stop optimization after 150 trials:
                mwb.OptimizationSettings.Runtime.TrialCount = 150.0
                mwb.OptimizationSettings.Runtime.TrialCountStoppingCondition = True

                'Act:
                'Suppress updating of the progress window
                XDK.Evolver.SuppressProgressWindowDuringAutomatedOptimizations = True
                XDK.Evolver.SolveConstraints(False,,,,, XDK.OptWhichSolution.BestSolution)
                XDK.Evolver.SuppressProgressWindowDuringAutomatedOptimizations = False

                'CASE 1:
                'Case of CONSTRAINT SOLVER:
                'Sign in to your MES account:
                'to use the EVOLVER automation, you must open the EULA dialog, that launches
                'the MES application, in a non-automation mode at least once - after a system reboot.
                'At this time, MES is not yet started and the user is not logged in prior it. After
                'passing the Sign-in MES sreen MES starts and the EVOLVER automation can be used.

                'Verify optimization results:
                .IsTrue(DT.Core.DoubleUtil.EquivalentDoubles(DT.XLUtil.XLRange.CellToDouble(DT.XLUtil.XLRange.Cell(adjustableCellsArray, 1, 1), System.Double.NaN), 10.503360432, 0.05), "Test if best adjustable cell value matches with 10.503360432.")
                .IsTrue(DT.Core.DoubleUtil.EquivalentDoubles(DT.XLUtil.XLRange.CellToDouble(DT.XLUtil.XLRange.Cell(adjustableCellsArray, 2, 1), System.Double.NaN), 0.0, 0.05), "Test if best adjustable cell value matches with 0.")
                .IsTrue(DT.Core.DoubleUtil.EquivalentDoubles(DT.XLUtil.XLRange.CellToDouble(DT.XLUtil.XLRange.Cell(adjustableCellsArray, 3, 1), System.Double.NaN), 0.0, 0.05), "Test if best adjustable cell value matches with 0.")

            End With
        Finally
            'Close the result workbook that was created after the Width Workbook was opened:
            If (wb IsNot Nothing) Then wb.Close(False)
        End Try
    End Sub

#End Region

#Region "ResetWorkbook Test"

    Public Shared Sub Test_OptimizerResults_ResetWorkbook(ByVal p_TestHelper As ITestHelper)
        '----------------------------------------------------------------------------------------------
        'Abstract: 
        'This test uses the .ResetWorkbook workbook find if the model has been restored to the original values.

        '--- ACTIONS ---
        '(1) Set up the "Simulated Annealing" engine as the active engine.
        '(2) Set trial count to 100 and stop optimization after 100 trials.
        '(3) After running the model and reaching the stop condition place original adjustable
        ' cell values back in the model and compare it to the original that were backed up before
        ' starting any optimization:
        '----------------------------------------------------------------------------------------------

        Dim wb As Excel.Workbook = Nothing
        Dim adjustableCell As Excel.Range = Nothing
        Dim excelApp As Excel.Application = p_TestHelper.ExcelApplication

        Try
            'Arrange:
            wb = p_TestHelper.OpenTestFile("99 Budget Allocation.xlsX")
            Dim modelWS As Excel.Worksheet = DT.XLUtil.XLWorkbook.Worksheet(wb, "Model")
            ' This is the single cell at row 1, column 2 of the Model sheet. Its value before the
            ' run is the only one that is checked.
            adjustableCell = DT.XLUtil.XLRange.Cell(modelWS, 1, 2)
            With p_TestHelper.Assert
                Dim mwb As XDK.OptModelWorkbook = XDK.Evolver.ModelWorkbook(wb)

                'STEP 1:
                'Save the original value.
                Dim originalDouble As Double = CDbl(adjustableCell.Value2)

                'STEP 2:
                'Run some optimization:
                'set the simulated annealing optimizer as an active optimizer:
                mwb.OptimizationSettings.Engine.OptimizationEngine = XDK.OptEngine.SimulatedAnnealing
                'Set trial count to 100 and stop optimization after 100 trials:
                mwb.OptimizationSettings.Runtime.TrialCount = 100.0
                mwb.OptimizationSettings.Runtime.TrialCountStoppingCondition = True
                'Run the model.
                XDK.Evolver.Optimize(False,,,,, XDK.OptWhichSolution.BestSolution)

                'STEP 3:
                'Use the ResetWorkbook method to set the values back.
                XDK.Evolver.ResetWorkbook()

                ' Zero tolerance means ResetWorkbook must restore the exact stored Double, not a
                ' rounded one.
                .EqualDoubles(originalDouble, CDbl(adjustableCell.Value2), $"Adjustable value is equal to Original value {originalDouble}", 0.0)
            End With
        Finally

            'STEP 5:
            'Close the result workbook that was created after the Width Workbook was opened:
            If (wb IsNot Nothing) Then wb.Close(False)

        End Try
    End Sub

#End Region

End Class
