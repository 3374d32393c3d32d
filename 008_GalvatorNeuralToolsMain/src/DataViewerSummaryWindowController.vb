' Drives the data viewer's summary window: it builds the window, casts it to ISummaryWindow and
' reacts to the events that interface raises. Default settings travel as one string blob between
' the view and a registry value shared by all instances through a Shared property. Dragging a
' graph out opens it in its own single-graph window at the drop point. Report requests are
' configured here and handed back to the view to generate. Once the form closes, the WithEvents
' reference is cleared, which unhooks every handler in this class.
Option Explicit On
Option Strict On

Imports Galvator.DT.Core
Imports Galvator.DT.DataViewer
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports CUI = Galvator.DT.CoreUI

Friend Class DataViewerSummaryWindowController
    Inherits WindowController

#Region " Other Dependent Objects "
    Private WithEvents m_View As ISummaryWindow
#End Region

#Region " Constructors / Destructors "
    Public Sub New(ByVal p_DataViewerSettings As Settings)
        ' The window is built here, before m_View is assigned from Form, and its events reach this
        ' class only once that WithEvents field is set.
        MyBase.New(New SummaryWindow(g_Context, p_DataViewerSettings, False), False, True)
        ' ^ Do not display Help button on Summary View form since we do not have context-sensitive help for this
        m_View = CType(Form, ISummaryWindow)
    End Sub
#End Region

#Region " WindowController Overrides "
    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()
        m_View = Nothing
    End Sub
#End Region

#Region " Persisted Defaults "
    Public Shared Property DefaultSettingsBlob() As String
        Get
            ' An empty string comes back when the value has never been written, for example on
            ' first use.
            Return CStr(RegistryUtil.ReadValue(g_Context.RegistryPersistencePath + "\Data Viewer", "Settings", ""))
        End Get
        Set(ByVal Value As String)
            RegistryUtil.WriteValue(g_Context.RegistryPersistencePath + "\Data Viewer", "Settings", Value)
        End Set
    End Property

    Private Sub ApplicationDefaultsChanged(ByVal p_SettingsBlob As String) Handles m_View.PersistDefaultSettings
        DefaultSettingsBlob = p_SettingsBlob
    End Sub

    ''' <summary>
    ''' ByRef lets the view read the stored blob back through the event's argument.
    ''' </summary>
    Private Sub RequestDefaultSettings(ByRef p_SettingsBlob As String) Handles m_View.RequestDefaultSettings
        p_SettingsBlob = DefaultSettingsBlob
    End Sub

    Private Sub GraphDragOccurred(ByVal p_Graph As Graph, ByVal p_Location As System.Drawing.Point) Handles m_View.GraphDragOccurred
        Dim l_Controller As New DataViewerSingleGraphWindowController(p_Graph)
        Dim l_FormPosition As New CUI.FormPosition(p_Location, False, 1.0)
        l_Controller.Display(l_FormPosition)
    End Sub
#End Region

#Region " Reporting "
    Private Sub SummaryViewReportRequested(ByVal p_ReportType As ReportDestinationType) Handles m_View.SummaryViewReportRequested
        Dim l_Report = New Report(New DXReportObject)
        With l_Report
            .DevExReport.ReportOutput = p_ReportType
            .DevExReport.ReportName = Form.Text

            ' If doing Excel, also ensure other Excel-specific characteristics
            If .DevExReport.ReportOutput = ReportDestinationType.Excel Then
                ' If the user cancels the Excel options query, the method returns before
                ' GenerateSummaryViewReport, so no report is produced.
                Dim l_KeepGoing As Boolean = ExcelReportDestinationQueryDialog.QueryUser(g_Context, Form, .DevExReport.ColorScheme, .DevExReport.ReportWhichExcelWorkbook, True, -1)
                If Not l_KeepGoing Then Exit Sub
            End If
        End With

        m_View.GenerateSummaryViewReport(l_Report)
    End Sub
#End Region

#Region " Support for Events from Host Object "
    Private Sub DisplayHelp() Handles m_View.DisplayHelp
        ' We do not have a help button on Summary View as it has no context-sensitive help.  Therefore ignore.
    End Sub

    Private Sub DisplaySummaryColumnConfigurationDialogHelp() Handles m_View.DisplaySummaryColumnConfigurationDialogHelp
    End Sub
#End Region

End Class
