Option Strict On

Imports Galvator.DT.Core

''' <summary>
''' Data source backed by a native distribution handle. Statistics and plot limits are computed once
''' at construction. m_IsValid stays False whenever any step of that fails.
''' </summary>
Public Class DistributionDataSource
  Inherits DistributedDataSource

  ' ********** Fields **********
  Private m_Distribution As Distribution
  Private m_DistPtr As IntPtr
  Private m_FreePtrOnDispose As Boolean

  ' *** Pre-calculated values. ***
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
  Private m_PracticalMaximum As Double
  Private m_PracticalMinimum As Double
  Private m_PracticalRange As Double
  Private m_SplicePoint As Double

  ' ********** Constructor **********
  Public Sub New(ByVal distDefinition As String)
    ' Any exception leaves m_IsValid False. The failure then surfaces later through CheckValidity
    ' rather than from the constructor.
    Try
      Dim theDistribution As IntPtr = FitLib.DistNew
      m_DistPtr = theDistribution
      m_FreePtrOnDispose = True
      FitLib.DistSetRiskFunction(theDistribution, distDefinition, False)
      ' The pointer was created here, so this instance frees it on disposal.
      InitializeFromExistingPtr(theDistribution, True)
    Catch
      ' Results in an "invalid" data source.
    End Try
  End Sub

  Public Sub New(ByVal distPtr As IntPtr)
    ' By definition, we never dispose of objects given to us by a pointer.
    InitializeFromExistingPtr(distPtr, False)
  End Sub

  Public Sub New(ByVal p_Distribution As Distribution)
    ' By definition, we never dispose of objects given to us by a pointer.
    m_Distribution = p_Distribution
    ' Holding the Distribution keeps it reachable for as long as this source uses its handle.
    InitializeFromExistingPtr(m_Distribution.Handle, False)
  End Sub

  ''' <summary>
  ''' Order matters here. m_IsDiscrete must be set before the limits are determined, and the limits
  ''' must exist before the statistics, which each take m_PracticalRange.
  ''' </summary>
  Private Sub InitializeFromExistingPtr(ByVal distPtr As IntPtr, ByVal freeOnDisposal As Boolean)
    m_DistPtr = distPtr
    m_FreePtrOnDispose = freeOnDisposal

    ' Cache certain critical values for later use.
    ' If the distribution is discrete, we do not want to deal with
    ' the ARPAD continuous extraction.
    If FitLib.DistCheckArgsDirect(m_DistPtr) = 0 Then
      m_IsDiscrete = FitLib.DistIsDiscrete(m_DistPtr)
      m_IsMixedDiscreteContinous = FitLib.DistIsMixedDiscreteContinuous(m_DistPtr) <> 0

      ' Get the very basic statistics for the distribution.
      Dim theFitLibMean As FitLib.Statistic
      Dim theFitLibVariance As FitLib.Statistic
      Dim theFitLibSkewness As FitLib.Statistic
      Dim theFitLibKurtosis As FitLib.Statistic
      Dim theFitLibMode As FitLib.Statistic
      Dim theFitLibMinimum As FitLib.Statistic
      Dim theFitLibMaximum As FitLib.Statistic

      Try
        ' If this throws, the method exits with every statistic field left as Nothing.
        FitLib.DistGetSummaryStatsEx(m_DistPtr, theFitLibMean, theFitLibVariance, theFitLibSkewness, theFitLibKurtosis, theFitLibMode, theFitLibMinimum, theFitLibMaximum)
      Catch ex As Exception
        ' Leave the data source is invalid mode.
        Exit Sub
      End Try

      ' Any null statistic values cause the DataSource to display in "Invalid" mode.

      'checks for infinite samples at the
      '      ends and reduces the ploting region so that the
      '     distribution is still visible.
      'determine max and min for the data.
      DeterminePracticalLimitsAndRange(theFitLibMinimum, theFitLibMode, theFitLibVariance, theFitLibMaximum)

      ' Set up cached items
      m_Minimum = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Minimum, theFitLibMinimum, m_PracticalRange)
      m_Maximum = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Maximum, theFitLibMaximum, m_PracticalRange)
      m_Mean = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mean, theFitLibMean, m_PracticalRange)
      m_Mode = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mode, theFitLibMode, m_PracticalRange)
      ' The median comes from the inverse CDF rather than from the summary call.
      m_Median = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Median, PtoX(0.5), False, m_PracticalRange)
      ' Variance is turned into standard deviation in place, so variance 4 gives 2. A non-finite
      ' variance passes through unchanged and gives a non-finite deviation.
      If DoubleUtil.IsFinite(theFitLibVariance.Value) Then
        theFitLibVariance.Value = Math.Sqrt(theFitLibVariance.Value)
      End If
      m_StdDeviation = New DistributionSummaryStatistic(DistributionSummaryStatisticType.StdDeviation, theFitLibVariance, m_PracticalRange)
      m_Skewness = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Skewness, theFitLibSkewness, m_PracticalRange)
      m_Kurtosis = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Kurtosis, theFitLibKurtosis, m_PracticalRange)

      ' Be sure to get the splice point after we get the important statictics above (see RunTo 43656).
      m_SplicePoint = FitLib.TranslateFromFitLibDouble(FitLib.DistGetSplicePoint(m_DistPtr))

      ' Store the object as invalid if we failed any checks.
      If FitLib.DistCheckArgs(m_DistPtr, 1.01E+300) = 0 Then
        m_IsValid = True
      End If
    End If
  End Sub

  ''' <summary>
  ''' Infinite ends are replaced by the 1% and 99% points, and an end far out in its tail is pulled
  ''' in to those points. For example, with minimum -1000, tail01 1 and tail99 10, the bound is -750
  ''' + 2.5 = -747.5. Since 1 is above that, the minimum becomes 1.
  ''' </summary>
  Private Sub DeterminePracticalLimitsAndRange(ByVal fitLibMinimum As FitLib.Statistic, ByVal fitLibMode As FitLib.Statistic, ByVal fitlibVariance As FitLib.Statistic, ByVal fitLibMaximum As FitLib.Statistic)
    Dim theMode As Double = FitLib.TranslateFromFitLibDouble(fitLibMode.Value)
    Dim theVariance As Double = FitLib.TranslateFromFitLibDouble(fitlibVariance.Value)
    m_PracticalMinimum = FitLib.TranslateFromFitLibDouble(fitLibMinimum.Value)
    m_PracticalMaximum = FitLib.TranslateFromFitLibDouble(fitLibMaximum.Value)
    Dim tail01 As Double = PtoX(0.01)
    Dim tail99 As Double = PtoX(0.99)

    ' TRANSLATION NOTE:
    ' There is a bug in UDIST.PAS
    ' DistGetL4 returns - Infinity instead of min Double
    ' DistGetH4 returns + Infinity instead of max Double
    ' 13359 is the first one found related to this issue
    ' THIS is a line which allows ARC to act exactly like 5.0.

    'First limit = max of ([99% - extremeness] or [min value]).  
    If Double.IsNegativeInfinity(m_PracticalMinimum) Then m_PracticalMinimum = tail01
    'Second limit = min of ([1% + extremeness] or [max value]).  
    If Double.IsPositiveInfinity(m_PracticalMaximum) Then m_PracticalMaximum = tail99
    'test to see if one limit is pushing on the upper and lower percentile, 
    'or if the second percentile is way off in the tail.
    ' THis is complicated but it just means that if the 1% or 99% points
    '        are far out in the tail, then the plot limit is not set to
    '    the max or min.

    'For the practical minimum.  Takes the minimum
    '  of the "should-be-minimal" of the PtoX(1%) and 
    '  of the PracticalMinimum.  ("should-be-minimum"
    '       is the larger of these two.)  Compare to the
    '     "should-be-maximum" value which is the smallest 
    '     of the PtoX(99%) and the PracticalMaximum.  If
    '     the "should-be-minimum" would be ABOVE the
    '     "should-be-maximum" using a .25 weight, then 
    '     the practicalmin is set to PtoX(1%).
    Dim inTailMin As Boolean = tail01 > (0.75 * m_PracticalMinimum + 0.25 * tail99)
    'same test as above except for the upper limit.
    Dim inTailMax As Boolean = tail99 < (0.25 * tail01 + 0.75 * m_PracticalMaximum)

    If inTailMin Then m_PracticalMinimum = tail01
    If inTailMax Then m_PracticalMaximum = tail99

    ' This applies only to continuous distributions with non-finite variance, where the upper
    ' limit is capped. For example, minimum 0 and median 2 cap a maximum of 100 at 20.
    If Not m_IsDiscrete And Not DoubleUtil.IsFinite(theVariance) Then
      If m_PracticalMinimum + 10 * (PtoX(0.5) - m_PracticalMinimum) < m_PracticalMaximum Then
        m_PracticalMaximum = m_PracticalMinimum + 10 * (PtoX(0.5) - m_PracticalMinimum)
      ElseIf DoubleUtil.IsFinite(theMode) AndAlso theMode > m_PracticalMinimum AndAlso (m_PracticalMaximum - theMode) / (theMode - m_PracticalMinimum) > 20 Then
        m_PracticalMaximum = theMode + 20 * (theMode - m_PracticalMinimum)
      ElseIf (PtoX(0.75) - PtoX(0.25)) / (m_PracticalMaximum - PtoX(0.25)) < 0.001 Then
        ' This equals median + 2 * (median - 25th percentile). For example, quartile 1 and median
        ' 2 give 4.
        m_PracticalMaximum = 3 * PtoX(0.5) - 2 * PtoX(0.25)
      End If
    End If

    'found the range
    'rmin to rmax and put in the plothandler variable.
    ' THE ranges are the plot ranges, not the data ranges.
    ' They may be slightly larger since they are determined
    '  from the percentiles of the distribution.

    m_PracticalRange = m_PracticalMaximum - m_PracticalMinimum
  End Sub


  ' ********** Disposal **********
  '<m_FreePtrOnDispose> controls whether any passed pointers are disposed of via calling FitLib.DistFree.
  Protected Overrides Sub DisposeUnmanagedResources()
    MyBase.DisposeUnmanagedResources()
    ' A failure in DistFree must not stop the pointer from being cleared below.
    On Error Resume Next
    If m_DistPtr <> IntPtr.Zero Then
      If m_FreePtrOnDispose Then
        FitLib.DistFree(m_DistPtr)
      End If
      ' Clearing the pointer makes a repeated disposal skip the native call.
      m_DistPtr = IntPtr.Zero
    End If
    On Error GoTo 0
  End Sub


  ' ********** Methods implemented for this subclass  **********
  Friend Overrides Sub CheckValidity(ByVal p_Graph As Graph)
    If Not m_IsValid Then
      Throw New GraphingException(p_Graph.GetString("ExceptionMessage_UnableToGraphDistribution"))
    End If
  End Sub

  Friend Overrides Function IsValid() As Boolean
    Return m_IsValid
  End Function

  Friend Overrides Function ErrorText(ByVal p_Graph As Graph) As String
    If m_IsValid Then
      Return ""
    Else
      Return p_Graph.GetString("ExceptionMessage_UnableToGraphDistribution")
    End If
  End Function

  ''' <summary>
  ''' Determines the standard preferred way of displaying this distribution.
  ''' </summary>
  Friend ReadOnly Property PreferredDistributionFormat() As DistributionDisplayFormat
    Get
      ' Empirical CDF types keep their cumulative format regardless of the discrete flags.
      Select Case FitLib.DistGetID(m_DistPtr)
        Case FitLib.DistributionType.Cumul
          Return DistributionDisplayFormat.CumulativeAscending

        Case FitLib.DistributionType.CumulD
          Return DistributionDisplayFormat.CumulativeDescending

        Case Else
          If m_IsDiscrete Then
            Return DistributionDisplayFormat.DiscreteProbability

          ElseIf m_IsMixedDiscreteContinous Then
            Return DistributionDisplayFormat.CumulativeAscending

          Else
            Return DistributionDisplayFormat.ProbabilityDensity
          End If

      End Select
    End Get
  End Property

  Friend Overrides ReadOnly Property IsSampledData() As Boolean
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' The count is zero for every query type, because this source holds no sample data.
  ''' </summary>
  Default Friend Overrides ReadOnly Property NumSamples(ByVal p_QueryType As DistributedDataSource.SampleDataQueryType) As Integer
    Get
      ' No data is either valid nor error.
      Return 0
    End Get
  End Property

  Friend Overrides ReadOnly Property CDFHasStaircaseFormat() As Boolean
    Get
      Return m_IsDiscrete
    End Get
  End Property

  Friend Overrides ReadOnly Property AppearsDiscrete() As Boolean
    Get
      Return m_IsDiscrete
    End Get
  End Property

  Friend ReadOnly Property IsDiscrete() As Boolean
    Get
      Return m_IsDiscrete
    End Get
  End Property

  Friend ReadOnly Property CanBeGraphedContinuously() As Boolean
    Get
      ' This is checked before the discrete flags, so EmpiricalPdf is always graphed continuously.
      If FitLib.DistGetID(m_DistPtr) = FitLib.DistributionType.General Then
        Return True
      End If

      ' This code is included for completeness.  All other functions
      ' of this class should work properly.

      ' This is to allow probability density function representation.
      If m_IsMixedDiscreteContinous Then
        Return False
      ElseIf m_IsDiscrete Then
        Return False
      End If

      Return True
    End Get
  End Property

  Friend ReadOnly Property IsMixedDiscreteContinuous() As Boolean
    Get
      Return m_IsMixedDiscreteContinous
    End Get
  End Property

  Friend Overrides ReadOnly Property StandardHistogram() As HistogramRequest
    Get
      ' The validity test comes first because the statistics are Nothing after a failed summary
      ' call. Equal minimum and maximum give no histogram.
      If Not m_IsValid OrElse m_Minimum.Value = m_Maximum.Value Then
        Return Nothing
      Else
        Return New HistogramRequest() With {
         .Minimum = m_PracticalMinimum,
         .Maximum = m_PracticalMaximum,
         .NumBins = 30,
         .IsArbitrary = True
         }
      End If
    End Get
  End Property

  Friend Overrides ReadOnly Property HasSixSigmaInformation() As Boolean
    Get
      Return False
    End Get
  End Property

  Friend Overrides ReadOnly Property BaseValue() As Double
    Get
      Return Double.NaN
    End Get
  End Property

  Friend Overrides ReadOnly Property PracticalMinimum() As Double
    Get
      Return m_PracticalMinimum
    End Get
  End Property

  Friend Overrides ReadOnly Property PracticalMaximum() As Double
    Get
      Return m_PracticalMaximum
    End Get
  End Property

  Friend Overrides ReadOnly Property PracticalRange() As Double
    Get
      Return m_PracticalRange
    End Get
  End Property

  Friend ReadOnly Property ShiftFactor() As Double
    Get
      Return (FitLib.DistGetShiftFactor(m_DistPtr))
    End Get
  End Property

  Friend ReadOnly Property HasIntegerSpacedDomain() As Boolean
    Get
      If Not m_IsDiscrete Then
        Return False
      End If

      Dim theRiskDistID As FitLib.DistributionType = FitLib.DistGetID(m_DistPtr)
      ' These types never count as integer spaced, even when flagged discrete.
      Return (theRiskDistID <> FitLib.DistributionType.Pert _
        And theRiskDistID <> FitLib.DistributionType.Triang _
        And theRiskDistID <> FitLib.DistributionType.General)
    End Get
  End Property

  ''' <summary>
  ''' Returns the splice point in terms of whatever units are being used.
  ''' </summary>
  Friend ReadOnly Property SplicePoint() As Double
    Get
      Return m_SplicePoint
    End Get
  End Property

  ' ********** Statistics  **********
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

  Friend Overrides Function XtoYDensity(ByVal x As Double) As Double
    ' NaN marks density as undefined for discrete distributions, mirroring XtoYDiscrete.
    If m_IsDiscrete Then
      Return Double.NaN
    Else
      Return FitLib.DistXToY(m_DistPtr, FitLib.TranslateToFitLibDouble(x), True)
    End If
  End Function

  Friend Overrides Function XtoYDiscrete(ByVal x As Double) As Double
    If m_IsDiscrete Then
      Return FitLib.DistXToY(m_DistPtr, FitLib.TranslateToFitLibDouble(x), True)
    Else
      Return Double.NaN
    End If

  End Function

  Friend Overrides Function XtoP(ByVal x As Double) As Double
    ' Only the input of XtoP is translated here.
    x = FitLib.TranslateToFitLibDouble(x)  ' Necessary to look at >arc3.2.5.48+ code.
    Return FitLib.DistXToP(m_DistPtr, x, True)
  End Function


  Friend Overrides Function PtoX(ByVal p As Double) As Double
    ' The bounds are inclusive, so 0 and 1 are accepted.
    If p < 0 Or p > 1 Then
      Throw New ArgumentOutOfRangeException("p")
    End If

    Return FitLib.DistPToX(m_DistPtr, p, True)
  End Function


  ' ********** Miscellaneous methods required only by this subclass **********
  Public Overrides Function ToString() As String
    ' Statistics can be Nothing, so any exception falls back to the base text.
    Try
      If m_IsValid Then
        Return "Discrete: " & m_IsDiscrete & " Mean: " & m_Mean.Value _
        & " Median: " & m_Median.Value & " Mode" & m_Mode.Value _
        & " Std. Dev." & m_StdDeviation.Value & " Minimum" & m_Minimum.Value _
        & " Maximum" & m_Maximum.Value & " Skewness" & m_Skewness.Value _
        & " Kurtosis" & m_Kurtosis.Value
      Else
        Return "Invalid distribution."
      End If
    Catch x As Exception
      Return MyBase.ToString()
    End Try
  End Function

End Class
