Imports Galvator.Risk.Main
Imports Galvator.DT.Reporting
Imports Galvator.Risk.SRA
Imports Galvator.Risk.Reporting
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Optimization
Imports System.IO
Imports Galvator.DT.XLUtil

''' <summary>
''' Shared handlers for schedule import, audit, Gantt charts and copying of model tasks.
''' </summary>
Public Class ScheduleCommands

#Region "Public Shared Sub ImportSchedule()"

    ''' <summary>
    ''' This method runs the steps for importing a schedule.
    ''' </summary>
    Public Shared Sub ImportSchedule()
        ' Check if an optimization model is present in an open workbook.
        ' Importing is currently disabled if it is.
        Dim wbWithOptimModel As String = OptimizationUtils.FindWorkbookContainingOptimizationModel(g_Context)

        ' Stops before any prompt when an open workbook holds an optimization model. The
        ' message names that workbook and nothing else changes.
        If wbWithOptimModel IsNot Nothing Then
            g_Context.DisplayAppMessage(GetMessageString("OptimizationModelFound", wbWithOptimModel))
            Exit Sub
        End If

        ' We check whether simulation results are present towards the end, presently.
        If (g_Simulation.Results Is Nothing) OrElse g_Context.DisplayAppYesNoQuery(GetMessageString("ConfirmToClearSimulationResults")) Then
            ' present the dialog for importing
            Dim HasChanged As Boolean
            ' Reached only when there are no results or the user agreed to lose them. If the
            ' user declines, the ribbon is not refreshed either.
            HasChanged = g_SRAMain.ImportSchedule()

            ' Results, browse records and cell coloring are reset only when the import really
            ' changed something.
            If HasChanged Then
                ' Clear simulation results, if any
                g_Simulation.ClearResults(False)

                ' clear browse records
                g_Context.KnownWorkbooks.ClearBrowseRecords()

                g_ExcelInterface.ColorCellsManager.UpdateInterfaceForPreferenceChanges(True, False)

                ' Only import activates the ribbon; re-import and clear do not.
                g_ExcelInterface.Ribbon.ActivateAsync()
            End If
            ' Runs even when the import dialog made no change.
            g_ExcelInterface.Ribbon.Update(True)
        End If
    End Sub

#End Region

#Region "Public Shared Sub ReimportSchedule()"

    ''' <summary>
    ''' This method runs the steps for re-importing a schedule.
    ''' </summary>
    Public Shared Sub ReimportSchedule(Optional p_Silent As Boolean = False)
        ' Check if an optimization model is present in an open workbook.
        ' Re-importing is currently disabled if it is.
        Dim wbWithOptimModel As String = OptimizationUtils.FindWorkbookContainingOptimizationModel(g_Context)

        ' Same optimization-model guard as import.
        If wbWithOptimModel IsNot Nothing Then
            g_Context.DisplayAppMessage(GetMessageString("OptimizationModelFound", wbWithOptimModel))
            Exit Sub
        End If

        ' We check whether simulation results are present towards the end, presently.
        If p_Silent OrElse
           (g_Simulation.Results Is Nothing) OrElse
           g_Context.DisplayAppYesNoQuery(GetMessageString("ConfirmToClearSimulationResults")) Then
            ' present the dialog for re-importing
            Dim CopyDone As Boolean = g_SRAMain.ReimportSchedule(p_Silent, False)
            ' With p_Silent True the confirmation is skipped, so any existing results are
            ' cleared here without asking.
            If CopyDone Then
                ' Clear simulation results, if any
                g_Simulation.ClearResults()

                ' clear browse records
                g_Context.KnownWorkbooks.ClearBrowseRecords()

                g_ExcelInterface.ColorCellsManager.UpdateInterfaceForPreferenceChanges(True, False)
            End If
            g_ExcelInterface.Ribbon.Update(True)
        End If
    End Sub

#End Region

#Region "Public Shared Sub ClearSchedule()"

    ''' <summary>
    ''' This method runs the steps to clear an existing schedule.
    ''' </summary>
    Public Shared Sub ClearSchedule()
        ' Clearing always asks first and, unlike import, has no optimization-model check.
        If g_Context.DisplayAppYesNoQuery(GetMessageString("ConfirmToClearSchedule")) Then
            ' When this returns False, results and browse records are kept, but the ribbon is
            ' still refreshed.
            Dim CopyDone As Boolean = g_SRAMain.ClearSchedule
            If CopyDone Then
                ' Clear simulation results, if any
                g_Simulation.ClearResults()

                ' clear browse records
                g_Context.KnownWorkbooks.ClearBrowseRecords()

                g_ExcelInterface.ColorCellsManager.UpdateInterfaceForPreferenceChanges(True, False)
            End If
            g_ExcelInterface.Ribbon.Update(True)
        End If
    End Sub

#End Region

#Region "Public Shared Sub DisplaySettingsDialog()"

    ''' <summary>
    ''' This method runs the steps for opening of the schedule settings dialog.
    ''' </summary>
    Public Shared Sub DisplaySettingsDialog(p_ActiveTab As SRASettingsDialogTab)
        ' Coloring is refreshed only when the dialog reports a change.
        Dim HasChanged As Boolean = g_SRAMain.DisplaySettingsDialog(p_ActiveTab)
        If HasChanged Then
            g_ExcelInterface.ColorCellsManager.UpdateInterfaceForPreferenceChanges(True, False)
        End If
    End Sub

#End Region

#Region "Public Shared Sub DisplayScheduleAuditDialog()"

    ''' <summary>
    ''' This method runs the steps for presenting the audit dialog for a schedule.
    ''' </summary>
    Public Shared Sub DisplayScheduleAuditDialog()
        g_SRAMain.DisplayScheduleAuditDialog()
    End Sub

#End Region

#Region "Public Shared Sub StandardGantt()"

    ''' <summary>
    ''' This method runs through the setup for displaying a standard Gantt chart.
    ''' </summary>
    Public Shared Sub StandardGantt()
        g_SRAMain.StandardGantt()
    End Sub

#End Region

#Region "Public Shared Sub ProbabilisticGantt()"

    ''' <summary>
    ''' This method runs through the setup for displaying a Probabilistic Gantt chart.
    ''' </summary>
    Public Shared Sub ProbabilisticGantt()
        g_SRAMain.ProbabilisticGantt()
    End Sub

#End Region

#Region "Public Shared Sub DisplayModelDefinitionDialog()"

    ''' <summary>
    ''' This method runs the steps for opening of the model definition dialog.
    ''' </summary>
    Public Shared Sub DisplayModelDefinitionDialog()
        Dim HasChanged As Boolean = g_SRAMain.DisplayModelDefinitionDialog()
        If HasChanged Then
            g_ExcelInterface.ColorCellsManager.UpdateInterfaceForPreferenceChanges(True, False)
        End If
    End Sub

#End Region

#Region "Public Shared Sub DisplayClearModelDialog()"

    ''' <summary>
    ''' This method runs the steps for the clearing of the model.
    ''' </summary>
    Public Shared Sub DisplayClearModelDialog()
        Dim HasChanged As Boolean = g_SRAMain.DisplayClearModelDialog()
        If HasChanged Then
            g_ExcelInterface.ColorCellsManager.UpdateInterfaceForPreferenceChanges(True, False)
        End If

    End Sub

#End Region

#Region "Public Shared Sub CopyModelTasks()"

    Public Shared Sub CopyModelTasks()
        Dim theCell As Microsoft.Office.Interop.Excel.Range = TryCast(g_ExcelApplication.Selection, Microsoft.Office.Interop.Excel.Range)
        ' TryCast gives Nothing when the selection is not a Range, such as a chart or shape,
        ' so that case gets the same message as a selection outside the model.
        If theCell Is Nothing OrElse Not g_SRAMain.CheckIfRangeIsInSRAModel(theCell, False) Then
            ' Display the error message and exit
            g_Context.DisplayAppMessage(GetMessageString("SelectSRAModelCells"))
            Exit Sub
        End If
        g_SRAMain.CopyModelTasks(theCell)
        Return
    End Sub

#End Region

#Region "Public Shared Sub PasteModelTasks()"

    ''' <summary>
    ''' This method runs the steps for pasting of model tasks.
    ''' </summary>
    Public Shared Sub PasteModelTasks()
        ' Telemetry at the end is recorded even when the paste is refused.
        Dim theCell As Microsoft.Office.Interop.Excel.Range = TryCast(g_ExcelApplication.Selection, Microsoft.Office.Interop.Excel.Range)

        ' If no cells selected, or selection not in a potential model range, we are done
        If theCell Is Nothing OrElse Not g_SRAMain.CheckIfRangeIsInSRAModel(theCell, False) Then
            ' Display the error message and exit
            g_Context.DisplayAppMessage(GetMessageString("SelectSRAModelCells"))
        ElseIf g_ExcelApplication.CutCopyMode <> Microsoft.Office.Interop.Excel.XlCutCopyMode.xlCopy Then
            ' Pasting needs Excel to be in copy mode; cut mode or no pending copy shows this
            ' message instead.
            g_Context.DisplayAppMessage(GetMessageString("CopySRAModelTasks"))
        Else
            ' The worksheet-change handler is passed in so that pasted cells get recolored.
            g_SRAMain.PasteModelTasks(theCell, New UpdateColorCellsRange(AddressOf g_ExcelInterface.ColorCellsManager.HandleWorksheetChange))
        End If

        ' Telemetry reporting
        g_Context.Telemetry.RecordEvent_SRA_Model_Copy_Paste_Tasks()
    End Sub

#End Region

#Region "Public Shared Sub CopySpecial()"

    Public Shared Sub CopySpecial()
        Dim theCell As Microsoft.Office.Interop.Excel.Range = TryCast(g_ExcelApplication.Selection, Microsoft.Office.Interop.Excel.Range)
        If theCell Is Nothing OrElse Not g_SRAMain.CheckIfRangeIsInSRAModel(theCell, False) Then
            ' Display the error message and exit 
            g_Context.DisplayAppMessage(GetMessageString("SelectSRAModelCells"))
            Exit Sub
        End If
        g_SRAMain.CopySpecial(theCell)
    End Sub

#End Region

#Region "Private Shared GetMessageString()"

    ''' <summary>
    ''' Retrieves a string from the resource file and formats it for being displayed
    ''' as a message.
    ''' </summary>
    ''' <param name="p_PartialResourceKey">String key to find, minus the ScheduleCommands_Message_ prefix</param>
    ''' <returns>Formatted string</returns>
    Private Shared Function GetMessageString(p_PartialResourceKey As String,
    Optional p_SubstitutionArg0 As String = Nothing,
    Optional p_SubstitutionArg1 As String = Nothing,
    Optional p_SubstitutionArg2 As String = Nothing,
    Optional p_SubstitutionArg3 As String = Nothing) As String

        ' Prefixes the key in the Message category, e.g. "SelectSRAModelCells" becomes
        ' "ScheduleCommands_Message_SelectSRAModelCells".
        Return g_Context.ResourceString(LocalizedStringCategory.Message,
            "ScheduleCommands_Message_" & p_PartialResourceKey,
            p_SubstitutionArg0,
            p_SubstitutionArg1,
            p_SubstitutionArg2,
            p_SubstitutionArg3)
    End Function

#End Region

    ''' <summary>
    ''' Runs through the setup process for generating Probabilistic Gannt report. 
    ''' </summary>
    Public Shared Sub ProbabilisticGanttReport()
        g_SRAMain.DisplayProbabilisticGanttReportOptions()
    End Sub

End Class
