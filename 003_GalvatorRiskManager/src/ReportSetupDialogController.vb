' Shows the report setup dialog and keeps the ReportSetup within the features the user is licensed
' for. Display loads the active workbook's report settings, shows the dialog, and saves the
' settings back only on OK. DisplayForOptions skips the load and save, takes a parent form, and
' also returns the selected range through a ByRef string. Both use one DisplayDialog overload,
' which downgrades report subtypes that the constructor's licence flags do not allow, pushes the
' settings into the view, and reads them back only after OK. Event handlers open the nested
' scenario and sensitivity settings dialogs with this form as parent, and ask for confirmation
' before resetting or storing defaults.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports Galvator.Excel
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Reporting

Friend Class ReportSetupDialogController
    Inherits DialogController

    Private WithEvents m_View As IReportSetupDialog
    Private m_ExcelSelectedRange As String

    ' ***************************************************************************************************************
    Public Shared Function Display(ByVal p_SimulationResult As SimulationResults, p_ReportSetup As ReportSetup) As Boolean
        ' Differs from DisplayForOptions only in the Boolean passed to the dialog and in the
        ' DisplayDialog overload it calls.
        Using dialog As New ReportsSetupDialog(p_SimulationResult, Globals.g_Context, False)
            Dim controller As New ReportSetupDialogController(dialog)
            Return controller.DisplayDialog(p_ReportSetup)
        End Using
    End Function
    ' ***************************************************************************************************************
    Public Shared Function DisplayForOptions(ByVal p_ReportSetup As ReportSetup,
                                             ByVal p_Parent As Form,
                                             ByVal p_SimulationResults As SimulationResults,
                                             ByRef p_ExcelSelectedRange As String) As Boolean
        Using dialog As New ReportsSetupDialog(p_SimulationResults, Globals.g_Context, True)
            Dim controller As New ReportSetupDialogController(dialog)
            Return controller.DisplayDialog(p_ReportSetup, p_Parent, p_ExcelSelectedRange)
        End Using
    End Function
    ' ***************************************************************************************************************
    Private Sub New(ByVal p_Dialog As ReportsSetupDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog

        ' Configuration
        Dim dlgConfig As ReportSetupDialogConfiguration = m_View.DialogConfiguration
        ' These three licence flags are read by DisplayDialog to adjust the settings before they
        ' reach the view.
        dlgConfig.SupportsScatterPlots = CType(Globals.g_Context, AddinContext).PackFeatureIsLicensed(PackFeature.Simulation)
        dlgConfig.SupportsTimeSeries = CType(Globals.g_Context, AddinContext).PackFeatureIsLicensed(PackFeature.TimeSeries)
        dlgConfig.SupportsScenarioGraphs = CType(Globals.g_Context, AddinContext).PackFeatureIsLicensed(PackFeature.ScenarioAnalysis)
    End Sub
    ' ***************************************************************************************************************
    Private Function DisplayDialog(ByVal p_Settings As ReportSetup) As Boolean
        ' Loads the active workbook's stored report settings into p_Settings before the dialog is
        ' shown.
        Settings.GetReportSettings(Globals.g_Context, p_Settings, Globals.g_Context.ExcelApplication.ActiveWorkbook)
        ' Any result other than OK returns here, so nothing is written back to the workbook on
        ' cancel.
        If Not DisplayDialog(p_Settings, Nothing, Nothing) Then Return False
        Settings.SaveReportSettings(Globals.g_Context, p_Settings, Globals.g_Context.ExcelApplication.ActiveWorkbook)
        Return True
    End Function

    ' ***************************************************************************************************************
    Private Function DisplayDialog(ByVal p_settings As ReportSetup, ByVal p_Parent As Form, ByRef p_ExcelSelectedRange As String) As Boolean

        ' To ensure settings not to display scatter plots are used
        If Not m_View.DialogConfiguration.SupportsScatterPlots() Then
            ' The >= comparison relies on the enum order: every sensitivity subtype from
            ' SensitivityScatters onward falls back to SensitivityAndGraph.
            If p_settings.ReportType = ReportType.SensitivitiesV8 And
                p_settings.SubTypeSensitivities >= ReportSensitivitiesSubType.SensitivityScatters Then
                p_settings.SubTypeSensitivities = ReportSensitivitiesSubType.SensitivityAndGraph
            ElseIf p_settings.ReportType = ReportType.ScenariosV8 And
                   p_settings.SubTypeScenarios >= ReportScenariosSubType.ScenariosScatters Then
                p_settings.SubTypeScenarios = ReportScenariosSubType.ScenariosAndGraph
            End If
        End If
        ' Some licence holders have access to scatter plots but not scenario analysis graphs
        If Not m_View.DialogConfiguration.SupportsScenarioGraphs() Then
            ' This check runs after the scatter check. A scenarios report at ScenariosScatters
            ' therefore drops to ScenariosAndGraph above, and then to plain Scenarios here when
            ' scenario graphs are also unlicensed.
            If p_settings.ReportType = ReportType.ScenariosV8 And
               (p_settings.SubTypeScenarios = ReportScenariosSubType.ScenariosAndGraph) Then
                p_settings.SubTypeScenarios = ReportScenariosSubType.Scenarios
            End If
        End If

        ' To ensure settings with time series enabled  are not used without a valid license
        If Not m_View.DialogConfiguration.SupportsTimeSeries AndAlso
           (p_settings.ReportType = ReportType.InputsV8) And
           (p_settings.SubTypeInputs.HasFlag(ReportInputsSubType.TimeSeries)) Then
            ' SubTypeInputs is tested as flags. Any combination that includes TimeSeries is
            ' replaced by Summary alone, so other flags set with it are dropped as well.
            p_settings.SubTypeInputs = ReportInputsSubType.Summary
        End If

        ' The view receives the settings after the licence downgrades have been applied.
        m_View.SetDialogState(p_settings)

        If Globals.g_Context.DisplayModalDialog(Me, p_Parent, Nothing) <> DialogResult.OK Then Return False

        ' Both the settings and the selected range are updated only on OK; otherwise
        ' p_ExcelSelectedRange keeps its incoming value.
        m_View.GetDialogState(p_settings, p_ExcelSelectedRange)
        Return True
    End Function
    ' ***************************************************************************************************************
    Private Sub DisplayScenarioAnalysisSettings() Handles m_View.DisplayScenarioAnalysisSettingsDialog
        ScenarioSettingsDialogController.Display(m_View.ScenarioAnalysisSettings, Me.Form)
    End Sub
    ' ***************************************************************************************************************
    Public Sub DisplaySensitivitySettingsDialogForOutputReport() Handles m_View.DisplaySensitivitySettingsDialogForOutputReport
        With m_View
            ' The display mode is the only difference from the handler below; both open the same
            ' SensitivitySettings with this dialog as parent.
            SensitivitySettingsDialogController.Display(.SensitivitySettings, ISensitivitySettingsDialog.DisplayMode.ReportsDialogOutputReport, MyBase.Form)
        End With
    End Sub
    ' ***************************************************************************************************************
    Public Sub DisplaySensitivitySettingsDialogForSensitivityReport() Handles m_View.DisplaySensitivitySettingsDialogForSensitivityReport
        With m_View
            SensitivitySettingsDialogController.Display(.SensitivitySettings, ISensitivitySettingsDialog.DisplayMode.ReportsDialogSensitivityReport, MyBase.Form)
        End With
    End Sub
    ' ***************************************************************************************************************
    Public Sub TileBarSelectionChanged(ItemTag As Object) Handles m_View.TileBarSelectionChanged
        ' Forwards the selected tile's tag straight back to the view, which updates its own
        ' display.
        m_View.UpdateTileSelection(ItemTag)
    End Sub
    ' ***************************************************************************************************************
    Public Sub ResetSettingsToDefault(ByVal p_settings As ReportSetup) Handles m_View.ResetSettingsToDefault
        ' If the user declines the confirmation, the settings and the view stay unchanged.
        If Not CType(p_settings.Context, WinFormsProductContext).DisplayFormYesNoQuery(CType(m_View, Form), Localizer.Message("ConfirmResetToDefaults"), Nothing, Nothing) Then Return
        ' Overwrites p_settings with the defaults and then refreshes the view, so the dialog shows
        ' the reset values at once.
        Settings.GetReportDefaultSettings(p_settings)

        m_View.SetDialogState(p_settings)
    End Sub
    ' ***************************************************************************************************************
    Public Sub SetSettingsToDefaults(ByVal p_Settings As ReportSetup) Handles m_View.SetSettingsToDefault
        If Not CType(p_Settings.Context, WinFormsProductContext).DisplayFormYesNoQuery(CType(m_View, Form), Localizer.Message("ConfirmSetAsDefaults"), Nothing, Nothing) Then
            Return
        End If

        ' Saves p_Settings as the handler received it, passing Nothing where DisplayDialog passes
        ' the active workbook.
        Settings.SaveReportSettings(p_Settings.Context, p_Settings, Nothing)
    End Sub
End Class
