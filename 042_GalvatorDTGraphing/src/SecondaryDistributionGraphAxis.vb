Imports Galvator.DT.Core, System.Math

' Axis that is only present from 0 to 100% to the right side of a distribution graph.
Friend Class SecondaryDistributionGraphAxis
    Inherits NumericAxis

    Public Sub New(ByVal p_Graph As Graph)
        ' A range axis placed on the secondary y position.
        MyBase.New(p_Graph, AxisType.Range, AxisPosition.SecondaryYAxis, False, False, Nothing)
    End Sub

    ''' <summary>
    ''' CalculateScaling() provides the minimum, maximum, number of ticks and the ScaleFactor for the
    ''' graph axis.
    ''' </summary>
    ''' <param name="p_AxisRequest">Axis related options that must be handled by the graph axis.</param>
    ''' <param name="p_Minimum">Minimum that should be honored.</param>
    ''' <param name="p_Maximum">Maximum that should be honored.</param>
    ''' <param name="p_NumTicks">The number of ticks along the axis.</param>
    ''' <param name="p_ScaleFactor">The scale factor used for this axis.</param>
    ''' <remarks>The p_AxisRequest can be nothing, which implies that the axis does not need
    ''' to be scaled and included.</remarks>
    Friend Overrides Sub CalculateScaling(ByVal p_AxisRequest As AxisRequest, ByRef p_Minimum As Double, ByRef p_Maximum As Double, ByRef p_NumTicks As Integer, ByRef p_ScaleFactor As ScaleFactor)
        If Me.LogScale Then
            ' We were using a secondary axis for these magical ticks percents as our data is already
            ' between 0 and 1. We do not allow this axis in log scale as that does not make much sense.
            Throw New System.InvalidOperationException("Axis doesn't support log scale.")
        End If

        ' The range is fixed at 0 to 1 whatever the request. The tick count is copied from the
        ' primary y axis, so over the same plot height each percent tick sits level with a
        ' primary tick.
        p_Minimum = 0
        p_Maximum = 1

        ' Always use same number of ticks as the basic graph 
        p_NumTicks = Me.Graph.YAxis.NumTicks

        p_ScaleFactor = ScaleFactor.None
    End Sub

    Friend Overrides Function CalculateTickLabels(ByVal p_TickValues() As Double) As String()
        ' What we are doing is plotting percentages against this axis.
        ' We only want the axis to go up to 100%.  All we have are the tick
        ' values, as there is no requested min and max.  
        Dim l_Labels(NumTicks - 1) As String
        Dim i As Integer
        Do While (i <= NumTicks - 1)
            ' For example, 0.25 becomes "25.0%". The decimal separator follows the current
            ' culture.
            l_Labels(i) = (100 * p_TickValues(i)).ToString("0.0") & "%"
            i += 1
        Loop
        Return l_Labels
    End Function

End Class
