Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.Risk.Reporting
Imports Galvator.DT.XLUtil

''' <summary>
''' Starts quick reports from simulation results and reports on completed optimizations.
''' </summary>
Class QuickReport

#Region "Public Shared Sub Start()"

    Public Shared Sub Start(ByVal p_ReportType As ReportType)
        ' Do not proceed if neither a simulation result exists nor a short form report is being generated!
        If (g_Simulation.Results Is Nothing) And (p_ReportType <> ReportType.ShortForm) Then
            ' A short form report may proceed without results; any other type exits silently.
            Exit Sub
        End If

        ' VB And does not short-circuit, so the active workbook is looked up even for short
        ' form.
        If Not g_Context.KnownWorkbook(g_Context.ExcelApplication.ActiveWorkbook).HasSimulationResults _
                   And (p_ReportType <> ReportType.ShortForm) Then
            ' if the active workbook does not have simulation results, for which browse results is true,
            ' then try to see if any other open workbook does and activate that one
            For Each riskwb As Main.RiskWorkbook In g_Context.KnownWorkbooks
                If riskwb.HasSimulationResults Then
                    ' The first known workbook with results becomes active, in the order
                    ' KnownWorkbooks lists them.
                    riskwb.Workbook.Activate()
                    Exit For
                End If
            Next

            ' Do not proceed if we do not have a workbook enabled for results browsing.
            If Not g_Context.KnownWorkbook(g_Context.ExcelApplication.ActiveWorkbook).HasSimulationResults Then
                ' Checked again after the loop, because no known workbook may have had
                ' results.
                Throw New PalDisplayableException(g_Context.ResourceString(LocalizedStringCategory.Message, "QuickReport_Message_NoWorkbookWithSumulationResults"))
            End If
        End If

        ' The setup uses whichever workbook is active now, which may be the one activated
        ' above.
        Dim setup As New ReportSetup(g_Context, "Jordan", p_ReportType, g_Context.ExcelApplication.ActiveWorkbook, False)
        If p_ReportType <> ReportType.ShortForm Then
            ' If the user cancels either setup dialog, the method returns without a report.
            If Not ReportSetupDialogController.Display(g_Simulation.Results, setup) Then
                Exit Sub
            End If
        Else
            If Not ReportSetupMultipleDialogController.Display(g_Simulation.Results, setup) Then
                Exit Sub
            End If
        End If

        If setup.GenerateReport Then

            ' If this is a short form report, automatic report generation needs to be suppressed.
            If p_ReportType = ReportType.ShortForm Then
                ' Automatic generation is switched off for short form before output, not
                ' before the dialog.
                setup.AutomaticallyGenerateReports = False
            End If

            ReportServer.OutputReport(g_Simulation.Results, setup, False)
        End If
    End Sub

#End Region

#Region "Public Sub OptimizationReport()"

    ''' <summary>
    ''' Display optimization report dialog and generate selected report type.
    ''' </summary>
    Public Sub OptimizationReport(p_OptimizationReportType As DT.Reporting.OptimizationReport)
        ' Throws when no workbook holds a completed optimization.
        Dim optModel As OptModelInWorkbook = OptUtilsGeneral.GetWorkbookWithCompletedOptimization(g_Context)
        If optModel Is Nothing Then
            Throw New PalDisplayableException(g_Context.ResourceString(LocalizedStringCategory.Message, "OptimizationReports_ErrorMessage_NoInfoAboutPerformedOptimizations"))
        End If

        ' Report placement starts from the stored optimization option.
        Dim outputWorkbookType As DT.Reporting.ReportExcelWorkbookType = g_Context.OptStoppingOptions.ReportsGenerateIn
        If DT.Reporting.ReportPlacementOptionsDialog.DisplayDialog(g_Context, Nothing, outputWorkbookType) Then

            ' Types not listed here record no telemetry, but the report is still created.
            Select Case p_OptimizationReportType
                Case DT.Reporting.OptimizationReport.Summary
                    ' Telemetry reporting.
                    g_Context.Telemetry.RecordEvent_OptimizerReports_OptimizationSummary()
                Case DT.Reporting.OptimizationReport.LogAllTrials
                    ' Telemetry reporting.
                    g_Context.Telemetry.RecordEvent_OptimizerReports_LogAllTrials()
                Case DT.Reporting.OptimizationReport.LogProgressSteps
                    ' Telemetry reporting.
                    g_Context.Telemetry.RecordEvent_OptimizerReports_LogProgressSteps()
            End Select

            Galvator.Risk.Reporting.ReportServer.CreateOptimizationReport(optModel, g_Context, p_OptimizationReportType, outputWorkbookType, Nothing)
        End If
    End Sub

#End Region

End Class
