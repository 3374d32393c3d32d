''' <summary>
''' Declares a sample-count statistic that supplies only a localized label and the definition text
''' "Cnt". It computes no value, always reports NaN and "N/A", and never marks itself estimated.
''' </summary>
Friend Class DistributionSampleCountStatistic
    Inherits Statistic

    Sub New()
        ' Passes True to the base constructor, the same flag as the definition-only mean-offset
        ' constructor.
        MyBase.New(True)
    End Sub

    Default Public Overrides ReadOnly Property LabelText(p_GraphContext As Graph) As String
        Get
            Return p_GraphContext.GetString("Statistic_SampleCount_LabelText")
        End Get
    End Property

    Public Overrides ReadOnly Property DefinitionString As String
        Get
            Return "Cnt"
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Public Overrides ReadOnly Property ValueIsEstimated As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property ValueText(p_GraphContext As Graph, Optional p_SuppressModifiers As Boolean = False) As String
        Get
            Return "N/A"
        End Get
    End Property

End Class
