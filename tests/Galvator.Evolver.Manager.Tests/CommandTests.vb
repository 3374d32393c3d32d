Imports Microsoft.Office.Interop

''' <summary>Commands run through the dispatcher with the globals the start sets, over a context made behind the licence check.</summary>
Public Class CommandTests
    Inherits StartedAddin

    <Fact>
    Public Sub ModelAndSettingsCommandsReachTheirDialogs()
        Dim l_Context = Started()
        ' The automation's entry (the VBA's ExecuteCommand): each controller makes its dialog and hands it the active
        ' workbook's model; the dialog reads the licence's edition there, and no licence is checked out here.
        Dim l_Model = Record.Exception(Sub() g_Application.ExecuteCommand("ModelDefinition"))
        Assert.Contains("OptimizationModelDialogController.DisplayDialog", Trace(l_Model))
        Assert.Contains("OptimizationModelDialog.SetDialogState", Trace(l_Model))
        Dim l_Settings = Record.Exception(Sub() g_Application.ExecuteCommand("Settings"))
        Assert.Contains("OptimizationSettingsController.DisplayDialog", Trace(l_Settings))
        Assert.Contains("OptimizationSettingsDialog", Trace(l_Settings))
        ' The ribbon's entry counts each command on the licence before dispatching it: the user is told, nothing opens.
        Dim l_Shown As New List(Of String)
        Assert.Null(ClosingWindows(Sub() Command.Execute("EvolverCommand_Model", CommandSource.Ribbon), l_Shown))
        Assert.Empty(l_Shown)
        Assert.Contains("LegacyTelemetry_IncrementUsageCount", Trace(l_Context.Shown.Single()))
    End Sub

    <Fact>
    Public Sub CommandsNeedA1ReferencesAndAnActiveWorksheet()
        Dim l_Context = Started()
        g_ExcelApplication.ReferenceStyle = Excel.XlReferenceStyle.xlR1C1
        Command.Execute("EvolverCommand_Model", CommandSource.Ribbon)
        Assert.IsType(Of InvalidOperationException)(l_Context.Shown.Last())
        g_ExcelApplication.ReferenceStyle = Excel.XlReferenceStyle.xlA1
        ' With no workbook of the user's open, the model needs a worksheet; the preferences do not, and go on to the count.
        g_ExcelApplication.ActiveWorkbook.Close(False)
        Command.Execute("EvolverCommand_Model.QL", CommandSource.Ribbon)
        Assert.Equal("This action requires an active worksheet.", l_Context.Shown.Last().Message)
        Command.Execute("EvolverCommand_GeneralPreferences", CommandSource.Ribbon)
        Assert.Contains("LegacyTelemetry_IncrementUsageCount", Trace(l_Context.Shown.Last()))
        ' Excel's alerts are given back as they were, also after a failure.
        Assert.True(g_ExcelApplication.DisplayAlerts)
    End Sub

End Class
