''' <summary>
'''    DistributedCurve subclass that represents simulation result output.
''' </summary>
''' <remarks>
'''    <para>
'''       This class represents a simulation-output result curve.  Instances of 
'''       this class can be obtained via the <see cref="CurveCollection.Add(SimResultDataSource)">CurveCollection.Add(SimResultDataSource)</see>
'''       method.  For syntax and examples demonstrating <c>SimResultCurve</c> usage
'''       and manipulation, refer to the various methods, properties, and events of
'''       this class.
'''    </para>
''' </remarks>
''' <seealso cref="DistributedCurve"/>
''' <seealso cref="SummaryGraph"/>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class SimResultCurve
	Inherits DistributedCurve

	' Members that describe the curve:
	' - An interpolation method inserting additional interpolated points
	'   between histogram bars
	' - The data source used to create it
	Private m_HistogramInterpolation As HistogramInterpolationMethod
	''' <summary>
	''' This may be Nothing, because ChangeDataSource accepts Nothing to clear the source.
	''' </summary>
	Private m_DataSource As SimResultDataSource


	''' <summary>
	'''    Constructs a <c>SimResultCurve</c> and adds it to the specified <see cref="Galvator.DT.Graphing.CurveCollection">collection</see>.
	''' </summary>
	''' <param name="p_CurveCollection">
	'''    The <see cref="Galvator.DT.Graphing.CurveCollection">CurveCollection</see> with which the newly created curve should be associated.
	''' </param>
	''' <param name="p_AutomaticFormattingIndex">
	'''    Specifies the curve index used to compute automatic color, drawing style, and others.
	''' </param>
	''' <param name="p_DataSource">
	'''    Specifies the initial setting for the <see cref="DistributedDataSource">DataSource</see> property.
	''' </param>
	''' <param name="p_Classification">
	'''    Specifies whether the curve behaves as a data set, control, or custom curve.
       ''' </param>
       ''' <param name="gr"></param>
	Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, p_DataSource As SimResultDataSource, ByVal p_Classification As CurveClassification, ByVal gr As GraphReader)

		' The base constructor reads its properties from gr first. This class's block follows
		' in the stream, so this order must mirror the one in Serialize.
		MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, p_Classification, gr)

		m_DataSource = p_DataSource

		' gr is Nothing for a newly created curve. Then only the defaults are set and nothing
		' is read.
		InitializeStandardProperties_DerivedClass(gr)
	End Sub

	''' <summary>
	''' This constructor sets neither m_DataSource nor m_HistogramInterpolation; they keep their
	''' default field values until assigned.
	''' </summary>
	Friend Sub New(ByVal p_SourceCurve As GraphCurve)
		'Used by GraphCurve.ChangeCurveType.
		MyBase.New(p_SourceCurve)
	End Sub

       ''' <summary>
       ''' Serializer workhorse
       ''' </summary>
       ''' <param name="gw"></param>
       Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
           ' The base block is written first and this class's block second, matching the read
           ' order in the constructor.
           MyBase.Serialize(gw)

           SerializeStandardProperties(gw)
       End Sub

	''' <inheritdoc />
	Friend Overrides Sub RestoreDefaults()

		' Passing Nothing resets the interpolation to None without reading any stream.
		MyBase.RestoreDefaults()

		InitializeStandardProperties_DerivedClass(Nothing)
	End Sub

	''' <inheritdoc />
	Public Overrides ReadOnly Property CurveType() As CurveType
		Get
			Return CurveType.SimResultCurve
		End Get
	End Property

	''' <summary>
	'''    Gets the <see cref="Galvator.DT.Graphing.DistributedDataSource">DataSource</see> used to calculate this curve.
	''' </summary>
	''' <remarks>
	'''    <para>
	'''       To change the curve to a new data source of the same type, use
	'''       the <see cref="ChangeDataSource"/> method.
	'''    </para>
	'''    <para>
	'''       When changing to a <em>different</em> data source type, use 
	'''       the <see cref="ChangeCurveType"/> method.
	'''    </para>
	''' </remarks>
	''' <seealso cref="ChangeCurveType"/>
	Public Overrides ReadOnly Property DistributedDataSource() As DistributedDataSource
		Get
			Return m_DataSource
		End Get
	End Property

	''' <inheritdoc />
	Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, ByVal Optional p_NewDescription As String = Nothing)

		' Nothing is accepted and clears the source. Any type other than SimResultDataSource
		' is rejected before any state changes.
		If (p_DataSource IsNot Nothing) AndAlso (Not TypeOf p_DataSource Is SimResultDataSource) Then
			Throw New ArgumentException(Graph.GetString("ExceptionMessage_InvalidDataSource"))
		End If

           Dim newDirtyState As InfoPanelDirtyState
		If (p_DataSource Is Nothing) = (Not m_DataSource Is Nothing) Then
			' When setting an empty DataSource to a non-empty one (or vice versa),
			' the <Curves> collection doesn't change, but any InfoPanel bound to a
			' curve in this collection needs to refresh its tree display.
			newDirtyState = InfoPanelDirtyState.CurveCollectionChange

		Else
			' Replacing one source with another, or Nothing with Nothing, leaves the curve
			' list unchanged and only its contents need refreshing.
			newDirtyState = InfoPanelDirtyState.InteriorDataChange
		End If

           ' The type was checked above, so this cast cannot fail; Nothing passes through as
           ' Nothing.
           m_DataSource = CType(p_DataSource, SimResultDataSource)
           ' Nothing keeps the current description, while an empty string replaces it.
           If (p_NewDescription IsNot Nothing) Then
               Me.Description = p_NewDescription
           End If

           ' Marking the calculation dirty makes the next paint recompute this curve from the new
           ' source.
           Graph.AddDirt(DirtyState.Calculation, newDirtyState)
       End Sub

       ''' <inheritdoc />
       <System.Runtime.InteropServices.ComVisible(False)>
       Public Overrides Function ChangeCurveType(ByVal p_NewCurveType As CurveType, ByVal Optional p_DataSource As DataSource = Nothing, ByVal Optional p_NewDescription As String = Nothing) As GraphCurve

		' For the same type, only the data source is swapped and this same instance is
		' returned.
		If (p_NewCurveType = Me.CurveType) Then
			ChangeDataSource(p_DataSource, p_NewDescription)
			Return Me

		ElseIf (p_NewCurveType = CurveType.DistributionCurve) Then
			' A new DistributionCurve is built from this one and takes this curve's index in
			' the collection. Callers must use the returned curve, and p_DataSource must suit
			' a DistributionCurve because it is applied to the new curve.
			Dim newCurve As New DistributionCurve(Me)
			newCurve.Curves.ReplaceAt(Me.Index, newCurve)
			newCurve.ChangeDataSource(p_DataSource, p_NewDescription)
			Return newCurve

		Else
			' Conversion is supported only to the same type or to DistributionCurve.
			Throw New InvalidOperationException("Unable to change curve type as specified.")
		End If
	End Function

	''' <summary>
	'''    Sets default values for the additional members of this class, overriding those
	'''    from a base class.
	''' </summary>
       ''' <param name="gr"></param>
       Private Sub InitializeStandardProperties_DerivedClass(ByVal gr As GraphReader)

		' The value is reset before any reading, so a Nothing reader or automatic formatting
		' leaves it at None.
		m_HistogramInterpolation = HistogramInterpolationMethod.None

		If (gr Is Nothing) Then
			Return
		End If

           ' The block end is read first so AdvanceToBlockEnd can skip any bytes in this block
           ' that are not read here, keeping the stream aligned for what follows.
           Dim p_BlockEnd As Integer = gr.ReadBlockOffset(False)

           ' The byte is present only when formatting is not automatic. This condition must match
           ' the writer's, so FormattingIsAutomatic must have the same value now as when the
           ' block was written.
           If Not FormattingIsAutomatic Then
               m_HistogramInterpolation = CType(gr.ReadByte(), HistogramInterpolationMethod)
           End If

           gr.AdvanceToBlockEnd(p_BlockEnd)
       End Sub

       ''' <summary>
       ''' Writes the properties specific to this class; the base properties are written by the base class.
       ''' </summary>
       ''' <param name="gw"></param>
       Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)

           ' Space for the block marker is reserved first and filled after the contents are
           ' written, so a reader can jump to the block end.
           Dim p_BlockSize As Integer = gw.ReserveBlockMarker(False)

           If Not FormattingIsAutomatic Then
               gw.Write(CByte(m_HistogramInterpolation))
           End If

           gw.SetBlockMarker(p_BlockSize, False)
       End Sub

       ''' <summary>
       '''    Gets and sets the interpolation method used to draw this 
       '''    <see cref="SimResultCurve"/>.
       ''' </summary>
       ''' <remarks>
       '''    Changing the <c>HistogramInterpolation</c> property invalidates the graph, causing
       '''    it to re-draw the next time the graph is painted.
       ''' </remarks>
       Public Property HistogramInterpolation() As HistogramInterpolationMethod
		Get
			Return m_HistogramInterpolation
		End Get
		Set(ByVal value As HistogramInterpolationMethod)

			' Only an actual change marks the graph dirty, and the InfoPanel is not affected
			' by interpolation.
			If (value <> m_HistogramInterpolation) Then
				m_HistogramInterpolation = value
				Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	''' <inheritdoc />
	''' <remarks>
	'''    <c>SimResultCurve</c> implements this method as follows:
	'''    <list type="bullet">
	'''       <item>
	'''          For discrete probability graphing, the probability value of each discrete
	'''          data point is graphed as a vertical line from zero to the computed probability
	'''          value.
	'''       </item>
	'''    </list>
	''' </remarks>
	Friend Overrides Function CalculateDistributedDrawing_DiscreteProbability(ByVal domainMin As Double, ByVal domainMax As Double, ByVal domainLogScale As Boolean, ByVal rangeLogScale As Boolean, ByRef axisRangeRequest As AxisRequest) As GraphDrawing

		Dim discreteDrawing As DiscreteLineDrawing
		Dim points() As PointD = New PointD() {}
		Dim validDomainMin As Double
		Dim validDomainMax As Double


		' Determine the data range to graph:
		validDomainMin = Math.Max(domainMin, m_DataSource.Minimum.Value)
		validDomainMax = Math.Min(domainMax, m_DataSource.Maximum.Value)
		' When the domain and the data do not overlap, no drawing is produced.
		If (validDomainMin > validDomainMax) Then
			Return Nothing
		End If

		' Calculate graphing points:
		points = m_DataSource.GetDiscreteProbabilityGraphingPoints(validDomainMin, validDomainMax, 1000)

		' Create drawing object:
		discreteDrawing = New DiscreteLineDrawing(PreferredDrawingStyle, points)
		If (discreteDrawing IsNot Nothing) Then
               If (rangeLogScale) Then
                   ' If applicable, use the lowest positive domain value as a minimum
                   ' axis request for the log-scale graph.
                   axisRangeRequest = New AxisRequest(discreteDrawing.SmallestPositiveYValue, discreteDrawing.DataBounds.Top, _
                                                    False, False)
                   ' Else this is a linear-scale graph, so we want to request a range
                   ' from zero to the highest positive domain value.
               Else
                   axisRangeRequest = New AxisRequest(0, discreteDrawing.DataBounds.Top, _
                                                    False, True)
               End If
           End If

		Return discreteDrawing
	End Function

	''' <inheritdoc />
	''' <remarks>
	'''    <para>
	'''       <c>SimResultCurve</c> implements this method as follows:
	'''    </para>
	'''    <list type="bullet">
	'''       <item>
	'''          If a <see cref="Histogram"/> is present and the curve is drawn as a solid
	'''          or a line, <c>Histogram</c> respects the 
	'''          <see cref="HistogramInterpolation"/> property.  It provides three 
	'''          different options for drawing histograms:
	'''          <list type="bullet">
	'''             <item>
	'''                If <c>HistogramInterpolation</c>=<see cref="Graphing.HistogramInterpolationMethod.None">None</see>, 
	'''                the <c>Histogram</c> is drawn as a plain <c>HistogramDrawing</c>.
	'''             </item>
	'''             <item>
	'''                If <c>HistogramInterpolation</c>=<see cref="Graphing.HistogramInterpolationMethod.LinkedMidpoints">LinkedMidpoints</see>,
	'''                the midpoints of the tops of the bars are connected with straight lines.
	'''             </item>
	'''             <item>
	'''                If <c>HistogramInterpolation</c>=<see cref="Graphing.HistogramInterpolationMethod.SplineFit">SplineFit</see>,
	'''                the midpoints of the tops of the bars are joined with a smooth curve.
	'''             </item>
	'''          </list>
	'''       </item>
	'''       <item>
	'''          Otherwise <c>HistogramInterpolation</c> is treated as if it were set to 
	'''          <see cref="Graphing.HistogramInterpolationMethod.None">None</see>.
	'''       </item>
	'''    </list>
	''' </remarks>
	Friend Overrides Function CalculateDistributedDrawing_Histogram(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_RangeLogScale As Boolean, ByRef p_AxisRangeRequest As AxisRequest) As GraphDrawing

		Dim drawing As GraphDrawing
		Dim interp As HistogramInterpolationMethod

		' Without a histogram, drawing falls back to the base class.
		If Me.Histogram Is Nothing Then
			Return MyBase.CalculateDistributedDrawing_Histogram(p_DomainMin, p_DomainMax, p_RangeLogScale, p_AxisRangeRequest)
		End If

		' Determine the HistogramInterpolation that will be used to draw this curve.
		If (PreferredDrawingStyle = DrawingStyle.Solid _
			 Or PreferredDrawingStyle = DrawingStyle.Line) Then

			' Interpolation applies only to Solid and Line styles. Bars and any other style
			' always draw plain bars, whatever the setting.
			interp = m_HistogramInterpolation
		Else
			interp = HistogramInterpolationMethod.None
		End If

		' Calculate the appropriate Drawing:
		Select Case interp

			Case HistogramInterpolationMethod.None
				drawing = CalculateDistributedDrawing_Histogram_NoInterpolation(p_DomainMin, p_DomainMax, p_RangeLogScale)

			Case HistogramInterpolationMethod.LinkedMidpoints
				drawing = CalculateDistributedDrawing_Histogram_LinkedMidpoints(p_DomainMin, p_DomainMax)

			Case HistogramInterpolationMethod.SplineFit
				drawing = CalculateDistributedDrawing_Histogram_SplineFit(p_DomainMin, p_DomainMax)

			' Enum values beyond the three handled ones throw.
			Case Else
				Throw New ArgumentOutOfRangeException(interp.ToString())
		End Select

		If (drawing Is Nothing) Then
			Return Nothing
		End If

		' Determine a range for the axis:
		If ((p_RangeLogScale) And (interp = HistogramInterpolationMethod.None)) Then
			' If applicable, use the lowest positive domain value as a minimum
			' axis request for the log-scale graph.
              p_AxisRangeRequest = New AxisRequest(CType(drawing, HistogramDrawing).SmallestPositiveYValue, drawing.DataBounds.Top, _
                             False, False)
			' Else this is a linear-scale graph, so we want to request a range
			' from zero to the highest positive domain value.
		Else
			' Interpolated drawings always request a range from zero, even on a log-scale Y
			' axis. Only the plain histogram uses the smallest positive Y value.
			p_AxisRangeRequest = New AxisRequest(0, drawing.DataBounds.Top, _
											 False, True)
		End If

		Return drawing
	End Function

       ''' <summary>
       '''    Helper function for <see cref="CalculateDistributedDrawing_Histogram"/>.
       ''' </summary>
       ''' <param name="p_DomainMin">
       '''    Specifies the leftmost X-value to be included in the resulting drawing.
       ''' </param>
       ''' <param name="p_DomainMax">
       '''    Specifies the rightmost X-value to be included in the resulting drawing.
       ''' </param>
       ''' <param name="p_RangeLogScale"></param>
       ''' <returns>
       '''    A simple <see cref="HistogramDrawing"/>, which is drawn the same as a <see cref="SimResultCurve"/>
       '''    with <see cref="SimResultCurve.HistogramInterpolation"/> = <see cref="Graphing.HistogramInterpolationMethod.None">None</see>.
       ''' </returns>
       Private Function CalculateDistributedDrawing_Histogram_NoInterpolation(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_RangeLogScale As Boolean) As GraphDrawing
           Return New HistogramDrawing(PreferredDrawingStyle, Histogram, p_DomainMin, p_DomainMax)
       End Function

       ''' <summary>
       '''    Helper function for <see cref="CalculateDistributedDrawing_Histogram"/>.
       ''' </summary>
       ''' <param name="domainMin">
       '''    Specifies the leftmost X-value to be included in the resulting drawing.
       ''' </param>
       ''' <param name="domainMax">
       '''    Specifies the rightmost X-value to be included in the resulting drawing.
       ''' </param>
       ''' <returns>
       '''    An <see cref="XYDrawing"/> that draws the histogram and links the midpoint
       '''    of each bar.
       ''' </returns>
       Private Function CalculateDistributedDrawing_Histogram_LinkedMidpoints( _
                    ByVal domainMin As Double, ByVal domainMax As Double) As GraphDrawing

           Dim histogramBars As RectangleD()
           Dim numBars As Integer
           Dim points() As PointD
           Dim pointIdx As Integer


           ' Get the histogram bars that should be drawn for the specified 
           ' domain:
           histogramBars = Histogram.GetBars(domainMin, domainMax)
           ' When no bars fall in the domain, no drawing is produced.
           If (histogramBars Is Nothing) OrElse (histogramBars.Length = 0) Then
               Return Nothing
           Else
               numBars = histogramBars.Length
           End If

           ' Create an array of points.  We'll need two points at the ends of
           ' the histogram to close the polygon drawn underneath.
           ReDim points(0 To numBars + 1)

           ' We want a point at the left end of the first bar, which we logically
           ' wish to put on the axis at the beginning of the histogram domain.  So
           ' use the left of the bar, and the y axis value.
           points(0) = New PointD(histogramBars(0).Left, histogramBars(0).Bottom)

           ' Now we want a point for the midpoint of each bar at its top.
           For pointIdx = 0 To numBars - 1
               ' Point i+1 holds the top midpoint of bar i, and points 0 and numBars+1 are the
               ' baseline corners that close the polygon. For example, 3 bars give 5 points.
               points(pointIdx + 1) = New PointD( _
                                            (histogramBars(pointIdx).Left + histogramBars(pointIdx).Right) / 2, _
                                            histogramBars(pointIdx).Top)
           Next

           ' Close the line with one more point at the bottom right corner of the
           ' last histogram bar.
           points(numBars + 1) = New PointD( _
                                        histogramBars(numBars - 1).Right, _
                                        histogramBars(numBars - 1).Bottom)


           Return New XYDrawing(PreferredDrawingStyle, points, _
                                True, _
                                False)
       End Function

       ''' <summary>
       '''    Helper function for <see cref="CalculateDistributedDrawing_Histogram"/>.
       ''' </summary>
       ''' <param name="domainMin">
       '''    Specifies the leftmost X-value to be included in the resulting drawing.
       ''' </param>
       ''' <param name="domainMax">
       '''    Specifies the rightmost X-value to be included in the resulting drawing.
       ''' </param>
       ''' <returns>
       '''    An <see cref="XYDrawing"/> that joins the midpoints of the tops of the
       '''    histogram bars with a smooth curve.
       ''' </returns>
       Private Function CalculateDistributedDrawing_Histogram_SplineFit( _
                    ByVal domainMin As Double, ByVal domainMax As Double) As GraphDrawing

           Dim histogramBars As RectangleD()
           Dim numBars As Integer

           ' We need to compute a smooth line that connects the center of the
           ' top of each histogram bar, and falls to zero at the ends of the
           ' histogram.

           Dim lowerEndPoints() As PointD
           Dim splineFit As CubicSpline
           Dim splineGraphPoints() As PointD
           Dim splineGraphPointsIdx As Integer
           Dim xAxisDelta As Double
           Dim xAxisPos As Double


           ' Get the histogram bars that should be drawn for the specified 
           ' domain:
           histogramBars = Histogram.GetBars(domainMin, domainMax)
           If (histogramBars Is Nothing) OrElse (histogramBars.Length = 0) Then
               Return Nothing
           Else
               numBars = histogramBars.Length
           End If

           ' Determine the data values spanned by the histogram.  We'll need this
           ' later to draw the first and last segments of the spline curve.
           Dim histogramMin As Double = Histogram.Minimum
           ' These values give the histogram's full span, not just the bars inside the domain.
           ' They pin both end ramps to zero at the real histogram edges.
           Dim histogramMax As Double = Histogram.Maximum

           ' Store the midpoint of the top of each bar in an array.
           ReDim lowerEndPoints(0 To numBars - 1)
           ' The ramps below treat lowerEndPoints(0) as the leftmost knot and the last one as the
           ' rightmost, so the bars must come in ascending X order.
           For splineGraphPointsIdx = 0 To numBars - 1
               lowerEndPoints(splineGraphPointsIdx) = New PointD( _
                                                               (histogramBars(splineGraphPointsIdx).Left + histogramBars(splineGraphPointsIdx).Right) / 2, _
                                                               histogramBars(splineGraphPointsIdx).Top)
           Next

           ' Calculate the cubic spline:
           splineFit = New CubicSpline(lowerEndPoints)


           ' Determine where along the X-axis to evaluate the spline:

           ReDim splineGraphPoints(0 To 499)
           ' This gives 500 evenly spaced samples across the whole domain, with both ends
           ' included; for example, a domain of 0..998 gives a step of 2. If domainMin equals
           ' domainMax, the step is 0 and every sample shares one X.
           xAxisDelta = (domainMax - domainMin) / 499
           For splineGraphPointsIdx = 0 To 499
               xAxisPos = domainMin + (splineGraphPointsIdx * xAxisDelta)
               splineGraphPoints(splineGraphPointsIdx).X = xAxisPos

               ' Outside (histogramMin, histogramMax] the curve is 0, and between each outer
               ' midpoint and its edge it is a straight ramp. For example, with histogramMin 0
               ' and a first midpoint at (5, 10), x = 2.5 gives Y = 5.
               If ((xAxisPos <= histogramMin) Or (xAxisPos > histogramMax)) Then
                   ' Beyond either end of the distribution.
                   ' Draw 0 to the left of the first bar's beginning, and 0 to the 
                   ' right of the last bar's end.
                   splineGraphPoints(splineGraphPointsIdx).Y = 0

               ElseIf (xAxisPos < lowerEndPoints(0).X) Then
                   ' Between the histogram minimum and the first bar's midpoint.
                   ' Draw a line from 0 at the first bar's beginning to the height 
                   ' at the bar's midpoint.
                   splineGraphPoints(splineGraphPointsIdx).Y = (xAxisPos - histogramMin) _
                                                                * (lowerEndPoints(0).Y / (lowerEndPoints(0).X - histogramMin))

               ElseIf (xAxisPos > lowerEndPoints(numBars - 1).X) Then
                   ' Between the last bar's midpoint and the histogram maximum.
                   ' Draw a line from the height at the bar's midpoint to 0 at the 
                   ' end of the last bar.
                   splineGraphPoints(splineGraphPointsIdx).Y = lowerEndPoints(numBars - 1).Y + ( _
                                                                -lowerEndPoints(numBars - 1).Y / (histogramMax - lowerEndPoints(numBars - 1).X) _
                                                                 * (xAxisPos - lowerEndPoints(numBars - 1).X))

               Else
                   ' Inside the histogram.  Draw the spline.
                   splineGraphPoints(splineGraphPointsIdx).Y = splineFit.Interpolate(splineGraphPoints(splineGraphPointsIdx).X)
               End If
           Next

           Return New XYDrawing(PreferredDrawingStyle, splineGraphPoints, _
                                True, _
                                False)
       End Function

	''' <summary>
	'''    Determines whether this curve allows a particular
	'''    <see cref="DistributionDisplayFormat"/> setting.
	''' </summary>
	''' <param name="distDisplayFormat">
	'''    Specifies the distribution display format to be tested.
	''' </param>
	''' <returns>
	'''    <c>True</c> if the specified <paramref name="distDisplayFormat"/> setting 
	'''    can be used for this curve, <c>False</c> if not.
	''' </returns>
	Protected Friend Overrides Function SupportsDistributionDisplayFormat(ByVal distDisplayFormat As Graphing.DistributionDisplayFormat) As Boolean

		' These formats are always allowed for simulation results.
		Select Case distDisplayFormat

			Case Graphing.DistributionDisplayFormat.CumulativeAscending,
					Graphing.DistributionDisplayFormat.CumulativeDescending,
					Graphing.DistributionDisplayFormat.DiscreteProbability,
					Graphing.DistributionDisplayFormat.RelativeFrequency
				Return True

			' Probability density is refused on a log-scale X axis.
			Case Graphing.DistributionDisplayFormat.ProbabilityDensity
				' For log-scale X-axes, this curve should be displayed as an
				' XY or probability scatter graph, not as a distribution.
				Return (Not Graph.XAxis.LogScale)

			Case Graphing.DistributionDisplayFormat.Automatic
				Return True

			' Any format not listed is unsupported.
			Case Else
				Return False
		End Select
	End Function

       ''' <summary>
       '''    Returns the best possible <see cref="DistributionDisplayFormat"/> 
       '''    setting for this curve.
       ''' </summary>
       ''' <returns>
       '''    For <see cref="SimResultCurve"/> curves, the best possible 
       '''    setting is <see cref="Graphing.DistributionDisplayFormat.DiscreteProbability"/>,
       '''    <see cref="Graphing.DistributionDisplayFormat.ProbabilityDensity"/> or
       '''    <see cref="Graphing.DistributionDisplayFormat.RelativeFrequency"/>.
       ''' </returns>
       ''' <remarks>
       '''    <list type="bullet">
       '''       <item>
       '''          <see cref="Graphing.DistributionDisplayFormat.DiscreteProbability"/> 
       '''          if there is valid data and the data appears discrete.
       '''       </item>
       '''       <item>
       '''          Otherwise <see cref="Graphing.DistributionDisplayFormat.RelativeFrequency"/>
       '''          if the X-axis has a log scale, and
       '''          <see cref="Graphing.DistributionDisplayFormat.ProbabilityDensity"/> if not.
       '''       </item>
       '''    </list>
       ''' </remarks>
       Protected Friend Overrides ReadOnly Property DesiredDistributionDisplayFormat() As DistributionDisplayFormat
		Get
			' Without valid data, discreteness cannot be tested, so the choice depends only on
			' the X axis scale.
			If (m_DataSource Is Nothing) OrElse (Not m_DataSource.IsValid) Then
				' Regardless of whether the distribution data were discrete or
				' continuous, we can't tell at this point.  However, we still have
				' to decide on a default DistributionDisplayFormat, so it has to
				' be either ProbabilityDensity or RelativeFrequency...
				If (Graph.XAxis.LogScale) Then
					' For log-scale axes, Probability Density just doesn't make sense...
					' draw the default histogram as relative frequency instead.
					Return Graphing.DistributionDisplayFormat.RelativeFrequency
					' Otherwise, we're drawing the default histogram on a linear-scale
					' X-axis.
				Else
					' The default histogram probably looks a little funky in this case,
					' but it's not unreasonable to represent it as a Probability Density
					' until something better happens with the underlying data source.
					Return Graphing.DistributionDisplayFormat.ProbabilityDensity
				End If

			ElseIf (m_DataSource.AppearsDiscrete) Then
				' Discrete data default to DiscreteProbability.
				Return Graphing.DistributionDisplayFormat.DiscreteProbability

				' OK, this is a valid DataSource, and the data do not
				' appear discrete...just conform to the axes.  For linear-scale axes, 
				' draw the default histogram as a density function.  For log-scale axes,
				' Probability Density doesn't make sense...draw the default histogram as
				' relative frequency instead.
			Else
				If (Graph.XAxis.LogScale) Then
					Return Graphing.DistributionDisplayFormat.RelativeFrequency
				Else
					Return Graphing.DistributionDisplayFormat.ProbabilityDensity
				End If
			End If
		End Get
	End Property

	''' <inheritdoc />
	Friend Overrides Sub ResolveAutomaticFormatting_InternalImplementation()

		' The base formatting is resolved first. Automatic formatting then always discards any
		' interpolation choice by resetting it to None.
		MyBase.ResolveAutomaticFormatting_InternalImplementation()

		m_HistogramInterpolation = HistogramInterpolationMethod.None

		' Set the PreferredDrawingStyle if necessary.  We want to use the
		' automatic setting even if the current setting could be drawn OK with
		' the current distribution.
		If (AutomaticPreferredDrawingStyle = DrawingStyle.None) _
		 OrElse Not SupportsDrawingStyle(PreferredDrawingStyle) Then

			' The drawing style is derived from the resolved display format.
			Select Case DistributionDisplayFormat

				Case Graphing.DistributionDisplayFormat.ProbabilityDensity, Graphing.DistributionDisplayFormat.RelativeFrequency
					' Curves at index 0 to 2 draw as bars, and index 3 and later draw as
					' lines.
					If (Index < 3) Then
						PreferredDrawingStyle = DrawingStyle.Bars
					Else
						PreferredDrawingStyle = DrawingStyle.Line
					End If

				Case Graphing.DistributionDisplayFormat.DiscreteProbability
					PreferredDrawingStyle = DrawingStyle.Line

				Case Graphing.DistributionDisplayFormat.CumulativeAscending
					PreferredDrawingStyle = DrawingStyle.Line

				Case Graphing.DistributionDisplayFormat.CumulativeDescending
					PreferredDrawingStyle = DrawingStyle.Line

				Case Else
					' Any format not listed, including Automatic, throws, so
					' DistributionDisplayFormat must already be resolved to a concrete format
					' here.
					Throw New ArgumentOutOfRangeException(Me.DistributionDisplayFormat.ToString())
			End Select
		End If


		' Bar and solid drawings of every curve after the first are made
		' partially transparent.
		If (Index > 0) And (PreferredDrawingStyle = DrawingStyle.Bars _
						Or PreferredDrawingStyle = DrawingStyle.Solid) Then
			' An alpha of 195 out of 255 is about 76% opacity. The curve at index 0 stays
			' fully opaque.
			Color = System.Drawing.Color.FromArgb(195, Color)
		End If
	End Sub

End Class
