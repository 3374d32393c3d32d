' Shared helpers connect an OptQuest-based optimization run to the workbook model held in an
' EvolverContext. SetUpConstraints_OptQuest turns each atomic constraint into a worksheet formula
' with lower and upper requirement limits, caches them in a ConstraintWriterOQ and writes them to
' the hidden sheet in one pass. Other helpers set the run seed and create a timekeeping
' population. During the run, solution values are read back in variable order and reshaped by the
' order and grouping managers, and objective values are combined with soft-constraint penalties
' or, for a target goal, turned into a distance from the target. All state is shared through
' p_Context.OptRunInfo, whose atomic constraint list fixes the indexing of the requirement,
' penalty and hidden-sheet arrays.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main
Imports XL = Microsoft.Office.Interop.Excel

''' <summary>
''' Every member is Shared and the class has no fields, so every value is read from or written to
''' p_Context.OptRunInfo; callers must have filled the atomic constraints, run goal and managers
''' before calling.
''' </summary>
Public Class OptQuestUtils

#Region "OptQuest Specific Utilities"

    ''' <summary>
    ''' Fills p_Values with one hidden-sheet column of the OptQuest constraint section, one entry
    ''' per atomic constraint, so p_Values(i) matches AtomicConstraintObjects(i). The range is sized
    ''' from the current constraint count, so the hidden sheet must have been written for that same
    ''' count (see SetUpConstraints_OptQuest). The caller's array variable is replaced rather than
    ''' filled in place.
    ''' </summary>
    Public Shared Sub ReadTempConstraintColumnFromHiddenSheet(ByVal p_Context As EvolverContext,
                                                            ByVal p_WhichColumn As OptimizerOQConstraintTempColumn,
                                                            ByRef p_Values() As Double)
        Dim l_Range As XL.Range

        l_Range = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_OptQuest_GetColumn(p_Context.OptRunInfo.AtomicConstraintObjects.Count, p_WhichColumn)
        p_Values = XLRange.Read1DimensionalDoubleArrayFromRange(l_Range)

    End Sub

    ' OK 3/28/07
    Public Shared Sub OptQuest_SetOptimizationSeed(ByVal p_Context As EvolverContext)
        ' Stores the run seed in OptRunInfo.OptimizationSeed: a fresh random positive integer when
        ' the model's engine settings ask for an automatic seed, otherwise the fixed seed taken
        ' from those settings.
        With p_Context
            If DirectCast(.OptRunInfo.CurrentOptModel, OptModel).OptimizationSettings.Engine.RandomNumberSeedIsAuto Then
                .OptRunInfo.OptimizationSeed = OptimizationUtils.GetRandomPositiveInteger()
            Else
                .OptRunInfo.OptimizationSeed = DirectCast(.OptRunInfo.CurrentOptModel, OptModel).OptimizationSettings.Engine.RandomNumberSeed
            End If
        End With
    End Sub

    ' OK 7/10/07
    Public Shared Sub OptQuest_CreateEvolverPopulationForTimeKeeping(ByVal p_Context As EvolverContext)
        Dim l_ReturnCode As Integer, l_PopHandle As Integer
        ' Creates an Evolver library population whose only further use here is PopTimer. The
        ' handle is stored in OptRunInfo.PopHandle before the return code is checked, and the
        ' numeric arguments are passed as they stand.
        l_ReturnCode = EvLib.EvPopCreate(p_Context, 50, 1, 1, 2.0, 0, l_PopHandle)
        p_Context.OptRunInfo.PopHandle = l_PopHandle
        ' The return code is tested as a Boolean, so any nonzero value counts as failure and is
        ' raised as an exception naming this method and EvPopCreate.
        If l_ReturnCode Then
            EvLib.ThrowEvLibException(p_Context, System.Reflection.MethodInfo.GetCurrentMethod.Name, "EvPopCreate", l_ReturnCode)
        End If
        ' PopTimer is called with True on the new handle; this line is reached only after a
        ' successful create, since a failed create has already thrown.
        EvLib.PopTimer(p_Context, p_Context.OptRunInfo.PopHandle, True)
    End Sub

    ' OK 4/3/07
    Public Shared Sub OptQuestGetSolutionVariableValues(
        ByVal p_Context As EvolverContext, ByVal p_Solution As com.opttek.optquest.COptQuestSolution,
        ByVal p_Variables As List(Of com.opttek.optquest.COptQuestVariable),
        ByRef p_DestinationArray() As Double)

        ' p_DestinationArray must already hold at least p_Variables.Count elements, because it is
        ' filled, not allocated. Position i receives the value of p_Variables(i), so the caller's
        ' variable order fixes the layout.
        Dim l_Index As Integer

        'sort out the scxel values in this order
        For l_Index = 0 To p_Variables.Count - 1
            p_DestinationArray(l_Index) = p_Solution.GetVariableValue(p_Variables(l_Index))
        Next

        ' The raw engine values are rewritten in place into the form written to adjustable cells:
        ' first by the order manager, then by the grouping manager, each only when the run has
        ' groups using that solving method. The grouping step receives the array already changed
        ' by the order step, so the two calls must stay in this order.
        If p_Context.OptRunInfo.OrderManager.ThereAreGroupsWithOrderSolvingMethod Then
            p_Context.OptRunInfo.OrderManager.OptQuest_TransformArrayBeforeWritingToAdjustableCells(p_DestinationArray)
        End If

        If p_Context.OptRunInfo.GroupingManager.ThereAreGroupsWithGroupingSolvingMethod Then
            p_Context.OptRunInfo.GroupingManager.OptQuest_TransformArrayBeforeWritingToAdjustableCells(p_DestinationArray)
        End If

    End Sub

    ' OK 4/3/07
    Public Shared Function OptQuest_SolutionsHaveTheSameVariableValues(ByVal p_Context As EvolverContext,
                                            ByVal p_Solution1 As com.opttek.optquest.COptQuestSolution, ByVal p_Solution2 As com.opttek.optquest.COptQuestSolution,
                                            ByVal p_Variables As List(Of com.opttek.optquest.COptQuestVariable)) As Boolean

        ' Both arrays are sized to the variable count because OptQuestGetSolutionVariableValues
        ' fills existing arrays and does not allocate them.
        Dim l_Solution1Values(p_Variables.Count - 1) As Double
        Dim l_Solution2Values(p_Variables.Count - 1) As Double

        OptQuestGetSolutionVariableValues(p_Context, p_Solution1, p_Variables, l_Solution1Values)
        OptQuestGetSolutionVariableValues(p_Context, p_Solution2, p_Variables, l_Solution2Values)

        ' SequenceEqual compares the transformed values element by element with exact Double
        ' equality, so the result reflects the values that would be written to cells rather than
        ' the engine's raw values. With zero variables both arrays are empty and the result is
        ' True.
        OptQuest_SolutionsHaveTheSameVariableValues = l_Solution1Values.SequenceEqual(l_Solution2Values)

    End Function

    ' OK 4/2/07
    Public Shared Function GetBadObjectiveFunctionValue(ByVal p_Context As EvolverContext) As Double
        ' Returns the worst objective value for the run's goal so that a failed evaluation ranks
        ' last: negative infinity when maximizing, positive infinity when minimizing, and positive
        ' infinity for a target goal because target values reach the engine as a distance to be
        ' made small. A goal type not listed leaves the function's default of 0.
        Select Case p_Context.OptRunInfo.RuntimeGoalType
            Case OptimizerGoalType.Maximize
                GetBadObjectiveFunctionValue = DoubleUtil.VB6NegativeInfinity
            Case OptimizerGoalType.Minimize
                GetBadObjectiveFunctionValue = DoubleUtil.VB6PositiveInfinity
            Case OptimizerGoalType.TargetValue
                GetBadObjectiveFunctionValue = DoubleUtil.VB6PositiveInfinity
        End Select
    End Function

    ' 3/19/07
    ' This function is used in the OptQuest objectve function script
    Public Shared Function IfLookingForTargetValueConvertObjectiveFunctionBeforePassingToEngine(ByVal p_Context As EvolverContext,
                                                                                                ByVal p_Value As Double) As Object
        ' For a target goal the engine receives the absolute distance from the run's target:
        ' target 100 with value 97 gives 3, and value 104 gives 4. An infinite value of either
        ' sign maps to positive infinity, the bad value for this goal. For any other goal the
        ' value passes through unchanged, and the result is returned boxed as Object.
        With p_Context.OptRunInfo
            If .RuntimeGoalType = OptimizerGoalType.TargetValue Then

                If DoubleUtil.IsVB6PositiveInfinity(p_Value) Or DoubleUtil.IsVB6NegativeInfinity(p_Value) Then
                    Return DoubleUtil.VB6PositiveInfinity
                Else
                    Return Math.Abs(p_Value - .RuntimeTargetValue)
                End If

            Else
                Return p_Value
            End If
        End With
    End Function

    ' OK 3/23/07
    Public Shared Sub SetUpConstraints_OptQuest(ByVal p_Context As EvolverContext)
        ' For each atomic constraint this builds the formula OptQuest evaluates, a lower and an
        ' upper requirement limit (NaN marks a side with no limit), and an objective requirement
        ' value used only by equalities. Strict comparisons become non-strict limits nudged just
        ' past the bound, with flags recording that this happened. Results go both to the writer
        ' cache and to the constraint object, and the cache reaches the hidden sheet once, after
        ' the loop.
        Dim l_LHS As String = ""
        Dim l_RHS As String = ""
        Dim l_Operator As OptimizerConstraintOperator
        Dim l_ReqLower As Double
        Dim l_ReqUpper As Double
        Dim l_ObjectiveRequirementValue As Double
        Dim l_PutInIdenticalRange As Boolean

        Dim l_AtomicConstraintObject As OptAtomicConstraint
        Dim l_OQFormula As String = ""
        Dim i As Integer

        ' With no atomic constraints nothing is sized, cached or written, so the hidden sheet is
        ' left as it was.
        If p_Context.OptRunInfo.AtomicConstraintObjects.Count = 0 Then Exit Sub
        ' Sizes the requirements array to one slot per atomic constraint and keeps any existing
        ' entries.
        ReDim Preserve p_Context.OptRunInfo.OptQuestRequirements(p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)

        Dim l_ConstraintWriter As New ConstraintWriterOQ(p_Context.OptRunInfo.AtomicConstraintObjects.Count)

        For i = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            l_AtomicConstraintObject = p_Context.OptRunInfo.AtomicConstraintObjects(i)
            With l_AtomicConstraintObject
                ' Reset for each constraint, because only certain equality branches set an
                ' objective requirement value, and it must not carry over from the previous
                ' constraint.
                l_ObjectiveRequirementValue = Double.NaN
                Dim l_GeneratedLowerLimitFromStrictComparison As Boolean = False
                Dim l_GeneratedUpperLimitFromStrictComparison As Boolean = False

                ' In simple mode the constraint reads as LeftValue LeftOperator cell RightOperator
                ' RightValue, and an operator equal to Constant drops its side. If the right
                ' operator is Constant, only the left side bounds the cell. If the left operator
                ' is Constant, only the right side does. Otherwise both sides do.
                If .RuntimeMode = OptimizerConstraintEntryMode.Simple Then
                    Dim l_LeftOperator As OptimizerConstraintOperator = .ParentConstraint.SimpleEntry_LeftOperator
                    Dim l_RightOperator As OptimizerConstraintOperator = .ParentConstraint.SimpleEntry_RightOperator
                    Dim l_LeftOperatorIsConstant As Boolean
                    Dim l_RightOperatorIsConstant As Boolean
                    Dim l_ConstraintPuttingCellOnRight As Boolean

                    ' Each flag tests the opposite side's operator. For example,
                    ' l_LeftOperatorIsConstant is True when the right operator is Constant, and it
                    ' selects the block that reads the left operator and value. If both operators
                    ' are Constant, both blocks run and the right-side limits overwrite the left.
                    l_LeftOperatorIsConstant = (l_RightOperator = OptimizerConstraintOperator.Constant)
                    l_RightOperatorIsConstant = (l_LeftOperator = OptimizerConstraintOperator.Constant)
                    l_ConstraintPuttingCellOnRight = Not (l_LeftOperatorIsConstant Or l_RightOperatorIsConstant)

                    ' The formula is just an external A1 reference to the constrained cell
                    ' (workbook and sheet included) with a leading equals sign, so OptQuest reads
                    ' the cell's value directly.
                    l_OQFormula = FormulaUtil.AddEqual(.SimpleEntry_ConstrainedCell.Address(, , XL.XlReferenceStyle.xlA1, True))

                    l_PutInIdenticalRange = False
                    ' A cell whose current content does not convert to a number (CellToDouble
                    ' falls back to NaN) is flagged for the identical range. For such cells an
                    ' equality sets only the two limits and records no objective requirement
                    ' value.
                    If Double.IsNaN(XLRange.CellToDouble(.SimpleEntry_ConstrainedCell, Double.NaN)) Then
                        l_PutInIdenticalRange = True
                    End If

                    ' Left-side bound, read as LeftValue op cell. For example, LeftValue 5 with
                    ' Greater means 5 > cell, which gives no lower limit, an upper limit just
                    ' below 5, and the strict upper flag set.
                    If l_LeftOperatorIsConstant Then
                        Select Case l_LeftOperator
                            Case OptimizerConstraintOperator.GreaterOrEqual
                                l_ReqLower = Double.NaN
                                l_ReqUpper = .SimpleEntry_LeftValue
                            Case OptimizerConstraintOperator.Greater
                                l_ReqLower = Double.NaN
                                l_ReqUpper = OptUtilsGeneral.GetJustBarelySmallerValue(.SimpleEntry_LeftValue)
                                l_GeneratedUpperLimitFromStrictComparison = True
                            Case OptimizerConstraintOperator.LessOrEqual
                                l_ReqLower = .SimpleEntry_LeftValue
                                l_ReqUpper = Double.NaN
                            Case OptimizerConstraintOperator.Less
                                l_ReqLower = OptUtilsGeneral.GetJustBarelyGreaterValue(.SimpleEntry_LeftValue)
                                l_ReqUpper = Double.NaN
                                l_GeneratedLowerLimitFromStrictComparison = True
                            Case OptimizerConstraintOperator.Equal
                                ' Both branches set the same limits; they differ only in whether
                                ' the equality also records an objective requirement value.
                                If l_PutInIdenticalRange Then
                                    l_ReqLower = .SimpleEntry_LeftValue
                                    l_ReqUpper = .SimpleEntry_LeftValue
                                Else
                                    l_ReqLower = .SimpleEntry_LeftValue
                                    l_ReqUpper = .SimpleEntry_LeftValue
                                    l_ObjectiveRequirementValue = .SimpleEntry_LeftValue
                                End If
                        End Select
                    End If

                    ' Right-side bound, read as cell op RightValue. For example, Less with
                    ' RightValue 8 means cell < 8, which gives an upper limit just below 8.
                    If l_RightOperatorIsConstant Then
                        Select Case l_RightOperator
                            Case OptimizerConstraintOperator.GreaterOrEqual
                                l_ReqLower = .SimpleEntry_RightValue
                                l_ReqUpper = Double.NaN
                            Case OptimizerConstraintOperator.Greater
                                l_ReqLower = OptUtilsGeneral.GetJustBarelyGreaterValue(.SimpleEntry_RightValue)
                                l_ReqUpper = Double.NaN
                                l_GeneratedLowerLimitFromStrictComparison = True
                            Case OptimizerConstraintOperator.LessOrEqual
                                l_ReqLower = Double.NaN
                                l_ReqUpper = .SimpleEntry_RightValue
                            Case OptimizerConstraintOperator.Less
                                l_ReqLower = Double.NaN
                                l_ReqUpper = OptUtilsGeneral.GetJustBarelySmallerValue(.SimpleEntry_RightValue)
                                l_GeneratedUpperLimitFromStrictComparison = True
                            Case OptimizerConstraintOperator.Equal
                                If l_PutInIdenticalRange Then
                                    l_ReqLower = .SimpleEntry_RightValue
                                    l_ReqUpper = .SimpleEntry_RightValue
                                Else
                                    l_ReqLower = .SimpleEntry_RightValue
                                    l_ReqUpper = .SimpleEntry_RightValue
                                    l_ObjectiveRequirementValue = .SimpleEntry_RightValue
                                End If
                        End Select
                    End If

                    ' Two-sided case. Equal end values collapse to an equality at that value.
                    ' Otherwise the left operator sets the direction: with >= or >, the right
                    ' value gives the lower limit and the left value the upper, so 10 >= cell > 2
                    ' yields a lower limit just above 2 and an upper limit of 10.
                    If l_ConstraintPuttingCellOnRight Then
                        If .SimpleEntry_LeftValue = .SimpleEntry_RightValue Then
                            If l_PutInIdenticalRange Then
                                l_ReqLower = .SimpleEntry_RightValue
                                l_ReqUpper = .SimpleEntry_RightValue
                            Else
                                l_ReqLower = .SimpleEntry_RightValue
                                l_ReqUpper = .SimpleEntry_RightValue
                                l_ObjectiveRequirementValue = .SimpleEntry_RightValue
                            End If
                        ElseIf l_LeftOperator = OptimizerConstraintOperator.GreaterOrEqual Or l_LeftOperator = OptimizerConstraintOperator.Greater Then
                            ' Any right operator other than GreaterOrEqual is treated here as a
                            ' strict Greater and nudged upward.
                            If l_RightOperator = OptimizerConstraintOperator.GreaterOrEqual Then
                                l_ReqLower = .SimpleEntry_RightValue
                            Else
                                l_ReqLower = OptUtilsGeneral.GetJustBarelyGreaterValue(.SimpleEntry_RightValue)
                                l_GeneratedLowerLimitFromStrictComparison = True
                            End If
                            If l_LeftOperator = OptimizerConstraintOperator.GreaterOrEqual Then
                                l_ReqUpper = .SimpleEntry_LeftValue
                            Else
                                l_ReqUpper = OptUtilsGeneral.GetJustBarelySmallerValue(.SimpleEntry_LeftValue)
                                l_GeneratedUpperLimitFromStrictComparison = True
                            End If
                        Else    ' l_LeftOperator = OptimizerConstraintOperator.LessOrEqual Or l_LeftOperator = OptimizerConstraintOperator.Less
                            ' Mirror of the branch above for an ascending chain: 2 <= cell < 10
                            ' gives a lower limit of 2 and an upper limit just below 10. Any right
                            ' operator other than LessOrEqual is treated as a strict Less.
                            If l_RightOperator = OptimizerConstraintOperator.LessOrEqual Then
                                l_ReqUpper = .SimpleEntry_RightValue
                            Else
                                l_ReqUpper = OptUtilsGeneral.GetJustBarelySmallerValue(.SimpleEntry_RightValue)
                                l_GeneratedUpperLimitFromStrictComparison = True
                            End If
                            If l_LeftOperator = OptimizerConstraintOperator.LessOrEqual Then
                                l_ReqLower = .SimpleEntry_LeftValue
                            Else
                                l_ReqLower = OptUtilsGeneral.GetJustBarelyGreaterValue(.SimpleEntry_LeftValue)
                                l_GeneratedLowerLimitFromStrictComparison = True
                            End If
                        End If
                    End If
                Else
                    ' Formula mode. When the formula cannot be split into two sides and an
                    ' operator, the whole condition (leading equals sign removed) is wrapped as
                    ' IF(condition,1,0). A satisfied constraint then scores at least 1. Such
                    ' constraints use the identical range and skip the translation below.
                    If Not OptUtilsConstraints.SeparateFormula(.RuntimeFormulaUS, l_LHS, l_RHS, l_Operator) Then
                        l_OQFormula = "=IF(" & StringUtil.RemoveLeadingString(.ParentConstraint.Formula_FormulaEntryMode(False), "=") & ",1,0)"
                        l_ReqLower = 1
                        l_ReqUpper = Double.NaN
                        l_PutInIdenticalRange = True
                        GoTo L_After_Formula_Was_Translated
                    End If

                    ' Otherwise the constraint becomes a difference whose sign shows feasibility.
                    ' For <= and < the formula is LHS minus RHS, and for every other operator it
                    ' is RHS minus LHS, so A >= B becomes B - A.
                    If l_Operator = OptimizerConstraintOperator.LessOrEqual Or l_Operator = OptimizerConstraintOperator.Less Then
                        l_OQFormula = "=(" & l_LHS & ")-(" & l_RHS & ")"
                    Else
                        l_OQFormula = "=(" & l_RHS & ")-(" & l_LHS & ")"
                    End If
                    l_PutInIdenticalRange = False

                    ' Each inequality needs the difference to be at most zero, or just below zero
                    ' when strict. For example, A <= B with A = 3 and B = 5 gives -2, within the
                    ' upper limit of 0. An equality needs exactly zero, and because
                    ' l_PutInIdenticalRange was just set False it always records 0 as its
                    ' objective requirement value.
                    Select Case l_Operator
                        Case OptimizerConstraintOperator.LessOrEqual
                            l_ReqLower = Double.NaN
                            l_ReqUpper = 0
                        Case OptimizerConstraintOperator.Less
                            l_ReqLower = Double.NaN
                            l_ReqUpper = OptUtilsGeneral.GetJustBarelySmallerValue(0)
                            l_GeneratedUpperLimitFromStrictComparison = True
                        Case OptimizerConstraintOperator.GreaterOrEqual
                            l_ReqLower = Double.NaN
                            l_ReqUpper = 0
                        Case OptimizerConstraintOperator.Greater
                            l_ReqLower = Double.NaN
                            l_ReqUpper = OptUtilsGeneral.GetJustBarelySmallerValue(0)
                            l_GeneratedUpperLimitFromStrictComparison = True
                        Case OptimizerConstraintOperator.Equal
                            If l_PutInIdenticalRange Then
                                l_ReqLower = 0
                                l_ReqUpper = 0
                            Else
                                l_ReqLower = 0
                                l_ReqUpper = 0
                                l_ObjectiveRequirementValue = 0
                            End If
                    End Select
                End If      ' If .RuntimeMode = OptimizerConstraintEntryMode.Simple then... else...

L_After_Formula_Was_Translated:

                ' The writer cache and OQ_Initialize receive the same limits, formula and
                ' requirement value, keeping the hidden-sheet copy and the constraint object in
                ' step.
                l_ConstraintWriter.CacheConstraint(p_Context, l_AtomicConstraintObject, l_ReqLower, l_ReqUpper, l_OQFormula, l_ObjectiveRequirementValue)
                p_Context.OptRunInfo.AtomicConstraintObjects(i).OQ_Initialize(l_PutInIdenticalRange, l_ReqLower, l_ReqUpper, l_ObjectiveRequirementValue, l_GeneratedLowerLimitFromStrictComparison, l_GeneratedUpperLimitFromStrictComparison)

            End With
        Next i

        ' Every cached constraint is written in one pass once the loop has finished.
        l_ConstraintWriter.WriteToHiddenSheet(p_Context)
    End Sub

    ' OK 3/28/07
    Public Shared Sub TestIfRequirementValuesCorrespondToLinearFunctions(ByVal p_Context As EvolverContext,
                                        ByVal p_AdjustableCellValues() As Double, ByVal p_RequirementValues() As Double,
                                        ByVal p_TestingDuringOptimization As Boolean,
                                        Optional ByVal p_Optimization As com.opttek.optquest.COptQuestOptimization = Nothing)
        ' p_RequirementValues is indexed in parallel with AtomicConstraintObjects, so entry i must
        ' belong to constraint i. Each constraint's function receives the full adjustable-cell
        ' vector and its own requirement value; the testing flag and the optional optimization are
        ' passed through unchanged.
        Dim i As Integer
        For i = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            p_Context.OptRunInfo.AtomicConstraintObjects(i).TheFunction.OQ_TestIfCellValueCorrespondsToLinearFunction(p_AdjustableCellValues, p_RequirementValues(i), p_TestingDuringOptimization, p_Optimization)
        Next i
    End Sub

    ' Ok 4/22/07
    Public Shared Function OptQuestSolutionID_To_DtoolsSolutionID(ByVal p_OptQuestSoulutionID As Integer, ByVal p_OQOriginalValuesWereForcedOnFirstTrial As Boolean) As Integer
        ' When the original cell values were forced as the first trial, OptQuest solution numbers
        ' are shifted up by one, so OptQuest solution 5 becomes 6; otherwise the number is kept.
        If p_OQOriginalValuesWereForcedOnFirstTrial Then
            Return p_OptQuestSoulutionID + 1
        Else
            Return p_OptQuestSoulutionID
        End If
    End Function


#End Region   ' OptQuest Specific Utilities

#Region "COptQuestService callbacks"

    ' 5/02/11
    Public Shared Sub OptQuest_TestPreconditionsForTreatingObjectiveFunctionAsLinear(ByVal p_Context As EvolverContext)
        With p_Context
            ' The decision is one-way. Once OQ_DecidedToNotTreatAsLinear is True this returns at
            ' once, and each check below can only set it True and stop, never clear it.
            If .OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear Then Exit Sub

            ' Linear treatment requires the GRG engine and, in the next check, a goal other than
            ' target value.
            If DirectCast(p_Context.OptRunInfo.CurrentOptModel, OptModel).OptimizationSettings.Engine.OptimizationEngine <> OptimizerEngine.GRG Then
                .OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear = True
                Exit Sub
            End If

            If DirectCast(p_Context.OptRunInfo.CurrentOptModel, OptModel).Goal.GoalType = OptimizerGoalType.TargetValue Then
                .OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear = True
                Exit Sub
            End If

            ' Macros other than the finish macro also rule out linear treatment; this check reads
            ' the settings of ModelInWorkbook.
            If DirectCast(p_Context.OptRunInfo.ModelInWorkbook, OptModel).OptimizationSettings.Macro.ThereAreMacrosNotCountingFinishMacro Then
                .OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear = True
                Exit Sub
            End If

            ' even if the macro is called finishsolution, it may be erasing time spent in evolver during the course of the optimization, so we must give up
            ' on trusting the mapping
            If .OptRunInfo.OQRecipeBudgetCellCount = 0 Or .OptRunInfo.OrderManager.ThereAreGroupsWithOrderSolvingMethod Or .OptRunInfo.GroupingManager.ThereAreGroupsWithGroupingSolvingMethod Then
                ' Reached when the run has no recipe or budget cells, or has groups using the
                ' order or grouping solving method.
                .OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear = True
                Exit Sub
            End If

            ' Any soft constraint, and in the next check an exponential growth analysis, also rule
            ' out linear treatment.
            If .OptRunInfo.AtomicConstraintSoftCount > 0 Then
                .OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear = True
                Exit Sub
            End If

            If .OptRunInfo.ModelInWorkbook.AnalysisType = OptimizerAnalysisType.ExponentialGrowth Then
                .OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear = True
                Exit Sub
            End If

        End With
    End Sub

    ' 5/02/11
    Public Shared Sub OptQuest_TestPreconditionsForTreatingEfficientConstraintFunctionAsLinear(ByVal p_Context As EvolverContext)
        With p_Context
            ' Same one-way decision for the EFConstrainedItem's function, but with fewer checks.
            ' Only macros other than the finish macro, no recipe or budget cells, or order or
            ' grouping groups rule it out; engine, goal, soft constraints and analysis type are
            ' not checked here.
            If .OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear Then Exit Sub

            If DirectCast(p_Context.OptRunInfo.CurrentOptModel, OptModel).OptimizationSettings.Macro.ThereAreMacrosNotCountingFinishMacro Then
                .OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear = True
                Exit Sub
            End If

            ' even if the macro is called finishsolution, it may be erasing time spent in evolver during the course of the optimization, so we must give up
            ' on trusting the mapping
            If .OptRunInfo.OQRecipeBudgetCellCount = 0 Or .OptRunInfo.OrderManager.ThereAreGroupsWithOrderSolvingMethod Or .OptRunInfo.GroupingManager.ThereAreGroupsWithGroupingSolvingMethod Then
                .OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear = True
                Exit Sub
            End If

        End With
    End Sub

    ' OK 5/9/08 made it a public shared function, to be called by the VB6 version of OptQuestService2, too
    Public Shared Function GetObjectiveFunctionValueWithPenalties(ByVal p_Context As EvolverContext, ByVal p_SoftConstraintPenalties() As Double, ByVal p_ObjectiveFunctionValueWithoutPenalties As Double, ByVal p_EvaluatedSolution As EvaluatedSolution) As Double
        ' Penalties come from p_SoftConstraintPenalties when no evaluated solution is given,
        ' otherwise from the evaluated solution's own soft-penalty column.
        Dim l_TotalPenalty As Double
        If p_EvaluatedSolution Is Nothing Then
            l_TotalPenalty = CalculateTotalPenalty(p_Context, p_SoftConstraintPenalties)
        Else
            l_TotalPenalty = CalculateTotalPenalty_MultiCore(p_Context, p_EvaluatedSolution)
        End If

        ' An infinite penalty (including one produced from a NaN penalty) or an infinite raw
        ' objective yields the goal's bad value instead of doing arithmetic on infinities.
        If DoubleUtil.IsVB6PositiveInfinity(l_TotalPenalty) Or DoubleUtil.IsVB6NegativeInfinity(l_TotalPenalty) _
            Or DoubleUtil.IsVB6PositiveInfinity(p_ObjectiveFunctionValueWithoutPenalties) _
            Or DoubleUtil.IsVB6NegativeInfinity(p_ObjectiveFunctionValueWithoutPenalties) Then
            GetObjectiveFunctionValueWithPenalties = OptQuestUtils.GetBadObjectiveFunctionValue(p_Context)
        Else
            With p_Context.OptRunInfo
                ' With a positive penalty the result moves the unfavourable way: it is subtracted
                ' when maximizing and added when minimizing. For a target goal the penalty pushes
                ' the value further from the target: with target 100 and penalty 2, 103 becomes
                ' 105 and 97 becomes 95. A value exactly on target is pushed down. Goal types not
                ' listed leave 0.
                Select Case .RuntimeGoalType
                    Case OptimizerGoalType.Maximize
                        GetObjectiveFunctionValueWithPenalties = p_ObjectiveFunctionValueWithoutPenalties - l_TotalPenalty
                    Case OptimizerGoalType.Minimize
                        GetObjectiveFunctionValueWithPenalties = p_ObjectiveFunctionValueWithoutPenalties + l_TotalPenalty
                    Case OptimizerGoalType.TargetValue
                        If p_ObjectiveFunctionValueWithoutPenalties > .RuntimeTargetValue Then
                            GetObjectiveFunctionValueWithPenalties = p_ObjectiveFunctionValueWithoutPenalties + l_TotalPenalty
                        Else
                            GetObjectiveFunctionValueWithPenalties = p_ObjectiveFunctionValueWithoutPenalties - l_TotalPenalty
                        End If
                End Select
            End With
        End If

    End Function

    ' OK 5/9/08 made it a public shared function, to be called by the VB6 version of OptQuestService2, too
    Public Shared Function CalculateTotalPenalty(ByVal p_Context As EvolverContext, ByVal p_SoftConstraintPenalties() As Double) As Double
        ' Sums the penalties of soft atomic constraints only. The array is indexed in parallel
        ' with AtomicConstraintObjects, and entries for other constraints are ignored. With no
        ' soft constraints the function returns its default 0 without reading the array. A NaN on
        ' any soft constraint makes the total positive infinity at once.
        Dim i As Integer
        If p_Context.OptRunInfo.AtomicConstraintSoftCount = 0 Then Exit Function
        For i = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            If p_Context.OptRunInfo.AtomicConstraintObjects(i).ParentConstraint.ConstraintType = OptimizerConstraintType.Soft Then
                If Double.IsNaN(p_SoftConstraintPenalties(i)) Then
                    CalculateTotalPenalty = DoubleUtil.VB6PositiveInfinity
                    Exit Function
                Else
                    CalculateTotalPenalty = CalculateTotalPenalty + p_SoftConstraintPenalties(i)
                End If
            End If
        Next i
    End Function

    ' OK 5/9/08 made it a public shared function, to be called by the VB6 version of OptQuestService2, too
    Public Shared Function CalculateTotalPenalty_MultiCore(ByVal p_Context As EvolverContext, ByVal p_EvaluatedSolution As EvaluatedSolution) As Double
        ' Same rule as CalculateTotalPenalty, but the penalties are first read from the evaluated
        ' solution's soft-penalty column, which must therefore hold one entry per atomic
        ' constraint.
        Dim i As Integer
        Dim l_SoftConstraintPenalties() As Double = Nothing
        If p_Context.OptRunInfo.AtomicConstraintSoftCount = 0 Then Exit Function
        p_EvaluatedSolution.GetConstraintValues(OptimizerOQConstraintTempColumn.SoftConstraintPenalty, l_SoftConstraintPenalties)
        For i = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            If p_Context.OptRunInfo.AtomicConstraintObjects(i).ParentConstraint.ConstraintType = OptimizerConstraintType.Soft Then
                If Double.IsNaN(l_SoftConstraintPenalties(i)) Then
                    CalculateTotalPenalty_MultiCore = DoubleUtil.VB6PositiveInfinity
                    Exit Function
                Else
                    CalculateTotalPenalty_MultiCore = CalculateTotalPenalty_MultiCore + l_SoftConstraintPenalties(i)
                End If
            End If
        Next i
    End Function

    ' OK 5/9/08
    ' ConstraintWriterOQ.CacheObjectiveFunction() calls this function: it can also be called by the VB6 version of OptQuestService2.OptQuestObjectiveFuntionSCript() 
    Public Shared Sub ReadSoftConstraintPenalties_MultiCore(ByVal p_Context As EvolverContext, ByVal p_EvaluatedSolution As EvaluatedSolution, ByRef p_OQSoftConstrainPenalties() As Double)
        ' With no soft constraints the array argument is left exactly as passed, so the caller
        ' must not rely on it being filled or allocated.
        If p_Context.OptRunInfo.AtomicConstraintSoftCount = 0 Then Exit Sub
        p_EvaluatedSolution.GetConstraintValues(OptimizerOQConstraintTempColumn.SoftConstraintPenalty, p_OQSoftConstrainPenalties)
    End Sub

    ' 6/10/11
    Public Shared Function OptQuest_LinearSolutionAndOriginalAdjustableCellValuesAreSignificantlyDifferent(ByVal p_Context As EvolverContext)
        ' Reports whether the linear solution differs from the original adjustable cell values in
        ' any gene by more than a tolerance scaled to that gene's effective limits. Runs with any
        ' groups other than budget or recipe raise a PalException before any comparison. The loop
        ' stops at the first differing gene.
        If DirectCast(p_Context.OptRunInfo.ModelInWorkbook, OptModel).AdjustableCellGroups.ThereAreGroupsOtherThanBudgetOrRecipe Then Throw New PalException("OptQuest_LinearSolutionAndOriginalAdjustableCellValuesAreEssentiallyTheSame: groups with solving methods other than budget or recipe found")
        Dim i As Integer
        Dim l_OriginalValue As Double
        Dim l_LinSolnValue As Double
        Dim l_OrderOfMagnitude As Double
        Dim l_Epsilon As Double
        Dim l_Different As Boolean

        ' The original values, linear solution and both effective-limit arrays are indexed by gene
        ' and must hold at least NumGenes entries.
        For i = 0 To p_Context.OptRunInfo.NumGenes - 1
            l_OriginalValue = p_Context.OptRunInfo.AllAdjustableCells_OriginalValues(i)
            l_LinSolnValue = p_Context.OptRunInfo.AllAdjustableCells_LinearSolution(i)

            ' The scale is the order of magnitude of the effective limits: 1 when both limits are
            ' zero, the nonzero limit's when one is zero, and otherwise the larger of the two,
            ' with the upper limit taken as an absolute value.
            If p_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(i) = 0 And p_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(i) = 0 Then
                l_OrderOfMagnitude = 1
            ElseIf p_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(i) = 0 Then
                l_OrderOfMagnitude = DoubleUtil.OrderOfMagnitude(p_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(i))
            ElseIf p_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(i) = 0 Then
                l_OrderOfMagnitude = DoubleUtil.OrderOfMagnitude(p_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(i))
            ElseIf DoubleUtil.OrderOfMagnitude(p_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(i)) > _
                        DoubleUtil.OrderOfMagnitude(Math.Abs(p_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(i))) Then
                l_OrderOfMagnitude = DoubleUtil.OrderOfMagnitude(p_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(i))
            Else
                l_OrderOfMagnitude = DoubleUtil.OrderOfMagnitude(Math.Abs(p_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(i)))
            End If

            ' If the order of magnitude is > 50 and we use it later to calculate epsilon then Math.Pow will return a large number. As the precision
            ' of LP (about 2 decimal places) we assume that any number larger than what OrderOfMagnitude gives (50) has only two significant figures
            ' left of the decimal: we use the order of magnitude of the LP solution as the basis for our alteration in this case.
            If l_OrderOfMagnitude > 50 Then
                ' A zero linear solution value cannot supply an order of magnitude, so the scale
                ' falls back to 1.
                If l_LinSolnValue = 0 Then
                    l_OrderOfMagnitude = 1
                Else
                    l_OrderOfMagnitude = DoubleUtil.OrderOfMagnitude(l_LinSolnValue)
                End If
            End If

            ' The tolerance is 0.00001 times 10 to the scale. A scale of 3 gives 0.01, so an
            ' original 250 against a linear value of 250.02 (a difference of 0.02) counts as
            ' different, while 250.005 does not.
            l_Epsilon = 0.00001 * CDbl(Math.Pow(10, l_OrderOfMagnitude))
            If Math.Abs(l_OriginalValue - l_LinSolnValue) > l_Epsilon Then
                l_Different = True
                Exit For
            End If
        Next
        ' With zero genes the loop never runs and the result is False.
        OptQuest_LinearSolutionAndOriginalAdjustableCellValuesAreSignificantlyDifferent = l_Different
    End Function

#End Region

End Class
