''' <summary>
''' Pairs a value of type X with display text that ToString returns, so list controls show the text
''' while Value gives the underlying value.
''' </summary>
Public Class EnumComboItem(Of X)

	Private m_Value As X
	Private m_DisplayText As String

	Public Sub New(ByVal p_Value As X, ByVal p_DisplayText As String)
		m_Value = p_Value
		m_DisplayText = p_DisplayText
	End Sub

	Public ReadOnly Property Value As X
		Get
			Return m_Value
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return m_DisplayText
	End Function

End Class
