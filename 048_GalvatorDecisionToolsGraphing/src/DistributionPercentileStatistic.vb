''' <summary>
''' Represents a percentile statistic stored as an ascending probability fraction. The definition
''' form holds only that fraction; the computed form adds the percentile value and its range scale.
''' When the graph shows cumulative descending percentiles, LabelText and RedefineInteractively
''' present and accept the complement 1 - p. DefinitionString and Redefine always use the stored
''' ascending p. The PValue setter, Redefine and RedefineInteractively work only on the definition
''' form.
''' </summary>
Friend Class DistributionPercentileStatistic
	Inherits Statistic

	'///////////////////////////////////////////////////////////////////////////////

	Private m_PValue As Double

	''' <summary>
	''' NaN defaults mean a definition-only instance carries no number.
	''' </summary>
	Private m_Value As Double = Double.NaN
	Private m_RangeScale As Double = Double.NaN
	Private m_InternalName As String

	Public Sub New(ByVal p_PValue As Double)
		MyBase.New(True)
		m_PValue = p_PValue
	End Sub

	Public Sub New(ByVal p_PValue As Double, ByVal p_Value As Double, ByVal p_RangeScale As Double)
		MyBase.New(False)
		m_PValue = p_PValue
		m_Value = p_Value
		m_RangeScale = p_RangeScale
	End Sub

	Default Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
		Get
			Dim l_Percentile As Double
			' With descending percentiles a stored p of 0.1 is shown as 90%.
			If (p_GraphContext.CumulativeDescendingPercentiles = True) Then
				l_Percentile = 1 - m_PValue
			Else
				l_Percentile = m_PValue
			End If
			' Rounding removes floating noise from the subtraction, so 1 - 0.9 shows as 10% rather
			' than a long fraction.
			l_Percentile = Math.Round(l_Percentile, 5)
			Return (l_Percentile * 100) & "%"
		End Get
	End Property

	Public Overrides ReadOnly Property DefinitionString() As String
		Get
			' Str writes a period regardless of culture and Trim removes its leading space, so
			' 0.05 gives "P(5)".
			Return "P(" & Trim(Str(100 * Math.Round(m_PValue, 5))) & ")"
		End Get
	End Property

	Friend Overrides ReadOnly Property Redefinable() As Boolean
		Get
			Return DefinitionOnly
		End Get
	End Property

	Public Property PValue() As Double
		Get
			Return m_PValue
		End Get
		Set(ByVal value As Double)
			If (Redefinable = False) Then Throw New System.InvalidOperationException("Statistic is not redefineable")
			' The bounds are exclusive: both 0 and 1 are rejected.
			If (value <= 0) Or (value >= 1) Then Throw New System.ArgumentOutOfRangeException("PValue")
			m_PValue = value
		End Set
	End Property

	Friend Overrides Sub Redefine(ByVal p_DefinitionString As String)
		If (Redefinable = False) Then Throw New System.InvalidOperationException("Statistic is not redefineable")

		If (p_DefinitionString.StartsWith("P(") = False) Then Throw New System.ArgumentException("DefinitionString")
		If (p_DefinitionString.EndsWith(")") = False) Then Throw New System.ArgumentException("DefinitionString")
		' Two is the length of the "P(" prefix.
		p_DefinitionString = p_DefinitionString.Remove(0, 2)
		p_DefinitionString = p_DefinitionString.TrimEnd(")"c)
		' The percent is taken as ascending with no descending flip, so "P(5)" stores 0.05.
		m_PValue = Val(p_DefinitionString) / 100
	End Sub

	Friend Overrides Function RedefineInteractively(ByVal p_GraphContext As Graph) As Boolean
		If (Redefinable = False) Then Throw New System.InvalidOperationException("Statistic is not redefineable")
		If (p_GraphContext Is Nothing) Then Throw New System.ArgumentNullException("GraphContext")

		' The label is used as the seed because it is already in the displayed orientation and
		' ends with "%". The "%" is stripped again below before parsing.
		Dim l_NewValue As String = LabelText(p_GraphContext)
		Do
			l_NewValue = Core.WindowsUtil.InputBox(p_GraphContext.GetString("Statistic_Percentile_RedefinitionCaption"), p_GraphContext.GetString("Statistic_Percentile_RedefinitionPrompt"), l_NewValue, p_GraphContext.AppContext.Language)
			If (l_NewValue = "") Then Return False
			If (l_NewValue.EndsWith("%")) Then l_NewValue = l_NewValue.Remove(l_NewValue.Length - 1)
			If (IsNumeric(l_NewValue)) Then
				' IsNumeric and CDbl use the current culture, matching the culture used to build
				' the label seed.
				Dim l_CandidatePValue As Double = CDbl(l_NewValue) / 100
				' Out-of-range or non-numeric entries loop back and prompt again with the rejected
				' text.
				If (l_CandidatePValue > 0) And (l_CandidatePValue < 1) Then
					' The entry is converted back to ascending form, so typing 90% in descending
					' mode stores 0.1.
					If (p_GraphContext.CumulativeDescendingPercentiles = True) Then
						m_PValue = 1 - l_CandidatePValue
					Else
						m_PValue = l_CandidatePValue
					End If
					Return True
				End If
			End If
		Loop
	End Function

	''' <summary>
	''' Only the prefix and suffix are checked.
	''' </summary>
	Friend Overrides Function IsCompatibleDefinition(ByVal p_DefinitionString As String) As Boolean
		If (p_DefinitionString.StartsWith("P(") = False) Then Return False
		If (p_DefinitionString.EndsWith(")") = False) Then Return False
		Return True
	End Function

	Public Overrides ReadOnly Property Value() As Double
		Get
			CheckIfDefinitionOnly()
			Return m_Value
		End Get
	End Property

	Public Overrides ReadOnly Property ValueIsEstimated() As Boolean
		Get
			CheckIfDefinitionOnly()
			' Percentile values are never flagged as estimated.
			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional ByVal p_SuppressModifiers As Boolean = False) As String
		Get
			CheckIfDefinitionOnly()
			' Date-scaled x axes use the date format; all others use the x-dimensioned number
			' format.
			If (p_GraphContext.XAxis.DateScaling = True) Then
				Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(m_Value, m_RangeScale, "")
			Else
				Return p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_Value, m_RangeScale, "")
			End If
		End Get
	End Property

End Class
