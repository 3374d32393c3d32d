''' <summary>
''' One of three curves on a summary trend graph, drawn once per simulation. Its role comes from
''' the curve index.
''' </summary>
Public Class SummaryTrendCurve
  Inherits GraphCurve

  Private m_SummaryCurveType As SummaryCurveType

#Region " Private/Internal Methods and Properties "

  Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_CurveIndex As Integer, ByVal gr As GraphReader)
    MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, Galvator.DT.Graphing.CurveClassification.Defined, gr)
    ' The curve index fixes the role: 0 is the centre line, 1 the inner band and 2 the outer
    ' band. Any other index throws.
    Select Case p_CurveIndex
      Case 0 : m_SummaryCurveType = Graphing.SummaryCurveType.CenterLine
      Case 1 : m_SummaryCurveType = Graphing.SummaryCurveType.InnerBand
      Case 2 : m_SummaryCurveType = Graphing.SummaryCurveType.OuterBand
      Case Else : Throw New ArgumentOutOfRangeException("CurveIndex")
    End Select
    ' Automatic colours are assigned here only when no GraphReader is supplied.
    If gr Is Nothing Then
      Select Case p_CurveIndex
        Case 0 : AutomaticColor = Color.Gold
        Case 1 : AutomaticColor = Color.Firebrick
        Case 2 : AutomaticColor = Color.DarkGreen
        Case Else : Throw New ArgumentOutOfRangeException("CurveIndex")
      End Select
    End If
  End Sub

  Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_RestoreDefaultsOperation As Boolean)
    MyBase.InitializeStandardProperties(gr, p_AutomaticFormattingIndex, p_RestoreDefaultsOperation)
    ' Colours are reset only for a restore-defaults operation. This runs after the base call so
    ' these values replace whatever it set, and it uses the same index-to-colour mapping as the
    ' constructor.
    If p_RestoreDefaultsOperation Then
      Select Case Index
        Case 0 : AutomaticColor = Color.Gold
        Case 1 : AutomaticColor = Color.Firebrick
        Case 2 : AutomaticColor = Color.DarkGreen
        Case Else : Throw New ArgumentOutOfRangeException("CurveIndex")
      End Select
    End If
  End Sub

  Friend ReadOnly Property SummaryCurveType() As SummaryCurveType
    Get
      Return m_SummaryCurveType
    End Get
  End Property

  Public Overrides ReadOnly Property CurveType() As Graphing.CurveType
    Get
      Return Graphing.CurveType.SummaryTrendCurve
    End Get
  End Property

  ''' <summary>
  ''' The data source always comes from the graph and cannot be set per curve.
  ''' </summary>
  Public Overrides ReadOnly Property DataSource() As Graphing.DataSource
    Get
      Return Graph.GlobalDataSource
    End Get
  End Property

  Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = Nothing)
    Throw New InvalidOperationException("A summary graph curve's data source is not directly changeable.  Instead change the graph's global data source.")
  End Sub

  Private ReadOnly Property SummaryTrendGraph() As Galvator.DT.Graphing.SummaryTrendGraph
    Get
      Return DirectCast(Graph, Galvator.DT.Graphing.SummaryTrendGraph)
    End Get
  End Property

  Private ReadOnly Property SummaryDataSource() As SummaryDataSource
    Get
      Return DirectCast(Graph.GlobalDataSource, SummaryDataSource)
    End Get
  End Property

  Friend Overrides Function CompareTo(ByVal obj As Object) As Integer
    ' Sort Line and Band drawings at the offset - band drawings go behind the line offset
    If TypeOf obj Is LineCurve Then
      ' Against any LineCurve this curve always sorts first, whatever the indices.
      Return -1
    End If

    ' All the rest of the stuff sorts by index descending - lower index ones are drawn on top
    Return (DirectCast(obj, GraphCurve).Index - Index)
  End Function

  Friend Overrides ReadOnly Property DefaultDescription() As String
    Get
      ' Get whether or not the cumulative data is ascending or descending
      Dim cumulativeDescPercentiles As Boolean = Graph.CumulativeDescendingPercentiles

      Select Case m_SummaryCurveType
        Case Graphing.SummaryCurveType.CenterLine
          Select Case SummaryTrendGraph.CenterlineStatistic
            Case SummaryCenterlineStatistic.Mean : Return Graph.GetString("SummaryTrendCurve_DefaultDescription_Mean")
            Case SummaryCenterlineStatistic.Median : Return Graph.GetString("SummaryTrendCurve_DefaultDescription_Median")
            Case SummaryCenterlineStatistic.Mode : Return Graph.GetString("SummaryTrendCurve_DefaultDescription_Mode")
            ' Unknown statistics fall back to the base description rather than throwing.
            Case Else : Return MyBase.DefaultDescription
          End Select

        Case Graphing.SummaryCurveType.InnerBand, Graphing.SummaryCurveType.OuterBand
          ' Both bands share one label table; only the range setting they read differs.
          Dim band As SummaryBandRange = If(m_SummaryCurveType = Graphing.SummaryCurveType.InnerBand, SummaryTrendGraph.InnerBandRange, SummaryTrendGraph.OuterBandRange)
          Select Case band
            ' With descending cumulative percentiles the bounds are listed high to low, so a 10%
            ' to 90% band reads "90% - 10%".
            Case SummaryBandRange.P25P75 : Return If(cumulativeDescPercentiles, "75% - 25%", "25% - 75%")
            Case SummaryBandRange.P10P90 : Return If(cumulativeDescPercentiles, "90% - 10%", "10% - 90%")
            Case SummaryBandRange.P5P95 : Return If(cumulativeDescPercentiles, "95% - 5%", "5% - 95%")
            Case SummaryBandRange.P1P99 : Return If(cumulativeDescPercentiles, "99% - 1%", "1% - 99%")
            Case SummaryBandRange.MinMax : Return Graph.GetString("SummaryTrendCurve_DefaultDescription_MinMaxRange")
            Case SummaryBandRange.SD1 : Return Graph.GetString("SummaryTrendCurve_DefaultDescription_PlusMinusStdDev", 1)
            Case SummaryBandRange.SD2 : Return Graph.GetString("SummaryTrendCurve_DefaultDescription_PlusMinusStdDev", 2)
            Case SummaryBandRange.SD3 : Return Graph.GetString("SummaryTrendCurve_DefaultDescription_PlusMinusStdDev", 3)
            Case Else : Return MyBase.DefaultDescription
          End Select
        Case Else : Throw New ArgumentOutOfRangeException(m_SummaryCurveType.ToString)
      End Select
    End Get
  End Property

  Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean
    Select Case SummaryCurveType
      ' This matches the drawings Calculate builds: a Line for the centre line and Solid
      ' polygons for both bands.
      Case Graphing.SummaryCurveType.CenterLine : Return whichStyle = DrawingStyle.Line
      Case Graphing.SummaryCurveType.InnerBand, Graphing.SummaryCurveType.OuterBand : Return whichStyle = DrawingStyle.Solid
      Case Else : Throw New ArgumentOutOfRangeException(SummaryCurveType.ToString)
    End Select
  End Function

  Friend Overrides Function Precalculate(ByVal p_LogScale As Boolean) As AxisRequest
    ' we don't need to precalculate anything
    Return Nothing
  End Function

  ''' <summary>
  ''' Builds one drawing per visible simulation and returns the y range those drawings need.
  ''' </summary>
  Friend Overrides Function Calculate(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest
    Dim g As SummaryTrendGraph = SummaryTrendGraph
    Dim ds As SummaryDataSource = SummaryDataSource

    ' Calculate the x value of the beginning of each simulation: the start of the ith set of output bars.

    Dim simStartX As Long
    Dim thisDrawing As XYDrawing

    Dim minPositiveY As Double = Double.PositiveInfinity

    ' We're given a domain variable perspective here, which is different than what we want - a data source-perspective.
    ' So we translate the domain variable into data source variables.

    If ds Is Nothing OrElse Not ds.IsValid Then
      Return Nothing
    End If

    For iSim As Integer = 0 To ds.NumSimulations - 1
      ' Each simulation takes NumOutputs x positions plus one empty slot as a gap. With 12
      ' outputs, simulation 0 covers x 1 to 12, simulation 1 covers x 14 to 25, and x 13 stays
      ' empty.
      simStartX = iSim * (ds.NumOutputs + 1) + 1    ' Starting position of the output bars in the ith simulation.  We're actually interested in THE X VALUE of all the points.

      ' Now we want to test to see if any of this simulation's output bars are visible in our X-domain.  If so,
      ' then we create a drawing for them.
      '     The range of drawings for each iteration represent a band that's described by the statistic (or two statistics)
      '     for that sim run's output bars.  We can't have a view on a partial sim run, so we plot ALL the bars for that
      '     simulation, even if it causes some off-screen points to get plotted.  The alternative,
      '     to plot partial sets of bars, is much worse.

      If simStartX + ds.NumOutputs > p_DomainMin And simStartX < p_DomainMax Then
        Select Case m_SummaryCurveType
          Case Graphing.SummaryCurveType.CenterLine
            thisDrawing = CalculateOneDrawing_Centerline(g.CenterlineStatistic, iSim, simStartX)
          Case Graphing.SummaryCurveType.InnerBand
            thisDrawing = CalculateOneDrawing_Band(g.InnerBandRange, g.CenterlineStatistic, iSim, simStartX)
          Case Graphing.SummaryCurveType.OuterBand
            thisDrawing = CalculateOneDrawing_Band(g.OuterBandRange, g.CenterlineStatistic, iSim, simStartX)
          Case Else
            Throw New ArgumentOutOfRangeException(m_SummaryCurveType.ToString)
        End Select

        ' This is tracked across all visible simulations because a log-scale axis cannot start
        ' at zero or below.
        minPositiveY = Math.Min(minPositiveY, thisDrawing.SmallestPositiveYValue)
        Drawings.Add(thisDrawing)
      End If
    Next iSim

    Dim db As RectangleD = Drawings.DataBounds
    If p_RangeLogScale Then
      ' On a log range axis the lower bound is the smallest positive y rather than the bottom of
      ' the data.
      Return New AxisRequest(minPositiveY, db.Top, False, False)
    End If
    Return New AxisRequest(db.Bottom, db.Top, True, True)
  End Function

  ''' <summary>
  ''' Builds one polyline of the chosen centre statistic, with one point per output starting at
  ''' p_StartingXValue.
  ''' </summary>
  Private Function CalculateOneDrawing_Centerline(ByVal p_CenterlineStatistic As SummaryCenterlineStatistic, ByVal p_SimNumber As Integer, ByVal p_StartingXValue As Long) As Galvator.DT.Graphing.XYDrawing
    Dim ds As SummaryDataSource = SummaryDataSource
    Dim data(,) As SummaryStatistics = ds.Data
    Dim numOutputs As Integer = ds.NumOutputs
    Dim pointList(numOutputs - 1) As PointD

    Select Case p_CenterlineStatistic
      Case SummaryCenterlineStatistic.Mean
        For x As Integer = 0 To numOutputs - 1
          pointList(x) = New PointD(p_StartingXValue + x, data(p_SimNumber, x).Mean)
        Next x
      Case SummaryCenterlineStatistic.Median
        For x As Integer = 0 To numOutputs - 1
          pointList(x) = New PointD(p_StartingXValue + x, data(p_SimNumber, x).P50)
        Next x
      Case SummaryCenterlineStatistic.Mode
        For x As Integer = 0 To numOutputs - 1
          pointList(x) = New PointD(p_StartingXValue + x, data(p_SimNumber, x).Mode)
        Next x
      Case Else : Throw New ArgumentOutOfRangeException(p_CenterlineStatistic.ToString)
    End Select

    ' If the # of outputs is just one, then this is not going to produce anything.  So we'll move
    ' the left and right values in a smidge.

    If numOutputs = 1 Then
      ' One point cannot form a line, so it is stretched into a horizontal segment one unit wide
      ' centred on its x. A point at x 1 becomes a segment from 0.5 to 1.5.
      ReDim Preserve pointList(1)
      pointList(1).X = pointList(0).X + 0.5
      pointList(1).Y = pointList(0).Y
      pointList(0).X -= 0.5
    End If

    Return New XYDrawing(DrawingStyle.Line, pointList, False, False)
  End Function

  Private Function CalculateOneDrawing_Band(ByVal p_BandRange As SummaryBandRange, ByVal p_CenterlineStatistic As SummaryCenterlineStatistic, ByVal p_SimNumber As Integer, ByVal p_StartingXValue As Long) As XYDrawing
    Select Case p_BandRange
      Case SummaryBandRange.SD1
        Return CalculateOneDrawing_StdDevationBand(p_SimNumber, p_StartingXValue, p_CenterlineStatistic, 1)

      Case SummaryBandRange.SD2
        Return CalculateOneDrawing_StdDevationBand(p_SimNumber, p_StartingXValue, p_CenterlineStatistic, 2)

      Case SummaryBandRange.SD3
        Return CalculateOneDrawing_StdDevationBand(p_SimNumber, p_StartingXValue, p_CenterlineStatistic, 3)

      Case Else
        ' Every range other than the three standard-deviation ones goes to the percentile band,
        ' which throws for any value it does not list.
        Return CalculateOneDrawing_PercentileBand(p_BandRange, p_SimNumber, p_StartingXValue)
    End Select
  End Function

  ''' <summary>
  ''' Builds a closed polygon from an upper statistic at each output and the matching lower
  ''' statistic, for example P90 over P10.
  ''' </summary>
  Private Function CalculateOneDrawing_PercentileBand(ByVal p_BandRange As SummaryBandRange, ByVal p_SimNumber As Integer, ByVal p_StartingXValue As Long) As XYDrawing
    Dim ds As SummaryDataSource = SummaryDataSource
    Dim data(,) As SummaryStatistics = ds.Data
    Dim numOutputs As Integer = ds.NumOutputs
    ' One upper point and one lower point are needed per output.
    Dim numPoints As Integer = 2 * numOutputs
    Dim pointList(numPoints - 1) As PointD

    Select Case p_BandRange
      Case SummaryBandRange.MinMax
        For x As Integer = 0 To numOutputs - 1
          pointList(x) = New PointD(p_StartingXValue + x, data(p_SimNumber, x).Maximum)
        Next x
        For x As Integer = numOutputs To numPoints - 1
          ' The second half walks back from right to left so the outline closes into a polygon.
          ' With 3 outputs, x = 3, 4, 5 reads outputs 2, 1, 0 at x positions start + 2, start +
          ' 1, start + 0.
          pointList(x) = New DT.Graphing.PointD(p_StartingXValue + numPoints - 1 - x, data(p_SimNumber, (numPoints - 1 - x)).Minimum)
        Next x

      Case SummaryBandRange.P1P99
        For x As Integer = 0 To numOutputs - 1
          pointList(x) = New PointD(p_StartingXValue + x, data(p_SimNumber, x).P99)
        Next x
        For x As Integer = numOutputs To numPoints - 1
          pointList(x) = New DT.Graphing.PointD(p_StartingXValue + numPoints - 1 - x, data(p_SimNumber, (numPoints - 1 - x)).P1)
        Next x

      Case SummaryBandRange.P5P95
        For x As Integer = 0 To numOutputs - 1
          pointList(x) = New PointD(p_StartingXValue + x, data(p_SimNumber, x).P95)
        Next x
        For x As Integer = numOutputs To numPoints - 1
          pointList(x) = New DT.Graphing.PointD(p_StartingXValue + numPoints - 1 - x, data(p_SimNumber, (numPoints - 1 - x)).P5)
        Next x

      Case SummaryBandRange.P10P90
        For x As Integer = 0 To numOutputs - 1
          pointList(x) = New PointD(p_StartingXValue + x, data(p_SimNumber, x).P90)
        Next x
        For x As Integer = numOutputs To numPoints - 1
          pointList(x) = New DT.Graphing.PointD(p_StartingXValue + numPoints - 1 - x, data(p_SimNumber, (numPoints - 1 - x)).P10)
        Next x

      Case SummaryBandRange.P25P75
        For x As Integer = 0 To numOutputs - 1
          pointList(x) = New PointD(p_StartingXValue + x, data(p_SimNumber, x).P75)
        Next x
        For x As Integer = numOutputs To numPoints - 1
          pointList(x) = New DT.Graphing.PointD(p_StartingXValue + numPoints - 1 - x, data(p_SimNumber, (numPoints - 1 - x)).P25)
        Next x

      Case Else : Throw New ArgumentOutOfRangeException(p_BandRange.ToString)
    End Select

    ' If the # of outputs is just one, then this is not going to produce anything.  So we'll move
    ' the left and right values in a smidge.

    If numOutputs = 1 Then
      ' A single output gives only two points, which cannot enclose an area. They become a
      ' rectangle one unit wide: (s-0.5, upper), (s+0.5, upper), (s+0.5, lower), (s-0.5, lower).
      ' Entries 2 and 3 must copy the lower point before entry 1 is overwritten with the upper
      ' one.
      ReDim Preserve pointList(3)
      pointList(2) = pointList(1)
      pointList(3) = pointList(1)
      pointList(1) = pointList(0)
      pointList(0).X -= 0.5
      pointList(1).X += 0.5
      pointList(2).X += 0.5
      pointList(3).X -= 0.5
    End If

    Return New XYDrawing(DrawingStyle.Solid, pointList, False, False)
  End Function

  ''' <summary>
  ''' Builds a closed polygon around the chosen centre statistic, extending p_NumStdDeviations
  ''' standard deviations above and below it at each output.
  ''' </summary>
  Private Function CalculateOneDrawing_StdDevationBand(ByVal p_SimNumber As Integer, ByVal p_StartingXValue As Long, ByVal p_CenterlineStatistic As SummaryCenterlineStatistic, ByVal p_NumStdDeviations As Double) As XYDrawing
    Dim ds As SummaryDataSource = SummaryDataSource
    Dim data(,) As SummaryStatistics = ds.Data
    Dim numOutputs As Integer = ds.NumOutputs
    Dim cl As Double
    Dim width As Double
    Dim pointList(2 * numOutputs - 1) As PointD

    For x As Integer = 0 To numOutputs - 1
      With data(p_SimNumber, x)
        Select Case p_CenterlineStatistic
          Case SummaryCenterlineStatistic.Mean : cl = .Mean
          Case SummaryCenterlineStatistic.Median : cl = .P50
          Case SummaryCenterlineStatistic.Mode : cl = .Mode
          ' An unrecognised centre statistic falls back to the mean here, whereas the
          ' centre-line drawing throws for it.
          Case Else : cl = .Mean
        End Select
        ' With a centre of 10, a standard deviation of 2 and two deviations, the band spans 6 to
        ' 14.
        width = p_NumStdDeviations * .StdDeviation
        pointList(x) = New PointD(p_StartingXValue + x, cl + width)
        ' The lower edge is written mirrored at the end of the same array. The outline therefore
        ' runs along the upper values left to right and back along the lower values, as the
        ' percentile band does.
        pointList(2 * numOutputs - 1 - x) = New PointD(p_StartingXValue + x, cl - width)
      End With
    Next x

    ' If the # of outputs is just one, then this is not going to produce anything.  So we'll move
    ' the left and right values in a smidge.

    If numOutputs = 1 Then
      ReDim Preserve pointList(3)
      pointList(2) = pointList(1)
      pointList(3) = pointList(1)
      pointList(1) = pointList(0)
      pointList(0).X -= 0.5
      pointList(1).X += 0.5
      pointList(2).X += 0.5
      pointList(3).X -= 0.5
    End If

    Return New XYDrawing(DrawingStyle.Solid, pointList, False, False)
  End Function

#End Region

End Class
