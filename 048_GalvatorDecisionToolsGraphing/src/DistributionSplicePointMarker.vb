' Marks the splice point of each distribution curve as a vertical line on the X axis, labelled
' with that point. VisibleInDialog offers the marker only when some valid distribution curve has a
' finite splice point. Precalculate reports the X range the markers need so the axis can include
' them, and ConstructDisplayItems then adds one display item per marked curve. Both walk the valid
' curves in the same order and under the same maximum count, so they agree on which curves are
' marked.
#Region " Imports "

Imports Galvator.DecisionTools.Core

#End Region

Public Class DistributionSplicePointMarker
    Inherits MarkerDefinition

#Region " Code - Simple Construction "

    Friend Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean)
        MyBase.New(p_Graph, p_InternalName, p_EnabledByDefault)
    End Sub

#End Region

#Region " Code - Marker / Parameterization / Dialogs "

#Region " Code - Marker / Parameterization / Dialogs - Shared "

    Public Overrides ReadOnly Property DialogDisplayText As String
        Get
            Dim DDT As String
            DDT = Graph.GetString("Marker_SplicePoint_DialogDisplayText")
            Return DDT
        End Get
    End Property

    Friend Overrides ReadOnly Property VisibleInDialog As Boolean
        Get
            ' Curves with no data source, an invalid one or a non-distribution one are passed
            ' over; the first finite splice point found is enough to return True.
            For Each GraphCurve_ As GraphCurve In Graph.Curves
                Dim DataSource As DataSource = GraphCurve_.DataSource
                If DataSource Is Nothing Then Continue For
                If Not DataSource.IsValid Then Continue For

                If TypeOf DataSource Is DistributionDataSource Then
                    Dim DistributionDataSource As DistributionDataSource = CType(DataSource, DistributionDataSource)
                    If DoubleUtil.IsFinite(DistributionDataSource.SplicePoint) Then Return True
                End If
            Next
            Return False
        End Get
    End Property

    Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_DomainLogScale As Boolean) As AxisRequest
        'Find smallest/largest X value at which any marker will be displayed
        Dim NumMarkedCurves As Integer
        ' Starting from +Infinity and -Infinity lets the first kept splice point set both bounds;
        ' splice points 2 and 5 give a request from 2 to 5.
        Dim SmallestMarkedValue As Double = Double.PositiveInfinity
        Dim LargestMarkedValue As Double = Double.NegativeInfinity
        For Each GraphCurve_ As GraphCurve In Graph.Curves
            If GraphCurve_.DataSource Is Nothing Then Continue For
            If Not GraphCurve_.DataSource.IsValid Then Continue For

            ' Every valid curve counts against the maximum, even one whose source is not a
            ' distribution, and the check comes before the increment, so with a maximum of 2 only
            ' the first two valid curves are looked at.
            If NumMarkedCurves = p_MaximumNumMarkedCurves Then Exit For
            NumMarkedCurves += 1

            If TypeOf GraphCurve_.DataSource Is DistributionDataSource Then
                Dim SplicePoint As Double = CType(GraphCurve_.DataSource, DistributionDataSource).SplicePoint
                ' On a log-scaled domain a zero or negative splice point cannot be placed, so it
                ' is left out of the range.
                If DoubleUtil.IsFinite(SplicePoint) And Not (p_DomainLogScale And SplicePoint <= 0.0) Then
                    SmallestMarkedValue = Math.Min(SmallestMarkedValue, SplicePoint)
                    LargestMarkedValue = Math.Max(LargestMarkedValue, SplicePoint)
                End If
            End If
        Next

        ' Bounds still at their starting values mean no point was kept, so no axis range is
        ' requested.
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

            If NumMarkedCurves = p_MaximumNumMarkedCurves Then Exit For
            NumMarkedCurves += 1

            If TypeOf GraphCurve_.DataSource Is DistributionDataSource Then
                Dim SplicePoint As Double = CType(GraphCurve_.DataSource, DistributionDataSource).SplicePoint
                If DoubleUtil.IsFinite(SplicePoint) Then p_DisplayItems.Add(New XAxisMarkerDisplayItem(Graph, GraphCurve_, SplicePoint, Me.LabelText(SplicePoint, GraphCurve_.DataSource.RangeScaleX), Layout.TextOrientation.VerticalUp))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Under date scaling the value is formatted with the date formatter and the curve's X range
    ''' scale; otherwise CStr gives its plain text, which is passed as the argument of the localized
    ''' label string.
    ''' </summary>
    Private ReadOnly Property LabelText(ByVal xValue As Double, ByVal p_RangeScale As Double) As String
        Get
            Dim XLabel As String
            If Graph.XAxis.DateScaling Then
                XLabel = Graph.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(xValue, p_RangeScale, "")
            Else
                XLabel = CStr(xValue)
            End If
            Return Graph.GetString("Marker_SplicePoint_GraphLabelText", XLabel)
        End Get
    End Property

#End Region

#End Region

End Class
