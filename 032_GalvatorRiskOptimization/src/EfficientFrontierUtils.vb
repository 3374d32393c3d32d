Imports Galvator.Risk.Main

Public Class EfficientFrontierUtils
    ''' <summary>
    ''' Pass numbers start at 1. After pass 4 the count is (pass - 1) * 100, so pass 5 gives 400
    ''' and pass 6 gives 500. A pass number below 1 gives zero or a negative count.
    ''' </summary>
    Public Shared Function EF_DefaultTrialCountInPass(ByVal p_PassNumber As Integer) As Integer
        'If you adjust these numbers and add more passes here be sure to also consider adjusting PassConverge so that converge to 0.05 is never 
        'complete until the last EF pass has 100 or more trials. We currently end at 250 trials which you can adjust to 100 if you want to remove 
        'this complication.
        Select Case p_PassNumber
            Case 1 : Return 20
            Case 2 : Return 80
            Case 3 : Return 150
            Case 4 : Return 250
            Case Else
                Return (p_PassNumber - 1) * 100
        End Select
    End Function
    ''' <summary>
    ''' Get a very bad value the fitness to fail as our fitness.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EF_GetBadConstrainedCellValue(ByVal p_Context As Galvator.Risk.Main.RiskContext) As Double
        ' Each listed operator maps to a VB6 infinity. An operator not listed here leaves the
        ' Select, and the function returns 0, the Double default.
        Select Case p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFOperator_Cached
            Case OptimizerConstraintOperator.GreaterOrEqual
                Return DT.Core.DoubleUtil.VB6NegativeInfinity
            Case OptimizerConstraintOperator.LessOrEqual
                Return DT.Core.DoubleUtil.VB6PositiveInfinity
            Case OptimizerConstraintOperator.Minimize
                Return DT.Core.DoubleUtil.VB6NegativeInfinity
            Case OptimizerConstraintOperator.Maximize
                Return DT.Core.DoubleUtil.VB6PositiveInfinity
            Case OptimizerConstraintOperator.EfficientFrontier
                Return DT.Core.DoubleUtil.VB6PositiveInfinity
        End Select
    End Function
End Class
