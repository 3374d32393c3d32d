Option Explicit On
Option Strict On
Partial Public Class OptEFRunInfo
    Public TheEFConstraint As OptConstraintInMemory
    Private m_Context As RiskContext
    'part of Optimization.RunInfo

    'Any additional (non-OptQuest) information needed to run the in-Excel optimization

    Public EFOperator_Cached As OptimizerConstraintOperator 'the operator used by the EF constraint

    'EFCollectionOfConstrainingValues_OptimizationOrder accumulates the values of the constraining value
    'i.e., those used for the constrained function in an EF constraint
    'These two are the same thing. _Initial starts out with all constraining values,
    'and may be reduced in number based upon the values of hard constraints. _Final
    'is the list of Constraining Values.
    Public EFCollectionOfConstrainingValues_OptimizationOrder_Initial As New List(Of Double)
    Public EFCollectionOfConstrainingValues_OptimizationOrder_Final As New List(Of Double)

    Public EFConstrainedCellOrFormula_Cached As Microsoft.Office.Interop.Excel.Range 'Cached to avoid looking up the XL wb Range for it multiple times
    Public EFConstrainedItem As OptEFConstrainedItem

    Public EFConstraintLinear As com.opttek.optquest.COptQuestStringConstraint 'Constraint on the engine's internal address for the constrained cell (function)
    Public EFUserControlledVariable As com.opttek.optquest.COptQuestUserControlledVariable 'The engine's internal User Controlled Variable for an investigated constraining value
    Public EFConstraintNonLinear As com.opttek.optquest.COptQuestStringConstraint 'Constraint on the engine's variable for the investigated constraining value

    Public EFConstrainedCellValue As Double
    Public EFNumOptimizationUnderWay As Integer
    Public EFNumPassUnderWay As Integer
    Public EFCurrentConstrainingValueIndex As Integer 'the index of the constraining value for which we are now optimizing
    'index into the EFCollectionOfConstrainingValues_OptimizationOrder_Final list

    Public EFCurrentConstrainingValue As Double 'the value of the constraining value for which we are now optimizing
    Public EFNumTrialsPerOptimizationInCurrentPass As Integer
    Public EFNumCompletedOptimizations As Integer
    Public EFNumTrialUnderWay As Integer
    Public EFNumEvaluatedTrials As Integer
    Public EFNumCompletedTrials As Integer 'Contains the number of trials plus the number of preliminary evaluations
    Public EFConstrainedCellValuesTreatedAsDates As Boolean
    Public EFConstrainedCellNumberFormatter As Galvator.DT.XLUtil.OptimizationNumberFormatter = Nothing
    Public EFConstrainedCellNumberFormatForReporting As String = ""
    Public EFConstrainedCellNumberFormatForReporting_ShortIfDate As String = ""
    Public EFConstrainedCellNumberFormatForReportingIsLocal As Boolean
    Public EFConstrainedCellNumberFormatForReporting_ShortIfDate_ForcedEnglish As String = ""
    'Mapping from the constraining value to its index within...Final array
    Private EFCollectionOfConstrainingValuesFinal_ValueToIndex As New Dictionary(Of Double, Integer)
    Private m_LastBestPerConstrainingValue() As Double 'The best objective function value encountered so far, for each constraining value
    Private m_NumTrialsOnWhichAllConstraintsMet() As Integer 'The number of evaluated trials for this EF constraint, by index of the constraining value
    Private m_ReasonIndividualOptimizationStopped() As OptimizerStopReason
    Private m_IndividualOptimizationTimeInSeconds() As Double
    Private m_EFProgressCheckers() As OptProgressChecker

    ''' <summary>
    ''' Constraining values are queued in optimization order. For GreaterOrEqual they run last
    ''' to first, otherwise first to last. With three values, GreaterOrEqual visits stored
    ''' indices 2, 1, 0 and the other operators visit 0, 1, 2.
    ''' </summary>
    Sub New(ByVal p_Parent As OptModelInMemory, ByVal p_ModelInWorkbook As OptModelInWorkbook)
        Dim l_ConstrainingValueIndex As Integer
        Dim l_Formula As String = ""
        m_Context = p_Parent.Context
        TheEFConstraint = CType(p_Parent.Constraints.GetEfficientFrontierConstraint, OptConstraintInMemory)
        EFOperator_Cached = TheEFConstraint.SimpleEntry_RightOperator
        EFConstrainedCellOrFormula_Cached = p_ModelInWorkbook(True).EFCellOrFormulaToConstrain_Internal
        For l_ConstrainingValueIndexIncrementally As Integer = 1 To TheEFConstraint.EF_ConstrainingValues.Count
            If EFOperator_Cached = OptimizerConstraintOperator.GreaterOrEqual Then
                l_ConstrainingValueIndex = TheEFConstraint.EF_ConstrainingValues.Count - l_ConstrainingValueIndexIncrementally
            Else
                l_ConstrainingValueIndex = l_ConstrainingValueIndexIncrementally - 1
            End If
            EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Add(TheEFConstraint.EF_ConstrainingValues.Item(l_ConstrainingValueIndex))
            EFCollectionOfConstrainingValues_OptimizationOrder_Final.Add(TheEFConstraint.EF_ConstrainingValues.Item(l_ConstrainingValueIndex))
            ' Dictionary.Add throws on a key already present, so duplicate constraining values
            ' make construction fail. The stored index is the position in the constraint's own
            ' list, not in optimization order.
            Me.EFCollectionOfConstrainingValuesFinal_ValueToIndex.Add(TheEFConstraint.EF_ConstrainingValues.Item(l_ConstrainingValueIndex), l_ConstrainingValueIndex)
        Next
        ' Sizing happens after both lists are filled, so every per-value array has one slot
        ' per constraining value.
        InitializeArrays(TheEFConstraint.EF_ConstrainingValues.Count)

        'Modify the constrained formula to link it to the TheEFConstraint settings
        l_Formula = OptUtilsGeneral.RiskOptCreateFuncFormula(m_Context, TheEFConstraint.SimpleEntry_StatisticToConstrain, TheEFConstraint.SimpleEntry_StatisticParameter, TheEFConstraint.SimpleEntry_ConstrainedRange.Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True), False, False)
        ' The constrained cell's formula is overwritten here to evaluate the EF constraint's
        ' statistic on its constrained range.
        m_Context.OptRunInfo.ModelInWorkbook(True).EFCellOrFormulaToConstrain_Internal.Formula = DT.XLUtil.FormulaUtil.AddEqual(l_Formula)
    End Sub

    ''' <summary>
    ''' Resets all per-value state. Bests go back to NaN and counts to zero, and progress
    ''' checkers are rebuilt, so previous history is discarded.
    ''' </summary>
    Private Sub InitializeArrays(ByVal p_Length As Integer)
        ReDim m_LastBestPerConstrainingValue(p_Length - 1)
        For l_Index As Integer = 0 To p_Length - 1
            ' NaN means no best found yet. NewObjectiveFunctionValueIsBetter treats it as
            ' beaten by any non-NaN value.
            m_LastBestPerConstrainingValue(l_Index) = Double.NaN
        Next l_Index
        ReDim m_ReasonIndividualOptimizationStopped(p_Length - 1)
        ReDim m_IndividualOptimizationTimeInSeconds(p_Length - 1)
        ReDim m_NumTrialsOnWhichAllConstraintsMet(p_Length - 1)
        With m_Context.OptRunInfo.CurrentOptModel
            If .OptimizationSettings.EfficientFrontierRuntime.EFProgressStoppingConditionEnabled Then
                ' Checkers exist only while the progress condition is enabled. Code that
                ' indexes them must check the same setting first.
                ReDim m_EFProgressCheckers(p_Length - 1)
                For l_ConstrainingValueIndex As Integer = 0 To p_Length - 1
                    ' The max-change setting is divided by 100 before it is passed on, so a
                    ' setting of 5 arrives as 0.05.
                    m_EFProgressCheckers(l_ConstrainingValueIndex) = New OptProgressChecker(
                        m_Context,
                        .Goal.GoalType,
                        .Goal.TargetValue,
                        .OptimizationSettings.EfficientFrontierRuntime.EFProgressTrialCount,
                        .OptimizationSettings.EfficientFrontierRuntime.EFProgressMaxChange / 100,
                        .OptimizationSettings.EfficientFrontierRuntime.EFProgressMaxChangeIsPercent)
                Next l_ConstrainingValueIndex
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when every constraining value's checker reports insufficient progress.
    ''' Returns False when the condition is disabled or any error occurs. With the condition
    ''' enabled and an empty list, it returns True.
    ''' </summary>
    Public Function UpdateProgressCheckersWithBestValuesAndTellIfProgressStoppingConditionMet() As Boolean
        On Error GoTo err_Renamed
        If m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime.EFProgressStoppingConditionEnabled Then
            UpdateProgressCheckersWithBestValuesAndTellIfProgressStoppingConditionMet = True
            For l_ConstrainingValueIndexIncrementally As Integer = 0 To EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1
                ' This uses And rather than AndAlso, so every checker still receives its
                ' current best after an earlier one has returned False. Each checker's history
                ' therefore stays complete.
                UpdateProgressCheckersWithBestValuesAndTellIfProgressStoppingConditionMet = UpdateProgressCheckersWithBestValuesAndTellIfProgressStoppingConditionMet And
                    m_EFProgressCheckers(l_ConstrainingValueIndexIncrementally).PassCurrentBestValueAndTellIfInsufficientProgressMade(
                    m_LastBestPerConstrainingValue(l_ConstrainingValueIndexIncrementally))
            Next l_ConstrainingValueIndexIncrementally
        End If

' The normal path also falls through to here. Err.Number is zero then and the result is kept.
err_Renamed:
        If Err.Number <> 0 Then
            UpdateProgressCheckersWithBestValuesAndTellIfProgressStoppingConditionMet = False
        End If
    End Function

    ''' <summary>
    ''' p_FirstFeasibleConstrainingValueIndex is a zero-based index into the _Initial list.
    ''' Entries before it are dropped. With 5 initial values and index 2, entries 2, 3 and 4
    ''' remain. An index equal to the count leaves the list empty.
    ''' </summary>
    Public Sub ModifyFinalCollectionOfConstrainingValues(ByVal p_FirstFeasibleConstrainingValueIndex As Integer)
        EFCollectionOfConstrainingValues_OptimizationOrder_Final = New List(Of Double)
        EFCollectionOfConstrainingValuesFinal_ValueToIndex = New Dictionary(Of Double, Integer)
        Dim l_Current As Double
        For l_IndexFinalIncrementally As Integer = 1 To EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - p_FirstFeasibleConstrainingValueIndex
            l_Current = EFCollectionOfConstrainingValues_OptimizationOrder_Initial(p_FirstFeasibleConstrainingValueIndex + l_IndexFinalIncrementally - 1)
            EFCollectionOfConstrainingValues_OptimizationOrder_Final.Add(l_Current)
            ' The position stored for each value here counts from 1.
            EFCollectionOfConstrainingValuesFinal_ValueToIndex.Add(l_Current, l_IndexFinalIncrementally)
        Next l_IndexFinalIncrementally
        ' Rebuilding the arrays clears all bests, counts and checker history gathered before
        ' the list was cut.
        InitializeArrays(EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count)
    End Sub

    ''' <summary>
    ''' A single trial can improve the best of several constraining values at once. It returns
    ''' True only when the best for EFCurrentConstrainingValueIndex improved. A trial that
    ''' merely meets the constraint without a new best returns False.
    ''' </summary>
    Public Function ProcessValueOfConstrainedCellInRelationToDifferentConstrainingValues(ByVal p_ConstrainedCellValue As Double, ByVal p_CurrentObjectiveFunctionValueToPassToOptQuest As Double, ByRef p_IndicesOfConstrainingValuesForWhichWeGotNewBest() As Integer) As Boolean
        'Looks at results from a single engine optimization trial using trial inputs Xi to see what it can
        'say about the trial's input(s) for various values of the constraining value

        'Set the return values' default values
        Dim l_ConstrainedValueMeetsEFConstraint As Boolean
        ' This stays Nothing when no constraining value got a new best, so callers must check
        ' it before indexing.
        p_IndicesOfConstrainingValuesForWhichWeGotNewBest = Nothing

        Dim l_IndexOfConstrainingValue As Integer
        'the index of the member of EFCollectionOfConstrainingValues_OptimizationOrder_Final currently used for the constraining value

        'We will see what this solution tells us about how well the engine optimized the other constraining values
        If OptUtilsConstraints.NumHardConstraintsThatAreNotMetOnCurrentTrial(m_Context) = 0 AndAlso Not Double.IsNaN(p_ConstrainedCellValue) Then
            'Only deal with the trial solution if it satisfies all the hard constraints; otherwise it's unusable
            Dim l_NumIndicesAdded As Integer
            'We look at each member of the array successively, investigating which other trials might be stored with respect to that other member
            For l_IndexOfConstrainingValue = 0 To EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1
                If ConstrainedValueMeetsEFConstraint(p_ConstrainedValue:=p_ConstrainedCellValue, p_IndexOfConstrainingValue:=l_IndexOfConstrainingValue) Then
                    'The trial's input Xi meets the constraint for the current constraining value
                    m_NumTrialsOnWhichAllConstraintsMet(l_IndexOfConstrainingValue) += 1
                    If NewObjectiveFunctionValueIsBetter(p_IndexOfConstrainingValue:=l_IndexOfConstrainingValue, p_CurrentObjectiveFunctionValueToPassToOptQuest:=p_CurrentObjectiveFunctionValueToPassToOptQuest) Then
                        'the current input's objective function is better than kept for this constraining value
                        m_LastBestPerConstrainingValue(l_IndexOfConstrainingValue) = p_CurrentObjectiveFunctionValueToPassToOptQuest
                        l_NumIndicesAdded += 1
                        ' The array grows by one per new best. It holds positions in the
                        ' _Final list, in ascending order.
                        ReDim Preserve p_IndicesOfConstrainingValuesForWhichWeGotNewBest(l_NumIndicesAdded - 1)
                        p_IndicesOfConstrainingValuesForWhichWeGotNewBest(l_NumIndicesAdded - 1) = l_IndexOfConstrainingValue

                        'We may also be using this trial input to serve as the argument of a new solution that meets another constraint
                        If l_IndexOfConstrainingValue = EFCurrentConstrainingValueIndex Then
                            l_ConstrainedValueMeetsEFConstraint = True
                        End If
                    End If
                End If
            Next l_IndexOfConstrainingValue
        End If
        Return l_ConstrainedValueMeetsEFConstraint
    End Function

    ''' <summary>
    ''' A NaN objective value is never better, so the function returns False by default.
    ''' Comparisons are strict, so a tie keeps the earlier best.
    ''' </summary>
    Private Function NewObjectiveFunctionValueIsBetter(ByVal p_IndexOfConstrainingValue As Integer, ByVal p_CurrentObjectiveFunctionValueToPassToOptQuest As Double) As Boolean
        If Not Double.IsNaN(p_CurrentObjectiveFunctionValueToPassToOptQuest) Then
            If Double.IsNaN(m_LastBestPerConstrainingValue(p_IndexOfConstrainingValue)) Then
                NewObjectiveFunctionValueIsBetter = True
            Else
                Select Case m_Context.OptRunInfo.RuntimeGoalType
                    Case OptimizerGoalType.Maximize
                        NewObjectiveFunctionValueIsBetter = p_CurrentObjectiveFunctionValueToPassToOptQuest > m_LastBestPerConstrainingValue(p_IndexOfConstrainingValue)
                    Case OptimizerGoalType.Minimize
                        NewObjectiveFunctionValueIsBetter = p_CurrentObjectiveFunctionValueToPassToOptQuest < m_LastBestPerConstrainingValue(p_IndexOfConstrainingValue)
                    Case OptimizerGoalType.TargetValue
                        ' For TargetValue, a smaller passed value counts as better, exactly as
                        ' with Minimize.
                        NewObjectiveFunctionValueIsBetter = p_CurrentObjectiveFunctionValueToPassToOptQuest < m_LastBestPerConstrainingValue(p_IndexOfConstrainingValue)
                    Case Else
                        Throw New DT.Core.PalException("NewObjectiveFunctionValueIsBetter: enumeration value not recognized")
                End Select
            End If
        End If
    End Function

    Private Function ConstrainedValueMeetsEFConstraint(ByVal p_ConstrainedValue As Double, ByVal p_IndexOfConstrainingValue As Integer) As Boolean 'Returns true if p_ConstrainedValue meets the constraining value referenced by p_IndexOfConstrainingValue
        ' The tolerance applies only when EFConstraintLinear is set; otherwise it stays 0.
        Dim l_StringConstraintPrecision As Double
        If Not EFConstraintLinear Is Nothing Then
            l_StringConstraintPrecision = EFConstrainedItem.ConstraintPrecision
        End If

        'Skip if data aren't valid
        If Not Double.IsNaN(p_ConstrainedValue) Then
            Select Case EFOperator_Cached
                Case OptimizerConstraintOperator.LessOrEqual
                    ' The tolerance widens the bound. With a constraining value of 100 and
                    ' precision 0.5, a constrained value of 100.4 meets LessOrEqual.
                    ConstrainedValueMeetsEFConstraint = p_ConstrainedValue <= EFCollectionOfConstrainingValues_OptimizationOrder_Final(p_IndexOfConstrainingValue) + l_StringConstraintPrecision
                Case OptimizerConstraintOperator.GreaterOrEqual
                    ConstrainedValueMeetsEFConstraint = p_ConstrainedValue >= EFCollectionOfConstrainingValues_OptimizationOrder_Final(p_IndexOfConstrainingValue) - l_StringConstraintPrecision
                Case OptimizerConstraintOperator.Equal
                    If Not EFConstraintLinear Is Nothing Then
                        ConstrainedValueMeetsEFConstraint = (p_ConstrainedValue <= EFCollectionOfConstrainingValues_OptimizationOrder_Final(p_IndexOfConstrainingValue) + l_StringConstraintPrecision) And
                            (p_ConstrainedValue >= EFCollectionOfConstrainingValues_OptimizationOrder_Final(p_IndexOfConstrainingValue) - l_StringConstraintPrecision)
                    Else
                        ' Without a linear constraint, Equal requires exact floating-point
                        ' equality.
                        ConstrainedValueMeetsEFConstraint = (p_ConstrainedValue = EFCollectionOfConstrainingValues_OptimizationOrder_Final(p_IndexOfConstrainingValue))
                    End If
                Case Else
                    Throw New DT.Core.PalException("ConstrainedValueMeetsEFConstraint, value not on list of enumerated values.")
            End Select
        End If
    End Function

    ''' <summary>
    ''' The index is a position in the _Final list, not in the constraint's own list of values.
    ''' </summary>
    Default Public Property [NumTrialsOnWhichAllConstraintsMet](ByVal p_ConstrainingValueIndex As Integer) As Integer
        Get
            Return m_NumTrialsOnWhichAllConstraintsMet(p_ConstrainingValueIndex)
        End Get
        Set(ByVal Value As Integer)
            m_NumTrialsOnWhichAllConstraintsMet(p_ConstrainingValueIndex) = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns False when no constraining value is met, including when the list is empty.
    ''' </summary>
    Public Function ConstrainedValueMeetsSomeEFConstraint(ByVal p_ConstrainedValue As Double) As Boolean
        For l_ConstrainingValueIndex As Integer = 0 To EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1
            If ConstrainedValueMeetsEFConstraint(p_ConstrainedValue, l_ConstrainingValueIndex) Then
                Return True
            End If
        Next l_ConstrainingValueIndex
    End Function

End Class
