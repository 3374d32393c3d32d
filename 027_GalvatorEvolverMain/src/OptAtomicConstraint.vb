' Models one atomic piece of an optimization constraint, with optional lower and upper limits and
' an optional equality value, and connects it both to the OptQuest engine and to the hidden
' workbook section that holds per-trial results. OQ_Initialize must run first, because it creates
' the function object and stores the limits that later methods read. For constraints treated as
' linear, OQ_AddLinearConstraintsToOptQuest builds GE, LE or EQ library constraints from the
' stored original limits. OQ_RemoveLinearConstraintsFromOptQuest takes them out again and
' CleanUpConstraints drops the references. The constraint-solver members read deviations from the
' hidden sheet and keep the first failing one.
Imports com.opttek.optquest
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class OptAtomicConstraint
    Public AtomicConstraintIndex As Integer
    Public AtomicFormula As String = ""
    Public AtomicDescription As String = ""
    Public NumberOfTrialsMet As Integer
    Private m_SimpleEntry_ConstrainedCell As Excel.Range
    Private m_SimpleEntry_ConstrainedCell_NumberFormat As String = ""
    Public SimpleEntry_LeftValue As Double
    Public SimpleEntry_RightValue As Double
    ''' <summary>
    ''' Formula mode makes ReportedAsNumber false, which also disables FormatAsDate and
    ''' NumberFormatter.
    ''' </summary>
    Public RuntimeMode As OptimizerConstraintEntryMode
    Public RuntimeFormulaUS As String = ""
    ''' <summary>
    ''' Must be set before the ConstraintSolver deviation members are read, since a true value
    ''' short-circuits them to zero.
    ''' </summary>
    Public IsMetOnCurrentTrial_DeterminedOutsideEngine As Boolean
    Public IsMetOnCurrentTrialAsSeenByOptimizationEngine As Boolean
    Public LoosenedLimitsUsingTolerance As Boolean
    ''' <summary>
    ''' Working limits, where NaN means no bound on that side;
    ''' OQ_LoosenRequirementLimitsAroundLinearConstraints may widen these.
    ''' </summary>
    Private m_OQ_LowerRequirementLimit As Double
    Private m_OQ_UpperRequirementLimit As Double
    ''' <summary>
    ''' Originals are kept apart from the working limits, so linear constraints passed to OptQuest
    ''' are built from the unloosened values; NaN equality selects inequality mode.
    ''' </summary>
    Private m_OQ_OriginalValueOfEqualityConstraint As Double
    Private m_OQ_OriginalValueOfLowerRequirementLimit As Double
    Private m_OQ_OriginalValueOfUpperRequirementLimit As Double
    Private m_OQ_LowerRequirementIsSharp As Boolean
    Private m_OQ_UpperRequirementIsSharp As Boolean
    Private m_OQ_LEConstraint As COptQuestLEConstraint
    Private m_OQ_GEConstraint As COptQuestGEConstraint
    Private m_OQ_EQConstraint As COptQuestEQConstraint
    Private m_TheFunction As OptFunctionOfAdjustableCells
    ''' <summary>
    ''' Zero acts as a "not yet stored" sentinel; a stored value is clamped to at least 1e-10 so it
    ''' is never overwritten.
    ''' </summary>
    Public ConstraintSolver_DeviationOnFirstFailedTrial As Double
    Private m_NumberFormatter As DT.XLUtil.OptimizationNumberFormatter

    Public Sub New(ByVal p_Context As EvolverContext, ByVal p_AtomicConstraintIndex As Integer, ByVal p_ParentConstraint As OptConstraintInMemory)
        m_Context = p_Context
        AtomicConstraintIndex = p_AtomicConstraintIndex
        m_ParentConstraint = p_ParentConstraint
    End Sub

    ''' <summary>
    ''' Called after construction and before any other OQ_ member, because m_TheFunction and all
    ''' limits start unset; the lower and upper arguments also seed the original limits.
    ''' </summary>
    Public Sub OQ_Initialize(ByVal p_OQ_DecidedToNotTreatAsLinear As Boolean, ByVal p_OQ_LowerRequirementLimit As Double, ByVal p_OQ_UpperRequirementLimit As Double, ByVal p_OQ_OriginalValueOfEqualityConstraint As Double, ByVal p_OQ_LowerRequirementIsSharp As Boolean, ByVal p_OQ_UpperRequirementIsSharp As Boolean)
        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("AtomicConstraint.Initialize, p_OQ_DecidedToNotTreatAsLinear: " & p_OQ_DecidedToNotTreatAsLinear & ", p_OQ_LowerRequirementLimit: " & p_OQ_LowerRequirementLimit & ", p_OQ_UpperRequirementLimit: " & p_OQ_UpperRequirementLimit, False)
        End If

        m_TheFunction = New OptFunctionOfAdjustableCells(m_Context, p_OQ_DecidedToNotTreatAsLinear, Me, Nothing, Nothing)

        ' A single non-linear constraint forces the objective function to be treated as non-linear
        ' as well; otherwise this constraint is counted as a linear candidate.
        If p_OQ_DecidedToNotTreatAsLinear Then
            m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear = True
        Else
            m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear += 1
        End If

        m_OQ_LowerRequirementLimit = p_OQ_LowerRequirementLimit
        m_OQ_UpperRequirementLimit = p_OQ_UpperRequirementLimit
        m_OQ_OriginalValueOfEqualityConstraint = p_OQ_OriginalValueOfEqualityConstraint
        m_OQ_OriginalValueOfLowerRequirementLimit = p_OQ_LowerRequirementLimit
        m_OQ_OriginalValueOfUpperRequirementLimit = p_OQ_UpperRequirementLimit
        m_OQ_LowerRequirementIsSharp = p_OQ_LowerRequirementIsSharp
        m_OQ_UpperRequirementIsSharp = p_OQ_UpperRequirementIsSharp
    End Sub

    Public Sub CleanUpConstraints()
        m_OQ_LEConstraint = Nothing
        m_OQ_GEConstraint = Nothing
        m_OQ_EQConstraint = Nothing
    End Sub

    Public ReadOnly Property TheFunction() As OptFunctionOfAdjustableCells
        Get
            Return m_TheFunction
        End Get
    End Property

    ''' <summary>
    ''' A NaN limit imposes no test, so with both limits NaN the result is true. Example: lower 5,
    ''' upper NaN, value 4.9 gives 4.9 &gt;= 5, which is false. The tolerance is zero, so the limits
    ''' are inclusive.
    ''' </summary>
    Public Function OQ_DetermineOutsideEngineIfMetOnCurrentTrial(ByVal p_ValueToBePassedToOptQuest As Double) As Boolean
        Dim l_Tolerance As Double = 0
        Dim l_IsMet As Boolean = True
        If Not Double.IsNaN(m_OQ_LowerRequirementLimit) Then
            l_IsMet = l_IsMet And (p_ValueToBePassedToOptQuest >= m_OQ_LowerRequirementLimit - l_Tolerance)
        End If
        If Not Double.IsNaN(m_OQ_UpperRequirementLimit) Then
            l_IsMet = l_IsMet And (p_ValueToBePassedToOptQuest <= m_OQ_UpperRequirementLimit + l_Tolerance)
        End If
        Return l_IsMet
    End Function

    ''' <summary>
    ''' Returns positive infinity whenever an upper limit exists, which fails that limit, and
    ''' otherwise negative infinity, which fails a lower limit.
    ''' </summary>
    Public Function OQ_GetBadRequirementValue() As Double
        If Not Double.IsNaN(m_OQ_UpperRequirementLimit) Then
            OQ_GetBadRequirementValue = DoubleUtil.VB6PositiveInfinity
        Else
            OQ_GetBadRequirementValue = DoubleUtil.VB6NegativeInfinity
        End If
    End Function

    Public ReadOnly Property OQ_LowerRequirementLimit() As Double
        Get
            Return m_OQ_LowerRequirementLimit
        End Get
    End Property

    Public ReadOnly Property OQ_UpperRequirementLimit() As Double
        Get
            Return m_OQ_UpperRequirementLimit
        End Get
    End Property

    ''' <summary>
    ''' Any entry mode other than Formula counts as a numeric report.
    ''' </summary>
    Public ReadOnly Property ReportedAsNumber() As Boolean
        Get
            If RuntimeMode = OptimizerConstraintEntryMode.Formula Then
                ReportedAsNumber = False
            Else
                ReportedAsNumber = True
            End If
        End Get
    End Property

    Public Property SimpleEntry_ConstrainedCell() As Excel.Range
        Get
            Return m_SimpleEntry_ConstrainedCell
        End Get
        Set(ByVal Value As Excel.Range)
            m_SimpleEntry_ConstrainedCell = Value
            m_SimpleEntry_ConstrainedCell_NumberFormat = CStr(Value.NumberFormat)
        End Set
    End Property

    Public ReadOnly Property SimpleEntry_ConstrainedCell_NumberFormat() As String
        Get
            Return m_SimpleEntry_ConstrainedCell_NumberFormat
        End Get
    End Property

    Public ReadOnly Property ParentConstraint() As OptConstraintInMemory
        Get
            Return m_ParentConstraint
        End Get
    End Property

    ''' <summary>
    ''' Only numeric reports with an assigned constrained cell can be date-formatted.
    ''' </summary>
    Public ReadOnly Property FormatAsDate() As Boolean
        Get
            If ReportedAsNumber AndAlso m_SimpleEntry_ConstrainedCell IsNot Nothing Then
                FormatAsDate = XLRange.IsDateType(m_SimpleEntry_ConstrainedCell)
            Else
                FormatAsDate = False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The linear form is sum(coefficient·variable) + intercept, so the intercept is moved to the
    ''' limit side. Example: lower limit 10 with intercept 2 gives a GE limit of 8. Sharp limits are
    ''' nudged to the next representable value so that a strict inequality can be passed as a
    ''' non-strict one.
    ''' </summary>
    Public Sub OQ_AddLinearConstraintsToOptQuest(ByVal p_Optimization As COptQuestOptimization, ByVal p_AllVariables As List(Of COptQuestVariable), ByVal p_TightenSharpLinearConstraintsPassedToOptQuest As Boolean, ByVal p_TightenNonSharpLinearConstraintsPassedToOptQuest As Boolean, ByVal p_UseLinearProgramming As Boolean, ByVal p_MILPTighteningDegreeForSharpConstraints As Integer, ByVal p_MILPTighteningDegreeForNonsharpConstraints As Integer)
        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("OQ_AddLinearConstraintsToOptQuest, AtomicConstraintIndex: " & AtomicConstraintIndex & ", AtomicConstraintFormula: " & AtomicFormula, True)
        End If

        Dim l_Limit As Double
        If Double.IsNaN(m_OQ_OriginalValueOfEqualityConstraint) Then
            If Not Double.IsNaN(m_OQ_OriginalValueOfLowerRequirementLimit) Then
                l_Limit = m_OQ_OriginalValueOfLowerRequirementLimit - m_TheFunction.OQ_LinearIntercept
                If m_OQ_LowerRequirementIsSharp Then
                    l_Limit = OptUtilsGeneral.GetJustBarelyGreaterValue(l_Limit)
                End If
                ' Tightening moves the limit inward by one precision step, and the run-wide flag
                ' records that this happened.
                If (p_TightenSharpLinearConstraintsPassedToOptQuest And m_OQ_LowerRequirementIsSharp) Or (p_TightenNonSharpLinearConstraintsPassedToOptQuest And Not m_OQ_LowerRequirementIsSharp) Then
                    l_Limit += ConstraintPrecision(True, p_UseLinearProgramming)
                    m_Context.OptRunInfo.TightenedLinearConstraintsPassedToOptQuest = True
                End If
                m_OQ_GEConstraint = New COptQuestGEConstraint("GELinConstraint#" & AtomicConstraintIndex, l_Limit)
                OQ_AddVariablesToConstraint(m_OQ_GEConstraint, p_AllVariables)
                If m_OQ_LowerRequirementIsSharp Then
                    ' The precision is spread across NumGenes variables; sharp limits use 99% of
                    ' that share so the engine's tolerance stays inside the nudged bound.
                    m_OQ_GEConstraint.SetTolerance(0.99 * ConstraintPrecision(True, p_UseLinearProgramming) / m_Context.OptRunInfo.NumGenes)
                Else
                    m_OQ_GEConstraint.SetTolerance(ConstraintPrecision(True, p_UseLinearProgramming) / m_Context.OptRunInfo.NumGenes)
                End If
                p_Optimization.AddConstraint(m_OQ_GEConstraint)
            End If

            If Not Double.IsNaN(m_OQ_OriginalValueOfUpperRequirementLimit) Then
                l_Limit = m_OQ_OriginalValueOfUpperRequirementLimit - m_TheFunction.OQ_LinearIntercept
                If m_OQ_UpperRequirementIsSharp Then
                    ' Negating, taking the value just above and negating back yields the value
                    ' just below the upper limit.
                    l_Limit = -OptUtilsGeneral.GetJustBarelyGreaterValue(-l_Limit)
                End If
                If (p_TightenSharpLinearConstraintsPassedToOptQuest And m_OQ_UpperRequirementIsSharp) Or (p_TightenNonSharpLinearConstraintsPassedToOptQuest And Not m_OQ_UpperRequirementIsSharp) Then
                    ' Upper limits tighten downward, mirroring the lower-limit case.
                    l_Limit -= ConstraintPrecision(False, p_UseLinearProgramming)
                    m_Context.OptRunInfo.TightenedLinearConstraintsPassedToOptQuest = True
                End If
                m_OQ_LEConstraint = New COptQuestLEConstraint("LELinConstraint#" & AtomicConstraintIndex, l_Limit)
                OQ_AddVariablesToConstraint(m_OQ_LEConstraint, p_AllVariables)
                If m_OQ_UpperRequirementIsSharp Then
                    m_OQ_LEConstraint.SetTolerance(0.99 * ConstraintPrecision(False, p_UseLinearProgramming) / m_Context.OptRunInfo.NumGenes)
                Else
                    m_OQ_LEConstraint.SetTolerance(ConstraintPrecision(False, p_UseLinearProgramming) / m_Context.OptRunInfo.NumGenes)
                End If
                p_Optimization.AddConstraint(m_OQ_LEConstraint)
            End If
        Else
            ' Equality mode ignores both sharpness flags and uses the lower-side precision for its
            ' tolerance.
            l_Limit = m_OQ_OriginalValueOfEqualityConstraint - m_TheFunction.OQ_LinearIntercept
            m_OQ_EQConstraint = New COptQuestEQConstraint("EQLinConstraint#" & AtomicConstraintIndex, l_Limit)
            OQ_AddVariablesToConstraint(m_OQ_EQConstraint, p_AllVariables)
            m_OQ_EQConstraint.SetTolerance(0.99 * ConstraintPrecision(True, p_UseLinearProgramming) / m_Context.OptRunInfo.NumGenes)
            p_Optimization.AddConstraint(m_OQ_EQConstraint)
        End If

        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("OQ_AddLinearConstraintsToOptQuest, Exiting", False)
        End If
        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.IndentSubtract()
        End If
    End Sub

    ''' <summary>
    ''' Removes whichever of the three library constraints were created; the references stay set
    ''' until CleanUpConstraints, so calling this twice passes the same objects to RemoveConstraint
    ''' again.
    ''' </summary>
    Public Sub OQ_RemoveLinearConstraintsFromOptQuest(ByVal p_Optimization As COptQuestOptimization)
        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("OQ_RemoveLinearConstraintsFromOptQuest, AtomicConstraintIndex: " & AtomicConstraintIndex & ", AtomicConstraintFormula: " & AtomicFormula & ", RunInfo.NumTrialUnderWay: " & m_Context.OptRunInfo.NumTrialUnderWay, False)
        End If

        If m_OQ_LEConstraint IsNot Nothing Then
            p_Optimization.RemoveConstraint(m_OQ_LEConstraint)
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("OQ_RemoveLinearConstraintsFromOptQuest, removing for m_OQ_LEConstraintID=" & m_OQ_LEConstraint.GetName(), False)
            End If
        End If
        If m_OQ_GEConstraint IsNot Nothing Then
            p_Optimization.RemoveConstraint(m_OQ_GEConstraint)
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("OQ_RemoveLinearConstraintsFromOptQuest, removing for m_OQ_GEConstraintID=" & m_OQ_GEConstraint.GetName(), False)
            End If
        End If
        If m_OQ_EQConstraint IsNot Nothing Then
            p_Optimization.RemoveConstraint(m_OQ_EQConstraint)
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText("OQ_RemoveLinearConstraintsFromOptQuest, removing for m_OQ_EQConstraintID=" & m_OQ_EQConstraint.GetName(), False)
            End If
        End If

        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("OQ_RemoveLinearConstraintsFromOptQuest, Exiting", False)
        End If
    End Sub

    ''' <summary>
    ''' Coefficient i belongs to budget cell i, whose position in p_AllVariables comes from
    ''' OQRecipeBudgetAdjustableCellIndices(i). Example: if that table maps 0 to 4, coefficient 0 is
    ''' attached to variable 4.
    ''' </summary>
    Private Sub OQ_AddVariablesToConstraint(ByVal p_Constraint As COptQuestConstraint, ByVal p_AllVariables As List(Of COptQuestVariable))
        Dim l_Index As Integer
        Dim l_Coefficient As Double
        With m_Context.OptRunInfo
            For l_Index = 0 To .OQRecipeBudgetCellCount - 1
                l_Coefficient = m_TheFunction.OQ_GetLinearCoefficient(l_Index)
                p_Constraint.AddVariable(p_AllVariables(.OQRecipeBudgetAdjustableCellIndices(l_Index)), l_Coefficient)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Throws unless the run's Boolean results have been determined. A met constraint gives 0, a
    ''' non-numeric sheet value gives positive infinity, and an exact 0 read for an unmet constraint
    ''' becomes 1e-10, so zero always means met.
    ''' </summary>
    Public ReadOnly Property ConstraintSolver_DeviationOnCurrentTrial() As Double
        Get
            Dim l_Deviation As Double
            Dim l_Cell As Excel.Range = Nothing
            If Not m_Context.OptRunInfo.ConstraintSolver_BooleanValuesDetermined Then
                Throw New PalException("ConstraintSolver_DeviationOnCurrentTrial called with ConstraintSolver_BooleanValuesDetermined false.")
            End If
            If IsMetOnCurrentTrial_DeterminedOutsideEngine Then
                l_Deviation = 0
            Else
                l_Cell = m_Context.OptRunInfo.ModelInWorkbook(True).AtomicConstraintSection_GA_GetCell(AtomicConstraintIndex, OptimizerGAConstraintTempColumn.ConstraintSolverValue)
                If XLRange.CellIsConvertibleToDouble(l_Cell) Then
                    l_Deviation = XLRange.CellToDouble(l_Cell, Double.NaN)
                Else
                    l_Deviation = DoubleUtil.VB6PositiveInfinity
                End If
                If l_Deviation = 0 Then
                    l_Deviation = 0.0000000001
                End If
            End If
            Return l_Deviation
        End Get
    End Property

    ''' <summary>
    ''' Stores the deviation only on the first unmet trial, while the sentinel is still 0. The clamp
    ''' to 1e-10 also lifts negative or zero readings, so the stored value never returns to the
    ''' sentinel.
    ''' </summary>
    Public Sub ConstraintSolver_CheckIfDeviationOnFirstFailedTrialNeedsToBeStored()
        If Not m_Context.OptRunInfo.ConstraintSolver_BooleanValuesDetermined Then
            Throw New PalException("ConstraintSolver_CheckIfDeviationOnFirstFailedTrialNeedsToBeStored called with ConstraintSolver_BooleanValuesDetermined false.")
        End If
        If ConstraintSolver_DeviationOnFirstFailedTrial = 0 AndAlso Not IsMetOnCurrentTrial_DeterminedOutsideEngine Then
            ConstraintSolver_DeviationOnFirstFailedTrial = ConstraintSolver_DeviationOnCurrentTrial
            If ConstraintSolver_DeviationOnFirstFailedTrial < 0.0000000001 Then
                ConstraintSolver_DeviationOnFirstFailedTrial = 0.0000000001
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only linear-treated constraints are loosened, and only on non-sharp sides that have a limit.
    ''' The widened value is written back to the hidden sheet so that workbook-side checks use it
    ''' too, while the original limits stay unchanged for OptQuest.
    ''' </summary>
    Public Sub OQ_LoosenRequirementLimitsAroundLinearConstraints()
        If Not m_TheFunction.OQ_DecidedToNotTreatAsLinear Then
            With m_Context.OptRunInfo.ModelInWorkbook(True)
                If Not Double.IsNaN(m_OQ_LowerRequirementLimit) And Not m_OQ_LowerRequirementIsSharp Then
                    ' The precision here is computed for the non-LP case. Example: lower 10 with
                    ' precision 0.001 becomes 9.999.
                    m_OQ_LowerRequirementLimit -= ConstraintPrecision(True, False)
                    .AtomicConstraintSection_OptQuest_GetCell(AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementLowerLimit).Value = m_OQ_LowerRequirementLimit
                    LoosenedLimitsUsingTolerance = True
                End If
                If Not Double.IsNaN(m_OQ_UpperRequirementLimit) And Not m_OQ_UpperRequirementIsSharp Then
                    m_OQ_UpperRequirementLimit += ConstraintPrecision(False, False)
                    .AtomicConstraintSection_OptQuest_GetCell(AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementUpperLimit).Value = m_OQ_UpperRequirementLimit
                    LoosenedLimitsUsingTolerance = True
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 for a side with no limit. A parent Precision of -1 means automatic: every branch
    ''' then gives 10^(OrderOfMagnitude(Median) − 6), so an order of magnitude of 3 yields 0.001.
    ''' Any other parent value is used as given.
    ''' </summary>
    Public Function ConstraintPrecision(ByVal p_ForLowerLimit As Boolean, ByVal p_LinearProgramming As Boolean) As Double
        Dim l_Precision As Double
        If p_ForLowerLimit And Double.IsNaN(m_OQ_LowerRequirementLimit) Then
            l_Precision = 0
        ElseIf (Not p_ForLowerLimit) And Double.IsNaN(m_OQ_UpperRequirementLimit) Then
            l_Precision = 0
        Else
            Dim l_IsSharp As Boolean
            If p_ForLowerLimit Then
                l_IsSharp = m_OQ_LowerRequirementIsSharp
            Else
                l_IsSharp = m_OQ_UpperRequirementIsSharp
            End If
            If m_ParentConstraint.Precision = -1 Then
                If l_IsSharp Then
                    l_Precision = 10 ^ (DoubleUtil.OrderOfMagnitude(TheFunction.Median) - 6)
                ElseIf p_LinearProgramming Then
                    l_Precision = 10 ^ (DoubleUtil.OrderOfMagnitude(TheFunction.Median) - 6)
                Else
                    l_Precision = 10 ^ (DoubleUtil.OrderOfMagnitude(TheFunction.Median) - 6)
                End If
            Else
                l_Precision = m_ParentConstraint.Precision
            End If
        End If
        Return l_Precision
    End Function

    ''' <summary>
    ''' Nothing for formula-mode constraints; otherwise the formatter is created once and reused, so
    ''' FormatAsDate and the cell's number format are fixed at first access.
    ''' </summary>
    Public ReadOnly Property NumberFormatter() As DT.XLUtil.OptimizationNumberFormatter
        Get
            If Not ReportedAsNumber Then
                NumberFormatter = Nothing
            Else
                If m_NumberFormatter Is Nothing Then
                    m_NumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(m_Context, OptQuantityType.ConstrainedCell, FormatAsDate, False, SimpleEntry_ConstrainedCell_NumberFormat)
                End If
                NumberFormatter = m_NumberFormatter
            End If
        End Get
    End Property

    ''' <summary>
    ''' With the genetic algorithm the sheet cell already holds a Boolean, read as text and
    ''' converted with CBool. For OptQuest the cell holds the constrained value, which is tested
    ''' against the current working limits, including any loosening. Non-numeric values count as
    ''' unmet.
    ''' </summary>
    Public ReadOnly Property ConstraintSolver_HardConstraintIsMetBaseOnHiddenSheet() As Boolean
        Get
            Dim l_Value As Double
            Dim l_Cell As Excel.Range
            Dim l_IsMet As Boolean
            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                l_IsMet = CBool(XLRange.ValueAsString(m_Context.OptRunInfo.ModelInWorkbook(True).AtomicConstraintSection_GA_GetCell(AtomicConstraintIndex, OptimizerGAConstraintTempColumn.ConstraintValue)))
            Else
                l_Cell = m_Context.OptRunInfo.ModelInWorkbook(True).AtomicConstraintSection_GA_GetCell(AtomicConstraintIndex, OptimizerGAConstraintTempColumn.ConstraintValue)
                If XLRange.CellIsConvertibleToDouble(l_Cell) Then
                    l_Value = XLRange.CellToDouble(l_Cell, Double.NaN)
                    l_IsMet = OQ_DetermineOutsideEngineIfMetOnCurrentTrial(l_Value)
                Else
                    l_IsMet = False
                End If
            End If
            Return l_IsMet
        End Get
    End Property

End Class
