' Carries one input's simulated result, display name and spider-curve points for graphing.
Imports Galvator.DT.Simulation

Class ConditionalSensitivityResult

    Public Property Input As SimulatedResult
    Public Property InputDisplayName As String
    Public Property CurveData As Double(,)

End Class
