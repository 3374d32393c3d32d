' Wraps one OptQuest solution, or Nothing for the trial that uses the original adjustable cell
' values, and passes its cell values to the multi-core runner. MultiCoreRun chooses where the
' values come from, converts the OptQuest iteration to the Dtools solution ID, logs both when
' debug logging is on, and then calls Dtools.RiskOptMultiCoreRunVB.
#Region "Imports statement"
Option Strict On

Imports Galvator.Evolver.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core

Imports com.opttek.optquest
#End Region

Friend Class EvaluableSolution

    Private m_Context As EvolverContext
    Private m_Solution As COptQuestSolution
    Friend Sub New(ByVal p_Context As EvolverContext, ByVal p_Solution As COptQuestSolution)
        m_Context = p_Context
        m_Solution = p_Solution
    End Sub

    Friend Sub MultiCoreRun(ByVal p_Variables As List(Of COptQuestVariable))
        Dim l_AdjustableCellValues(m_Context.OptRunInfo.NumGenes - 1) As Double
        ' With no solution the originals are cloned, so the run gets its own array and the stored
        ' original values are not changed through it.
        If m_Solution Is Nothing Then
            l_AdjustableCellValues = CType(m_Context.OptRunInfo.AllAdjustableCells_OriginalValues.Clone, Double())
        Else
            OptQuestUtils.OptQuestGetSolutionVariableValues(m_Context, m_Solution, p_Variables, l_AdjustableCellValues)
        End If

        Dim l_SolutionIDDtools As Integer = OptQuestUtils.OptQuestSolutionID_To_DtoolsSolutionID(SolutionID_OptQuest, m_Context.OptRunInfo.OQOriginalValuesWereForcedOnFirstTrial)
        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteText("About to call RiskOptMultiCoreRunVB with l_SolutionIDDtools " & l_SolutionIDDtools, False)
        End If
        If m_Context.DebugLog.Enabled Then
            m_Context.DebugLog.WriteEnumerable(l_AdjustableCellValues, "l_AdjustableCellValues that's getting passed to RiskOptMultiCoreRunVB", 100)
        End If
        Dtools.RiskOptMultiCoreRunVB(m_Context, l_AdjustableCellValues, l_SolutionIDDtools)
    End Sub

    Friend ReadOnly Property SolutionID_OptQuest() As Integer
        Get
            ' 0 marks the original-values trial; MultiCoreRun converts it together with the
            ' forced-first-trial flag.
            If m_Solution Is Nothing Then Return 0
            Return m_Solution.GetIteration
        End Get
    End Property

    Friend ReadOnly Property OptQuestSolution() As COptQuestSolution
        Get
            Return m_Solution
        End Get
    End Property

End Class
