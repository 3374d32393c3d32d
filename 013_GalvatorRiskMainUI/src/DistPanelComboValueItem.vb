' Grid row that shows a value as a combo choice but stores it as a FlexibleValue, which may also
' hold a number, date or Excel formula. Display text and the flexible value are kept side by side,
' each with a dirty flag. Setting one marks the other stale, and the stale one is rebuilt only
' when it is read. The text manager does the parsing and formatting between the two.
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI

Partial Friend Class DistPanelComboValueItem
	Inherits DistPanelGridItem

#Region " Constructors "
	''' <summary>
	''' Configured for numbers, ranges and formulas relative to p_Cell. Display text starts dirty,
	''' so the first GridValue read builds it from p_FlexValue.
	''' </summary>
	Public Sub New(p_Context As RiskContext, p_Cell As Microsoft.Office.Interop.Excel.Range, p_GridControl As DevExpress.XtraVerticalGrid.VGridControl, p_InternalName As String, p_Caption As String, p_TooltipText As String, p_RowEditorStyle As PalDistributionPanel.RowEditorStyle, p_ComboItems As String(), p_FlexValue As FlexibleValue, Optional p_IsReadOnly As Boolean = False, Optional p_CaptionHTML As String = Nothing)
		MyBase.New(p_Context, p_Cell, p_GridControl, p_InternalName, p_Caption, p_TooltipText, DevExpress.Data.UnboundColumnType.String, p_IsReadOnly, p_CaptionHTML)

		m_RowEditorStyle = p_RowEditorStyle
		m_ComboItems = p_ComboItems
		m_TextManager = New ExcelDisplayTextManager
		m_TextManager.ConfigureDoubleField(p_Context)
		m_TextManager.ConfigureForExcelRangeSupport(p_Context)
		m_TextManager.ConfigureForExcelFormulaSupport(p_Context, p_Cell)
		m_FlexValue = p_FlexValue
		m_FlexValueIsDirty = False
		m_DisplayTextIsDirty = True
	End Sub     '--  Sub New
#End Region

#Region " Public Members "
	Public Overrides ReadOnly Property RowEditorStyle As PalDistributionPanel.RowEditorStyle
		Get
			Return m_RowEditorStyle
		End Get
	End Property        '--  RowEditorStyle

	Public Overrides Property GridValue As Object
		Get
			If m_DisplayTextIsDirty Then
				m_DisplayText = If(m_FlexValue Is Nothing, Nothing, m_TextManager.FlexibleValueToDisplayText(m_FlexValue))
				' With items {"Low","High"}, a value displayed as "1" is shown as "High". A value
				' of "2" is out of range and is shown as is.
				If DT.Core.StringUtil.IsInteger(m_DisplayText, 0, m_ComboItems.Count - 1) Then
					m_DisplayText = m_ComboItems(CInt(m_DisplayText))
				End If

				m_DisplayTextIsDirty = False
			End If
			Return m_DisplayText
		End Get
		Set(p_Value As Object)
			Dim s_Text As String = Trim(CStr(p_Value))

			' Text such as "A1" that is not an item, number or date is treated as a formula and
			' becomes "=A1".
			If Not s_Text.StartsWith("=") AndAlso MatchingComboItem(s_Text) < 0 AndAlso Not IsNumeric(s_Text) AndAlso Not IsDate(s_Text) Then
				s_Text = "=" & s_Text
			End If

			If Not s_Text.StartsWith("=") Then
				' Changing the text drops the flexible value, so FlexValue reparses it on the next
				' read.
				If s_Text <> m_DisplayText OrElse m_DisplayTextIsDirty Then
					m_DisplayText = s_Text
					m_DisplayTextIsDirty = False
					m_FlexValue = Nothing
					m_FlexValueIsDirty = True
				End If
			ElseIf TextIsValidFormulaSyntax(s_Text) Then
				' Only reached for valid formula syntax; formula text that fails the check leaves
				' both representations unchanged.
				If s_Text <> m_DisplayText OrElse m_DisplayTextIsDirty Then
					m_DisplayText = s_Text
					m_DisplayTextIsDirty = False
					m_FlexValue = Nothing
					m_FlexValueIsDirty = True
				End If
			End If
		End Set
	End Property        '--  GridValue

	Public Overrides Property FlexValue As FlexibleValue
		Get
			Try
				If m_FlexValueIsDirty Then
					Dim s_CurrentFlexInput As String = m_DisplayText
           ' The match ignores case, so "high" maps to item 1 and is parsed as "1", reversing what
           ' the GridValue getter does.
           Dim s_MatchingItemIndex As Integer = Me.MatchingComboItem(s_CurrentFlexInput)
           If s_MatchingItemIndex >= 0 Then
						s_CurrentFlexInput = CStr(s_MatchingItemIndex)
           End If
           m_FlexValue = m_TextManager.DisplayTextToFlexibleValue(s_CurrentFlexInput)
           m_FlexValueIsDirty = False
         End If
				Return m_FlexValue
			Catch
				Return Nothing
			End Try
		End Get
		Set(p_FlexValue As FlexibleValue)
			m_FlexValue = p_FlexValue
			m_FlexValueIsDirty = False
			m_DisplayTextIsDirty = True
		End Set
	End Property        '--  FlexValue

#End Region

#Region " Friend Members "
	Friend Property ComboItems As String()
		Get
			Return m_ComboItems
		End Get
		Set(p_Value As String())
			m_ComboItems = p_Value
		End Set
	End Property        '--  ComboItems
#End Region

#Region " Implementation Members "

	''' <summary>
	''' Index of the first item equal to p_Text ignoring case, or -1 when none matches.
	''' </summary>
	Private Function MatchingComboItem(p_Text As String) As Integer
		For i As Integer = 0 To m_ComboItems.Count - 1
			If StrComp(p_Text, m_ComboItems(i), CompareMethod.Text) = 0 Then
				Return i
			End If
		Next
		Return -1
	End Function
#End Region

	Private m_RowEditorStyle As PalDistributionPanel.RowEditorStyle
	Private m_ComboItems As String()
End Class     ' DistPanelComboValueItem
