Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DT.Core
Imports Galvator.DT.Native

''' <summary>
''' Wraps a simulation DataSnapshot. Statistics and sample counts are copied once at construction.
''' The valid count is the denominator for every probability computed here.
''' </summary>
Public Class SimResultDataSource

    Inherits DistributedDataSource

    Public Sub New(ByVal p_Snapshot As DataSnapshot)
        MyBase.New()

        If p_Snapshot Is Nothing Then Throw New ArgumentNullException("Snapshot")
        m_Snapshot = p_Snapshot
        Initialize(p_Snapshot)
    End Sub

    Public Sub New(ByVal p_SnapshotHandle As Long)
        ' Just create the snapshot.
        MyBase.New()
        ' A zero handle is rejected; otherwise a new snapshot is built from it.
        If p_SnapshotHandle = 0 Then Throw New ArgumentNullException("SnapshotHandle")
        Initialize(New DataSnapshot(p_SnapshotHandle))
    End Sub

    Private Sub Initialize(ByVal p_Snapshot As DataSnapshot)
        ' Must be set before the median is computed, because PtoX reads m_Snapshot.
        m_Snapshot = p_Snapshot

        ' Retrieve the statistical information available for this ultimate sim result.
        Dim stats As Statistics = m_Snapshot.Statistics
        m_PracticalRange = stats.Maximum - stats.Minimum
        m_NumSamplesTotal = stats.NumTotalValues
        ' Only values used for statistics count as valid; error and filtered values are excluded.
        m_NumSamplesValid = stats.NumValuesUsedForStatistics
        m_NumSamplesError = stats.NumErrorValues
        m_NumSamplesFiltered = stats.NumFilteredValues
        m_Minimum = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Minimum, stats.Minimum, _
                                                     False, m_PracticalRange)
        m_Maximum = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Maximum, stats.Maximum, _
                                                     False, m_PracticalRange)
        m_Mean = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mean, stats.Mean, False, _
                                                  m_PracticalRange)
        m_Mode = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mode, stats.Mode, False, _
                                                  m_PracticalRange)
        ' If the snapshot throws, PtoX returns NaN, so the median can be NaN without construction
        ' failing.
        m_Median = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Median, Me.PtoX(0.5), False, _
                                                    m_PracticalRange)
        m_StdDeviation = New DistributionSummaryStatistic(DistributionSummaryStatisticType.StdDeviation, _
                                                          stats.StandardDeviation, False, m_PracticalRange)
        m_Skewness = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Skewness, stats.Skewness, False, _
                                                      m_PracticalRange)
        m_Kurtosis = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Kurtosis, stats.Kurtosis, False, _
                                                      m_PracticalRange)

        m_DataAppearsDiscrete = m_Snapshot.ValuesAreDiscrete
    End Sub

    ''' <summary>
    ''' Same rule as IsValid and ErrorText: at least one valid sample is required.
    ''' </summary>
    Friend Overrides Sub CheckValidity(ByVal p_Graph As Graph)
        ' Check if this snapshot has any valid data points.  If not, throw an exception
        If m_NumSamplesValid <= 0 Then Throw New GraphingException(p_Graph.GetString("ExceptionMessage_NoDataValuesToGraph"))
    End Sub

    Friend Overrides Function IsValid() As Boolean
        ' Zero valid samples makes this source invalid.
        Return (m_NumSamplesValid > 0)
    End Function

    Friend Overrides Function ErrorText(ByVal p_Graph As Graph) As String
        ' Check if this snapshot has any valid data points.  
        Return If(IsValid(), "", p_Graph.GetString("ExceptionMessage_NoDataValuesToGraph"))
    End Function

    Friend Overrides ReadOnly Property IsSampledData As Boolean
        Get
            Return True
        End Get
    End Property

    Default Friend Overrides ReadOnly Property NumSamples(ByVal p_QueryType As SampleDataQueryType) As Integer
        Get
            Select Case p_QueryType
                Case SampleDataQueryType.Valid
                    Return m_NumSamplesValid
                Case SampleDataQueryType.Errors
                    Return m_NumSamplesError
                Case SampleDataQueryType.Filtered
                    Return m_NumSamplesFiltered
                Case SampleDataQueryType.Total
                    Return m_NumSamplesTotal
                Case Else
                    Throw New ArgumentOutOfRangeException(p_QueryType.ToString)
            End Select
        End Get
    End Property

    Friend Overrides ReadOnly Property CDFHasStaircaseFormat As Boolean
        Get
            ' All DataSnapshots created within @RISK (either @RISK or results imported from 
            ' resultsLib sources) represent the output in CDF form (where the y's are derived 
            ' from the number of points which are less than X's).)
            Return True
        End Get
    End Property

    Friend Overrides ReadOnly Property StandardHistogram As HistogramRequest
        Get
            ' NOTE: If we have imported data (thus making this graph series
            '       represent sample data), the Graph class is responsible for
            '       providing a set of histogram requests that deals with the
            '       set of samples, excluding outliers and dealing with multiple 
            '       graph series with differing extremes.  Therefore,
            '       we can assume that our minimum/maximum represent the true 
            '       min/max to be used in graphing, not the ones that were
            '       sanitized against min/max strategy when imported data
            '       is present.

            ' SPECIAL CASE: If we have no valid values in the sim result, we can't 
            '				make a histogram.
            If m_NumSamplesValid = 0 Then Return Nothing

            ' SPECIAL CASE: If we have only one value in the sim result, we 
            '				can't make a histogram.
            If m_Minimum.Value = m_Maximum.Value Then Return Nothing

            ' Build a histogram based on the number of values in 
            ' the sim result.
            Return New HistogramRequest With {.Minimum = m_Minimum.Value, .Maximum = m_Maximum.Value, _
                                              .NumBins = StandardBinCountForSampleData(m_NumSamplesValid), _
                                              .IsArbitrary = False}
        End Get
    End Property

    Friend Overrides ReadOnly Property AppearsDiscrete As Boolean
        Get
            Return m_DataAppearsDiscrete
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalMaximum As Double
        Get
            Return m_Maximum.Value
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalMinimum As Double
        Get
            Return m_Minimum.Value
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalRange As Double
        Get
            Return m_PracticalRange
        End Get
    End Property

    Friend Overrides ReadOnly Property HasSixSigmaInformation As Boolean
        Get
            ' SimResult-based data series never come with six sigma information.
            Return False
        End Get
    End Property

    Friend Overrides ReadOnly Property BaseValue As Double
        Get
            ' SimResult-based data series don't support a base value.
            Return Double.NaN
        End Get
    End Property

    Friend Overrides Function GetStatistic(ByVal p_StatisticDefinition As Statistic) As Statistic
        ' Note that we can't use the regular statistics merge in DistributedDataSource
        ' to calculate the confidence interval, because it needs access to the number
        ' of data points.
        If TypeOf p_StatisticDefinition Is DistributionMeanConfIntervalStatistic Then
            ' The interval needs the valid sample count, which only this class holds, so it is
            ' computed here instead of in the base merge.
            Return MeanConfInterval(CType(p_StatisticDefinition, DistributionMeanConfIntervalStatistic).ConfidenceLevel)
        Else
            ' Allow the base object to process it.
            Return MyBase.GetStatistic(p_StatisticDefinition)
        End If
    End Function


    Friend Overrides ReadOnly Property Minimum As DistributionSummaryStatistic
        Get
            Return m_Minimum
        End Get
    End Property

    Friend Overrides ReadOnly Property Maximum As DistributionSummaryStatistic
        Get
            Return m_Maximum
        End Get
    End Property

    Friend Overrides ReadOnly Property Mean As DistributionSummaryStatistic
        Get
            Return m_Mean
        End Get
    End Property

    Friend Overrides ReadOnly Property Mode As DistributionSummaryStatistic
        Get
            Return m_Mode
        End Get
    End Property

    Friend Overrides ReadOnly Property Median As DistributionSummaryStatistic
        Get
            Return m_Median
        End Get
    End Property

    Friend Overrides ReadOnly Property StdDeviation As DistributionSummaryStatistic
        Get
            Return m_StdDeviation
        End Get
    End Property

    Friend Overrides ReadOnly Property Skewness As DistributionSummaryStatistic
        Get
            Return m_Skewness
        End Get
    End Property

    Friend Overrides ReadOnly Property Kurtosis As DistributionSummaryStatistic
        Get
            Return m_Kurtosis
        End Get
    End Property

    Friend ReadOnly Property MeanConfInterval(ByVal p_ConfLevel As Double) As DistributionMeanConfIntervalStatistic
        Get
            ' The level must be strictly between 0 and 1. Both 0 and 1 are rejected.
            If p_ConfLevel <= 0 Or p_ConfLevel >= 1 Then Throw New ArgumentOutOfRangeException("ConfLevel")
            Dim numValues As Integer = Me.NumSamples(SampleDataQueryType.Valid)
            ' The Student t parameter is the valid sample count minus one, and at least 1.
            Dim studentT As New Distribution("RiskStudent(" & Math.Max(1, numValues - 1) & ")")
            ' The lower-tail quantile at (1 - level) / 2 is negative, so negating it gives a
            ' positive half-width. For example, level 0.95 uses p = 0.025; with 100 values and a
            ' standard deviation of 10, t is about 1.98, giving a half-width of about 1.98 * 10 /
            ' 10 = 1.98.
            Dim confInterval As Double = (-studentT.PToX((1 - p_ConfLevel) / 2) * StdDeviation.Value) / _
                                         Math.Sqrt(CType(numValues, Double))
            Return New DistributionMeanConfIntervalStatistic(p_ConfLevel, confInterval, Mean.Value)
        End Get
    End Property

    Friend Overrides Function XtoYDensity(ByVal x As Double) As Double
        ' All sim results are represented as sets of samples.
        Return Double.NaN
    End Function

    Friend Overrides Function XtoYDiscrete(ByVal x As Double) As Double
        Try
            ' Probability mass is occurrences divided by valid samples, for example 5 of 1000
            ' gives 0.005. Any exception yields NaN.
            Return CDbl(m_Snapshot.CountOccurrences(x)) / CDbl(m_NumSamplesValid)
        Catch ex As Exception
            Return Double.NaN
        End Try
    End Function

    Friend Overrides Function PtoX(ByVal p As Double) As Double
        Try
            ' Snapshot failures become NaN instead of propagating to the plotting code.
            Return m_Snapshot.PtoX(p)
        Catch ex As Exception
            Return Double.NaN
        End Try
    End Function

    Friend Overrides Function XtoP(ByVal x As Double) As Double
        Try
            ' Snapshot failures become NaN instead of propagating to the plotting code.
            Return m_Snapshot.XtoP(x)
        Catch ex As Exception
            Return Double.NaN
        End Try
    End Function

    ''' ----------------------------------------------------------------------------
    ''' <summary>
	''' Generates the XY graph points required to plot this data set's discrete 
	''' probability distribution.
	''' </summary>
	''' ----------------------------------------------------------------------------
    Friend Function GetDiscreteProbabilityGraphingPoints(ByVal p_MinXValue As Double,
                                                         ByVal p_MaxXValue As Double,
                                                         ByVal p_MaxNumPoints As Integer) As PointD()
        ' Equal bounds are allowed and handled as a single-point case.
        If p_MinXValue > p_MaxXValue Then Throw New ArgumentException("MinXValue/MaxXValue")
        If p_MaxNumPoints < 2 Then Throw New ArgumentOutOfRangeException("MaxNumPoints")

		Dim unsortedList As PointD()

		' A zero-width range yields at most one point, and none if x has zero probability.
		If p_MinXValue = p_MaxXValue Then
			unsortedList = New PointD(0) {}
			unsortedList(0).X = p_MinXValue
			unsortedList(0).Y = XtoYDiscrete(p_MinXValue)
			If unsortedList(0).Y = 0 Then unsortedList = New PointD() {}
			Return unsortedList
		End If

		Dim i As Integer
		Dim numPoints As Integer = 0
		ReDim unsortedList(p_MaxNumPoints - 1)
		Dim currMinX As Double
		Dim currMaxX As Double
		Dim currBaseValue As Double
		' The range is cut into p_MaxNumPoints equal slices. For example, 0 to 10 with 5 points
		' gives slices of width 2.
		Dim deltaX As Double = (p_MaxXValue - p_MinXValue) / CType(p_MaxNumPoints, Double)
		For i = 0 To p_MaxNumPoints - 1
			currMinX = p_MinXValue + i * deltaX
			' The last slice ends exactly at the maximum, so rounding in i * deltaX cannot leave
			' values beyond it uncovered.
			If i = p_MaxNumPoints - 1 Then
                currMaxX = p_MaxXValue
            Else
                currMaxX = p_MinXValue + (i + 1) * deltaX
            End If
            ' Only the first slice passes True with its lower bound, and every slice passes True
            ' with its upper bound, so a value on a shared boundary lands in the lower slice
            ' alone.
            Dim tupleResult As Tuple(Of Double, Integer) = m_Snapshot.HighestOccurrenceInRange(currMinX, i = 0, currMaxX, True)
            currBaseValue = tupleResult.Item1
            Dim currNumValues As Integer = tupleResult.Item2
            ' Empty slices add nothing. Each slice contributes at most one point, its most
            ' frequent value.
            If (currNumValues > 0) Then
				unsortedList(numPoints).X = currBaseValue
				unsortedList(numPoints).Y = (CType(currNumValues, Double) / CType(m_NumSamplesValid, Double))
				numPoints += 1
			End If
		Next i

		' Trims the array to the points found. If no slice had values, numPoints is 0 and the
		' result is an empty array.
		ReDim Preserve unsortedList(numPoints - 1)
		Return unsortedList
	End Function

    Public Sub GetData(ByVal p_StartingIter As Integer, ByVal p_NumValues As Integer, ByRef p_Data() As Double)
        ' p_Data is replaced by the array the snapshot returns; any array passed in is not filled.
        p_Data = m_Snapshot.RawData(p_StartingIter, p_NumValues)
    End Sub

    Dim m_Snapshot As DataSnapshot

    Dim m_NumSamplesValid As Integer
    Dim m_NumSamplesError As Integer
    Dim m_NumSamplesFiltered As Integer
    Dim m_NumSamplesTotal As Integer
    Dim m_DataAppearsDiscrete As Boolean
    Dim m_Minimum As DistributionSummaryStatistic
    Dim m_Maximum As DistributionSummaryStatistic
    Dim m_Mean As DistributionSummaryStatistic
    Dim m_Mode As DistributionSummaryStatistic
    Dim m_Median As DistributionSummaryStatistic
    Dim m_StdDeviation As DistributionSummaryStatistic
    Dim m_Skewness As DistributionSummaryStatistic
    Dim m_Kurtosis As DistributionSummaryStatistic
    Dim m_PracticalRange As Double
End Class
