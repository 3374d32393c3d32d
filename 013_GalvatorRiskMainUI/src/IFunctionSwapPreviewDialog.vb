' Declares a preview dialog that lists FunctionSwapPreview items for a workbook name. Its
' GenerateReportRequested event and GenerateReport method pair a report request with its delivery,
' as in the statistics window.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main

Public Interface IFunctionSwapPreviewDialog

#Region "Events"
    Event GenerateReportRequested(ByVal p_ReportType As DT.Reporting.ReportDestinationType)
#End Region

#Region "Public Methods"

    ReadOnly Property DialogConfiguration() As FunctionSwapInPreviewDialogConfiguration

    Sub SetDialogState(ByVal p_Workbook As String, ByVal p_Previews As IEnumerable(Of FunctionSwapPreview))
    ''' <summary>
    ''' Because the argument is ByRef, the dialog can return a different sequence from the one
    ''' SetDialogState received.
    ''' </summary>
    Sub GetDialogState(ByRef p_Previews As IEnumerable(Of FunctionSwapPreview))

    Sub GenerateReport(ByVal p_Report As DT.Reporting.Report)

#End Region

End Interface
