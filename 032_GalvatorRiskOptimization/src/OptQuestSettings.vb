' Each gene's OptQuest variable definition is collected in parallel lists, and these are turned
' into engine variables in the same order. AddVariablesToEngine creates one COptQuestVariable per
' gene and registers each with the server, then returns the list. AddBudgetConstraintsToEngine
' needs that list to build one sum-equals-total constraint per budget group. EFAddConstraint adds
' the efficient-frontier constraint, either as a linear expression over the variable names or on a
' separate user-controlled variable. The Variable_Add methods must be called once per gene, in
' gene order, before AddVariablesToEngine, whose gene count check rejects any mismatch.
Imports com.opttek.optquest
Imports Galvator.DT.Core
Imports Galvator.Risk.Main

Public Class OptQuestSettings

  ''' <summary>
  ''' These five lists are parallel: entry i of each describes the same variable. Only
  ''' Variable_AddInternal appends to them, so they always have equal length.
  ''' </summary>
  Private m_Variables_OptQuestVarType As New List(Of OQVariableType)
  Private m_Variables_Names As New List(Of String)
  Private m_Variables_MinValues As New List(Of Double)
  Private m_Variables_MaxValues As New List(Of Double)
  Private m_Variables_StepSizes As New List(Of Double)

  Private m_Context As RiskContext

  ''' <summary>
  ''' Entry i of CellSums and AdjustableGroupNumbers describes one budget group. VariablePositions
  ''' is one flat list of variable indices that the groups consume one after another. Values are
  ''' held as Double and converted with CInt where used.
  ''' </summary>
  Public BudgetGroups_CellSums As New List(Of Double)
  Public BudgetGroups_AdjustableGroupNumbers As New List(Of Double)
  Public BudgetGroups_VariablePositions As New List(Of Double)

  Public Sub New(ByVal p_Context As RiskContext)
    m_Context = p_Context
  End Sub

  ''' <summary>
  ''' Continuous, Integer and Permutation variables pass -1 for the unused step size, and
  ''' Permutation also passes -1 for both bounds. AddVariablesToEngine never reads those
  ''' placeholders for those types.
  ''' </summary>
  Friend Sub Variable_AddInternal(p_VariableType As OQVariableType, ByVal p_Name As String, p_MinValue As Double, p_MaxValue As Double, p_StepSize As Double)

    m_Variables_OptQuestVarType.Add(p_VariableType)
    m_Variables_Names.Add(p_Name)
    m_Variables_MinValues.Add(p_MinValue)
    m_Variables_MaxValues.Add(p_MaxValue)
    m_Variables_StepSizes.Add(p_StepSize)

  End Sub

  Public Sub Variable_AddContinuous(p_Name As String, p_MinValue As Double, p_MaxValue As Double)
    Variable_AddInternal(OQVariableType.Continuous, p_Name, p_MinValue, p_MaxValue, -1)
  End Sub

  Public Sub Variable_AddDiscrete(p_Name As String, p_MinValue As Double, p_MaxValue As Double, p_DiscreteStepSize As Double)
    Variable_AddInternal(OQVariableType.Discrete, p_Name, p_MinValue, p_MaxValue, p_DiscreteStepSize)
  End Sub

  Public Sub Variable_AddInteger(p_Name As String, p_MinValue As Double, p_MaxValue As Double)
    Variable_AddInternal(OQVariableType.IntegerType, p_Name, p_MinValue, p_MaxValue, -1)
  End Sub

  Public Sub Variable_AddPermutation(p_Name As String)
    Variable_AddInternal(OQVariableType.Permutation, p_Name, -1, -1, -1)
  End Sub

  Public Sub Variable_AddDesign(p_Name As String, p_MinValue As Double, p_MaxValue As Double, p_StepSize As Double)
    Variable_AddInternal(OQVariableType.Design, p_Name, p_MinValue, p_MaxValue, p_StepSize)
  End Sub

  Friend Function AddVariablesToEngine(p_Context As RiskContext, ByVal p_OQServer As OptQuestServer) As List(Of COptQuestVariable)

    Dim returnValue As New List(Of COptQuestVariable)

    With p_Context.OptRunInfo

      ' A count mismatch means the Variable_Add calls did not cover every gene exactly once, so
      ' the method stops before it registers anything.
      If .NumGenes <> m_Variables_OptQuestVarType.Count Then
        Throw New PalException(System.Reflection.MethodBase.GetCurrentMethod.Name & ": RunInfo.numGenes <> m_Variables_OptQuestVarType.Count")
      End If

      ' Engine variables are created in the order they were added, so index i of the returned list
      ' is gene i. AddBudgetConstraintsToEngine relies on this when it looks up
      ' BudgetGroups_VariablePositions.
      For i As Integer = 0 To .NumGenes - 1

        Select Case m_Variables_OptQuestVarType(i)
          Case OQVariableType.Continuous
            returnValue.Add(New COptQuestContinuousVariable(m_Variables_Names(i), m_Variables_MinValues(i), m_Variables_MaxValues(i)))
          Case OQVariableType.Discrete
            returnValue.Add(New COptQuestDiscreteVariable(m_Variables_Names(i), m_Variables_MinValues(i), m_Variables_MaxValues(i), m_Variables_StepSizes(i)))
          Case OQVariableType.IntegerType
            returnValue.Add(New COptQuestIntegerVariable(m_Variables_Names(i), m_Variables_MinValues(i), m_Variables_MaxValues(i)))
          Case OQVariableType.Permutation
            returnValue.Add(New COptQuestPermutationVariable(m_Variables_Names(i)))
          Case OQVariableType.Design
            returnValue.Add(New COptQuestDesignVariable(m_Variables_Names(i), m_Variables_MinValues(i), m_Variables_MaxValues(i), m_Variables_StepSizes(i)))
          Case Else
            Throw New PalException(System.Reflection.MethodBase.GetCurrentMethod.Name & ": unrecognized variable type")
        End Select

        ' Each variable is registered with the server as soon as it is created. A Case Else throw
        ' therefore leaves the earlier variables already added.
        p_OQServer.AddVariable(returnValue.Last)

      Next
    End With

    Return returnValue

  End Function

  '<summary>
  '' ''Add sum constraints to the engine.
  '' ''Complements function AddVariablesToEngine.
  '<summary>
  Public Sub AddBudgetConstraintsToEngine(p_OQServer As OptQuestServer, p_Variables As List(Of COptQuestVariable))


    Dim grpNum As Integer
    Dim eqConst As COptQuestEQConstraint
    Dim varPos As Integer

    ' varPos is not reset for each group. For example, if group 0 has 2 cells and group 1 has 3,
    ' group 0 uses positions 0–1 and group 1 uses positions 2–4.
    For i As Integer = 0 To BudgetGroups_AdjustableGroupNumbers.Count - 1


      ' The constraint's target is the group's cell sum. Every member variable is later added with
      ' coefficient 1, so the constraint forces the variables' total to equal that sum.
      eqConst = New com.opttek.optquest.COptQuestEQConstraint("Budget" & BudgetGroups_AdjustableGroupNumbers(i), BudgetGroups_CellSums(i))


      ' A zero sum gets a fixed tolerance: with 4 genes it is 0.00001/4 = 2.5E-6. Otherwise the
      ' tolerance scales with the sum: a sum of 1000 and 4 genes gives 1000 × 100000 × 2.22E-16 /
      ' 4 ≈ 5.55E-9.
      Dim tolerance As Double
      If BudgetGroups_CellSums(i) = 0 Then
        tolerance = CType(0.00001 / m_Context.OptRunInfo.NumGenes, Double)
      Else
        tolerance = CType((100000.0R * BudgetGroups_CellSums(i) * 2.22E-16) / m_Context.OptRunInfo.NumGenes, Double)
      End If

      eqConst.SetTolerance(tolerance)

      For j As Integer = 1 To m_Context.OptRunInfo.GroupCellCounts(CInt(BudgetGroups_AdjustableGroupNumbers(i)))
        eqConst.AddVariable(p_Variables(CInt(BudgetGroups_VariablePositions(varPos))), 1)
        varPos += 1
      Next
      p_OQServer.AddConstraint(eqConst)
    Next i

  End Sub

  '<summary>
  '' ''Add Efficient Frontier Constraint (p_EFLinearConstraintTesting_Index has no meaning and should be its default value unless you are
  '' ''testing for the case where the constraint is linearized)
  '<summary>
  Public Sub EFAddConstraint(ByVal p_Server As OptQuestServer, ByVal p_EFLinearConstraintTesting As Boolean, ByVal p_EFLinearConstraintTesting_Index As Integer)

    ' The constrained function decides which form is used. When it is not treated as linear, the
    ' frontier is applied through a user-controlled variable instead of a coefficient expression.
    If m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_DecidedToNotTreatAsLinear Then
      EFAddConstraint_Nonlinear(p_Server)
    Else
      EFAddConstraint_Linear(p_Server, p_EFLinearConstraintTesting, p_EFLinearConstraintTesting_Index)
    End If
  End Sub

  '<summary>
  '' ''Add the Efficient Frontier Budget Constraint as a linear string constraint.
  '' ''If we're in this function, then the computed linear coefficients have values that allow this routine to work.
  '<summary>
  Private Sub EFAddConstraint_Linear(ByVal p_Server As OptQuestServer, ByVal p_EFLinearConstraintTesting As Boolean, ByVal p_EFLinearConstraintTesting_Index As Integer)

    Dim eFConstraintExpression As String = ""
    Dim budgetCellCounter As Integer
    Dim coeffForAdjustableByBudgetCellCounter As String = ""

    With m_Context.OptRunInfo
      ' Builds terms such as "c0*name0 + c1*name1". Each coefficient comes from the function's
      ' linear coefficient for that budget cell. The variable name is found through
      ' OQRecipeBudgetAdjustableCellIndices, which maps each budget cell to its gene index.
      For budgetCellCounter = 0 To (.OQRecipeBudgetCellCount - 1)

        If budgetCellCounter > 0 Then eFConstraintExpression = eFConstraintExpression & " + "
        coeffForAdjustableByBudgetCellCounter = FormatNumberForOptQuest_English(.CurrentOptModel.EFRunInfo.EFConstrainedItem.TheFunction.OQ_GetLinearCoefficient(budgetCellCounter))
        eFConstraintExpression = eFConstraintExpression & coeffForAdjustableByBudgetCellCounter & "*" & m_Variables_Names(.OQRecipeBudgetAdjustableCellIndices(budgetCellCounter))

      Next budgetCellCounter

      eFConstraintExpression = eFConstraintExpression & " " & OptUtilsGeneral.ConstraintOperatorToString(.CurrentOptModel.EFRunInfo.EFOperator_Cached)

      ' In testing mode the right-hand side is the single initial value at
      ' p_EFLinearConstraintTesting_Index. Otherwise it is a parenthesised list of the final
      ' constraining values.
      If p_EFLinearConstraintTesting Then
        eFConstraintExpression = eFConstraintExpression & " " & FormatNumberForOptQuest_English(.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(p_EFLinearConstraintTesting_Index))
      Else

        eFConstraintExpression = eFConstraintExpression & " ("
        ' The Mod cycles through the values. With three values a, b, c the list reads a,b,c,a,b,c…
        ' for 1500 entries. An empty collection makes the upper bound 0, so the loop does not run
        ' and the list is "()".
        For i As Integer = 1 To (NUM_TIMES_SEQUENCE_OF_CONSTRAINING_VALUES_REPEATED * .CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count)
          If i > 1 Then eFConstraintExpression = eFConstraintExpression & ","
          eFConstraintExpression = eFConstraintExpression & FormatNumberForOptQuest_English(.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final((i - 1) Mod .CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count))
        Next i
        eFConstraintExpression = eFConstraintExpression & ")"
      End If

      If m_Context.DebugLog.Enabled Then
        m_Context.DebugLog.WriteText("EFAddConstraint_Linear, about to AddStringConstraint using this string: " & eFConstraintExpression, False)
      End If
      ' The constraint object is kept on EFRunInfo as well as being handed to the server.
      .CurrentOptModel.EFRunInfo.EFConstraintLinear = New COptQuestStringConstraint("EFLinearConstraint", eFConstraintExpression)
      p_Server.AddConstraint(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstraintLinear)
      If m_Context.DebugLog.Enabled Then
        m_Context.DebugLog.WriteText("EFAddConstraint_Linear, COptQuestStringConstraint created.", False)
      End If
      ' A tolerance is set only for inequality operators, and it is shared across genes. For
      ' example, a precision of 0.01 with 5 genes gives 0.01/5 = 0.002.
      If .CurrentOptModel.EFRunInfo.EFOperator_Cached <> OptimizerConstraintOperator.Equal Then
        If m_Context.DebugLog.Enabled Then
          m_Context.DebugLog.WriteText("EFAddConstraint_Linear, about to SetConstraintTolerance to this value: " & m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.ConstraintPrecision / m_Context.OptRunInfo.NumGenes, False)
        End If
        m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstraintLinear.SetTolerance(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedItem.ConstraintPrecision / m_Context.OptRunInfo.NumGenes)
        If m_Context.DebugLog.Enabled Then
          m_Context.DebugLog.WriteText("EFAddConstraint_Linear, SetTolerance returned", False)
        End If

      End If

    End With

  End Sub

  '<summary>
  '' ''Add the Efficient Frontier Budget Constraint as a string constraint on a user-controlled variable.
  '<summary>
  Private Sub EFAddConstraint_Nonlinear(ByVal p_Server As OptQuestServer)

    Dim eFConstraintExpression As String = ""
    Dim i As Integer
    Dim p_CollectionOfConstrainingValues As List(Of Double)

    With m_Context.OptRunInfo.CurrentOptModel

      ' The variable is added to the server before the constraint that names it. The expression
      ' then reads "EFUserControlledVariable op (v1,v2,…)", repeating the values in the same way
      ' as the linear form.
      .EFRunInfo.EFUserControlledVariable = New COptQuestUserControlledVariable("EFUserControlledVariable")
      p_Server.AddVariable(.EFRunInfo.EFUserControlledVariable)
      p_CollectionOfConstrainingValues = .EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final

      eFConstraintExpression = "EFUserControlledVariable"
      eFConstraintExpression = eFConstraintExpression & " " & OptUtilsGeneral.ConstraintOperatorToString(.EFRunInfo.EFOperator_Cached) & " ("

      For i = 1 To (NUM_TIMES_SEQUENCE_OF_CONSTRAINING_VALUES_REPEATED * p_CollectionOfConstrainingValues.Count)
        If i > 1 Then eFConstraintExpression = eFConstraintExpression & ","
        eFConstraintExpression = eFConstraintExpression & FormatNumberForOptQuest_English(p_CollectionOfConstrainingValues((i - 1) Mod p_CollectionOfConstrainingValues.Count))
      Next i

      eFConstraintExpression = eFConstraintExpression & ")"

      If m_Context.DebugLog.Enabled Then
        m_Context.DebugLog.WriteText("EFAddConstraint_Nonlinear, about to add string constraint using this string: " & eFConstraintExpression, False)
      End If
      .EFRunInfo.EFConstraintNonLinear = New COptQuestStringConstraint("EFNonlinearConstraint", eFConstraintExpression)
      p_Server.AddConstraint(.EFRunInfo.EFConstraintNonLinear)
      If m_Context.DebugLog.Enabled Then
        m_Context.DebugLog.WriteText("EFAddConstraint_Nonlinear, string constraint added", False)
      End If

    End With

  End Sub

  ''' <summary>
  ''' Str always writes a period as the decimal separator, whatever the culture, and puts a leading
  ''' space before non-negative numbers. Trim removes that space, so Str(2.5) = " 2.5" becomes
  ''' "2.5".
  ''' </summary>
  Private Function FormatNumberForOptQuest_English(ByVal x As Double) As String
    Return Trim(Str(x))
  End Function

  '<summary>
  ' ''indicates the number of times the sequence of constraining values will be repeated on the
  ' ''string constraint of the Efficient Frontier.
  '<summary>
  Private Const NUM_TIMES_SEQUENCE_OF_CONSTRAINING_VALUES_REPEATED As Int32 = 500

End Class
