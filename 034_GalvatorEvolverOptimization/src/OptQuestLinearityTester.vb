Option Explicit On
Option Strict On
Option Compare Binary
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main
Imports com.opttek.optquest
Imports System.Runtime.InteropServices
''' <summary>
''' The tester runs against the live workbook: it writes adjustable cells, recalculates and reads
''' constraint, goal and Efficient Frontier values through m_Context.
''' </summary>
Public Class OptQuestLinearityTester

    Private m_Context As EvolverContext
    Public Sub New(ByVal p_Context As EvolverContext)
        m_Context = p_Context
    End Sub

    ''' <summary>
    ''' Every exit path, whether early GoTo, normal end or handled error, reaches EXIT_ROUTINE,
    ''' which clears the status bar and writes l_OldAdjustableCellValues back to the cells. On
    ''' error, all atomic constraints and the objective are marked nonlinear, while the Efficient
    ''' Frontier item is left as it was.
    ''' </summary>
    Public Sub TestAtomicConstraintsAndObjectiveFunctionForLinearity()
        'Perform linearity testing:
        '1) Perform initial evaluations to see if the functions seem linear or maybe have small nonlinearities that arise from rounding errors:
        '   a) Set all adjustable cells to their lower limit values.
        '   b) Set one adjustable cell at a time to its upper limit values and calculate and store linear coefficients for each function in the optimization.
        '   c) Determine Intercept for each linear function of the optimization.
        '2) If any functions look linear at this point, perform additional testing at more points, first at evenly spaced fractions of the ranges and then at random values.
        Dim l_NumAdditionalPointsToTest As Integer
        Dim l_TickCountStart As Integer
        Dim l_TickCountEnd As Integer
        Dim i As Integer
        Dim j As Integer
        Dim l_OldAdjustableCellValues() As Double = Nothing
        Dim l_LinearToNonlinearConversionRowIndex As OptimizerOQConstraintTempColumn
        Dim l_TestAdjustableCellValues() As Double
        Dim l_RequirementValuesA() As Double = Nothing
        Dim l_RequirementValuesB() As Double = Nothing
        Dim l_ObjectiveFunctionValueA As Double
        Dim l_EfficientFrontierFunctionValueA As Double
        Try
            'Display status bar message
            Dim l_StatusBarMessage As String = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication, "EvolverApplication_S5000_StatusBarMessage_PreparingConstraints", Nothing, Nothing, Nothing, Nothing)
            XLApplication.SetStatusBar(m_Context.ExcelApplication, l_StatusBarMessage)
            '
            l_LinearToNonlinearConversionRowIndex = CType(IIf(CType(m_Context.OptRunInfo.CurrentOptModel, OptModel).OptimizationSettings.Macro.ThereAreMacrosNotCountingFinishMacro, OptimizerOQConstraintTempColumn.RequirementValueInitial, OptimizerOQConstraintTempColumn.RequirementValueFinal), OptimizerOQConstraintTempColumn)

            ' The precondition is at least one budget cell. The exception is caught below, so it
            ' only marks everything nonlinear and is not seen by the caller. It fires before the
            ' current cell values are read into l_OldAdjustableCellValues.
            If m_Context.OptRunInfo.OQRecipeBudgetCellCount = 0 Then
                Throw New PalException("TestAtomicConstraintsAndObjectiveFunctionForLinearity: m_Context.OptRunInfo.OQRecipeBudgetCellCount = 0")
            End If

            'Save current settings for adjustable cells
            Dim l_SavedAdjustableCellValues(m_Context.OptRunInfo.NumGenes - 1) As Double
            m_Context.OptRunInfo.AdjustableCellWriterReader.ReadDoubleArray(l_SavedAdjustableCellValues)
            l_OldAdjustableCellValues = l_SavedAdjustableCellValues

            'STEP 1.a): Set all adjustable cells to their lower limit values.
            'Read the function values at the lower limits
            l_TestAdjustableCellValues = CType(l_OldAdjustableCellValues.Clone(), Double())
            ' Only budget cells are moved. The array is a clone, so the saved values stay
            ' untouched for the final write-back, and non-budget cells keep their current values.
            For j = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                l_TestAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(j)) = m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(j)
            Next
            ' Calculate must follow each write, or the values read next would belong to the
            ' previous point.
            m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(l_TestAdjustableCellValues)
            m_Context.ExcelApplication.Calculate()
            ' Constraint values are read by position: entry i must belong to
            ' AtomicConstraintObjects(i), and the array needs at least Count entries.
            OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, l_LinearToNonlinearConversionRowIndex, l_RequirementValuesA)
            ' A goal cell that cannot be read as a number yields NaN, which is passed on to the
            ' error-value check.
            l_ObjectiveFunctionValueA = XLRange.CellToDouble(CType(m_Context.OptRunInfo.ModelInWorkbook, OptModel).Goal.CellToOptimize, Double.NaN)
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                l_EfficientFrontierFunctionValueA = XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, Double.NaN)
            End If
            'Check function values for potential nonlinearities due to errors in computer artimetic. Set values to nonlinear if such are seen.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                For i = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                    m_Context.OptRunInfo.AtomicConstraintObjects(i).TheFunction.OQ_SetToNonlinearIfErrorValue(l_RequirementValuesA(i))
                Next
            End If
            If Not m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear Then m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_SetToNonlinearIfErrorValue(l_ObjectiveFunctionValueA)
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_SetToNonlinearIfErrorValue(l_EfficientFrontierFunctionValueA)
            'Check whether there are any potential linear constraints still left to test. If not end the test.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 AndAlso _
                    m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear AndAlso _
                    IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() Then GoTo EXIT_ROUTINE

            'STEP 1.b): Set one adjustable cell at a time to its upper limit value and calculate and store linear coefficients for each function in the optimization.
            For j = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                ' Only cell j is at its upper limit; every other budget cell stays at its lower
                ' limit, and the line after the checks puts cell j back. For a linear function, (B
                ' - A) / (upper - lower) is the coefficient of cell j. Example: A = 5 at all lower
                ' limits, B = 25 with cell j moved from 0 to 10 gives 2.
                l_TestAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(j)) = m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(j)
                m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(l_TestAdjustableCellValues)
                m_Context.ExcelApplication.Calculate()
                XL2013MakeSureStatusBarDisplaysMessage()
                ' l_RequirementValuesB is refilled for each cell j, so it holds only the latest
                ' one-at-a-time point.
                OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, l_LinearToNonlinearConversionRowIndex, l_RequirementValuesB)

                'Check function values for potential nonlinearities due to errors in computer artimetic. Set values to nonlinear if such are seen.
                If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("TestAtomicConstraintsAndObjectiveFunctionForLinearity, start calculating constraint coefficients", False)
                    For i = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                        m_Context.OptRunInfo.AtomicConstraintObjects(i).TheFunction.OQ_SetToNonlinearIfErrorValue(l_RequirementValuesB(i))
                        ' The error-value check comes first, so a coefficient is computed only for
                        ' functions that survived it at this point.
                        If Not m_Context.OptRunInfo.AtomicConstraintObjects(i).TheFunction.OQ_DecidedToNotTreatAsLinear Then _
                                 m_Context.OptRunInfo.AtomicConstraintObjects(i).TheFunction.OQ_CalculateAndSetLinearCoefficient(j, l_RequirementValuesB(i), l_RequirementValuesA(i), m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(j), m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(j))
                    Next
                End If
                If Not m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear Then
                    m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_SetToNonlinearIfErrorValue(XLRange.CellToDouble(CType(m_Context.OptRunInfo.ModelInWorkbook, OptModel).Goal.CellToOptimize, Double.NaN))
                    If Not m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("TestAtomicConstraintsAndObjectiveFunctionForLinearity, about to calculate linear coefficient for objective function for index " & CStr(j), False)
                        m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_CalculateAndSetLinearCoefficient(j, XLRange.CellToDouble(CType(m_Context.OptRunInfo.ModelInWorkbook, OptModel).Goal.CellToOptimize, Double.NaN), l_ObjectiveFunctionValueA, m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(j), m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(j))
                    End If
                End If
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_SetToNonlinearIfErrorValue(XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, Double.NaN))
                    If Not m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("TestAtomicConstraintsAndObjectiveFunctionForLinearity, about to calculate linear coefficient for EF constraint for index " & CStr(j), False)
                        m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_CalculateAndSetLinearCoefficient(j, XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, Double.NaN), l_EfficientFrontierFunctionValueA, m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(j), m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(j))
                    End If
                End If
                'Set adjustable cell back to lower limit value
                l_TestAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(j)) = m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(j)
            Next

            'Check whether there are any potential linear constraints still left to test. If not end the test.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 AndAlso _
                m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear AndAlso _
                IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() Then GoTo EXIT_ROUTINE

            ' Check for zero coefficients. If all coefficients are equal to zero, decide not to treat as linear
            For i = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                ' All coefficients being zero means no single-cell move changed the value. Such a
                ' function is not kept as linear.
                With m_Context.OptRunInfo.AtomicConstraintObjects(i).TheFunction
                    If Not .OQ_DecidedToNotTreatAsLinear AndAlso .OQ_AllCoefficientsEqualZero Then _
                            .OQ_DecidedToNotTreatAsLinear = True
                End With
            Next
            With m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction
                If Not .OQ_DecidedToNotTreatAsLinear AndAlso .OQ_AllCoefficientsEqualZero Then _
                        .OQ_DecidedToNotTreatAsLinear = True
            End With
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                With m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction
                    If Not .OQ_DecidedToNotTreatAsLinear AndAlso .OQ_AllCoefficientsEqualZero Then _
                            .OQ_DecidedToNotTreatAsLinear = True
                End With
            End If

            'Check whether there are any potential linear constraints still left to test. If not end the test.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 AndAlso _
               m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear AndAlso _
               IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() Then GoTo EXIT_ROUTINE

            'STEP 1.c): With all adjustable cells at their lower limit values, calculate and store Intercept for each linear function of the optimization.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                ' This must run after the one-at-a-time loop and before stage 1. At this point
                ' l_TestAdjustableCellValues again holds every budget cell at its lower limit,
                ' which is the point where l_RequirementValuesA and the A values were read.
                For i = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                    If Not m_Context.OptRunInfo.AtomicConstraintObjects(i).TheFunction.OQ_DecidedToNotTreatAsLinear Then _
                            m_Context.OptRunInfo.AtomicConstraintObjects(i).TheFunction.OQ_CalculateAndSetIntercept(l_TestAdjustableCellValues, l_RequirementValuesA(i))
                Next
            End If
            If Not m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear Then _
                m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_CalculateAndSetIntercept(l_TestAdjustableCellValues, l_ObjectiveFunctionValueA)
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier AndAlso _
                    Not m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear Then _
                m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_CalculateAndSetIntercept(l_TestAdjustableCellValues, l_EfficientFrontierFunctionValueA)
            'Collect function values to determine rounding error magnitude.
            CollectFunctionValuesForRoundingErrorEstimate(l_LinearToNonlinearConversionRowIndex)


            'STEP 2: Perform testing.
            'Test for errors in linear assumptions in two stages.
            '   l_NumPoints points are evaluated and the constraint values, goal function value and EF function value are compared with the linear functions.
            '   Based on how long it takes to calculate the results for the l_NumPoints, more random points are tested in a second testing stage.
            '**** Testing Stage 1
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest linearity testing for cell values, TESTING STAGE 1", False)
            ' The fractions are 0.1, 0.2, ... 1.0. Fraction 1 returns each upper limit exactly, so
            ' the last point has every budget cell at its upper limit.
            Dim l_NumPoints As Integer = 10 ' Do 10 initial evaluations to see the if the function appears linear at these points.
            l_TickCountStart = Environment.TickCount
            For i = 1 To l_NumPoints
                For j = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                    l_TestAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(j)) = _
                            GetValidVariableValueBasedOnFraction(m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(j), _
                            m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(j), m_Context.OptRunInfo.OQRecipeBudgetIsInteger(j), _
                            m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(j), CDbl(i) / CDbl(l_NumPoints))
                Next
                TestForLinearityWithGivenAdjustableCellValues(l_LinearToNonlinearConversionRowIndex, l_TestAdjustableCellValues)
                ' Check whether all constraints (analysis type is not Efficient Frontier) or the EF constraint do no longer look linear
                If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 AndAlso _
                        m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear AndAlso _
                        IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Aborting testing, since no more potential linear constraints are left and Efficient Frontier constraint (if applicable) not treated as linear.", False)
                    GoTo EXIT_ROUTINE
                End If
            Next
            l_TickCountEnd = Environment.TickCount
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("TestAtomicConstraintsAndObjectiveFunctionForLinearity, first testing stage took: " & Format((l_TickCountEnd - l_TickCountStart), "0") & " ms", False)

            'Determine how much time each evaluation in this sample took to conclude whether more sample evaluations are worth the time.
            If l_TickCountEnd - l_TickCountStart <= 10000 Then '10 sec
                ' The 100 extra points are tested only if the first 10 took at most 10000 ms;
                ' otherwise testing stops after stage 1.
                l_NumAdditionalPointsToTest = 100
            Else
                l_NumAdditionalPointsToTest = 0
            End If
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest linearity testing for cell values, TESTING STAGE 2, l_NumAdditionalPointsToTest: " & CStr(l_NumAdditionalPointsToTest), False)

            '**** Testing Stage 2
            If l_NumAdditionalPointsToTest > 0 Then
                l_TickCountStart = Environment.TickCount
                ' Calling Rnd with a negative argument right before Randomize(1) makes the random
                ' sequence repeat, so stage 2 tests the same points on every run.
                ' CollectFunctionValuesForRoundingErrorEstimate seeds the same way and draws in
                ' the same order, so these points match the ones it collected.
                VBMath.Rnd(-1)
                VBMath.Randomize(1)
                For i = 1 To l_NumAdditionalPointsToTest
                    For j = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                        l_TestAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(j)) = _
                                GetValidVariableValueBasedOnFraction(m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(j), _
                                m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(j), m_Context.OptRunInfo.OQRecipeBudgetIsInteger(j), _
                                m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(j), VBMath.Rnd())
                    Next
                    TestForLinearityWithGivenAdjustableCellValues(l_LinearToNonlinearConversionRowIndex, l_TestAdjustableCellValues)
                    ' The status bar is refreshed every 10th point rather than on every point.
                    If i Mod 10 = 0 Then XL2013MakeSureStatusBarDisplaysMessage()
                    ' Check whether all constraints (analysis type is not Efficient Frontier) or the EF constraint do no longer look linear
                    If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 AndAlso _
                            m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear AndAlso _
                            IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Aborting testing, since no more potential linear constraints are left, and EF constraint (if applicable) also no longer look linear.", False)
                        GoTo EXIT_ROUTINE
                    End If
                Next
                l_TickCountEnd = Environment.TickCount
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("TestAtomicConstraintsAndObjectiveFunctionForLinearity, second testing stage took: " & Format((l_TickCountEnd - l_TickCountStart), "0") & " ms", False)
            End If

            ' Limits are loosened only when at least one constraint is still treated as linear.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                LoosenRequirementLimitsAroundLinearConstraints()
            End If

            If m_Context.DebugLog.Enabled Then
                AtomicConstraintsLogLinearFunction()
                m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_LogLinearFunction()
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then _
                        m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_LogLinearFunction()
            End If
        Catch ex As Exception
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("TestAtomicConstraintsAndObjectiveFunctionForLinearity, Error: " & ex.Message, False)
            ' The Efficient Frontier item is not touched here;
            ' DecideToNotTreatAnyConstraintsAsLinear changes only the atomic constraints.
            DecideToNotTreatAnyConstraintsAsLinear()
            m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear = True
        End Try
EXIT_ROUTINE:
        ' Errors during cleanup are swallowed so that they cannot replace the outcome of the test.
        Try
            ' Reseeding from the timer keeps later users of Rnd from inheriting the fixed sequence
            ' seeded with 1.
            VBMath.Rnd(-1)
            VBMath.Randomize()
            XLApplication.ClearStatusBar(m_Context.ExcelApplication)
            If l_OldAdjustableCellValues IsNot Nothing Then
                m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(l_OldAdjustableCellValues)
            End If
        Catch ex As Exception
            'Do nothing
        End Try
    End Sub

    ''' <summary>
    ''' This returns True when the analysis is not Efficient Frontier, so the three-part exit tests
    ''' then depend only on the constraints and the objective.
    ''' </summary>
    Private Function IfRunningEFThenDecidedToNotTreatConstrainedItemAsLinear() As Boolean
        ' Returns True if Analysis type is not Efficient Frontier or the Efficient Frontier function is not treated as linear.
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            Return m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only atomic constraints are marked; the Efficient Frontier constraint must stay unaltered.
    ''' </summary>
    Private Sub DecideToNotTreatAnyConstraintsAsLinear()
        ' This subroutine was designed to decide to not treat any constraint as linear. It is required that
        ' the Efficient Frontier constraint not be altered in any way
        Dim i As Integer
        For i = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            m_Context.OptRunInfo.AtomicConstraintObjects(i).TheFunction.OQ_DecidedToNotTreatAsLinear = True
        Next i
    End Sub

    Private Sub AtomicConstraintsLogLinearFunction()
        Dim i As Integer
        For i = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            m_Context.OptRunInfo.AtomicConstraintObjects(i).TheFunction.OQ_LogLinearFunction()
        Next
    End Sub
    Private Sub LoosenRequirementLimitsAroundLinearConstraints()
        'Add a little more slack in the constraint limits around the linear constraints

        Dim i As Integer
        For i = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            m_Context.OptRunInfo.AtomicConstraintObjects(i).OQ_LoosenRequirementLimitsAroundLinearConstraints()
        Next
    End Sub

    ''' <summary>
    ''' The cells are left at the test values; the caller writes the saved values back at the end.
    ''' Constraint values are read only while some constraint may still be linear.
    ''' </summary>
    Private Sub TestForLinearityWithGivenAdjustableCellValues(ByVal p_ConstraintTempColumn As OptimizerOQConstraintTempColumn, ByRef p_TestAdjustableCellValues() As Double)
        ' Evaluates the constraint and objective function values for the given set of values of the adjutable cells, then tests if these values are consistent with linear functions.
        Dim l_RequirementValues() As Double = Nothing
        m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(p_TestAdjustableCellValues)
        m_Context.ExcelApplication.Calculate()
        If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
            OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, p_ConstraintTempColumn, l_RequirementValues)
            OptQuestUtils.TestIfRequirementValuesCorrespondToLinearFunctions(m_Context, p_TestAdjustableCellValues, l_RequirementValues, False, Nothing)
        End If
        If Not m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear Then m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_TestIfCellValueCorrespondsToLinearFunction(p_TestAdjustableCellValues, XLRange.CellToDouble(CType(m_Context.OptRunInfo.ModelInWorkbook, OptModel).Goal.CellToOptimize, Double.NaN), False, Nothing)
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier AndAlso _
                Not m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear Then m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_TestIfCellValueCorrespondsToLinearFunction(p_TestAdjustableCellValues, _
            XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, Double.NaN), False, Nothing)
    End Sub

    ''' <summary>
    ''' Errors are only logged and are not rethrown. Testing goes on with whatever values were
    ''' stored up to the failure.
    ''' </summary>
    Private Sub CollectFunctionValuesForRoundingErrorEstimate(ByVal p_ConstraintTempColumn As OptimizerOQConstraintTempColumn)
        'Evaluate constraints and goal/EF functions a number of times to estimate the errors caused by rounding in computer arithmetic. Rounding errors can cause the function values to fluctuate, so this estimate allows taking this error into account.
        'Perform data collection in two stages.
        '   10 points are calculated and their values stored. If these calculations take no more than 10 seconds, values at 100 more random points are collected.
        Dim i As Integer
        Dim j As Integer
        Dim l_NumAdditionalPointsToTest As Integer
        Dim l_TickCountStart As Integer
        Dim l_TickCountEnd As Integer
        Dim l_RequirementValues() As Double = Nothing
        Try
            '**** Testing Stage 1
            Dim l_TestAdjustableCellValues(m_Context.OptRunInfo.NumGenes - 1) As Double
            m_Context.OptRunInfo.AdjustableCellWriterReader.ReadDoubleArray(l_TestAdjustableCellValues)
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("COLLECTION STAGE 1", False)

            Dim l_NumPoints As Integer = 10 ' Do 10 initial evaluations
            l_TickCountStart = Environment.TickCount
            For i = 1 To l_NumPoints
                For j = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                    l_TestAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(j)) = _
                            GetValidVariableValueBasedOnFraction(m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(j), _
                            m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(j), m_Context.OptRunInfo.OQRecipeBudgetIsInteger(j), _
                            m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(j), CDbl(i) / CDbl(l_NumPoints))
                Next
                ' This array starts from the current cell values, and only budget cells are filled.
                ' Any other adjustable cell keeps its current value here, as in the testing stages,
                ' which keep the values saved at the start.
                m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(l_TestAdjustableCellValues)
                m_Context.ExcelApplication.Calculate()
                ' Constraint values are read and stored only while some constraint is still
                ' potentially linear.
                If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                    OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, p_ConstraintTempColumn, l_RequirementValues)
                    StoreRequirementValuesForRoundingErrorEstimate(l_RequirementValues)
                End If
                If Not m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear Then _
                    m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_StoreFunctionValueForRoundingErrorEstimate(XLRange.CellToDouble(CType(m_Context.OptRunInfo.ModelInWorkbook, OptModel).Goal.CellToOptimize, Double.NaN))
                If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier AndAlso _
                        Not m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear Then _
                    m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_StoreFunctionValueForRoundingErrorEstimate( _
                    XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, Double.NaN))
            Next
            l_TickCountEnd = Environment.TickCount
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("CollectFunctionValuesForRoundingErrorEstimate, first collection stage took: " & Format((l_TickCountEnd - l_TickCountStart), "0") & " ms", False)

            'Determine how much time each evaluation in this sample took to conclude whether more sample evaluations are worth the time.
            If l_TickCountEnd - l_TickCountStart <= 10000 Then '10 sec
                l_NumAdditionalPointsToTest = 100
            Else
                l_NumAdditionalPointsToTest = 0
            End If
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest COLLECTION STAGE 2, l_NumAdditionalPointsToTest: " & CStr(l_NumAdditionalPointsToTest), False)


            '**** Testing Stage 2
            If l_NumAdditionalPointsToTest > 0 Then
                ' This is the same repeatable seeding as testing stage 2. Together with the i/10
                ' fractions of stage 1, the points collected here are the points tested later.
                VBMath.Rnd(-1)
                VBMath.Randomize(1)
                For i = 1 To l_NumAdditionalPointsToTest
                    For j = 0 To m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1
                        l_TestAdjustableCellValues(m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(j)) = _
                                GetValidVariableValueBasedOnFraction(m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(j), _
                                m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(j), m_Context.OptRunInfo.OQRecipeBudgetIsInteger(j), _
                                m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(j), VBMath.Rnd())
                    Next
                    m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(l_TestAdjustableCellValues)
                    m_Context.ExcelApplication.Calculate()
                    If i Mod 10 = 0 Then XL2013MakeSureStatusBarDisplaysMessage()
                    If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear > 0 Then
                        OptQuestUtils.ReadTempConstraintColumnFromHiddenSheet(m_Context, p_ConstraintTempColumn, l_RequirementValues)
                        StoreRequirementValuesForRoundingErrorEstimate(l_RequirementValues)
                    End If
                    If Not m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear Then _
                        m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_StoreFunctionValueForRoundingErrorEstimate(XLRange.CellToDouble(CType(m_Context.OptRunInfo.ModelInWorkbook, OptModel).Goal.CellToOptimize, Double.NaN))
                    If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier AndAlso _
                            Not m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear Then _
                        m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_StoreFunctionValueForRoundingErrorEstimate( _
                            XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal, _
                            Double.NaN))
                Next
                l_TickCountEnd = Environment.TickCount
            End If
            ' l_TickCountStart is set only before stage 1, so the time logged for the "second
            ' stage" covers both stages.
            l_TickCountEnd = Environment.TickCount
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("CollectFunctionValuesForRoundingErrorEstimate, second collection stage took: " & Format((l_TickCountEnd - l_TickCountStart), "0") & " ms", False)
            ' Constraint estimates cover only constraints still treated as linear. The objective's
            ' estimate on the next line is computed without that check.
            CalculateRoundingErrorEstimates()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("CollectFunctionValuesForRoundingErrorEstimate, CalculateRoundingErrorEstimates returned.", False)
            ' Now calculate median and rounding error estimates
            m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_CalculateMedianAndRoundingErrorEstimateFromCollectionOfValues()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("CollectFunctionValuesForRoundingErrorEstimate, OQ_CalculateMedianAndRoundingErrorEstimateFromCollectionOfValues returned for the objective function.", False)
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then _
                m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_CalculateMedianAndRoundingErrorEstimateFromCollectionOfValues()

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("CollectFunctionValuesForRoundingErrorEstimate, before Catch line.", False)
        Catch ex As Exception
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("CollectFunctionValuesForRoundingErrorEstimate, ex.Message: " & ex.Message, False)
        Finally
            ' This runs in Finally, so the fixed seed never outlives this method, even after an
            ' error.
            VBMath.Rnd(-1)
            VBMath.Randomize()
        End Try
    End Sub

    Private Sub CalculateRoundingErrorEstimates()
        ' Calculate the median and rounding error estimates for the constraint functions still treated as linear
        Dim i As Integer
        For i = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            With m_Context.OptRunInfo.AtomicConstraintObjects(i)
                If Not .TheFunction.OQ_DecidedToNotTreatAsLinear Then .TheFunction.OQ_CalculateMedianAndRoundingErrorEstimateFromCollectionOfValues()
            End With
        Next i
    End Sub

    ''' <summary>
    ''' Reassigning StatusBar its own value is what keeps the message visible; any failure is
    ''' ignored so the caller is never interrupted.
    ''' </summary>
    Private Sub XL2013MakeSureStatusBarDisplaysMessage()
        ' This is to avoid a bug in Excel 2013, in which the Status bar is not
        ' displaying the current status because of a resource issue. 
        ' The way to make sure that the status bar displays the mesage is to continue setting it and reading back the result.
        Try
            m_Context.ExcelApplication.StatusBar = m_Context.ExcelApplication.StatusBar
        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Value i goes to constraint i whether or not that constraint is still treated as linear.
    ''' p_RequirementValues needs at least Count entries.
    ''' </summary>
    Private Sub StoreRequirementValuesForRoundingErrorEstimate(ByVal p_RequirementValues() As Double)
        ' Store constraint values for rounding error determination
        Dim i As Integer
        For i = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            m_Context.OptRunInfo.AtomicConstraintObjects(i).TheFunction.OQ_StoreFunctionValueForRoundingErrorEstimate(p_RequirementValues(i))
        Next i
    End Sub

    ''' <summary>
    ''' Example: p_Min 2, p_Max 7, fraction 0.5 gives 4.5; an integer variable gets Int(4.5) = 4,
    ''' and a continuous variable with no step size keeps 4.5.
    ''' </summary>
    Private Function GetValidVariableValueBasedOnFraction(ByVal p_Min As Double, ByVal p_Max As Double, ByVal p_IsIntegerVariable As Boolean, ByVal p_DiscreteStepSize As Double, ByVal p_Fraction As Double) As Double
        ' For discrete variables this calculates a valid discrete value that is at or smaller
        ' than the p_Min + p_Fraction * (p_Max - p_Min) with correct handling of the step size
        ' If p_Fraction = 0 then p_Min is returned, If p_Fraction = 1 then p_Max is returned
        Dim l_ReturnValue As Double
        ' Exact comparisons let fractions 0 and 1 return the limits themselves, skipping rounding
        ' to integers or step sizes. Rnd yields values in [0, 1), so fraction 1 comes only from
        ' the evenly spaced stage.
        If p_Fraction = 0 Then
            l_ReturnValue = p_Min
        ElseIf p_Fraction = 1 Then
            l_ReturnValue = p_Max
        Else
            l_ReturnValue = p_Min + p_Fraction * (p_Max - p_Min)
            ' The integer flag takes precedence over the step size. Int rounds toward negative
            ' infinity, so -2.5 becomes -3.
            If p_IsIntegerVariable Then
                l_ReturnValue = Int(l_ReturnValue)
            Else
                If p_DiscreteStepSize > 0 Then
                    l_ReturnValue = OptUtilsGeneral.DiscreteVariable_GetBiggestPermittedValueInRange(p_Min, l_ReturnValue, p_DiscreteStepSize)
                End If
            End If
        End If
        ' Clamping catches a rounded value that fell below p_Min, such as Int of a negative value.
        ' It also guards against a computed value beyond either limit.
        If l_ReturnValue < p_Min Then l_ReturnValue = p_Min
        If l_ReturnValue > p_Max Then l_ReturnValue = p_Max
        Return l_ReturnValue
    End Function

End Class
