' Hosts a summary data viewer window and answers the requests its view raises through events, so
' the view needs no knowledge of the application's services. The constructor builds the window,
' then keeps its interface and its graph control so that the handlers below receive their events.
' Default settings pass between the view and the registry as a single string blob through a shared
' property. Graph drags open a separate single-graph window, and report requests prepare a report
' object before the view fills it. Help and Excel chart requests go through the global context.
Imports System.Drawing
Imports System.Windows.Forms
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.DataViewer
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Friend Class DataViewerSummaryWindowController
    Inherits WindowController


    'We use the local variable because it is an interface, allowing us to get strong typing without
    'depending on a specific data viewer implementation.
    Private WithEvents m_View As ISummaryWindow
    Private WithEvents m_GraphControl As GraphControl

#Region " Construction "

    Public Sub New(ByVal p_DataViewerSettings As Settings)

        MyBase.New(New SummaryWindow(g_Context, p_DataViewerSettings, g_Context.Preferences.CumulativeDescendingPercentiles), True, True)

        ' Casting the base class's Form to the interface attaches the view's events to the
        ' handlers below; the cast throws if the window does not implement ISummaryWindow.
        m_View = CType(Form, ISummaryWindow)

        ' Capturing the graph control here attaches its ChartInExcelRequest event to the handler
        ' at the end.
        m_GraphControl = m_View.GraphControl

    End Sub

    Protected Overrides Sub OnFormClosed()

        MyBase.OnFormClosed()

        ' Setting a WithEvents field to Nothing detaches its handlers from the closed view.
        m_View = Nothing

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Both accessors use the same registry key and value name, so a saved blob is what a later
    ''' read returns; the last argument to ReadValue is the fallback when nothing is stored.
    ''' </summary>
    Public Shared Property DefaultSettingsBlob() As String
        Get
            Return RegistryUtil.ReadValue(g_Context.SettingDefaults.RegistryPersistencePath(False) & "\Data Viewer", "Settings", "")
        End Get
        Set(ByVal p_Value As String)
            RegistryUtil.WriteValue(g_Context.SettingDefaults.RegistryPersistencePath(False) & "\Data Viewer", "Settings", p_Value)
        End Set
    End Property

#End Region

#Region " Event Handlers "

    Private Sub ApplicationDefaultsChanged(ByVal p_SettingsBlob As String) Handles m_View.PersistDefaultSettings

        'Save the supplied blob
        DefaultSettingsBlob = p_SettingsBlob

    End Sub

    ''' <summary>
    ''' ByRef lets the view receive the stored blob through the event argument.
    ''' </summary>
    Private Sub RequestDefaultSettings(ByRef p_SettingsBlob As String) Handles m_View.RequestDefaultSettings

        p_SettingsBlob = DefaultSettingsBlob

    End Sub

    Private Sub ApplyPreferencesToGraph(ByVal p_Graph As Graph) Handles m_View.ApplyPreferencesToGraph

        g_Context.Preferences.Graphing.ApplyPreferencesToGraph(p_Graph)

    End Sub

    Private Sub GraphDragOccurred(ByVal p_Graph As Graph, ByVal p_Location As Point) Handles m_View.GraphDragOccurred

        Dim l_Controller As New DataViewerSingleGraphWindowController(p_Graph)
        ' Places the new window using the location where the drag ended.
        Dim l_Position As New FormPosition(p_Location, True, 1.0)
        l_Controller.Display(l_Position)

    End Sub

    'check to see what type of report is being genrated, and then have the view genrate it.
    Private Sub SummaryViewReportRequested(ByVal p_ReportType As ReportDestinationType) Handles m_View.SummaryViewReportRequested

        Dim l_Report As New Report(New DXReportObject)
        With l_Report
            .DevExReport.ReportOutput = p_ReportType
            .DevExReport.ReportName = Form.Text

            ' For Excel output the user first chooses the workbook and colour scheme; cancelling
            ' returns before the view generates anything.
            If .DevExReport.ReportOutput = ReportDestinationType.Excel Then
                If Not ExcelReportDestinationQueryDialog.QueryUser(g_Context, Form, .DevExReport.ColorScheme, .DevExReport.ReportWhichExcelWorkbook, True, -1) Then
                    Return
                End If
            End If
        End With

        m_View.GenerateSummaryViewReport(l_Report)

    End Sub

    Private Sub DisplayHelp() Handles m_View.DisplayHelp

        g_Context.DisplayHelp(HelpContext.MultiDataViewerWindow)

    End Sub

    Private Sub DisplaySummaryColumnConfigurationDialogHelp() Handles m_View.DisplaySummaryColumnConfigurationDialogHelp
        g_Context.DisplayHelp(HelpContext.MultiDataViewerWindow)
    End Sub

    Private Sub GraphControl_ChartInExcelRequest(sender As Object, e As EventArgs) Handles m_GraphControl.ChartInExcelRequest
        ' Failures while charting are shown to the user instead of propagating out of the event
        ' handler.
        Try
            m_GraphControl.Graph.ChartInExcelInteractive(Form)
        Catch l_Ex As Exception
            g_Context.DisplayAppException(l_Ex, "Chart in Excel failed.", False)
        End Try
    End Sub

#End Region

End Class
