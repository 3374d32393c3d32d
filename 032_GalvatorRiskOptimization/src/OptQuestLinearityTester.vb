' Decides which atomic constraints, and in Efficient Frontier runs the constrained item, can be
' treated as linear functions of the budget adjustable cells, by writing test values into those
' cells, recalculating Excel and reading the resulting values from the hidden sheet.
' TestAtomicConstraintsForLinearity first puts every budget cell at its effective lower limit to
' get baseline values. It then raises one cell at a time to its upper limit to derive a
' coefficient per cell, and derives intercepts from the baseline. The fitted functions are then
' checked against deterministic and seeded-random points, while rounding-error data is collected,
' and the saved adjustable cell values are finally written back. Every helper works on the shared
' OptRunInfo, and each write must be followed by Calculate before the hidden sheet is read, or
' stale values would be judged.
Imports Galvator.DT.Core
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil

''' <summary>
''' Holds no state of its own beyond the context; all flags, coefficients and collected values live
''' on the constraint functions reached through m_Context.OptRunInfo.
''' </summary>
Public Class OptQuestLinearityTester
    Private m_Context As RiskContext

    Public Sub New(p_Context as RiskContext)
        m_Context = p_Context
    End Sub

    Public Sub TestAtomicConstraintsForLinearity()
        ' Snapshot of every gene, not only the budget cells, so FinishUp can put the workbook back
        ' exactly as it was found whichever way the method exits.
        Dim l_SaveInputRangeAdjustableCellValues(m_Context.OptRunInfo.NumGenes - 1) As Double

        Dim l_GeneIndex As Integer
        Dim l_Iteration As Integer
        Dim l_Index As Integer
        Dim l_TempCellsConstraintColumnA As OptimizerOQConstraintTempColumn
        Dim l_ModifiedInputRangeAdjustableCellValues() As Double
        dim l_TestValuesForCell0 as double = nothing
        Dim l_TestValuesForCellOrFormula As Double()= Nothing
        Dim l_WholeStartTickCount As Integer
        Dim l_WholeStopTickCount As Integer
        Dim l_NumPointsToTestFirstStage As Integer
        Dim l_NumPointsToTestSecondStage As Integer
        Try
            Dim l_Msg As String
            l_Msg = m_Context.ResourceString(LocalizedStringCategory.eCore_User, "RiskOptimizer_S5000_StatusBarMessage_PreparingConstraints", Nothing, Nothing, Nothing, Nothing)
            XLApplication.SetStatusBar(m_Context.ExcelApplication, l_Msg)
            ' When macros other than the finish macro exist, constraint values are read from the
            ' initial-requirement temp column; otherwise from the final one. The same column is
            ' used for every read in this run.
            l_TempCellsConstraintColumnA = CType(IIf(CType(m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro.ThereAreMacrosNotCountingFinishMacro(m_Context), Boolean),
                    OptimizerOQConstraintTempColumn.RequirementValueInitial, OptimizerOQConstraintTempColumn.RequirementValueFinal), OptimizerOQConstraintTempColumn)
            ' Must run before any write below, since every later write overwrites these cells.
            m_Context.OptRunInfo.AdjustableCellWriterReader.ReadDoubleArray(l_SaveInputRangeAdjustableCellValues)
            ' With no budget cells there is nothing to vary; the throw lands in the Catch below,
            ' which marks all atomic constraints non-linear and then restores cells.
            If m_Context.OptRunInfo.OQRecipeBudgetCellCount = 0 Then
                Throw New PalException("TestAtomicConstraintsForLinearity: m_Context.OptRunInfo.OQRecipeBudgetCellCount = 0")
            End If
            'Concern: a non-independent variable cell might be related to a non-adjustable cell J on the sheet.
            'If a macro changes J, we would potentially want to run all macros again.  So this is problematic
            'only in terms of run time, not correctness.

            l_ModifiedInputRangeAdjustableCellValues = CType(l_SaveInputRangeAdjustableCellValues.Clone(), Double())
            ' OQRecipeBudgetAdjustableCellIndices maps budget position g to its gene index, so
            ' only budget cells move; non-budget genes keep their saved values for the whole test.
            For l_GeneIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                l_ModifiedInputRangeAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(l_GeneIndex)) = m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(l_GeneIndex)
            Next l_GeneIndex

            ' Baseline point: every budget cell at its lower limit. The coefficients and
            ' intercepts below are all measured relative to this point.
            m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(l_ModifiedInputRangeAdjustableCellValues)

            'reads from hidden sheet the constraint value formulas into temp columns; also gets cell values for the 
            'hidden sheet linking formulas computed straight from adjustable cell values (if the adjustable cell
            'is not linked to other variable cells or intermediate formulas)
            m_Context.ExcelApplication.Calculate()

            ' Fills l_TestValuesForCellOrFormula with one value per atomic constraint, in the same
            ' order as AtomicConstraintObjects; index l_Index is used as that shared key
            ' throughout.
            OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, l_TempCellsConstraintColumnA, l_TestValuesForCellOrFormula)
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                ' Non-numeric cell contents become NaN, which the error check below can then act
                ' on.
                l_TestValuesForCell0 = XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, Double.NaN)

            End If

            ' An error value at the baseline point marks that constraint non-linear, so it is
            ' skipped by every later coefficient, intercept and test step.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                For l_Index = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                    m_Context.OptRunInfo.AtomicConstraintObjects(l_Index).TheFunction.OQ_SetToNonlinearIfErrorValue(l_TestValuesForCellOrFormula(l_Index))
                Next
            End If

            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_SetToNonlinearIfErrorValue(l_TestValuesForCell0)
            End If
            ' IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear returns True outside EF
            ' runs, so there this jump needs only zero potential linear atomic constraints; in EF
            ' runs the constrained item must also have been ruled out.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 AndAlso IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() Then
                GoTo FinishUp
            End If

            Dim l_TestValuesForCellOrFormula_Max() As Double = Nothing
            ' One-at-a-time probe. With lower limits (2, 0) and upper limits (10, 5), the points
            ' tried are (10, 0) and then (2, 5), each compared with the baseline (2, 0).
            For l_GeneIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                l_ModifiedInputRangeAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(l_GeneIndex)) = m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(l_GeneIndex)
                'May add ability to monitor warning messages as constraints are processed
                'Has to be done here since otherwise the first calculation can wipe out errors which occurred the first time
                m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(l_ModifiedInputRangeAdjustableCellValues)
                m_Context.ExcelApplication.Calculate()
                ' Keeps the status bar message visible during the long sequence of recalculations.
                XL2013MakeSureStatusBarDisplaysMessage()
                ' Values at the point where only cell g is at its upper limit.
                OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, l_TempCellsConstraintColumnA, l_TestValuesForCellOrFormula_Max)
                If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                    If m_Context.DebugLog.Enabled Then
                        m_Context.DebugLog.WriteText("TestAtomicConstraintsForLinearity, start calculating constraint coefficients", False)
                    End If
                    For l_Index = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                        ' An error at the upper point also rules the constraint out, even if the
                        ' baseline value was fine.
                        m_Context.OptRunInfo.AtomicConstraintObjects(l_Index).TheFunction.OQ_SetToNonlinearIfErrorValue(l_TestValuesForCellOrFormula_Max(l_Index))
                        ' Each remaining constraint gets coefficient g from the two measured
                        ' values and the two limits of cell g, the inputs that relate the change
                        ' in its value to the change in that one cell.
                        If Not m_Context.OptRunInfo.AtomicConstraintObjects(l_Index).TheFunction.OQ_DecidedToNotTreatAsLinear Then
                            m_Context.OptRunInfo.AtomicConstraintObjects(l_Index).TheFunction.OQ_CalculateAndSetLinearCoefficient(l_GeneIndex, l_TestValuesForCellOrFormula_Max(l_Index),
                                l_TestValuesForCellOrFormula(l_Index), m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(l_GeneIndex),
                                m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(l_GeneIndex))
                        End If
                    Next
                End If

                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    ' Same treatment for the EF constrained item, compared against its own
                    ' baseline in l_TestValuesForCell0.
                    m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_SetToNonlinearIfErrorValue(
                        XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, Double.NaN))
                    'Overall, goal is to get linear function close to the correct value at the bounds, for every possible adjustable cell value combination
                    If Not m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear Then
                        If m_Context.DebugLog.Enabled Then
                            m_Context.DebugLog.WriteText("TestAtomicConstraintsForLinearity, about to calculate linear coefficient for EF constraint for index " & l_GeneIndex, False)
                        End If
                        m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_CalculateAndSetLinearCoefficient(
                            l_GeneIndex, XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, Double.NaN), l_TestValuesForCell0,
                            m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(l_GeneIndex),
                            m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(l_GeneIndex))
                    End If
                End If

                ''Writes to the cell that was just incremented the lower boundary value, so that the next iteration always has all adjustable cell values set at the lower bound.
                ''This means that when coefficients are being calculated, no calculations are being done with multiple cell values changed at once.
                l_ModifiedInputRangeAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(l_GeneIndex)) =
                        m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(l_GeneIndex)
            Next l_GeneIndex

            ' Checked again, because the upper-limit probes may have ruled out further
            ' constraints.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 AndAlso IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() Then
                GoTo FinishUp
            End If

            ' All-zero coefficients mean no single-cell move changed the value, so the fitted
            ' function would be constant; such constraints are flagged non-linear.
            For l_Index = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                With m_Context.OptRunInfo.AtomicConstraintObjects(l_Index).TheFunction
                    If (Not .OQ_DecidedToNotTreatAsLinear) AndAlso .OQ_AllCoefficientsEqualZero() Then
                        .OQ_DecidedToNotTreatAsLinear = True
                    End If
                End With
            Next

            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                With m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction
                    If (Not .OQ_DecidedToNotTreatAsLinear) AndAlso .OQ_AllCoefficientsEqualZero() Then
                        .OQ_DecidedToNotTreatAsLinear = True
                    End If
                End With
            End If

            ' The zero-coefficient rule above can be the step that eliminates the last candidates,
            ' hence a third check.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 AndAlso IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() Then
                GoTo FinishUp
            End If

            'Later could try optimizing intercept computations, e.g. by not computing intercepts if a constraint is found immediately not to be linear.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                ' The loop above reset each cell after probing it, so
                ' l_ModifiedInputRangeAdjustableCellValues again holds the baseline point; passing
                ' it with the baseline values lets each intercept match the baseline evaluation.
                For l_Index = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                    If Not m_Context.OptRunInfo.AtomicConstraintObjects(l_Index).TheFunction.OQ_DecidedToNotTreatAsLinear Then
                        m_Context.OptRunInfo.AtomicConstraintObjects(l_Index).TheFunction.OQ_CalculateAndSetIntercept(l_ModifiedInputRangeAdjustableCellValues, l_TestValuesForCellOrFormula(l_Index))
                    End If
                Next
            End If

            ' The EF item gets an intercept only if it survived the error and zero-coefficient
            ' checks.
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier AndAlso
                    (Not m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear) Then
                m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_CalculateAndSetIntercept(l_ModifiedInputRangeAdjustableCellValues, l_TestValuesForCell0)
            End If

            ' Even if we found errors in the first test, let's collect values to compute rounding error.
            CollectFunctionValuesForRoundingErrorEstimate(l_TempCellsConstraintColumnA)
            'We should test at a wide variety of points, to see when/whether the constraint function values correspond
            'to a linear function.
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("OptQuest linearity testing for cell values, TESTING STAGE 1", False)
            End If
            ' Stage 1 sets every budget cell to the same fraction l_Iteration/10 of its range,
            ' that is 0.1, 0.2 … 1.0; the last point puts all cells at their upper limits at once,
            ' something the one-at-a-time probe never tried.
            l_NumPointsToTestFirstStage = 10
            ' Timing stage 1 decides whether the more expensive random stage is run.
            l_WholeStartTickCount = Environment.TickCount
            'Will always test points with all fractions for "independent-variable cells" equal.  Plus, tests points with one
            'independent cell having max fraction and others min, etc.
            For l_Iteration = 1 To l_NumPointsToTestFirstStage
                For l_GeneIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                    l_ModifiedInputRangeAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(l_GeneIndex)) =
                        GetValidVariableValueBasedOnFraction(m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(l_GeneIndex),
                            m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(l_GeneIndex), m_Context.OptRunInfo.OQRecipeBudgetIsInteger(l_GeneIndex),
                            m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(l_GeneIndex), l_Iteration / l_NumPointsToTestFirstStage)
                Next
                ' Each call writes the point, recalculates, and has every still-linear candidate
                ' checked against its fitted function, which can remove candidates.
                TestForLinearityWithGivenAdjustableCellValues(l_TempCellsConstraintColumnA, l_ModifiedInputRangeAdjustableCellValues)
                ' Stops as soon as there is nothing left to test, skipping the rest of both
                ' stages.
                If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 AndAlso IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() Then
                    If m_Context.DebugLog.Enabled Then
                        m_Context.DebugLog.WriteText("Aborting testing, since no more potential linear constraints are left and Efficient Frontier constraint (if applicable) not treated as linear.", False)
                    End If
                    GoTo FinishUp
                End If
            Next l_Iteration
            l_WholeStopTickCount = Environment.TickCount
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("TestAtomicConstraintsForLinearity, first testing stage took: " & Format(l_WholeStopTickCount - l_WholeStartTickCount, "0") & " ms", False)
            End If
            ' If 10 recalculations took at most 10000 ms, 100 random points are affordable;
            ' otherwise stage 2 is skipped entirely.
            If l_WholeStopTickCount - l_WholeStartTickCount <= 10000 Then
                'ok, things are going reasonably quickly
                l_NumPointsToTestSecondStage = 100
            Else
                l_NumPointsToTestSecondStage = 0
            End If
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("OptQuest linearity testing for cell values, TESTING STAGE 2, l_NumAdditionalPointsToTest: " & l_NumPointsToTestSecondStage, False)
            End If
            If l_NumPointsToTestSecondStage > 0 Then
                l_WholeStartTickCount = Environment.TickCount
                ' Rnd(-1) followed by Randomize(1.0) reseeds VB's generator to a fixed sequence,
                ' so stage 2 tests the same pseudo-random points on every run. The collection
                ' routine uses the same seeding and the same number of draws per point, so both
                ' routines visit identical points.
                Rnd(-1)
                Randomize(1.0#)
                For l_Iteration = 1 To l_NumPointsToTestSecondStage
                    For l_GeneIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                        ' Rnd returns values in [0, 1), so a random fraction can give a cell's
                        ' lower limit but never exactly its upper limit.
                        l_ModifiedInputRangeAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(l_GeneIndex)) =
                            GetValidVariableValueBasedOnFraction(m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(l_GeneIndex),
                                m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(l_GeneIndex), m_Context.OptRunInfo.OQRecipeBudgetIsInteger(l_GeneIndex),
                                m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(l_GeneIndex), Rnd())
                    Next
                    TestForLinearityWithGivenAdjustableCellValues(l_TempCellsConstraintColumnA, l_ModifiedInputRangeAdjustableCellValues)
                    ' Refreshing every tenth point rather than every point limits the overhead.
                    If l_Iteration Mod 10 = 0 Then
                        XL2013MakeSureStatusBarDisplaysMessage()
                    End If
                    If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 AndAlso IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() Then
                        If m_Context.DebugLog.Enabled Then
                            m_Context.DebugLog.WriteText("Aborting testing, since no more potential linear constraints are left, and EF constraint (if applicable) also no longer look linear.", False)
                        End If
                        GoTo FinishUp
                    End If
                Next l_Iteration
                l_WholeStopTickCount = Environment.TickCount
                If m_Context.DebugLog.Enabled Then
                    m_Context.DebugLog.WriteText("TestAtomicConstraintsForLinearity, second testing stage took: " & Format(l_WholeStopTickCount - l_WholeStartTickCount, "0") & " ms", False)
                End If
            End If
            ' Constraints that are still linear candidates get their requirement limits loosened
            ' by each constraint object.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                ' Even if several "error" signals were given, we should not give up entirely on linear constraints.  Instead,
                ' we can try to fix OQThinksLinear values.  A common case in which this is the best choice, is if the
                ' GalvatorVoseErrorFunction.
                LoosenRequirementLimitsAroundLinearConstraints()
            End If
            ' Logging of the fitted functions is done only when the debug log is on, and after all
            ' tests, so it shows the final state.
            If m_Context.DebugLog.Enabled Then
                AtomicConstraintsLogLinearFunction()
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_LogLinearFunction()
                End If
            End If

        Catch ex As Exception
            'Log this message, but not otherwise display it?
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("TestAtomicConstraintsForLinearity, Error: " & ex.Message, False)
            End If
            ' Any failure falls back to treating every atomic constraint as non-linear; the EF
            ' constrained item keeps whatever flag it had.
            DecideToNotTreatAnyConstraintsAsLinear()
        End Try

' Reached by the normal end, by every early GoTo and after the Catch; the restore below must run
' on all of these paths.
FinishUp:

        Try
            ' Reseeds from the system timer, so later Rnd users in the process do not keep getting
            ' the fixed test sequence.
            Rnd(-1)
            Randomize()
            ' Failures here are swallowed, so a restore error never escapes to the caller.
            XLApplication.ClearStatusBar(m_Context.ExcelApplication)
            If Not (l_SaveInputRangeAdjustableCellValues Is Nothing) Then
                ' Writes back the full snapshot taken before the first test write, undoing every
                ' probe.
                m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(l_SaveInputRangeAdjustableCellValues)
            End If
        Catch ex As Exception
            ' Just return to the initial state if this fails.
        End Try
    End Sub


    ''' <summary>
    ''' Outside EF runs there is no constrained item to wait for, so True lets callers' early-exit
    ''' tests depend on the atomic constraints alone.
    ''' </summary>
    Private Function IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() As Boolean
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            Return m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Flags only the atomic constraints; the EF constrained item is not touched.
    ''' </summary>
    Private Sub DecideToNotTreatAnyConstraintsAsLinear()
        Dim l_Index As Integer

        For l_Index = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            m_Context.OptRunInfo.AtomicConstraintObjects(l_Index).TheFunction.OQ_DecidedToNotTreatAsLinear = True
        Next l_Index
    End Sub

    Private Sub AtomicConstraintsLogLinearFunction()
        Dim l_Index As Integer

        For l_Index = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            m_Context.OptRunInfo.AtomicConstraintObjects(l_Index).TheFunction.OQ_LogLinearFunction()
        Next l_Index
    End Sub
    ''' <summary>
    ''' Called on the constraint objects themselves, not on TheFunction, and for every constraint
    ''' regardless of its linear flag; any filtering is left to the object.
    ''' </summary>
    Private Sub LoosenRequirementLimitsAroundLinearConstraints()
        Dim l_Index As Integer

        For l_Index = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            m_Context.OptRunInfo.AtomicConstraintObjects(l_Index).OQ_LoosenRequirementLimitsAroundLinearConstraints()
        Next l_Index
    End Sub

    ''' <summary>
    ''' Shared step of both testing stages. The array is only read here, so callers keep ownership
    ''' of the point they built.
    ''' </summary>
    Private Sub TestForLinearityWithGivenAdjustableCellValues(
                p_ConstraintTempColumn As OptimizerOQConstraintTempColumn, ByRef p_TestAdjustableCellValues() As Double)
        Dim l_TestValuesForCellOrFormula() As Double = Nothing

        ' Write then Calculate, in that order, or the hidden sheet would still show the previous
        ' point.
        m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(p_TestAdjustableCellValues)

        m_Context.ExcelApplication.Calculate()

        ' The hidden-sheet read is skipped when no atomic candidates remain, saving work in EF
        ' runs where only the constrained item is still being tested.
        If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
            OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, p_ConstraintTempColumn, l_TestValuesForCellOrFormula)
            ' The point and the freshly read values are passed together, so each candidate is
            ' judged against its fitted function at the very inputs that produced its value.
            OptQuestUtils.TestIfRequirementValuesCorrespondToLinearFunctions(m_Context, p_TestAdjustableCellValues, l_TestValuesForCellOrFormula, False, Nothing)
        End If
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            If Not (m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear) Then
                ' The EF item is tested only while it is still a linear candidate.
                m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_TestIfCellValueCorrespondsToLinearFunction(
                    p_TestAdjustableCellValues,
                    XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, Double.NaN), False, Nothing)
            End If
        End If
    End Sub

    'Requires that the linearity testing has been done (which places functions into Stage-1 initial coefficient mode).  This is only called if we have
    ' at least one constraint.
    'It collects data points for every constraint function, from which the median and rounding error can be computed.
    Private Sub CollectFunctionValuesForRoundingErrorEstimate(p_ConstraintTempColumn As OptimizerOQConstraintTempColumn)
        Dim l_TestValuesForCellOrFormula() As Double = Nothing
        Dim l_GeneIndex As Integer
        Try
            Dim l_Iteration As Integer
            Dim l_WholeStartTickCount As Integer
            Dim l_WholeStopTickCount As Integer
            Dim l_NumPointsToTestFirstStage As Integer
            ' Local point array, separate from the caller's, so the caller's baseline point is
            ' left untouched.
            Dim l_ModifiedInputRangeAdjustableCellValues(m_Context.OptRunInfo.NumGenes - 1) As Double
            ' Starts from whatever the workbook currently holds; every budget gene is overwritten
            ' below, so this only fixes the non-budget genes.
            m_Context.OptRunInfo.AdjustableCellWriterReader.ReadDoubleArray(l_ModifiedInputRangeAdjustableCellValues)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("COLLECTION STAGE 1", False)
            ' Same ten equal-fraction points as testing stage 1, here used only to gather values,
            ' not to test them.
            l_NumPointsToTestFirstStage = 10
            l_WholeStartTickCount = Environment.TickCount
            'Tests points with all fractions for "independent-variable cells" equal.  Plus, tests points with one
            'independent cell having max fraction and others min, etc.
            For l_Iteration = 1 To l_NumPointsToTestFirstStage
                For l_GeneIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                    l_ModifiedInputRangeAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(l_GeneIndex)) =
                        GetValidVariableValueBasedOnFraction(m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(l_GeneIndex),
                            m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(l_GeneIndex), m_Context.OptRunInfo.OQRecipeBudgetIsInteger(l_GeneIndex),
                            m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(l_GeneIndex), l_Iteration / l_NumPointsToTestFirstStage)
                Next
                m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(l_ModifiedInputRangeAdjustableCellValues)
                m_Context.ExcelApplication.Calculate()
                If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                    OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, p_ConstraintTempColumn, l_TestValuesForCellOrFormula)
                    ' Every atomic constraint gets a value stored; CalculateRoundingErrorEstimates
                    ' later uses only the ones still treated as linear.
                    StoreRequirementValuesForRoundingErrorEstimate(l_TestValuesForCellOrFormula)
                End If
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    If Not (m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear) Then
                        m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_StoreFunctionValueForRoundingErrorEstimate(
                            XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, Double.NaN))
                    End If
                End If
            Next
            l_WholeStopTickCount = Environment.TickCount
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("CollectFunctionValuesForRoundingErrorEstimate, first collection stage took: " & Format(l_WholeStopTickCount - l_WholeStartTickCount, "0") & " ms", False)
            End If
            Dim l_NumAdditionalPointsToTest As Integer
            ' Same 10000 ms budget as the testing routine: a slow workbook gets only the 10
            ' deterministic points.
            If l_WholeStopTickCount - l_WholeStartTickCount <= 10000 Then
                'ok, things are going reasonably quickly
                l_NumAdditionalPointsToTest = 100
            Else
                l_NumAdditionalPointsToTest = 0
            End If
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("OptQuest COLLECTION STAGE 2, l_NumAdditionalPointsToTest: " & l_NumAdditionalPointsToTest, False)
            End If
            If l_NumAdditionalPointsToTest > 0 Then
                ' Same fixed seeding as testing stage 2, so the 100 random points here are the
                ' ones tested there later.
                Rnd(-1)
                Randomize(1.0#)
                For l_Iteration = 1 To l_NumAdditionalPointsToTest
                    For l_GeneIndex = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                        l_ModifiedInputRangeAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(l_GeneIndex)) =
                            GetValidVariableValueBasedOnFraction(m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(l_GeneIndex),
                                m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(l_GeneIndex), m_Context.OptRunInfo.OQRecipeBudgetIsInteger(l_GeneIndex),
                                m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(l_GeneIndex), Rnd())
                    Next
                    m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(l_ModifiedInputRangeAdjustableCellValues)
                    m_Context.ExcelApplication.Calculate()
                    ' Status bar refresh every tenth point during the long recalculation loop.
                    If l_Iteration Mod 10 = 0 Then
                        XL2013MakeSureStatusBarDisplaysMessage()
                    End If
                    If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                        OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, p_ConstraintTempColumn, l_TestValuesForCellOrFormula)
                        StoreRequirementValuesForRoundingErrorEstimate(l_TestValuesForCellOrFormula)
                    End If
                    If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                        If Not (m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear) Then
                            m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_StoreFunctionValueForRoundingErrorEstimate(
                                XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, Double.NaN))
                        End If
                    End If
                Next
                l_WholeStopTickCount = Environment.TickCount
            End If
            ' l_WholeStartTickCount is not reset before stage 2, so the time logged below spans
            ' both collection stages.
            l_WholeStopTickCount = Environment.TickCount
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("CollectFunctionValuesForRoundingErrorEstimate, second collection stage took: " & Format(l_WholeStopTickCount - l_WholeStartTickCount, "0") & " ms", False)
            End If
            ' Medians and rounding errors are computed only once all points are gathered, since
            ' each needs the whole collection.
            CalculateRoundingErrorEstimates()
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("CollectFunctionValuesForRoundingErrorEstimate, CalculateRoundingErrorEstimates returned.", False)
            End If
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_CalculateMedianAndRoundingErrorEstimateFromCollectionOfValues()
            End If
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("CollectFunctionValuesForRoundingErrorEstimate, before Catch line.", False)
            End If
        Catch ex As Exception
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("CollectFunctionValuesForRoundingErrorEstimate, ex.Message: " & ex.Message, False)
            End If
        Finally
            ' Reseeds from the timer on every exit path, even after an exception.
            Rnd(-1)
            Randomize()
        End Try
    End Sub

    ''' <summary>
    ''' Constraints already ruled out are skipped, so their collected values go unused.
    ''' </summary>
    Private Sub CalculateRoundingErrorEstimates()
        Dim l_AtomicConstraint As OptAtomicConstraint
        Dim l_Index As Integer

        For l_Index = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            l_AtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(l_Index)
            If Not (l_AtomicConstraint.TheFunction.OQ_DecidedToNotTreatAsLinear) Then
                l_AtomicConstraint.TheFunction.OQ_CalculateMedianAndRoundingErrorEstimateFromCollectionOfValues()
            End If
            l_AtomicConstraint = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Assigning the status bar its own current text sends it to Excel again so the message stays
    ''' shown; any error from the assignment is ignored and testing continues.
    ''' </summary>
    Private Sub XL2013MakeSureStatusBarDisplaysMessage()
        Try
            m_Context.ExcelApplication.StatusBar = m_Context.ExcelApplication.StatusBar
        Catch ex As Exception
            ' Just keep going.
        End Try
    End Sub

    ''' <summary>
    ''' p_RequirementValues is indexed in the same order as AtomicConstraintObjects and must hold at
    ''' least Count entries, or the loop throws.
    ''' </summary>
    Private Sub StoreRequirementValuesForRoundingErrorEstimate(p_RequirementValues() As Double)
        Dim l_Index As Integer

        For l_Index = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            m_Context.OptRunInfo.AtomicConstraintObjects(l_Index).TheFunction.OQ_StoreFunctionValueForRoundingErrorEstimate(p_RequirementValues(l_Index))
        Next
    End Sub

    ''' <summary>
    ''' Maps a fraction in [0, 1] to a permitted value of one budget cell. Fractions 0 and 1 return
    ''' the bounds unrounded. Otherwise, for min 2, max 10, fraction 0.35: 2 + 0.35 × 8 = 4.8, an
    ''' integer cell gives Int(4.8) = 4, and a discrete cell is snapped using p_Min as the origin of
    ''' the step grid.
    ''' </summary>
    Private Function GetValidVariableValueBasedOnFraction(p_Min As Double, p_Max As Double, p_IsIntegerVariable As Boolean, p_DiscreteStepSize As Double, p_Fraction As Double) As Double
        If p_Fraction = 0.0# Then
            GetValidVariableValueBasedOnFraction = p_Min
        ElseIf p_Fraction = 1.0# Then
            GetValidVariableValueBasedOnFraction = p_Max
        Else
            GetValidVariableValueBasedOnFraction = p_Min + p_Fraction * (p_Max - p_Min)
            If p_IsIntegerVariable Then
                ' Int rounds toward negative infinity, so -1.7 becomes -2, not -1; the clamp below
                ' pulls any result that falls under p_Min back up.
                GetValidVariableValueBasedOnFraction = Int(GetValidVariableValueBasedOnFraction)
            ElseIf p_DiscreteStepSize > 0.0# Then
                GetValidVariableValueBasedOnFraction = OptUtilsGeneral.DiscreteVariable_GetBiggestPermittedValueInRange(p_Min, GetValidVariableValueBasedOnFraction, p_DiscreteStepSize)
            End If
        End If
        ' Final clamp into [p_Min, p_Max]. For an integer cell with min 2.5, max 10 and fraction
        ' 0.01, 2.575 floors to 2 and is raised back to 2.5.
        If GetValidVariableValueBasedOnFraction < p_Min Then GetValidVariableValueBasedOnFraction = p_Min
        If GetValidVariableValueBasedOnFraction > p_Max Then GetValidVariableValueBasedOnFraction = p_Max
    End Function

End Class
