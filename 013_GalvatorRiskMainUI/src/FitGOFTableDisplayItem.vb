''' <summary>
''' Wraps one fit test statistic so a goodness-of-fit table can bind to it, exposing the statistic's
''' full descriptive name, test value and p-value as read-only properties. Each property reads
''' through to the wrapped statistic on every access, so the row always reflects its current values.
''' </summary>
Friend Class FitGOFTableDisplayItem
    Public Sub New(ByVal p_TestStatistic As Main.FitTestStatistic)
        m_TestStatistic = p_TestStatistic
    End Sub

    Public ReadOnly Property TestStatistic() As Main.FitTestStatistic
        Get
            Return m_TestStatistic
        End Get
    End Property

    Public ReadOnly Property StatisticName() As String
        Get
            Return Main.EnumText.FitStatistic(m_TestStatistic.FitResult().Context(), m_TestStatistic.FitStatistic(), Main.FitStatisticDescriptionFormat.FullDescription, False)
        End Get
    End Property

    Public ReadOnly Property FitValue() As Double
        Get
            Return m_TestStatistic.TestValue()
        End Get
    End Property

    Public ReadOnly Property PValue() As Double
        Get
            Return m_TestStatistic.PValue()
        End Get
    End Property
    Private m_TestStatistic As Main.FitTestStatistic
End Class
