' Adapts one native simulation-results snapshot, identified by a handle, into the graphing layer's
' distributed data source. Construction reads the summary statistics, the mode and a discreteness
' flag from the native library once and caches them. It also caches the max-minus-min range and
' passes it into every summary statistic. Later queries for probabilities, quantiles, discrete
' frequencies, slice peaks and raw values go back to the native library through the same handle.
' Native failures become NaN or, for raw data, a shortened array. Validity checks, histogram
' requests and the mean confidence interval all key off the cached valid-sample count.
Imports Galvator.DecisionTools.Core

Public Class SimResultDataSource
    Inherits DistributedDataSource

    ''' <summary>
    ''' Set only by the snapshot constructor; the handle-only constructor leaves it Nothing and
    ''' works from the handle alone.
    ''' </summary>
    Private m_Snapshot As DataSnapshot
    Private m_SnapshotHandle As Long

    ''' <summary>
    ''' Counts are copied from the native statistics at construction. The valid count is the
    ''' denominator for every frequency this class returns and decides IsValid.
    ''' </summary>
    Private m_NumSamplesValid As Integer
    Private m_NumSamplesError As Integer
    Private m_NumSamplesFiltered As Integer
    Private m_NumSamplesTotal As Integer

    Private m_DataAppearsDiscrete As Boolean

    Private m_Minimum As DistributionSummaryStatistic
    Private m_Maximum As DistributionSummaryStatistic
    Private m_Mean As DistributionSummaryStatistic
    Private m_Mode As DistributionSummaryStatistic
    Private m_Median As DistributionSummaryStatistic
    Private m_StdDeviation As DistributionSummaryStatistic
    Private m_Skewness As DistributionSummaryStatistic
    Private m_Kurtosis As DistributionSummaryStatistic

    ''' <summary>
    ''' Max minus min of the valid data, so zero when all values are equal.
    ''' </summary>
    Private m_PracticalRange As Double


    Public Sub New(ByVal p_Snapshot As DataSnapshot)
        If p_Snapshot Is Nothing Then
            Throw New ArgumentNullException("Snapshot")
        Else
            m_Snapshot = p_Snapshot
            Initialize(m_Snapshot.Handle)
        End If
    End Sub

    Public Sub New(ByVal p_SnapshotHandle As Long)
        Initialize(p_SnapshotHandle)
    End Sub

    ''' <summary>
    ''' Both constructors end up here. The handle must be stored before the median is built, because
    ''' PtoX reads m_SnapshotHandle; storing it later would pass a zero handle to that native call.
    ''' </summary>
    Private Sub Initialize(ByVal p_SnapshotHandle As Long)
        Dim statsStruct As RSK5_STATS
        Dim sotProb As Double
        Dim isDiscrete As Integer

        ' A zero handle is rejected as if it were null, so a snapshot whose Handle is zero also
        ' fails here.
        If p_SnapshotHandle = 0 Then
            Throw New ArgumentNullException("SnapshotHandle")
        End If

        m_SnapshotHandle = p_SnapshotHandle

        ' Both native calls fill their last argument, and the values are read after the calls; the
        ' mode arrives from a separate call rather than in the statistics structure.
        RskLib.RSK5_SimResultsSnapshotStatisticsNet(m_SnapshotHandle, statsStruct)
        RskLib.RSK5_SimResultsSnapshotModeNet(m_SnapshotHandle, sotProb)

        m_PracticalRange = statsStruct.Max - statsStruct.Min

        m_NumSamplesTotal = statsStruct.NumTotalData
        m_NumSamplesValid = statsStruct.NumUsedData
        m_NumSamplesError = statsStruct.NumErrs
        m_NumSamplesFiltered = statsStruct.NumFiltered

        m_Minimum = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Minimum, statsStruct.Min, False, m_PracticalRange)
        m_Maximum = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Maximum, statsStruct.Max, False, m_PracticalRange)
        m_Mean = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mean, statsStruct.Mean, False, m_PracticalRange)
        m_Mode = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mode, sotProb, False, m_PracticalRange)
        ' The median is the 0.5 quantile from PtoX, so it is NaN if that native call throws.
        m_Median = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Median, PtoX(0.5), False, m_PracticalRange)
        m_StdDeviation = New DistributionSummaryStatistic(DistributionSummaryStatisticType.StdDeviation, statsStruct.Sd, False, m_PracticalRange)
        m_Skewness = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Skewness, statsStruct.Skewness, False, m_PracticalRange)
        m_Kurtosis = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Kurtosis, statsStruct.Kurtosis, False, m_PracticalRange)

        ' Any nonzero flag counts as discrete.
        RskLib.RSK5_SimResultsSnapshotIsDiscreteNet(m_SnapshotHandle, isDiscrete)
        m_DataAppearsDiscrete = (isDiscrete <> 0)
    End Sub


    ''' <summary>
    ''' Uses the same condition as IsValid, but raises a localized GraphingException instead of
    ''' returning a flag.
    ''' </summary>
    Friend Overrides Sub CheckValidity(ByVal p_Graph As Graph)
        If m_NumSamplesValid <= 0 Then
            Throw New GraphingException(p_Graph.GetString("ExceptionMessage_NoDataValuesToGraph"))
        End If
    End Sub
    Friend Overrides Function IsValid() As Boolean
        Return m_NumSamplesValid > 0
    End Function

    ''' <summary>
    ''' Returns an empty string when valid, and otherwise the same localized message that
    ''' CheckValidity throws.
    ''' </summary>
    Friend Overrides Function ErrorText(ByVal p_Graph As Graph) As String
        If IsValid() Then
            Return ""
        End If

        Return p_Graph.GetString("ExceptionMessage_NoDataValuesToGraph")
    End Function

    Friend Overrides ReadOnly Property IsSampledData() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Default indexer that maps each query type to its cached count; an unrecognized enum value
    ''' throws rather than returning zero.
    ''' </summary>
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
                    Throw New EnumerationException(p_QueryType)
            End Select
        End Get
    End Property

    Friend Overrides ReadOnly Property CDFHasStaircaseFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when there are no valid samples. Otherwise the bins span the observed min to
    ''' max. Example: min 0 and max 50 with 1000 valid samples gives bins over 0 to 50, with a count
    ''' chosen by StandardBinCountForSampleData for 1000.
    ''' </summary>
    Friend Overrides ReadOnly Property StandardHistogram() As HistogramRequest
        Get
            If m_NumSamplesValid = 0 Then
                Return Nothing
            End If

            If m_Minimum.Value = m_Maximum.Value Then
                'Data is identical, and cannot be binned
                Return Nothing
            End If

            Dim histSpec As New HistogramRequest
            histSpec.Minimum = m_Minimum.Value
            histSpec.Maximum = m_Maximum.Value
            histSpec.NumBins = StandardBinCountForSampleData(m_NumSamplesValid)
            histSpec.IsArbitrary = False

            Return histSpec
        End Get
    End Property

    Friend Overrides ReadOnly Property AppearsDiscrete() As Boolean
        Get
            Return m_DataAppearsDiscrete
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalMaximum() As Double
        Get
            Return m_Maximum.Value
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalMinimum() As Double
        Get
            Return m_Minimum.Value
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalRange() As Double
        Get
            Return m_PracticalRange
        End Get
    End Property


    Friend Overrides ReadOnly Property HasSixSigmaInformation() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' NaN signals that sampled results have no base value.
    ''' </summary>
    Friend Overrides ReadOnly Property BaseValue() As Double
        Get
            Return Double.NaN
        End Get
    End Property

    ''' <summary>
    ''' Only the mean confidence interval is computed here, at the requested level; every other
    ''' statistic definition goes to the base class.
    ''' </summary>
    Friend Overrides Function GetStatistic(ByVal p_StatisticDefinition As Statistic) As Statistic
        If TypeOf p_StatisticDefinition Is DistributionMeanConfIntervalStatistic Then
            Return MeanConfInterval(DirectCast(p_StatisticDefinition, DistributionMeanConfIntervalStatistic).ConfidenceLevel)
        Else
            Return MyBase.GetStatistic(p_StatisticDefinition)
        End If
    End Function

    Friend Overrides ReadOnly Property Minimum() As DistributionSummaryStatistic
        Get
            Return m_Minimum
        End Get
    End Property

    Friend Overrides ReadOnly Property Maximum() As DistributionSummaryStatistic
        Get
            Return m_Maximum
        End Get
    End Property

    Friend Overrides ReadOnly Property Mean() As DistributionSummaryStatistic
        Get
            Return m_Mean
        End Get
    End Property

    Friend Overrides ReadOnly Property Mode() As DistributionSummaryStatistic
        Get
            Return m_Mode
        End Get
    End Property

    Friend Overrides ReadOnly Property Median() As DistributionSummaryStatistic
        Get
            Return m_Median
        End Get
    End Property

    Friend Overrides ReadOnly Property StdDeviation() As DistributionSummaryStatistic
        Get
            Return m_StdDeviation
        End Get
    End Property

    Friend Overrides ReadOnly Property Skewness() As DistributionSummaryStatistic
        Get
            Return m_Skewness
        End Get
    End Property

    Friend Overrides ReadOnly Property Kurtosis() As DistributionSummaryStatistic
        Get
            Return m_Kurtosis
        End Get
    End Property

    ''' <summary>
    ''' The level must lie strictly between 0 and 1, so 0 and 1 themselves throw. The interval is
    ''' centred on the cached mean and uses the cached standard deviation.
    ''' </summary>
    Friend ReadOnly Property MeanConfInterval(ByVal p_ConfLevel As Double) As DistributionMeanConfIntervalStatistic
        Get
            If p_ConfLevel <= 0.0 Or p_ConfLevel >= 1.0 Then
                Throw New ArgumentOutOfRangeException("ConfLevel")
            End If

            Dim numValid As Integer
            numValid = Me.NumSamples(SampleDataQueryType.Valid)

            ' Degrees of freedom fall back to 1 when one or zero samples are valid. Example: 1
            ' valid sample builds RiskStudent(1), not RiskStudent(0).
            Dim t As New Distribution("RiskStudent(" & Math.Max(1, numValid - 1) & ")")
            Dim intervalHalf As Double
            ' Half-width of the interval from the lower tail of a Student t distribution built
            ' with the valid count minus one (at least 1). The lower-tail quantile is negative, so it is negated to
            ' give a positive half-width. Example: a 0.95 level asks for p = 0.025; with 100
            ' samples and an SD of 4 that is about 1.98 * 4 / 10, roughly 0.79.
            intervalHalf = -t.PToX((1.0 - p_ConfLevel) / 2.0) * m_StdDeviation.Value / Math.Sqrt(numValid)

            Return New DistributionMeanConfIntervalStatistic(p_ConfLevel, intervalHalf, m_Mean.Value)
        End Get
    End Property

    ''' <summary>
    ''' Sampled data has no density curve here, so every x maps to NaN.
    ''' </summary>
    Friend Overrides Function XtoYDensity(ByVal x As Double) As Double
        Return Double.NaN
    End Function

    ''' <summary>
    ''' Gives the frequency of exactly x among the valid samples. Example: 25 occurrences out of 500
    ''' valid samples gives 0.05. Any exception from the native count becomes NaN.
    ''' </summary>
    Friend Overrides Function XtoYDiscrete(ByVal x As Double) As Double
        Dim numOccurrences As Integer
        Dim ret As Double
        Try
            RskLib.RSK5_SimResultsSnapshotCountOccurrencesNet(m_SnapshotHandle, x, numOccurrences)
            ret = numOccurrences / m_NumSamplesValid
        Catch ex As Exception
            ret = Double.NaN
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Quantile lookup: PY mode takes a probability and returns x. XtoP below uses the same native
    ''' call in XY mode with the roles swapped. In both, a native exception maps to NaN.
    ''' </summary>
    Friend Overrides Function PtoX(ByVal p As Double) As Double
        Dim ret As Double
        Dim x As Double
        Try
            RskLib.RSK5_SimResultsSnapshotTargetNet(m_SnapshotHandle, XPType.PY, p, x)
            ret = x
        Catch ex As Exception
            ret = Double.NaN
        End Try
        Return ret
    End Function

    Friend Overrides Function XtoP(ByVal x As Double) As Double
        Dim ret As Double
        Dim p As Double
        Try
            RskLib.RSK5_SimResultsSnapshotTargetNet(m_SnapshotHandle, XPType.XY, x, p)
            ret = p
        Catch ex As Exception
            ret = Double.NaN
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Splits the range into p_MaxNumPoints equal slices and emits at most one point per slice.
    ''' Each point sits at the x the native call reports for that slice, with that slice's share of
    ''' valid samples as Y. Empty slices produce no point, so fewer points can come back.
    ''' </summary>
    Friend Function GetDiscreteProbabilityGraphingPoints(ByVal p_MinXValue As Double, ByVal p_MaxXValue As Double, ByVal p_MaxNumPoints As Integer) As PointD()
        If p_MinXValue > p_MaxXValue Then Throw New ArgumentException("MinXValue/MaxXValue")
        If p_MaxNumPoints < 2 Then Throw New ArgumentOutOfRangeException("MaxNumPoints")

        ' A zero-width range skips slicing and returns a single point, or an empty array when that
        ' x never occurs.
        If p_MinXValue = p_MaxXValue Then
            Dim ret(0) As PointD
            ret(0).X = p_MinXValue
            ret(0).Y = Me.XtoYDiscrete(p_MinXValue)
            If ret(0).Y = 0 Then
                Return (New PointD() {})
            Else
                Return ret
            End If
        End If

        Dim ret2(p_MaxNumPoints - 1) As PointD

        Dim retIndex As Integer
        Dim retCount As Integer

        Dim xwidth As Double
        ' Example: min 0, max 10 and 5 points give a width of 2 and slices 0–2, 2–4, 4–6, 6–8 and
        ' 8–10.
        xwidth = (p_MaxXValue - p_MinXValue) / p_MaxNumPoints

        Dim xmin As Double
        Dim xmax As Double

        Dim x As Double
        For retIndex = 0 To p_MaxNumPoints - 1
            xmin = p_MinXValue + retIndex * xwidth
            ' The last slice's upper edge is set to max directly, so rounding in min plus index
            ' times width cannot leave the top edge short of max.
            If retIndex = p_MaxNumPoints - 1 Then
                xmax = p_MaxXValue
            Else
                xmax = p_MinXValue + (retIndex + 1) * xwidth
            End If

            Dim cnt As Long
            ' The flag argument is True only for the first slice. The call returns a count for the
            ' slice and puts its location in x. Example: cnt 30 with 1000 valid samples gives Y
            ' 0.03.
            cnt = RskLib.RSK5_SimResultsSnapshotHighestOccurrenceInRangeNet(m_SnapshotHandle, xmin, xmax, (retIndex = 0), True, x)
            If cnt > 0 Then
                With ret2(retCount)
                    .X = x
                    .Y = cnt / m_NumSamplesValid
                End With
                retCount = retCount + 1
            End If
        Next

        ' Trims the array to the filled points; if none were filled, the result is an empty array.
        ReDim Preserve ret2(retCount - 1)
        Return ret2
    End Function


    ''' <summary>
    ''' Copies up to p_NumValues raw values, starting at p_StartingIter, into a fresh array that
    ''' replaces whatever array the caller passed in.
    ''' </summary>
    Public Sub GetData(ByVal p_StartingIter As Integer, ByVal p_NumValues As Integer, ByRef p_Data As Double())
        ReDim p_Data(p_NumValues - 1)

        Dim numValuesGotten As Integer
        DebugX.WriteToLog("SimResultsDataSource: p_StartingIter = " & p_StartingIter & "  numValues = " & p_NumValues & " Thread = " & Hex(System.Threading.Thread.CurrentThread.ManagedThreadId))
        ' A native exception is logged and swallowed. numValuesGotten then stays 0, so the array
        ' below shrinks to empty.
        Try
            numValuesGotten = RskLib.RSK5_SimResultsSnapshotRawDataNet(m_SnapshotHandle, p_StartingIter, p_NumValues, p_Data)
        Catch ex As Exception
            DebugX.WriteToLog(ex.Message)
        End Try
        DebugX.WriteToLog("SimResultsDataSource: numValuesGotten = " & numValuesGotten)

        ' Shrinks the array to the count actually returned and keeps its leading values; a full
        ' read keeps the requested size.
        If numValuesGotten < p_NumValues Then
            ReDim Preserve p_Data(numValuesGotten - 1)
        End If
    End Sub

End Class
