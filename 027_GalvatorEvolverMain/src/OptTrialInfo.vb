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

End Class
