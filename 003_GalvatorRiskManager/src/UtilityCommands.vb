' Carries out the Utils menu commands of the Excel add-in by driving shared globals such as
' g_Context, g_ExcelApplication, g_Simulation and g_DebugLog. The data viewer command reads the
' current selection, lets the user adjust options, and then opens either a single graph or a
' summary window. The simulation file commands log an indented entry, log and rethrow any
' exception, and close the indent in Finally, so cancelled dialogs and errors still leave the log
' balanced. All user text comes through GetResourceString, which puts every key under one prefix.
Imports System.IO

Imports Galvator.Risk.Main
Imports Galvator.Risk.Reporting

''' <summary>
''' Contains code that implements the commands available to users under the Utils menu
''' </summary>
Public Class UtilityCommands

    Public Shared Sub ShowDataViewer()
        Dim l_ExcelRange = DT.XLUtil.XLApplication.SelectionModified(g_ExcelApplication, False, True, True, True)
        Dim l_FirstCellValue As Object = CType(l_ExcelRange.Cells(1), Microsoft.Office.Interop.Excel.Range).Value
        ' Names are assumed to be present when the first selected cell holds text: a header such
        ' as "Revenue" gives True, while a number gives False.
        Dim l_NamesInFirstCell As Boolean = TypeOf (l_FirstCellValue) Is String

        Dim l_Options As New Risk.Main.DataViewerOptions(
            l_ExcelRange,
            DT.XLUtil.ExcelVariableLayout.Rows,
            l_NamesInFirstCell,
            DT.XLUtil.DataExclusionMode.Error,
            DT.XLUtil.CorrelationCalculationMethod.SpearmanRankOrder)

        ' A cancelled dialog returns before any dataset is built. Later lines read from l_Options
        ' rather than the locals, so any changes made in the dialog take effect.
        If (Not DataViewerOptionsDialogController.Display(l_Options)) Then Return

        Dim l_ExcelDataSet = New DT.DataViewer.ExcelDataSet(l_Options.ExcelRange, l_Options.VariableLayout, l_Options.NamesInFirstCells, l_Options.DataExclusionMode, l_Options.CorrelationCalculationMethod,
                                                            25, True)

        ' A count of exactly one opens a single graph with the graphing preferences applied. Any
        ' other count, zero included, opens the summary window.
        If (l_ExcelDataSet.Count = 1) Then
            Dim l_Graph As DT.Graphing.Graph = DT.DataViewer.SingleGraphWindow.MakeSingleVariableGraph(l_ExcelDataSet(0), g_Context)
            g_Context.Preferences.Graphing.ApplyPreferencesToGraph(l_Graph)

            Dim l_Controller = New DataViewerSingleGraphWindowController(l_Graph)
            l_Controller.Display(Nothing)
        Else
            Dim l_Settings As New DT.DataViewer.Settings(g_Context, l_ExcelDataSet, l_Options.ExcelRange,
                                                         "X", DataViewerSummaryWindowController.DefaultSettingsBlob)
            Dim l_Controller = New DataViewerSummaryWindowController(l_Settings)
            l_Controller.Display(Nothing)
        End If
    End Sub


    Public Shared Sub OpenSimulationFile()
        g_DebugLog.WriteText("OpenSimulationFile", True)

        Try
            Dim l_Filename As String
            Using l_Dialog As New System.Windows.Forms.OpenFileDialog
                l_Dialog.Title = GetResourceString("MiscText_OpenSimulationFileDialogTitle")
                l_Dialog.AddExtension = True
                l_Dialog.Filter = $"{GetResourceString("MiscText_SimulationResultsFileType")}|*.RSK5"
                If (l_Dialog.ShowDialog(DT.XLUtil.XLApplication.Win32Window(g_ExcelApplication)) <> System.Windows.Forms.DialogResult.OK) Then
                    ' Exit Sub inside the Try still runs the Finally block, so the log indent is
                    ' closed on cancel.
                    Exit Sub
                End If

                l_Filename = l_Dialog.FileName
            End Using
            g_DebugLog.WriteText($"Filename: {l_Filename}", False)

            ' Modeless windows are closed before the review file replaces the data held in
            ' g_Context.HVars.
            g_Context.CloseAllModelessWindows()
            DT.Core.RskLib.RSK7_LoadReviewFile(g_Context.HVars, l_Filename)

            ' The results object is rebuilt from the native context and marked RunCompleted. The
            ' Excel interface is then refreshed and the workbook recalculated so the sheets
            ' reflect the loaded data.
            g_Simulation.SetResults(New SimulationResults(g_Context, New DT.Simulation.Excel.RunResults(g_Context.NativeContext),
                                                          ResultsRunStatus.RunCompleted, Nothing, False))
            g_ExcelInterface.Update(True, True, True)
            g_ExcelApplication.Calculate()

            g_Context.Telemetry.RecordEvent_Utilities_OpenSimulationFile()
        Catch ex As Exception
            g_DebugLog.WriteText($"Error: {ex.Message}", False)
            ' A bare Throw keeps the original stack trace after the message is logged.
            Throw
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub


    Public Shared Sub SaveSimulationFile()
        g_DebugLog.WriteText("SaveSimulationFile", True)

        Try
            ' Having no results and having what-if results are treated alike. A message is shown,
            ' and Return still runs Finally.
            If (g_Simulation.Results Is Nothing OrElse g_Simulation.Results.IsWhatIfAnalysis) Then
                g_Context.DisplayAppMessage(GetResourceString("Message_NoSimulationResultsToSave"), False, Nothing)
                Return
            End If

            Dim l_DefaultSimFilename As String
            ' Any failure to find the active workbook among the known workbooks leaves the default
            ' as Nothing. Both Path calls below then return Nothing instead of throwing.
            Try
                l_DefaultSimFilename = g_Context.KnownWorkbooks.Item(g_ExcelApplication.ActiveWorkbook).DefaultExternalSimFilePath
            Catch
                l_DefaultSimFilename = Nothing
            End Try

            Dim l_Filename As String
            Using l_Dialog As New System.Windows.Forms.SaveFileDialog
                l_Dialog.Title = GetResourceString("MiscText_SaveSimulationFileDialogTitle")
                l_Dialog.AddExtension = True
                l_Dialog.Filter = $"{GetResourceString("MiscText_SimulationResultsFileType")}|*.RSK5"
                l_Dialog.FileName = Path.GetFileNameWithoutExtension(l_DefaultSimFilename)
                l_Dialog.InitialDirectory = Path.GetDirectoryName(l_DefaultSimFilename)
                If (l_Dialog.ShowDialog(DT.XLUtil.XLApplication.Win32Window(g_ExcelApplication)) <> System.Windows.Forms.DialogResult.OK) Then
                    Exit Sub
                End If

                l_Filename = l_Dialog.FileName
            End Using
            g_DebugLog.WriteText($"Filename: {l_Filename}", False)

            DT.Core.RskLib.RSK7_SaveReviewFile(g_Context.HVars, l_Filename)

            g_Context.Telemetry.RecordEvent_Utilities_SaveSimulationFile()
        Catch ex As Exception
            g_DebugLog.WriteText($"Error: {ex.Message}", False)
            Throw
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

#Region "Model reports"
    ''' <summary>
    ''' The result is whatever string Report.GenerateTemplateReport returns. p_Settings is only
    ''' read, despite being passed ByRef.
    ''' </summary>
    Public Shared Function GenerateTemplateReport(ByRef p_Settings As TemplateSheetSettings) As String
        Dim l_Result As String = Nothing

        g_Context.CloseAllModelessWindows()

        Dim l_Report As New DT.Reporting.Report(New DT.Reporting.DXReportObject())
        ' Update report options :- 
        l_Report.DevExReport.ReportOutput = p_Settings.ApplicationType
        l_Report.DevExReport.ReportName = GetResourceString("MiscText_TemplateReportName")
        l_Report.DevExReport.ColorScheme = DT.Reporting.ReportColorScheme.ActualColors
        l_Report.DevExReport.ReportWhichExcelWorkbook = p_Settings.ExcelWorkbookType

        ' Progress is shown only for more than one template sheet: two sheets show it, one does
        ' not.
        l_Report.ShowProgress = (g_Context.KnownWorkbooks.NumTemplateSheets > 1)

        l_Result = l_Report.GenerateTemplateReport(g_Context, "RiskTemplate_", True, Nothing)

        ' The null-conditional call lets the report finish even when no telemetry object exists.
        g_Context.Telemetry?.RecordEvent_Reports_CreateTemplate()

        Return l_Result
    End Function

#End Region

    ''' <summary>
    ''' The key is built as "UtilityCommands_" plus the partial key, so
    ''' "MiscText_TemplateReportName" becomes "UtilityCommands_MiscText_TemplateReportName". It is
    ''' looked up in the MainUI category, with up to four substitution arguments passed through
    ''' unchanged.
    ''' </summary>
    Private Shared Function GetResourceString(p_PartialResourceKey As String, Optional p_SubstitutionArg0 As String = Nothing,
                                              Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing,
                                              Optional p_SubstitutionArg3 As String = Nothing) As String
        Return g_Context.ResourceString(DT.Core.LocalizedStringCategory.MainUI, $"UtilityCommands_{p_PartialResourceKey}",
                                        p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

End Class
