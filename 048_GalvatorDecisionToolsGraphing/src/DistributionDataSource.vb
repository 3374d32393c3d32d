' Wraps a native FitLib distribution handle as a graph data source: statistics and a finite
' plotting window are computed once at construction, and density, probability and quantile queries
' are forwarded to the library afterward. All three constructors end in InitializeFromExistingPtr.
' It records whether the handle is owned, reads the discrete and mixed flags and the statistics,
' derives the practical limits, and sets m_IsValid only when every library check returns zero. An
' early exit leaves later fields as Nothing and m_IsValid False, so callers consult IsValid or
' CheckValidity before reading statistics. Doubles crossing the library boundary pass through the
' TranslateTo/TranslateFromFitLibDouble pair, and disposal frees the handle only when this object
' allocated it.
Imports System.Runtime.InteropServices
Imports Galvator.DecisionTools.Core

Public Class DistributionDataSource
    Inherits DistributedDataSource

    ''' <summary>
    ''' Holds the Distribution whose Handle is borrowed, so it stays referenced by this source; that
    ''' handle is never freed here.
    ''' </summary>
    Private m_Distribution As Distribution
    Private m_DistPtr As IntPtr
    ''' <summary>
    ''' True only on the string-constructor path, where this object allocated the handle with
    ''' DistNew.
    ''' </summary>
    Private m_FreePtrOnDispose As Boolean
    ''' <summary>
    ''' Stays False unless InitializeFromExistingPtr runs to its final line.
    ''' </summary>
    Private m_IsValid As Boolean
    Private m_IsDiscrete As Boolean = False
    Private m_IsMixedDiscreteContinous As Boolean = False

    Private m_Minimum As DistributionSummaryStatistic
    Private m_Maximum As DistributionSummaryStatistic
    Private m_Mean As DistributionSummaryStatistic
    Private m_Mode As DistributionSummaryStatistic
    Private m_Median As DistributionSummaryStatistic
    Private m_StdDeviation As DistributionSummaryStatistic
    Private m_Skewness As DistributionSummaryStatistic
    Private m_Kurtosis As DistributionSummaryStatistic
    ''' <summary>
    ''' The practical limits form a finite plotting window that replaces infinite bounds with
    ''' quantiles; the range is also passed into every summary statistic.
    ''' </summary>
    Private m_PracticalMaximum As Double
    Private m_PracticalMinimum As Double
    Private m_PracticalRange As Double
    Private m_SplicePoint As Double        ' in External user-defined coordinate system

    '*******************************************
    ' Constructors
    '*******************************************
    Public Sub New(distDefinition As String)
        Dim distributionPtr As IntPtr
        ' A nonzero status from FitLib means failure, here and in every later FitLib status check.
        If FitLib.DistNew(distributionPtr) <> 0 Then Throw New GraphingException("Unable to create new distribution object.")

        Dim distSetRiskFunctionStatus As Integer = FitLib.DistSetRiskFunction(distributionPtr, distDefinition)
        ' On failure the handle is freed and initialization is skipped: m_DistPtr stays
        ' IntPtr.Zero and m_IsValid False, so the object is still created but reports itself
        ' invalid instead of throwing.
        If distSetRiskFunctionStatus <> 0 Then
            ' Ignore this error. Returned in cases where the distDefinition is unknown or a bad definition.
            FitLib.DistFree(distributionPtr)
        Else
            InitializeFromExistingPtr(distributionPtr, True)
        End If
    End Sub

    ''' <summary>
    ''' The handle is borrowed: the caller keeps ownership and must keep it alive for as long as
    ''' this source is used.
    ''' </summary>
    Public Sub New(distPtr As IntPtr)
        InitializeFromExistingPtr(distPtr, False)
    End Sub

    Public Sub New(p_Distribution As Distribution)
        m_Distribution = p_Distribution
        InitializeFromExistingPtr(m_Distribution.Handle, False)
    End Sub

    Private Sub InitializeFromExistingPtr(distPtr As IntPtr, freeOnDisposal As Boolean)
        m_DistPtr = distPtr
        m_FreePtrOnDispose = freeOnDisposal

        ' Returning here skips the flags and statistics, leaving them False and Nothing.
        Dim status As Short = FitLib.DistCheckArgsDirect(m_DistPtr)
        If status <> 0 Then Exit Sub

        m_IsDiscrete = (FitLib.DistIsDiscrete(m_DistPtr) <> 0)
        m_IsMixedDiscreteContinous = (FitLib.DistIsMixedDiscreteContinuous(m_DistPtr) <> 0)

        ' 
        ' derived stats
        '
        Dim FitLibMean As FitLibStatistic, FitLibMinimum As FitLibStatistic, FitLibMaximum As FitLibStatistic,
            FitLibMode As FitLibStatistic, FitLibVariance As FitLibStatistic, FitLibSkewness As FitLibStatistic,
            FitLibKurtosis As FitLibStatistic
        ' The library fills all seven statistics by reference; a nonzero status again leaves every
        ' summary statistic Nothing.
        status = FitLib.DistGetSummaryStatsEx(m_DistPtr, FitLibMean, FitLibVariance, FitLibSkewness, FitLibKurtosis,
                                              FitLibMode, FitLibMinimum, FitLibMaximum)
        If status <> 0 Then Exit Sub

        'determine max and mins
        DeterminePracticalLimitsAndRange(FitLibMinimum, FitLibMode, FitLibVariance, FitLibMaximum)

        'set up distribution summary stats
        m_Minimum = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Minimum, FitLibMinimum, m_PracticalRange)
        m_Maximum = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Maximum, FitLibMaximum, m_PracticalRange)
        m_Mean = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mean, FitLibMean, m_PracticalRange)
        m_Mode = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mode, FitLibMode, m_PracticalRange)
        ' The median is taken from the inverse CDF at 0.5 rather than from the library's summary
        ' stats.
        m_Median = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Median, PtoX(0.5), False, m_PracticalRange)

        ' Converts the variance to a standard deviation in place; a non-finite variance is passed
        ' through unchanged.
        If DoubleUtil.IsFinite(FitLibVariance.Value) Then FitLibVariance.Value = Math.Sqrt(FitLibVariance.Value)
        m_StdDeviation = New DistributionSummaryStatistic(DistributionSummaryStatisticType.StdDeviation, FitLibVariance, m_PracticalRange)
        m_Skewness = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Skewness, FitLibSkewness, m_PracticalRange)
        m_Kurtosis = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Kurtosis, FitLibKurtosis, m_PracticalRange)
        m_SplicePoint = FitLib.TranslateFromFitLibDouble(FitLib.DistGetSplicePoint(m_DistPtr))

        '
        'Determine Validity of Distribution
        '
        status = FitLib.DistCheckArgs(m_DistPtr, 1.01E+300)

        If status <> 0 Then
            Exit Sub
        End If
        m_IsValid = True

    End Sub

    ''' <summary>
    ''' Infinite bounds are replaced by the 1% and 99% quantiles. Continuous distributions with a
    ''' non-finite variance then get an extra cap on the maximum, chosen by the first matching rule.
    ''' Example: minimum 0, median 1, maximum 100 gives 0 + 10 × (1 − 0) = 10, which is below 100,
    ''' so the maximum becomes 10.
    ''' </summary>
    Private Sub DeterminePracticalLimitsAndRange(fitLibMinimum As FitLibStatistic, fitLibMode As FitLibStatistic,
                                                 fitlibVariance As FitLibStatistic, fitLibMaximum As FitLibStatistic)
        '
        'determine max and mins
        '

        'start with mode and variance
        Dim tmpMode As Double = FitLib.TranslateFromFitLibDouble(fitLibMode.Value)
        Dim tmpVariance As Double = FitLib.TranslateFromFitLibDouble(fitlibVariance.Value)

        'determine min
        m_PracticalMinimum = FitLib.TranslateFromFitLibDouble(fitLibMinimum.Value)
        ' For a distribution unbounded below, the 1st percentile stands in for the minimum; for
        ' example, a distribution reaching −∞ gets a finite left edge.
        If Double.IsNegativeInfinity(m_PracticalMinimum) Then m_PracticalMinimum = PtoX(0.01)

        'determine max
        m_PracticalMaximum = FitLib.TranslateFromFitLibDouble(fitLibMaximum.Value)
        ' For a distribution unbounded above, the 99th percentile stands in for the maximum.
        If Double.IsPositiveInfinity(m_PracticalMaximum) Then m_PracticalMaximum = PtoX(0.99)

        ' Discrete distributions and those with finite variance skip the adjustment, keeping the
        ' limits found above.
        If Not m_IsDiscrete And Not DoubleUtil.IsFinite(tmpVariance) Then
            'Tweak max or min if distribution is weird like a benoulli distribution or cauchy with a huge max
            If (m_PracticalMinimum + (10 * (PtoX(0.5) - m_PracticalMinimum))) < m_PracticalMaximum Then
                'hacky fix for benoulli distribution and cauchy problems
                m_PracticalMaximum = m_PracticalMinimum + (10 * (PtoX(0.5) - m_PracticalMinimum))
            ElseIf DoubleUtil.IsFinite(tmpMode) AndAlso tmpMode > m_PracticalMinimum AndAlso
                   (m_PracticalMaximum - tmpMode) / (tmpMode - m_PracticalMinimum) > 20.0R Then
                ' Example: minimum 0, median 5, mode 2, maximum 50. The first rule fails because 0
                ' + 10 × 5 = 50 is not below 50. Here (50 − 2) / (2 − 0) = 24 > 20, so the maximum
                ' becomes 2 + 20 × 2 = 42.
                m_PracticalMaximum = tmpMode + (20 * (tmpMode - m_PracticalMinimum))
            ElseIf (PtoX(0.75R) - PtoX(0.25R)) / (m_PracticalMaximum - PtoX(0.25R)) < 0.001 Then
                ' Used when the interquartile span is under 0.1% of the distance from Q1 to the
                ' maximum. Example: Q1 = 1, median = 1.0005 gives a maximum of 3 × 1.0005 − 2 × 1
                ' = 1.0015.
                m_PracticalMaximum = (3 * PtoX(0.5R)) - (2 * PtoX(0.25R))
            End If
        End If

        'calc range
        m_PracticalRange = m_PracticalMaximum - m_PracticalMinimum

    End Sub


    Protected Overrides Sub DisposeUnmanagedResources()
        MyBase.DisposeUnmanagedResources()

        ' Errors are suppressed so a failure inside DistFree cannot escape disposal; the pointer
        ' is zeroed either way, so a second disposal does nothing.
        On Error Resume Next
        If m_DistPtr <> IntPtr.Zero Then
            If m_FreePtrOnDispose Then FitLib.DistFree(m_DistPtr)
            m_DistPtr = IntPtr.Zero
        End If
        On Error GoTo 0
    End Sub


    ''' <summary>
    ''' Checks validity, everything should work, throws exception if invalid
    ''' </summary>
    Friend Overrides Sub CheckValidity(p_Graph As Graph)
        ' The message text is looked up through the graph's string table.
        If Not m_IsValid Then
            Throw New GraphingException(p_Graph.GetString("ExceptionMessage_UnableToGraphDistribution"))
        End If
    End Sub


    ''' <summary>
    ''' Checks validity, everything 
    ''' </summary>
    Friend Overrides Function IsValid() As Boolean
        ' Reflects the outcome of the checks in InitializeFromExistingPtr; nothing changes it
        ' afterward.
        Return m_IsValid
    End Function

    Friend Overrides Function ErrorText(p_Graph As Graph) As String
        If m_IsValid Then
            Return ""
        Else
            ' Uses the same localized message that CheckValidity throws.
            Return p_Graph.GetString("ExceptionMessage_UnableToGraphDistribution")
        End If
    End Function

    ''' <summary>
    ''' The two library ids are matched before the flags, so they override them. Otherwise discrete
    ''' maps to probability bars, mixed to an ascending cumulative curve, and anything else to a
    ''' density curve.
    ''' </summary>
    Friend ReadOnly Property PreferredDistributionFormat As DistributionDisplayFormat
        Get
            'Select Case the distribution type to make sure that statistical distributions graph properly
            Select Case FitLib.DistGetID(m_DistPtr)
            Case 6
                'fit_uniform
                Return DistributionDisplayFormat.CumulativeAscending
            Case 39
                'fit_trigen
                Return DistributionDisplayFormat.CumulativeDescending
            End Select

            If m_IsDiscrete Then
                Return DistributionDisplayFormat.DiscreteProbability
            ElseIf m_IsMixedDiscreteContinous Then
                Return DistributionDisplayFormat.CumulativeAscending
            Else
                Return DistributionDisplayFormat.ProbabilityDensity
            End If
        End Get
    End Property

    ''' <summary>
    ''' An analytical distribution has no samples, so NumSamples is zero for every query type.
    ''' </summary>
    Friend Overrides ReadOnly Property IsSampledData As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overrides ReadOnly Property NumSamples(p_QueryType As SampleDataQueryType) As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' A discrete distribution's CDF is drawn as a staircase.
    ''' </summary>
    Friend Overrides ReadOnly Property CDFHasStaircaseFormat As Boolean
        Get
            Return m_IsDiscrete
        End Get
    End Property

    Friend Overrides ReadOnly Property AppearsDiscrete As Boolean
        Get
            Return m_IsDiscrete
        End Get
    End Property

    Friend ReadOnly Property IsDiscrete As Boolean
        Get
            Return m_IsDiscrete
        End Get
    End Property

    Friend ReadOnly Property CanBeGraphedContinuously As Boolean
        Get
            ' Checked before the flags, so id 43 graphs continuously even when m_IsDiscrete is
            ' set.
            Dim id As Short = FitLib.DistGetID(m_DistPtr)
            If id = 43 Then
                'no histogram for step uniform, so need to graph continuous
                Return True
            End If

            If m_IsMixedDiscreteContinous Then
                Return False
            ElseIf m_IsDiscrete Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Friend ReadOnly Property IsMixedDiscreteContinuous As Boolean
        Get
            Return m_IsMixedDiscreteContinous
        End Get
    End Property

    Friend Overrides ReadOnly Property StandardHistogram As HistogramRequest
        Get
            ' The validity check must come first: after an early exit in initialization m_Minimum
            ' is Nothing. A distribution whose minimum equals its maximum gets no histogram.
            If Not m_IsValid Then
                Return Nothing
            End If
            If m_Minimum.Value = m_Maximum.Value Then
                Return Nothing
            End If

            Dim request As New HistogramRequest
            request.Minimum = m_PracticalMinimum
            request.Maximum = m_PracticalMaximum
            ' A fixed 30 bins span the practical window and are marked arbitrary, unlike the
            ' sample-based bins in FitInputDataSource.
            request.NumBins = 30
            request.IsArbitrary = True
            Return request
        End Get
    End Property

    Friend Overrides ReadOnly Property HasSixSigmaInformation As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overrides ReadOnly Property BaseValue As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalMinimum As Double     ' in External user-defined coordinate system
        Get
            Return m_PracticalMinimum
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalMaximum As Double      ' in External user-defined coordinate system
        Get
            Return m_PracticalMaximum
        End Get
    End Property

    Friend Overrides ReadOnly Property PracticalRange As Double ' in External user-defined coordinate system
        Get
            Return m_PracticalRange
        End Get
    End Property

    Friend ReadOnly Property ShiftFactor As Double
        Get
            'returns difference between first domain value in MC and first domain value in Fit representation.
            Return FitLib.DistGetShiftFactor(m_DistPtr)
        End Get
    End Property

    Friend ReadOnly Property HasIntegerSpacedDomain As Boolean
        Get
            ' Non-discrete distributions always return False; among discrete ones only ids 7, 8
            ' and 43 return False.
            If Not m_IsDiscrete Then Return False

            Select Case FitLib.DistGetID(m_DistPtr)
            Case 7, 8, 43
                'fit_logarithmic.  fit_logarithmicgeneralized, FIT_STEP_UNIFORM
                Return False
            Case Else
                Return True
            End Select
        End Get
    End Property

    Friend ReadOnly Property SplicePoint As Double
        Get
            Return m_SplicePoint
        End Get
    End Property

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

    Friend Overrides Function XtoYDensity(x As Double) As Double
        ' Exactly one of XtoYDensity and XtoYDiscrete returns a number for a given distribution;
        ' the other returns NaN.
        If m_IsDiscrete Then
            Return Double.NaN
        Else
            Return FitLib.TranslateFromFitLibDouble(FitLib.DistXToY(m_DistPtr, FitLib.TranslateToFitLibDouble(x)))
        End If
    End Function

    Friend Overrides Function XtoYDiscrete(x As Double) As Double
        ' Uses the same DistXToY call as XtoYDensity, interpreted as probability mass instead of
        ' density.
        If m_IsDiscrete Then
            Return FitLib.TranslateFromFitLibDouble(FitLib.DistXToY(m_DistPtr, FitLib.TranslateToFitLibDouble(x)))
        Else
            Return Double.NaN
        End If
    End Function

    Friend Overrides Function XtoP(x As Double) As Double
        ' x is translated into the library's representation, and the probability is translated
        ' back.
        x = FitLib.TranslateToFitLibDouble(x)
        Return FitLib.TranslateFromFitLibDouble(FitLib.DistXToP(m_DistPtr, x))
    End Function


    Friend Overrides Function PtoX(p As Double) As Double
        ' p outside [0, 1] throws. InitializeFromExistingPtr calls this with 0.01, 0.25, 0.5, 0.75
        ' and 0.99; p is passed to the library untranslated.
        If p < 0 Or p > 1 Then Throw New ArgumentOutOfRangeException("p")

        Return FitLib.TranslateFromFitLibDouble(FitLib.DistPToX(m_DistPtr, p))
    End Function

End Class
