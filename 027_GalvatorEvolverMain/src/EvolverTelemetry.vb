Imports Galvator.DT.XLUtil

''' <summary>
''' The Evolver's telemetry: the add-in events of AddinTelemetry, reported for this product's context.
''' </summary>
Public Class EvolverTelemetry : Inherits AddinTelemetry

    Public Sub New(p_Context As EvolverContext)
        MyBase.New(p_Context)
    End Sub

End Class
