' Represents one statistic of a scatter graph: the mean or standard deviation of X or Y, or a
' Pearson or rank correlation coefficient. The one-argument constructor makes a definition-only
' instance that carries just the type, so its label and definition string are available. Value,
' ValueIsEstimated and ValueText call CheckIfDefinitionOnly before using stored data. The
' three-argument constructor stores a computed value together with its range scale. ValueText
' chooses a number formatter from the graph by statistic type and by whether the matching axis
' uses date scaling.
Imports Galvator.DecisionTools.Core

' -------------------------------------------------------------------------------------
''' <summary>
'''   Represents a statistic in a scatter graph.
''' </summary>
''' <threadsafety instance="True" static="True"/>
' -------------------------------------------------------------------------------------
Friend Class ScatterStatistic
  Inherits Statistic

  ''' <summary>
  ''' This selects the label resource, the short definition code and the formatting branch. For any
  ''' value outside the six handled types, those members throw EnumerationException.
  ''' </summary>
  Private m_StatisticType As ScatterStatisticType

  'class members for the definition-only state:
  ''' <summary>Numeric value.</summary>
  Private m_Value As Double = Double.NaN
  ''' <summary>Scale of m_Value.</summary>
  Private m_RangeScale As Double = Double.NaN

  ''' <summary>
  ''' In a definition-only instance, m_Value and m_RangeScale keep their initial NaN.
  ''' </summary>
  Public Sub New(ByVal p_StatisticType As ScatterStatisticType)
    MyBase.New(True)

    m_StatisticType = p_StatisticType

  End Sub

  ''' <summary>
  ''' The range scale is handed to the number formatters together with the value.
  ''' </summary>
  Public Sub New(ByVal p_StatisticType As ScatterStatisticType, ByVal p_Value As Double, ByVal p_RangeScale As Double)
    MyBase.New(False)

    m_StatisticType = p_StatisticType
    m_Value = p_Value
    m_RangeScale = p_RangeScale

  End Sub

  Public ReadOnly Property StatisticType() As ScatterStatisticType
    Get
      Return m_StatisticType
    End Get
  End Property

#Region " Derived Class Privates: Common Properties "

  ''' <summary>
  ''' The statistic's label. For example "Median".
  ''' </summary>
  Default Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
    Get
      Select Case m_StatisticType
        Case ScatterStatisticType.XMean
          Return p_GraphContext.GetString("Statistic_Scatter_LabelText_XMean")
        Case ScatterStatisticType.XStdDeviation
          Return p_GraphContext.GetString("Statistic_Scatter_LabelText_XStdDev")
        Case ScatterStatisticType.YMean
          Return p_GraphContext.GetString("Statistic_Scatter_LabelText_YMean")
        Case ScatterStatisticType.YStdDeviation
          Return p_GraphContext.GetString("Statistic_Scatter_LabelText_YStdDev")
        Case ScatterStatisticType.PearsonCorrelationCoefficient
          Return p_GraphContext.GetString("Statistic_Scatter_LabelText_PearsonCorrCoeff")
        Case ScatterStatisticType.RankCorrelationCoefficient
          Return p_GraphContext.GetString("Statistic_Scatter_LabelText_RankCorrCoeff")
        Case Else
          ' This is reached only for a statistic type outside the six cases listed above.
          Throw New EnumerationException(m_StatisticType)
      End Select
    End Get
  End Property

  Public Overrides ReadOnly Property DefinitionString() As String
    Get
      ' Each of the six types maps to a distinct short code.
      Select Case m_StatisticType
        Case ScatterStatisticType.XMean
          Return "XMean"
        Case ScatterStatisticType.XStdDeviation
          Return "XSD"
        Case ScatterStatisticType.YMean
          Return "YMean"
        Case ScatterStatisticType.YStdDeviation
          Return "YSD"
        Case ScatterStatisticType.PearsonCorrelationCoefficient
          Return "CC"
        Case ScatterStatisticType.RankCorrelationCoefficient
          Return "RC"
        Case Else
          Throw New EnumerationException(m_StatisticType)
      End Select
    End Get
  End Property

  Public Overrides ReadOnly Property Value() As Double
    Get
      CheckIfDefinitionOnly()
      Return m_Value
    End Get
  End Property

  Public Overrides ReadOnly Property ValueIsEstimated() As Boolean
    Get
      CheckIfDefinitionOnly()
      ' Scatter statistics are never reported as estimated, but the definition-only check still
      ' runs first.
      Return False
    End Get
  End Property

  ''' <summary>
  ''' p_SuppressModifiers is accepted but has no effect on the result.
  ''' </summary>
  Public Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, _
            Optional ByVal p_SuppressModifiers As Boolean = False) As String      'is ignored 
    Get
      ' The guard runs before any formatting, so a definition-only statistic is stopped here and
      ' not formatted with NaN.
      CheckIfDefinitionOnly()

      Select Case m_StatisticType
        Case ScatterStatisticType.XMean
          If p_GraphContext.XAxis.DateScaling Then
            ' A mean on a date-scaled axis is formatted as a date, using the StatisticDate
            ' formatter.
            Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(m_Value, m_RangeScale, "")
          Else
            Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_Value, m_RangeScale, "")
          End If

        Case ScatterStatisticType.XStdDeviation
          If p_GraphContext.XAxis.DateScaling Then
            ' A standard deviation on a date-scaled axis is a span of days. It is formatted with
            ' indepformat and the en-US language, then inserted into the localized
            ' "Statistics_TimeInDays" string.
            Return p_GraphContext.GetString("Statistics_TimeInDays", FormatUtil.FormatDistributedValue(m_Value, m_RangeScale, NumberFormatMode.indepformat, PalLanguageID.LanguageEnUs))
          Else
            Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_Value, m_RangeScale, "")
          End If

        Case ScatterStatisticType.YMean
          If p_GraphContext.YAxis.DateScaling Then
            Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(m_Value, m_RangeScale, "")
          Else
            Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).FormatValue(m_Value, m_RangeScale, "")
          End If

        Case ScatterStatisticType.YStdDeviation
          If p_GraphContext.YAxis.DateScaling Then
            Return p_GraphContext.GetString("Statistics_TimeInDays", FormatUtil.FormatDistributedValue(m_Value, m_RangeScale, NumberFormatMode.indepformat, PalLanguageID.LanguageEnUs))
          Else
            Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).FormatValue(m_Value, m_RangeScale, "")
          End If

        Case ScatterStatisticType.PearsonCorrelationCoefficient, ScatterStatisticType.RankCorrelationCoefficient
          ' Correlation coefficients skip the date-scaling check and use the dimensionless
          ' formatter. They pass -1 in place of m_RangeScale.
          Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDimensionless).FormatValue(m_Value, -1, "")

        Case Else
          Throw New EnumerationException(m_StatisticType)
      End Select

    End Get
  End Property

#End Region

End Class
