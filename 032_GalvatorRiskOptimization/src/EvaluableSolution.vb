' Wraps one OptQuest solution, or Nothing when the original decision values were forced, so it can
' be evaluated on the multi-core path. MultiCoreRun fills a NumGenes-long array of adjustable-cell
' values from the original values or the solution's variables, maps the OptQuest iteration to a
' Dtools solution ID, and passes both to RiskOptMultiCoreRunVB.
Imports Galvator.Risk.Main

Friend Class EvaluableSolution
    Private m_Context As Main.RiskContext
    Private m_Solution As com.opttek.optquest.COptQuestSolution

    Friend Sub New(ByVal p_Context As Main.RiskContext, ByVal p_Solution As com.opttek.optquest.COptQuestSolution)
        m_Context = p_Context
        m_Solution = p_Solution
    End Sub

    Friend Sub MultiCoreRun(p_Variables As List(Of com.opttek.optquest.COptQuestVariable))
        Dim l_AdjustableCellValues(m_Context.OptRunInfo.NumGenes - 1) As Double

        If (m_Solution Is Nothing) Then
            'handle VERY special case where the original values were forced (in that the solution *is* the original values of the decision variables)
            l_AdjustableCellValues = CType(m_Context.OptRunInfo.AllAdjustableCells_OriginalValues.Clone(), Double())
        Else
            OptQuestUtils.OptQuestGetSolutionVariableValues(m_Context, m_Solution, p_Variables, l_AdjustableCellValues)
        End If

        ' The mapping also takes the forced-originals flag, since a Nothing solution reports ID 0
        ' here.
        Dim l_SolutionIDDtools As Integer = OptQuestUtils.OptQuestSolutionID_To_DtoolsSolutionID(SolutionID_OptQuest, m_Context.OptRunInfo.OQOriginalValuesWereForcedOnFirstTrial)
        If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteText("About to call RiskOptMultiCoreRunVB with l_SolutionIDDtools " & l_SolutionIDDtools)
        If Me.m_Context.DebugLog.Enabled Then Me.m_Context.DebugLog.WriteEnumerable(l_AdjustableCellValues, "l_AdjustableCellValues that's getting passed to RiskOptMultiCoreRunVB", 20)
        DT.XLUtil.Dtools.RiskOptMultiCoreRunVB(Me.m_Context, l_AdjustableCellValues, l_SolutionIDDtools)

    End Sub

    Friend ReadOnly Property SolutionID_OptQuest As Integer
        Get
            If (m_Solution Is Nothing) Then
                ' 0 stands for the forced original-values solution, which has no OptQuest
                ' iteration.
                Return 0
            Else
                Return m_Solution.GetIteration
            End If
        End Get
    End Property

    Friend ReadOnly Property OptQuestSolution As com.opttek.optquest.COptQuestSolution
        Get
            Return m_Solution
        End Get
    End Property

End Class
