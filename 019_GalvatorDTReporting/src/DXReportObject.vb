''' <summary>
''' Extends a DevExpress report with a custom paper kind, 75-unit margins on every side, and a set
''' of output settings that callers read and write: name, output name, cell address, destination,
''' Excel workbook choice and colour scheme. The layout is assembled from outside: callers build
''' SubBand objects and pass them to one of the Add…SubBands methods, which append them under the
''' band named "Detail". The order of the array is the order the sub-bands render in. Overriding
''' CreateDocument sets HasCreated once the base build returns. When the destination is PDF, the
''' BeforePrint handler gives any control whose text contains Chinese characters the "Arial Unicode
''' MS" font.
''' </summary>
Public Class DXReportObject
    Inherits DevExpress.XtraReports.UI.XtraReport
#Region " Member Variables "
    Private m_ReportName As String
    Private m_OutputName As String
    Private m_OutputCellAddress As String
    Private m_ReportOutputType As ReportDestinationType
    Private m_ReportExcelWorkbook As ReportExcelWorkbookType
    Private m_ColorScheme As ReportColorScheme
#End Region
#Region " Constructor "
    Public Sub New()
        MyBase.New()
        ' With a custom paper kind, the page size comes from the report's own page dimensions
        ' rather than a standard sheet.
        Me.PaperKind = Drawing.Printing.PaperKind.Custom
        ' These margins are set before InitializeComponent runs, so any margin or paper settings
        ' it assigns replace these defaults.
        Me.Margins.Left = 75
        Me.Margins.Right = 75
        Me.Margins.Top = 75
        Me.Margins.Bottom = 75
        InitializeComponent()
    End Sub
#End Region
#Region " Properties "
    Public Property ReportName() As String
        Get
            Return Me.m_ReportName
        End Get
        Set(ByVal p_Value As String)
            Me.m_ReportName = p_Value
        End Set
    End Property
    Public Property OutputName() As String
        Get
            Return Me.m_OutputName
        End Get
        Set(ByVal p_Value As String)
            Me.m_OutputName = p_Value
        End Set
    End Property
    Public Property OutputCellAddress() As String
        Get
            Return Me.m_OutputCellAddress
        End Get
        Set(value As String)
            m_OutputCellAddress = value
        End Set
    End Property
    Public Property ReportOutput() As ReportDestinationType
        Get
            Return Me.m_ReportOutputType
        End Get
        Set(ByVal p_Value As ReportDestinationType)
            Me.m_ReportOutputType = p_Value
        End Set
    End Property
    Public Property ReportWhichExcelWorkbook() As ReportExcelWorkbookType
        Get
            Return Me.m_ReportExcelWorkbook
        End Get
        Set(ByVal p_Value As ReportExcelWorkbookType)
            Me.m_ReportExcelWorkbook = p_Value
        End Set
    End Property
    Public Property ColorScheme() As ReportColorScheme
        Get
            Return Me.m_ColorScheme
        End Get
        Set(ByVal p_Value As ReportColorScheme)
            Me.m_ColorScheme = p_Value
        End Set
    End Property
    ''' <summary>
    ''' Set to True only by the CreateDocument override and never reset here, so it stays True after
    ''' the first build.
    ''' </summary>
    Public Property HasCreated As Boolean
    Public Property ExportAsValue As Boolean
#End Region
#Region "Add reportsubbands to report bands: Main source of report design "

    ''' <summary>
    ''' Each of these methods needs the report to contain a band named "Detail". AddRange appends,
    ''' so calling several methods, or one method twice, stacks further sub-bands after those
    ''' already present, in argument order.
    ''' </summary>
    Public Sub AddSubBands2(p_SubBand1 As DevExpress.XtraReports.UI.SubBand,
                            p_SubBand2 As DevExpress.XtraReports.UI.SubBand)
        Me.Bands("Detail").SubBands.AddRange(
            New DevExpress.XtraReports.UI.SubBand() {p_SubBand1, p_SubBand2})
    End Sub

    Public Sub AddDetailsTablesReportSubBands(p_SubBandDetailsTable As DevExpress.XtraReports.UI.SubBand)

        Me.Bands("Detail").SubBands.AddRange(
            New DevExpress.XtraReports.UI.SubBand() {p_SubBandDetailsTable})
    End Sub

    ''' <summary>
    ''' Renders in the order summary, then statistics, then sensitivity.
    ''' </summary>
    Public Sub AddOutputReportSubBands(p_SubBandSummary As DevExpress.XtraReports.UI.SubBand,
                                       p_SubBandStatistics As DevExpress.XtraReports.UI.SubBand,
                                       p_SubBandSensitivity As DevExpress.XtraReports.UI.SubBand)
        Me.Bands("Detail").SubBands.AddRange(
            New DevExpress.XtraReports.UI.SubBand() {p_SubBandSummary, p_SubBandStatistics, p_SubBandSensitivity})
    End Sub
    Public Sub AddLargeGraphReportSubBands(p_SubBandDistribution As DevExpress.XtraReports.UI.SubBand,
                                           p_SubBandTornado As DevExpress.XtraReports.UI.SubBand)

        Me.Bands("Detail").SubBands.AddRange(
            New DevExpress.XtraReports.UI.SubBand() {p_SubBandDistribution, p_SubBandTornado})
    End Sub

    ''' <summary>
    ''' Both graphs render first, and the two tables follow in the same distribution-then-tornado
    ''' order.
    ''' </summary>
    Public Sub AddLargeGraphAndTablesReportSubBands(p_SubBandDistribution As DevExpress.XtraReports.UI.SubBand,
                                           p_SubBandTornado As DevExpress.XtraReports.UI.SubBand,
                                           p_SubBandDistributionTable As DevExpress.XtraReports.UI.SubBand,
                                           p_SubBandTornadoTable As DevExpress.XtraReports.UI.SubBand)
        Me.Bands("Detail").SubBands.AddRange(
            New DevExpress.XtraReports.UI.SubBand() {p_SubBandDistribution, p_SubBandTornado,
                                                     p_SubBandDistributionTable, p_SubBandTornadoTable})
    End Sub

    Public Sub AddWideGraphAndSmallTablesReportSubBands(p_SubBandDistribution As DevExpress.XtraReports.UI.SubBand,
                                           p_SubBandTornado As DevExpress.XtraReports.UI.SubBand,
                                           p_SubBandDistributionTable As DevExpress.XtraReports.UI.SubBand)
        Me.Bands("Detail").SubBands.AddRange(
            New DevExpress.XtraReports.UI.SubBand() {p_SubBandDistribution, p_SubBandTornado,
                                                     p_SubBandDistributionTable})
    End Sub

    Public Sub AddLargeTornadoAndTableReportSubBands(p_SubBandTornado As DevExpress.XtraReports.UI.SubBand,
                                           p_SubBandTornadoTable As DevExpress.XtraReports.UI.SubBand)
        Me.Bands("Detail").SubBands.AddRange(
            New DevExpress.XtraReports.UI.SubBand() {p_SubBandTornado, p_SubBandTornadoTable})
    End Sub

    ''' <summary>
    ''' Unlike the graph variants, this layout has only tables, starting with the summary table.
    ''' </summary>
    Public Sub AddLargeTablesReportSubBands(p_SubBandSummaryTable As DevExpress.XtraReports.UI.SubBand,
                                           p_SubBandDistributionTable As DevExpress.XtraReports.UI.SubBand,
                                           p_SubBandTornadoTable As DevExpress.XtraReports.UI.SubBand)
        Me.Bands("Detail").SubBands.AddRange(
            New DevExpress.XtraReports.UI.SubBand() {p_SubBandSummaryTable, p_SubBandDistributionTable,
            p_SubBandTornadoTable})
    End Sub

    Public Sub AddCumulativeOutputReportSubBands(p_SubBandDistribution As DevExpress.XtraReports.UI.SubBand,
                                                 p_SubBandDistributioTable As DevExpress.XtraReports.UI.SubBand)
        Me.Bands("Detail").SubBands.AddRange(
            New DevExpress.XtraReports.UI.SubBand() {p_SubBandDistribution, p_SubBandDistributioTable})
    End Sub

    Public Sub AddResultsReportSubBands(p_SubBandResults As DevExpress.XtraReports.UI.SubBand)
        Me.Bands("Detail").SubBands.AddRange(
            New DevExpress.XtraReports.UI.SubBand() {p_SubBandResults})
    End Sub

#End Region

    ''' <summary>
    ''' The base build runs first, so an exception during generation leaves HasCreated unchanged.
    ''' </summary>
    Public Overrides Sub CreateDocument(buildForInstantPreview As Boolean)
        MyBase.CreateDocument(buildForInstantPreview)
        Me.HasCreated = True
    End Sub

    ''' <summary>
    ''' Fonts are corrected only for PDF output, so other destinations keep the designed fonts. The
    ''' sender is this report, and AllControls also reaches controls nested inside bands and
    ''' containers.
    ''' </summary>
    Private Sub DXReportObject_BeforePrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles Me.BeforePrint
        If Me.ReportOutput = ReportDestinationType.PDF Then
            Dim theControls = DirectCast(sender, DevExpress.XtraReports.UI.XtraReport).AllControls(Of DevExpress.XtraReports.UI.XRControl)()
            For Each xrc In theControls
                Dim dText As String = xrc.Text
                ' The effective font includes anything inherited from parent controls or styles,
                ' so the replacement keeps the size and style actually displayed.
                Dim dFont As Drawing.Font = xrc.GetEffectiveFont
                ' The returned font is always assigned, even when unchanged. A control that only
                ' inherited its font now holds it explicitly, so later font changes on its parent
                ' no longer reach it.
                xrc.Font = DXReportObject.CorrectPDFFont(dText, dFont)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only the family changes; size, style and unit are carried over. For example, a 9-point bold
    ''' label whose text contains Chinese characters gets 9-point bold "Arial Unicode MS", while any
    ''' other text gets back the same Font instance it passed in.
    ''' </summary>
    Public Shared Function CorrectPDFFont(ByVal p_DisplayedText As String, ByVal p_DisplayedFont As Drawing.Font) As Drawing.Font
        If Galvator.DT.Core.StringUtil.ContainsChineseCharacters(p_DisplayedText) Then
            ' A new Font object is created on every call that matches, including repeated prints
            ' of the same report.
            Return New Drawing.Font("Arial Unicode MS", p_DisplayedFont.Size, p_DisplayedFont.Style, p_DisplayedFont.Unit)
        Else
            Return p_DisplayedFont
        End If
    End Function
End Class
