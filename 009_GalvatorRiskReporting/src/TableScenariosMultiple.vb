' Builds wide DXTables listing inputs against scenarios, with three label columns (rank, cell
' reference, name) followed by data columns. The main constructor has InitializeScenariosTable
' compute the row and column counts, column types and widths. It then passes them to the base
' scenarios initializer, or to the scatters variant when requested. The parameterless constructor
' builds a fixed header layout with two data columns.
Imports Galvator.DT.Reporting
Imports Galvator.DT.Core

Friend Class TableScenariosMultiple
	Inherits DXTable

#Region " Private members "

	Private m_NumberOfInputs As Integer

	Private Const c_WideTableWidth As Single = 690.0F
	''' <summary>
	''' The three label widths add up to 510, which leaves 180 of the 690 table width: exactly one
	''' data column's width.
	''' </summary>
	Private Const c_RankWidthSingle As Single = 80.0F
	Private Const c_CellReferenceWidthSingle As Single = 150.0F
	Private Const c_NameWidthSingle As Single = 280.0F
	Private Const c_DataColumnWidth As Integer = 180

#End Region

	''' <summary>Initializes a table for inputs with multiple scenarios.</summary>
	''' <param name="p_NumberOfScenarios">Specifies the number of scenarios in the table.</param>
	''' <param name="p_NumberOfInputs">Specifies the number of inputs.</param>
	''' <param name="p_NumberOfExtraColumns">Specifies the number of columns other than the main one for every scenario.</param>
	''' <param name="p_HasHeader">Specifies if there is any header or not.</param>
	Public Sub New(ByVal p_NumberOfScenarios As Integer, _
	ByVal p_NumberOfInputs As Integer, ByVal p_NumberOfExtraColumns As Integer, ByVal p_HasHeader As Boolean, Optional ByVal p_IncludeScatters As Boolean = False)

		MyBase.New(p_HasHeader)

		Dim l_NumberOfDataRows As Integer = 0, l_NumberOfDataColumns As Integer = 0
		Dim l_ColumnTypeTable As CellSubType() = Nothing
		Dim l_ColumnTypeSubheader As CellSubType() = Nothing
		InitializeScenariosTable(p_NumberOfScenarios, p_NumberOfInputs, _
		  p_NumberOfExtraColumns, _
		  l_NumberOfDataRows, l_NumberOfDataColumns, l_ColumnTypeTable, l_ColumnTypeSubheader)
		' Both base initializers get the data column count and that count plus the three label
		' columns, one row per input and the 690 width.
		If Not p_IncludeScatters Then
       MyBase.InitializeScenariosMultiple(l_NumberOfDataColumns, l_NumberOfDataColumns + 3, l_NumberOfDataRows, _
         c_WideTableWidth, l_ColumnTypeTable, l_ColumnTypeSubheader)
     Else
			MyBase.InitializeScenariosScatters(l_NumberOfDataColumns, l_NumberOfDataColumns + 3, l_NumberOfDataRows, _
			  c_WideTableWidth, l_ColumnTypeTable, l_ColumnTypeSubheader)
     End If
   End Sub


	''' <summary>
	''' Fixed layout of three label columns and two data columns. The arrays have an upper bound of
	''' 5, so they hold six entries and the last one keeps its default.
	''' </summary>
	Public Sub New()
		MyBase.New(True)
		Dim l_ColumnWidthsWide As Single()
		Dim l_SubheaderColumnWidthsWide As Single()
		Dim l_ColumnTypeTable As CellSubType() = Nothing
		Dim l_ColumnTypeSubheader As CellSubType() = Nothing

		l_ColumnWidthsWide = New Single(5) {}
		l_SubheaderColumnWidthsWide = New Single(5) {}
		l_ColumnTypeTable = New CellSubType(5) {}
		l_ColumnTypeSubheader = New CellSubType(5) {}

		l_ColumnWidthsWide(0) = c_RankWidthSingle : l_SubheaderColumnWidthsWide(0) = c_RankWidthSingle
		l_ColumnTypeTable(0) = CellSubType.Label
		l_ColumnTypeSubheader(0) = CellSubType.Label

		l_ColumnWidthsWide(1) = c_CellReferenceWidthSingle : l_SubheaderColumnWidthsWide(1) = c_CellReferenceWidthSingle
		l_ColumnTypeTable(1) = CellSubType.Label
		l_ColumnTypeSubheader(1) = CellSubType.Label

		l_ColumnWidthsWide(2) = c_NameWidthSingle : l_SubheaderColumnWidthsWide(2) = c_NameWidthSingle
		l_ColumnTypeTable(2) = CellSubType.Label
		l_ColumnTypeSubheader(2) = CellSubType.Label

		For index As Integer = 0 To 1
			l_ColumnWidthsWide(index + 3) = c_DataColumnWidth : l_SubheaderColumnWidthsWide(index + 3) = c_DataColumnWidth
			l_ColumnTypeTable(index + 3) = CellSubType.Data
			l_ColumnTypeSubheader(index + 3) = CellSubType.Data
		Next

		DataColumnWidths = l_ColumnWidthsWide
		SubheaderColumnWidths = l_SubheaderColumnWidthsWide
		' Passes 5 columns and a height of 70 together with the per-column types; the widths were
		' assigned just before this call.
		InitializeSimpleHeader(0, 5, 1, 1, 5, c_WideTableWidth, 70.0F, l_ColumnTypeTable, l_ColumnTypeSubheader)
	End Sub

	''' <summary>
	''' Fills the ByRef counts and type arrays for the caller and sets the width properties itself,
	''' so everything is in place before the constructor calls the base initializer. Data columns
	''' are scenarios times (extra columns + 1): 2 scenarios with 1 extra column give 4, and the
	''' arrays get an upper bound of 8, nine entries, of which indices 0 to 6 are filled.
	''' </summary>
	Private Sub InitializeScenariosTable(ByVal p_NumberOfScenarios As Integer, _
	ByVal p_NumberOfInputs As Integer, ByVal p_NumberOfExtraColumns As Integer, _
	ByRef numberOfDataRows As Integer, _
	ByRef numberOfDataColumns As Integer, _
	ByRef columnTypeTable As CellSubType(), _
	ByRef columnTypeSubheader As CellSubType())

		Dim l_ColumnWidthsWide As Single()
		Dim l_SubheaderColumnWidthsWide As Single()

		m_NumberOfInputs = p_NumberOfInputs
		numberOfDataRows = p_NumberOfInputs
     ' Zero scenarios give zero data columns, so the loop below does nothing and only the three
     ' label columns are set.
     numberOfDataColumns = p_NumberOfScenarios * (p_NumberOfExtraColumns + 1)

     'Make sure all columns are listed in the column array
     If p_NumberOfExtraColumns = 0 Then
       ReDim l_ColumnWidthsWide(numberOfDataColumns + 4)
       ReDim l_SubheaderColumnWidthsWide(numberOfDataColumns + 4)
       ReDim columnTypeTable(numberOfDataColumns + 4)
       ReDim columnTypeSubheader(numberOfDataColumns + 4)
     Else
       ReDim l_ColumnWidthsWide(numberOfDataColumns + 4)
       ReDim l_SubheaderColumnWidthsWide(numberOfDataColumns + 4)
       ReDim columnTypeTable(numberOfDataColumns + 4)
       ReDim columnTypeSubheader(numberOfDataColumns + 4)
     End If



		l_ColumnWidthsWide(0) = c_RankWidthSingle : l_SubheaderColumnWidthsWide(0) = c_RankWidthSingle
		columnTypeTable(0) = CellSubType.Label
		columnTypeSubheader(0) = CellSubType.Label


		l_ColumnWidthsWide(1) = c_CellReferenceWidthSingle : l_SubheaderColumnWidthsWide(1) = c_CellReferenceWidthSingle
		columnTypeTable(1) = CellSubType.Label
		columnTypeSubheader(1) = CellSubType.Label

		l_ColumnWidthsWide(2) = c_NameWidthSingle : l_SubheaderColumnWidthsWide(2) = c_NameWidthSingle
     columnTypeTable(2) = CellSubType.Label
     columnTypeSubheader(2) = CellSubType.Label

		' Data columns start at index 3, right after the rank, cell reference and name columns.
		For index As Integer = 0 To numberOfDataColumns - 1
			l_ColumnWidthsWide(index + 3) = c_DataColumnWidth : l_SubheaderColumnWidthsWide(index + 3) = c_DataColumnWidth
			columnTypeTable(index + 3) = CellSubType.Data
			columnTypeSubheader(index + 3) = CellSubType.Data
		Next

		DataColumnWidths = l_ColumnWidthsWide
		SubheaderColumnWidths = l_SubheaderColumnWidthsWide
	End Sub

End Class
