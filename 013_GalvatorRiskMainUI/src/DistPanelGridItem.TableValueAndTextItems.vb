Option Explicit On
Imports DevExpress.XtraVerticalGrid
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Microsoft.Office.Interop

''' <summary>
''' Row for an array or table parameter; it always uses the table editor, whatever the text
''' holds.
''' </summary>
Friend Class DistPanelTableItem
	Inherits DistPanelGridItem

	Public Sub New(ByVal p_Context As RiskContext, ByVal p_Cell As Excel.Range, ByVal p_GridControl As VGridControl, ByVal p_InternalName As String, ByVal p_Caption As String, ByVal p_TooltipText As String, ByVal p_DateMode As Boolean, ByVal p_FlexValue As FlexibleValue, Optional ByVal p_IsReadOnly As Boolean = False, Optional ByVal p_CaptionHTML As String = Nothing)
		MyBase.New(p_Context, p_Cell, p_GridControl, p_InternalName, p_Caption, p_TooltipText, DevExpress.Data.UnboundColumnType.String, p_IsReadOnly, p_CaptionHTML)

		m_DateMode = p_DateMode

		'Create Display Text Manager
		m_TextManager = New ExcelDisplayTextManager()
		m_TextManager.ConfigureArrayField(p_Context, Nothing, p_DateMode)
		m_TextManager.ConfigureForExcelRangeSupport(p_Context, Nothing, False, False, True, True, 1, 1, False, False)
		m_TextManager.ConfigureForExcelFormulaSupport(p_Context, p_Cell)

		'Flex value
		m_FlexValue = p_FlexValue
		m_FlexValueIsDirty = False

		'Force regen of display text the first time it is requested
		m_DisplayTextIsDirty = True
	End Sub

	Public Overrides ReadOnly Property RowEditorStyle() As PalDistributionPanel.RowEditorStyle
		Get
			Return PalDistributionPanel.RowEditorStyle.TableEdit
		End Get
	End Property

	Public ReadOnly Property DateMode() As Boolean
		Get
			Return m_DateMode
		End Get
	End Property

	''' <summary>
	''' Display text and flex value are cached in each other's terms. Setting one marks the
	''' other dirty, so only one of them is stale at a time.
	''' </summary>
	Public Overrides Property GridValue() As Object
		Get
			If m_DisplayTextIsDirty Then
				If (m_FlexValue Is Nothing) Then
					m_DisplayText = Nothing
				Else
					m_DisplayText = m_TextManager.FlexibleValueToDisplayText(m_FlexValue)
				End If
				m_DisplayTextIsDirty = False
			End If

			Return m_DisplayText
		End Get
		Set(ByVal value As Object)
			Dim l_DisplayText As String = CStr(value)

			'Anything other than a function call should be treated as a value, not a reference
			If (l_DisplayText.StartsWith("=") = False) AndAlso (IsNumeric(l_DisplayText) = False) AndAlso (IsDate(l_DisplayText) = False) AndAlso (IsArray(l_DisplayText) = False) Then
				' Text that is not already a formula, number, date or parsable array gets a
				' leading "=" so that it is read as a formula or reference, not as literal
				' text.
				l_DisplayText = "=" & l_DisplayText
			End If

			'Any formula entered to a field must be syntactically correct
			If (l_DisplayText.StartsWith("=") = False) OrElse (TextIsValidFormulaSyntax(l_DisplayText) = True) Then
				'Only take action if the text value has changed
				If (l_DisplayText <> m_DisplayText) Then
					m_DisplayText = l_DisplayText

					'Force a regen of the flex value the next time it is requested
					m_FlexValue = Nothing
					m_FlexValueIsDirty = True
				End If
			End If
		End Set
	End Property

	''' <summary>
	''' True when the text manager can turn the text straight into a value, so the text needs no
	''' "=" prefix.
	''' </summary>
	Private Function IsArray(ByVal p_Text As String) As Boolean
		Return (m_TextManager.DisplayTextToFlexibleValue(p_Text) Is Nothing = False)
	End Function

	Public Overrides Property FlexValue() As FlexibleValue
		Get
			' On a failed parse the dirty flag stays set, so the next read tries again. The
			' caller gets Nothing.
			Try
				If (m_FlexValueIsDirty = True) Then
					m_FlexValue = m_TextManager.DisplayTextToFlexibleValue(m_DisplayText)
					m_FlexValueIsDirty = False
				End If

				Return m_FlexValue
			Catch
				Return Nothing
			End Try
		End Get
		Set(ByVal value As FlexibleValue)
			m_FlexValue = value
			m_FlexValueIsDirty = False

			'Force a regen of the display text the next time it is requested
			m_DisplayTextIsDirty = True
		End Set
	End Property

	Private m_DateMode As Boolean
End Class


''' <summary>
''' Row for a single number, whole number or date. It has a spinner that keeps within the
''' allowed limits.
''' </summary>
Friend Class DistPanelValueItem
	Inherits DistPanelGridItem

	Enum ValueType
		DoubleValue
		IntegerValue
		DateValue
	End Enum

	Public ReadOnly Property [Type]() As ValueType
		Get
			Return _Type
		End Get
	End Property

	''' <summary>
	''' Both limits are unbounded unless the caller sets them. Only the spinner enforces them.
	''' </summary>
	Public Property MinimumAllowedValue As DomainLimit = DomainLimit.NegativeInfinity()
	Public Property MaximumAllowedValue As DomainLimit = DomainLimit.PositiveInfinity()

	Public Sub New(ByVal p_Context As RiskContext, ByVal p_Cell As Excel.Range, ByVal p_GridControl As VGridControl, ByVal p_InternalName As String, ByVal p_Caption As String, ByVal p_TooltipText As String, ByVal p_ValueType As ValueType, Optional ByVal p_FlexValue As FlexibleValue = Nothing, Optional ByVal p_IsReadOnly As Boolean = False, Optional ByVal p_CaptionHTML As String = Nothing)
		MyBase.New(p_Context, p_Cell, p_GridControl, p_InternalName, p_Caption, p_TooltipText, DevExpress.Data.UnboundColumnType.String, p_IsReadOnly, p_CaptionHTML)

		_Type = p_ValueType

		If p_FlexValue IsNot Nothing AndAlso p_FlexValue.NumberFormattedAsPercentage = True Then
		End If

		'Create Display Text Manager
		m_TextManager = New ExcelDisplayTextManager()
		Select Case p_ValueType
			Case ValueType.DoubleValue
				' Percent input is accepted for doubles but not for whole numbers.
				m_TextManager.ConfigureDoubleField(p_Context, Nothing, TextManagerPercentSupport.AllowPercentDefaultNonPercent, Nothing, Nothing, False, False)
			Case ValueType.IntegerValue
				m_TextManager.ConfigureDoubleField(p_Context, Nothing, TextManagerPercentSupport.DisallowPercent, Nothing, Nothing, False, False)
			Case ValueType.DateValue
				m_TextManager.ConfigureDateField(p_Context, Nothing, Nothing, False, Nothing, False)
		End Select
		m_TextManager.ConfigureForExcelRangeSupport(p_Context, Nothing, False, False, True, True, 1, 1, False, False)
		m_TextManager.ConfigureForExcelFormulaSupport(p_Context, p_Cell)

		'Flex value
		m_FlexValue = p_FlexValue
		m_FlexValueIsDirty = False

		'Force regen of display text the first time it is requested
		m_DisplayTextIsDirty = True
	End Sub

	Public Overrides ReadOnly Property RowEditorStyle() As PalDistributionPanel.RowEditorStyle
		Get
			' Only plain numeric text gets the spinner editor. Formulas, references, dates and
			' empty text get the Excel range selector.
			If IsNumeric(m_DisplayText) = True Then
				Return PalDistributionPanel.RowEditorStyle.NumericParameter
			Else
				Return PalDistributionPanel.RowEditorStyle.ExcelSelector
			End If
		End Get
	End Property

	Public Overrides Property GridValue() As Object
		Get
			If m_DisplayTextIsDirty Then
				If (m_FlexValue Is Nothing) Then
					m_DisplayText = Nothing
				Else
					m_DisplayText = m_TextManager.FlexibleValueToDisplayText(m_FlexValue)
				End If
				m_DisplayTextIsDirty = False
			End If

			Return m_DisplayText
		End Get
		Set(ByVal value As Object)
			Dim l_DisplayText As String = Trim(CStr(value))
			' Clearing the field must not turn it into a bare "=".
			If String.IsNullOrEmpty(l_DisplayText) Then
				l_DisplayText = ""
			ElseIf (l_DisplayText.StartsWith("=") = False) AndAlso (IsNumeric(l_DisplayText) = False) AndAlso (IsDate(l_DisplayText) = False) AndAlso Not IsPercentageValue(l_DisplayText) Then
				' Percentages such as "5%" fail IsNumeric, so they are kept as values here and
				' not prefixed.
				l_DisplayText = "=" & l_DisplayText
			End If

			'Any formula entered to a field must be syntactically correct
			If (l_DisplayText.StartsWith("=") = False) OrElse (TextIsValidFormulaSyntax(l_DisplayText) = True) Then
				'Only take action if the text value has changed
				If (l_DisplayText <> m_DisplayText) Then
					m_DisplayText = l_DisplayText

					'Force a regen of the flex value the next time it is requested
					m_FlexValue = Nothing
					m_FlexValueIsDirty = True
				End If
			End If
		End Set
	End Property

	Private Function IsPercentageValue(ByVal p_Text As String) As Boolean
		If String.IsNullOrEmpty(p_Text) Then Return False

		p_Text = p_Text.Trim()

		' For example, "12.5%" becomes "12.5", which is numeric. A lone "%" becomes "", which
		' is not.
		If p_Text.EndsWith("%") = False Then Return False

		p_Text = StringUtil.RemoveTrailingString(p_Text, "%")

		Return IsNumeric(p_Text)
	End Function

	Public Overrides Property FlexValue() As FlexibleValue
		Get
			Try
				If (m_FlexValueIsDirty = True) Then
					m_FlexValue = m_TextManager.DisplayTextToFlexibleValue(m_DisplayText)
					m_FlexValueIsDirty = False
				End If

				Return m_FlexValue
			Catch
				Return Nothing
			End Try
		End Get
		Set(ByVal value As FlexibleValue)
			m_FlexValue = value
			m_FlexValueIsDirty = False

			'Force a regen of the display text the next time it is requested
			m_DisplayTextIsDirty = True
		End Set
	End Property

	Public Overrides Sub EditorActivated()
		' The step is fixed when editing starts, so spinning does not change its own step
		' size.
		m_SpinnerIncrement = DetermineSpinnerIncrement()
	End Sub

	Private Function DetermineSpinnerIncrement() As Double
		Try
			' This Case Else covers only DoubleValue. A 0 to 1 range steps by 0.01. Otherwise
			' the step is one power of ten below the value's order of magnitude, e.g. an order
			' of 2 gives 10.
			Select Case Type
				Case ValueType.IntegerValue
					Return 1

				Case ValueType.DateValue
					Return 1

				Case Else
					If MinimumAllowedValue.Value = 0.0 And MaximumAllowedValue.Value = 1.0 Then
						Return 0.01
					Else
						Dim lValue As Double = FlexValue.ValueAsDouble
						Return Math.Pow(10, DoubleUtil.OrderOfMagnitude(lValue) - 1)
					End If

			End Select

		Catch ex As Exception
			' Any failure, such as a missing value, gives a zero step, which turns the spinner
			' off.
			Return 0.0
		End Try
	End Function

	Public Sub ApplySpinnerIncrement(ByVal p_UporDown As Integer)
		Try
			' A zero step means the editor was never activated or no step could be found.
			If (m_SpinnerIncrement = 0) Then Exit Sub

			'Get initial value
			Dim lInitialValue As Double = FlexValue.ValueAsDouble

			'Round initial value based on spinner increment
			Dim lRoundedInitialValue As Double

			Select Case DoubleUtil.OrderOfMagnitude(m_SpinnerIncrement)

				Case Is > 0
					' Snap down to a multiple of the step, e.g. 247 with step 10 gives 240.
					lRoundedInitialValue = Int(lInitialValue / m_SpinnerIncrement) * m_SpinnerIncrement

				Case -15 To 0
					' Math.Round accepts only 0 to 15 decimals, so steps smaller than that are
					' left unrounded.
					lRoundedInitialValue = Math.Round(lInitialValue, -DoubleUtil.OrderOfMagnitude(m_SpinnerIncrement))

				Case Else
					lRoundedInitialValue = lInitialValue

			End Select

			'Increment the value
			Dim lNewValue As Double = lRoundedInitialValue + If(p_UporDown = 0, m_SpinnerIncrement, -m_SpinnerIncrement)

			'Check lower limit
			If lNewValue <= MinimumAllowedValue.Value Then
				' The new value is computed upward when p_UporDown is 0 and downward for any
				' other value. Reaching an exclusive limit, even exactly, drops the whole step
				' rather than clamping it.
				If (MinimumAllowedValue.Inclusive = True) Then
					lNewValue = MinimumAllowedValue.Value
				Else
					Exit Sub
				End If
			End If

			'Check upper limit
			If lNewValue >= MaximumAllowedValue.Value Then
				If (MaximumAllowedValue.Inclusive = True) Then
					lNewValue = MaximumAllowedValue.Value
				Else
					Exit Sub
				End If
			End If

			'Update
			FlexValue = New FlexibleValue(Context, lNewValue, False)

		Catch ex As Exception
		End Try
	End Sub

	Private _Type As ValueType
	Private m_SpinnerIncrement As Double = 0
End Class

''' <summary>
''' Unlike the other items, this one keeps display text current at all times. Its FlexValue
''' setter rebuilds the text at once, including in the constructor.
''' </summary>
Class DistPanelTextItem
	Inherits DistPanelGridItem

	Public Sub New(ByVal p_Context As RiskContext, ByVal p_Cell As Excel.Range, ByVal p_GridControl As VGridControl, ByVal p_RowEditorStyle As PalDistributionPanel.RowEditorStyle, ByVal p_InternalName As String, ByVal p_Caption As String, ByVal p_TooltipText As String, Optional ByVal p_FlexValue As FlexibleValue = Nothing, Optional ByVal p_DefaultValue As String = Nothing, Optional ByVal p_CaptionHTML As String = Nothing)
		MyBase.New(p_Context, p_Cell, p_GridControl, p_InternalName, p_Caption, p_TooltipText, DevExpress.Data.UnboundColumnType.String, False, p_CaptionHTML)

		'Remember the editor style
		m_RowEditorStyle = p_RowEditorStyle

		'Default value (for power users, same as value now)
		m_DefaultValue = p_DefaultValue

		'Create Display Text Manager
		m_TextManager = New ExcelDisplayTextManager()
		m_TextManager.ConfigureTextField(p_Context, "", True)
		m_TextManager.ConfigureForExcelRangeSupport(p_Context, Nothing, False, False, True, True, 1, 1, False, False)
		m_TextManager.ConfigureForExcelFormulaSupport(p_Context, p_Cell)

		'Flex value
		FlexValue = p_FlexValue
	End Sub

	Public Overrides ReadOnly Property RowEditorStyle() As PalDistributionPanel.RowEditorStyle
		Get
			Return m_RowEditorStyle
		End Get
	End Property

	Public Overrides Property GridValue() As Object
		Get
			'display text is always up to date
			Return m_DisplayText
		End Get
		Set(ByVal value As Object)
			' No "=" is added here, so plain typed text stays literal text.
			Dim l_DisplayText As String = CStr(value)

			'Any formula entered to a field must be syntactically correct
			If (l_DisplayText.StartsWith("=") = False) OrElse (TextIsValidFormulaSyntax(l_DisplayText) = True) Then
				'Only take action if the text value has changed
				If (l_DisplayText <> m_DisplayText) Then
					m_DisplayText = l_DisplayText

					'Force a regen of the flex value the next time it is requested
					m_FlexValue = Nothing
					m_FlexValueIsDirty = True
				End If
			End If
		End Set
	End Property

	Public Overrides Property FlexValue() As FlexibleValue
		Get
			Try
				If (m_FlexValueIsDirty = True) Then
					' Text equal to the default means "use the default", which is held as a
					' Nothing value.
					If (m_DisplayText IsNot Nothing AndAlso m_DefaultValue IsNot Nothing AndAlso m_DisplayText = m_DefaultValue) Then
						m_FlexValue = Nothing
					ElseIf ((String.IsNullOrWhiteSpace(m_DisplayText) AndAlso (m_DefaultValue IsNot Nothing))) Then
						m_DisplayText = m_DefaultValue
						m_FlexValue = Nothing
					Else
						m_FlexValue = m_TextManager.DisplayTextToFlexibleValue(m_DisplayText)
					End If
					m_FlexValueIsDirty = False
				End If

				Return m_FlexValue
			Catch ex As Exception
				Return Nothing
			End Try
		End Get
		Set(ByVal value As FlexibleValue)
			m_FlexValue = value
			m_FlexValueIsDirty = False

			If (m_FlexValue Is Nothing) Then
				' A Nothing value is shown as the default text, which may itself be Nothing.
				m_DisplayText = m_DefaultValue
			Else
				If (value Is Nothing) Then
					m_DisplayText = Nothing
				Else
					m_DisplayText = m_TextManager.FlexibleValueToDisplayText(value)
				End If
			End If
		End Set
	End Property

	'Configuration
	Private m_RowEditorStyle As PalDistributionPanel.RowEditorStyle
	Private m_DefaultValue As String
End Class
