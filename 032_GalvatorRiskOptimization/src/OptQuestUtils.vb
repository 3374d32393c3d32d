' Shared helpers that connect the workbook's optimization model to the OptQuest engine.
' SetUpConstraints_OptQuest turns each atomic constraint into a worksheet formula plus lower,
' upper and equal-to bounds. It caches them in a ConstraintWriterOQ, initializes each constraint
' object and writes everything to the hidden sheet, and ReadTempConstraintColumnFromHiddenSheet
' reads columns of that section back. Variable values are pulled from OptQuest solutions and
' passed through the order and grouping transforms before they are compared. Objective values are
' scored against the run's goal type: soft-constraint penalties push a result toward worse values,
' and infinite inputs collapse to a fixed worst value. State is shared through
' p_Context.OptRunInfo, where constraint arrays are indexed by atomic constraint position.
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports com.opttek.optquest

Public Class OptQuestUtils

    ''' <summary>
    ''' Reads one temporary constraint column from the hidden sheet into p_Values, replacing
    ''' whatever array the caller passed. The column's height is the current count of atomic
    ''' constraints, so the entries line up with the atomic constraint positions used throughout
    ''' this class.
    ''' </summary>
    Public Shared Sub ReadTempConstraintColumnFromHiddenSheet(ByVal p_Context As RiskContext, _
                                                         ByVal p_WhichColumn As OptimizerOQConstraintTempColumn, _
                                                         ByRef p_Values() As Double)
        Dim rngThisColumn As Excel.Range
        rngThisColumn = p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_OptQuest_GetColumn( _
                        p_Context.OptRunInfo.AtomicConstraintObjects.Count, _
                        p_WhichColumn)
        'read 
        p_Values = XLRange.Read1DimensionalDoubleArrayFromRange(rngThisColumn)
    End Sub

    ''' <summary>
    ''' Chooses the seed for the optimization run. A simulation seed of -1 asks for a fresh random
    ''' positive integer, and any other value is reused as is, so a fixed simulation seed makes the
    ''' optimization seed repeatable.
    ''' </summary>
    Public Shared Sub OptQuest_SetOptimizationSeed(p_Context As RiskContext)
        With p_Context
            If .SimulationSettings.RandomSeed = -1 Then
                .OptRunInfo.OptimizationSeed = OptimizationUtils.GetRandomPositiveInteger()
            Else
                .OptRunInfo.OptimizationSeed = .SimulationSettings.RandomSeed
            End If
        End With
    End Sub

    ''' <summary>
    ''' Creates an Evolver population with fixed creation arguments, stores its handle in
    ''' OptRunInfo.PopHandle and then calls EvLib.PopTimer on that handle with True.
    ''' </summary>
    Public Shared Sub OptQuest_CreateEvolverPopulationForTimeKeeping(p_Context As RiskContext)
        Dim ePopError As Integer
        Dim lngPopHandle As Integer
        ePopError = EvLib.EvPopCreate(p_Context, _
                                          50, _
                                           1, _
                                          1, _
                                          2, _
                                          0, _
                                          lngPopHandle)
        ' The handle is stored before the error check, so OptRunInfo.PopHandle is overwritten even
        ' when EvPopCreate returns a failure code.
        p_Context.OptRunInfo.PopHandle = lngPopHandle
        ' A non-zero code from EvPopCreate is reported through ThrowEvLibException, naming this
        ' method and the failing library call.
        If ePopError <> 0 Then
            EvLib.ThrowEvLibException(p_Context, _
                     System.Reflection.MethodInfo.GetCurrentMethod.Name, _
                     "EvPopCreate", _
                     ePopError, _
                     False)
        End If

        ' Uses the handle stored in the context rather than the local variable; both hold the same
        ' value at this point.
        EvLib.PopTimer(p_Context, _
                           p_Context.OptRunInfo.PopHandle, _
                           True)
    End Sub

    ''' <summary>
    ''' Fills p_DestinationArray with the values OptQuest assigned to each variable, in the order of
    ''' p_Variables, so the array must already hold at least p_Variables.Count elements. The raw
    ''' values are then rewritten in place by the order manager and then by the grouping manager.
    ''' Each of these runs only when it has groups using its solving method.
    ''' </summary>
    Public Shared Sub OptQuestGetSolutionVariableValues( _
                      ByVal p_Context As RiskContext, _
                      ByVal p_Solution As COptQuestSolution, _
                      ByVal p_Variables As List(Of COptQuestVariable), _
                      ByRef p_DestinationArray() As Double)

        Dim varPosition As Integer

        For varPosition = 0 To p_Variables.Count - 1
            p_DestinationArray(varPosition) = p_Solution.GetVariableValue(p_Variables(varPosition))
        Next

        ' transform back, if we've used the On Order Quantity model, and also we've used the Order Quantity model
        If p_Context.OptRunInfo.OrderManager.ThereAreGroupsWithOrderSolvingMethod Then
            ' When both transforms apply, the order transform sees the raw engine values and the
            ' grouping transform sees its output, so swapping the two calls could change the
            ' result.
            p_Context.OptRunInfo.OrderManager.OptQuest_TransformArrayBeforeWritingToAdjustableCells(p_DestinationArray)
        End If
        If p_Context.OptRunInfo.GroupingManager.ThereAreGroupsWithGroupingSolvingMethod Then
            p_Context.OptRunInfo.GroupingManager.OptQuest_TransformArrayBeforeWritingToAdjustableCells(p_DestinationArray)
        End If

    End Sub

    ''' <summary>
    ''' Reports whether two OptQuest solutions map to identical values. Both solutions go through
    ''' the same extraction and transforms, so solutions whose raw values differ but transform to
    ''' the same numbers compare as equal.
    ''' </summary>
    Public Shared Function OptQuest_SolutionsHaveTheSameVariableValues( _
                              ByVal p_Context As RiskContext, _
                              ByVal p_Solution1 As COptQuestSolution, _
                              ByVal p_Solution2 As COptQuestSolution, _
                              ByVal p_Variables As List(Of COptQuestVariable)) As Boolean

        ' Arrays are sized exactly to the variable count; with no variables both are empty and the
        ' function returns True.
        Dim lstValues1(0 To p_Variables.Count - 1) As Double
        Dim lstValues2(0 To p_Variables.Count - 1) As Double
        OptQuestGetSolutionVariableValues(p_Context, p_Solution1, p_Variables, lstValues1)
        OptQuestGetSolutionVariableValues(p_Context, p_Solution2, p_Variables, lstValues2)

        ' SequenceEqual compares element by element with exact Double equality. Values that differ
        ' in the last bit count as different, while two NaN values count as equal.
        Return (lstValues1.SequenceEqual(lstValues2))

    End Function

    ''' <summary>
    ''' Returns the worst possible objective for the run's goal: negative infinity when maximizing,
    ''' and positive infinity when minimizing or aiming at a target value. Target runs are scored by
    ''' distance from the target, where larger is worse.
    ''' </summary>
    Public Shared Function GetBadObjectiveFunctionValue(ByVal p_Context As RiskContext) As Double
        'get bad objective
        Select Case p_Context.OptRunInfo.RuntimeGoalType
            Case OptimizerGoalType.Maximize
                Return Galvator.DT.Core.DoubleUtil.VB6NegativeInfinity
            Case OptimizerGoalType.Minimize
                Return Galvator.DT.Core.DoubleUtil.VB6PositiveInfinity
            Case OptimizerGoalType.TargetValue
                Return Galvator.DT.Core.DoubleUtil.VB6PositiveInfinity
        End Select
    End Function

    ''' <summary>
    ''' Converts an objective value into what the engine receives. For a target-value goal the
    ''' engine gets the absolute distance from RuntimeTargetValue, so with a target of 100 both 90
    ''' and 110 become 10. Other goals pass the value through unchanged.
    ''' </summary>
    Public Shared Function IfLookingForTargetValueConvertObjectiveFunctionBeforePassingToEngine(ByVal p_Context As RiskContext, _
                                          ByVal p_Value As Double) As Object
        Dim datValue As Object
        With p_Context.OptRunInfo
            If .RuntimeGoalType = OptimizerGoalType.TargetValue Then
                ' Either infinity is mapped to the same positive infinity that
                ' GetBadObjectiveFunctionValue returns for target runs, so such a result is scored
                ' as worst.
                If Galvator.DT.Core.DoubleUtil.IsVB6PositiveInfinity(p_Value) Or _
                    Galvator.DT.Core.DoubleUtil.IsVB6NegativeInfinity(p_Value) Then
                    'this situation arises if there are no valid trials
                    Return Galvator.DT.Core.DoubleUtil.VB6PositiveInfinity
                Else
                    datValue = Math.Abs(p_Value - .RuntimeTargetValue)
                End If
            Else
                datValue = p_Value
            End If
        End With
        Return datValue
    End Function

    ''' <summary>
    ''' Translates every atomic constraint into the form handed to OptQuest: a worksheet formula, a
    ''' lower bound, an upper bound and an optional equal-to value, where NaN marks an absent bound.
    ''' Simple entries bound the constrained cell, or a statistic of it, by the entered values.
    ''' Formula entries become a difference compared with zero, or an IF that yields 1 when
    ''' satisfied. Each result is both cached for the hidden sheet and stored on the constraint
    ''' through OQ_Initialize.
    ''' </summary>
    Public Shared Sub SetUpConstraints_OptQuest(ByVal p_Context As RiskContext)

        Dim sLeft As String = ""
        Dim sOperator As String = ""
        Dim sRight As String = ""
        Dim lngPos As Integer
        Dim enumOp As OptimizerConstraintOperator
        Dim sFormula As String = ""
        Dim datLowBound As Double
        Dim datHighBound As Double
        Dim datEqualTo As Double
        Dim boolLeftArgIsVariable As Boolean
        Dim boolRightArgIsVariable As Boolean
        Dim boolOneSidedBounds As Boolean
        Dim boolUpperSidedBounds As Boolean
        Dim boolHasNonTrivialCellReference As Boolean
        Dim objThisAtomicConstraint As Galvator.Risk.Main.OptAtomicConstraint
        Dim objThisConstraintWriter As ConstraintWriterOQ

        ' With no atomic constraints nothing is resized, cached or written to the hidden sheet.
        If p_Context.OptRunInfo.AtomicConstraintObjects.Count = 0 Then Exit Sub

        ' Sizes the requirements array to one slot per atomic constraint, keeping any existing
        ' entries.
        ReDim Preserve p_Context.OptRunInfo.OptQuestRequirements(0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)
        ' The writer collects one entry per constraint during the loop and writes them all
        ' together after it.
        objThisConstraintWriter = New ConstraintWriterOQ(p_Context.OptRunInfo.AtomicConstraintObjects.Count)

        For lngPos = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            objThisAtomicConstraint = p_Context.OptRunInfo.AtomicConstraintObjects.Item(lngPos)
            With objThisAtomicConstraint
                ' The equal-to value and the strict-bound flags are reset for each constraint. The
                ' equal-to value stays NaN unless an equality without a non-trivial cell reference
                ' sets it.
                datEqualTo = Double.NaN
                boolOneSidedBounds = False
                boolUpperSidedBounds = False

                ' The bound mapping below reads a simple entry as LeftValue leftOper cell
                ' rightOper RightValue. For example, leftOper GreaterOrEqual with LeftValue 10
                ' gives an upper bound of 10.
                If .RuntimeMode = OptimizerConstraintEntryMode.Simple Then

                    Dim rightOper As OptimizerConstraintOperator
                    Dim leftOper As OptimizerConstraintOperator
                    leftOper = .ParentConstraint.SimpleEntry_LeftOperator
                    rightOper = .ParentConstraint.SimpleEntry_RightOperator

                    ' Each flag is taken from the operator on the opposite side.
                    ' boolLeftArgIsVariable is False only when rightOper is ImmediateValue, and
                    ' then only the left operator and value shape the bounds;
                    ' boolRightArgIsVariable mirrors this. When both are True the entry is a
                    ' two-sided range.
                    boolLeftArgIsVariable = (rightOper <> OptimizerConstraintOperator.ImmediateValue)
                    boolRightArgIsVariable = (leftOper <> OptimizerConstraintOperator.ImmediateValue)
                    'in at least one case, we need additional information on whether the function has precedents
                    ' in Excel dependents -- these are the cases where the left arg or the right arg is a variable
                    ' (means it is not an immediate value)
                    If .ParentConstraint.SimpleEntry_StatisticToConstrain = OptimizerStatistic._NotDefined Then
                        ' Without a statistic the formula is just a reference to the constrained
                        ' cell, using an external A1 address that includes the workbook and sheet
                        ' names.
                        sFormula = FormulaUtil.AddEqual(.SimpleEntry_ConstrainedCell.Address(, , Excel.XlReferenceStyle.xlA1, True))
                        ' A cell that does not read as a number counts as a non-trivial reference
                        ' outright. For a numeric cell the answer comes from the constraint's own
                        ' precedent check.
                        If Double.IsNaN(XLRange.CellToDouble(.SimpleEntry_ConstrainedCell, Double.NaN)) Then
                            boolHasNonTrivialCellReference = True
                        Else
                            boolHasNonTrivialCellReference = objThisAtomicConstraint.HasRiskPrecedents_Get()
                        End If
                    Else
                        ' With a statistic, the formula is the statistic function built over the
                        ' constrained cell's external address and the entered parameter.
                        sFormula = FormulaUtil.AddEqual(Galvator.Risk.Main.OptUtilsGeneral.RiskOptCreateFuncFormula(p_Context, _
                                                         .ParentConstraint.SimpleEntry_StatisticToConstrain, _
                                                         .ParentConstraint.SimpleEntry_StatisticParameter, _
                                                         .SimpleEntry_ConstrainedCell.Address(, , Excel.XlReferenceStyle.xlA1, True), _
                                                         False, _
                                                         False))
                        ' Formula entries always take this flag from the precedent check, while
                        ' statistic entries always set it to True.
                        boolHasNonTrivialCellReference = True 'true because we are saying that this statistic evaluation depends on something
                        ' which means that it is not like an "immediate value"
                    End If


                    ' Select Case False runs the inner branch only when boolLeftArgIsVariable is
                    ' False, so the left value alone sets the bounds. Strict operators move the
                    ' bound slightly inward through GetJustBarelySmallerValue or
                    ' GetJustBarelyGreaterValue and set the matching flag. For example, LeftValue
                    ' 10 with Greater gives an upper bound just below 10 and sets
                    ' boolUpperSidedBounds.
                    Select Case False
                        Case boolLeftArgIsVariable
                            Select Case leftOper
                                Case OptimizerConstraintOperator.GreaterOrEqual
                                    datLowBound = Double.NaN
                                    datHighBound = .SimpleEntry_LeftValue
                                Case OptimizerConstraintOperator.Greater
                                    datLowBound = Double.NaN
                                    datHighBound = Galvator.Risk.Main.OptUtilsGeneral.GetJustBarelySmallerValue(.SimpleEntry_LeftValue)
                                    boolUpperSidedBounds = True
                                Case OptimizerConstraintOperator.LessOrEqual
                                    datLowBound = .SimpleEntry_LeftValue
                                    datHighBound = Double.NaN
                                Case OptimizerConstraintOperator.Less
                                    datLowBound = Galvator.Risk.Main.OptUtilsGeneral.GetJustBarelyGreaterValue(.SimpleEntry_LeftValue)
                                    datHighBound = Double.NaN
                                    boolOneSidedBounds = True
                                Case OptimizerConstraintOperator.Equal
                                    ' An equality always pins both bounds to the value. The
                                    ' equal-to value is also set only when the constrained
                                    ' expression has no non-trivial reference.
                                    If boolHasNonTrivialCellReference Then
                                        datLowBound = .SimpleEntry_LeftValue
                                        datHighBound = .SimpleEntry_LeftValue
                                    Else
                                        datLowBound = .SimpleEntry_LeftValue
                                        datHighBound = .SimpleEntry_LeftValue
                                        datEqualTo = .SimpleEntry_LeftValue
                                    End If
                                Case OptimizerConstraintOperator.None
                                    'do nothing
                            End Select
                    End Select

                    ' Mirror of the left case, run only when boolRightArgIsVariable is False. Here
                    ' the cell is on the left of the comparison, so GreaterOrEqual with RightValue
                    ' 5 gives a lower bound of 5.
                    Select Case False
                        Case boolRightArgIsVariable
                            Select Case rightOper
                                Case OptimizerConstraintOperator.GreaterOrEqual
                                    datLowBound = .SimpleEntry_RightValue
                                    datHighBound = Double.NaN
                                Case OptimizerConstraintOperator.Greater
                                    datLowBound = Galvator.Risk.Main.OptUtilsGeneral.GetJustBarelyGreaterValue(.SimpleEntry_RightValue)
                                    datHighBound = Double.NaN
                                    boolOneSidedBounds = True
                                Case OptimizerConstraintOperator.LessOrEqual
                                    datLowBound = Double.NaN
                                    datHighBound = .SimpleEntry_RightValue
                                Case OptimizerConstraintOperator.Less
                                    datLowBound = Double.NaN
                                    datHighBound = Galvator.Risk.Main.OptUtilsGeneral.GetJustBarelySmallerValue(.SimpleEntry_RightValue)
                                    boolUpperSidedBounds = True
                                Case OptimizerConstraintOperator.Equal
                                    If boolHasNonTrivialCellReference Then
                                        datLowBound = .SimpleEntry_RightValue
                                        datHighBound = .SimpleEntry_RightValue
                                    Else
                                        datLowBound = .SimpleEntry_RightValue
                                        datHighBound = .SimpleEntry_RightValue
                                        datEqualTo = .SimpleEntry_RightValue
                                    End If
                                Case OptimizerConstraintOperator.None
                                    'do nothing
                            End Select
                    End Select

                    ' Two-sided range: both operators are real comparisons, so the bounds come
                    ' from both values.
                    If boolLeftArgIsVariable And boolRightArgIsVariable Then
                        ' Equal end values collapse the range to an equality and the operators are
                        ' ignored, so even a strict pair such as 5 < cell < 5 becomes equal to 5.
                        If .SimpleEntry_LeftValue = .SimpleEntry_RightValue Then
                            'treat this as equal to
                            If boolHasNonTrivialCellReference Then
                                datLowBound = .SimpleEntry_RightValue
                                datHighBound = .SimpleEntry_RightValue
                            Else
                                datLowBound = .SimpleEntry_RightValue
                                datHighBound = .SimpleEntry_RightValue
                                datEqualTo = .SimpleEntry_RightValue
                            End If
                        Else
                            ' A descending entry such as 20 >= cell >= 10 takes its lower bound
                            ' from RightValue and its upper bound from LeftValue. Any right
                            ' operator other than GreaterOrEqual is treated as strict.
                            If (leftOper = OptimizerConstraintOperator.GreaterOrEqual) _
                               Or (leftOper = OptimizerConstraintOperator.Greater) Then
                                If rightOper = OptimizerConstraintOperator.GreaterOrEqual Then
                                    datLowBound = .SimpleEntry_RightValue
                                Else
                                    datLowBound = Galvator.Risk.Main.OptUtilsGeneral.GetJustBarelyGreaterValue(.SimpleEntry_RightValue)
                                    boolOneSidedBounds = True
                                End If

                                If leftOper = OptimizerConstraintOperator.GreaterOrEqual Then
                                    datHighBound = .SimpleEntry_LeftValue
                                Else
                                    datHighBound = Galvator.Risk.Main.OptUtilsGeneral.GetJustBarelySmallerValue(.SimpleEntry_LeftValue)
                                    boolUpperSidedBounds = True
                                End If
                            Else
                                ' Otherwise the entry is read as ascending, with the upper bound
                                ' from RightValue and the lower bound from LeftValue. Any operator
                                ' other than LessOrEqual on either side is treated as strict. For
                                ' 10 <= cell < 20 the lower bound is 10 and the upper bound is
                                ' just below 20, with boolUpperSidedBounds set.
                                If rightOper = OptimizerConstraintOperator.LessOrEqual Then
                                    datHighBound = .SimpleEntry_RightValue
                                Else
                                    datHighBound = Galvator.Risk.Main.OptUtilsGeneral.GetJustBarelySmallerValue(.SimpleEntry_RightValue)
                                    boolUpperSidedBounds = True
                                End If

                                If leftOper = OptimizerConstraintOperator.LessOrEqual Then
                                    datLowBound = .SimpleEntry_LeftValue
                                Else
                                    datLowBound = Galvator.Risk.Main.OptUtilsGeneral.GetJustBarelyGreaterValue(.SimpleEntry_LeftValue)
                                    boolOneSidedBounds = True
                                End If
                            End If
                        End If
                    End If

                Else
                    ' Formula entry: SeparateFormula splits the runtime formula into its two sides
                    ' and the comparison operator. If the split fails, the IF form below is used
                    ' instead.
                    If OptUtilsConstraints.SeparateFormula(.RuntimeFormulaUS, sLeft, sRight, enumOp) Then
                        ' Both sides are folded into one difference compared against zero. For
                        ' Less and LessOrEqual it is left minus right; for the other operators it
                        ' is right minus left. So A1 >= 5 becomes =(5)-(A1), which must be at most
                        ' 0. The parentheses keep each side intact when it contains its own
                        ' operators.
                        If (enumOp = OptimizerConstraintOperator.Less) _
                           Or (enumOp = OptimizerConstraintOperator.LessOrEqual) Then
                            sFormula = "=(" & sLeft & ")-(" & sRight & ")"
                        Else
                            sFormula = "=(" & sRight & ")-(" & sLeft & ")"
                        End If
                        boolHasNonTrivialCellReference = objThisAtomicConstraint.HasRiskPrecedents_Get()

                        ' Because of that orientation, every inequality ends up with only an upper
                        ' bound at zero. Inclusive operators use exactly 0, while strict ones use
                        ' a value just below 0 with boolUpperSidedBounds set. Equality pins both
                        ' bounds to 0.
                        Select Case enumOp
                            Case OptimizerConstraintOperator.GreaterOrEqual
                                datLowBound = Double.NaN
                                datHighBound = 0
                            Case OptimizerConstraintOperator.Greater
                                datLowBound = Double.NaN
                                datHighBound = Galvator.Risk.Main.OptUtilsGeneral.GetJustBarelySmallerValue(0)
                                boolUpperSidedBounds = True
                            Case OptimizerConstraintOperator.LessOrEqual
                                datLowBound = Double.NaN
                                datHighBound = 0
                            Case OptimizerConstraintOperator.Less
                                datLowBound = Double.NaN
                                datHighBound = Galvator.Risk.Main.OptUtilsGeneral.GetJustBarelySmallerValue(0)
                                boolUpperSidedBounds = True
                            Case OptimizerConstraintOperator.Equal
                                If boolHasNonTrivialCellReference Then
                                    datLowBound = 0
                                    datHighBound = 0
                                Else
                                    datLowBound = 0
                                    datHighBound = 0
                                    datEqualTo = 0
                                End If
                            Case OptimizerConstraintOperator.None
                                'do nothing
                        End Select
                    Else
                        'this formula can not be separated: create basic "if" formula for this constraint
                        sFormula = "=IF(" & StringUtil.RemoveLeadingString(.ParentConstraint.Formula_FormulaEntryMode(False), "=") & ",1,0)"
                        ' The IF wrapper yields 1 when the whole original formula holds and 0
                        ' otherwise. A lower bound of 1 with no upper bound therefore requires the
                        ' formula to hold, and such constraints are always marked as having a
                        ' non-trivial reference.
                        datLowBound = 1
                        datHighBound = Double.NaN
                        boolHasNonTrivialCellReference = True
                    End If
                End If

                ' The same bounds, formula and equal-to value go to the writer's cache and then to
                ' the constraint object, so the hidden sheet and the constraint agree.
                objThisConstraintWriter.CacheConstraint( _
                                       p_Context, _
                                       objThisAtomicConstraint, _
                                       datLowBound, _
                                       datHighBound, _
                                       sFormula, _
                                       datEqualTo)

                ' The constraint is fetched again by position; it is the same item held in
                ' objThisAtomicConstraint, and it also receives the reference flag and both
                ' strict-bound flags.
                p_Context.OptRunInfo.AtomicConstraintObjects.Item(lngPos).OQ_Initialize( _
                                        boolHasNonTrivialCellReference, _
                                        datLowBound, _
                                        datHighBound, _
                                        datEqualTo, _
                                        boolOneSidedBounds, _
                                        boolUpperSidedBounds)
            End With
        Next lngPos

        ' Writing happens once, after the loop, so the hidden sheet changes only after every
        ' constraint has been processed.
        objThisConstraintWriter.WriteToHiddenSheet(p_Context)

    End Sub

    ''' <summary>
    ''' Asks each atomic constraint's function whether its requirement value matches a linear
    ''' function of the adjustable cell values. p_RequirementValues must be indexed by atomic
    ''' constraint position, with one entry per constraint. The same adjustable values, testing flag
    ''' and optional optimization are passed to every constraint.
    ''' </summary>
    Public Shared Sub TestIfRequirementValuesCorrespondToLinearFunctions( _
                                                                  ByVal p_Context As RiskContext, _
                                                                  ByVal p_AdjustableCellValues() As Double, _
                                                                  ByVal p_RequirementValues() As Double, _
                                                                  ByVal p_TestingDuringOptimization As Boolean, _
                                                                  Optional ByVal p_Optimization As COptQuestOptimization = Nothing)

        Dim i As Integer
        For i = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            p_Context.OptRunInfo.AtomicConstraintObjects.Item(i).TheFunction.OQ_TestIfCellValueCorrespondsToLinearFunction(p_AdjustableCellValues, _
                         p_RequirementValues(i), _
                         p_TestingDuringOptimization, _
                         p_Optimization)

        Next i
    End Sub

    ''' <summary>
    ''' Converts an OptQuest solution ID into the numbering used elsewhere. When the original values
    ''' were forced on the first trial, the ID is shifted by one, so 0 becomes 1 and 4 becomes 5;
    ''' otherwise the ID is returned unchanged.
    ''' </summary>
    Public Shared Function OptQuestSolutionID_To_DtoolsSolutionID(ByVal p_OptQuestSoulutionID As Integer, _
                                                              ByVal p_OQOriginalValuesWereForcedOnFirstTrial As Boolean) As Integer
        'OptQuest Engine Trial IDs start from 0 (zero), while OptTools start from 1
        'moreover, if the original values were forced on first iteration, then there is one additional
        'trial to take into consideration (no offsets here for additional trials, because
        'a TrialRunComplete trial always precedes the first trial)
        If p_OQOriginalValuesWereForcedOnFirstTrial Then 'we need to provide an offset of 1
            OptQuestSolutionID_To_DtoolsSolutionID = p_OptQuestSoulutionID + 1
        Else
            OptQuestSolutionID_To_DtoolsSolutionID = p_OptQuestSoulutionID
        End If
    End Function


    ''' <summary>
    ''' Decides whether the efficient-frontier constrained function must not be treated as linear,
    ''' recording the answer in OQ_DecidedToNotTreatAsLinear. The flag is only ever set to True
    ''' here, never cleared. The checks run in order, so the first matching reason wins and skips
    ''' the later precedent detection.
    ''' </summary>
    Public Shared Sub OptQuest_TestPreconditionsForTreatingEfficientConstraintFunctionAsLinear(ByVal p_Context As RiskContext)
        Dim arrRefHasPrecedents As Array
        Dim boolRefHasPrecedents As Boolean

        ' Once the flag is True nothing below could change it, so the method returns early.
        If p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear Then
            Exit Sub 'already computed once for a simulation
        End If

        ' Any macro other than the finish macro rules out linear treatment straight away.
        If CType(p_Context.OptRunInfo.CurrentOptModel, OptModel).OptimizationSettings.Macro.ThereAreMacrosNotCountingFinishMacro( _
                                                                          p_Context) _
                        Then 'we have a macro, or have chosen to use optlink
            p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear = True
        ElseIf p_Context.OptRunInfo.OQRecipeBudgetCellCount = 0 _
                        Or p_Context.OptRunInfo.OrderManager.ThereAreGroupsWithOrderSolvingMethod _
                        Or p_Context.OptRunInfo.GroupingManager.ThereAreGroupsWithGroupingSolvingMethod Then
            'recipe set has not been sampled: we can not check for precedents
            p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear = True
        ElseIf p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint.SimpleEntry_StatisticToConstrain _
                      <> OptimizerStatistic._NotDefined Then
            'for values, we do not need to check for precedents
            p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear = True
        Else 'we have a formula
            ' Only a formula-based constraint reaches the precedent check, which runs on the
            ' constrained cell or formula held in the hidden sheet.
            arrRefHasPrecedents = Dtools.RiskOptDetectRiskPrecedentsVB( _
                                  p_Context, _
                                  p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).EFCellOrFormulaToConstrain_Internal)
            ' Only the first element of the returned array is read, located through its lower
            ' bound so arrays that do not start at zero are handled. A False result leaves the
            ' flag unchanged.
            boolRefHasPrecedents = CBool(arrRefHasPrecedents.GetValue(arrRefHasPrecedents.GetLowerBound(0)))
            If boolRefHasPrecedents Then
                p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Combines the raw objective with the total soft-constraint penalty so that penalties make a
    ''' result worse for the run's goal. Penalties come from the array when no evaluated solution is
    ''' given, and otherwise from the solution's own penalty column.
    ''' </summary>
    Public Shared Function GetObjectiveFunctionValueWithPenalties(
                                              ByVal p_Context As RiskContext, _
                                              ByVal p_SoftConstraintPenalties() As Double, _
                                              ByVal p_ObjectiveFunctionValueWithoutPenalties As Double, _
                                              Optional ByVal p_EvaluatedSolution As EvaluatedSolution = Nothing) As Double

        Dim datTotalSoftConstraintPenalty As Double
        If p_EvaluatedSolution Is Nothing Then
            datTotalSoftConstraintPenalty = CalculateTotalPenalty( _
                                               p_Context, _
                                               p_SoftConstraintPenalties)
        Else
            datTotalSoftConstraintPenalty = CalculateTotalPenalty_MultiCore( _
                                               p_Context, _
                                               p_EvaluatedSolution)
        End If

        ' An infinite penalty (which includes the one produced when any soft penalty is NaN) or an
        ' infinite objective returns the goal's worst value instead of doing arithmetic on
        ' infinities.
        If Galvator.DT.Core.DoubleUtil.IsVB6PositiveInfinity(datTotalSoftConstraintPenalty) Or _
            Galvator.DT.Core.DoubleUtil.IsVB6NegativeInfinity(datTotalSoftConstraintPenalty) Or _
            Galvator.DT.Core.DoubleUtil.IsVB6PositiveInfinity(p_ObjectiveFunctionValueWithoutPenalties) Or _
            Galvator.DT.Core.DoubleUtil.IsVB6NegativeInfinity(p_ObjectiveFunctionValueWithoutPenalties) _
          Then
            Return GetBadObjectiveFunctionValue(p_Context)
        Else
            With p_Context.OptRunInfo
                ' Maximizing subtracts the penalty and minimizing adds it, so objective 50 with
                ' penalty 3 gives 47 and 53 respectively.
                Select Case .RuntimeGoalType
                    Case OptimizerGoalType.Maximize
                        Return p_ObjectiveFunctionValueWithoutPenalties - datTotalSoftConstraintPenalty
                    Case OptimizerGoalType.Minimize
                        Return p_ObjectiveFunctionValueWithoutPenalties + datTotalSoftConstraintPenalty
                    Case OptimizerGoalType.TargetValue
                        ' For a target goal the penalty pushes the raw value away from the target.
                        ' With target 100 and penalty 5, 110 becomes 115 and 90 becomes 85. A
                        ' value exactly at the target is reduced.
                        If p_ObjectiveFunctionValueWithoutPenalties > .RuntimeTargetValue Then
                            Return p_ObjectiveFunctionValueWithoutPenalties + datTotalSoftConstraintPenalty
                        Else
                            Return p_ObjectiveFunctionValueWithoutPenalties - datTotalSoftConstraintPenalty
                        End If
                End Select
            End With
        End If
    End Function

    ''' <summary>
    ''' Sums the penalties of soft constraints only, reading p_SoftConstraintPenalties at each
    ''' atomic constraint's position. The array must therefore cover every position, even though
    ''' hard-constraint entries are ignored. The result starts at 0 and stays 0 when
    ''' AtomicConstraintSoftCount is 0, in which case the array is never read.
    ''' </summary>
    Public Shared Function CalculateTotalPenalty(ByVal p_Context As RiskContext, _
                                                   ByVal p_SoftConstraintPenalties() As Double) As Double
        Dim intPos As Integer

        If p_Context.OptRunInfo.AtomicConstraintSoftCount <> 0 Then
            For intPos = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                If p_Context.OptRunInfo.AtomicConstraintObjects.Item( _
                        intPos).ParentConstraint.ConstraintType = _
                               OptimizerConstraintType.Soft Then

                    ' A NaN penalty for any soft constraint leaves no usable total, so the result
                    ' becomes positive infinity and the loop stops immediately.
                    If Double.IsNaN(p_SoftConstraintPenalties(intPos)) Then
                        CalculateTotalPenalty = Galvator.DT.Core.DoubleUtil.VB6PositiveInfinity
                        GoTo exitfunction
                    End If


                    ' Penalties accumulate in the function's own return value, which begins at 0.
                    CalculateTotalPenalty = CalculateTotalPenalty + p_SoftConstraintPenalties(intPos)
                End If
            Next intPos
        End If
exitfunction:
    End Function

    ''' <summary>
    ''' Same summation as CalculateTotalPenalty, but the penalties are read from the
    ''' SoftConstraintPenalty column of p_EvaluatedSolution. Although the parameter is optional, a
    ''' solution must be supplied whenever soft constraints exist, because it is read before the
    ''' loop. GetObjectiveFunctionValueWithPenalties calls this only with a solution.
    ''' </summary>
    Public Shared Function CalculateTotalPenalty_MultiCore(ByVal p_Context As RiskContext, _
                                                         Optional ByVal p_EvaluatedSolution As EvaluatedSolution = Nothing) As Double
        Dim intPos As Integer
        Dim arrPenalties() As Double = Nothing
        If p_Context.OptRunInfo.AtomicConstraintSoftCount <> 0 Then
            p_EvaluatedSolution.GetConstraintValues(OptimizerOQConstraintTempColumn.SoftConstraintPenalty, arrPenalties)
            For intPos = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                If p_Context.OptRunInfo.AtomicConstraintObjects.Item( _
                    intPos).ParentConstraint.ConstraintType = _
                               OptimizerConstraintType.Soft Then

                    ' Same rule as the single-core version: a NaN for a soft constraint yields
                    ' positive infinity at once.
                    If Double.IsNaN(arrPenalties(intPos)) Then
                        CalculateTotalPenalty_MultiCore = Galvator.DT.Core.DoubleUtil.VB6PositiveInfinity
                        Exit Function
                    End If
                    CalculateTotalPenalty_MultiCore = CalculateTotalPenalty_MultiCore + arrPenalties(intPos)
                End If
            Next intPos
        End If
    End Function

    ''' <summary>
    ''' Copies the soft-constraint penalty column of the evaluated solution into
    ''' p_OQSoftConstrainPenalties. With no soft constraints the caller's array is left as it was,
    ''' so it is not refreshed in that case.
    ''' </summary>
    Public Shared Sub ReadSoftConstraintPenalties_MultiCore(ByVal p_Context As RiskContext, _
                                                         ByVal p_EvaluatedSolution As EvaluatedSolution, _
                                                         ByRef p_OQSoftConstrainPenalties() As Double)

        If p_Context.OptRunInfo.AtomicConstraintSoftCount <> 0 Then
            p_EvaluatedSolution.GetConstraintValues(OptimizerOQConstraintTempColumn.SoftConstraintPenalty, p_OQSoftConstrainPenalties)
        End If

    End Sub

End Class
