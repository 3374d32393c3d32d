' Holds the objective's function of adjustable cells and passes its linear coefficients to an
' OptQuest objective function. The constructor always creates the function with non-linear
' treatment off, and initialization may set that flag later.
Imports com.opttek.optquest
Imports Galvator.DT.Reporting

Partial Public Class OptObjectiveFunction
    Private m_TheFunction As OptFunctionOfAdjustableCells

    Public Sub New(ByVal p_Context As EvolverContext)
        m_Context = p_Context
        m_TheFunction = New OptFunctionOfAdjustableCells(p_Context, False, Nothing, Me, Nothing)
    End Sub

    Public ReadOnly Property TheFunction() As OptFunctionOfAdjustableCells
        Get
            TheFunction = m_TheFunction
        End Get
    End Property

    ''' <summary>
    ''' Coefficient i goes to the variable found through OQRecipeBudgetAdjustableCellIndices(i), the
    ''' same mapping the atomic constraints use.
    ''' </summary>
    Public Sub OQ_AddVariablesToOptQuestLinearObjectiveFunction(ByVal p_LibraryObjectiveFunction As COptQuestObjectiveFunction, ByVal p_AllVariables As List(Of COptQuestVariable))
        Dim l_Index As Integer
        With m_Context.OptRunInfo
            For l_Index = 0 To .OQRecipeBudgetCellCount - 1
                p_LibraryObjectiveFunction.AddVariable(p_AllVariables(.OQRecipeBudgetAdjustableCellIndices(l_Index)), m_TheFunction.OQ_GetLinearCoefficient(l_Index))
                If m_Context.DebugLog.Enabled Then
                    m_Context.DebugLog.WriteText("OQ_AddVariablesToOptQuestLinearObjectiveFunction, added variable " & l_Index & " with coefficient " & m_TheFunction.OQ_GetLinearCoefficient(l_Index), False)
                End If
            Next
        End With
    End Sub
End Class
