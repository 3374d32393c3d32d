' Holds the add-in's shared globals and drives the Data Viewer summary window. The controller
' builds a SummaryWindow from g_Context and the given settings, then receives its events through
' the WithEvents view field. Its handlers do several jobs: they keep default settings in the
' registry under the context's persistence path, open a single-graph window when a graph is
' dragged out, and build reports. They also show help through the late-bound g_StatTools object
' and chart graphs in Excel. g_Context must be set before any controller is created or any handler
' runs.
Option Strict On
Option Explicit On

Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil


''' <summary>
''' Process-wide state read by the controllers and data sets; g_StatTools is typed Object, so its
''' members are reached late-bound.
''' </summary>
Friend Module Globals

    Public g_StatTools As Object
    Public g_DebugLog As DebugLog
    Public g_ExcelApplication As Microsoft.Office.Interop.Excel.Application
    Public g_Context As StatToolsContext

End Module

''' <summary>
''' Help topic ids handed to the StatTools ShowHelp method; both help handlers below pass
''' DataViewerCommand.
''' </summary>
Public Enum HelpContext As Integer
    None = 0
    DataViewerCommand = 10070
End Enum

Friend Class DataViewerSummaryWindowController
    Inherits WindowController

    Public Sub New(ByVal p_DataViewerSettings As DataViewer.Settings)

        MyBase.New(New DataViewer.SummaryWindow(g_Context, p_DataViewerSettings, False), False, True)

        ' Form is the SummaryWindow built just above, so the cast holds; assigning the WithEvents
        ' field is what wires up every Handles clause in this class.
        m_View = CType(Form, DataViewer.ISummaryWindow)

    End Sub

    Protected Overrides Sub OnFormClosed()

        MyBase.OnFormClosed()

        ' Clearing the WithEvents field detaches the handlers, so the closed window can raise
        ' nothing further into this controller.
        m_View = Nothing

    End Sub

    Public Shared Property DefaultSettingsBlob() As String
        Get
            ' The empty string is passed as the fallback value for the "Settings" entry.
            Return RegistryUtil.ReadValue(g_Context.RegistryPersistencePath & "\Data Viewer",
                                          "Settings",
                                          "")
        End Get
        Set(ByVal Value As String)
            RegistryUtil.WriteValue(g_Context.RegistryPersistencePath & "\Data Viewer",
                                    "Settings",
                                    Value)
        End Set
    End Property

    Private Sub ApplicationDefaultsChanged(ByVal p_SettingsBlob As String) Handles m_View.PersistDefaultSettings

        DefaultSettingsBlob = p_SettingsBlob

    End Sub

    Private Sub RequestDefaultSettings(ByRef p_SettingsBlob As String) Handles m_View.RequestDefaultSettings

        p_SettingsBlob = DefaultSettingsBlob

    End Sub

    Private Sub GraphDragOccurred(ByVal p_Graph As Galvator.DT.Graphing.Graph,
                                  ByVal p_Location As Point) Handles m_View.GraphDragOccurred

        Dim Controller As New DataViewerSingleGraphWindowController(p_Graph)

        Dim FormPosition As New CoreUI.FormPosition(p_Location, False, 1.0)

        Controller.Display(FormPosition)

    End Sub

    Private Sub SummaryViewReportRequested(ByVal p_ReportType As ReportDestinationType) Handles m_View.SummaryViewReportRequested

        Dim Report As New Reporting.Report(New DXReportObject)

        With Report

            .DevExReport.ReportOutput = p_ReportType

            .DevExReport.ReportName = Form.Text

            ' Only Excel output asks the user where to write; if the dialog returns False the
            ' handler exits and no report is generated.
            If .DevExReport.ReportOutput = ReportDestinationType.Excel Then

                If ExcelReportDestinationQueryDialog.QueryUser(Globals.g_Context, Form, .DevExReport.ColorScheme, .DevExReport.ReportWhichExcelWorkbook, True, -1) = False Then Exit Sub

            End If

        End With

        m_View.GenerateSummaryViewReport(Report)

    End Sub

    Private Shadows Sub DisplayHelp() Handles m_View.DisplayHelp

        If Globals.g_StatTools IsNot Nothing Then

            CallByName(Globals.g_StatTools, "ShowHelp", CallType.Method, HelpContext.DataViewerCommand)

        End If

    End Sub

    Private Sub DisplaySummaryColumnConfigurationDialogHelp() Handles m_View.DisplaySummaryColumnConfigurationDialogHelp

        If Globals.g_StatTools IsNot Nothing Then

            CallByName(Globals.g_StatTools, "ShowHelp", CallType.Method, HelpContext.DataViewerCommand)

        End If

    End Sub

    Private Sub ChartInExcel(ByVal p_Graph As Galvator.DT.Graphing.Graph) Handles m_View.ChartInExcel

        Try

            p_Graph.ChartInExcelInteractive(Form)

        Catch ex As Exception

            ' Failures are shown to the user through the context rather than propagating out of
            ' the view's event.
            g_Context.DisplayAppException(ex, "Chart in Excel failed.", False)

        End Try

    End Sub

#Region "View Methods and Properties"

    Private WithEvents m_View As DataViewer.ISummaryWindow

#End Region

End Class
