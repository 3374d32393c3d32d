''' <summary>
''' Records one optimizer trial: its number, elapsed time, iteration count and penalized value,
''' summary statistics of the output, the gene, constraint and constrained-cell values as arrays,
''' and the efficient-frontier constraining value with its met indicator.
''' </summary>
Public Class OptTrialInfo
    Public Property Trial As Integer
    Public Property ElapsedTime As TimeSpan
    Public Property Iterations As Integer
    Public Property ValueWithPenalties As Double
    Public Property OutputMean As Double
    Public Property OutputStdDev As Double
    Public Property OutputMin As Double
    Public Property OutputMax As Double
    Public Property GeneValues As Double()
    Public Property ConstrainValues As Double()
    Public Property ConstrainedCellsValues As Double()
    ' Efficient frontier
    Public Property EFConstrainedValue As Double
    Public Property EFConstraintMetForSomeConstrainingValue As Integer
End Class
