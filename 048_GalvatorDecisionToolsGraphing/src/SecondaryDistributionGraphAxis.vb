' Provides a secondary Y axis fixed to the range 0 to 1, with as many ticks as the primary Y axis
' and labels shown as percentages, so 0.25 is labelled 25.0%.
#Region " Imports "

Imports Galvator.DecisionTools.Core

#End Region

Friend Class SecondaryDistributionGraphAxis
    Inherits NumericAxis

    Sub New(ByVal p_Graph As Graph)
        MyBase.New(p_Graph, AxisType.Range, AxisPosition.SecondaryYAxis, False, False, Nothing)
    End Sub

#Region " Code - Scaling and Tick Labels "

    Friend Overrides Sub CalculateScaling(ByVal p_AxisRequest As AxisRequest, ByRef p_Minimum As Double, ByRef p_Maximum As Double, ByRef p_NumTicks As Integer, ByRef p_ScaleFactor As ScaleFactor)
        ' The request is ignored: the range is always 0 to 1 with no scale factor, and log scale
        ' raises an exception instead.
        If LogScale Then Throw New InvalidOperationException("Axis doesn't support log scale.")

        p_Minimum = 0.0
        p_Maximum = 1.0

        p_NumTicks = Graph.YAxis.NumTicks
        p_ScaleFactor = ScaleFactor.None
    End Sub

    Friend Overrides Function CalculateTickLabels(ByVal p_TickValues As Double()) As String()
        ' Labels are built for NumTicks values, so the tick array must hold at least that many
        ' entries.
        Dim StringTickLabels(NumTicks - 1) As String
        For i As Integer = 0 To NumTicks - 1
            StringTickLabels(i) = (100.0 * p_TickValues(i)).ToString("0.0") & "%"
        Next
        Return StringTickLabels
    End Function

#End Region

End Class
