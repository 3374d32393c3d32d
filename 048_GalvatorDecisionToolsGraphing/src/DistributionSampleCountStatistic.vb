''' <summary>
''' Represents a sample-count statistic that exists only as the definition "Cnt". It passes True to
''' the base constructor, stores no value, and answers NaN and "N/A" without calling
''' CheckIfDefinitionOnly.
''' </summary>
Friend Class DistributionSampleCountStatistic
	Inherits Statistic

	'///////////////////////////////////////////////////////////////////////////////

	Public Sub New()
		MyBase.New(True)
	End Sub

	Default Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
		Get
			Return p_GraphContext.GetString("Statistic_SampleCount_LabelText")
		End Get
	End Property

	Public Overrides ReadOnly Property DefinitionString() As String
		Get
			Return "Cnt"
		End Get
	End Property

	Public Overrides ReadOnly Property Value() As Double
		Get
			' No count is held in this class, so the value is NaN in every case.
			Return Double.NaN
		End Get
	End Property

	Public Overrides ReadOnly Property ValueIsEstimated() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional ByVal p_SuppressModifiers As Boolean = False) As String
		Get
			Return "N/A"
		End Get
	End Property
End Class
