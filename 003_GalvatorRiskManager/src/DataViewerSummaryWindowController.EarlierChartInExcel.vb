' Controls a summary window of the data viewer. The constructor builds the window with the
' context's descending-percentile preference and keeps typed handles to the view and its graph
' control, and the private handlers run in response to their events through Handles clauses.
' Default settings pass between the view and a registry value under the persistence path. Graph
' drags open a separate single-graph window at the drop point, and report and Excel-chart requests
' are forwarded with a user query or error reporting.
Imports Galvator.DT.DataViewer
Imports Galvator.DT.CoreUI
Imports DT_CoreUI = Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports DT_XLUtil = Galvator.DT.XLUtil
Imports Galvator.DT.Reporting

Friend Class DataViewerSummaryWindowController
    Inherits WindowController

    Private WithEvents m_View As ISummaryWindow
    Private WithEvents m_GraphControl As GraphControl

    Public Sub New(ByVal p_DataViewerSettings As Settings)
        MyBase.New(New SummaryWindow(g_Context, p_DataViewerSettings, g_Context.Preferences.CumulativeDescendingPercentiles), True, True)
        ' Form is cast to ISummaryWindow here, and assigning the WithEvents field is what attaches
        ' every m_View handler below, so it must follow the base construction.
        m_View = Me.Form
        m_GraphControl = m_View.GraphControl
    End Sub

    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()
        ' Setting the WithEvents field to Nothing detaches the view's handlers, while
        ' m_GraphControl keeps its reference and its handler.
        m_View = Nothing
    End Sub

#Region " Settings Persistence"

    ''' <summary>
    ''' Shared, so every controller reads and writes the same registry value; the persistence path
    ''' is fetched again on each access.
    ''' </summary>
    Public Shared Property DefaultSettingsBlob() As String
        Get
            Return Galvator.DT.Core.RegistryUtil.ReadValue(g_Context.SettingDefaults.RegistryPersistencePath(False) & "\Data Viewer", "Settings", "")
        End Get
        Set(ByVal value As String)
            Galvator.DT.Core.RegistryUtil.WriteValue(g_Context.SettingDefaults.RegistryPersistencePath(False) & "\Data Viewer", "Settings", value)
        End Set
    End Property

    Private Sub ApplicationDefaultsChanged(ByVal p_SettingsBlob As String) Handles m_View.PersistDefaultSettings
        DefaultSettingsBlob = p_SettingsBlob
    End Sub
    ''' <summary>
    ''' The view receives the stored blob through the ByRef argument rather than a return value.
    ''' </summary>
    Private Sub RequestDefaultSettings(ByRef p_SettingsBlob As String) Handles m_View.RequestDefaultSettings
        p_SettingsBlob = DefaultSettingsBlob
    End Sub
#End Region

#Region " Graph Creation and Display "

    Private Sub ApplyPreferencesToGraph(ByVal p_Graph As Graph) Handles m_View.ApplyPreferencesToGraph
        g_Context.Preferences.Graphing.ApplyPreferencesToGraph(p_Graph)
    End Sub

    Private Sub GraphDragOccurred(ByVal p_Graph As Graph, ByVal p_Location As Point) Handles m_View.GraphDragOccurred
        Dim newWinController As New DataViewerSingleGraphWindowController(p_Graph)
        Dim position As New FormPosition(p_Location, True)
        newWinController.Display(position)
    End Sub
#End Region

#Region " Report Request "

    Private Sub SummaryViewReportRequested(ByVal p_ReportType As ReportDestinationType) Handles m_View.SummaryViewReportRequested
        Dim report As New Report(New DXReportObject)
        With report
            .DevExReport.ReportOutput = p_ReportType
            .DevExReport.ReportName = Form.Text
            ' Only workbook output queries the user, with the report's color scheme and workbook
            ' choice; if the dialog returns False the request ends without generating anything.
            If (.DevExReport.ReportOutput = ReportDestinationType.ReportToWorkbook) Then
                If (ExcelReportDestinationQueryDialog.QueryUser(g_Context, Me.Form, .DevExReport.ColorScheme, .DevExReport.ReportWhichExcelWorkbook)) = False Then
                    Return
                End If
            End If
            m_View.GenerateSummaryViewReport(report)
        End With
    End Sub

#End Region

#Region " Help "

    Private Sub DisplayHelp() Handles m_View.DisplayHelp
        g_Context.DisplayHelp(HelpContext.SummaryWindow)
    End Sub

    Private Sub DisplaySummaryColumnConfigurationDialogHelp() Handles m_View.DisplaySummaryColumnConfigurationDialogHelp
        g_Context.DisplayHelp(HelpContext.SummaryWindow)
    End Sub

#End Region

#Region "Event Handler"
    ''' <summary>
    ''' This method handles the event when a user clicks the 'Chart In Excel' button on the graph preview screen
    ''' </summary>
    Private Sub GraphControl_ChartInExcelRequest(sender As Object, e As EventArgs) Handles m_GraphControl.ChartInExcelRequest

        ' Failures in getting the creator or building the chart are shown to the user instead of
        ' escaping the event handler.
        Try
            Dim ChartInExcelCreator As Object = g_Application.GetChartInExcelCreator()

            m_GraphControl.Graph.ChartInExcelInteractive(ChartInExcelCreator, Me.Form)

        Catch MyException As Exception
            g_Context.DisplayAppException(MyException, "Chart in Excel failed.", False)
        End Try
    End Sub

#End Region

End Class
