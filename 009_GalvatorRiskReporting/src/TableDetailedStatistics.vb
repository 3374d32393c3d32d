' Lays out a detailed-statistics DXTable with one label column followed by one data column per
' input or output, every column 95 wide. It hands the graph, statistic, percentile and filter
' counts to the base InitializeDetails, which receives the same column count for both data and
' header rows.
Imports Galvator.DT.Reporting

Friend Class TableDetailedStatistics
	Inherits DXTable

#Region " Private members "

	Private m_NumberOfGraphs As Integer
	Private m_NumberOfStatistics As Integer
	Private m_NumberOfPercentiles As Integer
	Private m_NumberOfFilters As Integer
	Private m_NumberOfInputsOutputs As Integer

#End Region


	Public Sub New(ByVal p_NumberOfInputsOutputs As Integer, _
	ByVal p_NumberOfGraphs As Integer, _
	ByVal p_NumberOfStatistics As Integer, _
	ByVal p_NumberOfPercentiles As Integer, _
	ByVal p_NumberOfFilters As Integer)

		MyBase.New(True)

		m_NumberOfInputsOutputs = p_NumberOfInputsOutputs
		m_NumberOfGraphs = p_NumberOfGraphs
		m_NumberOfStatistics = p_NumberOfStatistics
		m_NumberOfPercentiles = p_NumberOfPercentiles
		m_NumberOfFilters = p_NumberOfFilters

		Dim l_NumberOfHeaderRows As Integer = 0
		If m_NumberOfGraphs > 0 Then
			l_NumberOfHeaderRows = l_NumberOfHeaderRows + m_NumberOfGraphs + 1
		End If
		If m_NumberOfStatistics > 0 Then
			l_NumberOfHeaderRows = l_NumberOfHeaderRows + m_NumberOfStatistics + 1
		End If
		If m_NumberOfPercentiles > 0 Then
			l_NumberOfHeaderRows = l_NumberOfHeaderRows + m_NumberOfPercentiles + 1
		End If
		If m_NumberOfFilters > 0 Then
			l_NumberOfHeaderRows = l_NumberOfHeaderRows + m_NumberOfFilters + 1
		End If

		' The extra column is the leading label column; for example 3 inputs or outputs give 4
		' columns, index 0 a label and indices 1 to 3 data.
		Dim l_NumberOfColumns As Integer = p_NumberOfInputsOutputs + 1
		' A VB array bound is its upper index, so these arrays hold l_NumberOfColumns + 1 entries;
		' the fill below reaches index l_NumberOfColumns - 1 and the final entry keeps its default
		' value.
		Dim l_ColumnWidths(l_NumberOfColumns) As Single
		Dim l_HeaderColumnWidths(l_NumberOfColumns) As Single
		Dim l_ColumnTypes(l_NumberOfColumns) As CellSubType
		Dim l_HeaderColumnTypes(l_NumberOfColumns) As CellSubType

		l_ColumnWidths(0) = 95.0F : l_HeaderColumnWidths(0) = 95.0F
		l_ColumnTypes(0) = CellSubType.Label
		l_HeaderColumnTypes(0) = CellSubType.Label

		For index As Integer = 1 To l_NumberOfColumns - 1
			l_ColumnWidths(index) = 95.0F : l_HeaderColumnWidths(index) = 95.0F
			l_ColumnTypes(index) = CellSubType.Data
			l_HeaderColumnTypes(index) = CellSubType.Data
		Next index

		Me.DataColumnWidths = l_ColumnWidths
		Me.SubheaderColumnWidths = l_HeaderColumnWidths

		Me.InitializeDetails(l_NumberOfColumns, l_NumberOfColumns, _
		  m_NumberOfGraphs, m_NumberOfStatistics, m_NumberOfPercentiles, m_NumberOfFilters, _
		  l_ColumnTypes, l_HeaderColumnTypes)
	End Sub

End Class
