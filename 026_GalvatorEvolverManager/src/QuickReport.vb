' Builds an optimization report on demand for a workbook with a completed optimization, after the
' user confirms where to place it. When no such workbook exists, a localized error that can be
' displayed to the user is raised.
Option Explicit On
Imports Microsoft.Office.Interop

Public Class QuickReport

#Region "Creating optimization report"

    Public Shared Sub OptimizationReport(ByVal p_OptimizationReportType As DT.Reporting.OptimizationReport)
        Dim l_CompletedModel As Main.OptModelInWorkbook = Main.OptUtilsGeneral.GetWorkbookWithCompletedOptimization(g_Context)
        If l_CompletedModel Is Nothing Then
            Throw New DT.Core.PalDisplayableException( _
                                    g_Context.ResourceString(DT.Core.LocalizedStringCategory.ErrMessage, "OptimizationReports_ErrorMessage_NoInfoAboutPerformedOptimizations", Nothing, Nothing, Nothing, Nothing))
        End If
        Dim l_ReportExcelWorkbookType As Galvator.DT.Reporting.ReportExcelWorkbookType
        l_ReportExcelWorkbookType = g_Context.OptStoppingOptions.ReportsGenerateIn

        ' The placement is preset from the saved options, and the report is created only when the
        ' dialog returns True; no specific workbook is passed.
        If DT.Reporting.ReportPlacementOptionsDialog.DisplayDialog(g_Context, Nothing, l_ReportExcelWorkbookType) = True Then
            Reporting.ReportServer.CreateOptimizationReport(l_CompletedModel, g_Context, p_OptimizationReportType, l_ReportExcelWorkbookType, Nothing)
        End If

    End Sub

#End Region

End Class
