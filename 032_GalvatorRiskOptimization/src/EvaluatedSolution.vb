' Holds one candidate solution's simulation results as fetched from Dtools and turns them into the
' numbers that the OptQuest engine and the log need. An instance is built around an OptQuest
' solution, whose iteration is mapped to a Dtools trial ID. CallRiskOptMultiCoreGetRunResults must
' then return True before the value properties are read, because they index the array it fills.
' That array holds the objective at index 0, goal statistics after it, per-constraint columns from
' index 4 or 5, and the stopping-condition flag last. EvaluatedSolutions buffers finished
' instances keyed by trial ID and hands them back strictly in trial order.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Progress
Imports Galvator.Risk.Main
Imports com.opttek.optquest

Public Class EvaluatedSolution

    Private m_Context As Main.RiskContext
    Private m_OptQuestServer As OptQuestServer
    Private m_Solution As COptQuestSolution
    ''' <summary>
    ''' Dtools trial ID, derived once in the constructor; it keys EvaluatedSolutions and is compared
    ''' with the model's trial count to decide when the watcher is updated.
    ''' </summary>
    Private m_SolutionID_Dtools As Integer
    ''' <summary>
    ''' Filled only through CallRiskOptMultiCoreGetRunResults; every value property and
    ''' GetConstraintValues reads from it.
    ''' </summary>
    Private m_ReturnedValues As Double()
    Private m_NumIters As Integer
    Private m_SimStartTime As Double
    Private m_SimEndTime As Double
    ''' <summary>
    ''' Number of slots each atomic constraint takes in the returned array; left at 0 when there are
    ''' no constraints, where GetConstraintValues loops zero times anyway.
    ''' </summary>
    Private m_TempConstraintRangeColumnCount As Integer
    Private m_RequirementsEvaluateToError As Boolean
    ''' <summary>
    ''' Both arrays are sized to the constraint count in ReadConstraintValues; the log copy keeps
    ''' NaN for errors while the OptQuest copy gets a constraint-specific bad value.
    ''' </summary>
    Private m_RequirementValuesToSendToLog() As Double
    Private m_RequirementValuesToPassToOptQuest() As Double

    Public Sub New(
     ByVal p_Context As Main.RiskContext,
     ByVal p_OptQuestServer As OptQuestServer,
     ByVal p_Solution As COptQuestSolution)

        m_Context = p_Context
        m_OptQuestServer = p_OptQuestServer
        m_Solution = p_Solution
        ' The mapping also takes account of whether original values were forced on the first
        ' trial.
        m_SolutionID_Dtools = OptQuestUtils.OptQuestSolutionID_To_DtoolsSolutionID(Me.SolutionID_OptQuest, m_Context.OptRunInfo.OQOriginalValuesWereForcedOnFirstTrial)
        If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
            m_TempConstraintRangeColumnCount = m_Context.OptRunInfo.OQTempConstraintRange_ColumnCount
        End If

    End Sub

    Friend Function CallRiskOptMultiCoreGetRunResults() As Boolean

        Dim SolutionIsValid As Boolean
        ' Fills the result array, iteration count and simulation times for this trial; a False
        ' validity flag makes MulticoreManager keep the solution in flight and poll it again.
        Dtools.RiskOptMultiCoreGetRunResults(m_Context, Me.solutionID_Dtools, SolutionIsValid, m_ReturnedValues, m_NumIters, m_SimStartTime, m_SimEndTime) 'SolutionIsValid is the ByRef win.
        If SolutionIsValid AndAlso m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(m_ReturnedValues,
                                                                   "m_ReturnedValues (values returned Byte RiskOptMultiCoreGetRunResults)", 100)  'the 100 is arbitrary since only 5 values are returned
        ' A negative count is clamped to 0 so the comparison below and the watcher see no negative
        ' iteration number.
        If m_NumIters < 0 Then m_NumIters = 0
        ' Only the trial right after the last recorded one updates the watcher, e.g. with 7
        ' recorded trials trial 8 does; for the very first trial (0 recorded) it also needs
        ' iterations above 0 before it is shown.
        If Me.solutionID_Dtools = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials + 1 AndAlso
         (m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials > 0 Or
         m_NumIters > 0) Then
            'if new trial returned or iterations there are set for initial trial gives the number of iterations to display in watcher
            OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations = m_NumIters
            OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials + 1
        End If
        ' Constraint slots are read only from a valid result, and only when the model has atomic
        ' constraints.
        If SolutionIsValid And m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call CallRiskOptMultiCoreGetRunResults.ReadConstraintValues", False)
            Me.ReadConstraintValues()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("CallRiskOptMultiCoreGetRunResults.ReadConstraintValues returned", False)
        End If
        Return SolutionIsValid

    End Function

    ''' <summary>
    ''' Splits the final requirement values into the copy handed to OptQuest and the copy logged,
    ''' and records whether any constraint evaluated to an Excel error.
    ''' </summary>
    Private Sub ReadConstraintValues()

        Dim l_ConstraintValues() As Double = Nothing
        ReDim m_RequirementValuesToPassToOptQuest(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)
        ReDim m_RequirementValuesToSendToLog(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)
        Me.GetConstraintValues(OptimizerOQConstraintTempColumn.RequirementValueFinal, l_ConstraintValues) 'this method uses the config of the adjustable cells in the model to find the return values from Dtools
        ' Reset before the loop so the flag reflects this read alone.
        m_RequirementsEvaluateToError = False
        'OK, we add all the idiosyncracies associated with each atomic constraints requirement value here...
        Dim l_AtomicConstraintObject As OptAtomicConstraint
        For l_AtomicConstraintIndex As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            l_AtomicConstraintObject = m_Context.OptRunInfo.AtomicConstraintObjects(l_AtomicConstraintIndex)
            ' NaN marks a requirement that evaluated to an Excel error; OptQuest gets the
            ' constraint's bad value instead, while the log keeps NaN so the error stays visible.
            If Double.IsNaN(l_ConstraintValues(l_AtomicConstraintIndex)) Then
                'if the requirement value evaluates as an Excel error (ex #DIV/0!)
                m_RequirementValuesToPassToOptQuest(l_AtomicConstraintIndex) = l_AtomicConstraintObject.OQ_GetBadRequirementValue
                m_RequirementValuesToSendToLog(l_AtomicConstraintIndex) = Double.NaN
                m_RequirementsEvaluateToError = True
            Else
                m_RequirementValuesToPassToOptQuest(l_AtomicConstraintIndex) = l_ConstraintValues(l_AtomicConstraintIndex)
                m_RequirementValuesToSendToLog(l_AtomicConstraintIndex) = l_ConstraintValues(l_AtomicConstraintIndex)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Meaningful only after ReadConstraintValues has run, i.e. after a valid result with at least
    ''' one constraint.
    ''' </summary>
    Friend Function GetRequirementValueToPassToOptQuest(ByVal p_AtomicConstraintIndex As Integer) As Double

        Return m_RequirementValuesToPassToOptQuest(p_AtomicConstraintIndex)

    End Function

    Friend Sub GetRequirementValuesToSendToLog(ByRef p_RequirementValuesToSendToLog() As Double)

        ' A clone is handed out so callers cannot alter the stored log values.
        p_RequirementValuesToSendToLog = CType(m_RequirementValuesToSendToLog.Clone, Double())

    End Sub

    Friend ReadOnly Property RequirementsEvaluateToError As Boolean
        Get
            Return m_RequirementsEvaluateToError
        End Get
    End Property

    Friend ReadOnly Property ObjectiveFunctionValue As Double
        Get
            Return m_ReturnedValues(0)
        End Get
    End Property

    ''' <summary>
    ''' The stopping-condition flag is the last element of the returned array; any non-zero value
    ''' reads as True.
    ''' </summary>
    Friend ReadOnly Property FormulaInFormulaStoppingCondition_Value As Boolean
        Get
            'Peforms the FIFSC function with the updated cell values
            Return m_ReturnedValues(UBound(m_ReturnedValues)) <> 0
        End Get
    End Property

    Friend ReadOnly Property EFConstrainedCellValue As Double
        Get
            Return m_ReturnedValues(1)    'used only by Evolutionary Finance optimizations
        End Get
    End Property

    ''' <summary>
    ''' Returns NaN only when the caller asks for it and marks the solution invalid; otherwise the
    ''' raw objective at index 0.
    ''' </summary>
    Friend ReadOnly Property ObjectiveFunctionValueWithoutPenaltiesAsDouble(
                                ByVal p_NaNIfSolutionInvalid As Boolean, ByVal p_SolutionIsValid As Boolean) As Double
        Get
            If p_NaNIfSolutionInvalid AndAlso Not p_SolutionIsValid Then Return Double.NaN
            Return Me.ObjectiveFunctionValue
        End Get
    End Property

    Friend ReadOnly Property ObjectiveFunctionValueWithPenaltiesAsDouble(
                     ByVal p_NaNIfSolutionInvalid As Boolean, ByVal p_SolutionIsValid As Boolean) As Double
        'does not apply to unconstrained or EF optimizations
        Get
            ' A NaN from the unpenalized value passes straight through so no penalty is computed
            ' for it.
            Dim l_TempValue As Double = Me.ObjectiveFunctionValueWithoutPenaltiesAsDouble(p_NaNIfSolutionInvalid, p_SolutionIsValid)
            If Not Double.IsNaN(l_TempValue) Then
                Return OptQuestUtils.GetObjectiveFunctionValueWithPenalties(m_Context, Nothing,
                                l_TempValue, Me)
            Else
                Return Double.NaN
            End If
        End Get
    End Property

    ''' <summary>
    ''' Always treats the solution as valid; a NaN objective is replaced by the engine's bad
    ''' objective value, and otherwise the value may be converted when a target value is sought.
    ''' </summary>
    Friend ReadOnly Property ObjectiveFunctionValueWithPenaltiesToPassToOptQuestAsDouble As Double
        Get
            Dim l_TempValue As Double = Me.ObjectiveFunctionValueWithPenaltiesAsDouble(False, True)
            If Double.IsNaN(l_TempValue) Then
                Return OptQuestUtils.GetBadObjectiveFunctionValue(m_Context)
            Else
                Return OptQuestUtils.IfLookingForTargetValueConvertObjectiveFunctionBeforePassingToEngine(
                                      m_Context, l_TempValue)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Statistics follow the objective at index 0, shifted one slot right for maximization: for
    ''' minimization Mean is index 1 and CertaintyToMaximum index 4, for maximization they are 2 and
    ''' 5.
    ''' </summary>
    ReadOnly Property GoalCellStatisticValue(ByVal whichStatistic As OptimizerStatistic) As Double
        Get
            Dim l_ReturnedValueIndex As Integer
            Dim l_ReturnOffs As Integer

            'returned statistic indexes     1 - Mean
            '                               2 - Standard Deviation
            '                               6 - Certainty to Min
            '                               7 - Certainty to Max

            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.Maximization Then
                l_ReturnOffs = 1
            Else
                l_ReturnOffs = 0
            End If

            Select Case whichStatistic
                Case OptimizerStatistic.Mean
                    l_ReturnedValueIndex = 1 + l_ReturnOffs
                Case OptimizerStatistic.StdDeviation
                    l_ReturnedValueIndex = 2 + l_ReturnOffs
                Case OptimizerStatistic.CertaintyToMinimum
                    l_ReturnedValueIndex = 3 + l_ReturnOffs
                Case OptimizerStatistic.CertaintyToMaximum
                    l_ReturnedValueIndex = 4 + l_ReturnOffs
                Case Else
                    ' Any other statistic is rejected rather than returning an unrelated slot.
                    Throw New PalException("GoalCellStatisticValue: parameter not recognized")
            End Select

            Return m_ReturnedValues(l_ReturnedValueIndex)
        End Get
    End Property

    ''' <summary>
    ''' Gathers one column, given by p_ColumnIndex as an offset, for every atomic constraint from
    ''' the returned array into a freshly sized p_Values.
    ''' </summary>
    Friend Sub GetConstraintValues(
     ByVal p_ColumnIndex As OptimizerOQConstraintTempColumn,
     ByRef p_Values() As Double)

        Dim l_constraint_xy_reference As Integer
        Dim l_constraintIndex As Integer

        ' Constraint data starts right after the statistics, one slot later for maximization as
        ' GoalCellStatisticValue also shifts.
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.Maximization Then
            l_constraint_xy_reference = 5
        Else
            l_constraint_xy_reference = 4
        End If

        ReDim p_Values(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)
        For l_constraintIndex = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            ' E.g. maximization with 3 columns per constraint: constraint 2, column 1 is read from
            ' index 5 + 2*3 + 1 = 12.
            p_Values(l_constraintIndex) = m_ReturnedValues(l_constraint_xy_reference + (l_constraintIndex * m_TempConstraintRangeColumnCount) + p_ColumnIndex)
        Next

    End Sub

    Friend Overloads ReadOnly Property OptQuestSolution As COptQuestSolution
        Get
            Return m_Solution
        End Get
    End Property

    Friend ReadOnly Property SolutionID_OptQuest As Integer
        Get
            ' A Nothing solution yields ID 0 instead of failing.
            Return If(m_Solution Is Nothing, 0, m_Solution.GetIteration)
        End Get
    End Property

    Friend ReadOnly Property solutionID_Dtools As Integer
        Get
            Return m_SolutionID_Dtools
        End Get
    End Property
    Friend ReadOnly Property NumIters As Integer
        Get
            Return m_NumIters
        End Get
    End Property
    Friend ReadOnly Property SimStartTime As Double
        Get
            Return m_SimStartTime
        End Get
    End Property
    Friend ReadOnly Property SimEndTime As Double
        Get
            Return m_SimEndTime
        End Get
    End Property

    ''' <summary>
    ''' For a Nothing solution validity is decided outside the engine, from unmet hard constraints
    ''' and the original cell values; otherwise OptQuest's own feasibility verdict is used.
    ''' </summary>
    Friend ReadOnly Property SolutionIsValid_ForNonEFOptimizations As Boolean
        Get
            'For non EF optimizations, this code is performed when processing the trials queue AND when Run Current Values is chosen
            If m_Solution Is Nothing Then
                '"Run Current Values" was chosen OR OQ crashed and a null solution was returned
                Return m_OptQuestServer.NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine = 0 _
                 And m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK
            Else
                Return m_Solution.IsFeasible
            End If
        End Get
    End Property
    ''' <summary>
    ''' A Nothing solution counts as new best whenever it is valid; a feasible engine solution only
    ''' when it is the engine's current best iteration; an infeasible one reaches no Return and
    ''' yields the default False.
    ''' </summary>
    Friend ReadOnly Property SolutionIsNewBest_ForNonEFOptimizations As Boolean
        Get
            If m_Solution Is Nothing Then
                Return SolutionIsValid_ForNonEFOptimizations
            ElseIf Me.SolutionIsValid_ForNonEFOptimizations Then
                Return m_OptQuestServer.GetBestSolution.GetIteration = m_Solution.GetIteration
            End If
        End Get
    End Property

End Class

''' <summary>
''' Dictionary of finished solutions keyed by Dtools trial ID, released in strict ascending order.
''' </summary>
Public Class EvaluatedSolutions
    Inherits Dictionary(Of Integer, EvaluatedSolution)

    ''' <summary>
    ''' Starts at 0, so the first solution released has key 1.
    ''' </summary>
    Private m_LastReturnedSolutionIndex As Integer
    Private m_MulticoreManager As MulticoreManager

    Friend Function GetAndRemoveNextConsecutiveSolution() As EvaluatedSolution

        Dim l_Solution As EvaluatedSolution = Nothing
        Dim l_Index As Integer = m_LastReturnedSolutionIndex + 1
        ' If the next ID is absent, Nothing is returned and the counter stays put, so later
        ' results wait; e.g. with 3 and 4 stored after 1 was released, nothing comes out until 2
        ' arrives.
        If Me.ContainsKey(l_Index) Then
            l_Solution = Me(l_Index)
            Me.Remove(l_Index)
            m_LastReturnedSolutionIndex += 1
        End If
        Return l_Solution

    End Function

End Class
