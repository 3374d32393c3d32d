' Turns a distributed data source into drawings on a distribution graph: cumulative curves
' (stepped or continuous), discrete probability bars, density curves or histograms. The graph
' engine first calls Precalculate, which checks the resolved display format, builds a
' CurveHistogram when the format and data call for one, and returns the domain-axis range.
' Calculate then uses that stored histogram, adds a primary drawing and optionally a secondary
' cumulative drawing with formatting index 2, and returns the range-axis request.
' ResetCalculationState clears the histogram between passes. DistributionCurve supplies a concrete
' DistributionDataSource, decides which formats and automatic styles apply, and samples
' integer-spaced domains directly.
Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Core.Math2
Imports Galvator.DecisionTools.Core.GeneralUtil

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public MustInherit Class DistributedCurve
	Inherits GraphCurve

	''' <summary>
	''' The size of the point at the distribution mean.
	''' </summary>
	Private Const MEAN_VALUE_SYMBOL_SIZE As Integer = 5

	''' <summary>
	''' Built in Precalculate and read by Calculate through the Histogram property; Nothing when no
	''' histogram was requested or after ResetCalculationState.
	''' </summary>
	Private m_Histogram As CurveHistogram
	Public MustOverride ReadOnly Property DistributedDataSource As DistributedDataSource
	Protected Friend MustOverride Function SupportsDistributionDisplayFormat(distDisplayFormat As DistributionDisplayFormat) As Boolean
	Protected Friend MustOverride ReadOnly Property DesiredDistributionDisplayFormat As DistributionDisplayFormat
	''' <summary>
	''' gr is Nothing for a new curve; otherwise the base reads its own data first and this class
	''' then consumes its own block from the same reader.
	''' </summary>
	Friend Sub New(p_CurveCollection As CurveCollection, p_AutomaticFormattingIndex As Byte, p_Classification As CurveClassification, gr As GraphReader)
		MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, p_Classification, gr)
		Me.InitializeStandardProperties_DerivedClass(gr)
	End Sub
	''' <summary>
	''' Writes the base data, then this class's block, in the same order the constructor reads them
	''' back; changing one side without the other breaks the file layout.
	''' </summary>
	Friend Overrides Sub Serialize(gw As GraphWriter)
		MyBase.Serialize(gw)
		Me.SerializeStandardProperties(gw)
	End Sub

	Public Overrides ReadOnly Property DataSource As DataSource
		Get
			Return Me.DistributedDataSource
		End Get
	End Property

	Protected ReadOnly Property DistributionGraph As DistributionGraph
		Get
			Return CType(Me.Graph, DistributionGraph)
		End Get
	End Property

	''' <summary>
	''' Reads the block offset and jumps to the block's end, so any content inside the block is
	''' skipped rather than parsed.
	''' </summary>
	Private Sub InitializeStandardProperties_DerivedClass(gr As GraphReader)
		If gr IsNot Nothing Then
			Dim defaultOffset As Integer = gr.ReadBlockOffset(False)
			gr.AdvanceToBlockEnd(defaultOffset)
		End If
	End Sub
	''' <summary>
	''' Reserves a marker and sets it at once, so the block written is empty; this matches the skip
	''' in InitializeStandardProperties_DerivedClass.
	''' </summary>
	Private Sub SerializeStandardProperties(gw As GraphWriter)
		Dim defaultOffset As Integer = gw.ReserveBlockMarker(False)
		gw.SetBlockMarker(defaultOffset, False)
	End Sub
	''' <summary>
	''' Formatting index 1 is the primary drawing. Any other index, such as the 2 that Calculate
	''' gives the secondary cumulative drawing, gets a 3-pixel pen in OverlayColor, and the thin-pen
	''' and offset options are ignored.
	''' </summary>
	Friend Overrides Function CreateDrawingPen(p_UseEffectiveColor As Boolean, Optional p_ThinPen As Boolean = False, Optional p_ApplyOffsetsForSmallImages As Boolean = False, Optional p_FormattingIndex As Integer = 1) As Drawing.Pen
		If p_FormattingIndex = 1 Then
			Return MyBase.CreateDrawingPen(p_UseEffectiveColor, p_ThinPen, p_ApplyOffsetsForSmallImages, p_FormattingIndex)
		Else
			Return New Drawing.Pen(Me.OverlayColor, 3)
		End If
	End Function
	''' <summary>
	''' Points is refused outright, and any style not listed is refused as well.
	''' </summary>
	Public Overrides Function SupportsDrawingStyle(whichStyle As DrawingStyle) As Boolean
		Select Case whichStyle
			Case DrawingStyle.Bars : Return True
			Case DrawingStyle.Points : Return False
			Case DrawingStyle.Line : Return True
			Case DrawingStyle.Solid : Return True
			Case Else : Return False
		End Select
	End Function
	''' <summary>
	''' Once drawings exist, the first one (the primary drawing added in Calculate) decides the
	''' style, which can differ from PreferredDrawingStyle, for example the forced Bars of a
	''' single-value histogram.
	''' </summary>
	Friend Overrides ReadOnly Property ActualDrawingStyle As DrawingStyle
		Get
			If Me.Drawings.Count > 0 Then
				Return Me.Drawings.Item(0).DrawingStyle
			Else
				Return Me.PreferredDrawingStyle
			End If
		End Get
	End Property
	''' <summary>
	''' The formatting used to draw this curve.
	''' </summary>
	Protected ReadOnly Property DistributionDisplayFormat As DistributionDisplayFormat
		Get
			' Resolved at graph level, so every curve on the same graph uses the same format.
			Return Me.DistributionGraph.DistributionDisplayFormat_Resolved
		End Get
	End Property
	''' <summary>
	''' The first curve (Index 0) gets a gradient fill and later curves a solid fill.
	''' </summary>
	Friend Overrides Sub ResolveAutomaticFormatting_InternalImplementation()
		MyBase.ResolveAutomaticFormatting_InternalImplementation()
		If Index = 0 Then
			Me.FillStyle = Graphing.FillStyle.GradientColor
		Else
			Me.FillStyle = Graphing.FillStyle.SolidColor
		End If
	End Sub
	Friend ReadOnly Property Histogram As CurveHistogram
		Get
			Return Me.m_Histogram
		End Get
	End Property
	''' <summary>
	''' Returns the data source's standard histogram request, or Nothing when no histogram applies.
	''' Only density and relative-frequency formats qualify. Density for data that is not sampled,
	''' not discrete-looking and not drawn as bars falls through to the theoretical curve instead.
	''' </summary>
	Default Friend ReadOnly Property PreferredHistogram(distDisplayFormat As DistributionDisplayFormat, p_LogScale As Boolean) As HistogramRequest
		Get
			Dim dds As DistributedDataSource = Me.DistributedDataSource
			If dds Is Nothing OrElse Not dds.IsValid Then Return Nothing
			If Not (distDisplayFormat = DistributionDisplayFormat.ProbabilityDensity Or distDisplayFormat = DistributionDisplayFormat.RelativeFrequency) Then Return Nothing
			If distDisplayFormat = DistributionDisplayFormat.ProbabilityDensity And (Not dds.IsSampledData) And (Not dds.AppearsDiscrete) And (Not Me.PreferredDrawingStyle = DrawingStyle.Bars) Then Return Nothing
			If dds.IsSampledData Then
				' Sampled data needs a strictly positive minimum on a log scale, so a sample
				' minimum of 0 throws. For non-sampled data only a negative minimum throws, so a
				' minimum of exactly 0 passes.
				If p_LogScale And dds.Minimum.Value <= 0 Then Throw New GraphingException(Me.Graph.GetString("ExceptionMessage_LogScaleHistogramWithNegativeValues"))
			Else
				If p_LogScale And dds.Minimum.Value < 0 Then Throw New GraphingException(Me.Graph.GetString("ExceptionMessage_LogScaleHistogramWithNegativeValues"))
			End If
			Return dds.StandardHistogram
		End Get
	End Property
	Friend Overrides Sub ResetCalculationState()
		MyBase.ResetCalculationState()
		Me.m_Histogram = Nothing
	End Sub
	''' <summary>
	''' First calculation pass: validates the format, prepares the histogram and returns the
	''' domain-axis range the curve needs.
	''' </summary>
	Friend Overrides Function Precalculate(p_DomainLogScale As Boolean) As AxisRequest
		Dim histogramRequest As HistogramRequest
		Dim axisRangeRequest As New AxisRequest
		' DistributionCurve reports every format as supported when its data is missing or invalid,
		' so such curves get past this check and return Nothing on the next line.
		If Not Me.SupportsDistributionDisplayFormat(Me.DistributionDisplayFormat) Then Throw New UnsupportedDistributionDisplayFormatException(MyBase.Graph)
		If Me.DistributedDataSource Is Nothing OrElse Not Me.DistributedDataSource.IsValid Then Return Nothing
		histogramRequest = Me.PreferredHistogram(Me.DistributionDisplayFormat, p_DomainLogScale)
		If histogramRequest IsNot Nothing Then
			' Stored for Calculate and CalculateDistributedDrawing_Histogram; when no request is
			' made the field keeps whatever ResetCalculationState left, which is Nothing.
			Me.m_Histogram = New CurveHistogram(Me.DistributedDataSource, Me.DistributionGraph.HistogramOptions, histogramRequest)
		End If
		With axisRangeRequest
			.MinimumGap = True
			.MaximumGap = True
			' Without a histogram the domain comes from the source's practical bounds; with one it
			' comes from the histogram's bin range.
			If Me.m_Histogram Is Nothing Then
				.Minimum = Me.DistributedDataSource.PracticalMinimum
				.Maximum = Me.DistributedDataSource.PracticalMaximum
			Else
				.Minimum = Me.m_Histogram.Minimum
				.Maximum = Me.m_Histogram.Maximum
			End If
			' A log domain with a non-positive minimum is moved to two decades below the maximum,
			' e.g. minimum -5 and maximum 200 give minimum 2. If the maximum is not positive
			' either, nothing can be shown and an exception is raised.
			If p_DomainLogScale And .Minimum <= 0 Then
				If .Maximum <= 0 Then Throw New GraphingException(Me.Graph.GetString("ExceptionMessage_LogScaleWithNoPositiveValues"))
				.Minimum = .Maximum / 100
			End If
		End With
		Return axisRangeRequest
	End Function
	''' <summary>
	''' Second pass: builds the drawings for the final domain and returns the range-axis request of
	''' the primary drawing.
	''' </summary>
	Friend Overrides Function Calculate(p_DomainMin As Double, p_DomainMax As Double, p_DomainLogScale As Boolean, p_RangeLogScale As Boolean) As AxisRequest
		Dim axisRangeRequest As AxisRequest = Nothing
		Dim distributionDrawing As GraphDrawing = Nothing
		If Me.DataSource Is Nothing OrElse Not Me.DataSource.IsValid Then Return Nothing
		' Each helper fills axisRangeRequest through its ByRef argument; a helper that sets
		' nothing leaves it Nothing.
		Select Case Me.DistributionDisplayFormat
			Case DistributionDisplayFormat.CumulativeAscending : distributionDrawing = Me.CalculateDistributedDrawing_CumulativeProbability(False, p_DomainMin, p_DomainMax, p_DomainLogScale, p_RangeLogScale, False, axisRangeRequest)
			Case DistributionDisplayFormat.CumulativeDescending : distributionDrawing = Me.CalculateDistributedDrawing_CumulativeProbability(True, p_DomainMin, p_DomainMax, p_DomainLogScale, p_RangeLogScale, False, axisRangeRequest)
			Case DistributionDisplayFormat.DiscreteProbability : distributionDrawing = Me.CalculateDistributedDrawing_DiscreteProbability(p_DomainMin, p_DomainMax, p_DomainLogScale, p_RangeLogScale, axisRangeRequest)
			Case DistributionDisplayFormat.ProbabilityDensity : distributionDrawing = Me.CalculateDistributedDrawing_ProbabilityDensity(p_DomainMin, p_DomainMax, p_DomainLogScale, p_RangeLogScale, axisRangeRequest)
			Case DistributionDisplayFormat.RelativeFrequency : distributionDrawing = Me.CalculateDistributedDrawing_Histogram(p_DomainMin, p_DomainMax, p_RangeLogScale, axisRangeRequest)
			Case Else : Throw New UnsupportedDistributionDisplayFormatException(Me.Graph)
		End Select
		If distributionDrawing IsNot Nothing Then Me.Drawings.Add(distributionDrawing)
		' The secondary cumulative drawing gets Nothing for its ByRef range argument, so its range
		' request is discarded and the returned range comes from the primary drawing only.
		Select Case Me.DistributionGraph.SecondaryAxisDisplay_Resolved
			Case DistributionSecondaryAxisDisplay.CumulativeAscending : distributionDrawing = Me.CalculateDistributedDrawing_CumulativeProbability(False, p_DomainMin, p_DomainMax, p_DomainLogScale, p_RangeLogScale, True, Nothing)
			Case DistributionSecondaryAxisDisplay.CumulativeDescending : distributionDrawing = Me.CalculateDistributedDrawing_CumulativeProbability(True, p_DomainMin, p_DomainMax, p_DomainLogScale, p_RangeLogScale, True, Nothing)
			Case DistributionSecondaryAxisDisplay.None : distributionDrawing = Nothing
		End Select
		If distributionDrawing IsNot Nothing Then
			' Index 2 makes CreateDrawingPen use the thick overlay pen for this drawing.
			distributionDrawing.FormattingIndex = 2
			Me.Drawings.Add(distributionDrawing)
		End If
		Return axisRangeRequest
	End Function
	''' <summary>
	''' Chooses stepped or smooth rendering by CDFHasStaircaseFormat. On a linear range the axis is
	''' fixed at 0 to 1. On a log range a non-positive bottom is replaced: stepped data uses
	''' min(0.01, 1/valid count), e.g. 50 samples give 0.01 and 500 give 0.002; smooth data uses
	''' min(top/100, 0.01).
	''' </summary>
	Private Function CalculateDistributedDrawing_CumulativeProbability(descending As Boolean, domainMin As Double, domainMax As Double, domainLogScale As Boolean, rangeLogScale As Boolean, p_SecondaryDrawing As Boolean, ByRef axisRangeRequest As AxisRequest) As GraphDrawing
		Dim range_Top, range_Bottom As Double
		Dim distributionDrawing As GraphDrawing
		If Me.DistributedDataSource.CDFHasStaircaseFormat Then
			distributionDrawing = Me.CalculateDistributedDrawing_CumulativeProbability_Steps(descending, domainMin, domainMax, domainLogScale, p_SecondaryDrawing)
		Else
			distributionDrawing = Me.CalculateDistributedDrawing_CumulativeProbability_Continuous(descending, domainMin, domainMax, p_SecondaryDrawing)
		End If
		If rangeLogScale Then
			range_Bottom = distributionDrawing.DataBounds.Bottom
			range_Top = distributionDrawing.DataBounds.Top
			If range_Bottom <= 0 Then
				If Me.DistributedDataSource.CDFHasStaircaseFormat Then
					range_Bottom = Math.Min(0.01, 1 / Me.DistributedDataSource.Count(DistributedDataSource.SampleDataQueryType.Valid))
				Else
					range_Bottom = Math.Min((range_Top / 100), 0.01)
				End If
			End If
		Else
			range_Bottom = 0
			range_Top = 1
		End If
		axisRangeRequest = New AxisRequest(range_Bottom, range_Top, False, False)
		Return distributionDrawing
	End Function
	''' <summary>
	''' When the data lies wholly to the right of the visible domain, the curve is flat at 0
	''' (ascending) or 1 (descending); wholly to the left, it is flat at 1 or 0. The flat line runs
	''' one domain width past each edge, e.g. domain 0..10 gives x from -10 to 20.
	''' </summary>
	Private Function CalculateDistributedDrawing_CumulativeProbability_Steps(descending As Boolean, domainMin As Double, domainMax As Double, domainLogScale As Boolean, p_SecondaryDrawing As Boolean) As GraphDrawing
		Dim staircasePoints() As PointD
		If Me.DistributedDataSource.Minimum.Value > domainMax Then
			ReDim staircasePoints(1)
			staircasePoints(0).X = (domainMin - (domainMax - domainMin))
			If descending Then staircasePoints(0).Y = 1 Else staircasePoints(0).Y = 0
			staircasePoints(1).X = domainMax + (domainMax - domainMin)
			If descending Then staircasePoints(1).Y = 1 Else staircasePoints(1).Y = 0
		ElseIf Me.DistributedDataSource.Maximum.Value < domainMin Then
			ReDim staircasePoints(1)
			staircasePoints(0).X = (domainMin - (domainMax - domainMin))
			If descending Then staircasePoints(0).Y = 0 Else staircasePoints(0).Y = 1
			staircasePoints(1).X = domainMax + (domainMax - domainMin)
			If descending Then staircasePoints(1).Y = 0 Else staircasePoints(1).Y = 1
		Else
			' Boundary points are requested so the steps reach past both axis edges; descending
			' curves take their heights from XtoQ, ascending ones from XtoP.
			Dim densityPoints() As Double = Me.GetDiscreteGraphingPoints(domainMin, domainMax, domainLogScale, True)
			Dim rangePoints() As Double
			If descending Then
				rangePoints = Me.DistributedDataSource.XtoQ(densityPoints)
			Else
				rangePoints = Me.DistributedDataSource.XtoP(densityPoints)
			End If
			ReDim staircasePoints(densityPoints.Length - 1)
			Dim defaultOffset As Integer
			For defaultOffset = 0 To densityPoints.Length - 1
				' Any NaN in an x or y value aborts the whole curve with a calculation error
				' instead of drawing a gap.
				If Double.IsNaN(densityPoints(defaultOffset)) Or Double.IsNaN(rangePoints(defaultOffset)) Then Me.ThrowCurveCalculationError()
				staircasePoints(defaultOffset).X = densityPoints(defaultOffset)
				staircasePoints(defaultOffset).Y = rangePoints(defaultOffset)
			Next
		End If
		' A secondary drawing is always a line, whatever the curve's preferred style.
		If p_SecondaryDrawing Then
			Return New StaircaseDrawing(DrawingStyle.Line, staircasePoints, True)
		Else
			Return New StaircaseDrawing(Me.PreferredDrawingStyle, staircasePoints, False)
		End If
	End Function
	''' <summary>
	''' Samples 500 evenly spaced x values including both domain ends; the step is (max - min)/499,
	''' so a domain of 0..499 gives a step of exactly 1. The descending curve is 1 minus the
	''' ascending probability.
	''' </summary>
	Private Function CalculateDistributedDrawing_CumulativeProbability_Continuous(descending As Boolean, domainMin As Double, domainMax As Double, p_SecondaryDrawing As Boolean) As GraphDrawing
		Dim curvePoints(499) As PointD
		Dim domainPoints(499), rangePoints(499) As Double
		Dim defaultOffset As Integer
		Dim domainIncrement As Double
		domainIncrement = (domainMax - domainMin) / 499
		For defaultOffset = 0 To 499
			domainPoints(defaultOffset) = domainMin + defaultOffset * domainIncrement
		Next
		rangePoints = Me.DistributedDataSource.XtoP(domainPoints)
		For defaultOffset = 0 To 499
			If Double.IsNaN(domainPoints(defaultOffset)) Or Double.IsNaN(rangePoints(defaultOffset)) Then
				ThrowCurveCalculationError()
			End If
			If descending Then rangePoints(defaultOffset) = 1 - rangePoints(defaultOffset)
			curvePoints(defaultOffset).X = domainPoints(defaultOffset) : curvePoints(defaultOffset).Y = rangePoints(defaultOffset)
		Next
		Dim distributionDrawing As GraphDrawing
		If p_SecondaryDrawing Then
			distributionDrawing = New XYDrawing(DrawingStyle.Line, curvePoints, True, True)
		Else
			distributionDrawing = New XYDrawing(Me.PreferredDrawingStyle, curvePoints, True, False)
		End If
		Return distributionDrawing
	End Function
	''' <summary>
	''' Bar heights come from XtoYDiscrete at the discrete graphing points, without boundary points.
	''' A log range starts at the smallest positive height; a linear range runs from 0 to the
	''' tallest bar.
	''' </summary>
	Friend Overridable Function CalculateDistributedDrawing_DiscreteProbability(domainMin As Double, domainMax As Double, domainLogScale As Boolean, rangeLogScale As Boolean, ByRef axisRangeRequest As AxisRequest) As GraphDrawing
		Dim distributionDrawing As DiscreteLineDrawing
		Dim defaultOffset As Integer
		Dim discretePoints() As Double = Me.GetDiscreteGraphingPoints(domainMin, domainMax, domainLogScale, False)
		Dim densityPoints() As Double = Me.DistributedDataSource.XtoYDiscrete(discretePoints)
		Dim xyPoints(discretePoints.Length - 1) As PointD
		For defaultOffset = 0 To discretePoints.Length - 1
			If Double.IsNaN(discretePoints(defaultOffset)) Or Double.IsNaN(densityPoints(defaultOffset)) Then Me.ThrowCurveCalculationError()
			xyPoints(defaultOffset).X = discretePoints(defaultOffset)
			xyPoints(defaultOffset).Y = densityPoints(defaultOffset)
		Next
		distributionDrawing = New DiscreteLineDrawing(Me.PreferredDrawingStyle, xyPoints)
		If distributionDrawing IsNot Nothing Then
			If rangeLogScale Then
				axisRangeRequest = New AxisRequest(distributionDrawing.SmallestPositiveYValue, distributionDrawing.DataBounds.Top, False, False)
			Else
				axisRangeRequest = New AxisRequest(0, distributionDrawing.DataBounds.Top, False, True)
			End If
		End If
		Return distributionDrawing
	End Function
	''' <summary>
	''' A single-valued source (minimum equals maximum) is drawn as a delta at the mean and sets no
	''' range request; without a histogram the theoretical density is drawn; otherwise the histogram
	''' is. On a log range a non-positive bottom becomes top/100, e.g. a top of 0.4 gives 0.004.
	''' </summary>
	Friend Overridable Function CalculateDistributedDrawing_ProbabilityDensity(domainMin As Double, domainMax As Double, p_DomainLogScale As Boolean, p_RangeLogScale As Boolean, ByRef axisRangeRequest As AxisRequest) As GraphDrawing
		Dim distributionDrawing As GraphDrawing
		Dim range_Top As Double
		Dim range_Bottom As Double
		If Me.DistributedDataSource.Minimum.Value = Me.DistributedDataSource.Maximum.Value Then
			distributionDrawing = CalculateDistributedDrawing_ProbabilityDensity_DeltaFunction(domainMin, domainMax)
		ElseIf Me.Histogram Is Nothing Then
			distributionDrawing = CalculateDistributedDrawing_ProbabilityDensity_Theoretical(domainMin, domainMax, p_DomainLogScale)
			If distributionDrawing IsNot Nothing Then
				range_Top = distributionDrawing.DataBounds.Top
				If p_RangeLogScale Then
					range_Bottom = distributionDrawing.DataBounds.Bottom
					If range_Bottom <= 0 Then range_Bottom = range_Top / 100
				Else
					range_Bottom = 0
				End If
				axisRangeRequest = New AxisRequest(range_Bottom, range_Top, False, True)
			End If
		Else
			distributionDrawing = CalculateDistributedDrawing_Histogram(domainMin, domainMax, p_RangeLogScale, axisRangeRequest)
		End If
		Return distributionDrawing
	End Function
	''' <summary>
	''' Density curve from 500 regular points plus up to 5 support points (minimum twice, maximum
	''' twice, mode) and 9 decile points, at most 514 values in a 516-slot buffer. The buffer is
	''' trimmed to the real count and sorted. The first copy of the minimum and the last copy of the
	''' maximum get density 0, while their twins keep the computed density, so the curve drops
	''' vertically to the axis at finite support edges.
	''' </summary>
	Private Function CalculateDistributedDrawing_ProbabilityDensity_Theoretical(p_DomainMin As Double, p_DomainMax As Double, p_LogScale As Boolean) As GraphDrawing
		Dim xyPoints() As PointD
		Dim dataSource As DistributedDataSource = Me.DistributedDataSource
		Dim domainPoints(), density() As Double
		Dim dblIncrement, dblLastDomainPoint As Double
		Dim lngIndex, lngLastIndex As Integer
		Dim discreteDrawing As GraphDrawing
		Dim dataSource_Minimum, dataSource_Maximum, dataSource_Mode As Double
		' All of the necessary points must be calculated before they can be sorted:
		ReDim domainPoints(515)
		' On a log domain the points are evenly spaced in log10, e.g. 1..1000 gives exponent steps
		' of 3/499.
		If p_LogScale Then
			' Compute the "normal" points in regular intervals here.
			dblLastDomainPoint = Math.Log(p_DomainMin, 10)
			dblIncrement = (Math.Log(p_DomainMax, 10) - dblLastDomainPoint) / 499
			For lngIndex = 0 To 499
				domainPoints(lngIndex) = 10 ^ (dblLastDomainPoint + lngIndex * dblIncrement)
			Next
		Else
			' Compute the "normal" points in regular intervals here.
			dblIncrement = (p_DomainMax - p_DomainMin) / 499
			For lngIndex = 0 To 499
				domainPoints(lngIndex) = p_DomainMin + lngIndex * dblIncrement
			Next
		End If
		' Slot 500 is the first one after the 500 regular points.
		lngLastIndex = 500
		' Compute the "special" points here.
		dataSource_Minimum = dataSource.Minimum.Value
		dataSource_Maximum = dataSource.Maximum.Value
		dataSource_Mode = dataSource.Mode.Value
		' Only finite bounds are added, so an unbounded side contributes no extra points.
		If DoubleUtil.IsFinite(dataSource_Minimum) Then
			domainPoints(lngLastIndex) = dataSource_Minimum : lngLastIndex += 1
			domainPoints(lngLastIndex) = dataSource_Minimum : lngLastIndex += 1
		End If
		If DoubleUtil.IsFinite(dataSource_Maximum) Then
			domainPoints(lngLastIndex) = dataSource_Maximum : lngLastIndex += 1
			domainPoints(lngLastIndex) = dataSource_Maximum : lngLastIndex += 1
		End If
		If DoubleUtil.IsFinite(dataSource_Mode) Then
			domainPoints(lngLastIndex) = dataSource_Mode : lngLastIndex += 1
		End If
		' Add the ten percent points:
		For lngIndex = 1 To 9
			' Adds the x values at cumulative probabilities 0.1 through 0.9.
			domainPoints(lngLastIndex) = dataSource.PtoX(lngIndex / 10)
			lngLastIndex += 1
		Next
		' Shrinks the array to the filled slots so unused entries do not sort in as zeros.
		ReDim Preserve domainPoints(lngLastIndex - 1)
		' Sort the points so the rendering will produce no gaps.
		System.Array.Sort(domainPoints)
		density = dataSource.XtoYDensity(domainPoints)
		' Scans upward so that only the lowest copy of the minimum is zeroed.
		If DoubleUtil.IsFinite(dataSource_Minimum) Then
			For lngIndex = 0 To lngLastIndex - 1
				If domainPoints(lngIndex) = dataSource_Minimum Then
					density(lngIndex) = 0
					Exit For
				End If
			Next
		End If
		' Scans downward so that only the highest copy of the maximum is zeroed.
		If DoubleUtil.IsFinite(dataSource_Maximum) Then
			For lngIndex = lngLastIndex - 1 To 0 Step -1
				If domainPoints(lngIndex) = dataSource_Maximum Then
					density(lngIndex) = 0
					Exit For
				End If
			Next
		End If
		ReDim xyPoints(lngLastIndex - 1)
		For lngIndex = 0 To lngLastIndex - 1
			If Double.IsNaN(domainPoints(lngIndex)) Or Double.IsNaN(density(lngIndex)) Then Me.ThrowCurveCalculationError()
			xyPoints(lngIndex).X = domainPoints(lngIndex)
			xyPoints(lngIndex).Y = density(lngIndex)
		Next
		discreteDrawing = New XYDrawing(Me.PreferredDrawingStyle, xyPoints, True, False)
		Return discreteDrawing
	End Function
	''' <summary>
	''' The domain arguments are not used; the spike sits at the mean.
	''' </summary>
	Private Function CalculateDistributedDrawing_ProbabilityDensity_DeltaFunction(domainMin As Double, domainMax As Double) As GraphDrawing
		Return New DeltaFunctionDrawing(Me.DistributedDataSource.Mean.Value)
	End Function
	''' <summary>
	''' Clips the domain to the data's range and returns an empty array when they do not overlap.
	''' The clipped range is mapped to cumulative probabilities, clamped to [0, 1], and 2000 evenly
	''' spaced probabilities are mapped back through PtoX. Only values inside the clipped domain
	''' that are strictly larger than the last kept value are retained, so flat stretches of the
	''' inverse collapse to one point per distinct x. The buffer of 2002 holds the 2000 samples plus
	''' two boundary points.
	''' </summary>
	Friend Overridable Function GetDiscreteGraphingPoints(domainMin As Double, domainMax As Double, domainLogScale As Boolean, addBoundaryPoints As Boolean) As Double()
		Dim defaultOffset As Integer
		Dim probabilityMin, probabilityMax As Double
		Dim p_domainMin, p_domainMax As Double
		Dim dataSource As DistributedDataSource
		Dim lngIndex As Integer
		Dim domainPoint As Double
		Dim probPoint As Double
		Dim probIncrement As Double
		Dim density() As Double
		ReDim density(-1)
		dataSource = Me.DistributedDataSource
		p_domainMin = Math.Max(domainMin, dataSource.Minimum.Value)
		p_domainMax = Math.Min(domainMax, dataSource.Maximum.Value)
		If p_domainMin > p_domainMax Then
			Return density
		End If
		probabilityMin = dataSource.XtoP(p_domainMin)
		If probabilityMin < 0 Then probabilityMin = 0
		probabilityMax = dataSource.XtoP(p_domainMax)
		If probabilityMax > 1 Then probabilityMax = 1
		' For probabilities 0.2 to 0.8 the increment is 0.6/1999, about 0.0003.
		probIncrement = (probabilityMax - probabilityMin) / 1999 ' 2000 - 1
		ReDim density(2001)
		defaultOffset = 0
		If addBoundaryPoints Then
			If domainLogScale Then
				' The left boundary point sits below domainMin: a factor of 10 lower on a log
				' axis, 0.5 lower on a linear one.
				density(defaultOffset) = domainMin / 10
			Else
				density(defaultOffset) = domainMin - 0.5
			End If
			defaultOffset += 1
		End If
		For lngIndex = 0 To 1999
			If lngIndex = 1999 Then
				' The last sample uses probabilityMax directly so rounding in the increment cannot
				' leave it short of the top.
				probPoint = probabilityMax
			Else
				probPoint = probabilityMin + (probIncrement * lngIndex)
			End If
			domainPoint = dataSource.PtoX(probPoint)
			If domainPoint >= p_domainMin And domainPoint <= p_domainMax Then
				If defaultOffset = 0 OrElse domainPoint > density(defaultOffset - 1) Then
					density(defaultOffset) = domainPoint
					defaultOffset += 1
				End If
			End If
		Next lngIndex
		If addBoundaryPoints Then
			' The right boundary point is domainMax + 0.5 on both log and linear axes.
			density(defaultOffset) = domainMax + 0.5
			defaultOffset += 1
		End If
		ReDim Preserve density(defaultOffset - 1)
		Return density
	End Function
	''' <summary>
	''' Without a stored histogram, only relative-frequency data with exactly one finite value is
	''' drawn: a single bar of height 1 at that value with a fixed range of 0.01 to 1. Any other
	''' case returns Nothing and sets no range. With a histogram, the bars are drawn for the given
	''' domain and the range follows the same log/linear rule as the discrete bars.
	''' </summary>
	Friend Overridable Function CalculateDistributedDrawing_Histogram(p_DomainMin As Double, p_DomainMax As Double, p_RangeLogScale As Boolean, ByRef p_AxisRangeRequest As AxisRequest) As GraphDrawing
           If Me.m_Histogram Is Nothing Then
               Dim DataHasOnlyOneValue As Integer
               If Me.DistributedDataSource.Minimum.Value = Me.DistributedDataSource.Maximum.Value _
               AndAlso DoubleUtil.IsFinite(Me.DistributedDataSource.Minimum.Value) Then
                   DataHasOnlyOneValue = 1
               Else
                   DataHasOnlyOneValue = 0
               End If

               Dim PreferredRelativeBarDrawing = Me.DistributionGraph.DistributionDisplayFormat_Resolved = DistributionDisplayFormat.RelativeFrequency
               If DataHasOnlyOneValue And PreferredRelativeBarDrawing Then
                   Dim histogramPoints(0) As PointD
                   histogramPoints(0).X = Me.DistributedDataSource.Minimum.Value
                   histogramPoints(0).Y = 1
                   Dim histogramDrawing As New DiscreteLineDrawing(DrawingStyle.Bars, histogramPoints)
                   ' Store the information required to create my axes:
                   p_AxisRangeRequest = New AxisRequest(0.01, 1, False, False)
                   Return histogramDrawing
               Else
                   Return Nothing
               End If
           Else
               Dim histogramDrawing As New HistogramDrawing(Me.PreferredDrawingStyle, Me.Histogram, p_DomainMin, p_DomainMax)
               ' Store the information required to create my axes:
               If p_RangeLogScale Then
                   p_AxisRangeRequest = New AxisRequest(histogramDrawing.SmallestPositiveYValue, histogramDrawing.DataBounds.Top, False, False)
               Else
                   p_AxisRangeRequest = New AxisRequest(0.0, histogramDrawing.DataBounds.Top, False, True)
               End If
               Return histogramDrawing
           End If
	End Function

	''' <summary>
	''' This method throws a Curve Calculation Error
	''' </summary>
	Private Sub ThrowCurveCalculationError()
		' The message text is looked up by key through the graph's GetString.
		Throw New GraphingException(Me.Graph.GetString("ExceptionMessage_UnableToCalculateDistributionCurveValues"))
	End Sub

End Class
''' <summary>
''' A curve that displays the results of a <see cref="DistributionDataSource">distributed</see> calculation.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual) _
> _
<Serializable()> _
Public Class DistributionCurve
	Inherits DistributedCurve

	''' <summary>
	''' Owned by this curve: it is disposed with the curve and replaced by ChangeDataSource.
	''' </summary>
	Private m_DataSource As DistributionDataSource

	''' <summary>
	''' The data source is assigned only after the base constructor returns, so nothing the base
	''' constructor runs can see it.
	''' </summary>
	Friend Sub New(p_CurveCollection As CurveCollection, p_AutomaticFormattingIndex As Byte, p_DataSource As DistributionDataSource, p_Classification As CurveClassification, gr As GraphReader)
		MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, p_Classification, gr)
		Me.m_DataSource = p_DataSource
	End Sub
	''' <summary>
	''' Disposing the curve also disposes its data source, so callers must not keep using that
	''' source afterwards.
	''' </summary>
	Friend Overrides Sub DisposeUnmanagedResources()
		MyBase.DisposeUnmanagedResources()
		If Me.m_DataSource IsNot Nothing Then Me.m_DataSource.Dispose()
	End Sub
	Public Overrides ReadOnly Property CurveType As CurveType
		Get
			Return Graphing.CurveType.DistributionCurve
		End Get
	End Property
	Public Overrides ReadOnly Property DistributedDataSource As DistributedDataSource
		Get
			Return Me.m_DataSource
		End Get
	End Property
       ''' <summary>
       ''' Accepts Nothing or a DistributionDataSource; any other type throws before any state
       ''' changes. If the curve keeps a source or stays without one, only interior data is marked
       ''' dirty; gaining or losing a source counts as a curve-collection change. An empty
       ''' description keeps the current one. Marking calculation dirty makes the next pass
       ''' recompute the drawings.
       ''' </summary>
       Public Overrides Sub ChangeDataSource(p_DataSource As DataSource, Optional p_NewDescription As String = "")
           If p_DataSource IsNot Nothing AndAlso Not TypeOf p_DataSource Is DistributionDataSource Then
               Throw New ArgumentException(Me.Graph.GetString("ExceptionMessage_InvalidDataSource"))
           End If
           Dim p_Panel As InfoPanelDirtyState
           If (p_DataSource Is Nothing) = (Me.m_DataSource Is Nothing) Then
               p_Panel = InfoPanelDirtyState.InteriorDataChange
           Else
               p_Panel = InfoPanelDirtyState.CurveCollectionChange
           End If
           Me.m_DataSource = CType(p_DataSource, DistributionDataSource)
           If p_NewDescription <> "" Then Me.Description = p_NewDescription
           Me.Graph.AddDirt(DirtyState.Calculation, p_Panel)
       End Sub
	Protected Friend Overrides Function SupportsDistributionDisplayFormat(distDisplayFormat As DistributionDisplayFormat) As Boolean
		' Missing or invalid data accepts every format, so Precalculate returns Nothing instead of
		' throwing an unsupported-format exception.
		If Me.m_DataSource Is Nothing OrElse Not Me.m_DataSource.IsValid Then Return True
		Select Case distDisplayFormat
			Case DistributionDisplayFormat.Automatic : Return True
			Case DistributionDisplayFormat.CumulativeAscending : Return True
			Case DistributionDisplayFormat.CumulativeDescending : Return True
			' Discrete probability needs discrete data that is not mixed discrete/continuous;
			' density and relative frequency need CanBeGraphedContinuously.
			Case DistributionDisplayFormat.DiscreteProbability : Return Me.m_DataSource.IsDiscrete And (Not Me.m_DataSource.IsMixedDiscreteContinuous)
			Case DistributionDisplayFormat.ProbabilityDensity : Return Me.m_DataSource.CanBeGraphedContinuously
			Case DistributionDisplayFormat.RelativeFrequency : Return Me.m_DataSource.CanBeGraphedContinuously
			Case Else : Return False
		End Select
	End Function
	Protected Friend Overrides ReadOnly Property DesiredDistributionDisplayFormat As DistributionDisplayFormat
		Get
			' Falls back to probability density when there is no valid data.
			If Me.m_DataSource Is Nothing OrElse Not Me.m_DataSource.IsValid Then Return DistributionDisplayFormat.ProbabilityDensity
			Return Me.m_DataSource.PreferredDistributionFormat
		End Get
	End Property
	''' <summary>
	''' The first curve gets a filled style (Solid for density, Bars for relative frequency) and
	''' later curves get lines; cumulative formats always use lines and discrete probability always
	''' uses bars.
	''' </summary>
	Friend Overrides Sub ResolveAutomaticFormatting_InternalImplementation()
		MyBase.ResolveAutomaticFormatting_InternalImplementation()
		Select Case Me.DistributionDisplayFormat
			Case DistributionDisplayFormat.ProbabilityDensity
				If Me.Index = 0 Then
					Me.PreferredDrawingStyle = DrawingStyle.Solid
				Else
					Me.PreferredDrawingStyle = DrawingStyle.Line
				End If
			Case DistributionDisplayFormat.DiscreteProbability
				Me.PreferredDrawingStyle = DrawingStyle.Bars
			Case DistributionDisplayFormat.CumulativeAscending
				Me.PreferredDrawingStyle = DrawingStyle.Line
			Case DistributionDisplayFormat.CumulativeDescending
				Me.PreferredDrawingStyle = DrawingStyle.Line
			Case DistributionDisplayFormat.RelativeFrequency
				If Me.Index = 0 Then
					Me.PreferredDrawingStyle = DrawingStyle.Bars
				Else
					Me.PreferredDrawingStyle = DrawingStyle.Line
				End If
			Case Else
				' An unresolved format such as Automatic reaching this point is an error.
				Throw New EnumerationException(Me.DistributionDisplayFormat)
		End Select
		' Later curves with filled styles get alpha 195 of 255 (about 76% opaque), so curves drawn
		' beneath them stay partly visible.
		If Me.Index > 0 And (Me.PreferredDrawingStyle = DrawingStyle.Bars Or Me.PreferredDrawingStyle = DrawingStyle.Solid) Then
			Me.Color = Drawing.Color.FromArgb(195, Me.Color)
		End If
	End Sub
	''' <summary>
	''' For integer-spaced domains the points are placed at each integer step directly rather than
	''' sampled through probabilities. The bounds are the floor of the clipped minimum and the
	''' ceiling of the clipped maximum. More than 2000 points, or a domain that is not
	''' integer-spaced, falls back to the base sampling. Example: domain 0..10, data 2..6, shift 0
	''' give 5 points 2, 3, 4, 5, 6.
	''' </summary>
	Friend Overrides Function GetDiscreteGraphingPoints(domainMin As Double, domainMax As Double, domainLogScale As Boolean, addBoundaryPoints As Boolean) As Double()
		Dim defaultOffset As Integer
		Dim densityMin, densityMax, pointInterval As Double
		Dim pointCount, lngIndex As Integer
		Dim valueOffset As Double
		Dim dblIncrement As Double
		Dim dblDensityPoint As Double
		Dim density() As Double
		defaultOffset = 0
		If Not m_DataSource.HasIntegerSpacedDomain Then
			Return MyBase.GetDiscreteGraphingPoints(domainMin, domainMax, domainLogScale, addBoundaryPoints)
		End If
		densityMin = Math.Floor(Math.Max(domainMin, m_DataSource.Minimum.Value))
		densityMax = Math.Ceiling(Math.Min(domainMax, m_DataSource.Maximum.Value))
		' No overlap returns an empty array, with no boundary points either.
		If densityMin > densityMax Then
			Return New Double() {}
		End If
		' Fix truncates toward zero, so the offset keeps the fraction's sign, e.g. 2.3 gives 0.3
		' and -2.3 gives -0.3; every point is moved by it.
		valueOffset = m_DataSource.ShiftFactor - Fix(m_DataSource.ShiftFactor)
		' Counts the integers from densityMin to densityMax inclusive, e.g. 2..6 gives 5.
		pointInterval = Math.Ceiling(densityMax - densityMin + 1)
		If pointInterval > 2000 Then
			Return MyBase.GetDiscreteGraphingPoints(domainMin, domainMax, domainLogScale, addBoundaryPoints)
		End If
		pointCount = CInt(pointInterval)
		If addBoundaryPoints Then
			' Adds two slots for the boundary points on either side.
			ReDim density(pointCount + 1)
		Else
			ReDim density(pointCount - 1)
		End If
		If addBoundaryPoints Then
			If domainLogScale Then
				density(defaultOffset) = domainMin / 10
			Else
				density(defaultOffset) = domainMin - 0.5
			End If
			defaultOffset += 1
		End If
		If pointCount > 1 Then
			' The bounds are whole numbers, so this step is 1; a single point uses a step of 0 to
			' avoid dividing by zero.
			dblIncrement = (densityMax - densityMin) / (pointCount - 1)
		Else
			dblIncrement = 0
		End If
		For lngIndex = 0 To pointCount - 1
			dblDensityPoint = densityMin + (dblIncrement * lngIndex) + valueOffset
			density(defaultOffset) = dblDensityPoint
			defaultOffset += 1
		Next
		If addBoundaryPoints Then
			density(defaultOffset) = domainMax + 0.5
			defaultOffset += 1
		End If
		Return density
	End Function
End Class
