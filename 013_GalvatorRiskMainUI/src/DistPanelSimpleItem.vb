' Represents a string row in a vertical grid that is tied to an Excel cell, and keeps its display
' text and editor style locally. The grid reads and writes the text through GridValue.
' RowEditorStyle reports the style chosen at construction, which is None unless the caller passes
' one.
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil

Friend Class DistPanelSimpleItem : Inherits DistPanelGridItem

	Public Sub New(p_Context as RiskContext, p_Cell As Microsoft.Office.Interop.Excel.Range, p_GridControl As DevExpress.XtraVerticalGrid.VGridControl,
	               p_InternalName As String, p_Caption As String,p_TooltipText As String,
	               p_DisplayText As String, Optional p_RowEditorStyle As PalDistributionPanel.RowEditorStyle = PalDistributionPanel.RowEditorStyle.None,
                      Optional p_ReadOnly As Boolean = False, Optional p_CaptionHTML As String = Nothing)

		' Unlike the check item, read-only state is left to the caller, and the column type is
		' String.
		MyBase.New(p_Context,p_Cell,p_GridControl, p_InternalName, p_Caption, p_TooltipText, DevExpress.Data.UnboundColumnType.String, p_ReadOnly, p_CaptionHTML)
		m_DisplayText = p_DisplayText
		m_RowEditorStyle = p_RowEditorStyle
	End Sub

	Public Overrides ReadOnly Property RowEditorStyle As PalDistributionPanel.RowEditorStyle
		Get
			Return (m_RowEditorStyle)
		End Get
	End Property

	Public Overrides Property GridValue As Object
		Get
			Return (m_DisplayText)
		End Get
		Set(value As Object)
               m_DisplayText = CStr(value)
           End Set
	End Property

       Private m_RowEditorStyle As PalDistributionPanel.RowEditorStyle
	Private m_DisplayText As String
End Class 'DistPanelSimpleItem
