' Marks each distribution curve's splice point as a labelled vertical line on the X axis.
' VisibleInDialog decides whether the marker is offered at all. Precalculate reports the X range
' the marker needs so the axis can include it. ConstructDisplayItems then adds one display item
' per finite splice point. Both of the latter walk the graph's curves in the same order and stop
' after the same number of valid curves.
Imports Galvator.DT.Core

Public Class DistributionSplicePointMarker
    Inherits DistributionMarkerDefinition

    Friend Sub New(ByVal p_Graph As Graph, ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean)
        MyBase.New(p_Graph, p_InternalName, p_EnabledByDefault)
    End Sub

    Public Overrides ReadOnly Property DialogDisplayText() As String
        Get
            Return Me.Graph.GetString("Marker_SplicePoint_DialogDisplayText")
        End Get
    End Property

    ''' <summary>
    ''' Returns True as soon as any curve has a valid DistributionDataSource whose splice point is
    ''' finite.
    ''' </summary>
    Friend Overrides ReadOnly Property VisibleInDialog() As Boolean
        Get
            ' Visible if there is at least one curve with a data source defined
            For Each lCurve As GraphCurve In Me.Graph.Curves
                If Not lCurve.DataSource Is Nothing AndAlso lCurve.DataSource.IsValid() Then
                    If TypeOf lCurve.DataSource Is DistributionDataSource Then
                        If DoubleUtil.IsFinite(CType(lCurve.DataSource, DistributionDataSource).SplicePoint) Then
                            Return True
                        End If
                    End If
                End If
            Next
            Return False
        End Get
    End Property

    Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, _
                                           ByVal p_DomainLogScale As Boolean) As AxisRequest
        Dim lNumMarkedCurves As Integer
        Dim lLowerX, lUpperX As Double
        Dim l_SplicePoint As Double
        lLowerX = System.Double.PositiveInfinity
        lUpperX = System.Double.NegativeInfinity
        For Each lCurve As GraphCurve In Me.Graph.Curves
            If (Not lCurve.DataSource Is Nothing AndAlso lCurve.DataSource.IsValid()) Then
                ' The count covers every curve with a valid data source, including ones that are
                ' not distribution sources, and is checked before incrementing. With a maximum of
                ' 2, the third valid curve ends the loop, and a maximum of 0 marks nothing.
                If lNumMarkedCurves = p_MaximumNumMarkedCurves Then
                    Exit For
                Else
                    lNumMarkedCurves = lNumMarkedCurves + 1
                End If
                If TypeOf lCurve.DataSource Is DistributionDataSource Then
                    l_SplicePoint = CType(lCurve.DataSource, DistributionDataSource).SplicePoint
                    ' On a log-scaled domain, splice points at or below zero are left out of the
                    ' range, since they cannot be placed on such an axis.
                    If DoubleUtil.IsFinite(l_SplicePoint) And Not (p_DomainLogScale And l_SplicePoint <= 0) Then
                        lLowerX = Math.Min(lLowerX, l_SplicePoint)
                        lUpperX = Math.Max(lUpperX, l_SplicePoint)
                    End If
                End If
            End If
        Next

        ' The bounds start at positive and negative infinity, so they stay crossed when no splice
        ' point qualified, and then no axis request is returned. Splice points 5 and 12 give a
        ' request from 5 to 12.
        If lUpperX < lLowerX Then
            Return Nothing
        Else
            Return New AxisRequest(lLowerX, lUpperX, True, True)
        End If
    End Function

    Friend Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As System.Collections.Generic.List(Of MarkerDisplayItem), _
                                               ByVal p_MaximumNumMarkedCurves As Integer, _
                                               ByVal p_TextOrientation As Layout.TextOrientation, ByVal p_OnCurve As Boolean)

        Dim lNumMarkedCurves As Integer
        Dim l_SplicePoint As Double
        For Each lCurve As GraphCurve In Me.Graph.Curves
            If Not lCurve.DataSource Is Nothing AndAlso lCurve.DataSource.IsValid() Then
                ' Same limit and counting as in Precalculate, so the items match the range
                ' requested there.
                If lNumMarkedCurves = p_MaximumNumMarkedCurves Then
                    Exit For
                Else
                    lNumMarkedCurves = lNumMarkedCurves + 1
                End If

                If TypeOf lCurve.DataSource Is DistributionDataSource Then
                    l_SplicePoint = CType(lCurve.DataSource, DistributionDataSource).SplicePoint
                    If DoubleUtil.IsFinite(l_SplicePoint) Then
                        ' The label is formatted with the curve's RangeScaleX, which matters only
                        ' when date scaling is on.
                        p_DisplayItems.Add(New XAxisMarkerDisplayItem( _
                                           Me.Graph, lCurve, l_SplicePoint, Me.LabelText(l_SplicePoint, lCurve.DataSource.RangeScaleX), Galvator.DT.Graphing.Layout.TextOrientation.VerticalUp))
                    End If


                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' With date scaling the value goes through the graph's StatisticDate formatter, and otherwise
    ''' CStr is used. The result is inserted into the localized splice-point label string.
    ''' </summary>
    Private ReadOnly Property LabelText(ByVal xValue As Double, ByVal p_RangeScale As Double) As String
        Get
            Dim lPercentileLabelString As String
            If (Me.Graph.XAxis.DateScaling) Then
                lPercentileLabelString = Me.Graph.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(xValue, p_RangeScale, "")
            Else
                lPercentileLabelString = CStr(xValue)
            End If

            Return Me.Graph.GetString("Marker_SplicePoint_GraphLabelText", lPercentileLabelString)
        End Get
    End Property

End Class
