' Supplies defaults for efficient-frontier runs: the trial count for each pass, and the worst-case
' value for the constrained cell based on the cached constraint operator.
Imports Galvator.Evolver.Main
Imports Galvator.DT.Core

Public Class EfficientFrontierUtils

    ''' <summary>
    ''' Passes 1 to 4 use a fixed table. Later passes use (pass - 1) * 100, so pass 5 gives 400 and
    ''' pass 6 gives 500. Pass 0 also falls to that formula and gives -100.
    ''' </summary>
    Public Shared Function EF_DefaultTrialCountInPass(ByVal p_PassNumber As Integer) As Integer
        Dim l_DefaultMaxTrials As Integer = 20

        Select Case p_PassNumber
            Case 1
                l_DefaultMaxTrials = 20
            Case 2
                l_DefaultMaxTrials = 80
            Case 3
                l_DefaultMaxTrials = 150
            Case 4
                l_DefaultMaxTrials = 250
            Case Else
                l_DefaultMaxTrials = (p_PassNumber - 1) * 100
        End Select

        Return l_DefaultMaxTrials
    End Function

    ''' <summary>
    ''' This value is the constrained cell's bad value.
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <returns></returns>
    ''' <remarks> Requires: The relevant portion of EFRunInfo to be initialized </remarks>
    Public Shared Function EF_GetBadConstrainedCellValue(ByVal p_Context As EvolverContext) As Double
        ' Less and LessOrEqual map to negative infinity, while Greater, GreaterOrEqual and Equal
        ' map to positive infinity; any other operator leaves the Select and returns the
        ' function's default of 0.
        Select Case p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFOperator_Cached
            Case OptimizerConstraintOperator.Less
                Return DoubleUtil.VB6NegativeInfinity
            Case OptimizerConstraintOperator.Greater
                Return DoubleUtil.VB6PositiveInfinity
            Case OptimizerConstraintOperator.LessOrEqual
                Return DoubleUtil.VB6NegativeInfinity
            Case OptimizerConstraintOperator.GreaterOrEqual
                Return DoubleUtil.VB6PositiveInfinity
            Case OptimizerConstraintOperator.Equal
                Return DoubleUtil.VB6PositiveInfinity
        End Select
    End Function

End Class
