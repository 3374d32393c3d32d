Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing.Layout


''' <summary>
''' Marks the baseline of each two-sided tornado curve on the x axis. One-sided curves are always
''' drawn around zero and get no marker.
''' </summary>
Public Class TornadoBaselineMarkerDefinition
  Inherits MarkerDefinition

  ''' <summary>
  ''' For knowing if you are drawing labels vertically or horizontally
  ''' </summary>
  Private m_VerticalDrawing As Boolean

  ''' <summary>
  ''' All TornadoBaselineMarkerDefinitions are identical up to the point of Rule location and Rule text
  ''' </summary>
  Friend Sub New(ByVal p_Graph As Graph)
    MyBase.New(p_Graph, "TornadoBaseline", True)
  End Sub

  Public Overrides ReadOnly Property DialogDisplayText() As String
    Get
      Return Graph.GetString("Marker_TornadoBaseline_DialogDisplayString")
    End Get
  End Property

  ''' <summary>
  ''' Only show this option in the dialog if we actually can see baselines on the graph
  ''' </summary>
  Friend Overrides ReadOnly Property VisibleInDialog() As Boolean
    Get
      ' The marker is offered in the dialog only when at least one curve has a baseline.
      For Each x As GraphCurve In Graph.Curves
        If Not Double.IsNaN(GetBaselineValue(x)) Then
          Return True
        End If
      Next

      Return False
    End Get
  End Property

  ''' <summary> Returns the baseline value if p_Curve is a two-sided tornado curve with a data source, else returns NaN </summary>
  Private Function GetBaselineValue(ByVal p_Curve As GraphCurve) As Double
    If p_Curve Is Nothing Then Return Double.NaN

    Select Case p_Curve.CurveType
      Case CurveType.TornadoCurve
        Dim singleCurve As TornadoCurve
        singleCurve = DirectCast(p_Curve, TornadoCurve)
        ' A curve with no data source, or a one-sided one, counts as having no baseline.
        If (singleCurve.TornadoDataSource Is Nothing) OrElse singleCurve.TornadoDataSource.OneSidedTornado Then Return Double.NaN
        Return singleCurve.BaselineValue

      Case CurveType.TornadoMultiCurve
        Dim multiCurve As TornadoMultiCurve
        multiCurve = DirectCast(p_Curve, TornadoMultiCurve)
        If (multiCurve.TornadoDataSource Is Nothing) OrElse multiCurve.TornadoDataSource.OneSidedTornado Then Return Double.NaN
        Return multiCurve.BaselineValue

      Case Else
        Return Double.NaN
    End Select
  End Function

  ''' <summary>
  ''' Look through the curve collection to see if there is a baseline to precalculate
  ''' </summary>
  ''' <param name="p_MaximumNumMarkedCurves">ignored</param>
  ''' <param name="p_DomainLogScale">ignored</param>
  ''' <returns>A request for appropriate range</returns>
  Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Int32, ByVal p_DomainLogScale As Boolean) As AxisRequest
    Dim minimumBaseline As Double
    Dim maximumBaseline As Double
    Dim curve As GraphCurve
    Dim numCurvesWithBaselines As Int32
    Dim x As Double

    minimumBaseline = Double.PositiveInfinity
    maximumBaseline = Double.NegativeInfinity

    numCurvesWithBaselines = 0

    For Each curve In Graph.Curves
      If curve IsNot Nothing Then
        x = GetBaselineValue(curve)

        If Not Double.IsNaN(x) Then
          numCurvesWithBaselines += 1

          minimumBaseline = Math.Min(minimumBaseline, x)
          maximumBaseline = Math.Max(maximumBaseline, x)
        End If
      End If
    Next

    ' If no curve has a baseline, both extremes stay infinite and no axis request is made.
    If Double.IsInfinity(minimumBaseline) Or Double.IsInfinity(maximumBaseline) Then
      Return Nothing
    End If

    ' With several baselines the labels are drawn vertically; a single baseline is labelled
    ' horizontally.
    m_VerticalDrawing = numCurvesWithBaselines > 1

    ' The domain is widened to cover every baseline so each marker falls inside the axis.
    Return New AxisRequest(minimumBaseline, maximumBaseline, True, True)
  End Function

  ''' <summary>
  ''' Add baseline marker display items
  ''' </summary>
  ''' <param name="p_MaximumNumMarkedCurves">ignored</param>
  Friend Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As Collection, ByVal p_MaximumNumMarkedCurves As Int32)
    Dim baseline As Double

    For Each curve As GraphCurve In Graph.Curves
      baseline = GetBaselineValue(curve)

      If Not Double.IsNaN(baseline) Then
        ' Orientation comes from Precalculate; if this runs first, m_VerticalDrawing is still
        ' False and labels are horizontal.
        p_DisplayItems.Add( _
          New XAxisMarkerDisplayItem(Graph, _
                                     curve, _
                                     baseline, _
                                     LabelText(baseline, curve.DataSource.RangeScaleX), _
                                     CType(IIf(m_VerticalDrawing, TextOrientation.VerticalUp, TextOrientation.Horizontal), TextOrientation)))
      End If
    Next
  End Sub

  Private ReadOnly Property LabelText(ByVal xValue As Double, ByVal p_RangeScale As Double) As String
    Get
      Dim formattedXValue As String

      ' A date-scaled axis formats the baseline with the date formatter instead of the
      ' dimensioned number formatter.
      If Graph.XAxis.DateScaling Then
        formattedXValue = Graph.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(xValue, p_RangeScale, "")
      Else
        formattedXValue = Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(xValue, p_RangeScale, "")
      End If

      Return Graph.GetString("Marker_TornadoBaseline_GraphLabelText", formattedXValue)
    End Get
  End Property
End Class
