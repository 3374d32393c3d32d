''' <summary>
''' Describes a distribution statistic placed a chosen number of standard deviations from the mean.
''' The statistic is either a bare definition or a computed result. The one-argument constructor
''' makes a definition with no value; it can be rebuilt from its "MeanOffset(n)" text through
''' IsCompatibleDefinition and Redefine. The four-argument constructor makes a result that also
''' carries the value, its estimated flag and the range scale that ValueText passes to the number
''' formatter.
''' </summary>
Friend Class DistributionMeanOffsetStatistic
    Inherits Statistic

    Public Const MAX_NUM_STD_DEVIATIONS As Integer = 10
    Private m_NumStdDeviations As Double
    Private m_Value As Double = Double.NaN
    Private m_ValueIsEstimated As Boolean
    Private m_RangeScale As Double = Double.NaN

    ''' <summary>
    ''' Passes True to the base constructor and leaves m_Value at NaN.
    ''' </summary>
    Public Sub New(ByVal p_NumStdDeviations As Double)
        MyBase.New(True)
        m_NumStdDeviations = p_NumStdDeviations
    End Sub

    ''' <summary>
    ''' Only this constructor checks the count: a magnitude above MAX_NUM_STD_DEVIATIONS throws, so
    ''' -10 is accepted and 10.5 is not.
    ''' </summary>
    Public Sub New(ByVal p_NumStdDeviations As Double, ByVal p_Value As Double, ByVal p_ValueIsEstimated As Boolean, ByVal p_RangeScale As Double)
        MyBase.New(False)
        If Math.Abs(p_NumStdDeviations) > MAX_NUM_STD_DEVIATIONS Then Throw New ArgumentOutOfRangeException("NumStdDeviations")
        m_NumStdDeviations = p_NumStdDeviations
        m_Value = p_Value
        m_ValueIsEstimated = p_ValueIsEstimated
        m_RangeScale = p_RangeScale
    End Sub

    Public ReadOnly Property NumStdDeviations As Double
        Get
            Return m_NumStdDeviations
        End Get
    End Property

    ''' <summary>
    ''' The whole localized label gets a leading "+" when the count is zero or positive. A negative
    ''' count already shows its minus sign through ToString, which follows the current culture.
    ''' </summary>
    Default Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
        Get
            Dim l_Result As String
            l_Result = p_GraphContext.GetString("Statistic_DistributionMeanOffset_LabelText", m_NumStdDeviations.ToString)
            If m_NumStdDeviations >= 0.0# Then l_Result = "+" & l_Result
            Return l_Result
        End Get
    End Property

    Public Overrides ReadOnly Property DefinitionString As String
        Get
            ' Uses the invariant culture so the text round-trips through Redefine in any locale; a
            ' count of 1.5 gives "MeanOffset(1.5)".
            Return "MeanOffset(" & m_NumStdDeviations.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
        End Get
    End Property

    Friend Overrides ReadOnly Property Redefinable As Boolean
        Get
            Return MyBase.DefinitionOnly
        End Get
    End Property

    ''' <summary>
    ''' Parses text in the DefinitionString form: "MeanOffset(-2)" loses its prefix, TrimEnd strips
    ''' every trailing ")", and "-2" is left to convert. The parsed count is not compared with
    ''' MAX_NUM_STD_DEVIATIONS.
    ''' </summary>
    Friend Overrides Sub Redefine(p_DefinitionString As String)
        If Me.Redefinable = False Then Throw New InvalidOperationException("Statistic is not redefineable")

        If p_DefinitionString.StartsWith("MeanOffset(") = False Then
            Throw New ArgumentException("DefinitionString")
        End If
        If p_DefinitionString.EndsWith(")") = False Then
            Throw New ArgumentException("DefinitionString")
        End If
        p_DefinitionString = p_DefinitionString.Remove(0, "MeanOffset(".Length)
        p_DefinitionString = p_DefinitionString.TrimEnd(")"c)
        m_NumStdDeviations = Core.StringUtil.InvariantTextToDouble(p_DefinitionString)
    End Sub

    ''' <summary>
    ''' Runs only the prefix and suffix tests of Redefine and does not check that the text between
    ''' the parentheses is a number.
    ''' </summary>
    Friend Overrides Function IsCompatibleDefinition(ByVal p_DefinitionString As String) As Boolean
        If p_DefinitionString.StartsWith("MeanOffset(") = False Then Return False
        If p_DefinitionString.EndsWith(")") = False Then Return False
        Return True
    End Function

    Public Overrides ReadOnly Property Value As Double
        Get
            ' Both value accessors call CheckIfDefinitionOnly before they return a field.
            MyBase.CheckIfDefinitionOnly()
            Return m_Value
        End Get
    End Property

    Public Overrides ReadOnly Property ValueIsEstimated As Boolean
        Get
            MyBase.CheckIfDefinitionOnly()
            Return m_ValueIsEstimated
        End Get
    End Property

    Public Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional ByVal p_SuppressModifiers As Boolean = False) As String
        Get
            Me.CheckIfDefinitionOnly()
            If p_GraphContext.XAxis.DateScaling Then
                Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(m_Value, m_RangeScale, "")
            Else
                Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_Value, m_RangeScale, "")
            End If
        End Get
    End Property

End Class
