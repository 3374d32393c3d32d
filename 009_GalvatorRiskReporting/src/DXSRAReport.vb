Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Reporting
Imports Galvator.DT.Core
Imports Galvator.Risk.Main
Imports Galvator.Risk.Schedule
Imports System.Drawing
Imports System.Globalization

''' <summary>
''' Definition for the class DXSRAReport
''' </summary>
Public Class DXSRAReport
    Inherits DXReportObject

    '================================================================================================
    '   Constants
    '================================================================================================
    ' Columns widths - The Task Name column will be the widest and will, in effect, set the width
    '                  of the table, so set this to a reasonable value
    Private Const DATES_COLUMN_WIDTH As Integer = 75  ' width for the dates columns
    ''' <summary>
    ''' The header and data tables are sized from these constants: 355 + 30 + 8 * 75 = 985, or
    ''' 1055 when the critical index column is shown.
    ''' </summary>
    Private Const ID_COLUMN_WIDTH As Integer = 30  ' width for the ID columns
    Private Const TASKNAME_COLUMN_WIDTH As Integer = 355  ' width for the Name columns
    Private Const CRITICALINDEX_COLUMN_WIDTH As Integer = 70  ' width for the Critical Index columns

    '================================================================================================
    '   Data
    '================================================================================================
    ' Lists that contains all the information about the tasks
    Private m_GanttTasks As List(Of IGanttTask) = Nothing
    ' Reference to the context
    Private m_Context As RiskContext = Nothing
    ''..........................................................................................
    ''	Method Name	:	Report variables
    ''	Purpose		:	These are variables that store information that will be displayed
    ''                  in the report.
    ''                  This could have been done in a structure too
    ''..........................................................................................    
    Private m_ModelName As String
    Private m_ProjectName As String

    '================================================================================================
    '   Constructors
    '================================================================================================
    Friend Sub New(ByVal p_Context As RiskContext, ByVal p_GanttTasks As List(Of IGanttTask),
    ByVal p_ModelName As String, ByVal p_ProjectName As String)
        m_Context = p_Context
        m_GanttTasks = p_GanttTasks
        m_ModelName = p_ModelName
        m_ProjectName = p_ProjectName

        InitializeReport()

        ' First set Paper Kind to Custom to change the page width and height
        PaperKind = System.Drawing.Printing.PaperKind.Custom

        Me.PageWidth = 8000000  ' width of page
        Me.PageHeight = Int32.MaxValue  ' height of page (setting to max so label does not split
        ' across pages. The PageHeight is automatically detected when it is printed).
    End Sub

    '================================================================================================
    '   Initialization
    '================================================================================================
    ''..........................................................................................
    ''	Method Name	:	InitializeReport
    ''	Purpose		:	Clean up initialization code
    ''..........................................................................................
    Private Sub InitializeReport()
    End Sub

    '================================================================================================
    '   Public Methods
    '================================================================================================
    ''..........................................................................................
    ''	Method Name	:	GenerateProbabilisticReport
    ''	Purpose		:	Create a probabilistic report using the information collected
    ''..........................................................................................
    Friend Function GenerateProbabilisticReport(ByVal p_DisplayCriticalIndex As Boolean,
        ByVal p_StartDatesPercentile As Double, ByVal p_StartDatesMidStatistic As DistributionStatistic,
        ByVal p_FinishDatesPercentile As Double, ByVal p_FinishDatesMidStatistic As DistributionStatistic,
        ByVal p_HighLightCriticalTasks As Boolean, ByVal p_HighlightLimit As Double) As ReportSetup.ExcelPage

        ' Cell variables for the Headers table
        Dim tblHeader As DXTable
        Dim rowHeader As XRTableRow
        Dim cell As DXCell

        ' Cell variables for the Data table
        Dim tblData As DXTable
        Dim rowData As XRTableRow

        Dim strCellFormat As String

        ' Information that will be used to create an "Intelligent Excel Bookmark" - Shows up
        ' in the Formulae tab as a defined name
        Dim strReportTitle As String = GetReportLocalizedString("ProbabilisticGanttReport")
        ' Create a result to define the Excel Sheet that the probabilistic report will
        ' be output into
        Dim excelPage As New ReportSetup.ExcelPage With {
            .ExcelSheetIsLandscape = False,
            .IsOutputReport = False,
            .ExcelSheetName = GetReportLocalizedString("ReportSheetName_SRAProbabilisticReport"),
            .RequirePostDevExUpdate = True,
            .IsSRAReport = True,
            .ReportTitle = strReportTitle,
            .ModelName = Me.m_ModelName,
            .ProjectName = Me.m_ProjectName
        }
        ' DataSource must be set before the cells are built, because AddBindCellToRow passes
        ' it to every XRBinding.
        DataSource = m_GanttTasks
        FillDataSources(False)

        ' The Titles table - defines the title and the top set of column headers for the report
        tblHeader = New DXTable
        ' These columns are detached from their table since they will be part of the Bands
        ' header - I need to set the width of the table explicitly
        rowHeader = New XRTableRow
        tblHeader.Rows.Add(rowHeader)
        ' The data table repeats this formula at tblData, so both tables must change together.
        tblHeader.WidthF = TASKNAME_COLUMN_WIDTH + ID_COLUMN_WIDTH + (8 * DATES_COLUMN_WIDTH)
        If p_DisplayCriticalIndex Then
            tblHeader.WidthF += CRITICALINDEX_COLUMN_WIDTH
        End If
        ' Cells are added between BeginInit and EndInit so the table does not re-layout after
        ' each one.
        tblHeader.BeginInit()

        ' The order of these header cells must match the order of the AddBindCellToRow calls
        ' below: ID, Name, two deterministic dates, Start min, Start percentile, Start mid,
        ' Finish mid, Finish percentile, Finish max, then Critical Index. Reordering one
        ' without the other mislabels the columns.
        With rowHeader.Cells
            ' Create cells for the column headers
            cell = New DXCell(CellType.Label) With {
                .Text = GetReportLocalizedString("ColumnHeader_ID"),
                .WidthF = ID_COLUMN_WIDTH
            }
            .Add(cell)

            cell = New DXCell(CellType.Label) With {
                .Text = GetReportLocalizedString("ColumnHeader_TaskName"),
                .WidthF = TASKNAME_COLUMN_WIDTH
            }
            .Add(cell)

            cell = New DXCell(CellType.Label) With {
                .Text = GetReportLocalizedString("ColumnHeader_DeterministicStart"),
                .WidthF = DATES_COLUMN_WIDTH
            }
            .Add(cell)

            cell = New DXCell(CellType.Label) With {
                .Text = GetReportLocalizedString("ColumnHeader_DeterministicFinish"),
                .WidthF = DATES_COLUMN_WIDTH
            }
            .Add(cell)

            cell = New DXCell(CellType.Label) With {
                .Text = GetReportLocalizedString("ColumnHeader_StartMin"),
                .WidthF = DATES_COLUMN_WIDTH
            }
            .Add(cell)

            ' The same resource key serves the percentile column and the mid-statistic column,
            ' and only the substitution argument differs.
            cell = New DXCell(CellType.Label) With {
                .Text = GetReportLocalizedString("ColumnHeader_Start", FormatUtil.FormatPercentileLabel(p_StartDatesPercentile, False)),
                .WidthF = DATES_COLUMN_WIDTH
            }
            .Add(cell)

            cell = New DXCell(CellType.Label) With {
                .Text = GetReportLocalizedString("ColumnHeader_Start", EnumText.DistributionStatistic(m_Context, p_StartDatesMidStatistic, False)),
                .WidthF = DATES_COLUMN_WIDTH
            }
            .Add(cell)

            cell = New DXCell(CellType.Label) With {
                .Text = GetReportLocalizedString("ColumnHeader_Finish", EnumText.DistributionStatistic(m_Context, p_FinishDatesMidStatistic, False)),
                .WidthF = DATES_COLUMN_WIDTH
            }
            .Add(cell)

            cell = New DXCell(CellType.Label) With {
                .Text = GetReportLocalizedString("ColumnHeader_Finish", FormatUtil.FormatPercentileLabel(p_FinishDatesPercentile, False)),
                .WidthF = DATES_COLUMN_WIDTH
            }
            .Add(cell)

            cell = New DXCell(CellType.Label) With {
                .Text = GetReportLocalizedString("ColumnHeader_FinishMax"),
                .WidthF = DATES_COLUMN_WIDTH
            }
            .Add(cell)

            ' This header cell, the extra width above and the CriticalIndex data cell all
            ' depend on the same flag.
            If p_DisplayCriticalIndex Then
                cell = New DXCell(CellType.Label) With {
                    .Text = GetReportLocalizedString("ColumnHeader_CriticalIndex"),
                    .WidthF = CRITICALINDEX_COLUMN_WIDTH
                }
                .Add(cell)
            End If

        End With
        tblHeader.EndInit()

        ' Add a ReportHeader Band and place the header table there
        Bands.Add(New ReportHeaderBand())

        ' Place the header table in the ReportHeader Band
        With Bands(BandKind.ReportHeader)
            ' Setting the band height to the table height leaves no gap between the header and
            ' the first task row.
            .HeightF = tblHeader.HeightF
            .Controls.Add(tblHeader)
        End With

        ' Add a Data Section and place the data table inside of it
        tblData = New DXTable
        ' These columns are detached from their table since they will be part of the Bands
        ' header.  - I need to set the width of the table explicitly
        tblData.WidthF = TASKNAME_COLUMN_WIDTH + ID_COLUMN_WIDTH + (8 * DATES_COLUMN_WIDTH)
        If p_DisplayCriticalIndex Then
            tblData.WidthF += CRITICALINDEX_COLUMN_WIDTH
        End If
        tblData.BeginInit()  ' because setting heights will automatically create other rows and
        ' cells

        strCellFormat = $"[>0]m/d/yyyy;""{m_Context.CommonStringEx(m_Context.Language, CommonString.NotAvailable)}"""
        ' Create a single row (the data is all bound to the report's expression). Create the
        ' cells with the proper formatting and add them to the header row
        rowData = New XRTableRow()
        tblData.Rows.Add(rowData)
        ' The columns are too wide to show up as a shape - this is because I'm setting them to
        ' be detached but adding them to the collection does not automatically check for fits
        AddBindCellToRow(rowData, "Id", CellType.Value, ID_COLUMN_WIDTH,
            TextAlignment.MiddleCenter)
        ' Highlighting requires both flags, so tasks are never colored unless the critical
        ' index column is displayed. The Name cell gets the default "General" format.
        AddBindCellToRow(rowData, "Name", CellType.Label, TASKNAME_COLUMN_WIDTH,
            TextAlignment.MiddleLeft, , p_DisplayCriticalIndex And p_HighLightCriticalTasks,
            p_HighlightLimit)
        AddBindCellToRow(rowData, "OriginalStartDate", CellType.Label, DATES_COLUMN_WIDTH,
            TextAlignment.MiddleCenter, strCellFormat, p_DisplayCriticalIndex And p_HighLightCriticalTasks,
            p_HighlightLimit)
        AddBindCellToRow(rowData, "OriginalFinishDate", CellType.Label, DATES_COLUMN_WIDTH,
            TextAlignment.MiddleCenter, strCellFormat, p_DisplayCriticalIndex And p_HighLightCriticalTasks,
            p_HighlightLimit)
        AddBindCellToRow(rowData, "AltStartDate", CellType.Label, DATES_COLUMN_WIDTH,
            TextAlignment.MiddleCenter, strCellFormat, p_DisplayCriticalIndex And p_HighLightCriticalTasks,
            p_HighlightLimit)
        AddBindCellToRow(rowData, "AltPStartDate", CellType.Label, DATES_COLUMN_WIDTH,
            TextAlignment.MiddleCenter, strCellFormat, p_DisplayCriticalIndex And p_HighLightCriticalTasks,
            p_HighlightLimit)
        AddBindCellToRow(rowData, "AltStartMid", CellType.Label, DATES_COLUMN_WIDTH,
            TextAlignment.MiddleCenter, strCellFormat, p_DisplayCriticalIndex And p_HighLightCriticalTasks,
            p_HighlightLimit)
        AddBindCellToRow(rowData, "AltFinishMid", CellType.Label, DATES_COLUMN_WIDTH,
            TextAlignment.MiddleCenter, strCellFormat, p_DisplayCriticalIndex And p_HighLightCriticalTasks,
            p_HighlightLimit)
        AddBindCellToRow(rowData, "AltPFinishDate", CellType.Label, DATES_COLUMN_WIDTH,
            TextAlignment.MiddleCenter, strCellFormat, p_DisplayCriticalIndex And p_HighLightCriticalTasks,
            p_HighlightLimit)
        AddBindCellToRow(rowData, "AltFinishDate", CellType.Label, DATES_COLUMN_WIDTH,
            TextAlignment.MiddleCenter, strCellFormat, p_DisplayCriticalIndex And p_HighLightCriticalTasks,
            p_HighlightLimit)
        If p_DisplayCriticalIndex Then
            ' With "0.0%", Excel shows 0.853 as 85.3%.
            AddBindCellToRow(rowData, "CriticalIndex", CellType.Label, CRITICALINDEX_COLUMN_WIDTH,
                TextAlignment.MiddleCenter, "0.0%", p_DisplayCriticalIndex And p_HighLightCriticalTasks,
                p_HighlightLimit)
        End If
        tblData.EndInit()

        ' Data section is an automagically vanishing rows table
        With Bands(BandKind.Detail)
            ' Put the table's origin at the upper-left of the page
            tblData.LocationFloat = New PointFloat(0, 0)
            .Controls.Add(tblData)
            ' The band height matches the single data row, so each task prints as one band
            ' instance.
            .HeightF = tblData.HeightF
        End With

        ' KeepTogether keeps each band from splitting across pages.
        Bands(BandKind.ReportHeader).KeepTogether = True
        Bands(BandKind.Detail).KeepTogether = True

        ' The report itself is built on this instance, and the returned page only describes
        ' the target Excel sheet.
        Return excelPage
    End Function

    '================================================================================================
    '   Private Methods - Helper
    '================================================================================================

    ''..........................................................................................
    ''	Method Name	:	GetReportLocalizedString
    ''	Purpose		:	Wrapper for GetLocalizedString
    ''..........................................................................................
    Private Function GetReportLocalizedString(ByVal p_Text As String,
        Optional ByVal p_SubstitutionArg0 As String = Nothing, Optional ByVal p_SubstitutionArg1 As String = Nothing,
        Optional ByVal p_SubstitutionArg2 As String = Nothing, Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
        ' Every key is prefixed with "SRAReports_", so "ColumnHeader_ID" looks up
        ' "SRAReports_ColumnHeader_ID". Up to four substitution arguments are forwarded.
        Return m_Context.ResourceString(LocalizedStringCategory.WPFUI_SchedulingSRAMainUI, "SRAReports_" + p_Text,
            p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function


    ''..........................................................................................
    ''	Method Name	:	AddBindCellToRow
    ''	Purpose		:	Utility function - Creates a new cell, sets its properties and
    ''                  add it to the row
    ''..........................................................................................
    Private Sub AddBindCellToRow(ByVal p_TableRow As XRTableRow,
        ByVal p_BindField As String,
        ByVal p_Celltype As CellType,
        ByVal p_ColumnWidth As Single,
        ByVal p_CellTextAlign As TextAlignment,
        Optional ByVal p_XLFormat As String = "General",
        Optional ByVal p_IncludeCriticalIndexConditionalFormat As Boolean = False,
        Optional ByVal p_HighlightLimit As Double = 10)

        Dim cell As New DXCell(p_Celltype)
        With cell
            ' When the name is too long for the cell, allow the label to shrink
            .CanShrink = True
            .TextFitMode = TextFitMode.ShrinkOnly
            .TextAlignment = p_CellTextAlign
            ' Single-line cells with no wrapping keep each task at one row height.
            .Multiline = False
            .WordWrap = False
            .XlsxFormatString = p_XLFormat
            ' Only the Name cell is bound through an expression, and every other field uses a
            ' plain data binding.
            If p_BindField.CompareTo("Name") = 0 Then
                ' The task name will be indented depending on its OutlineLevel
                .ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text",
                    "PadLeft([Name],Len([Name])+([OutlineLevel])*2)"))
            Else
                ' p_BindField must name a member of the bound task objects, and DataSource
                ' must already be set.
                .DataBindings.Add(New XRBinding("Text", DataSource, p_BindField))
            End If
            ' Make cell bold for summary tasks
            .ExpressionBindings.Add(New ExpressionBinding("BeforePrint",
                "Font.Bold", "[IsSummary]"))
            ' Strikeout inactive tasks
            .ExpressionBindings.Add(New ExpressionBinding("BeforePrint",
                "Font.Strikeout", "Not [IsActive]"))
            ' Color the cells to Bisque if they are designated as exceeding the Critical Index High Limit
            If p_IncludeCriticalIndexConditionalFormat Then
                ' The limit is formatted with the invariant culture so the expression always
                ' uses "." as the decimal point. N2 rounds it to two decimals, so 0.6666
                ' becomes 0.67 in the comparison.
                .ExpressionBindings.Add(New ExpressionBinding("BeforePrint",
                    "BackColor", $"Iif([CriticalIndex] >= {String.Format(CultureInfo.InvariantCulture, "{0:N2}", p_HighlightLimit)},'Bisque','Transparent')"))
            End If
            .WidthF = p_ColumnWidth
        End With
        p_TableRow.Cells.Add(cell)
    End Sub

End Class
