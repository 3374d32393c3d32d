#Region " Imports "

Imports Galvator.DecisionTools.Core

#End Region

#Region "SimResultCurve"
''' <summary>
''' Given a SimResultDataSource object, SimResultCurve Class makes subsequent details and 
''' calculations available.
''' </summary>
''' <seealso cref="DistributedDataSource">DistributedDataSource Class</seealso>
''' <seealso cref="SimResultDataSource">SimResultDataSource</seealso>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Partial Public Class SimResultCurve
	Inherits DistributedCurve

#Region "Declarations"

	Private m_HistogramInterpolation As HistogramInterpolationMethod
	''' <summary>
	''' May be Nothing; DesiredDistributionDisplayFormat checks for that before using it.
	''' </summary>
	Private m_DataSource As SimResultDataSource

#End Region

#Region "New, Serialization"

	Friend Sub New( _
		ByVal p_CurveCollection As CurveCollection, _
		ByVal p_AutomaticFormattingIndex As Byte, _
		ByVal p_DataSource As SimResultDataSource, _
		ByVal p_Classification As CurveClassification, _
		ByVal gr As GraphReader)

		' The base constructor reads its part of the stream first; the derived block below
		' must follow in the same order that Serialize writes them.
		MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, p_Classification, gr)
		m_DataSource = p_DataSource

		' When Reading in from an existing file make sure values are kept
		InitializeStandardProperties_DerivedClass(gr)
	End Sub

	''' <summary>
	''' Write order must mirror the read order in New: base data first, then this class's block.
	''' </summary>
	Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
		MyBase.Serialize(gw)
		SerializeStandardProperties(gw)
	End Sub

	Friend Overrides Sub RestoreDefaults()
		MyBase.RestoreDefaults()
		' Passing Nothing resets the interpolation to None without reading anything.
		InitializeStandardProperties_DerivedClass(Nothing)
	End Sub

#End Region

#Region "Curve members"

	''' <summary>
	''' Identifies the type of this Curve.
	''' </summary>
	Public Overrides ReadOnly Property CurveType() As CurveType
		Get
			Return Graphing.CurveType.SimResultCurve
		End Get
	End Property

	''' <summary>
	''' Provides access to Curve's Data Source object, cast as a DistributedDataSource
	''' </summary>
	Public Overrides ReadOnly Property DistributedDataSource() As DistributedDataSource
		Get
			Return m_DataSource
		End Get
	End Property

	''' <summary>
	''' Replaces DataSource object with a new object as defined in <paramref name="p_DataSource">p_DataSource</paramref>
	''' </summary>
	''' <param name="p_DataSource">Used to change Curve's Data Source as new SimResultDataSource</param>
	Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = "")
		If Not p_DataSource Is Nothing AndAlso Not TypeOf p_DataSource Is SimResultDataSource Then
			Throw New ArgumentException(Me.Graph.GetString("ExceptionMessage_InvalidDataSource"))
		End If

		Dim ipds As InfoPanelDirtyState
		If (p_DataSource Is Nothing) <> (m_DataSource Is Nothing) Then
			ipds = InfoPanelDirtyState.CurveCollectionChange
		Else
			ipds = InfoPanelDirtyState.InteriorDataChange
		End If

		m_DataSource = DirectCast(p_DataSource, SimResultDataSource)
		If p_NewDescription <> "" Then _
			Description = p_NewDescription

		Me.Graph.AddDirt(DirtyState.Calculation, ipds)
	End Sub

#End Region

#Region "Custom property: HistogramInterpolationMethod"
	''' <summary>
	''' Initializes the properties unique to this class, reading them from gr when one is given
	''' </summary>
	Private Sub InitializeStandardProperties_DerivedClass(ByVal gr As GraphReader)
		m_HistogramInterpolation = HistogramInterpolationMethod.None

		' No reader means a new curve, so the default set above stands.
		If gr Is Nothing Then Exit Sub

		' The block offset lets AdvanceToBlockEnd leave the reader at the next block even if
		' this block holds more than is read here.
		Dim blockEnd As Integer = gr.ReadBlockOffset(False)
		' The byte exists only when formatting was not automatic; this condition must match
		' the one in SerializeStandardProperties, and FormattingIsAutomatic must already be
		' restored by the base constructor.
		If Not FormattingIsAutomatic Then
			m_HistogramInterpolation = CType(gr.ReadByte(), HistogramInterpolationMethod)
		End If
		gr.AdvanceToBlockEnd(blockEnd)
	End Sub

	''' <summary>
	''' Serialize the properties unique to this class
	''' </summary>
	Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
		' The marker is reserved before writing and filled in afterwards, so the block length
		' is known to the reader.
		Dim blockMarkerPosition As Integer = gw.ReserveBlockMarker(False)
		If Not FormattingIsAutomatic Then
			DirectCast(gw, System.IO.BinaryWriter).Write(CByte(m_HistogramInterpolation))
		End If
		gw.SetBlockMarker(blockMarkerPosition, False)
	End Sub

	''' <summary>
	''' Gets or sets the style used to interpolate points when plotting a continuous histogram curve
	''' </summary>
	''' <remarks><para>Set-on change causes dirty state</para></remarks>
	Public Property HistogramInterpolation() _
		As HistogramInterpolationMethod
		Get
			Return m_HistogramInterpolation
		End Get
		Set(ByVal value As HistogramInterpolationMethod)
			' Only a real change dirties the graph; the info panel is unaffected by
			' interpolation.
			If value <> m_HistogramInterpolation Then
				m_HistogramInterpolation = value

				Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

#End Region

#Region "DistributedCurve members"

	''' <summary>
	''' Returns a discrete line drawing for this Curve as specified by its data-source.
	''' The new Line has the DrawingStyle of this Curve and is suitable for drawing a discrete
	''' distribution curve.
	''' </summary>
	''' <param name="domainMin">The minimum value, below which all values are ignored.</param>
	''' <param name="domainMax">The maximum value, above which all values are ignored.</param>
	''' <param name="domainLogScale">Boolean value indicating whether the domain should be logarithmically 
	''' scaled.</param>
	''' <param name="rangeLogScale">Boolean value indicating whether the range should be logarithmically 
	''' scaled.</param>
	''' <param name="axisRangeRequest">Receives the axis range requested for the drawing.</param>
	Friend Overrides Function CalculateDistributedDrawing_DiscreteProbability( _
		ByVal domainMin As Double, ByVal domainMax As Double, ByVal domainLogScale As Boolean, _
		ByVal rangeLogScale As Boolean, ByRef axisRangeRequest As AxisRequest) As GraphDrawing

		' Create and return the drawing

		Dim actualMin As Double
		Dim actualMax As Double

		Dim points() As PointD = New PointD() {}

		' Clips the requested domain to the data's own minimum and maximum; if they do not
		' overlap, no drawing is made.
		actualMin = System.Math.Max(domainMin, m_DataSource.Minimum.Value)
		actualMax = System.Math.Min(domainMax, m_DataSource.Maximum.Value)

		If actualMin > actualMax Then Return Nothing

		points = m_DataSource.GetDiscreteProbabilityGraphingPoints(actualMin, actualMax, 1000)

		Dim drawing As New Galvator.DecisionTools.Graphing.DiscreteLineDrawing( _
		   Me.PreferredDrawingStyle, points)

		If Not drawing Is Nothing Then
			' A log-scaled y axis cannot start at zero, so the request starts at the smallest
			' positive y value.
			If rangeLogScale Then
				axisRangeRequest = New Galvator.DecisionTools.Graphing.AxisRequest( _
				   drawing.SmallestPositiveYValue, drawing.DataBounds.Top, False, False)
			Else
				axisRangeRequest = New Galvator.DecisionTools.Graphing.AxisRequest( _
				  0.0, drawing.DataBounds.Top, False, True)
			End If
		End If

		Return drawing
	End Function

	''' <summary>
	''' Returns a histogram drawing for this Curve exactly as specified by its data-source and histogram 
	''' interpolation property. The new drawing has the DrawingStyle of this Curve.
	''' </summary>
	''' <param name="p_DomainMin">The minimum value, below which all values are ignored.</param>
	''' <param name="p_DomainMax">The maximum value, above which all values are ignored.</param>
	''' <param name="p_RangeLogScale">Boolean value indicating whether or not to log scale the range.</param>
	''' <param name="p_AxisRangeRequest">The minimum and maximum allowed value of the range</param>
	Friend Overrides Function CalculateDistributedDrawing_Histogram( _
		ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, _
		ByVal p_RangeLogScale As Boolean, ByRef p_AxisRangeRequest As AxisRequest) As GraphDrawing

		' Without a histogram, the base class drawing is used.
		If Me.Histogram Is Nothing Then
			Return MyBase.CalculateDistributedDrawing_Histogram(p_DomainMin, p_DomainMax, _
			   p_RangeLogScale, p_AxisRangeRequest)
		End If

		' Create the requested drawing

		Dim interpMethod As HistogramInterpolationMethod

		' Interpolation applies only to Solid and Line styles; every other style draws the raw
		' bins.
		Select Case Me.PreferredDrawingStyle
			Case DrawingStyle.Solid, DrawingStyle.Line
				interpMethod = Me.m_HistogramInterpolation

			Case Else
				interpMethod = HistogramInterpolationMethod.None

		End Select

		Dim returnValue As GraphDrawing

		Select Case interpMethod
			Case HistogramInterpolationMethod.None
				returnValue = Me.CalculateDistributedDrawing_Histogram_NoInterpolation(p_DomainMin, p_DomainMax, p_RangeLogScale)

			Case HistogramInterpolationMethod.LinkedMidpoints
				returnValue = Me.CalculateDistributedDrawing_Histogram_LinkedMidpoints(p_DomainMin, p_DomainMax)

			Case HistogramInterpolationMethod.SplineFit
				returnValue = Me.CalculateDistributedDrawing_Histogram_SplineFit(p_DomainMin, p_DomainMax)

			Case Else
				Throw New EnumerationException(interpMethod)
		End Select

		' Only the uninterpolated drawing is a HistogramDrawing, so the cast is valid only on
		' this branch; interpolated drawings use a zero-based request even on a log-scaled y
		' axis.
		If p_RangeLogScale And (interpMethod = HistogramInterpolationMethod.None) Then
			p_AxisRangeRequest = _
			   New AxisRequest(DirectCast(returnValue, HistogramDrawing).SmallestPositiveYValue, returnValue.DataBounds.Top, False, False)

		Else
			p_AxisRangeRequest = New AxisRequest(0.0, returnValue.DataBounds.Top, False, True)
		End If

		Return returnValue
	End Function

	Private Function CalculateDistributedDrawing_Histogram_NoInterpolation( _
		ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_RangeLogScale As Boolean) As GraphDrawing

		Return New HistogramDrawing(Me.PreferredDrawingStyle, Me.Histogram, p_DomainMin, p_DomainMax)
	End Function

	''' <summary>
	''' Indicates whether this Curve can provide the requested distribution presentation format.
	''' </summary>
	Protected Friend Overrides Function SupportsDistributionDisplayFormat( _
		ByVal distDisplayFormat As DistributionDisplayFormat) As Boolean

		Select Case distDisplayFormat
			Case DistributionDisplayFormat.Automatic
				Return True

			Case DistributionDisplayFormat.CumulativeAscending
				Return True

			Case DistributionDisplayFormat.CumulativeDescending
				Return True

			Case DistributionDisplayFormat.DiscreteProbability
				Return True

			Case DistributionDisplayFormat.ProbabilityDensity
				' Density is not offered on a log-scaled x axis; every other format is always
				' available.
				Return Not Me.Graph.XAxis.LogScale

			Case DistributionDisplayFormat.RelativeFrequency
				Return True
		End Select

		Return False
	End Function

	''' <summary>
	''' Returns the format appropriate to the SimResultDataSource
	''' </summary>
	Protected Friend Overrides ReadOnly Property DesiredDistributionDisplayFormat() As DistributionDisplayFormat
		Get
			' Without usable data, the same log-scale rule as for continuous data applies.
			If m_DataSource Is Nothing OrElse Not m_DataSource.IsValid Then
				If Me.Graph.XAxis.LogScale Then
					Return DistributionDisplayFormat.RelativeFrequency
				Else
					Return DistributionDisplayFormat.ProbabilityDensity
				End If
			End If

			If m_DataSource.AppearsDiscrete Then
				Return DistributionDisplayFormat.DiscreteProbability
			Else
				If Me.Graph.XAxis.LogScale Then
					Return DistributionDisplayFormat.RelativeFrequency
				End If

				Return DistributionDisplayFormat.ProbabilityDensity
			End If
		End Get
	End Property

	''' <summary>
	''' Calculates the resolution of automatic formatting based on the suggestions from 
	''' Desired Distribution Display Format, type of data, and plotting options.
	''' </summary>
	Friend Overrides Sub ResolveAutomaticFormatting_InternalImplementation()

		' Call the base class version the resolve the common property settings - DisplayFormat, etc.
		MyBase.ResolveAutomaticFormatting_InternalImplementation()

		' Now set the property settings unique to this class

		m_HistogramInterpolation = HistogramInterpolationMethod.None

		Select Case Me.DistributionDisplayFormat
			Case Galvator.DecisionTools.Graphing.DistributionDisplayFormat.ProbabilityDensity, _
			  Galvator.DecisionTools.Graphing.DistributionDisplayFormat.RelativeFrequency

				' Only the first three curves get bars by default; later curves get lines.
				If Me.Index < 3 Then
					Me.PreferredDrawingStyle = DrawingStyle.Bars
				Else
					Me.PreferredDrawingStyle = DrawingStyle.Line
				End If

			Case Galvator.DecisionTools.Graphing.DistributionDisplayFormat.DiscreteProbability
				Me.PreferredDrawingStyle = DrawingStyle.Line

			Case Galvator.DecisionTools.Graphing.DistributionDisplayFormat.CumulativeAscending
				Me.PreferredDrawingStyle = DrawingStyle.Line

			Case Galvator.DecisionTools.Graphing.DistributionDisplayFormat.CumulativeDescending
				Me.PreferredDrawingStyle = DrawingStyle.Line

			Case Else
				Throw New EnumerationException(Me.DistributionDisplayFormat)
		End Select

		' Every filled curve after the first has its alpha set to 195 of 255, keeping the RGB
		' values; setting rather than scaling the alpha means repeated resolution gives the
		' same color.
		If Me.Index > 0 And (PreferredDrawingStyle() = DrawingStyle.Bars Or PreferredDrawingStyle() = DrawingStyle.Solid) Then
			Me.Color = System.Drawing.Color.FromArgb(195, Me.Color)
		End If
	End Sub

#End Region

End Class
#End Region
