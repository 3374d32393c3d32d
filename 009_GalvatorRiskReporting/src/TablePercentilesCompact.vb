' Builds a compact percentiles DXTable with a label column beside a value column, 13 data rows,
' one header row and one two-column subheader row. Constructors pick standard or wide sizes from
' the ReportTableFormat. The curve-count overload switches a wide table with several curves to a
' taller overlay layout, whose equal column widths come from GetColumnWidthsForOverlays.
Imports Galvator.DT.Reporting

Friend Class TablePercentilesCompact
	Inherits DXTable

#Region " Private members "

	Private m_ColumnWidths() As Single = {170.0F, 170.0F}
	Private m_SubheaderColumnWidths() As Single = {170.0F, 170.0F}
	''' <summary>
	''' In the wide layout each of the two columns takes the standard table width of 340, so
	''' together they fill the 680 wide table.
	''' </summary>
	Private m_ColumnWidthsWide() As Single = {c_StandardTableWidth, c_StandardTableWidth}
	Private m_SubheaderColumnWidthsWide() As Single = {c_StandardTableWidth, c_StandardTableWidth}
	Private m_ColumnTypeTable() As CellSubType = {CellSubType.Label, CellSubType.Data}
	Private m_ColumnTypeSubheader() As CellSubType = {CellSubType.Label, CellSubType.Data}

	Private Const c_StandardTableWidth As Single = 340.0F
	Private Const c_WideTableWidth As Single = 680.0F
	Private Const c_StandardTableHeight As Single = 250.0F
	Private Const c_TallTableHeight As Single = 375.0F

	Private Const c_HeaderRows As Integer = 1
	Private Const c_SubHeaderRows As Integer = 1
	Private Const c_HeaderRowColumns As Integer = 1
	Private Const c_SubHeaderRowColumns As Integer = 2
	Private Const c_DataRows As Integer = 13
	Private Const c_DataRowsTall As Integer = 20
	Private Const c_DataColumns As Integer = 2

#End Region

	Public Sub New()
		MyBase.New(True)

		DataColumnWidths = m_ColumnWidths
		SubheaderColumnWidths = m_SubheaderColumnWidths
		Initialize( _
		  c_DataRows, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, _
		  c_StandardTableWidth, c_StandardTableHeight, m_ColumnTypeTable, m_ColumnTypeSubheader)
	End Sub

	Public Sub New(ByVal p_TableFormat As ReportTableFormat)
		MyBase.New(True)

		Select Case p_TableFormat

			Case ReportTableFormat.Wide
				DataColumnWidths = m_ColumnWidthsWide 'Need per item widths so they can be adjusted when the columns are sized for labels
				SubheaderColumnWidths = m_SubheaderColumnWidthsWide 'Need per item widths so they can be adjusted when the columns are sized for labels
				Initialize( _
				  c_DataRows, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, _
				  c_WideTableWidth, c_StandardTableHeight, m_ColumnTypeTable, m_ColumnTypeSubheader)
			Case Else
				DataColumnWidths = m_ColumnWidths
				SubheaderColumnWidths = m_SubheaderColumnWidths
				Initialize( _
				  c_DataRows, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, _
				  c_StandardTableWidth, c_StandardTableHeight, m_ColumnTypeTable, m_ColumnTypeSubheader)
		End Select
	End Sub


	Public Sub New(ByVal p_TableFormat As ReportTableFormat, ByVal p_NumCurves As Integer)
		MyBase.New(True)

		Select Case p_TableFormat

			Case ReportTableFormat.Wide
				' One curve, or a count of zero or less, keeps the two-column wide layout; only
				' more than one curve adds columns.
				If p_NumCurves <= 1 Then
					DataColumnWidths = m_ColumnWidthsWide
					SubheaderColumnWidths = m_SubheaderColumnWidthsWide
					Initialize( _
					  c_DataRows, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, _
					  c_WideTableWidth, c_StandardTableHeight, m_ColumnTypeTable, m_ColumnTypeSubheader)
				Else
					' Each property is passed ByRef, so VB copies the newly built array back
					' through the property setter after the call returns.
					GetColumnWidthsForOverlays(p_NumCurves, c_WideTableWidth, DataColumnWidths)
					GetColumnWidthsForOverlays(p_NumCurves, c_WideTableWidth, SubheaderColumnWidths)
					' The overlay table has one label column plus one column per curve, 20 data
					' rows and a height of 375; for example 3 curves give 4 columns.
					Initialize( _
					  c_DataRowsTall, p_NumCurves + 1, c_HeaderRows, c_SubHeaderRows, p_NumCurves + 1, _
					  c_WideTableWidth, c_TallTableHeight, m_ColumnTypeTable, m_ColumnTypeSubheader)
				End If
			Case Else
				DataColumnWidths = m_ColumnWidths
				SubheaderColumnWidths = m_SubheaderColumnWidths
				Initialize( _
				  c_DataRows, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, _
				  c_StandardTableWidth, c_StandardTableHeight, m_ColumnTypeTable, m_ColumnTypeSubheader)
		End Select
	End Sub

	''' <summary>
	''' Splits the table width evenly over p_NumCurves + 1 columns; with 3 curves and a width of
	''' 680, each of the 4 entries is 170. The array is created afresh, so any earlier widths are
	''' replaced rather than resized.
	''' </summary>
	Private Sub GetColumnWidthsForOverlays(ByVal p_NumCurves As Integer, ByVal p_TableWidth As Single, ByRef p_Widths As Single())
		Dim l_Width As Single = p_TableWidth / (p_NumCurves + 1)
		p_Widths = New Single(p_NumCurves) {}
		For index As Integer = 0 To p_NumCurves
			p_Widths(index) = l_Width
		Next
	End Sub

End Class
