' Defines a custom marker for a graph. For each valid curve it reads that curve's marker data,
' keyed by this definition's internal name, and places a vertical label at the data's X anchor.
' Precalculate turns the usable anchors into an axis range request, and ConstructDisplayItems adds
' one XAxisMarkerDisplayItem per curve that has data. Both walk Graph.Curves in the same order and
' stop after the same number of valid curves.
Imports Galvator.DecisionTools.Core

Friend Class CustomMarkerDefinition
    Inherits MarkerDefinition
    '
    Private m_DialogDisplayText As String
    '
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean, ByVal p_DialogDisplayText As String)
        MyBase.New(p_Graph, p_InternalName, p_EnabledByDefault)
        m_DialogDisplayText = p_DialogDisplayText
    End Sub
    '
    Public Overrides ReadOnly Property DialogDisplayText As String
        Get
            Return m_DialogDisplayText
        End Get
    End Property
    '
    Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, ByVal p_DomainLogScale As Boolean) As AxisRequest
        ' Counts every valid curve, including curves with no data for this marker, so the limit
        ' caps the curves examined rather than the markers found.
        Dim markedCurveCount As Integer
        ' Starting at +infinity and -infinity lets the first usable anchor set both bounds; if no
        ' anchor qualifies, maxX stays below minX.
        Dim minX As Double = Double.PositiveInfinity
        Dim maxX As Double = Double.NegativeInfinity
        Dim customMarkerCurveData As CustomMarkerCurveData
        '
        For Each curve As GraphCurve In Graph.Curves
            If Not curve.DataSource Is Nothing AndAlso curve.DataSource.IsValid Then
                markedCurveCount += 1
                customMarkerCurveData = curve.CustomMarkerGetData(Me.InternalName)
                If Not customMarkerCurveData Is Nothing Then
                    ' Skips NaN and infinite anchors, and on a logarithmic domain also skips zero
                    ' or negative anchors, because they cannot be placed on that axis.
                    If DoubleUtil.IsFinite(customMarkerCurveData.XAnchor) AndAlso Not (p_DomainLogScale And customMarkerCurveData.XAnchor <= 0) Then
                        minX = Math.Min(minX, customMarkerCurveData.XAnchor)
                        maxX = Math.Max(maxX, customMarkerCurveData.XAnchor)
                    End If
                End If
                ' The count is already at least 1 when it is tested, so a maximum of 0 or less
                ' never matches and every curve is examined.
                If markedCurveCount = p_MaximumNumMarkedCurves Then Exit For
            End If
        Next
        '
        If maxX < minX Then
            Return Nothing ' No marker
        Else
            Return New AxisRequest(minX, maxX, True, True)
        End If
    End Function
    '
    Friend Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As Collection, ByVal p_MaximumNumMarkedCurves As Integer)
        Dim markedCurveCount As Integer
        Dim customMarkerCurveData As CustomMarkerCurveData
        Dim markerText As String
        Dim curve As GraphCurve
        '
        For Each curve In Graph.Curves
            If Not curve.DataSource Is Nothing AndAlso curve.DataSource.IsValid Then
                markedCurveCount += 1
                customMarkerCurveData = curve.CustomMarkerGetData(Me.InternalName)
                If Not customMarkerCurveData Is Nothing Then
                    ' Replaces the "{X}" placeholder in the marker text with the anchor value,
                    ' formatted as a date when the X axis is date-scaled and as a dimensioned
                    ' number otherwise.
                    If Graph.XAxis.DateScaling Then
                        markerText = StringUtilities.SafeReplace(customMarkerCurveData.MarkerText, "{X}", Graph.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(customMarkerCurveData.XAnchor, -1, ""))
                    Else
                        markerText = StringUtilities.SafeReplace(customMarkerCurveData.MarkerText, "{X}", Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(customMarkerCurveData.XAnchor, -1, ""))
                    End If
                    ' Unlike Precalculate, this does not filter non-finite or non-positive
                    ' anchors; each curve with data gets one vertically rotated label.
                    p_DisplayItems.Add(New XAxisMarkerDisplayItem(Graph, curve, customMarkerCurveData.XAnchor, markerText, Layout.TextOrientation.VerticalUp))
                End If
                If markedCurveCount = p_MaximumNumMarkedCurves Then Exit For
            End If
        Next
        '
    End Sub
    '
End Class
'
