' Builds a summary-statistics table on top of DXTable. The constructor counts the columns and
' fills width and cell-type arrays, then passes them to a base-class initializer. There are two
' fixed label columns, plus one column for each positive count of graphs, statistics, percentiles
' and functions. A header-only flag picks the simple header layout instead of the full summary
' layout.
Imports System.Drawing
Imports Galvator.DT.Core.Functions

Imports Galvator.DT.Reporting

Friend Class TableSummaryStatistics
    Inherits DXTable

#Region "Member Variables"

    ''' <summary>
    ''' These counts are stored exactly as the constructor receives them, including zero or negative
    ''' values.
    ''' </summary>
    Dim m_NumberOfGraphs As Integer
    Dim m_NumberOfStatistics As Integer
    Dim m_NumberOfPercentiles As Integer
    Dim m_NumberOfFunctions As Integer
    Dim m_NumberOfInputsOutputs As Integer
    ''' <summary>
    ''' This is set to the number of inputs or outputs plus one when the column arrays are built.
    ''' </summary>
    Dim numberOfDataRows As Integer
#End Region

#Region "Constructors and Initializers"

    ' CONSTRUCTOR
    ' Constructor for tables with graphs
    ' Param:    p_NumberOfInputsOutputs - Number of inputs or outputs along the row
    '           p_NumberOfGraphs - Number of graphs in each table
    '           p_NumberOfStatistics - Numbers on stats in each table
    '           p_NumberOfPercentiles - Number of percentiles in each table
    '           p_NumberOfFunctions - Numbers on functions in each table
    Public Sub New(ByVal p_NumberOfInputsOutputs As Integer, ByVal p_NumberOfGraphs As Integer, ByVal p_NumberOfStatistics As Integer, _
        ByVal p_NumberOfPercentiles As Integer, ByVal p_NumberOfFunctions As Integer, Optional ByVal p_HeaderOnly As Boolean = False, _
        Optional ByVal p_HasHeader As Boolean = True)
        MyBase.New(p_HasHeader)

        ' The count starts at two for the fixed label columns. For example, 1 graph, 3 statistics,
        ' 0 percentiles and 2 functions give 2 + 1 + 3 + 0 + 2 = 8.
        Dim totalNumberOfColumns As Integer = 2
        Dim columnTypeTable() As CellSubType = Nothing
        Dim columnTypeSubheader() As CellSubType = Nothing

        Me.m_NumberOfInputsOutputs = p_NumberOfInputsOutputs
        Me.m_NumberOfGraphs = p_NumberOfGraphs
        Me.m_NumberOfStatistics = p_NumberOfStatistics
        Me.m_NumberOfPercentiles = p_NumberOfPercentiles
        Me.m_NumberOfFunctions = p_NumberOfFunctions

        ' Only positive counts widen the table, so a zero or negative count adds no column. The
        ' raw counts still go to InitializeSummary below.
        If (Me.m_NumberOfGraphs > 0) Then totalNumberOfColumns += Me.m_NumberOfGraphs
        If (Me.m_NumberOfStatistics > 0) Then totalNumberOfColumns += Me.m_NumberOfStatistics
        If (Me.m_NumberOfPercentiles > 0) Then totalNumberOfColumns += Me.m_NumberOfPercentiles
        If (Me.m_NumberOfFunctions > 0) Then totalNumberOfColumns += Me.m_NumberOfFunctions
        ' This call must come first because it allocates both type arrays by reference. Without
        ' it, both arrays would reach the base initializer as Nothing.
        InitializeColumnWidths(p_NumberOfInputsOutputs, totalNumberOfColumns, columnTypeTable, columnTypeSubheader)

        If (p_HeaderOnly) Then
            MyBase.InitializeSimpleHeader(0, 1, 1, 1, totalNumberOfColumns, 250.0F, 70.0F, columnTypeTable, columnTypeSubheader)
        Else
            MyBase.InitializeSummary(p_NumberOfInputsOutputs, Me.m_NumberOfGraphs, Me.m_NumberOfStatistics, Me.m_NumberOfPercentiles, _
            Me.m_NumberOfFunctions, columnTypeTable, columnTypeSubheader)
        End If
    End Sub

    ' Initializes data and subheader columns
    Private Sub InitializeColumnWidths(ByVal p_NumberOfInputsOutputs As Integer, ByVal numberOfDataColumns As Integer, ByRef columnTypeTable() As CellSubType, ByRef columnTypeSubheader() As CellSubType)
        Dim dataColumns() As Single
        Dim subheaderColumns() As Single

        Me.numberOfDataRows = p_NumberOfInputsOutputs + 1
        ' ReDim takes an upper bound, so each array holds numberOfDataColumns + 1 elements. With 8
        ' columns, the indices run from 0 to 8.
        ReDim dataColumns(numberOfDataColumns)
        ReDim subheaderColumns(numberOfDataColumns)
        ReDim columnTypeTable(numberOfDataColumns)
        ReDim columnTypeSubheader(numberOfDataColumns)

        'First two columns are 52 and 48 wide
        dataColumns(0) = 52.0!
        subheaderColumns(0) = 52.0!
        dataColumns(1) = 48.0!
        subheaderColumns(1) = 48.0!

        Dim largeColumnWidth As Single = 75.0!

        Dim j As Integer
        ' Each column from index 2 up to the one below the upper bound gets a width of 75 and the
        ' Data type.
        For j = 2 To numberOfDataColumns - 1
            dataColumns(j) = largeColumnWidth
            subheaderColumns(j) = largeColumnWidth
            columnTypeTable(j) = CellSubType.Data
            columnTypeSubheader(j) = CellSubType.Data
        Next

        'Now the first, second, and third column in each row have to be of type text
        columnTypeTable(0) = CellSubType.Label
        columnTypeSubheader(0) = CellSubType.Label
        columnTypeTable(1) = CellSubType.Label
        columnTypeSubheader(1) = CellSubType.Label
        columnTypeTable(2) = CellSubType.Label
        columnTypeSubheader(2) = CellSubType.Label

        MyBase.DataColumnWidths = dataColumns
        MyBase.SubheaderColumnWidths = subheaderColumns
    End Sub

#End Region

End Class
