''' <summary>
''' Special-purpose class which allows developers to create custom statistics.
''' </summary>
Friend Class CustomStatistic
    Inherits Statistic

    ''' <summary>
    ''' Constructs a CustomStatistic object
    ''' </summary>
    ''' <param name="p_InternalName">Internal Name of the custom statistic</param>
    ''' <param name="p_Label">Label text used to represent the Statistic in the legend</param>
    ''' <param name="p_Value">Numerical value of statistic</param>
    ''' <param name="p_FormattingStyle">How to format values of this statistic</param>
    ''' <param name="p_RangeScale">Scale factor to apply both to the value for display purposes</param>
    ''' <remarks>
    ''' If user statistic does not reference ValueScale in its label or
    ''' value text, then just set p_Range to -1
    ''' </remarks>
    Public Sub New(ByVal p_InternalName As String, ByVal p_Label As String, Optional ByVal p_Value As Double = Double.NaN, _
        Optional ByVal p_FormattingStyle As NumberFormatUsage = NumberFormatUsage.StatisticDimensionless, _
        Optional ByVal p_RangeScale As Double = -1.0)
        ' Not definition-only, so EquationText works. Because ValueIsEstimated is always
        ' False, EquationText always joins label and value with "=".
        MyBase.New(False)
        m_InternalName = p_InternalName
        m_Label = p_Label
        m_Value = p_Value
        m_FormattingStyle = p_FormattingStyle
        m_RangeScale = p_RangeScale
    End Sub

    ''' <summary>
    ''' Internal name of custom statistic
    ''' </summary>
    Public ReadOnly Property InternalName() As String
        Get
            Return m_InternalName
        End Get
    End Property

    Public Overrides ReadOnly Property DefinitionString() As String
        Get
            ' IsCompatibleDefinition matches against this internal name, comparing
            ' case-insensitively after trimming the input.
            Return m_InternalName
        End Get
    End Property

    Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
        Get
            Return m_Label
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Double
        Get
            Return m_Value
        End Get
    End Property
    Public Overrides ReadOnly Property ValueIsEstimated() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional ByVal p_SuppressModifiers As Boolean = False) As String
        Get
            ' m_Value is NaN unless the constructor was given a value. It is passed to the
            ' formatter as is, together with the range scale, which defaults to -1.
            Return p_GraphContext.NumberFormatter(m_FormattingStyle).FormatValue(Me.m_Value, m_RangeScale, "")
        End Get
    End Property

    ' Private members
    Private m_InternalName As String
    Private m_Label As String
    Private m_Value As Double
    Private m_FormattingStyle As NumberFormatUsage
    Private m_RangeScale As Double
End Class
