' Abstract base for data sources described by a distribution over x. Subclasses supply scalar
' density, discrete-probability, cumulative-probability and inverse conversions, along with
' summary statistics and practical limits. On these, this class builds array forms, the complement
' probability, interval area, percentile and mean-offset statistics, dispatch of a statistic
' definition to the matching value, and x-value formatting. The practical range sets the x scale
' and is passed into each statistic and format built here.
Imports Galvator.DT.Core
Public MustInherit Class DistributedDataSource
  Inherits DataSource
  ''' <summary>
  ''' Selects which count the default NumSamples property returns.
  ''' </summary>
  Friend Enum SampleDataQueryType
    Valid
    Errors
    Filtered
    Total
  End Enum
  ''' <summary>
  ''' Worked values: 0 to 25 points give 5 bins; 60 gives 12; 100 gives 20; 101 gives floor(10 ×
  ''' 2.004) = 20; 1000 gives 30. In the middle band, CShort rounds to the nearest even integer, so
  ''' 62/5 = 12.4 gives 12.
  ''' </summary>
  Friend Shared Function StandardBinCountForSampleData(ByVal p_NumDataPoints As Integer) As Int16
    If p_NumDataPoints <= 25 Then 'Complicated formula gets complicated for very small samples.
      Return 5
    ElseIf p_NumDataPoints <= 100 Then 'Linear to 20 bins, maxes at 100 pts.
      Return CShort(p_NumDataPoints / 5)
    Else 'Log10 to 10x, no limit.
      Return CShort(Math.Floor(10 * Math.Log(p_NumDataPoints, 10)))
    End If
  End Function

  ''' <summary>
  ''' Each element goes through the scalar overload, so a subclass that overrides only the scalar
  ''' version still changes this result. An empty array returns an empty array.
  ''' </summary>
  Friend Overridable Function XtoYDensity(ByVal x As Double()) As Double()
    Dim Y(x.Length - 1) As Double
    For i As Integer = 0 To x.Length - 1
      Y(i) = XtoYDensity(x(i))
    Next

    Return Y
  End Function

  Friend Overridable Function XtoYDiscrete(ByVal x As Double()) As Double()
    Dim Y(x.Length - 1) As Double
    For i As Integer = 0 To x.Length - 1
      Y(i) = XtoYDiscrete(x(i))
    Next

    Return Y
  End Function

  Friend Overridable Function XtoP(ByVal x As Double()) As Double()
    Dim Y(x.Length - 1) As Double
    For i As Integer = 0 To x.Length - 1
      Y(i) = XtoP(x(i))
    Next

    Return Y
  End Function

  Friend Overridable Function PtoX(ByVal p As Double()) As Double()
    Dim Y(p.Length - 1) As Double
    For i As Integer = 0 To p.Length - 1
      Y(i) = PtoX(p(i))
    Next

    Return Y
  End Function

  ''' <summary>
  ''' Complement of the cumulative probability; for example, XtoP = 0.3 gives 0.7.
  ''' </summary>
  Friend Overridable Function XtoQ(ByVal x As Double) As Double
    Return 1.0# - XtoP(x)
  End Function


  ''' <summary>
  ''' This calls XtoP directly, so an override of the scalar XtoQ is not reflected in this array
  ''' form.
  ''' </summary>
  Friend Overridable Function XtoQ(ByVal x As Double()) As Double()
    Dim Y(x.Length - 1) As Double
    For i As Integer = 0 To x.Length - 1
      Y(i) = 1.0# - XtoP(x(i))
    Next

    Return Y
  End Function

  ''' <summary>
  ''' Given an x-range, returns the probability (estimates of area).
  ''' </summary>
  Friend Overridable Function Area(ByVal xMin As Double, ByVal minInclusive As Boolean, ByVal xMax As Double, ByVal maxInclusive As Boolean) As Double
    ' The general, continuous approach uses an inclusive min.
    If minInclusive Then
      ' Stepping xMin down one representable double keeps any probability mass at xMin out of the
      ' subtracted term, so that mass counts. For example, a discrete point at 3 with an inclusive
      ' min 3 is included.
      xMin = DoubleUtil.PreviousDouble(xMin)
    End If

    ' The general, continuous approach  uses an inclusive max.
    If Not maxInclusive Then
      ' An exclusive max steps down one double, so mass sitting exactly at xMax drops out of
      ' XtoP(xMax).
      xMax = DoubleUtil.PreviousDouble(xMax)
    End If

    ' Treats XtoP as the cumulative probability up to and including x. For example, 0.9 − 0.4
    ' gives an area of 0.5.
    Return XtoP(xMax) - XtoP(xMin)
  End Function

  Friend Overridable ReadOnly Property Percentile(ByVal p_PValue As Double) As DistributionPercentileStatistic
    Get
      ' The x value comes from the inverse conversion, and the statistic also receives the
      ' practical range.
      Return New DistributionPercentileStatistic(p_PValue, PtoX(p_PValue), PracticalRange)
    End Get
  End Property

  Friend Overridable ReadOnly Property MeanOffset(ByVal p_NumStdDeviations As Double) As DistributionMeanOffsetStatistic
    Get
      Dim theMean As DistributionSummaryStatistic = Mean
      Dim theStdDev As Statistic = StdDeviation
      ' For example, mean 10, std dev 2 and −1.5 deviations give 10 + 2 × −1.5 = 7.
      Dim theOffset As Double = theMean.Value + theStdDev.Value * p_NumStdDeviations
      ' Marked estimated when the mean is estimated, or when an estimated std dev is nonzero; a
      ' zero std dev cannot move the offset. The non-short-circuit Or and And evaluate both sides.
      Dim isCalculated As Boolean = theMean.ValueIsEstimated Or ((theStdDev.Value <> 0) And theStdDev.ValueIsEstimated)
      Return New DistributionMeanOffsetStatistic(p_NumStdDeviations, theOffset, isCalculated, PracticalRange)
    End Get
  End Property

  Friend Overrides Function GetStatistic(ByVal p_StatisticDefinition As Statistic) As Statistic
    ' resolves the summary statistic based on the object passed in
    If TypeOf (p_StatisticDefinition) Is DistributionSummaryStatistic Then
      ' Summary types not listed below fall to Case Else and yield Nothing rather than an error.
      Select Case CType(p_StatisticDefinition, DistributionSummaryStatistic).StatisticType
        Case DistributionSummaryStatisticType.Minimum
          Return Minimum
        Case DistributionSummaryStatisticType.Maximum
          Return Maximum
        Case DistributionSummaryStatisticType.Mean
          Return Mean
        Case DistributionSummaryStatisticType.Mode
          Return Mode
        Case DistributionSummaryStatisticType.Median
          Return Median
        Case DistributionSummaryStatisticType.StdDeviation
          Return StdDeviation
        Case DistributionSummaryStatisticType.Skewness
          Return Skewness
        Case DistributionSummaryStatisticType.Kurtosis
          Return Kurtosis
        Case Else
          Return Nothing
      End Select
    ElseIf TypeOf (p_StatisticDefinition) Is DistributionPercentileStatistic Then
      ' Builds a fresh percentile from the definition's p-value instead of returning the
      ' definition object itself.
      Return Percentile(CType(p_StatisticDefinition, DistributionPercentileStatistic).PValue)

    ElseIf TypeOf (p_StatisticDefinition) Is DistributionMeanOffsetStatistic Then
      Return MeanOffset(CType(p_StatisticDefinition, DistributionMeanOffsetStatistic).NumStdDeviations)

    Else
      ' Any other kind of definition is resolved by DataSource.
      Return MyBase.GetStatistic(p_StatisticDefinition)

    End If
  End Function


  Friend Overrides ReadOnly Property RangeScaleX() As Double
    Get
      ' The x scale follows the practical plotting range, not the full theoretical range.
      Return PracticalRange
    End Get
  End Property

  Friend Function FormatXScaledValue(ByVal p_GraphContext As Graph, ByVal p_Value As Double, Optional ByVal p_IsDifference As Boolean = False) As String
    ' Differences are spans rather than points in time, so they use the dimensioned format even on
    ' a date-scaled axis.
    If Not p_IsDifference AndAlso p_GraphContext.XAxis.DateScaling Then
      Return (p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(p_Value, PracticalRange, ""))
    Else
      Return (p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(p_Value, PracticalRange, ""))
    End If
  End Function

  ' ********** Methods representing information unique to specific subclasses  **********


  Friend MustOverride ReadOnly Property IsSampledData() As Boolean
  ''' <summary>
  ''' Default property, so an instance can be indexed directly by query type.
  ''' </summary>
  Default Friend MustOverride ReadOnly Property NumSamples(ByVal p_QueryType As SampleDataQueryType) As Integer

  Friend MustOverride ReadOnly Property StandardHistogram() As HistogramRequest


  Friend MustOverride ReadOnly Property CDFHasStaircaseFormat() As Boolean

  Friend MustOverride ReadOnly Property HasSixSigmaInformation() As Boolean
  Friend MustOverride ReadOnly Property BaseValue() As Double


  ' ********** Methods (no default) enabling unified methods for all subclasses *********************************

  Friend MustOverride ReadOnly Property PracticalMaximum() As Double
  Friend MustOverride ReadOnly Property PracticalMinimum() As Double
  Friend MustOverride ReadOnly Property PracticalRange() As Double
  Friend MustOverride ReadOnly Property AppearsDiscrete() As Boolean

  Friend MustOverride Function XtoYDensity(ByVal x As Double) As Double
  Friend MustOverride Function XtoYDiscrete(ByVal x As Double) As Double
  Friend MustOverride Function XtoP(ByVal x As Double) As Double
  Friend MustOverride Function PtoX(ByVal p As Double) As Double


  ' ********** Statistics  **********
  Friend MustOverride ReadOnly Property Minimum() As DistributionSummaryStatistic
  Friend MustOverride ReadOnly Property Maximum() As DistributionSummaryStatistic
  Friend MustOverride ReadOnly Property Mean() As DistributionSummaryStatistic
  Friend MustOverride ReadOnly Property Mode() As DistributionSummaryStatistic
  Friend MustOverride ReadOnly Property Median() As DistributionSummaryStatistic
  Friend MustOverride ReadOnly Property StdDeviation() As DistributionSummaryStatistic
  Friend MustOverride ReadOnly Property Skewness() As DistributionSummaryStatistic
  Friend MustOverride ReadOnly Property Kurtosis() As DistributionSummaryStatistic
End Class
