''' <summary>
''' Represents one of the eight summary measures handled here, selected by a
''' DistributionSummaryStatisticType, in either definition or computed form. A computed value comes
''' either as a plain double or from a Core.FitLibStatistic, whose flags and sentinel numbers are
''' translated into NaN or infinities. LabelText maps the type to a resource-key suffix and
''' DefinitionString maps it to a short code; both throw for any other enum value. ValueText chooses
''' a dimensionless, date, days or x-dimensioned format and prefixes "≈" to estimated values unless
''' modifiers are suppressed.
''' </summary>
Friend Class DistributionSummaryStatistic
	Inherits Statistic

	'///////////////////////////////////////////////////////////////////////////////

	Private m_StatisticType As DistributionSummaryStatisticType

	''' <summary>
	''' NaN defaults mean a definition-only instance carries no number.
	''' </summary>
	Private m_Value As Double = Double.NaN
	Private m_ValueIsEstimated As Boolean = False
	Private m_RangeScale As Double = Double.NaN

	Public Sub New(ByVal p_StatisticType As DistributionSummaryStatisticType)
		MyBase.New(True)
		m_StatisticType = p_StatisticType
	End Sub

	Public Sub New(ByVal p_StatisticType As DistributionSummaryStatisticType, ByVal p_Value As Double, ByVal p_ValueIsEstimated As Boolean, ByVal p_RangeScale As Double)
		MyBase.New(False)
		m_StatisticType = p_StatisticType
		m_Value = p_Value
		m_ValueIsEstimated = p_ValueIsEstimated
		m_RangeScale = p_RangeScale
	End Sub

	''' <summary>
	''' Converts a fitting-library result, treating its flags and sentinel values as special cases.
	''' </summary>
	Public Sub New(ByVal p_StatisticType As DistributionSummaryStatisticType, ByVal p_FitLibStatistic As Core.FitLibStatistic, ByVal p_RangeScale As Double)
		MyBase.New(False)
		m_StatisticType = p_StatisticType
		' Any flag set other than Estimated alone yields NaN. Flags of exactly Estimated keep the
		' value, but Estimated combined with another bit does not.
		If ((p_FitLibStatistic.Flags <> 0) And (p_FitLibStatistic.Flags <> Core.FitLibStatisticFlags.Estimated)) Then
			m_Value = Double.NaN
		ElseIf (p_FitLibStatistic.Value = 1.01e+300) Then
			m_Value = Double.NaN						'not calculated or not available
		ElseIf (p_FitLibStatistic.Value = 1.0e+300) Then
			m_Value = Double.PositiveInfinity
		ElseIf (p_FitLibStatistic.Value = -1.0e+300) Then
			m_Value = Double.NegativeInfinity
		Else
			m_Value = p_FitLibStatistic.Value
		End If
		' The estimated flag is taken from the flags even when the value was replaced by NaN
		' above.
		m_ValueIsEstimated = (p_FitLibStatistic.Flags And Core.FitLibStatisticFlags.Estimated) <> 0
		m_RangeScale = p_RangeScale
	End Sub

	Public ReadOnly Property StatisticType() As DistributionSummaryStatisticType
		Get
			Return m_StatisticType
		End Get
	End Property

	Default Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
		Get
			Dim l_TypeString As String
			Select Case m_StatisticType
			Case DistributionSummaryStatisticType.Minimum
				l_TypeString = "Minimum"
			Case DistributionSummaryStatisticType.Maximum
				l_TypeString = "Maximum"
			Case DistributionSummaryStatisticType.Mean
				l_TypeString = "Mean"
			Case DistributionSummaryStatisticType.Mode
				l_TypeString = "Mode"
			Case DistributionSummaryStatisticType.Median
				l_TypeString = "Median"
			Case DistributionSummaryStatisticType.StdDeviation
				l_TypeString = "StdDev"
			Case DistributionSummaryStatisticType.Skewness
				l_TypeString = "Skewness"
			Case DistributionSummaryStatisticType.Kurtosis
				l_TypeString = "Kurtosis"
			Case Else
				Throw New Core.EnumerationException(m_StatisticType)
			End Select
			' The type string completes a resource key, for example
			' "Statistic_Summary_LabelText_StdDev".
			Return p_GraphContext.GetString("Statistic_Summary_LabelText_" & l_TypeString)
		End Get
	End Property

	Public Overrides ReadOnly Property DefinitionString() As String
		Get
			Select Case m_StatisticType
			Case DistributionSummaryStatisticType.Minimum
				Return "Min"
			Case DistributionSummaryStatisticType.Maximum
				Return "Max"
			Case DistributionSummaryStatisticType.Mean
				Return "Mean"
			Case DistributionSummaryStatisticType.Mode
				Return "Mode"
			Case DistributionSummaryStatisticType.Median
				Return "Median"
			Case DistributionSummaryStatisticType.StdDeviation
				Return "SD"
			Case DistributionSummaryStatisticType.Skewness
				Return "Skew"
			Case DistributionSummaryStatisticType.Kurtosis
				Return "Kurt"
			Case Else
				Throw New Core.EnumerationException(m_StatisticType)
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
			Return m_ValueIsEstimated
		End Get
	End Property

	Public Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional ByVal p_SuppressModifiers As Boolean = False) As String
		Get
			CheckIfDefinitionOnly()
			Dim l_ValueString As String
			' Skewness and kurtosis have no units. They ignore the range scale (-1 is passed) and
			' always use four decimals.
			If (m_StatisticType = DistributionSummaryStatisticType.Kurtosis) Or (m_StatisticType = DistributionSummaryStatisticType.Skewness) Then
				l_ValueString = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDimensionless).FormatValue(m_Value, -1, "N4")
			Else
				If (p_GraphContext.XAxis.DateScaling = True) Then
					' On a date axis a standard deviation is a span rather than a date. It is
					' therefore formatted as a plain English number inside the
					' Statistics_TimeInDays string.
					If (m_StatisticType = DistributionSummaryStatisticType.StdDeviation) Then
						l_ValueString = p_GraphContext.GetString("Statistics_TimeInDays", Core.FormatUtil.FormatDistributedValue(m_Value, m_RangeScale, Core.NumberFormatMode.None, Core.PalLanguageID.English))
					Else
						l_ValueString = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(m_Value, m_RangeScale, "")
					End If
				Else
					l_ValueString = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_Value, m_RangeScale, "")
				End If
			End If
			' Callers can pass p_SuppressModifiers to get the bare number without the "≈" marker.
			If ((p_SuppressModifiers = False) AndAlso (m_ValueIsEstimated = True)) Then
				l_ValueString = "≈" & l_ValueString
			End If
			Return l_ValueString
		End Get
	End Property

End Class
