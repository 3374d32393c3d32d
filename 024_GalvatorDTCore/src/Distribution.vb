''' <summary>
''' A distribution held by the fitting library, made from a risk function text such as
''' "RiskStudent(10)".
''' </summary>
Public Class Distribution
    Private m_Handle As IntPtr

    ''' <summary>
    ''' Creates the native distribution and then sets its risk function. A nonzero status at either
    ''' step throws.
    ''' </summary>
    Public Sub New(ByVal p_RiskFunction As String)
        m_Handle = FitLib.DistNew()
        FitLib.DistSetRiskFunction(m_Handle, p_RiskFunction)
    End Sub

    Public ReadOnly Property Handle() As IntPtr
        Get
            Return m_Handle
        End Get
    End Property

    ''' <summary>The value at cumulative probability p.</summary>
    Public Function PToX(ByVal p As Double) As Double
        Return FitLib.DistPToX(m_Handle, p)
    End Function

    Public Function XToP(ByVal x As Double) As Double
        Return FitLib.DistXToP(m_Handle, x)
    End Function

    Public Function XToY(ByVal x As Double) As Double
        Return FitLib.DistXToY(m_Handle, x)
    End Function

    ''' <summary>The library's summary statistics: 0 mean, 1 variance, 2 skewness, 3 kurtosis, 4 mode, 5 minimum, 6 maximum.</summary>
    Private Function SummaryStatistic(ByVal p_Index As Integer) As FitLib.Statistic
        Dim s(6) As FitLib.Statistic
        FitLib.DistGetSummaryStatsEx(m_Handle, s(0), s(1), s(2), s(3), s(4), s(5), s(6))
        Return s(p_Index)
    End Function

    Public ReadOnly Property Mean As FitLib.Statistic
        Get
            Return SummaryStatistic(0)
        End Get
    End Property

    Public ReadOnly Property Variance As FitLib.Statistic
        Get
            Return SummaryStatistic(1)
        End Get
    End Property

    ''' <summary>The square root of the variance, with the variance's flags.</summary>
    Public ReadOnly Property StdDeviation As FitLib.Statistic
        Get
            Dim l_Variance = SummaryStatistic(1)
            Return New FitLib.Statistic(Math.Sqrt(l_Variance.StdValue), l_Variance.Flags)
        End Get
    End Property

    Public ReadOnly Property Skewness As FitLib.Statistic
        Get
            Return SummaryStatistic(2)
        End Get
    End Property

    Public ReadOnly Property Kurtosis As FitLib.Statistic
        Get
            Return SummaryStatistic(3)
        End Get
    End Property

    Public ReadOnly Property Mode As FitLib.Statistic
        Get
            Return SummaryStatistic(4)
        End Get
    End Property

    Public ReadOnly Property Minimum As FitLib.Statistic
        Get
            Return SummaryStatistic(5)
        End Get
    End Property

    Public ReadOnly Property Maximum As FitLib.Statistic
        Get
            Return SummaryStatistic(6)
        End Get
    End Property

    ''' <summary>The minimum, or for a distribution unbounded below its 0.1th percentile.</summary>
    Public ReadOnly Property AsymptoticMin As Double
        Get
            Dim l_Min As Double = Minimum.StdValue
            Return If(Double.IsInfinity(l_Min) OrElse Double.IsNaN(l_Min), PToX(0.001), l_Min)
        End Get
    End Property

    ''' <summary>The maximum, or for a distribution unbounded above its 99.9th percentile.</summary>
    Public ReadOnly Property AsymptoticMax As Double
        Get
            Dim l_Max As Double = Maximum.StdValue
            Return If(Double.IsInfinity(l_Max) OrElse Double.IsNaN(l_Max), PToX(0.999), l_Max)
        End Get
    End Property

    Public ReadOnly Property AsymptoticRange As Double
        Get
            Return AsymptoticMax - AsymptoticMin
        End Get
    End Property

End Class
