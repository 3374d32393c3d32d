' Runs a modal setup dialog for several reports over one set of simulation results. It loads the
' report settings saved in the active Excel workbook into the given ReportSetup, lets the user
' edit them, and on OK writes them back to that workbook. While the dialog is open, view events
' open the options dialog for one report type, reset the settings to defaults, or store them as
' defaults. The reset and store-as-defaults handlers act only after the user confirms a yes/no
' query.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Reporting


Friend Class ReportSetupMultipleDialogController
    Inherits DialogController

    Private WithEvents m_View As ReportSetupMultipleDialog

    Public Shared Function Display(ByVal p_SimulationResult As SimulationResults, _
                                   ByVal p_ReportSetup As ReportSetup) As Boolean
        Dim success As Boolean
        Using theForm As New ReportSetupMultipleDialog(p_SimulationResult, g_Context)
            Dim controller As New ReportSetupMultipleDialogController(theForm)
            success = controller.DisplayDialog(p_ReportSetup)
        End Using
        Return success
    End Function

    Private Sub New(ByVal p_Dialog As ReportSetupMultipleDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    ''' <summary>
    ''' The workbook's saved values are loaded into p_Settings before the view is filled, so the
    ''' dialog opens with them.
    ''' </summary>
    Private Function DisplayDialog(ByVal p_Settings As ReportSetup) As Boolean

        'Set the intial values of the Settings By reading from the Saved Settings in Excel Workbook
        Settings.GetReportSettings(g_Context, p_Settings, g_Context.ExcelApplication.ActiveWorkbook)

        'Fill in the form's state
        m_View.SetDialogState(p_Settings)

        Dim result As DialogResult = g_Context.DisplayModalDialog(Me)
        ' On any result other than OK nothing is saved, but p_Settings still holds the values
        ' loaded from the workbook.
        If result <> Windows.Forms.DialogResult.OK Then
            Return False
        End If

        'OK was pressed.  Save our state.
        m_View.GetDialogState(p_Settings)
        ' Save settings into the workbook
        Settings.SaveReportSettings(g_Context, p_Settings, g_Context.ExcelApplication.ActiveWorkbook)
        Return True
    End Function

    Private Sub ShowReportOptions(ByVal p_ReportType As ReportType, _
                                  ByRef p_Settings As ReportSetup, _
                                  ByVal p_SimulationResults As SimulationResults) Handles m_View.ShowReportOptions
        'Display the report options depending on the type of the report
        Dim reportOption As String = Nothing
        ' ReportType is switched to the chosen report so the options dialog works on that report.
        ' It is set back to MultipleV8 at the end of this handler whether or not that dialog was
        ' confirmed.
        p_Settings.ReportType = p_ReportType
        Dim okeyed As Boolean = ReportSetupDialogController.DisplayForOptions(p_Settings, m_View, p_SimulationResults, reportOption)
        ' The range references and the view are refreshed only when the options dialog returns OK.
        If okeyed = True Then
            'Update the cells and return the value
            m_View.UpdateReportRangeReferences(p_ReportType, p_Settings, reportOption)
            m_View.SetDialogState(p_Settings)
        End If
        p_Settings.ReportType = ReportType.MultipleV8
    End Sub

    Private Sub ResetSettingsToDefaults(ByVal p_Settings As ReportSetup) Handles m_View.ResetSettingsToDefault
        If Not p_Settings.Context.DisplayFormYesNoQuery(m_View, _
                                          Localizer.Message("ConfirmResetToDefaults")) Then
            Return
        End If
        ' After confirmation, the defaults replace p_Settings and the view is refilled. Nothing
        ' reaches the workbook until the main dialog closes with OK.
        Settings.GetReportDefaultSettings(p_Settings)
        m_View.SetDialogState(p_Settings)
    End Sub


    Private Sub SetSettingsAsDefaults(ByVal p_Settings As ReportSetup) Handles m_View.SetSettingsToDefault
        If Not p_Settings.Context.DisplayFormYesNoQuery(m_View, _
                                          Localizer.Message("ConfirmSetAsDefaults")) Then
            Return
        End If
        Settings.SaveReportSettings(p_Settings.Context, p_Settings, Nothing)
    End Sub

End Class
