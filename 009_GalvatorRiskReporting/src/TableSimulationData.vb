Imports DevExpress.XtraPrinting ' supplies TextAlignment
Imports Galvator.DT.Reporting  ' supplies CellType and CellSubType

Class TableSimulationData
    Inherits DXTable

    Public Const MAX_PREVIEW_DATA_ROWS As Integer = 30  ' max number of data rows that will be created
    '  when PreviewModeOn = True
    Public Const NUMBER_OF_DESCRIPTIVE_ROWS As Integer = 2 ' Name and Units
    Public Const NUMBER_OF_SUMMARY_ROWS As Integer = 2   ' Min and Max
    Public Const NUMBER_OF_GRAPH_ROWS As Integer = 1  ' Data and Pdf graphs go side-by-side in
    '   same row
    Public Const GRAPH_ROW_HEIGHT As Integer = 75
    Private m_NumberOfInputsOutputs As Integer

    Sub New(ByVal p_NumberOfInputsOutputs As Integer,
        ByVal p_IncludeSummaryRows As Boolean,
        ByVal p_PreviewModeOn As Boolean,
        ByVal p_MaxIterations As Integer,
        ByVal p_IncludeGraphs As Boolean)
        MyBase.New(True)
        ' Save the number of columns because most of the operations we do will depend on it
        m_NumberOfInputsOutputs = p_NumberOfInputsOutputs

        ' There needs to be a Name column and a Units column and then the column for each of the inputs
        ' or outputs
        Dim numColumns As Integer = p_NumberOfInputsOutputs + 1
        ' A VB array bound is the upper index, so each array has numColumns + 1 elements. The
        ' loop fills indices 0 to numColumns - 1 and leaves the last element at its default.
        Dim iDataColumnWidths(numColumns) As Single
        Dim iSubheaderColumnWidths(numColumns) As Single
        Dim iDataColumnTypes(numColumns) As CellSubType
        Dim iSubheaderColumnTypes(numColumns) As CellSubType

        ' Column 0 holds names and is 115 wide, and every other column is 95. For example, 4
        ' inputs give 115 + 4 * 95 = 495.
        iDataColumnWidths(0) = 115
        iSubheaderColumnWidths(0) = iDataColumnWidths(0)
        iDataColumnTypes(0) = CellSubType.Label
        iSubheaderColumnTypes(0) = CellSubType.Label

        ' Set the columns for the Inputs or Outputs
        For i As Integer = 1 To numColumns - 1
            iDataColumnWidths(i) = 95
            iSubheaderColumnWidths(i) = 95
            iDataColumnTypes(i) = CellSubType.Data
            iSubheaderColumnTypes(i) = CellSubType.Data
        Next i
        Me.DataColumnWidths = iDataColumnWidths
        Me.SubheaderColumnWidths = iSubheaderColumnWidths
        ' Figure out how many data rows can we fit on a page.  MAX_PREVIEW_DATA_ROWS is the
        ' maximum rows to fit on the page
        Dim maxDataRows As Integer = MAX_PREVIEW_DATA_ROWS
        ' Reserve a place for the summary rows
        If p_IncludeSummaryRows Then
            ' With summary rows and graphs both on, 30 - 2 - 1 * 4 leaves 24 data rows.
            maxDataRows -= NUMBER_OF_SUMMARY_ROWS
        End If
        ' Reserve a place for the graphs
        If p_IncludeGraphs Then maxDataRows -= NUMBER_OF_GRAPH_ROWS * 4
        ' p_MaxIterations is the maximum number of rows the table can fit.  If this number of rows
        ' is less than the maxDataRows calculated above, then use that number as the max data rows
        Dim actualMaxDataRows As Integer = Math.Min(maxDataRows, p_MaxIterations)

        ' The cap is applied whether or not preview mode is on. With 24 reserved rows and 10
        ' iterations, 10 rows are created. The subheader uses the same column count and the
        ' same types as the data.
        InitializeSimulationDataTable(numColumns, numColumns, iDataColumnTypes, iSubheaderColumnTypes,
             p_IncludeSummaryRows, p_PreviewModeOn, actualMaxDataRows, p_IncludeGraphs,
             NUMBER_OF_DESCRIPTIVE_ROWS, NUMBER_OF_SUMMARY_ROWS, NUMBER_OF_GRAPH_ROWS,
             GRAPH_ROW_HEIGHT)
    End Sub

End Class
