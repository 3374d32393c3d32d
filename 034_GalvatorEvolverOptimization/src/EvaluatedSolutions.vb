Imports Galvator.Evolver.Main

''' <summary>Using a user-defined key such as solution number, stores EvaluatedSolution instances</summary>
''' <remarks>Don't implement IxCollection because EvaluatedSolution instances are not solution strings</remarks>
Public Class EvaluatedSolutions
    Inherits Dictionary(Of Integer, EvaluatedSolution)

#Region "Private Member Variables"
    ''' <summary>
    ''' Starts at 0, so the first solution returned is the one with key 1.
    ''' </summary>
    Private m_LastReturnedSolutionIndex As Integer
#End Region

    ''' <summary>Get the EvaluatedSolution with a user-defined key 1 higher than the key of the last evaluated solution returned by this method</summary>
    ''' <value></value>
    ''' <returns>The appropriate EvaluatedSolution, or Nothing if it was not found (or it was found but already returned earlier, by this method).</returns>
    ''' <remarks></remarks>
    Friend Function GetAndRemoveNextConsecutiveSolution() As EvaluatedSolution
        Dim l_EvaluatedSolution As EvaluatedSolution = Nothing

        ' Only the next consecutive key is returned. If it is missing, the method returns
        ' Nothing and the index does not advance, so later keys wait until the gap is filled.
        ' A returned entry is removed, so it is handed out only once.
        If ContainsKey(m_LastReturnedSolutionIndex + 1) Then
            l_EvaluatedSolution = Me.Item(m_LastReturnedSolutionIndex + 1)
            Remove(m_LastReturnedSolutionIndex + 1)
            m_LastReturnedSolutionIndex += 1
        End If

        Return l_EvaluatedSolution
    End Function

End Class
