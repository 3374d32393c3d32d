' Draws one of the three series of a summary trend graph. The curve at index 0 shows the
' centerline statistic, index 1 the inner band and index 2 the outer band, each set up by the
' owning graph's settings. All three read the graph's global summary data source and lay
' simulations along the x axis in groups of NumOutputs + 1 slots, with one XY drawing per
' simulation that overlaps the visible domain. Bands are either standard-deviation bands with
' multipliers 1, 2 or 3, or percentile bands. The curve's legend text, drawing style, color and
' sort order all follow from its kind.
Imports Galvator.DecisionTools.Core
Partial Public Class SummaryTrendCurve
    Inherits GraphCurve

    ''' <summary>
    ''' This is fixed at construction from the curve's index and never changes afterwards.
    ''' </summary>
    Private m_SummaryCurveType As SummaryCurveType    ' the particular kind of stat or band that this curve displays

    Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_CurveIndex As Integer, ByVal gr As GraphReader)
        MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, CurveClassification.NotSpecified, gr)

        ' The mapping from index to kind is fixed. The graph creates three of these curves for a
        ' new graph, and any index beyond 2 throws.
        Select Case p_CurveIndex
            Case 0 : m_SummaryCurveType = SummaryCurveType.CenterLine
            Case 1 : m_SummaryCurveType = SummaryCurveType.InnerBand
            Case 2 : m_SummaryCurveType = SummaryCurveType.OuterBand
            Case Else : Throw New ArgumentOutOfRangeException("CurveIndex")
        End Select

        ' Default colors are assigned only for a newly built curve. A curve read from a
        ' GraphReader keeps whatever color was deserialized.
        If gr Is Nothing Then
            Select Case p_CurveIndex
                Case 0 : Me.AutomaticColor = Color.Gold
                Case 1 : Me.AutomaticColor = Color.Firebrick
                Case 2 : Me.AutomaticColor = Color.DarkGreen
                Case Else : Throw New ArgumentOutOfRangeException("CurveIndex")
            End Select
        End If
    End Sub

    Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_RestoreDefaultsOperation As Boolean)
        MyBase.InitializeStandardProperties(gr, p_AutomaticFormattingIndex, p_RestoreDefaultsOperation)

        ' Restoring defaults reapplies the same index-to-color mapping as the constructor. It uses
        ' the curve's current Index rather than the constructor argument.
        If p_RestoreDefaultsOperation Then
            Select Case Me.Index
                Case 0 : Me.AutomaticColor = Color.Gold
                Case 1 : Me.AutomaticColor = Color.Firebrick
                Case 2 : Me.AutomaticColor = Color.DarkGreen
                Case Else : Throw New ArgumentOutOfRangeException("CurveIndex")
            End Select
        End If
    End Sub

    Friend ReadOnly Property SummaryCurveType() As SummaryCurveType
        Get
            Return m_SummaryCurveType
        End Get
    End Property

    Public Overrides ReadOnly Property CurveType() As CurveType
        Get
            Return CurveType.SummaryTrendCurve
        End Get
    End Property

    Public Overrides ReadOnly Property DataSource() As DataSource
        Get
            ' This always returns the graph's global data source, and ChangeDataSource below
            ' throws. To switch data, set the source on the graph.
            Return Graph.GlobalDataSource
        End Get
    End Property

    Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = "")
        Throw New InvalidOperationException("A summary graph curve's data source is not directly changeable.  Instead change the graph's global data source.")
    End Sub

    Private ReadOnly Property SummaryTrendGraph() As SummaryTrendGraph
        Get
            ' The cast assumes the owning graph is a SummaryTrendGraph, which is the graph type
            ' that creates these curves.
            Return CType(Me.Graph, SummaryTrendGraph)
        End Get
    End Property

    Private ReadOnly Property SummaryDataSource() As SummaryDataSource
        Get
            Return CType(Graph.GlobalDataSource, SummaryDataSource)
        End Get
    End Property

    ''' <summary>
    ''' This is a descending order by index. For example, if this curve has index 0 and the other
    ''' has index 2, the result is +2, so the index-0 centerline is placed after both bands. Against
    ''' a LineCurve this curve always compares as less.
    ''' </summary>
    Friend Overrides Function CompareTo(ByVal obj As Object) As Integer
        ' Compare this GraphCurve to p_OtherCurve.
        ' Positive Return value --> this GraphCurve is greater; 
        ' 0 Return value --> they are equal; and
        ' Negative Return value --> this GraphCurve is less.
        ' For example, "this is less than that" means "would be displayed first in the view".

        If TypeOf obj Is LineCurve Then
            ' OverlayCurve is always displayed first.
            Return -1
        Else
            Dim otherCurve As GraphCurve = CType(obj, GraphCurve)
            ' Any object that is not a LineCurve is cast to GraphCurve, so a non-curve argument
            ' throws here.
            Return otherCurve.Index - Me.Index
        End If
    End Function

    Friend Overrides ReadOnly Property DefaultDescription() As String
        Get
            Dim bandRange As SummaryBandRange
            ' When cumulative descending percentiles are on, the percentile labels are reversed.
            ' For example, P10P90 reads "90% - 10%" instead of "10% - 90%".
            Dim cumulativeFlag As Boolean = Me.Graph.CumulativeDescendingPercentiles

            Select Case m_SummaryCurveType
                Case SummaryCurveType.CenterLine
                    Select Case Me.SummaryTrendGraph.CenterlineStatistic
                        Case SummaryCenterlineStatistic.Mean : Return Me.Graph.GetString("SummaryTrendCurve_DefaultDescription_Mean")
                        Case SummaryCenterlineStatistic.Median : Return Me.Graph.GetString("SummaryTrendCurve_DefaultDescription_Median")
                        Case SummaryCenterlineStatistic.Mode : Return Me.Graph.GetString("SummaryTrendCurve_DefaultDescription_Mode")
                    End Select

                Case SummaryCurveType.InnerBand, SummaryCurveType.OuterBand
                    If m_SummaryCurveType = SummaryCurveType.InnerBand Then
                        bandRange = Me.SummaryTrendGraph.InnerBandRange
                    Else
                        bandRange = Me.SummaryTrendGraph.OuterBandRange
                    End If

                    Select Case bandRange
                        ' Percentile labels are literal text. Min-max and standard-deviation
                        ' labels come from localized strings, and the standard-deviation labels
                        ' are given their multiplier.
                        Case SummaryBandRange.P25P75 : If cumulativeFlag Then Return "75% - 25%" Else Return "25% - 75%"
                        Case SummaryBandRange.P10P90 : If cumulativeFlag Then Return "90% - 10%" Else Return "10% - 90%"
                        Case SummaryBandRange.P5P95 : If cumulativeFlag Then Return "95% - 5%" Else Return "5% - 95%"
                        Case SummaryBandRange.P1P99 : If cumulativeFlag Then Return "99% - 1%" Else Return "1% - 99%"
                        Case SummaryBandRange.MinMax : Return Me.Graph.GetString("SummaryTrendCurve_DefaultDescription_MinMaxRange")
                        Case SummaryBandRange.SD1 : Return Me.Graph.GetString("SummaryTrendCurve_DefaultDescription_PlusMinusStdDev", 1)
                        Case SummaryBandRange.SD2 : Return Me.Graph.GetString("SummaryTrendCurve_DefaultDescription_PlusMinusStdDev", 2)
                        Case SummaryBandRange.SD3 : Return Me.Graph.GetString("SummaryTrendCurve_DefaultDescription_PlusMinusStdDev", 3)
                    End Select

                Case Else
                    Throw New EnumerationException(m_SummaryCurveType)
            End Select

            ' This is reached when the inner Select matches nothing, for example a centerline
            ' statistic outside Mean, Median and Mode.
            Return MyBase.DefaultDescription  ' should not happen
        End Get
    End Property

    Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean
        Select Case Me.SummaryCurveType
            ' The centerline supports only the line style. Both bands support only the solid
            ' style.
            Case SummaryCurveType.CenterLine : Return whichStyle = DrawingStyle.Line
            Case SummaryCurveType.InnerBand : Return whichStyle = DrawingStyle.Solid
            Case SummaryCurveType.OuterBand : Return whichStyle = DrawingStyle.Solid
            Case Else : Throw New EnumerationException(Me.SummaryCurveType)
        End Select
    End Function

    Friend Overrides Function Precalculate(ByVal p_LogScale As Boolean) As AxisRequest
        ' There is no pre-pass axis request. The range is reported only from Calculate, once the
        ' domain is known.
        Return Nothing
    End Function

    Friend Overrides Function Calculate(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest
        Dim SimNumber As Integer
        Dim FirstIndex, LastIndex As Long
        Dim newDrawing As XYDrawing
        Dim returnAxisRequest As AxisRequest = Nothing
        Dim oSummaryGraph As SummaryTrendGraph = Me.SummaryTrendGraph
        Dim oSummaryDataSource As SummaryDataSource = Me.SummaryDataSource
        Dim smallest_positive_value As Double = Double.PositiveInfinity

        For SimNumber = 0 To oSummaryDataSource.NumSimulations - 1
            ' The layout matches the box-whisker curve. With 3 outputs, simulation 0 spans 1..4
            ' and simulation 1 spans 5..8. Long is used for both indexes, and they are passed as
            ' the starting x value.
            FirstIndex = SimNumber * (oSummaryDataSource.NumOutputs + 1) + 1
            LastIndex = FirstIndex + oSummaryDataSource.NumOutputs

            ' A simulation is drawn only if its x span overlaps the open interval from DomainMin
            ' to DomainMax.
            If LastIndex > p_DomainMin And FirstIndex < p_DomainMax Then

                ' The curve's fixed kind decides which builder is used. Both bands take the
                ' centerline statistic as well, so that it can be passed on to standard-deviation
                ' bands.
                Select Case m_SummaryCurveType
                    Case SummaryCurveType.CenterLine
                        newDrawing = Me.CalculateOneDrawing_Centerline(oSummaryGraph.CenterlineStatistic, SimNumber, FirstIndex)
                    Case SummaryCurveType.InnerBand
                        newDrawing = Me.CalculateOneDrawing_Band(oSummaryGraph.InnerBandRange, oSummaryGraph.CenterlineStatistic, SimNumber, FirstIndex)
                    Case SummaryCurveType.OuterBand
                        newDrawing = Me.CalculateOneDrawing_Band(oSummaryGraph.OuterBandRange, oSummaryGraph.CenterlineStatistic, SimNumber, FirstIndex)
                    Case Else
                        Throw New EnumerationException(m_SummaryCurveType)
                End Select

                smallest_positive_value = Math.Min(smallest_positive_value, newDrawing.SmallestPositiveYValue)
                Me.Drawings.Add(newDrawing)
            End If
        Next SimNumber

        Dim DrawingsExtents As RectangleD = Me.Drawings.DataBounds

        If p_RangeLogScale Then
            ' The lower bound of a log axis must be positive, so it comes from the smallest
            ' positive y value. A linear axis uses the full data bounds of all drawings.
            Return New AxisRequest(smallest_positive_value, DrawingsExtents.Top, False, False)
        Else
            Return New AxisRequest(DrawingsExtents.Bottom, DrawingsExtents.Top, True, True)
        End If
    End Function


    Private Function CalculateOneDrawing_Band(ByVal p_BandRange As SummaryBandRange, ByVal p_CenterlineStatistic As SummaryCenterlineStatistic, ByVal p_SimNumber As Integer, ByVal p_StartingXValue As Long) As XYDrawing

        ' SD1, SD2 and SD3 pass multipliers of 1.0, 2.0 and 3.0 along with the centerline
        ' statistic. Every other range, including MinMax, is handled as a percentile band.
        Select Case p_BandRange
            Case SummaryBandRange.SD1
                Return CalculateOneDrawing_StdDevationBand(p_SimNumber, p_StartingXValue, p_CenterlineStatistic, 1.0)
            Case SummaryBandRange.SD2
                Return CalculateOneDrawing_StdDevationBand(p_SimNumber, p_StartingXValue, p_CenterlineStatistic, 2.0)
            Case SummaryBandRange.SD3
                Return CalculateOneDrawing_StdDevationBand(p_SimNumber, p_StartingXValue, p_CenterlineStatistic, 3.0)
            Case Else
                Return CalculateOneDrawing_PercentileBand(p_BandRange, p_SimNumber, p_StartingXValue)
        End Select

    End Function

End Class
