' Holds one scatter-plot statistic, identified by a ScatterStatisticType, in one of two forms: a
' definition-only form that carries just the type, and a value form that also carries a computed
' value and its range scale. Both forms supply localized label text and a short definition code
' chosen by the type. Reading the value goes through the base class's CheckIfDefinitionOnly.
' ValueText picks a number formatter from the graph based on the statistic type and on whether the
' matching axis uses date scaling.
Option Explicit On
Option Strict On

Imports Galvator.DT.Core

Friend Class ScatterStatistic
 Inherits Statistic

#Region "Constructors"

 ''' <summary>
 ''' Initializes a definition-version
 ''' </summary>
 ''' <param name="p_StatisticType"></param>
 ''' <remarks></remarks>
 Public Sub New(ByVal p_StatisticType As ScatterStatisticType)

   ' Passing True makes a definition-only instance, so m_Value and m_RangeScale keep their NaN
   ' initial values.
   MyBase.New(True)

   m_StatisticType = p_StatisticType

 End Sub ' New


 ''' <summary>
 ''' Initializes a value-version
 ''' </summary>
 ''' <param name="p_StatisticType"></param>
 ''' <param name="p_Value"></param>
 ''' <remarks></remarks>
 Public Sub New(ByVal p_StatisticType As ScatterStatisticType, ByVal p_Value As Double, ByVal p_RangeScale As Double)

   ' Passing False makes a value-carrying instance; the range scale is stored with the value so
   ' ValueText can pass it to the number formatters.
   MyBase.New(False)

   m_StatisticType = p_StatisticType
   m_Value = p_Value
   m_RangeScale = p_RangeScale

 End Sub ' New

#End Region 'Constructors

#Region "Member fields"

 Private m_StatisticType As ScatterStatisticType

 ''' <summary>
 ''' Stays NaN in a definition-only instance, because only the value constructor assigns it.
 ''' </summary>
 Private m_Value As Double = Double.NaN

 Private m_RangeScale As Double = Double.NaN

#End Region 'Member fields

#Region "Public properties"

 Public ReadOnly Property StatisticType() As ScatterStatisticType
   Get
     Return m_StatisticType
   End Get
 End Property ' StatisticType

#End Region 'Public properties

#Region "Implementation of MustInherit base class members"

 Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
   Get
     ' Each of the six statistic types maps to its own resource key, resolved through the graph
     ' passed in; any other enum value throws.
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
         Throw New ArgumentOutOfRangeException(m_StatisticType.ToString)
     End Select

   End Get
 End Property ' LabelText


 Public Overrides ReadOnly Property DefinitionString() As String
   Get
     ' Each type returns a fixed short code that does not depend on the graph's language, unlike
     ' LabelText; any other enum value throws.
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
         Throw New ArgumentOutOfRangeException(m_StatisticType.ToString)
     End Select

   End Get
 End Property ' DefinitionString


 Public Overrides ReadOnly Property Value() As Double
   Get
     ' Value, ValueIsEstimated and ValueText all call CheckIfDefinitionOnly before returning
     ' anything, so a definition-only instance always goes through that check first.
     Me.CheckIfDefinitionOnly()
     Return m_Value
   End Get
 End Property ' Value


 Public Overrides ReadOnly Property ValueIsEstimated() As Boolean
   Get
     Me.CheckIfDefinitionOnly()
     ' Every scatter statistic reports its value as exact rather than estimated.
     Return False
   End Get
 End Property ' ValueIsEstimated


 Public Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional p_SuppressModifiers As Boolean = False) As String
   Get
     CheckIfDefinitionOnly()

     ' Each mean or standard deviation checks the date scaling of its own axis: X types check
     ' XAxis and Y types check YAxis.
     Select Case m_StatisticType
       Case ScatterStatisticType.XMean
         If p_GraphContext.XAxis.DateScaling Then
           'Note that m_RangeScale plays no role in Date formatting.
           Return p_GraphContext.NumberFormatter.Item(NumberFormatUsage.StatisticDate).FormatValue(m_Value, m_RangeScale, "")
         Else
           Return p_GraphContext.NumberFormatter.Item(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_Value, m_RangeScale, "")
         End If

       Case ScatterStatisticType.XStdDeviation
         If p_GraphContext.XAxis.DateScaling Then
           ' On a date-scaled axis a standard deviation is a spread, not a point in time, so it is
           ' not sent to the date formatter. It is formatted as a plain number and placed inside
           ' the localized Statistics_TimeInDays text.
           Return p_GraphContext.GetString("Statistics_TimeInDays", _
             FormatUtil.FormatDistributedValue(m_Value, m_RangeScale, _
               NumberFormatCategory.Db_Xl_Cell_Number_Format, Language.English, True, "$", False))
         Else
           Return p_GraphContext.NumberFormatter.Item(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_Value, m_RangeScale, "")
         End If

       Case ScatterStatisticType.YMean
         If p_GraphContext.YAxis.DateScaling Then
           'Note that m_RangeScale plays no role in Date formatting.
           Return p_GraphContext.NumberFormatter.Item(NumberFormatUsage.StatisticDate).FormatValue(m_Value, m_RangeScale, "")
         Else
           Return p_GraphContext.NumberFormatter.Item(NumberFormatUsage.StatisticYDimensioned).FormatValue(m_Value, m_RangeScale, "")
         End If

       Case ScatterStatisticType.YStdDeviation
         If p_GraphContext.YAxis.DateScaling Then
           Return p_GraphContext.GetString("Statistics_TimeInDays", _
             FormatUtil.FormatDistributedValue(m_Value, m_RangeScale, _
               NumberFormatCategory.Db_Xl_Cell_Number_Format, Language.English, True, "$", False))
         Else
           Return p_GraphContext.NumberFormatter.Item(NumberFormatUsage.StatisticYDimensioned).FormatValue(m_Value, m_RangeScale, "")
         End If

       Case ScatterStatisticType.PearsonCorrelationCoefficient
         ' Correlation coefficients have no units, so they use the dimensionless formatter and
         ' pass -1 in place of m_RangeScale.
         Return p_GraphContext.NumberFormatter.Item(NumberFormatUsage.StatisticDimensionless).FormatValue(m_Value, -1, "")

       Case ScatterStatisticType.RankCorrelationCoefficient
         Return p_GraphContext.NumberFormatter.Item(NumberFormatUsage.StatisticDimensionless).FormatValue(m_Value, -1, "")

       Case Else
         Throw New ArgumentOutOfRangeException(m_StatisticType.ToString)
     End Select

   End Get
 End Property ' ValueText

#End Region 'Implementation of MustInherit base class members

End Class ' ScatterStatistic
