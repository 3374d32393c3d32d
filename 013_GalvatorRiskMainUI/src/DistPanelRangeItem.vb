Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI

''' <summary>
''' Keeps a FlexibleValue and its display text in step lazily. Each side has a dirty flag, and
''' whichever side was set last is the source that the other is rebuilt from on its next read.
''' </summary>
Friend Class DistPanelRangeItem
	Inherits DistPanelGridItem

#Region " Constructors "
	Public Sub New(p_Context As RiskContext, p_Cell As Microsoft.Office.Interop.Excel.Range, p_GridControl As DevExpress.XtraVerticalGrid.VGridControl, ByVal p_InternalName As String, p_Caption As String, p_TooltipText As String, p_FlexValue As FlexibleValue, Optional p_IsReadOnly As Boolean = False, Optional p_CaptionHTML As String = Nothing)
		MyBase.New(p_Context, p_Cell, p_GridControl, p_InternalName, p_Caption, p_TooltipText, DevExpress.Data.UnboundColumnType.String, p_IsReadOnly, p_CaptionHTML)

		m_TextManager = New ExcelDisplayTextManager
		' Unlike the combo item, only range support is set up, with ranges required.
		m_TextManager.ConfigureForExcelRangeSupport(p_Context, p_RangeRequired:=True)
		' The given value becomes the source, with the text marked dirty, so the text is only
		' built when GridValue is first read.
		m_FlexValue = p_FlexValue
		m_FlexValueIsDirty = False
		m_DisplayTextIsDirty = True
	End Sub     '--  Sub New
#End Region

#Region " Public Members "
	Public Overrides ReadOnly Property RowEditorStyle As PalDistributionPanel.RowEditorStyle
		Get
			Return PalDistributionPanel.RowEditorStyle.ExcelSelector
		End Get
	End Property        '--  RowEditorStyle

	Public Overrides Property GridValue As Object
		Get
			If m_DisplayTextIsDirty Then
				' A Nothing value gives Nothing text without calling the text manager.
				m_DisplayText = If(m_FlexValue Is Nothing, Nothing, m_TextManager.FlexibleValueToDisplayText(m_FlexValue))
				m_DisplayTextIsDirty = False
			End If
			Return m_DisplayText
		End Get
		Set(p_Value As Object)
			Dim s_Text As String = Trim(CStr(p_Value))
			' All input is treated as a reference, so A1:B5 becomes =A1:B5.
			If Not s_Text.StartsWith("=") Then
				s_Text = "=" & s_Text
			End If
			' Text that fails validation or equals the current text leaves the item unchanged.
			If m_TextManager.Validate(Caption, "", s_Text) AndAlso s_Text <> m_DisplayText Then
				m_DisplayText = s_Text
				m_DisplayTextIsDirty = False
				' The old value is dropped and flagged dirty, so the next FlexValue read parses
				' this new text instead of returning a value that no longer matches.
				m_FlexValue = Nothing
				m_FlexValueIsDirty = True
			End If
		End Set
	End Property        '--  GridValue

	Public Overrides Property FlexValue As FlexibleValue
		Get
			' If parsing throws, Nothing is returned and the dirty flag stays set, so each later
			' read tries the parse again.
			Try
				If m_FlexValueIsDirty Then
					m_FlexValue = m_TextManager.DisplayTextToFlexibleValue(m_DisplayText)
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
			' Setting the value directly makes it the source, so GridValue rebuilds the text from
			' it on the next read.
			m_DisplayTextIsDirty = True
		End Set
	End Property        '--  FlexValue

#End Region
End Class     ' DistPanelRangeItem
