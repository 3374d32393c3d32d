' Represents a Boolean row in a vertical grid that is tied to an Excel cell, and keeps its checked
' state locally. The grid reads and writes that state through GridValue. The constructor passes a
' Boolean unbound column type to the base, with the row never read-only, and sets up the inherited
' text manager for text, range and formula support on the same cell.
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil

Friend Class DistPanelCheckItem : Inherits DistPanelGridItem

	Public Sub New(p_Context as RiskContext,p_Cell As Microsoft.Office.Interop.Excel.Range, p_GridControl As DevExpress.XtraVerticalGrid.VGridControl,
	               p_InternalName As String, p_Caption As String,p_TooltipText As String,
	               p_CheckValue As Boolean, Optional p_CaptionHTML As String = Nothing)
		MyBase.New(p_Context,p_Cell,p_GridControl, p_InternalName, p_Caption, p_TooltipText,  DevExpress.Data.UnboundColumnType.Boolean, False,p_CaptionHTML)
		m_TextManager = New Galvator.DT.XLUtil.ExcelDisplayTextManager()
		m_TextManager.ConfigureTextField(p_Context)
		m_TextManager.ConfigureForExcelRangeSupport(p_Context,Nothing,False,False,True)
		m_TextManager.ConfigureForExcelFormulaSupport(p_Context, p_Cell)
		' This holds the initial state only; later grid edits replace it through the GridValue
		' setter.
		m_CheckValue = p_CheckValue
	End Sub

	Public Overrides ReadOnly Property RowEditorStyle As PalDistributionPanel.RowEditorStyle
		Get
			Return (PalDistributionPanel.RowEditorStyle.CheckEdit)
		End Get
	End Property

	Public ReadOnly Property CheckValue As Boolean
		Get
			Return (m_CheckValue)
		End Get
	End Property

	Public Overrides Property GridValue As Object
           Get
               Return (m_CheckValue)
           End Get
           Set(value As Object)
               ' CBool turns Nothing into False and throws on values it cannot convert, such as
               ' non-numeric text.
               m_CheckValue = CBool(value)
           End Set
	End Property

	Private m_CheckValue As Boolean

End Class 'DistPanelCheckItem
