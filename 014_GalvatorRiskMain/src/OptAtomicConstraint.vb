Option Explicit On

#Region "Imports"

Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Simulation


Imports Microsoft.Office.Interop.Excel

Imports com.opttek.optquest

#End Region

''' <summary>
''' One condition of a parent constraint. It records whether the current trial meets the
''' condition and how far a failing trial misses it. It also holds the limits and tolerance used
''' when the condition is passed to OptQuest as linear constraints.
''' </summary>
Public Class OptAtomicConstraint

    Public AtomicConstraintIndex             As Integer
    Public AtomicFormula As String = ""
    Public AtomicDescription As String = ""
    Public NumberOfTrialsMet                 As Integer              'How many trials on which this AtomicConstraint has been met

    'Data for simple entry only.
    Dim m_SimpleEntry_ConstrainedCell        As Microsoft.Office.Interop.Excel.Range
    Dim m_SimpleEntry_ConstrainedCell_NumberFormat As String = ""
    Public SimpleEntry_LeftValue             As Double
    Public SimpleEntry_RightValue            As Double

    'Other data
    Dim m_HasRiskPrecedents As Boolean                               'Does this atomic constraint depend on any RISK precedents at all?
    ''' <summary>
    ''' HasRiskPrecedents_Get throws until HasRiskPrecedents_Set has been called, so the flag is
    ''' never read at its default of False.
    ''' </summary>
    Dim m_HasRiskPrecedentsHasBeenSet As Boolean ' set to true when HasRiskPrecedents is set


    'These variables determine how a constraint is to be treated during the current optimization (runtime).
    Public RuntimeMode                               As OptimizerConstraintEntryMode
    Public RuntimeFormulaUS                          As String = ""  '(Formula modes only, in U.S. English, in original form)
    Public IsMetOnCurrentTrial_DeterminedOutsideEngine      As Boolean              'Constraint Solver
    Public IsMetOnCurrentTrialAsSeenByOptimizationEngine    As Boolean
    Public LoosenedLimitsUsingTolerance                    As Boolean

    'Linear constraint fields
    Private m_OQ_LowerRequirementLimit                 As Double
    Private m_OQ_UpperRequirementLimit                 As Double
    Private m_OQ_OriginalValueOfEqualityConstraint     As Double
    ''' <summary>
    ''' The Original values are never changed after OQ_Initialize. Linear constraints are always
    ''' built from them, so loosening the working limits never widens what OptQuest receives.
    ''' </summary>
    Private m_OQ_OriginalValueOfLowerRequirementLimit  As Double
    Private m_OQ_OriginalValueOfUpperRequirementLimit  As Double
    ''' <summary>
    ''' Sharp means a strict inequality. A sharp limit is nudged just past its value and is
    ''' never loosened.
    ''' </summary>
    Private m_OQ_LowerRequirementIsSharp               As Boolean
    Private m_OQ_UpperRequirementIsSharp               As Boolean
    Private m_OQ_LEConstraint                          As COptQuestLEConstraint                 'Used to move constraints in and out of the optimization and also in the Constraint Solver optimization
    Private m_OQ_GEConstraint                          As COptQuestGEConstraint                 'Used to move constraints in and out of the optimization and also in the Constraint Solver optimization
    Private m_OQ_EQConstraint                          As COptQuestEQConstraint                 'Used to move constraints in and out of the optimization and also in the Constraint Solver optimization

    ''' <summary>
    ''' TheFunction stays Nothing until OQ_Initialize runs, and most members below read it.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, ByVal p_AtomicConstraintIndex As Integer, ByVal p_ParentConstraint As OptConstraintInMemory)
        MyBase.New()
        m_Context = p_Context
        AtomicConstraintIndex = p_AtomicConstraintIndex
        m_ParentConstraint = p_ParentConstraint
    End Sub
    ''' <summary>
    ''' A NaN limit means that side has no limit. NumPotentialLinear grows on every call for a
    ''' linear condition, so calling this twice counts the condition twice.
    ''' </summary>
    Public Sub OQ_Initialize(ByVal p_OQ_DecidedToNotTreatAsLinear As Boolean, _
                             ByVal p_OQ_LowerRequirementLimit As Double, _
                             ByVal p_OQ_UpperRequirementLimit As Double, _
                             ByVal p_OQ_OriginalValueOfEqualityConstraint As Double, _
                             ByVal p_OQ_LowerRequirementIsSharp As Boolean, _
                             ByVal p_OQ_UpperRequirementIsSharp As Boolean)
        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("AtomicConstraint.Initialize, p_OQ_DecidedToNotTreatAsLinear: " & p_OQ_DecidedToNotTreatAsLinear & ", p_OQ_LowerRequirementLimit: " & p_OQ_LowerRequirementLimit & ", p_OQ_UpperRequirementLimit: " & p_OQ_UpperRequirementLimit, False)
        End If
        m_TheFunction = New OptFunctionOfAdjustableCells(m_Context, p_OQ_DecidedToNotTreatAsLinear, Me, Nothing)
        If p_OQ_DecidedToNotTreatAsLinear = False Then
            m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear += 1
        End If
        m_OQ_LowerRequirementLimit = p_OQ_LowerRequirementLimit
        m_OQ_UpperRequirementLimit = p_OQ_UpperRequirementLimit
        m_OQ_OriginalValueOfEqualityConstraint = p_OQ_OriginalValueOfEqualityConstraint
        m_OQ_OriginalValueOfLowerRequirementLimit = p_OQ_LowerRequirementLimit
        m_OQ_OriginalValueOfUpperRequirementLimit = p_OQ_UpperRequirementLimit
        m_OQ_LowerRequirementIsSharp = p_OQ_LowerRequirementIsSharp
        m_OQ_UpperRequirementIsSharp = p_OQ_UpperRequirementIsSharp
        If (m_Context.OptRunInfo.OQRecipeBudgetCellCount > 0) AndAlso p_OQ_DecidedToNotTreatAsLinear = False Then
            Dim LinearRepresentation(0 To (m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)) As Object
        End If
    End Sub

    ''' <summary>
    ''' This only drops the references. If the constraints were added to an optimization, remove
    ''' them with OQ_RemoveLinearConstraintsFromOptQuest first, or they can no longer be removed
    ''' from here.
    ''' </summary>
    Public Sub CleanUpConstraints()
        m_OQ_LEConstraint = Nothing
        m_OQ_GEConstraint = Nothing
        m_OQ_EQConstraint = Nothing
    End Sub

    Private m_TheFunction As OptFunctionOfAdjustableCells

    Public ReadOnly Property TheFunction() As OptFunctionOfAdjustableCells
        Get
            TheFunction = m_TheFunction
        End Get
    End Property

    ''' <summary>
    ''' Epsilon is zero, so both limits are inclusive. With limits 0 and 10, a value of 10 is
    ''' met and 10.0000001 is not. A NaN limit is skipped, so a condition with no limits is
    ''' always met. A NaN value fails any limit that exists.
    ''' </summary>
    Public Function OQ_DetermineOutsideEngineIfMetOnCurrentTrial(ByVal p_ValueToBePassedToOptQuest As Double) As Boolean
        Const Epsilon = 0.0#
        OQ_DetermineOutsideEngineIfMetOnCurrentTrial = True
        If Not Double.IsNaN(m_OQ_LowerRequirementLimit) Then
            OQ_DetermineOutsideEngineIfMetOnCurrentTrial = OQ_DetermineOutsideEngineIfMetOnCurrentTrial And (p_ValueToBePassedToOptQuest >= (m_OQ_LowerRequirementLimit - Epsilon))
        End If
        If Not Double.IsNaN(m_OQ_UpperRequirementLimit) Then
            OQ_DetermineOutsideEngineIfMetOnCurrentTrial = OQ_DetermineOutsideEngineIfMetOnCurrentTrial And (p_ValueToBePassedToOptQuest <= (m_OQ_UpperRequirementLimit + Epsilon))
        End If
    End Function
    ''' <summary>
    ''' Returns a value that is sure to fail: +infinity when there is an upper limit, otherwise
    ''' -infinity. With both limits it returns +infinity. With neither it returns -infinity.
    ''' </summary>
    Public Function OQ_GetBadRequirementValue() As Double
        If Not Double.IsNaN(m_OQ_UpperRequirementLimit) Then
            'There is an upper limit.
            OQ_GetBadRequirementValue = DoubleUtil.VB6PositiveInfinity
        Else
            'There cannot be a constraint lower limit that was specified with > (no lower limit) if there were also a specified constraint upper limit
            'So there cannot be a constraint upper limit that was specified with < (no lower limit) if there were also a constraint lower limit.
            OQ_GetBadRequirementValue = DoubleUtil.VB6NegativeInfinity
        End If
    End Function

    Public ReadOnly Property OQ_LowerRequirementLimit() As Double
        Get
            OQ_LowerRequirementLimit = m_OQ_LowerRequirementLimit
        End Get
    End Property
    Public ReadOnly Property OQ_UpperRequirementLimit() As Double
        Get
            OQ_UpperRequirementLimit = m_OQ_UpperRequirementLimit
        End Get
    End Property

    'Method:        property ReportedAsNumber
    'Inputs:        none
    'Outputs:       Boolean
    'Description:   Is this a constraint that deals with a numerically valued cell (or basically Defined Class A4) as opposed
    '               to a TRUE/FALSE/Formula valued cell?

    Public ReadOnly Property ReportedAsNumber() As Boolean
        Get
            ' Formula mode is never reported as a number. Otherwise a condition is numeric
            ' when it is evaluated each simulation or is not a stochastic iteration
            ' constraint.
            If RuntimeMode = OptimizerConstraintEntryMode.Formula Then
                ReportedAsNumber = False
            Else
                If RuntimeEvaluationTime = OptimizerConstraintEvaluationTime.EachSimulation Then
                    ReportedAsNumber = True
                Else
                    ReportedAsNumber = Not TreatAsStochasticIterationConstraint
                End If
            End If
        End Get
    End Property


    'Method:        property SimpleEntry_ConstrainedCell
    'Inputs:        none
    'Outputs:       Excel.Range
    'Description:   Only used with simple entry to return a parent constraint's constrained cell.

    Public Property SimpleEntry_ConstrainedCell() As Microsoft.Office.Interop.Excel.Range
        Get
            SimpleEntry_ConstrainedCell = m_SimpleEntry_ConstrainedCell
        End Get
        Set(ByVal Value As Microsoft.Office.Interop.Excel.Range)
            m_SimpleEntry_ConstrainedCell = Value
            ' The number format is captured when the cell is set. Later format changes in the
            ' sheet are not seen. Assigning Nothing fails on the NumberFormat read.
            m_SimpleEntry_ConstrainedCell_NumberFormat = Value.NumberFormat
        End Set
    End Property
    ReadOnly Property SimpleEntry_ConstrainedCell_NumberFormat As String
        Get
            Return m_SimpleEntry_ConstrainedCell_NumberFormat
        End Get
    End Property

    Private m_ParentConstraint As OptConstraintInMemory
    Public ReadOnly Property ParentConstraint() As OptConstraintInMemory
        Get
            ParentConstraint = m_ParentConstraint
        End Get
    End Property


    'Method:        property FormatAsDate
    'Inputs:        none
    'Outputs:       Boolean
    'Description:   Format as date?  Used by Constraint Solver reports on atomic constraint breakdown.

    Public ReadOnly Property FormatAsDate() As Boolean
        Get
            If ReportedAsNumber AndAlso (Not m_SimpleEntry_ConstrainedCell Is Nothing) Then
                FormatAsDate = XLRange.IsDateType(m_SimpleEntry_ConstrainedCell)
            Else
                FormatAsDate = False
            End If
        End Get
    End Property


    Private m_Context As RiskContext


    'Method:        Sub OQ_AddLinearConstraintsToOptQuest
    'Inputs:        p_Optimization (COptQuestOptimization), p_AllVariables (a list of all adjustable cell variables)
    'Outputs:       none
    'Description:   Create pieces of COptQuestLinearConstraints that can be added in for an OQ_Linear recipe constraint.

    Public Sub OQ_AddLinearConstraintsToOptQuest(ByVal p_Optimization As COptQuestOptimization,
                                                 ByVal p_AllVariables As List(Of COptQuestVariable),
                                                 ByVal p_TightenSharpLinearConstraintsPassedToOptQuest As Boolean,
                                                 ByVal p_TightenNonSharpLinearConstraintsPassedToOptQuest As Boolean,
                                                 ByVal p_UseLinearProgramming As Boolean,
                                                 ByVal p_MILPTighteningDegreeForSharpConstraints As Integer,
                                                 ByVal p_MILPTighteningDegreeForNonsharpConstraints As Integer)
        Dim Val As Double
        If m_Context.DebugLog.Enabled = True Then
            m_Context.DebugLog.WriteText("OQ_AddLinearConstraintsToOptQuest, AtomicConstraintIndex: " & AtomicConstraintIndex & ", AtomicConstraintFormula: " & AtomicFormula, True)
        End If
        ' The intercept moves to the right-hand side because OptQuest sees only the variable
        ' terms. A limit of 100 with an intercept of 20 becomes 80.
        With m_Context.OptRunInfo
            'To account for the possibility that we have a <, we have a value <= requirementLimit - a _very_ small number that is designed just to 
            'ensure OptQuest's preference for >= style of constraint.  This code doesn't tighten the upper limit relative to the >= convention.
            'And does not tighten a lower limit to make it <= convention.  Follow the OptQuest convention for these.
            'OptQuest's convention is treat constraints as <, i.e., treat cell value for LHS GE constraint as cell value_OptQuest < requirementLimit.
            'The code here makes the following convention:  treat cell value for lower limit as cell value <= requirementLimit - epsilon.
            If Double.IsNaN(m_OQ_OriginalValueOfEqualityConstraint) Then
                ' Lower and upper limits each become their own constraint, so a two-sided
                ' condition adds both GE and LE.
                If Not Double.IsNaN(m_OQ_OriginalValueOfLowerRequirementLimit) Then
                    Val = m_OQ_OriginalValueOfLowerRequirementLimit - m_TheFunction.OQ_LinearIntercept
                    'Implementing the stricter convention of greater than as user entered for OptQuest, below
                    If m_OQ_LowerRequirementIsSharp Then
                        ' A strict lower limit is raised just above the value, because
                        ' OptQuest accepts the bound itself.
                        Val = OptUtilsGeneral.GetJustBarelyGreaterValue(Val)
                    End If
                    If (p_TightenSharpLinearConstraintsPassedToOptQuest And m_OQ_LowerRequirementIsSharp) Or (p_TightenNonSharpLinearConstraintsPassedToOptQuest And Not m_OQ_LowerRequirementIsSharp) Then
                        ' Tightening moves the bound one precision inward: 80 with a precision
                        ' of 1e-4 becomes 80.0001. The run-level flag records that some bound
                        ' was tightened.
                        Val = Val + ConstraintPrecision(True, p_UseLinearProgramming)
                        m_Context.OptRunInfo.TightenedLinearConstraintsPassedToOptQuest = True
                    End If
                    m_OQ_GEConstraint = New COptQuestGEConstraint("GELinConstraint#" & AtomicConstraintIndex, Val)
                    OQ_AddVariablesToConstraint(m_OQ_GEConstraint, p_AllVariables)
                    'To deal with binding constraints, we need, if the limiting version here is <= (GE), to just glance above to ensure that the number in the
                    'constraint is a little bit smaller than what OptQuest provides since OptQuest treats the limiting version of the constraint as
                    's < not s <= inside OptQuest...likewise backwards for >=
                    If m_OQ_LowerRequirementIsSharp Then
                        ' The tolerance is split across the variables. A precision of 1e-4
                        ' with 5 genes gives 2e-5, or 1.98e-5 for a sharp limit, which keeps a
                        ' nudged strict bound from being tolerated back to equality.
                        m_OQ_GEConstraint.SetTolerance((0.99 * ConstraintPrecision(True, p_UseLinearProgramming)) / m_Context.OptRunInfo.NumGenes)
                    Else
                        m_OQ_GEConstraint.SetTolerance(ConstraintPrecision(True, p_UseLinearProgramming) / m_Context.OptRunInfo.NumGenes)
                    End If
                    p_Optimization.AddConstraint(m_OQ_GEConstraint)
                End If
                If Not Double.IsNaN(m_OQ_OriginalValueOfUpperRequirementLimit) Then
                    Val = m_OQ_OriginalValueOfUpperRequirementLimit - m_TheFunction.OQ_LinearIntercept
                    'Implementing the stricter convention of less than as user entered for OptQuest, below
                    If m_OQ_UpperRequirementIsSharp Then
                        ' A strict upper limit is lowered just below the value, mirroring the
                        ' lower limit.
                        Val = OptUtilsGeneral.GetJustBarelySmallerValue(Val)
                    End If
                    If (p_TightenSharpLinearConstraintsPassedToOptQuest And m_OQ_UpperRequirementIsSharp) Or (p_TightenNonSharpLinearConstraintsPassedToOptQuest And Not m_OQ_UpperRequirementIsSharp) Then
                        Val = Val - ConstraintPrecision(False, p_UseLinearProgramming)
                        m_Context.OptRunInfo.TightenedLinearConstraintsPassedToOptQuest = True
                    End If
                    m_OQ_LEConstraint = New COptQuestLEConstraint("LELinConstraint#" & AtomicConstraintIndex, Val)
                    OQ_AddVariablesToConstraint(m_OQ_LEConstraint, p_AllVariables)
                    'To deal with binding constraints, we need, if the limiting version here is <= (GE), to just glance above to ensure that the number in the
                    'constraint is a little bit smaller than what OptQuest provides since OptQuest treats the limiting version of the constraint as
                    's < not s <= inside OptQuest...likewise backwards for >=
                    If m_OQ_UpperRequirementIsSharp Then
                        m_OQ_LEConstraint.SetTolerance((0.99 * ConstraintPrecision(False, p_UseLinearProgramming)) / m_Context.OptRunInfo.NumGenes)
                    Else
                        m_OQ_LEConstraint.SetTolerance(ConstraintPrecision(False, p_UseLinearProgramming) / m_Context.OptRunInfo.NumGenes)
                    End If
                    p_Optimization.AddConstraint(m_OQ_LEConstraint)
                End If
            Else
                ' An equality is never nudged or tightened. Its tolerance always uses the 0.99
                ' factor and the lower-limit precision, which is 0 when the working lower
                ' limit is NaN.
                Val = m_OQ_OriginalValueOfEqualityConstraint - m_TheFunction.OQ_LinearIntercept
                m_OQ_EQConstraint = New COptQuestEQConstraint("EQLinConstraint#" & AtomicConstraintIndex, Val)
                OQ_AddVariablesToConstraint(m_OQ_EQConstraint, p_AllVariables)
                m_OQ_EQConstraint.SetTolerance((0.99 * ConstraintPrecision(True, p_UseLinearProgramming)) / m_Context.OptRunInfo.NumGenes)
                p_Optimization.AddConstraint(m_OQ_EQConstraint)
            End If
            If m_Context.DebugLog.Enabled = True Then
                m_Context.DebugLog.WriteText("OQ_AddLinearConstraintsToOptQuest, Exiting", False)
            End If
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.IndentSubtract()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Safe to call when nothing was added, since each constraint is checked for Nothing. The
    ''' references are kept, so a second call passes the same constraints to RemoveConstraint
    ''' again.
    ''' </summary>
    Public Sub OQ_RemoveLinearConstraintsFromOptQuest(ByVal p_Optimization As COptQuestOptimization)
        If m_Context.DebugLog.Enabled = True Then
            m_Context.DebugLog.WriteText("OQ_RemoveLinearConstraintsFromOptQuest, AtomicConstraintIndex: " & AtomicConstraintIndex & ", AtomicConstraintFormula: " & AtomicFormula & ", RunInfo.NumTrialUnderWay: " & m_Context.OptRunInfo.NumTrialUnderWay, False)
        End If
        If Not m_OQ_LEConstraint Is Nothing Then
            p_Optimization.RemoveConstraint(m_OQ_LEConstraint)
            If m_Context.DebugLog.Enabled = True Then
                m_Context.DebugLog.WriteText("OQ_RemoveLinearConstraintsFromOptQuest, removing for m_OQ_LEConstraintID=" & m_OQ_LEConstraint.GetName, False)
            End If
        End If
        If Not m_OQ_GEConstraint Is Nothing Then
            p_Optimization.RemoveConstraint(m_OQ_GEConstraint)
            If m_Context.DebugLog.Enabled = True Then
                m_Context.DebugLog.WriteText("OQ_RemoveLinearConstraintsFromOptQuest, removing for m_OQ_GEConstraintID=" & m_OQ_GEConstraint.GetName, False)
            End If
        End If
        If Not m_OQ_EQConstraint Is Nothing Then
            p_Optimization.RemoveConstraint(m_OQ_EQConstraint)
            If m_Context.DebugLog.Enabled = True Then
                m_Context.DebugLog.WriteText("OQ_RemoveLinearConstraintsFromOptQuest, removing for m_OQ_EQConstraintID=" & m_OQ_EQConstraint.GetName, False)
            End If
        End If
        If m_Context.DebugLog.Enabled = True Then
            m_Context.DebugLog.WriteText("OQ_RemoveLinearConstraintsFromOptQuest, Exiting", False)
        End If
    End Sub
    ''' <summary>
    ''' Coefficient i belongs to the variable at OQRecipeBudgetAdjustableCellIndices(i). Only
    ''' recipe and budget cells enter, and with a count of zero the constraint gets no
    ''' variables.
    ''' </summary>
    Private Sub OQ_AddVariablesToConstraint(ByVal p_Constraint As COptQuestConstraint, ByVal p_AllVariables As List(Of COptQuestVariable))
        Dim i As Integer
        Dim Val As Double
        With m_Context.OptRunInfo
            For i = 0 To .OQRecipeBudgetCellCount - 1
                Val = m_TheFunction.OQ_GetLinearCoefficient(i)
                Call p_Constraint.AddVariable(p_AllVariables(.OQRecipeBudgetAdjustableCellIndices(i)), Val)
            Next i
        End With
    End Sub

    'Property:      ConstraintSolver_DeviationOnCurrentTrial
    'Returns:       Double
    'Requires:      Nothing
    'Description:   Return how far current cell is from its constraint.  If trial is met, return 0.  If trial is not met, then
    '               return difference between current current cell value and the limit.

    Public ConstraintSolver_DeviationOnFirstFailedTrial As Double
    ''' <summary>
    ''' Only valid once the run has determined met/not met for this trial; otherwise this
    ''' throws. A met condition returns 0. A failing one returns the solver value from the
    ''' hidden sheet, or +infinity when that cell is not numeric.
    ''' </summary>
    Public ReadOnly Property ConstraintSolver_DeviationOnCurrentTrial() As Double
        Get
            Dim ConstraintSolverCell As Microsoft.Office.Interop.Excel.Range = Nothing
            If Not m_Context.OptRunInfo.ConstraintSolver_BooleanValuesDetermined Then
                Throw New PalException("ConstraintSolver_DeviationOnCurrentTrial called with ConstraintSolver_BooleanValuesDetermined false.")
            End If
            If IsMetOnCurrentTrial_DeterminedOutsideEngine Then
                'Return 0 to indicate that this cell passes
                ConstraintSolver_DeviationOnCurrentTrial = 0#
            Else
                ConstraintSolverCell = m_Context.OptRunInfo.ModelInWorkbook(True).AtomicConstraintSection_GA_GetCell(AtomicConstraintIndex, OptimizerGAConstraintTempColumn.ConstraintSolverValue)
                If XLRange.CellIsConvertibleToDouble(ConstraintSolverCell) Then
                    ConstraintSolver_DeviationOnCurrentTrial = XLRange.CellToDouble(ConstraintSolverCell, Double.NaN)
                Else
                    ConstraintSolver_DeviationOnCurrentTrial = DoubleUtil.VB6PositiveInfinity
                End If
                ' A failing condition must never report exactly 0, which would read as met, so
                ' an exact 0 becomes 1e-10.
                If ConstraintSolver_DeviationOnCurrentTrial = 0.0# Then
                    ConstraintSolver_DeviationOnCurrentTrial = 1.0E-10
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' A deviation of 0 means nothing has been stored yet, so only the first failing trial is
    ''' kept. Once stored, it never drops back to 0 because of the clamp below.
    ''' </summary>
    Public Sub ConstraintSolver_CheckIfDeviationOnFirstFailedTrialNeedsToBeStored()
        If Not m_Context.OptRunInfo.ConstraintSolver_BooleanValuesDetermined Then
            Throw New PalException("ConstraintSolver_CheckIfDeviationOnFirstFailedTrialNeedsToBeStored called with ConstraintSolver_BooleanValuesDetermined false.")
        Else
            If (ConstraintSolver_DeviationOnFirstFailedTrial = 0.0#) AndAlso (IsMetOnCurrentTrial_DeterminedOutsideEngine = False) Then
                ConstraintSolver_DeviationOnFirstFailedTrial = ConstraintSolver_DeviationOnCurrentTrial
                'A failed constraint must not be stored with a deviation of (nearly) zero,
                'so the deviation is kept at least slightly different from zero
                'in order that these failed constraints do not distort the calculations.
                If ConstraintSolver_DeviationOnFirstFailedTrial < 1.0E-10 Then
                    ConstraintSolver_DeviationOnFirstFailedTrial = 1.0E-10
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' True only for conditions evaluated each iteration that still depend on the simulation:
    ''' always under a macro, otherwise when there are RISK precedents. Under Automatic,
    ''' EachIteration arises only with no macro and no precedents, so this can be true only for
    ''' an explicit EachIteration setting.
    ''' </summary>
    Public ReadOnly Property TreatAsStochasticIterationConstraint() As Boolean
        Get
            If RuntimeEvaluationTime = OptimizerConstraintEvaluationTime.EachIteration Then
                If m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro(m_Context) Then
                    Return True
                Else
                    Return HasRiskPrecedents_Get()
                End If
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Only non-sharp limits of linear conditions are widened, by one precision each: a lower
    ''' limit of 100 with a precision of 1e-4 becomes 99.9999. The hidden sheet is updated so it
    ''' matches the working limit.
    ''' </summary>
    Public Sub OQ_LoosenRequirementLimitsAroundLinearConstraints()
        Dim CurHidden As OptHiddenSheet
        If Not m_TheFunction.OQ_DecidedToNotTreatAsLinear Then
            CurHidden = m_Context.OptRunInfo.ModelInWorkbook(True)
            If (Not Double.IsNaN(m_OQ_LowerRequirementLimit)) And (Not m_OQ_LowerRequirementIsSharp) Then
                m_OQ_LowerRequirementLimit -= ConstraintPrecision(True, False)
                CurHidden.AtomicConstraintSection_OptQuest_GetCell(AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementLowerLimit).Value = m_OQ_LowerRequirementLimit
                LoosenedLimitsUsingTolerance = True
            End If
            If (Not Double.IsNaN(m_OQ_UpperRequirementLimit)) And (Not m_OQ_UpperRequirementIsSharp) Then
                m_OQ_UpperRequirementLimit += ConstraintPrecision(False, False)
                CurHidden.AtomicConstraintSection_OptQuest_GetCell(AtomicConstraintIndex, OptimizerOQConstraintTempColumn.RequirementUpperLimit).Value = m_OQ_UpperRequirementLimit
                LoosenedLimitsUsingTolerance = True
            End If
            CurHidden = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A side with no limit has precision 0.
    ''' </summary>
    Public Function ConstraintPrecision(ByVal p_ForLowerLimit As Boolean, p_LinearProgramming As Boolean) As Double
        If (p_ForLowerLimit = True) And (Double.IsNaN(m_OQ_LowerRequirementLimit)) Then
            Return 0.0#
        ElseIf (p_ForLowerLimit = False) And (Double.IsNaN(m_OQ_UpperRequirementLimit)) Then
            Return 0.0#
        Else
            Dim IsSharp As Boolean
            If p_ForLowerLimit Then
                IsSharp = m_OQ_LowerRequirementIsSharp
            Else
                IsSharp = m_OQ_UpperRequirementIsSharp
            End If
            Dim order As Integer
            Dim median As Double
            ' A parent Precision of -1 means automatic: one millionth of the median's order of
            ' magnitude. For example, an order of 3 gives 1e-3. Sharpness and linear
            ' programming do not change the result. Any other parent value is returned as is.
            If m_ParentConstraint.Precision = -1 Then
                If IsSharp Then
                    Return 10 ^ (DoubleUtil.OrderOfMagnitude(TheFunction.Median) - 6)
                ElseIf p_LinearProgramming Then
                    Return 10 ^ (DoubleUtil.OrderOfMagnitude(TheFunction.Median) - 6)
                Else
                    median = TheFunction.Median
                    order = DoubleUtil.OrderOfMagnitude(TheFunction.Median)
                    Return 10 ^ (DoubleUtil.OrderOfMagnitude(TheFunction.Median) - 6)
                End If
            Else
                Return m_ParentConstraint.Precision
            End If
        End If
    End Function

    Sub HasRiskPrecedents_Set(p_NewValue As Boolean)
        m_HasRiskPrecedents = p_NewValue
        m_HasRiskPrecedentsHasBeenSet = True
    End Sub
    ''' <summary>
    ''' Reached through RuntimeEvaluationTime and TreatAsStochasticIterationConstraint, so
    ''' HasRiskPrecedents_Set must run before either is read in those modes.
    ''' </summary>
    Function HasRiskPrecedents_Get() As Boolean
        If m_HasRiskPrecedentsHasBeenSet = False Then
            Throw New PalException("HasRiskPrecedents_Get called before HasRiskPrecedents_Set")
        End If
        Return m_HasRiskPrecedents
    End Function

    ''' <summary>
    ''' The checks are ordered. Soft constraints, and simple entry with a statistic other than
    ''' DistributionStatistic, are always evaluated each simulation. Automatic then depends on a
    ''' macro and on RISK precedents. Only after that is the parent's explicit setting used.
    ''' </summary>
    Public ReadOnly Property RuntimeEvaluationTime() As OptimizerConstraintEvaluationTime
        Get
            Dim IsDistributionStatistic As Boolean
            If (ParentConstraint.EntryMode = OptimizerConstraintEntryMode.Simple) AndAlso (ParentConstraint.SimpleEntry_StatisticToConstrain <> OptimizerStatistic.DistributionStatistic) Then
                'Means we're listed as simple entry.
                'Then we take our types from the parent (which equals everything in the case of simple entry).
                'We'll just always refer to ParentConstraint even if we're simple entry
                IsDistributionStatistic = True
            End If
            If ParentConstraint.ConstraintType = OptimizerConstraintType.Soft Then
                RuntimeEvaluationTime = OptimizerConstraintEvaluationTime.EachSimulation
            ElseIf IsDistributionStatistic Then
                RuntimeEvaluationTime = OptimizerConstraintEvaluationTime.EachSimulation

            ElseIf ParentConstraint.EvaluationTime = OptimizerConstraintEvaluationTime.Automatic Then
                ' The precedents flag is not read under a macro, so it need not be set in that
                ' case.
                If m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro(m_Context) Then
                    'No need to calculate the formula at all given a macro.  
                    'It's always evaluated each simulation due to the fact that any macro constrained cell value could change because the workbook changed
                    'No need to keep OptQuest linear representation.
                    RuntimeEvaluationTime = OptimizerConstraintEvaluationTime.EachSimulation
                Else
                    'Base evaluation decision on formula being dependent on a risk model simulation output or not.
                    If HasRiskPrecedents_Get() Then
                        RuntimeEvaluationTime = OptimizerConstraintEvaluationTime.EachSimulation
                    Else
                        RuntimeEvaluationTime = OptimizerConstraintEvaluationTime.EachIteration
                    End If
                End If
            Else
                RuntimeEvaluationTime = ParentConstraint.EvaluationTime
            End If
        End Get
    End Property
    ''' <summary>
    ''' Nothing for conditions not reported as numbers. The formatter is created on first use
    ''' and cached, so later changes to FormatAsDate or the cell's format are not reflected.
    ''' </summary>
    Private m_NumberFormatter As Galvator.DT.XLUtil.OptimizationNumberFormatter
    Public ReadOnly Property NumberFormatter As Galvator.DT.XLUtil.OptimizationNumberFormatter
        Get
            If Not ReportedAsNumber Then
                Return Nothing
            End If
            If m_NumberFormatter Is Nothing Then
                If ParentConstraint.SimpleEntry_StatisticToConstrain = Galvator.DT.Core.OptimizerStatistic.DistributionStatistic Then
                    m_NumberFormatter = New Galvator.DT.XLUtil.OptimizationNumberFormatter(m_Context, Galvator.DT.Core.OptQuantityType.ConstrainedCell, FormatAsDate, False, SimpleEntry_ConstrainedCell_NumberFormat)
                Else
                    m_NumberFormatter = New Galvator.DT.XLUtil.OptimizationNumberFormatter(ParentConstraint.SimpleEntry_StatisticToConstrain, m_Context, Galvator.DT.Core.OptQuantityType.ConstrainedCell, FormatAsDate, Double.NaN, SimpleEntry_ConstrainedCell_NumberFormat)
                End If
            End If
            Return m_NumberFormatter
        End Get
    End Property
End Class
