' Holds the results of one evaluated OptQuest solution and turns them into the values needed by
' OptQuest, the screen and the log. Every reading comes from one flat returned-values array,
' indexed by fixed offsets that shift by one for tolerance analysis. ReadConstraintValues must run
' before the requirement getters, since it fills the arrays they read. Objective values go through
' penalty and bad-value handling before they reach OptQuest. When the solution is Nothing, which
' stands for the original-values trial, the validity and new-best checks use results determined
' outside the engine.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main

Imports com.opttek.optquest

''' <summary>
''' A Class containing information about an evaluated OptQuest solution. This class is designed
''' to store all available information about a solution so that it can be passed to OptQuest, 
''' written to the screen, and written to the log file. 
''' </summary>
Public Class EvaluatedSolution
#Region "Private member variables"
    Private m_Context As EvolverContext
    Private m_OptQuestServer As OptQuestServer
    Private m_Solution As COptQuestSolution
    Private m_SolutionID_Dtools As Integer
    ''' <summary>
    ''' Flat results for one solution: index 0 is the objective and index 1 is read as the EF
    ''' constrained cell value. Statistics and per-constraint blocks sit at offsets that depend on
    ''' the analysis type, and the last entry is read as the stopping-condition flag.
    ''' </summary>
    Private m_ReturnedValues() As Double
    Private m_SimStartTime As Double
    Private m_SimEndTime As Double
    Private m_TempConstraintRangeColumnCount As Integer
#End Region

    'these are mutually exclusive - have a flag for whether or not the requirements contain errors. If they do: requirements to send to log contain NaN in each error spot, and requirements to send to OptQuest contain the bad requirement from constraint
    ' if they don't send the real numbers to both the log and optquest

#Region "Relevant to all optimization types"

#Region "Constructor"
    ''' <summary>
    ''' The Dtools ID is computed once here from the OptQuest iteration. The column count is read
    ''' only when atomic constraints exist; otherwise it stays 0, which is harmless because
    ''' GetConstraintValues then loops over nothing.
    ''' </summary>
    Public Sub New(ByVal p_Context As EvolverContext, ByVal p_OptQuestServer As OptQuestServer, ByVal p_Solution As COptQuestSolution)
        m_Context = p_Context
        m_OptQuestServer = p_OptQuestServer
        m_Solution = p_Solution
        m_SolutionID_Dtools = OptQuestUtils.OptQuestSolutionID_To_DtoolsSolutionID(SolutionID_OptQuest, m_Context.OptRunInfo.OQOriginalValuesWereForcedOnFirstTrial)

        If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
            m_TempConstraintRangeColumnCount = m_Context.OptRunInfo.OQTempConstraintRange_ColumnCount
        End If

    End Sub
#End Region

#Region "Read Constraint Values"
    Private m_RequirementsEvaluateToError As Boolean
    Private m_RequirementValuesToSendToLog() As Double
    Private m_RequirementValuesToPassToOptQuest() As Double

    ''' <summary>
    ''' Reads the final requirement column for every atomic constraint and splits it into two
    ''' arrays. A NaN becomes the constraint's bad requirement value for OptQuest, stays NaN for the
    ''' log, and sets the error flag. For example, read values 3.2 and NaN give 3.2 and the bad
    ''' value for OptQuest, 3.2 and NaN for the log, and RequirementsEvaluateToError True.
    ''' </summary>
    Private Sub ReadConstraintValues()
        'target values are the raw values read from the OptQuest constraint temp columns; NaN results are replaced by the constraint's bad requirement value before being passed to OptQuest
        Dim l_ConstraintTargetValues() As Double = Nothing

        ReDim m_RequirementValuesToPassToOptQuest(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)
        ReDim m_RequirementValuesToSendToLog(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)

        GetConstraintValues(OptimizerOQConstraintTempColumn.RequirementValueFinal, l_ConstraintTargetValues)
        ' Reset before the loop so the flag reflects only this read.
        m_RequirementsEvaluateToError = False

        Dim l_AtomicConstraintN As Integer
        For l_AtomicConstraintN = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            Dim l_AtomicConstraint As OptAtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(l_AtomicConstraintN)
            If Double.IsNaN(l_ConstraintTargetValues(l_AtomicConstraintN)) Then
                m_RequirementValuesToPassToOptQuest(l_AtomicConstraintN) = l_AtomicConstraint.OQ_GetBadRequirementValue
                m_RequirementValuesToSendToLog(l_AtomicConstraintN) = Double.NaN
                m_RequirementsEvaluateToError = True
            Else
                m_RequirementValuesToPassToOptQuest(l_AtomicConstraintN) = l_ConstraintTargetValues(l_AtomicConstraintN)
                m_RequirementValuesToSendToLog(l_AtomicConstraintN) = l_ConstraintTargetValues(l_AtomicConstraintN)
            End If
        Next l_AtomicConstraintN
    End Sub

    Friend Function GetRequirementValueToPassToOptQuest(ByVal p_AtomicConstraintIndex As Integer) As Double
        Return m_RequirementValuesToPassToOptQuest(p_AtomicConstraintIndex)
    End Function

    Friend Sub GetRequirementValuesToSendToLog(ByRef p_RequirementValuesToSendToLog() As Double)
        ' Returns a copy so callers cannot alter the stored log values.
        p_RequirementValuesToSendToLog = CType(m_RequirementValuesToSendToLog.Clone, Double())
    End Sub

    Friend ReadOnly Property RequirementsEvaluateToError() As Boolean
        Get
            Return m_RequirementsEvaluateToError
        End Get
    End Property
#End Region

#Region "Objective Function and Penalty Methods"
    Friend ReadOnly Property ObjectiveFunctionValue() As Double
        Get
            Return m_ReturnedValues(0)
        End Get
    End Property

    Friend ReadOnly Property FormulaInFormulaStoppingCondition_Value() As Boolean
        Get
            ' The stopping-condition flag is the last returned value; CType turns 0 into False and
            ' any nonzero value into True.
            Dim index As Integer = UBound(m_ReturnedValues)
            Return CType(m_ReturnedValues(index), Boolean)
        End Get
    End Property

    Friend ReadOnly Property EFConstrainedCellValue() As Double
        Get
            Return m_ReturnedValues(1)
        End Get
    End Property

    Friend ReadOnly Property ObjectiveFunctionValueWithoutPenaltiesAsDouble(ByVal p_NaNIfSolutionInvalid As Boolean, ByVal p_SolutionIsValid As Boolean) As Double
        Get
            ' Returns NaN only when the caller asks for it and the solution is invalid; otherwise
            ' the raw objective is returned, even for invalid solutions.
            If p_NaNIfSolutionInvalid AndAlso Not p_SolutionIsValid Then
                Return Double.NaN
            Else
                Return ObjectiveFunctionValue
            End If
        End Get
    End Property

    Friend ReadOnly Property ObjectiveFunctionValueWithPenaltiesAsDouble(ByVal p_NaNIfSolutionInvalid As Boolean, ByVal p_SolutionIsValid As Boolean) As Double
        Get
            Dim l_ObjectiveFunctionValueWithoutPenalties As Double = Me.ObjectiveFunctionValueWithoutPenaltiesAsDouble(p_NaNIfSolutionInvalid, p_SolutionIsValid)
            ' A NaN objective skips the penalty calculation and stays NaN.
            If Not Double.IsNaN(l_ObjectiveFunctionValueWithoutPenalties) Then

                Return OptQuestUtils.GetObjectiveFunctionValueWithPenalties(m_Context, Nothing, l_ObjectiveFunctionValueWithoutPenalties, Me)
            Else
                Return Double.NaN
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the objective function value with penalties; if it is not a number, the bad objective function value is passed instead.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ObjectiveFunctionValueWithPenaltiesToPassToOptQuestAsDouble() As Double
        Get
            ' Passing False, True means validity never produces NaN here. Only a NaN objective or
            ' penalty result is replaced by the bad objective value, and other values may be
            ' converted first when a target value is sought.
            Dim l_ObjectiveFunctionValue As Double = Me.ObjectiveFunctionValueWithPenaltiesAsDouble(False, True)
            If Double.IsNaN(l_ObjectiveFunctionValue) Then Return OptQuestUtils.GetBadObjectiveFunctionValue(m_Context)

            Return CType(OptQuestUtils.IfLookingForTargetValueConvertObjectiveFunctionBeforePassingToEngine(m_Context, l_ObjectiveFunctionValue), Double)
        End Get
    End Property
#End Region

    Public ReadOnly Property GoalCellStatisticValue(ByVal whichStatistic As OptimizerStatistic) As Double
        Get
            Dim l_Offset As Integer
            ' Tolerance analysis shifts the statistics up by one: Mean, StdDeviation, Minimum and
            ' Maximum come from indices 2 to 5 there and from 1 to 4 otherwise.
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.optTolerance Then
                l_Offset = 1
            Else
                l_Offset = 0
            End If

            Dim l_Index As Integer
            Select Case whichStatistic
                Case OptimizerStatistic.Mean
                    l_Index = l_Offset + 1
                Case OptimizerStatistic.StdDeviation
                    l_Index = l_Offset + 2
                Case OptimizerStatistic.Minimum
                    l_Index = l_Offset + 3
                Case OptimizerStatistic.Maximum
                    l_Index = l_Offset + 4
                Case Else
                    Throw New PalException("GoalCellStatisticValue: parameter not recognized")
            End Select

            Return m_ReturnedValues(l_Index)
        End Get
    End Property

    Friend Sub GetConstraintValues(ByVal p_ColumnIndex As OptimizerOQConstraintTempColumn, ByRef p_Values() As Double)
        Dim l_Offset As Integer
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.optTolerance Then
            l_Offset = 5
        Else
            l_Offset = 4
        End If
        ' With no atomic constraints this yields an empty array and the loop does not run.
        ReDim p_Values(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)


        For index As Integer = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            ' Constraint i's value for a column sits at offset + i * column count + column number.
            ' For example, with offset 4 and 16 columns, constraint 2 reads index 4 + 32 + column
            ' number.
            p_Values(index) = m_ReturnedValues(l_Offset + index * m_TempConstraintRangeColumnCount + CType(p_ColumnIndex, Integer))
        Next
    End Sub
#End Region

#Region "Relevant to Evolver and Basic"

#Region "Solution properties"
    Friend ReadOnly Property OptQuestSolution() As COptQuestSolution
        Get
            Return m_Solution
        End Get
    End Property
    Friend ReadOnly Property SolutionID_OptQuest() As Integer
        Get
            If m_Solution Is Nothing Then Return 0
            Return m_Solution.GetIteration
        End Get
    End Property
    Friend ReadOnly Property solutionID_Dtools() As Integer
        Get
            Return m_SolutionID_Dtools
        End Get
    End Property
    Friend ReadOnly Property SimStartTime() As Double
        Get
            Return m_SimStartTime
        End Get
    End Property
    Friend ReadOnly Property SimEndTime() As Double
        Get
            Return m_SimEndTime
        End Get
    End Property
#End Region

#Region "Count of violated constraints and isNewBest"
    Friend ReadOnly Property SolutionIsValid_ForNonEFOptimizations() As Boolean
        Get
            ' A missing solution is the original-values trial, judged outside the engine: it is
            ' valid only when no hard constraint failed on it and the original adjustable values
            ' are OK. Otherwise OptQuest's own feasibility is used.
            If m_Solution Is Nothing Then
                Return (m_OptQuestServer.NumHardConstraintsThatAreNotMetOnCurrentTrial_DeterminedOutsideEngine = 0 And m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK)
            Else
                Return m_Solution.IsFeasible
            End If
        End Get
    End Property

    Friend ReadOnly Property SolutionIsNewBest_ForNonEFOptimizations() As Boolean
        Get

            If m_Solution Is Nothing Then
                ' The original-values trial counts as a new best whenever it is valid.
                Return SolutionIsValid_ForNonEFOptimizations()
            Else
                If SolutionIsValid_ForNonEFOptimizations() Then
                    ' A feasible solution is the new best only when its iteration number matches
                    ' that of the server's current best solution.
                    Return (m_OptQuestServer.GetBestSolution.GetIteration = m_Solution.GetIteration)
                Else
                    Return False
                End If

            End If
        End Get
    End Property
#End Region

#End Region

End Class
