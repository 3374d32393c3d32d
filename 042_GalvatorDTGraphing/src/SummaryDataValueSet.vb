''' <summary>
''' Contains the information for a vertical summary box.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class SummaryDataValueSet

    ''' <summary>
    ''' Creates a new summary box.  Values
    ''' can be NaN to represent no data.
    ''' </summary>
    ''' <param name="p_Mean"></param>
    ''' <param name="p_Median"></param>
    ''' <param name="p_Mode"></param>
    ''' <param name="p_SD1Low"></param>
    ''' <param name="p_SD1High"></param>
    ''' <param name="p_SD2Low"></param>
    ''' <param name="p_SD2High"></param>
    ''' <param name="p_SD3Low"></param>
    ''' <param name="p_SD3High"></param>
    ''' <param name="p_P5"></param>
    ''' <param name="p_P95"></param>
    Public Sub New(p_Mean As Double, p_Median As Double, p_Mode As Double,
                   p_SD1Low As Double, p_SD1High As Double,
                   p_SD2Low As Double, p_SD2High As Double,
                   p_SD3Low As Double, p_SD3High As Double,
                   p_P5 As Double, p_P95 As Double)
        ' Values are stored as given, with no check that low is below high. NaN in any slot
        ' stands for missing data.
        m_Mean = p_Mean
        m_Median = p_Median
        m_Mode = p_Mode
        m_SD1Low = p_SD1Low
        m_SD1High = p_SD1High
        m_SD2Low = p_SD2Low
        m_SD2High = p_SD2High
        m_SD3Low = p_SD3Low
        m_SD3High = p_SD3High
        m_P5 = p_P5
        m_P95 = p_P95
    End Sub

    ''' <summary>
    ''' Returns the appropriate centerline value for the given statistic.
    ''' </summary>
    ''' <param name="whichStat">The statistic to extract.</param>
    ''' <returns>The value of the statistic.</returns>
    Friend Function CenterlineForStatistic(whichStat As SummaryCenterlineStatistic) As Double
        ' Only Mean, Median and Mode are mapped. Any other value throws ArgumentException.
        Select Case whichStat
            Case SummaryCenterlineStatistic.Mean
                Return m_Mean
            Case SummaryCenterlineStatistic.Median
                Return m_Median
            Case SummaryCenterlineStatistic.Mode
                Return m_Mode
            Case Else
                Throw New ArgumentException("whichStat")
        End Select
    End Function

    ''' <summary>
    ''' Returns the high and low values for the band extents.
    ''' </summary>
    Friend Function BandExtent(whichBand As SummaryBandRange) As Double()
        ' Each call returns a new two-element array, low first and high second. None yields
        ' the mean twice, which is a zero-width band at the mean.
        Select Case whichBand
            Case SummaryBandRange.SD1
                Return {m_SD1Low, m_SD1High}
            Case SummaryBandRange.SD2
                Return {m_SD2Low, m_SD2High}
            Case SummaryBandRange.SD3
                Return {m_SD3Low, m_SD3High}
            Case SummaryBandRange.P5P95
                Return {m_P5, m_P95}
            Case SummaryBandRange.None
                Return {m_Mean, m_Mean}
            Case Else
                Throw New ArgumentException("whichBand")
        End Select
    End Function

    Private m_Mean As Double
    Private m_Median As Double
    Private m_Mode As Double

    Private m_SD1Low As Double
    Private m_SD1High As Double

    Private m_SD2Low As Double
    Private m_SD2High As Double

    Private m_SD3Low As Double
    Private m_SD3High As Double

    Private m_P5 As Double
    Private m_P95 As Double

End Class
