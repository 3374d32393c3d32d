Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Record of one trial's results. Its auto-properties keep the arrays they are given by reference.
''' </summary>
Public Class OptTrialInfo

    Public Property Trial() As Integer
    Public Property ElapsedTime() As System.TimeSpan
    Public Property ValueWithPenalties() As Double
    Public Property GeneValues() As Double()
    Public Property ConstrainValues() As Double()
    Public Property ConstrainedCellsValues() As Double()
    Public Property EFConstrainedValue() As Double
    Public Property EFConstraintMetForSomeConstrainingValue() As Integer
    ' The watcher's log columns of the trial's simulation (iterations and output statistics), when it has one.
    Public Property Iterations() As Integer
    Public Property OutputMean() As Double
    Public Property OutputStdDev() As Double
    Public Property OutputMin() As Double
    Public Property OutputMax() As Double

End Class
