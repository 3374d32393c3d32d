' Entry points that pass straight through to the settings, model and preferences dialog
' controllers, the report builder and the efficient-frontier solutions dialog, all working through
' the shared g_Context. Resetting preferences asks the user first.
Imports Galvator.Evolver.ModelUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core

Public Class EvolverCommands

    Public Shared Sub DisplayOptimizationSettings()
        OptimizationSettingsController.Display()
    End Sub

    Public Shared Sub DisplayModelDefinition()
        OptimizationModelDialogController.Display()
    End Sub

    Public Shared Sub DisplayGeneralPreferences()
        GeneralPreferencesDialogController.Display(g_Context.Preferences)
    End Sub

    Public Shared Sub CreateReport(ByVal p_OptimizationReport As DT.Reporting.OptimizationReport)
        QuickReport.OptimizationReport(p_OptimizationReport)
    End Sub


    Public Shared Sub DisplayEFSolutions()
        ' The workbook lookup and dialog are built only when this check passes; otherwise the
        ' command does nothing.
        If (Main.OptUtilsGeneral.EfficientFrontierSolutionsDialogCanBeShown(g_Context, True)) Then

            Dim workbook As Main.OptModelInWorkbook = Main.OptUtilsGeneral.GetWorkbookWithCompletedOptimization(g_Context)
            Dim form = New OptimizationEfficientFrontierSolutionsDialog(g_Context, workbook)
            Dim modaldialogcontroller As DT.XLUtil.AddinModalDialogController = New DT.XLUtil.AddinModalDialogController(g_Context, form)

            g_Context.DisplayModalDialog(modaldialogcontroller)

        End If

    End Sub

    Public Shared Sub ResetPreferences()
        Dim l_StringServer As StringServer = g_Context.CreateStringServer(LocalizedStringCategory.UserString, "PreferencesCommands")
        Dim l_strMessage As String = l_StringServer.ResourceString("Message_ConfirmResetAllPreferencesAndSettings")
        ' Preferences and add-in settings are cleared together, and only when the query returns
        ' True.
        If g_Context.DisplayAppYesNoQuery(l_strMessage, DisplayAlertsOffQueryAction.ReturnFalse) Then
            g_Context.Preferences.Reset(True)
            g_Context.AddinSettings.Clear()
        End If
    End Sub
End Class
