#Region " Imports "

Imports Galvator.DecisionTools.Core

#End Region

#Region "FitInputCurve"
''' <summary>
''' This Curve plots the cumulative or density points of the distribution supplied by its FitInputDataSource.
''' </summary>
''' <seealso cref="DistributedDataSource">DistributedDataSource</seealso>
''' <seealso cref="FitInputDataSource">FitInputDataSource</seealso>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class FitInputCurve
	Inherits DistributedCurve

#Region "Declarations"
	''' <summary>
	''' Nothing until a source is attached or after one is detached, so members that read it
	''' check for Nothing first.
	''' </summary>
	Private m_DataSource As FitInputDataSource
#End Region

#Region "New"

	Friend Sub New( _
		ByVal p_CurveCollection As CurveCollection, _
		ByVal p_AutomaticFormattingIndex As Byte, _
		ByVal p_DataSource As FitInputDataSource, _
		ByVal gr As GraphReader)
		' A fit curve is always classified as Input, whatever curve it is built beside.
		MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, CurveClassification.Input, gr)
		m_DataSource = p_DataSource
	End Sub
#End Region

#Region "Curve members"

	''' <summary>
	''' Identifies the type of this Curve.
	''' </summary>
	Public Overrides ReadOnly Property CurveType() As CurveType
		Get
			Return Graphing.CurveType.FitInputCurve
		End Get
	End Property

	''' <summary>
	''' Provides access to the Curve's Data Source object, cast as a DistributedDataSource
	''' </summary>
	Public Overrides ReadOnly Property DistributedDataSource() As DistributedDataSource
		Get
			Return m_DataSource
		End Get
	End Property

	''' <summary>
	''' Changes the DataSource attached to this Curve. 
	''' </summary>
	''' <param name="p_DataSource"></param>
	''' <param name="p_NewDescription"></param>
	''' <remarks>
	''' Used to swap one DataSource object out for another, and optionally provide a new <c>Curve.Description</c>.
	''' The string <c>p_NewDescription</c> is used to set the <c>Curve.Description</c> only if 
	''' <c>p_NewDescription</c> is not blank. The <see cref="DataSource">DataSource Object</see> must be a 
	''' <see cref="FitInputDataSource">FitInputDataSource</see> for a FitInputCurve object.
	''' </remarks>
	''' <exception cref="ArgumentException">Thrown if <paramref name="p_DataSource"></paramref> is not 
	''' Nothing and is not a FitInputDataSource.</exception>
	Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = "")
		' Nothing is accepted and detaches the source; any other type than FitInputDataSource
		' is rejected before any state changes.
		If Not p_DataSource Is Nothing AndAlso Not TypeOf p_DataSource Is FitInputDataSource Then
			Throw New ArgumentException(Me.Graph.GetString("ExceptionMessage_InvalidDataSource"))
		End If

		Dim ipds As InfoPanelDirtyState
		' Gaining or losing a source changes which curves the info panel lists, while swapping
		' one source for another only changes the figures shown inside it.
		If (p_DataSource Is Nothing) <> (m_DataSource Is Nothing) Then
			ipds = InfoPanelDirtyState.CurveCollectionChange
		Else
			ipds = InfoPanelDirtyState.InteriorDataChange
		End If

		' The type check above means this cast cannot fail; a Nothing argument leaves the
		' field Nothing.
		m_DataSource = DirectCast(p_DataSource, FitInputDataSource)
		' An empty description keeps the current one, so a caller cannot clear the description
		' through this method.
		If p_NewDescription <> "" Then _
			Description = p_NewDescription

		' Marks the graph for recalculation; nothing is redrawn until the graph processes the
		' dirt.
		Me.Graph.AddDirt(DirtyState.Calculation, ipds)
	End Sub

#End Region

#Region "DistributedCurve members"

	''' <summary>
	''' Indicates whether this Curve can provide the requested distribution presentation format.
	''' </summary>
	''' <remarks>Returns True for every format while there is no valid data source.</remarks>
	Protected Friend Overrides Function SupportsDistributionDisplayFormat( _
		ByVal distDisplayFormat As DistributionDisplayFormat) As Boolean

		' With no data source, every format is reported as supported, so a chosen format is
		' not rejected before data arrives.
		If m_DataSource Is Nothing Then _
			Return True

		' An invalid source is treated the same as a missing one.
		If Not m_DataSource.IsValid() Then _
			Return True

		Select Case distDisplayFormat
			Case DistributionDisplayFormat.Automatic
				Return True

			Case DistributionDisplayFormat.CumulativeAscending
				Return True

			Case DistributionDisplayFormat.CumulativeDescending
				Return True

			Case DistributionDisplayFormat.DiscreteProbability
				Return m_DataSource.IsDiscrete

			Case DistributionDisplayFormat.ProbabilityDensity
				' Density is offered only for continuous data on a linear x axis; a discrete
				' source offers DiscreteProbability instead.
				Return Not m_DataSource.IsDiscrete And Not Me.Graph.XAxis.LogScale

			Case DistributionDisplayFormat.RelativeFrequency
				' Relative frequency needs raw continuous samples; density or cumulative
				' points have no samples to bin.
				Return (m_DataSource.DataType = FitInputDataSource.InputDataType.Samples) And Not m_DataSource.IsDiscrete

		End Select

		' Any format value not listed above is unsupported.
		Return False
	End Function

	''' <summary>
	''' Returns the format appropriate to the FitInputDataSource
	''' </summary>
	''' <remarks>
	''' This code is tailored for the Fit data source and how the data should be presented in 
	''' each of the "modes". It is not intended to be particularly generic.
	''' </remarks>
	Protected Friend Overrides ReadOnly Property DesiredDistributionDisplayFormat() As DistributionDisplayFormat
		Get
			' Without usable data, density is the default; the automatic formatting below then
			' picks the Solid style.
			If m_DataSource Is Nothing OrElse Not m_DataSource.IsValid Then _
				Return DistributionDisplayFormat.ProbabilityDensity

			Select Case m_DataSource.DataType
				Case FitInputDataSource.InputDataType.Samples
					If m_DataSource.IsDiscrete Then _
						Return DistributionDisplayFormat.DiscreteProbability

					' SupportsDistributionDisplayFormat rejects density on a log x axis, so
					' relative frequency is chosen in its place.
					If Me.Graph.XAxis.LogScale Then _
						Return DistributionDisplayFormat.RelativeFrequency

					Return DistributionDisplayFormat.ProbabilityDensity

				' Density points are never treated as discrete here.
				Case FitInputDataSource.InputDataType.DensityPoints
					If Me.Graph.XAxis.LogScale Then _
						Return DistributionDisplayFormat.CumulativeAscending

					Return DistributionDisplayFormat.ProbabilityDensity

				Case FitInputDataSource.InputDataType.CumulativePoints
					' Cumulative points are shown as an ascending cdf whatever the x-axis
					' scaling.
					Return DistributionDisplayFormat.CumulativeAscending
			End Select

			' Reached only for a DataType value not handled above.
			Throw New EnumerationException(m_DataSource.DataType)
		End Get
	End Property

	''' <summary>
	''' Calculates the resolution of automatic formatting based on the suggestions from 
	''' Desired Distribution Display Format, type of data, and plotting options.
	''' </summary>
	Friend Overrides Sub ResolveAutomaticFormatting_InternalImplementation()
		' Call the base class version the resolve the common property settings - DisplayFormat, etc.
		MyBase.ResolveAutomaticFormatting_InternalImplementation()

		' Relies on the base call above having already turned Automatic into a concrete
		' format; an unresolved Automatic reaches Case Else and throws.
		Select Case Me.DistributionDisplayFormat
			Case Graphing.DistributionDisplayFormat.ProbabilityDensity
				' Density built from sampled data is drawn as histogram bars, and density from
				' an analytic distribution is drawn as a solid area.
				If m_DataSource IsNot Nothing AndAlso m_DataSource.IsValid _
				  AndAlso Me.DistributedDataSource.IsSampledData _
				  Then
					Me.PreferredDrawingStyle = DrawingStyle.Bars
				Else
					Me.PreferredDrawingStyle = DrawingStyle.Solid
				End If

			Case Graphing.DistributionDisplayFormat.DiscreteProbability
				Me.PreferredDrawingStyle = DrawingStyle.Line

			Case Graphing.DistributionDisplayFormat.CumulativeAscending
				Me.PreferredDrawingStyle = DrawingStyle.Line

			Case Graphing.DistributionDisplayFormat.CumulativeDescending
				Me.PreferredDrawingStyle = DrawingStyle.Line

			Case Graphing.DistributionDisplayFormat.RelativeFrequency
				Me.PreferredDrawingStyle = DrawingStyle.Bars

			Case Else
				Throw New EnumerationException(Me.DistributionDisplayFormat)

		End Select
	End Sub

#End Region

End Class
#End Region


#Region "Distributed Data Source class"
''' <summary>
''' This abstract class serves as the template for handling statistical data for the Graphing Module.
''' </summary>
''' <remarks>
''' <para>
''' All data source objects implemented for statistical analysis derive from this class.
''' It derives from <see cref="DataSource">DataSource</see>.
''' </para>
''' </remarks>
''' <seealso cref="DataSource">Graphing DataSource Module</seealso>
Public MustInherit Class DistributedDataSource
	Inherits DataSource

#Region "SampleData support"

	''' <summary>
	''' True when the data are individual samples rather than a computed distribution.
	''' </summary>
	Friend MustOverride ReadOnly Property IsSampledData() As Boolean

	Friend Enum SampleDataQueryType
		Valid
		Errors
		Filtered
		Total
	End Enum

	''' <summary>
	''' Gets the number of samples of the requested kind.
	''' </summary>
	Default Friend MustOverride ReadOnly Property NumSamples(ByVal p_QueryType As SampleDataQueryType) As Integer
#End Region

#Region "Data-Presentation services: XtoY, CDF, Area, etc."

	''' <summary>
	''' Returns the standard number of histogram bins for the given number of data points.
	''' </summary>
	Friend Shared Function StandardBinCountForSampleData(ByVal p_NumDataPoints As Integer) As Int16
		' Bin count grows with the data and joins up at 100 points. For example, 20 points
		' give 5 bins, 60 give 12 and 100 give 20. Above 100, 101 points also give 20, 1000
		' give 30 and 10000 give 40. Zero or negative counts give 5.
		If p_NumDataPoints <= 25 Then
			Return 5

		ElseIf p_NumDataPoints <= 100 Then
			' CShort rounds to the nearest whole number, so 28 points (5.6) give 6 bins.
			Return CShort(p_NumDataPoints / 5) ' 25<x<=100: 5 to 20 bins

		Else
			' Even Integer.MaxValue gives only 93, so the result always fits in an Int16.
			Return CShort(Math.Floor(10 * Math.Log(p_NumDataPoints, 10)))

		End If
	End Function

	''' <summary>
	''' Gets the standard histogram request for this data source.
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	Friend MustOverride ReadOnly Property StandardHistogram() As HistogramRequest

	''' <summary>
	''' Gets True if the cdf is drawn in staircase format.
	''' </summary>
	Friend MustOverride ReadOnly Property CDFHasStaircaseFormat() As Boolean

	''' <summary>
	''' Gets True if six sigma information is available.
	''' </summary>
	''' <remarks><para>Not compatible with a FormulaDataSource</para></remarks>
	Friend MustOverride ReadOnly Property HasSixSigmaInformation() As Boolean

	''' <summary>
	''' Gets the Base value
	''' </summary>
	Friend MustOverride ReadOnly Property BaseValue() As Double

	''' <summary>
	''' Gets the Practical Maximum point value of cdf.
	''' </summary>
	''' <remarks><para>Not compatible with a FormulaDataSource</para></remarks>
	Friend MustOverride ReadOnly Property PracticalMaximum() As Double

	''' <summary>
	''' Gets the Practical Minimum of cdf
	''' </summary>
	''' <remarks><para>Not compatible with a FormulaDataSource</para></remarks>
	Friend MustOverride ReadOnly Property PracticalMinimum() As Double

	''' <summary>
	''' Gets the Practical Range of cdf
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	Friend MustOverride ReadOnly Property PracticalRange() As Double

	''' <summary>
	''' Gets True if the distribution appears discrete
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	Friend MustOverride ReadOnly Property AppearsDiscrete() As Boolean

	''' <summary>
	''' Returns the Density at value x
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	Friend MustOverride Function XtoYDensity(ByVal x As Double) _
		As Double

	''' <summary>
	''' Returns the Density at each of the values x
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	''' <param name="x">The x coordinates</param>
	Friend Overridable Function XtoYDensity(ByVal x() As Double) _
		As Double()

		' An empty input gives an empty result, because the upper bound is -1.
		Dim returnValue(x.Length - 1) As Double

		For i As Integer = 0 To x.Length - 1
			returnValue(i) = XtoYDensity(x(i))
		Next

		Return returnValue
	End Function

	''' <summary>
	''' Returns the discrete probability at value x
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	Friend MustOverride Function XtoYDiscrete(ByVal x As Double) _
		As Double

	''' <summary>
	''' Returns the discrete probability at each of the values x
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	''' <param name="x">The x coordinates</param>
	Friend Overridable Function XtoYDiscrete(ByVal x() As Double) _
		As Double()

		Dim returnValue(x.Length - 1) As Double

		For i As Integer = 0 To x.Length - 1
			returnValue(i) = XtoYDiscrete(x(i))
		Next

		Return returnValue
	End Function

	''' <summary>
	''' Returns the area under the density to the left of a value X.
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	Friend MustOverride Function XtoP(ByVal x As Double) _
		As Double

	''' <summary>
	''' Returns the cumulative probability at each of the values x
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	''' <param name="x">The x coordinates</param>
	Friend Overridable Function XtoP(ByVal x() As Double) _
		As Double()

		Dim returnValue(x.Length - 1) As Double

		For i As Integer = 0 To x.Length - 1
			returnValue(i) = XtoP(x(i))
		Next

		Return returnValue
	End Function

	''' <summary>
	''' Returns the x value at which the cumulative probability equals p.
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	Friend MustOverride Function PtoX(ByVal p As Double) _
		As Double

	''' <summary>
	''' Returns the x value for each of the cumulative probabilities p
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	''' <param name="p">The cumulative probabilities</param>
	Friend Overridable Function PtoX(ByVal p() As Double) _
		As Double()

		Dim returnValue(p.Length - 1) As Double

		For i As Integer = 0 To p.Length - 1
			returnValue(i) = PtoX(p(i))
		Next

		Return returnValue
	End Function

	''' <summary>
	''' Returns the area under the density to the right of a value X.
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	''' <param name="x">The x coordinate</param>
	Friend Overridable Function XtoQ(ByVal x As Double) _
		As Double
		' Right-tail area is the complement of XtoP, so it inherits XtoP's rounding.
		Return 1 - Me.XtoP(x)
	End Function

	''' <summary>
	''' Returns the area under the density to the right of each of the values x
	''' </summary>
	''' <param name="x">The x coordinates</param>
	Friend Overridable Function XtoQ(ByVal x() As Double) As Double()
		Dim returnValue(x.Length - 1) As Double

		For i As Integer = 0 To x.Length - 1
			returnValue(i) = 1 - Me.XtoP(x(i))
		Next

		Return returnValue
	End Function

	''' <summary>
	''' Returns the area between two given values X1 and X2.
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para></remarks>
	''' <param name="xMin">The lower bound of the area</param>
	''' <param name="xMax">The upper bound of the area</param>
	Friend Overridable Function Area( _
		ByVal xMin As Double, _
		ByVal minInclusive As Boolean, _
		ByVal xMax As Double, _
		ByVal maxInclusive As Boolean) As Double

		' Each inclusive bound is moved outward by one representable double, so a probability
		' mass lying exactly on that bound falls inside the XtoP difference.
		If minInclusive Then _
			xMin = DoubleUtil.PreviousDouble(xMin)

		If maxInclusive Then _
			xMax = DoubleUtil.NextDouble(xMax)

		Return Me.XtoP(xMax) - Me.XtoP(xMin)
	End Function

#End Region

#Region "Statistics handling"

	Friend MustOverride ReadOnly Property Minimum() As DistributionSummaryStatistic

	Friend MustOverride ReadOnly Property Maximum() As DistributionSummaryStatistic

	Friend MustOverride ReadOnly Property Mean() As DistributionSummaryStatistic

	Friend MustOverride ReadOnly Property Mode() As DistributionSummaryStatistic

	Friend MustOverride ReadOnly Property Median() As DistributionSummaryStatistic

	Friend MustOverride ReadOnly Property StdDeviation() As DistributionSummaryStatistic

	Friend MustOverride ReadOnly Property Skewness() As DistributionSummaryStatistic

	Friend MustOverride ReadOnly Property Kurtosis() As DistributionSummaryStatistic

	''' <summary>
	''' Gets the x value of specific percentile point on the cdf
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	Friend Overridable ReadOnly Property Percentile(ByVal p_PValue As Double) _
		As DistributionPercentileStatistic
		Get
			' The practical range is carried along so the percentile's x value can be
			' formatted to the distribution's scale.
			Return New DistributionPercentileStatistic( _
				p_PValue, _
				Me.PtoX(p_PValue), _
				Me.PracticalRange)
		End Get
	End Property

	''' <summary>
	''' Gets the x coordinate at specific number of standard deviation away from average
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	Friend Overridable ReadOnly Property MeanOffset(ByVal p_NumStdDeviations As Double) _
		As DistributionMeanOffsetStatistic
		Get
			Dim meanStatistic As Statistic = Me.Mean
			Dim stddev As Statistic = Me.StdDeviation

			' For example, a mean of 10, a standard deviation of 2 and -1.5 deviations give 7.
			Dim value As Double = meanStatistic.Value + stddev.Value * p_NumStdDeviations
			' A zero standard deviation contributes nothing to the value, so its estimated
			' flag is ignored in that case.
			Dim valueEstimated As Boolean = meanStatistic.ValueIsEstimated Or (Not (stddev.Value = 0) And stddev.ValueIsEstimated)

			Return New DistributionMeanOffsetStatistic( _
				p_NumStdDeviations, value, valueEstimated, Me.PracticalRange)
		End Get
	End Property

	''' <summary>
	''' Summary, percentile and mean-offset requests are answered here; any other kind of
	''' statistic goes to the base class.
	''' </summary>
	Friend Overrides Function GetStatistic(p_StatisticDefinition As Statistic) As Statistic
		If TypeOf p_StatisticDefinition Is DistributionSummaryStatistic Then
			Select Case CType(p_StatisticDefinition, DistributionSummaryStatistic).StatisticType
				Case DistributionSummaryStatisticType.Minimum
					Return Me.Minimum

				Case DistributionSummaryStatisticType.Maximum
					Return Me.Maximum

				Case DistributionSummaryStatisticType.Mean
					Return Me.Mean

				Case DistributionSummaryStatisticType.Mode
					Return Me.Mode

				Case DistributionSummaryStatisticType.Median
					Return Me.Median

				Case DistributionSummaryStatisticType.StdDeviation
					Return Me.StdDeviation

				Case DistributionSummaryStatisticType.Skewness
					Return Me.Skewness

				Case DistributionSummaryStatisticType.Kurtosis
					Return Me.Kurtosis

				Case Else
					' An unknown summary type returns Nothing rather than falling through to
					' the base class.
					Return Nothing
			End Select

		ElseIf TypeOf p_StatisticDefinition Is DistributionPercentileStatistic Then
			' Builds a new statistic from the requested PValue instead of returning the
			' request object.
			Return Me.Percentile(DirectCast(p_StatisticDefinition, DistributionPercentileStatistic).PValue)

		ElseIf TypeOf p_StatisticDefinition Is DistributionMeanOffsetStatistic Then
			Return Me.MeanOffset(DirectCast(p_StatisticDefinition, DistributionMeanOffsetStatistic).NumStdDeviations)

		End If

		Return MyBase.GetStatistic(p_StatisticDefinition)
	End Function

	''' <summary>
	''' Gets the distribution's practical x range
	''' </summary>
	Friend Overrides ReadOnly Property RangeScaleX() As Double
		Get
			Return Me.PracticalRange
		End Get
	End Property

	''' <summary>
	''' Gets the string representation of the x coordinate value formatted according to the distribution's x range
	''' </summary>
	''' <remarks>
	''' <para>Not compatible with a FormulaDataSource</para>
	''' </remarks>
	Friend Function FormatXScaledValue( _
		ByVal p_GraphContext As Graph, ByVal p_Value As Double, Optional ByVal p_IsDifference As Boolean = False) As String

		' Differences are never formatted as dates, even on a date-scaled axis.
		If Not p_IsDifference AndAlso p_GraphContext.XAxis.DateScaling Then
			Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue( _
				p_Value, Me.PracticalRange, "")
		Else
			Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue( _
				p_Value, Me.PracticalRange, "")
		End If
	End Function

#End Region


End Class
#End Region
