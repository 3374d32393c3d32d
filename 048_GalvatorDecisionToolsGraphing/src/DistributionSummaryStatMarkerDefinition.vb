' For each valid curve, marks the value of one summary statistic, chosen at construction, as a
' vertical X-axis line labelled with the statistic's equation text. Precalculate gathers the X
' range the marked values span so the axis can include them, and ConstructDisplayItems adds the
' lines. Both take the valid curves in the same order and stop after the same maximum count.
#Region " Imports "

Imports Galvator.DecisionTools.Core

#End Region

Friend Class DistributionSummaryStatMarkerDefinition
    Inherits MarkerDefinition

    Private m_StatisticType As DistributionSummaryStatisticType
    Private m_StatisticDefinition As DistributionSummaryStatistic

#Region " Code - Simple Construction "

    Public Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean, ByVal p_StatisticType As DistributionSummaryStatisticType)
        MyBase.New(p_Graph, p_InternalName, p_EnabledByDefault)
        ' The statistic definition is built once here and is passed to each data source's
        ' GetStatistic afterwards.
        m_StatisticDefinition = New DistributionSummaryStatistic(p_StatisticType)
    End Sub

#End Region

#Region " Code - Marker / Parameterization / Dialogs "

#Region " Code - Marker / Parameterization / Dialogs - Shared "

    Public Overrides ReadOnly Property DialogDisplayText As String
        Get
            Return m_StatisticDefinition(Graph)
        End Get
    End Property

    Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_DomainLogScale As Boolean) As AxisRequest
        'Find smallest/largest X value at which any marker will be displayed
        Dim NumMarkedCurves As Integer
        ' Infinite starting bounds let the first kept value set both; if no value is kept, Largest
        ' stays below Smallest and Nothing is returned, so the marker is not plotted.
        Dim SmallestMarkedValue As Double = Double.PositiveInfinity
        Dim LargestMarkedValue As Double = Double.NegativeInfinity
        For Each GraphCurve_ As GraphCurve In Graph.Curves
            If GraphCurve_.DataSource Is Nothing Then Continue For
            If Not GraphCurve_.DataSource.IsValid Then Continue For

            NumMarkedCurves += 1

            Dim Value As Double = GraphCurve_.DataSource.GetStatistic(m_StatisticDefinition).Value
            ' Non-finite values, and on a log-scaled domain zero or negative ones, are left out of
            ' the range.
            If DoubleUtil.IsFinite(Value) And Not (p_DomainLogScale And Value <= 0.0) Then
                SmallestMarkedValue = Math.Min(SmallestMarkedValue, Value)
                LargestMarkedValue = Math.Max(LargestMarkedValue, Value)
            End If

            ' The count is raised before this check, so with a maximum of 3 the loop ends right
            ' after the third valid curve is handled.
            If NumMarkedCurves = p_MaximumNumMarkedCurves Then Exit For
        Next

        If LargestMarkedValue < SmallestMarkedValue Then
            'These lines will mean that the marker is not plotted
            Return Nothing
        Else
            Return New AxisRequest(SmallestMarkedValue, LargestMarkedValue, True, True)
        End If
    End Function

    Friend Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As Collection, ByVal p_MaximumNumMarkedCurves As Integer)
        Dim NumMarkedCurves As Integer
        For Each GraphCurve_ As GraphCurve In Graph.Curves
            If GraphCurve_.DataSource Is Nothing Then Continue For
            If Not GraphCurve_.DataSource.IsValid Then Continue For

            NumMarkedCurves += 1

            Dim StatisticValue As Statistic = GraphCurve_.DataSource.GetStatistic(m_StatisticDefinition)
            If DoubleUtil.IsFinite(StatisticValue.Value) Then p_DisplayItems.Add(New XAxisMarkerDisplayItem(Graph, GraphCurve_, StatisticValue.Value, StatisticValue.EquationText(Graph), Layout.TextOrientation.VerticalUp))

            If NumMarkedCurves = p_MaximumNumMarkedCurves Then Exit For
        Next
    End Sub

#End Region

#End Region

End Class
