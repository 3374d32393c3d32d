''' <summary>
''' A Statistic whose label and value are fixed when it is built rather than computed from data: it
''' reports its internal name as its definition string and never marks its value as estimated.
''' SelectableStatCollection treats this type apart, recording it in its definition string only when
''' its selection differs from the default.
''' </summary>
Friend Class CustomStatistic : Inherits Statistic

	Private m_InternalName As String
	Private m_Label As String
	Private m_Value As Double
	Private m_FormattingStyle As NumberFormatUsage
	Private m_RangeScale As Double

	Public Sub New(p_InternalName As String, ByVal p_Label As String, Optional ByVal p_Value As Double = Double.NaN, Optional p_FormattingStyle As NumberFormatUsage = NumberFormatUsage.StatisticDimensionless, Optional p_RangeScale As Double = -1)
		MyBase.New(False)
		m_InternalName = p_InternalName
		m_Label = p_Label
		m_Value = p_Value
		m_FormattingStyle = p_FormattingStyle
		m_RangeScale = p_RangeScale
	End Sub

	Public ReadOnly Property InternalName() As String
		Get
			Return m_InternalName
		End Get
	End Property

	Public Overrides ReadOnly Property DefinitionString() As String
		Get
			Return m_InternalName
		End Get
	End Property

	Default Public Overrides ReadOnly Property LabelText(ByVal p_GraphContext As Graph) As String
		Get
			Return m_Label
		End Get
	End Property

	Public Overloads Overrides ReadOnly Property Value() As Double
		Get
			Return m_Value
		End Get
	End Property

	Public Overrides ReadOnly Property ValueIsEstimated() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overloads Overrides ReadOnly Property ValueText(ByVal p_GraphContext As Graph, Optional ByVal p_SuppressModifiers As Boolean = False) As String
		Get
			' The graph context is used only to pick the formatter for the stored style; the
			' stored range scale (-1 when omitted) is passed through, and p_SuppressModifiers has
			' no effect here.
			Return p_GraphContext.NumberFormatter(m_FormattingStyle).FormatValue(m_Value, m_RangeScale, "")
		End Get
	End Property

End Class
