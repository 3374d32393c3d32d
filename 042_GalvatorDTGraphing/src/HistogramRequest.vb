''' <summary>
''' One curve's preferred histogram: its range, its bin count and whether it is arbitrary. Unset
''' limits are NaN and the unset count is 0.
''' </summary>
Friend NotInheritable Class HistogramRequest

#Region "Constants"

   ''' <summary>
   ''' This is one of many available rules available for the number of histogram bins
   ''' </summary>
   ''' <param name="numPoints">The number of points in the dataset</param>
   ''' <returns>Four plus log base 2 of the sample size.</returns>
   Public Shared Function AutomaticNumBinsForGivenDataSize(ByVal numPoints As Integer) As Integer

      '  Although it's certainly not intuitively obvious why you would want to do this,
      ' For massively massive random (uniformly distributed data sets),
      ' this formula gives the number of datapoints which should be in each bin
      ' (given the square root as the actual number of bins), for typical
      ' distributions, the number of points in each bin should vary considerably.
      ' However, since the range of any histogram is going to be dependent, at least
      ' in part, on outliers, we find that this estimate generally gives reasonable
      ' results.
      '
      '  We work with the logarithm of the data, partly because that is more unavoidable
      ' when dealing with displays, and partly because it is independent, at least in
      ' practical terms, of the base for the logarithm.
      If numPoints > 0 Then
         ' Example: 1000 points give ceiling(9.97) = 10, plus 4 = 14, and a single point gives 4.
         ' Because log2 of Integer.MaxValue is below 31, the result never exceeds 35. Zero or
         ' negative counts give 2.
         AutomaticNumBinsForGivenDataSize = 4 + CInt(Math.Ceiling(Math.Log(numPoints, 2)))
      Else
         AutomaticNumBinsForGivenDataSize = 2
      End If
      If AutomaticNumBinsForGivenDataSize > CurveHistogram.MAX_NUM_HISTOGRAM_BINS Then
         AutomaticNumBinsForGivenDataSize = CurveHistogram.MAX_NUM_HISTOGRAM_BINS
      End If

      If AutomaticNumBinsForGivenDataSize < CurveHistogram.MIN_NUM_HISTOGRAM_BINS Then
         AutomaticNumBinsForGivenDataSize = CurveHistogram.MIN_NUM_HISTOGRAM_BINS
      End If
   End Function

#End Region ' Constants

#Region "Construction / Destruction"
   Private m_Minimum As Double = Double.NaN
    Private m_Maximum As Double = Double.NaN
    Private m_NumBins As Short = 0
    Private m_IsArbitrary As Boolean = False

    Public Sub New()

    End Sub
#End Region ' Construction / Destruction

#Region "Basic properties"

    Public Property Minimum() As Double
        Get
            Return m_Minimum
        End Get
        Set(value As Double)
            m_Minimum = value
        End Set
    End Property

    Public Property Maximum() As Double
        Get
            Return m_Maximum
        End Get
        Set(value As Double)
            m_Maximum = value
        End Set
    End Property

    Public Property NumBins() As Short
        Get
            Return m_NumBins
        End Get
        Set(value As Short)
            m_NumBins = value
        End Set
    End Property

    Public Property IsArbitrary() As Boolean
        Get
            Return Me.m_IsArbitrary
        End Get
        Set(value As Boolean)
            m_IsArbitrary = value
        End Set
    End Property
#End Region ' Basic properties

End Class
