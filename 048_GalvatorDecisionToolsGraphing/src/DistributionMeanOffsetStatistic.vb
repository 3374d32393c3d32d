''' <summary>
''' Represents a statistic keyed by a signed multiple of standard deviations from a distribution's
''' mean. It has a definition form holding only the multiple, and a computed form with a value, an
''' estimated flag and a range scale. Definitions round-trip through "MeanOffset(&lt;n&gt;)"
''' strings: DefinitionString writes them with the invariant culture and Redefine parses them back.
''' Only the definition form is redefinable. The computed constructor rejects multiples whose
''' magnitude exceeds MAX_NUM_STD_DEVIATIONS. Value text is formatted as a date or as an x-axis
''' number, depending on the graph's x-axis scaling.
''' </summary>
Friend Class DistributionMeanOffsetStatistic
	Inherits Statistic

	'///////////////////////////////////////////////////////////////////////////////

	Public Const MAX_NUM_STD_DEVIATIONS As Integer = 10

	Private m_NumStdDeviations As Double

	''' <summary>
	''' NaN defaults mean a definition-only instance carries no number.
	''' </summary>
	Private m_Value As Double = Double.NaN
	Private m_ValueIsEstimated As Boolean
	Private m_RangeScale As Double = Double.NaN

	Public Sub New(ByVal p_NumStdDeviations As Double)
		MyBase.New(True)
		m_NumStdDeviations = p_NumStdDeviations
	End Sub

	Public Sub New(ByVal p_NumStdDeviations As Double, ByVal p_Value As Double, ByVal p_ValueIsEstimated As Boolean, ByVal p_RangeScale As Double)
		MyBase.New(False)
		' The magnitude limit is inclusive, so -10 is accepted and 10.5 is rejected.
		If (Math.Abs(p_NumStdDeviations) > MAX_NUM_STD_DEVIATIONS) Then Throw New System.ArgumentOutOfRangeException("NumStdDeviations")
		m_NumStdDeviations = p_NumStdDeviations
		m_Value = p_Value
		m_ValueIsEstimated = p_ValueIsEstimated
		m_RangeScale = p_RangeScale
	End Sub

	Public ReadOnly Property NumStdDeviations() As Double
		Get
			Return m_NumStdDeviations
		End Get
	End Property

	Default Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
		Get
			' The multiple is inserted into the localized label using current-culture ToString.
			Dim l_Label As String = p_GraphContext.GetString("Statistic_DistributionMeanOffset_LabelText", m_NumStdDeviations.ToString)
			' A "+" is prepended to the whole label for zero and positive multiples.
			If (m_NumStdDeviations >= 0) Then l_Label = "+" & l_Label
			Return l_Label
		End Get
	End Property

	Public Overrides ReadOnly Property DefinitionString() As String
		Get
			' The invariant culture keeps the decimal point a period, so Val can read the string
			' back in any locale: 1.5 gives "MeanOffset(1.5)".
			Return "MeanOffset(" & m_NumStdDeviations.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
		End Get
	End Property

	Friend Overrides ReadOnly Property Redefinable() As Boolean
		Get
			Return DefinitionOnly
		End Get
	End Property

	Friend Overrides Sub Redefine(ByVal p_DefinitionString As String)
		If (Redefinable = False) Then Throw New System.InvalidOperationException("Statistic is not redefineable")

		If (p_DefinitionString.StartsWith("MeanOffset(") = False) Then Throw New System.ArgumentException("DefinitionString")
		If (p_DefinitionString.EndsWith(")") = False) Then Throw New System.ArgumentException("DefinitionString")
		' Eleven is the length of the "MeanOffset(" prefix.
		p_DefinitionString = p_DefinitionString.Remove(0, 11)
		p_DefinitionString = p_DefinitionString.TrimEnd(")"c)
		' Val stops at the first unreadable character, so "MeanOffset(-2)" gives -2 and
		' non-numeric content gives 0.
		m_NumStdDeviations = Val(p_DefinitionString)
	End Sub

	Friend Overrides Function IsCompatibleDefinition(ByVal p_DefinitionString As String) As Boolean
		If (p_DefinitionString.StartsWith("MeanOffset(") = False) Then Return False
		If (p_DefinitionString.EndsWith(")") = False) Then Return False
		' Only the prefix and suffix are checked.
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
			Return m_ValueIsEstimated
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
