Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main

''' <summary>
''' Class that specifies the data that will make up a key statistics table
''' </summary>
Friend Class TableStatistics
    Inherits DXTable

#Region "Member data"
    ''' <summary>
    ''' The maximum number of stats rows that we expect. If exceeded we'll have to be clever
    ''' </summary>
    ''' <remarks>Stats are at the moment: 
    ''' Mean, Std dev, Variance, Skew, Kurt, Sum, Mode, Values, Values (%), Min, Max, Mcse Mean, Mcse SD
    ''' </remarks>
    Public Const C_MAXIMUM_DATA_ROWS As Integer = 13

    ''' <summary>
    ''' The number of header rows (headers and units) in the table
    ''' </summary>
    Private Const c_HeaderRows As Integer = 1

    ''' <summary>
    ''' The number of subheade rows (headers and units) in each column
    ''' </summary>
    Private Const c_SubHeaderRows As Integer = 1

    ''' <summary>
    ''' The number of columns that the subheaders all span
    ''' </summary>
    Private Const c_SubHeaderRowColumns As Integer = 2

    ''' <summary>
    ''' The number of data rows in the table
    ''' </summary>
    ''' <remarks>Max number of rows = bottom of the third section</remarks>
    Private Const c_DataRowsTall As Integer = 22

    ''' <summary>
    ''' The number of data columns in the table
    ''' </summary>
    Private Const c_DataColumns As Integer = 4   ' Need two for each curve

    ''' <summary>
    ''' The widt of a full page width table in points
    ''' </summary>
    Private Const c_WideTableWidth As Single = 690
    ''' <summary>
    ''' The height of a full page height table in points
    ''' </summary>
    Private Const c_TallTableHeight As Single = 400

    ''' <summary>
    ''' Column width in points
    ''' </summary>
    Private Const c_ColumnFixedWidth As Single = 95
    ''' <summary>
    ''' Column widths for base part of table
    ''' </summary>
    Private m_ColumnWidths() As Single
    ''' <summary>
    ''' Column widths for subheaders 
    ''' </summary>
    Private m_SubheaderColumnWidths() As Single
    ''' <summary>
    ''' Column widths for base part of table
    ''' </summary>
    Private m_ColumnWidthsWide() As Single
    ''' <summary>
    ''' Column widths for subheaders 
    ''' </summary>
    Private m_SubheaderColumnWidthsWide() As Single


    ''' <summary>
    ''' Column widths for theoretical base part of table
    ''' </summary>
    Private m_ColumnWidthsWideTheoretical() As Single
    ''' <summary>
    ''' Column widths for theoretical subheaders 
    ''' </summary>
    Private m_SubheaderColumnWidthsWideTheoretical() As Single

    ''' <summary>
    ''' The cell types (if any) for the table part of the table
    ''' </summary>
    Private m_ColumnTypeTable() As CellSubType

    ''' <summary>
    ''' The cell types (if any) for the subheader part of the table
    ''' </summary>
    Private m_ColumnTypeSubheader() As CellSubType

    ''' <summary>
    ''' The cell types (if any) for the table part of the table
    ''' </summary>
    Private m_ColumnTypeTableTheoretical() As CellSubType

    ''' <summary>
    ''' The cell types (if any) for the subheader part of the table
    ''' </summary>
    Private m_ColumnTypeSubheaderTheoretical() As CellSubType





#End Region

    ''' <summary>
    ''' Key statistics table: caption, a statistic/percentile sub-header and four data columns.
    ''' Wide formats span the page width.
    ''' </summary>
    Public Sub New(ByVal p_TableFormat As ReportTableFormat)
        MyBase.New(True)
        Dim width As Single = If(IsWide(p_TableFormat), c_WideTableWidth, c_WideTableWidth / 2)
        m_ColumnWidths = Enumerable.Repeat(width / c_DataColumns, c_DataColumns).ToArray()
        m_SubheaderColumnWidths = Enumerable.Repeat(width / c_SubHeaderRowColumns, c_SubHeaderRowColumns).ToArray()
        m_ColumnTypeTable = {CellSubType.Label, CellSubType.Data, CellSubType.Label, CellSubType.Data}
        m_ColumnTypeSubheader = {CellSubType.Label, CellSubType.Label}
        DataColumnWidths = m_ColumnWidths
        SubheaderColumnWidths = m_SubheaderColumnWidths
        Initialize(c_DataRowsTall, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, width, c_TallTableHeight, m_ColumnTypeTable, m_ColumnTypeSubheader)
    End Sub

    ''' <summary>
    ''' Theoretical against simulated statistics of an input: statistic, theoretical value and
    ''' simulation value columns.
    ''' </summary>
    Public Sub New(ByVal p_TableFormat As ReportTableFormat, ByVal p_Theoretical As Boolean)
        MyBase.New(True)
        Dim width As Single = If(IsWide(p_TableFormat), c_WideTableWidth, c_WideTableWidth / 2)
        Dim columns As Integer = If(p_Theoretical, 3, c_DataColumns)
        m_ColumnWidthsWideTheoretical = Enumerable.Repeat(width / columns, columns).ToArray()
        m_SubheaderColumnWidthsWideTheoretical = m_ColumnWidthsWideTheoretical
        m_ColumnTypeTableTheoretical = Enumerable.Repeat(CellSubType.Data, columns).ToArray()
        m_ColumnTypeTableTheoretical(0) = CellSubType.Label
        m_ColumnTypeSubheaderTheoretical = m_ColumnTypeTableTheoretical
        DataColumnWidths = m_ColumnWidthsWideTheoretical
        SubheaderColumnWidths = m_SubheaderColumnWidthsWideTheoretical
        Initialize(c_DataRowsTall, columns, c_HeaderRows, c_SubHeaderRows, columns, width, c_TallTableHeight, m_ColumnTypeTableTheoretical, m_ColumnTypeSubheaderTheoretical)
    End Sub

    ''' <summary>
    ''' Overlay statistics: a label column and one column per curve. With p_HasCellRow one more
    ''' row holds the cell addresses; with p_FillPageWidth the columns share the page width,
    ''' otherwise each has the fixed column width.
    ''' </summary>
    Public Sub New(ByVal p_TableFormat As ReportTableFormat, ByVal p_NumCurves As Integer, ByVal p_HasCellRow As Boolean, ByVal p_FillPageWidth As Boolean)
        MyBase.New(True)
        Dim width As Single = If(p_FillPageWidth OrElse IsWide(p_TableFormat), c_WideTableWidth, c_ColumnFixedWidth * (p_NumCurves + 1))
        GetColumnWidthsForOverlays(p_NumCurves, width, m_ColumnWidthsWide)
        m_SubheaderColumnWidthsWide = m_ColumnWidthsWide
        GetTypesForOverlays(p_NumCurves, width, m_ColumnTypeTable, m_ColumnTypeSubheader)
        DataColumnWidths = m_ColumnWidthsWide
        SubheaderColumnWidths = m_SubheaderColumnWidthsWide
        Initialize(c_DataRowsTall + If(p_HasCellRow, 1, 0), p_NumCurves + 1, c_HeaderRows, c_SubHeaderRows, p_NumCurves + 1, width, c_TallTableHeight, m_ColumnTypeTable, m_ColumnTypeSubheader)
    End Sub

    Private Shared Function IsWide(ByVal p_TableFormat As ReportTableFormat) As Boolean
        Return p_TableFormat = ReportTableFormat.Wide OrElse p_TableFormat = ReportTableFormat.WideAndTall
    End Function


#Region "Code to support the showing of the overlay stats in the summary report if requested by the user "

    ''' <summary>
    ''' Splits the table width evenly over one column more than there are curves. For example, 3
    ''' curves in a 690 point table give 4 columns of 172.5 points each.
    ''' </summary>
    Private Sub GetColumnWidthsForOverlays(ByVal p_NumCurves As Integer, ByVal p_TableWidth As Single, ByRef p_Widths() As Single)
        Dim aColumnWidth As Single
        Dim aCurve As Integer

        ' p_NumCurves must not be -1 or the divisor is zero.
        aColumnWidth = p_TableWidth / (p_NumCurves + 1)
        ' ReDim takes the upper bound, so the array holds p_NumCurves + 1 entries, matching
        ' the divisor above.
        ReDim p_Widths(p_NumCurves)

        For aCurve = 0 To p_NumCurves
            p_Widths(aCurve) = aColumnWidth
        Next

    End Sub

    ''' <summary>
    ''' Only indices 1 to p_NumCurves are set to numbers. Index 0, the first column, and the
    ''' last entry keep the default CellSubType value.
    ''' </summary>
    Private Sub GetTypesForOverlays(ByVal p_NumCurves As Integer, ByVal p_TableWidth As Single, ByRef p_ColumnTypeTable() As CellSubType, ByRef p_ColumnTypeSubheader() As CellSubType)
        Dim aCurve As Integer

        ' The upper bound is p_NumCurves + 1, so each array holds p_NumCurves + 2 entries, one
        ' more than the width array.
        ReDim p_ColumnTypeTable(p_NumCurves + 1)
        ReDim p_ColumnTypeSubheader(p_NumCurves + 1)
        For aCurve = 1 To p_NumCurves
            p_ColumnTypeTable(aCurve) = CellSubType.Data
            p_ColumnTypeSubheader(aCurve) = CellSubType.Data
        Next

    End Sub

#End Region

End Class

''' <summary>
''' Two-column summary table with a string label column beside a number column. It has 14 data
''' rows, one header row and no subheader rows.
''' </summary>
Friend Class TableSummary
    Inherits DXTable

#Region "Member data"


    ''' <summary>
    ''' The number of header rows (headers and units) in the table
    ''' </summary>
    Private Const c_HeaderRows As Integer = 1

    ''' <summary>
    ''' The number of subheade rows (headers and units) in each column
    ''' </summary>
    Private Const c_SubHeaderRows As Integer = 0

    ''' <summary>
    ''' The number of columns that the subheaders all span
    ''' </summary>
    Private Const c_SubHeaderRowColumns As Integer = 0

    ''' <summary>
    ''' The number of data rows in the table
    ''' </summary>
    ''' <remarks>Max number of rows = bottom of the third section</remarks>
    Private Const c_DataRows As Integer = 14

    ''' <summary>
    ''' The number of data columns in the table
    ''' </summary>
    Private Const c_DataColumns As Integer = 2   ' Need two for each curve

    ''' <summary>
    ''' Column width in points
    ''' </summary>
    Private m_ColumnWidths As Single() = New Single() {170, 170}
    ''' <summary>
    ''' Column widths for subheaders 
    ''' </summary>
    Private m_SubheaderColumnWidths As Single() = New Single() {170, 170}
    ''' <summary>
    ''' Column widths for wide
    ''' </summary>
    Private m_ColumnWidthsWide As Single() = New Single() {340, 340}
    ''' <summary>
    ''' Column widths for subheaders wide
    ''' </summary>
    Private m_SubheaderColumnWidthsWide As Single() = New Single() {340, 340}


    ''' <summary>
    ''' The cell types (if any) for the table part of the table
    ''' </summary>
    Private m_ColumnTypeTable As CellSubType() = New CellSubType() {CellSubType.Label, CellSubType.Data}

    ''' <summary>
    ''' The cell types (if any) for the subheader part of the table
    ''' </summary>
    Private m_ColumnTypeSubheader As CellSubType() = New CellSubType() {CellSubType.Label, CellSubType.Data}

#End Region

    ''' <summary>
    ''' Same layout as the non-wide case below: two 170 point columns filling a 340 by 250
    ''' table.
    ''' </summary>
    Public Sub New()
        MyBase.New(True)
        ' The widths are assigned before Initialize, as in every constructor of this class.
        DataColumnWidths = m_ColumnWidths
        SubheaderColumnWidths = m_SubheaderColumnWidths
        Initialize(c_DataRows, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, 340, 250, m_ColumnTypeTable, m_ColumnTypeSubheader)
    End Sub

    ''' <summary>
    ''' Create a summary table of specified size
    ''' </summary>
    ''' <param name="p_TableFormat">Wide or tall</param>
    Public Sub New(ByVal p_TableFormat As ReportTableFormat)
        MyBase.New(True)

        ' Only Wide gets the doubled layout of two 340 point columns in a 680 point table.
        ' Every other format falls back to the standard 340 point layout.
        Select Case p_TableFormat
            Case ReportTableFormat.Wide
                DataColumnWidths = m_ColumnWidthsWide
                SubheaderColumnWidths = m_SubheaderColumnWidthsWide
                Initialize(c_DataRows, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, 680, 250, m_ColumnTypeTable, m_ColumnTypeSubheader)

            Case Else
                DataColumnWidths = m_ColumnWidths
                SubheaderColumnWidths = m_SubheaderColumnWidths
                Initialize(c_DataRows, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, 340, 250, m_ColumnTypeTable, m_ColumnTypeSubheader)

        End Select

    End Sub

#Region "Support for overlay reports"

#End Region

End Class
