Imports System.Drawing
Imports System.Drawing.Printing
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports System.Windows.Forms
Imports System.Linq

''' <summary>
''' An XRTable whose Initialize methods append header, subheader and data rows. Rows are only ever
''' added, never cleared, so a second Initialize call on the same table stacks more rows below the
''' first set. Set the width arrays before calling an Initialize method that reads them.
''' </summary>
Public Class DXTable
    Inherits XRTable

#Region "Private Member variables"
    ' Summary
    Private m_HeaderRowColumns As Integer
    Private m_SubHeaderRowColumns As Integer
    Private m_DataColumns As Integer
    Private m_DataColumnWidth As Single()
    Private m_HeaderColumnWidth As Single()
    Private m_SubheaderColumnWidth As Single()

    ' Scatter Details
    Private m_Tableheight As Single
#End Region

    Public Sub New(Optional p_HasHeader As Boolean = True)
        Me.HasHeader = p_HasHeader
    End Sub


#Region "Public Properties "
    ''' <summary>
    ''' When False, every builder except InitializeSimpleHeader skips the header and subheader rows.
    ''' The fixed table heights still count those rows.
    ''' </summary>
    Public Property HasHeader As Boolean

    Public Property DataColumnWidths() As Single()
        Get
            Return m_DataColumnWidth
        End Get
        Set(ByVal value As Single())
            ' The values are copied, so later changes to the caller's array do not reach the
            ' table. The getter, however, returns the stored array itself. An empty array means no
            ' data cell is given a width.
            ReDim m_DataColumnWidth(value.Length - 1)
            value.CopyTo(m_DataColumnWidth, 0)
        End Set
    End Property

    Public Property HeaderColumnWidths() As Single()
        Get
            Return m_HeaderColumnWidth
        End Get
        Set(ByVal value As Single())
            ' Copied in the same way as DataColumnWidths.
            ReDim m_HeaderColumnWidth(value.Length - 1)
            value.CopyTo(m_HeaderColumnWidth, 0)
        End Set
    End Property

    Public Property SubheaderColumnWidths() As Single()
        Get
            Return m_SubheaderColumnWidth
        End Get
        Set(ByVal value As Single())
            ' Copied in the same way as DataColumnWidths. The array length bounds which subheader
            ' columns get a width.
            ReDim m_SubheaderColumnWidth(value.Length - 1)
            value.CopyTo(m_SubheaderColumnWidth, 0)
        End Set
    End Property
#End Region

#Region "Public - Initialization functions"
    'Initialisation function for Summary Details report
    Public Sub Initialize(pDataRows As Integer, pDataColumns As Integer, ByVal pHeaderRows As Integer,
                          pSubHeaderRows As Integer, pSubHeaderColumns As Integer, ByVal pWidthF As Single,
                          ByVal pHeightF As Single, ByVal m_ColumnTypeTable() As CellSubType,
                          ByVal m_ColumnTypeSubheader() As CellSubType)


        ' Set the size
        SizeF = New SizeF(pWidthF, pHeightF)

        ' Suspend updates
        BeginInit()

        ' Define borders
        BorderWidth = 1.0F
        Borders = BorderSide.Top Or BorderSide.Bottom

        ' Create the header rows

        If Me.HasHeader = True Then
            ' Header rows go in before the data rows. Both column type arrays need an entry per
            ' column, or indexing throws.
            IncludeTableHeader(pSubHeaderColumns, m_ColumnTypeSubheader, pHeaderRows, pSubHeaderRows)
        End If

        ' Create a set of empty rows and cells - one for each table row
        For i As Integer = 0 To pDataRows - 1

            ' Create the row
            Dim r As New XRTableRow()
            Rows.Add(r)

            ' Add cells to the row
            For j As Integer = 0 To pDataColumns - 1

                ' Create a new cell
                Dim c As New DXCell(CellType.Table)
                c.SetAlignment(m_ColumnTypeTable(j))
                If (ValidColumnWidth(j)) Then c.WidthF = m_DataColumnWidth(j)
                ' Cells are fixed to a single line with ellipsis trimming, so long text is cut off
                ' instead of making the row taller.
                c.textTrimming = StringTrimming.EllipsisCharacter
                c.Multiline = False
                c.WordWrap = False
                c.CanGrow = False
                ' Add it to the row
                r.Cells.Add(c)

            Next j
        Next i

        CanGrow = False

        ' Resume updates
        EndInit()

    End Sub

    'Initialisation function for Details report
    Public Sub InitializeDetails(ByVal pDataColumns As Integer, pSubHeaderColumns As Integer,
        ByVal p_NumberOfGraphs As Integer, ByVal p_NumberOfStatistics As Integer,
        ByVal p_NumberOfPercentiles As Integer, ByVal p_NumberOfFilters As Integer,
        ByVal p_ColumnTypeTable() As CellSubType, ByVal p_ColumnTypeSubheader() As CellSubType)

        'Section headers are the Graph, Statistics, Percentile and Sensitivity details

        Dim c_HeaderRows As Integer = 2
        ' Get the number of section header rows (note, need to have a basic return if the data sets are empty!)
        Dim c_SectionRows() As Integer = {2, 12, 18}

        ' Get the number of static header rows (title statistics, statistics, sensitivities)
        Dim c_StaticSummaryRows As Integer = 3

        'Calculate the total number of section rows dynamically
        Dim c_NumberSectionHeaders As Integer = 0
        Dim c_GraphHeader As Integer = p_NumberOfGraphs
        Dim c_StatsHeader As Integer = p_NumberOfStatistics
        Dim c_PercentilesHeader As Integer = p_NumberOfPercentiles
        Dim c_SensitivitiesHeader As Integer = p_NumberOfFilters
        Dim c_Graphs As Integer = c_GraphHeader

        ' Each section row sits just after the rows of the section before it. With 3 graphs, 5
        ' statistics and 4 percentiles the section rows are 5, 11 and 16. An empty section keeps
        ' its default index (2, 12 or 18), and the later indexes are built from that value.
        If p_NumberOfGraphs > 0 Then
            c_Graphs += 1
            c_NumberSectionHeaders += 1
            c_SectionRows(0) += p_NumberOfGraphs
        End If

        Dim c_Stats As Integer = c_StatsHeader
        If p_NumberOfStatistics > 0 Then
            c_Stats += 1
            c_NumberSectionHeaders += 1
            c_SectionRows(1) = c_SectionRows(0) + p_NumberOfStatistics + 1
        End If

        Dim c_Percentiles As Integer = c_PercentilesHeader
        If p_NumberOfPercentiles > 0 Then
            c_Percentiles += 1
            c_NumberSectionHeaders += 1
            c_SectionRows(2) = c_SectionRows(1) + p_NumberOfPercentiles + 1
        End If

        Dim c_Sensitivities As Integer = c_SensitivitiesHeader
        If p_NumberOfFilters > 0 Then
            c_Sensitivities += 1
            c_NumberSectionHeaders += 1
        End If

        ' Calculate the number of actual data rows
        Dim c_TotalRows As Integer = p_NumberOfGraphs + p_NumberOfStatistics + p_NumberOfPercentiles + p_NumberOfFilters + c_HeaderRows + c_StaticSummaryRows


        ' Set the size
        BeginInit()
        ' The width allows 95 per column, so 6 columns give 570. The height is fixed at 700
        ' whatever the row count.
        SizeF = New SizeF(pDataColumns * 95, 700)

        ' Define borders
        BorderWidth = 1.0F
        Borders = BorderSide.Top Or BorderSide.Bottom


        ' Create the header rows
        If Me.HasHeader = True Then
            IncludeTableHeader(pSubHeaderColumns, p_ColumnTypeSubheader, 1, 1)
        End If


        ' Create a set of empty rows and cells - one for each table row
        Dim r As XRTableRow
        Dim c As DXCell
        ' There is one row per graph, statistic, percentile and filter, plus 2 header and 3 static
        ' rows. For example, 3, 5, 4 and 2 give 19 rows.
        For i As Integer = 0 To c_TotalRows - 1
            ' Create the row
            r = New XRTableRow()
            Rows.Add(r)

            ' Row 1 is made 100 high only when there is at least one graph.
            If i = 1 And c_Graphs > 0 Then

                r.HeightF = 100
            End If
            ' Add cells to the row
            For j As Integer = 0 To pDataColumns - 1

                ' i counts only the rows made in this loop, which come after the header rows added
                ' above. Section rows, and the first column of every row, use subheader cells.
                If c_SectionRows.Contains(i) OrElse j = 0 Then
                    ' Create a new cell
                    c = New DXCell(CellType.SubHeader)
                    ' The borders close the subheader cells into one band: the first cell gets the
                    ' left edge, the last the right edge, and middle cells only top and bottom.
                    ' With a single column, that cell takes the last-column branch and so has no
                    ' left edge.
                    If j > 0 And j < pDataColumns - 1 Then
                        c.Borders = BorderSide.Top Or BorderSide.Bottom
                    ElseIf j = pDataColumns - 1 Then
                        c.Borders = BorderSide.Top Or BorderSide.Right Or BorderSide.Bottom
                    ElseIf j = 0 Then
                        c.Borders = BorderSide.Left Or BorderSide.Top Or BorderSide.Bottom
                    End If

                Else
                    c = New DXCell(CellType.Table)
                End If
                c.SetAlignment(p_ColumnTypeTable(j))
                If (ValidColumnWidth(j)) Then c.WidthF = m_DataColumnWidth(j)
                c.KeepTogether = True
                ' Add it to the row
                r.Cells.Add(c)

            Next j
        Next i

        ' Resume updates
        EndInit()
    End Sub


    'Initialisation function for Summary report
    Public Sub InitializeSummary(ByVal p_DataRows As Integer, ByVal p_NumberOfGraphs As Integer,
        ByVal p_NumberOfStatistics As Integer, ByVal p_NumberOfPercentiles As Integer,
        ByVal p_NumberOfFunctions As Integer, ByVal p_ColumnTypeTable() As CellSubType,
        ByVal p_ColumnTypeSubheader() As CellSubType)

        ' Only show graphs at summary if they are not within logical borders
        ' Otherwise the row height is stretched
        Dim _GraphRowHeight As Single

        ' The row height also feeds the table size below. With 2 fixed, 3 graph, 4 statistic and 2
        ' function columns (11 in all) and 10 data rows, the table is 9 * 75 + 2 * 50 = 775 wide
        ' and 80 + 45 * 10 = 530 high.
        If p_NumberOfGraphs > 0 Then
            _GraphRowHeight = 45
        Else
            _GraphRowHeight = 20
        End If

        Dim c_SectionHeaders As Integer = 0
        Dim c_NumberGraphs As Integer = p_NumberOfGraphs
        Dim c_NumberStats As Integer = p_NumberOfStatistics
        Dim c_NumberPercentiles As Integer = p_NumberOfPercentiles
        Dim c_NumberFunctions As Integer = p_NumberOfFunctions

        ' Number of fixed columns
        Dim C_FixedColumns As Integer = 2

        Dim c_GraphColumns As Integer = c_NumberGraphs
        If p_NumberOfGraphs > 0 Then
            c_GraphColumns = c_GraphColumns
            c_SectionHeaders += 1
        End If

        Dim c_StatsColumns As Integer = c_NumberStats
        If p_NumberOfStatistics > 0 Then
            c_StatsColumns = c_StatsColumns
            c_SectionHeaders += 1
        End If

        Dim c_PercentilesColumns As Integer = c_NumberPercentiles
        If p_NumberOfPercentiles > 0 Then
            c_PercentilesColumns = c_PercentilesColumns
            c_SectionHeaders += 1
        End If

        Dim c_FunctionColumns As Integer = c_NumberFunctions
        If p_NumberOfFunctions > 0 Then
            c_FunctionColumns = c_FunctionColumns
            c_SectionHeaders += 1
        End If

        'Calculate the total Columns
        Dim c_TotalColumns As Integer = C_FixedColumns + c_GraphColumns + c_StatsColumns + c_PercentilesColumns + c_FunctionColumns

        'Calculate the data rows
        Dim c_DataRows As Integer = p_DataRows

        ' Set the size
        SizeF = New SizeF((c_TotalColumns - C_FixedColumns) * 75 + (C_FixedColumns * 50), 80 + (_GraphRowHeight * c_DataRows))

        ' Suspend updates
        BeginInit()

        ' Define borders
        BorderWidth = 1.0F
        Borders = BorderSide.Top Or BorderSide.Bottom


        ' Create the header rows
        If Me.HasHeader = True Then
            ' The subheader row gets c_TotalColumns cells, fixed columns included, so both column
            ' type arrays need at least that many entries.
            IncludeTableHeader(c_TotalColumns, p_ColumnTypeSubheader, 1, 1)
        End If

        ' Create a set of empty rows and cells - one for each table row
        For i As Integer = 0 To c_DataRows - 1

            ' Create the row
            Dim r As New XRTableRow()
            Rows.Add(r)
            ' 45 matches the graph row height used for the table size. Without graphs, rows keep
            ' their unassigned height.
            If p_NumberOfGraphs > 0 Then
                r.HeightF = 45
            End If
            ' Add cells to the row
            For j As Integer = 0 To c_TotalColumns - 1
                ' Create a new cell
                Dim c As New DXCell(CellType.Table)
                c.SetAlignment(p_ColumnTypeTable(j))
                If (ValidColumnWidth(j)) Then c.WidthF = m_DataColumnWidth(j)

                c.WordWrap = True
                c.Multiline = False
                c.CanGrow = False

                c.textTrimming = StringTrimming.EllipsisCharacter
                ' Add it to the row
                r.Cells.Add(c)
            Next j
        Next i

        ' Resume updates
        EndInit()

    End Sub
#End Region

#Region "Public - Simulation Variable Analysis report"
    Public Sub InitializeSensitivityMultiple(ByVal p_SubHeaderColumns As Integer,
                                             p_NumberOfDataRows As Integer, p_TableWidth As Single,
                                             p_ColumnTypeTable() As CellSubType,
                                             p_ColumnTypeSubheader() As CellSubType)

        ' Determine number of data table rows
        Dim c_DataRows As Integer

        ' The two extra rows in the height allow for the header and subheader rows. For example, 8
        ' data rows give (8 + 2) * 20 = 200.
        c_DataRows = p_NumberOfDataRows

        ' Set the size
        SizeF = New SizeF(p_TableWidth, (p_NumberOfDataRows + 2) * 20)

        ' Suspend updates
        BeginInit()

        ' Define borders
        BorderWidth = 1.0F
        Borders = BorderSide.Top Or BorderSide.Bottom

        If Me.HasHeader = True Then
            IncludeTableHeader(p_SubHeaderColumns, p_ColumnTypeSubheader, 1, 1)
        End If


        ' Create a set of empty rows and cells - one for each table row
        For i As Integer = 0 To c_DataRows - 1

            ' Create the row
            Dim r As New XRTableRow()
            Rows.Add(r)

            ' Add cells to the row
            For j As Integer = 0 To p_SubHeaderColumns - 1

                ' Create a new cell
                Dim c As New DXCell(CellType.Table)
                c.SetAlignment(p_ColumnTypeTable(j))

                If (ValidColumnWidth(j)) Then c.WidthF = m_DataColumnWidth(j)
                ' Add it to the row
                r.Cells.Add(c)
            Next j

        Next i

        ' Resume updates
        EndInit()
    End Sub

    Public Sub InitializeSensitivityScatters(ByVal p_DataColumns As Integer, p_SubHeaderColumns As Integer,
           p_NumberOfDataRows As Integer, p_TableWidth As Single,
           p_ColumnTypeTable() As CellSubType, p_ColumnTypeSubheader() As CellSubType)

        ' Determine number of data table rows
        Dim c_DataRows As Integer
        c_DataRows = p_NumberOfDataRows

        ' Set the size
        SizeF = New SizeF(p_TableWidth, (p_NumberOfDataRows + 2) * 50)

        ' Suspend updates
        BeginInit()

        ' Define borders
        BorderWidth = 1.0F
        Borders = BorderSide.Top Or BorderSide.Bottom

        ' Create the header rows
        If Me.HasHeader = True Then
            ' The subheader row gets one more cell than each data row, so p_ColumnTypeSubheader
            ' needs p_SubHeaderColumns + 1 entries while p_ColumnTypeTable needs
            ' p_SubHeaderColumns.
            IncludeTableHeader(p_SubHeaderColumns + 1, p_ColumnTypeSubheader, 1, 1)
        End If


        ' Create a set of empty rows and cells - one for each table row
        For i As Integer = 0 To c_DataRows - 1

            ' Create the row
            Dim r As New XRTableRow()
            Rows.Add(r)
            ' 50 per row matches the (rows + 2) * 50 table height, so 8 rows give 500.
            r.HeightF = 50

            ' Add cells to the row
            For j As Integer = 0 To p_SubHeaderColumns - 1

                ' Create a new cell
                Dim c As New DXCell(CellType.Table)
                c.SetAlignment(p_ColumnTypeTable(j))

                If (ValidColumnWidth(j)) Then c.WidthF = m_DataColumnWidth(j)

                ' Add it to the row
                r.Cells.Add(c)
            Next j

        Next i

        ' Resume updates
        EndInit()
    End Sub

    Public Sub InitializeScenariosMultiple(ByVal p_DataColumns As Integer,
                                           ByVal p_SubHeaderColumns As Integer,
                                           p_NumberOfDataRows As Integer, p_TableWidth As Single,
                                           p_ColumnTypeTable() As CellSubType,
                                           p_ColumnTypeSubheader() As CellSubType)

        ' Determine number of data table rows
        Dim c_DataRows As Integer

        ' This uses the same sizing as the sensitivity table: (rows + 2) * 20.
        c_DataRows = p_NumberOfDataRows

        ' Set the size
        SizeF = New SizeF(p_TableWidth, (p_NumberOfDataRows + 2) * 20)
        ' Suspend updates
        BeginInit()

        ' Define borders
        BorderWidth = 1.0F
        Borders = BorderSide.Top Or BorderSide.Bottom


        ' Create the header rows
        If Me.HasHeader = True Then
            IncludeTableHeader(p_SubHeaderColumns, p_ColumnTypeSubheader, 1, 1)
        End If


        ' Create a set of empty rows and cells - one for each table row
        For i As Integer = 0 To c_DataRows - 1
            ' Create the row
            Dim r As New XRTableRow()
            Rows.Add(r)

            ' Add cells to the row
            For j As Integer = 0 To p_SubHeaderColumns - 1

                ' Create a new cell
                Dim c As New DXCell(CellType.Table)
                c.SetAlignment(p_ColumnTypeTable(j))
                If (ValidColumnWidth(j)) Then c.WidthF = m_DataColumnWidth(j)

                c.WordWrap = True
                c.Multiline = False
                c.CanGrow = False

                c.textTrimming = StringTrimming.EllipsisCharacter

                ' Add it to the row
                r.Cells.Add(c)

            Next j

        Next i

        ' Resume updates
        EndInit()
    End Sub

    Public Sub InitializeScenariosScatters(ByVal p_DataColumns As Integer,
                                      ByVal p_SubHeaderColumns As Integer,
                                      p_NumberOfDataRows As Integer, p_TableWidth As Single,
                                      p_ColumnTypeTable() As CellSubType,
                                      p_ColumnTypeSubheader() As CellSubType)

        ' Determine number of data table rows
        Dim c_DataRows As Integer

        c_DataRows = p_NumberOfDataRows

        ' Set the size
        SizeF = New SizeF(p_TableWidth, (p_NumberOfDataRows + 2) * 45)


        ' Suspend updates
        BeginInit()


        ' Define borders
        BorderWidth = 1.0F
        Borders = BorderSide.Top Or BorderSide.Bottom


        ' Create the header rows
        If Me.HasHeader = True Then
            IncludeTableHeader(p_SubHeaderColumns, p_ColumnTypeSubheader, 1, 1)
        End If


        ' Create a set of empty rows and cells - one for each table row
        For i As Integer = 0 To c_DataRows - 1

            ' Create the row
            Dim r As New XRTableRow()
            Rows.Add(r)
            ' 45 per row matches the (rows + 2) * 45 table height.
            r.HeightF = 45

            ' Add cells to the row
            For j As Integer = 0 To p_SubHeaderColumns - 1

                ' Create a new cell
                Dim c As New DXCell(CellType.Table)
                c.SetAlignment(p_ColumnTypeTable(j))

                If (ValidColumnWidth(j)) Then c.WidthF = m_DataColumnWidth(j)

                ' Add it to the row
                r.Cells.Add(c)
            Next j

        Next i

        ' Resume updates
        EndInit()
    End Sub
#End Region

#Region "Public - Simulation Data Analysis report"
    ''' <summary>
    ''' Appends header rows, each with a single cell, and then subheader rows with one cell per
    ''' column. Rows appear in the order they are added, so this must run before any data rows are
    ''' added. A count of zero for either kind adds no rows of that kind.
    ''' </summary>
    Private Sub IncludeTableHeader(p_SubHeaderColumns As Integer,
                                   p_ColumnTypeSubheader() As CellSubType,
                                   c_HeaderRows As Integer, c_SubHeaderRows As Integer)

        ' Create header rows
        For i As Integer = 0 To c_HeaderRows - 1
            Dim r As New XRTableRow()
            Rows.Add(r)

            ' Should only be one header cell in this row
            For j As Integer = 0 To 0
                Dim c As New DXCell(CellType.Header)
                If (ValidHeaderColumnWidth(j)) Then c.WidthF = m_HeaderColumnWidth(j)
                r.Cells.Add(c)
            Next j

            r.CanGrow = False
        Next i

        ' Create subheader rows
        For i As Integer = 0 To c_SubHeaderRows - 1
            Dim r2 As New XRTableRow()
            Rows.Add(r2)
            r2.CanGrow = False
            ' Subheader rows are fixed at 50 high, which is the per-row figure InitializeTSTable
            ' counts in its height.
            r2.HeightF = 50

            ' Add cells to the row - 1 cell for each data column
            For j As Integer = 0 To p_SubHeaderColumns - 1
                Dim c As New DXCell(CellType.SubHeader)
                c.CanGrow = False
                c.HeightF = 15
                ' p_ColumnTypeSubheader needs at least p_SubHeaderColumns entries, or indexing
                ' throws.
                c.SetAlignment(p_ColumnTypeSubheader(j))
                c.Multiline = True
                If (ValidSubheaderColumnWidth(j)) Then c.WidthF = m_SubheaderColumnWidth(j)
                c.WordWrap = True
                c.TextTrimming = StringTrimming.EllipsisCharacter
                r2.Cells.Add(c)
            Next j

        Next i

    End Sub

    'Intialisation function for results standard reports
    Public Sub InitializeSimpleHeader(ByVal pDataRows As Integer, ByVal pDataColumns As Integer,
                                ByVal pHeaderRows As Integer, ByVal pSubHeaderRows As Integer,
                                ByVal pSubHeaderColumns As Integer, ByVal pWidthF As Single,
                                ByVal pHeightF As Single, ByVal m_ColumnTypeTable() As CellSubType,
                                ByVal m_ColumnTypeSubheader() As CellSubType)

        ' Set the size
        SizeF = New SizeF(pWidthF, pHeightF)

        ' Suspend updates
        BeginInit()

        ' Define borders
        BorderWidth = 1.0F
        ' Only the top border is set. This method adds header rows even when HasHeader is False,
        ' and it adds no data rows.
        Borders = BorderSide.Top

        ' Create the header rows
        IncludeTableHeader(pSubHeaderColumns, m_ColumnTypeSubheader, pHeaderRows, pSubHeaderRows)

        ' Resume updates
        EndInit()

    End Sub

    'Intialisation function for results tornado report
    Public Sub InitializeTSTable(ByVal pDataRows As Integer, pDataColumns As Integer, ByVal pHeaderRows As Integer,
                                 ByVal pSubHeaderRows As Integer, ByVal pSubHeaderColumns As Integer,
                                 ByVal pWidthF As Single, ByVal m_ColumnTypeTable() As CellSubType,
                                 ByVal m_ColumnTypeSubheader() As CellSubType)
        ' The height counts 16 per data row and per header row and 50 per subheader row, matching
        ' the fixed row heights. For example, 10 data rows, 1 header row and 1 subheader row give
        ' 226.
        Dim c_TSTableHeight As Single = (16.0F * pDataRows + 16.0F * pHeaderRows + 50.0F * pSubHeaderRows)
        ' Set the size
        SizeF = New SizeF(pWidthF, c_TSTableHeight)


        ' Suspend updates
        BeginInit()


        ' Define borders
        BorderWidth = 1.0F
        Borders = BorderSide.Top Or BorderSide.Bottom


        ' Create the header rows
        If Me.HasHeader = True Then
            IncludeTableHeader(pSubHeaderColumns, m_ColumnTypeSubheader, pHeaderRows, pSubHeaderRows)
        End If


        ' Create a set of empty rows and cells - one for each table row
        For i As Integer = 0 To pDataRows - 1

            ' Create the row
            Dim r As New XRTableRow()
            Rows.Add(r)

            ' Add cells to the row
            For j As Integer = 0 To pDataColumns - 1

                ' Create a new cell
                Dim c As New DXCell(CellType.Table)
                c.SetAlignment(m_ColumnTypeTable(j))
                If (ValidColumnWidth(j)) Then c.WidthF = m_DataColumnWidth(j)

                c.TextTrimming = StringTrimming.EllipsisCharacter
                c.Multiline = False
                c.WordWrap = False
                c.CanGrow = False
                c.HeightF = 16
                ' Add it to the row
                r.Cells.Add(c)
            Next j

            ' Rows neither grow nor shrink, so they stay at the 16 counted in the table height.
            r.CanShrink = False
            r.CanGrow = False
        Next i

        CanGrow = False

        ' Resume updates
        EndInit()
    End Sub
#End Region

#Region "Main - Generic Initialisation For Simulation Data Analysis reports"
    Public Sub InitializeSimulationDataTable(ByVal p_DataColumns As Integer, ByVal p_SubHeaderColumns As Integer,
                                      ByVal p_ColumnTypeTable() As CellSubType,
                                      ByVal p_ColumnTypeSubheader() As CellSubType,
                                      ByVal p_IncludeSummaryRows As Boolean,
                                      ByVal p_PreviewModeOn As Boolean,
                                      ByVal p_MaxPreviewIterations As Integer,
                                      ByVal p_IncludeGraphs As Boolean,
                                      ByVal p_NumberDescriptiveRows As Integer,
                                      ByVal p_NumberSummaryRows As Integer,
                                      ByVal p_NumberGraphRows As Integer,
                                      ByVal p_GraphRowHeight As Integer)

        Dim c_DescriptiveRows As Integer = p_NumberDescriptiveRows
        Dim c_SummaryRows As Integer = p_NumberSummaryRows
        Dim c_GraphRows As Integer = p_NumberGraphRows
        ' always first column so that split rows are contiguous
        Dim c_GraphRowIndex As Integer = 2
        ' -1 matches no row index, so no row gets the graph height unless graphs are included.
        ' When they are, descriptive row 2 gets it.
        Dim c_GraphRowAdjust As Integer = -1

        ' Set number of data rows
        Dim c_TotalRowCount As Integer = c_DescriptiveRows
        ' Graph and summary rows are counted into the same descriptive block. For example, 6
        ' descriptive, 3 graph and 4 summary rows make 13.
        If p_IncludeGraphs = True Then
            c_TotalRowCount = c_TotalRowCount + c_GraphRows
            c_GraphRowAdjust = 2
            c_GraphRowIndex = c_GraphRowIndex + c_GraphRows
        End If
        If p_IncludeSummaryRows = True Then
            c_TotalRowCount = c_TotalRowCount + c_SummaryRows
            c_GraphRowIndex = c_GraphRowIndex + c_SummaryRows

        End If

        ' Unlike the other builders, this table is bordered on all four sides.
        BorderWidth = 1.0F
        Borders = BorderSide.Top Or BorderSide.Bottom Or BorderSide.Left Or BorderSide.Right

        ' suspend updates
        BeginInit()

        ' The width is 115 for the first column and 95 for each other column, so 5 columns give
        ' 495. The height of 90 is only a starting value before AdjustSize.
        SizeF = New SizeF((p_DataColumns - 1) * 95 + 115, 90)

        ' Create the header rows
        If Me.HasHeader = True Then
            ' This adds a header row but no subheader rows, so SubheaderColumnWidths is never read
            ' here. No cell in this method is given a width.
            IncludeTableHeader(p_SubHeaderColumns, p_ColumnTypeSubheader, 1, 0)
        End If

        'Redim the arrays - with the number of rows and columns
        ' Define an array to hold the output rows
        Dim c_DescriptiveRowsArray(c_TotalRowCount - 1) As XRTableRow
        Dim r As XRTableRow
        For i As Integer = 0 To c_TotalRowCount - 1
            ' Create the row
            r = New XRTableRow()

            ' Add cells to the row
            Dim c_TableCells() As XRTableCell
            ' Each row has p_SubHeaderColumns cells, and the first one is a subheader cell.
            ' p_ColumnTypeTable needs an entry for every one of these columns.
            ReDim c_TableCells(p_SubHeaderColumns - 1)

            For j As Integer = 0 To p_SubHeaderColumns - 1
                If j = 0 Then
                    'Assign cell in the first column
                    c_TableCells(j) = New DXCell(CellType.SubHeader)
                Else
                    'Assign cell in the remaining columns
                    c_TableCells(j) = New DXCell(CellType.Table)
                End If
                c_TableCells(j).KeepTogether = True
                CType(c_TableCells(j), DXCell).SetAlignment(p_ColumnTypeTable(j))
            Next j

            r.Cells.AddRange(c_TableCells)
            If i = c_GraphRowAdjust Then
                r.HeightF = p_GraphRowHeight
                r.CanGrow = False
                r.CanShrink = False
            End If

            'Add the row to the array
            c_DescriptiveRowsArray(i) = r

        Next

        ' Add the rows to the table
        Rows.AddRange(c_DescriptiveRowsArray)

        'Add an empty row at the end
        r = New XRTableRow()
        ' This separator row sits between the descriptive block and the iteration rows. It has
        ' p_DataColumns cells rather than p_SubHeaderColumns, bordered as one band. With a single
        ' column, that cell gets the left, top and bottom edges.
        Rows.Add(r)

        ' Add cells to the row - 1 cell for each data column
        For i As Integer = 0 To p_DataColumns - 1

            Dim c As New DXCell(CellType.SubHeader)

            ' Determine the lines to appear around each cell
            If i = 0 Then
                c.Borders = BorderSide.Left Or BorderSide.Top Or BorderSide.Bottom
            ElseIf i = p_DataColumns - 1 Then
                c.Borders = BorderSide.Top Or BorderSide.Right Or BorderSide.Bottom
            Else
                c.Borders = BorderSide.Top Or BorderSide.Bottom
            End If

            r.Cells.Add(c)
        Next i

        ' Define an array to hold the output rows
        Dim c_IterationsArray() As XRTableRow
        Dim c_IterationCount As Integer = 1
        ' There is one iteration row normally. In preview mode there are p_MaxPreviewIterations
        ' rows, and 0 gives none.
        If p_PreviewModeOn Then
            c_IterationCount = p_MaxPreviewIterations
        End If

        ReDim c_IterationsArray(c_IterationCount - 1)

        'Add an index row
        For i As Integer = 0 To c_IterationCount - 1

            ' Create the row
            r = New XRTableRow()

            ' Add cells to the row
            Dim c_TableCells As XRTableCell()
            ReDim c_TableCells(p_SubHeaderColumns - 1)

            For j As Integer = 0 To p_SubHeaderColumns - 1
                If j = 0 Then
                    'Assign cell in the first column
                    c_TableCells(j) = New DXCell(CellType.SubHeader)
                Else
                    'Assign cell in the remaining columns
                    c_TableCells(j) = New DXCell(CellType.Table)
                End If
                c_TableCells(j).KeepTogether = True
                CType(c_TableCells(j), DXCell).SetAlignment(p_ColumnTypeTable(j))
            Next j

            r.Cells.AddRange(c_TableCells)
            ' Iteration rows may grow with their content but never shrink.
            r.CanGrow = True
            r.CanShrink = False


            'Add the row to the array
            c_IterationsArray(i) = r

        Next

        ' Add the iteration rows to the table
        Rows.AddRange(c_IterationsArray)


        'Resize the table - with maxwidth and maxheight
        AdjustSize()

        ' Resume updates
        EndInit()
    End Sub


    ''' <summary>
    ''' Returns True when the width array has an entry for this column. Columns past the end of the
    ''' array keep their unassigned width. DataColumnWidths must be set first, because calling Count
    ''' on Nothing throws.
    ''' </summary>
    Public Function ValidColumnWidth(p_Index As Integer) As Boolean
        If m_DataColumns < m_DataColumnWidth.Count Then
            Dim c_Diff = m_DataColumns
        Else
            Dim c_Diff = m_DataColumnWidth.Count
        End If

        If m_DataColumnWidth.Count > p_Index Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Always returns False, so header cells never take a width from HeaderColumnWidths.
    ''' </summary>
    Public Function ValidHeaderColumnWidth(p_Index As Integer) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Uses the same rule for subheader cells. SubheaderColumnWidths must be set before any
    ''' subheader row is built.
    ''' </summary>
    Public Function ValidSubheaderColumnWidth(p_Index As Integer) As Boolean
        If m_SubHeaderRowColumns < m_SubheaderColumnWidth.Count Then
            Dim c_Diff = m_SubHeaderRowColumns
        Else
            Dim c_Diff = m_SubheaderColumnWidth.Count
        End If

        If m_SubheaderColumnWidth.Count > p_Index Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

End Class
