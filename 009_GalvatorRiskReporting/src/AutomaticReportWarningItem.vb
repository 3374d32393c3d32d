''' <summary>
''' A Warning message to display in the left hand column
''' </summary>
Public Class AutomaticReportWarningItem

    ''' <summary>
    ''' Zero names no report type, so it marks an item that only labels a section.
    ''' </summary>
    Private Const DummyReportType As Main.ReportType = CType(0, Main.ReportType)

    ''' <summary>
    ''' The Reporttype of this item
    ''' </summary>
    Public Property ReportType As Main.ReportType
    ''' <summary>
    ''' The text to use in the left panel to label this report
    ''' </summary>
    Public Property ReportName As String
    ''' <summary>
    ''' The warning message that is displayed if the generated report has issues
    ''' </summary>
    Public Property ReportWarning As String

    ''' <summary>
    ''' Create an instance
    ''' </summary>
    ''' <param name="p_ReportType">The type of this report</param>
    ''' <param name="p_Reportsetup">The report setup node in use</param>
    ''' <param name="p_WarningMessageType">the type of warning</param>
    ''' <param name="p_ExcelRange">The range on which to augment the text for the warning, if relevant</param>
    Public Sub New(ByVal p_ReportType As Main.ReportType, ByVal p_Reportsetup As Main.ReportSetup, ByVal p_WarningMessageType As Main.WarningMessageType, Optional ByVal p_ExcelRange() As Microsoft.Office.Interop.Excel.Range = Nothing)
        ' The type is stored as passed so this entry can be matched to its report.
        ReportType = p_ReportType
        ' Label and warning text both come from the report type together with the setup in
        ' use.
        ReportName = Utilities.GetHeaderLabelForReportType(p_ReportType, p_Reportsetup)
        ' p_ExcelRange is passed on as given, Nothing when the warning needs no range.
        ReportWarning = Utilities.GetReportWarningMessage(p_ReportType, p_Reportsetup, p_WarningMessageType, p_ExcelRange)
    End Sub

    ''' <summary>
    ''' Use this role as a dummy in order to put in a section label in the tree view
    ''' </summary>
    ''' <param name="p_ReportType">The type of this report</param>
    ''' <param name="p_ReportName">The name to display</param>
    ''' <param name="p_ReportWarning">The text for the warning</param>
    Public Sub New(ByVal p_ReportType As Main.ReportType, ByVal p_ReportName As String, ByVal p_ReportWarning As String)
        ' Every entry built by this constructor carries DummyReportType, whatever p_ReportType
        ' is passed, which marks it as a section label.
        ReportType = DummyReportType
        ReportName = p_ReportName
        ReportWarning = p_ReportWarning
    End Sub

End Class
