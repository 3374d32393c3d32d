''' <summary>
''' Represents a confidence interval around a distribution's mean in one of two forms. The
''' definition form holds only a confidence level and passes True to the base constructor. The
''' computed form also carries an interval half-width and a point estimate. Only the definition form
''' can be changed, because Redefinable returns the base DefinitionOnly flag: the ConfidenceLevel
''' setter, Redefine (which parses "MeanCI(&lt;percent&gt;)") and RedefineInteractively all throw
''' otherwise. Each value accessor calls CheckIfDefinitionOnly before reading the computed fields.
''' </summary>
Friend Class DistributionMeanConfIntervalStatistic
	Inherits Statistic

	'///////////////////////////////////////////////////////////////////////////////

	Private m_ConfidenceLevel As Double
	Private m_PointEstimate As Double
	Private m_IntervalHalfWidth As Double

	''' <summary>
	''' Definition-form constructor. The level is stored as a fraction, for example 0.95 for 95%,
	''' and no range check is applied here.
	''' </summary>
	Public Sub New(ByVal p_ConfidenceLevel As Double)
		MyBase.New(True)
		m_ConfidenceLevel = p_ConfidenceLevel
	End Sub

	''' <summary>
	''' Computed-form constructor. The half-width becomes Value, and the point estimate is used only
	''' as the scale argument when formatting.
	''' </summary>
	Public Sub New(ByVal p_ConfidenceLevel As Double, ByVal p_IntervalHalfWidth As Double, ByVal p_PointEstimate As Double)
		MyBase.New(False)
		m_ConfidenceLevel = p_ConfidenceLevel
		m_IntervalHalfWidth = p_IntervalHalfWidth
		m_PointEstimate = p_PointEstimate
	End Sub

	Default Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
		Get
			' The percentage is concatenated with current-culture formatting, so 0.95 gives "Mean
			' 95% CI".
			Return "Mean " & 100 * m_ConfidenceLevel & "% CI"
		End Get
	End Property

	Public Overrides ReadOnly Property DefinitionString() As String
		Get
			' The level is rounded to five decimals before scaling, to drop floating noise. Str
			' always writes a period and a leading space for positive numbers, which Trim removes,
			' so 0.975 becomes "MeanCI(97.5)".
			Return "MeanCI(" & Trim(Str(100 * Math.Round(m_ConfidenceLevel, 5))) & ")"
		End Get
	End Property

	Friend Overrides ReadOnly Property Redefinable() As Boolean
		Get
			Return DefinitionOnly
		End Get
	End Property

	Public Property ConfidenceLevel() As Double
		Get
			Return m_ConfidenceLevel
		End Get
		Set(ByVal value As Double)
			If (Redefinable = False) Then Throw New System.InvalidOperationException("Statistic is not redefineable")
			' The bounds are exclusive: both 0 and 1 are rejected.
			If (value <= 0) Or (value >= 1) Then Throw New System.ArgumentOutOfRangeException("PValue")
			m_ConfidenceLevel = value
		End Set
	End Property

	Friend Overrides Sub Redefine(ByVal p_DefinitionString As String)
		If (Redefinable = False) Then Throw New System.InvalidOperationException("Statistic is not redefineable")

		If (p_DefinitionString.StartsWith("MeanCI(") = False) Then Throw New System.ArgumentException("DefinitionString")
		If (p_DefinitionString.EndsWith(")") = False) Then Throw New System.ArgumentException("DefinitionString")
		' Seven is the length of the "MeanCI(" prefix.
		p_DefinitionString = p_DefinitionString.Remove(0, 7)
		p_DefinitionString = p_DefinitionString.TrimEnd(")"c)
		' Val reads the number with a period decimal separator and stops at the first character it
		' cannot read, so "MeanCI(95)" gives 0.95.
		m_ConfidenceLevel = Val(p_DefinitionString) / 100
	End Sub

	Friend Overrides Function RedefineInteractively(ByVal p_GraphContext As Graph) As Boolean
		If (Redefinable = False) Then Throw New System.InvalidOperationException("Statistic is not redefineable")
		If (p_GraphContext Is Nothing) Then Throw New System.ArgumentNullException("GraphContext")

		' The prompt is seeded with the current level as a percentage, such as "95%".
		Dim l_NewValue As String = (100 * m_ConfidenceLevel) & "%"
		Do
			l_NewValue = Core.WindowsUtil.InputBox(p_GraphContext.GetString("Statistic_ConfInterval_RedefinitionCaption"), p_GraphContext.GetString("Statistic_ConfInterval_RedefinitionCaption"), l_NewValue, p_GraphContext.AppContext.Language)
			' An empty reply returns False and leaves the level unchanged.
			If (l_NewValue = "") Then Return False
			If (l_NewValue.EndsWith("%")) Then l_NewValue = l_NewValue.Remove(l_NewValue.Length - 1)
			If (IsNumeric(l_NewValue)) Then
				Dim l_CandidateConfidenceLevel As Double = CDbl(l_NewValue) / 100
				' A non-numeric or out-of-range entry falls through and loops. The user is
				' prompted again with the rejected text as the default.
				If (l_CandidateConfidenceLevel > 0) And (l_CandidateConfidenceLevel < 1) Then
					m_ConfidenceLevel = l_CandidateConfidenceLevel
					Return True
				End If
			End If
		Loop
	End Function

	''' <summary>
	''' Only the prefix and closing parenthesis are checked; the number inside is not.
	''' </summary>
	Friend Overrides Function IsCompatibleDefinition(ByVal p_DefinitionString As String) As Boolean
		If (p_DefinitionString.StartsWith("MeanCI(") = False) Then Return False
		If (p_DefinitionString.EndsWith(")") = False) Then Return False
		Return True
	End Function

	Public Overrides ReadOnly Property Value() As Double
		Get
			CheckIfDefinitionOnly()
			' Value is the interval half-width, not the mean itself.
			Return m_IntervalHalfWidth
		End Get
	End Property

	Public Overrides ReadOnly Property ValueIsEstimated() As Boolean
		Get
			CheckIfDefinitionOnly()
			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional ByVal p_SuppressModifiers As Boolean = False) As String
		Get
			CheckIfDefinitionOnly()
			' The text is prefixed with "± ". The point estimate is passed as the scale for
			' choosing the number format.
			Return "± " & p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_IntervalHalfWidth, m_PointEstimate, "")
		End Get
	End Property

End Class
