''' <summary>
''' Places a marker at one summary statistic of each plotted distribution; the kind of statistic is
''' fixed by a DistributionSummaryStatisticType at construction. A single
''' DistributionSummaryStatistic built then is passed to every data source's GetStatistic.
''' Precalculate turns the results into the X range the markers need, and ConstructDisplayItems
''' turns the same results into display items.
''' </summary>
Friend Class DistributionSummaryStatMarkerDefinition
    Inherits DistributionMarkerDefinition

    Private m_StatisticType As DistributionSummaryStatisticType
    Private m_StatisticDefinition As DistributionSummaryStatistic

    Public Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean, ByVal p_StatisticType As DistributionSummaryStatisticType)
        MyBase.New(p_Graph, p_InternalName, p_EnabledByDefault)
        ' This one definition object serves all curves and all calls; each curve's data source is
        ' asked for its own result against it.
        m_StatisticDefinition = New DistributionSummaryStatistic(p_StatisticType)
    End Sub

    Public Overrides ReadOnly Property DialogDisplayText As String
        Get
            ' The dialog shows the statistic's localized label, since no curve value is involved.
            Return m_StatisticDefinition.LabelText(Me.Graph)
        End Get
    End Property

    ''' <summary>
    ''' Takes the minimum and maximum of finite statistic values over valid curves, also dropping
    ''' values at or below zero on a log domain. The cap counts valid curves whether or not their
    ''' value was used, and a cap of 0 or less never ends the loop. When no value qualified, the
    ''' infinities remain crossed and Nothing is returned.
    ''' </summary>
    Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_DomainLogScale As Boolean) As AxisRequest
        Dim l_NumMarkedCurves As Integer
        Dim l_GraphCurve As GraphCurve
        Dim l_StatisticValue As Double
        Dim l_LowestValue As Double = Double.PositiveInfinity
        Dim l_HighestValue As Double = Double.NegativeInfinity
        For Each l_GraphCurve In Me.Graph.Curves
            If (l_GraphCurve.DataSource IsNot Nothing) AndAlso l_GraphCurve.DataSource.IsValid Then
                l_NumMarkedCurves = l_NumMarkedCurves + 1
                l_StatisticValue = l_GraphCurve.DataSource.GetStatistic(m_StatisticDefinition).Value
                If Core.DoubleUtil.IsFinite(l_StatisticValue) And (Not p_DomainLogScale Or l_StatisticValue > 0.0#) Then
                    l_LowestValue = Math.Min(l_LowestValue, l_StatisticValue)
                    l_HighestValue = Math.Max(l_HighestValue, l_StatisticValue)
                End If
                If l_NumMarkedCurves = p_MaximumNumMarkedCurves Then Exit For
            End If
        Next l_GraphCurve
        If l_HighestValue < l_LowestValue Then Return Nothing
        Return New AxisRequest(l_LowestValue, l_HighestValue, True, True)
    End Function

    ''' <summary>
    ''' Marks each valid curve whose value is finite, either on the curve with a Y anchor from
    ''' CalculateYAnchor or on the X axis, labelled with EquationText. Non-positive values are not
    ''' excluded here.
    ''' </summary>
    Friend Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As System.Collections.Generic.List(Of MarkerDisplayItem), ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_TextOrientation As Layout.TextOrientation, ByVal p_OnCurve As Boolean)
        Dim l_GraphCurve As GraphCurve
        Dim l_Statistic As Statistic
        Dim l_NumMarkedCurves As Integer
        For Each l_GraphCurve In Me.Graph.Curves
            If (l_GraphCurve.DataSource IsNot Nothing) AndAlso l_GraphCurve.DataSource.IsValid Then
                l_NumMarkedCurves = l_NumMarkedCurves + 1
                l_Statistic = l_GraphCurve.DataSource.GetStatistic(m_StatisticDefinition)
                If Core.DoubleUtil.IsFinite(l_Statistic.Value) Then
                    If p_OnCurve Then
                        Dim l_YAnchor As Double = MyBase.CalculateYAnchor(l_GraphCurve, l_Statistic.Value)
                        p_DisplayItems.Add(New XYAxisMarkerDisplayItem(Me.Graph, l_GraphCurve, l_Statistic.Value, l_YAnchor, l_Statistic.EquationText(Me.Graph), p_TextOrientation))
                    Else
                        p_DisplayItems.Add(New XAxisMarkerDisplayItem(Me.Graph, l_GraphCurve, l_Statistic.Value, l_Statistic.EquationText(Me.Graph), p_TextOrientation))
                    End If
                End If
                If l_NumMarkedCurves = p_MaximumNumMarkedCurves Then Exit For
            End If
        Next l_GraphCurve
    End Sub

End Class
