' Shows the simulation settings dialog modally. It loads the live g_Simulation.Settings into the
' view and writes edits back only when the user clicks OK; after that it refreshes Excel and
' records telemetry. The controller also handles view events: per-tab help, temporarily closing
' the dialog to pick an Excel range or edit simulation names, saving the view's values as
' defaults, and refilling the view from a new settings object.
Imports System.Windows.Forms
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Friend Class SimulationSettingsDialogController
  Inherits DialogController
  Private WithEvents m_View As ISimulationSettingsDialog

#Region "Displaying"
  Public Shared Function Display() As Boolean
    ' These are captured first because DisplayDialog writes into this same settings object, so
    ' comparing afterwards is how a toggle is detected.
    Dim oldStdRecalcBehavior As StandardRecalcBehavior = g_Simulation.Settings.StdRecalcBehavior
    Dim oldCorrelationEnabledState As CorrelationEnabledState = g_Simulation.Settings.CorrelationEnabledState

    Using dlg As New SimulationSettingsDialog(g_Context)
      Dim controller As New SimulationSettingsDialogController(dlg)
      Dim ok As Boolean = controller.DisplayDialog(g_Simulation.Settings)
      If (ok) Then
        g_SuppressLoadSimulationSettingsQuery = False
        g_ExcelInterface.Update(False, True, False)
        g_Context.Telemetry.RecordEvent_SimulationSettings_Edit()
        If (g_Simulation.Settings.StdRecalcBehavior <> oldStdRecalcBehavior) Then
          'changed the SRB!
          g_Context.Telemetry.RecordEvent_SimulationSettings_StandardRecalcToggle()
        End If
        If (g_Simulation.Settings.CorrelationEnabledState <> oldCorrelationEnabledState) Then
          'changed UseCorrelations
          g_Context.Telemetry.RecordEvent_SimulationSettings_CorrelationEnabledState()
        End If
      End If
      Return ok
    End Using
  End Function

  Private Sub New(p_Dialog As SimulationSettingsDialog)
    MyBase.New(p_Dialog)
    m_View = p_Dialog
  End Sub

  Private Function DisplayDialog(p_Settings As SimulationSettings) As Boolean
    m_View.ActiveTab = ISimulationSettingsDialog.Tab.General 'set initial tab
    m_View.SetDialogState(p_Settings)
    ' Any result other than OK returns before GetDialogState, so p_Settings is left unchanged on
    ' cancel.
    If (g_Context.DisplayModalDialog(Me, Nothing, Nothing) <> DialogResult.OK) Then Return False
    m_View.GetDialogState(p_Settings)
    Return True
  End Function

  Public Sub DisplayHelp()
    ' If ActiveTab matches none of the cases below, helpId keeps its default enum value.
    Dim helpId As HelpContext

    Select Case m_View.ActiveTab
      Case ISimulationSettingsDialog.Tab.General
        helpId = HelpContext.SimulationSettingsDialog_GeneralTab
      Case ISimulationSettingsDialog.Tab.Sampling
        helpId = HelpContext.SimulationSettingsDialog_SamplingTab
      Case ISimulationSettingsDialog.Tab.Sensitivity
        helpId = HelpContext.idSimulationSettingsSensitivity
      Case ISimulationSettingsDialog.Tab.Correlation
        helpId = HelpContext.idSimulationSettingsCorrelation
      Case ISimulationSettingsDialog.Tab.Options
        helpId = HelpContext.idSimulationSettingsOptions
    End Select

    g_Context.DisplayHelp(helpId)
  End Sub

  Private Sub DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
    MyBase.CloseTemporarilyToDisplayRangeSelector(p_Args)
  End Sub
#End Region

#Region "Edit and restore defaults"
  Public Sub SetAsDefaults() Handles m_View.SetAsDefaults
    Try
      ' A scratch settings object receives the view's values, so saving defaults leaves the live
      ' simulation settings untouched; failures are shown to the user rather than thrown.
      Dim settings As New SimulationSettings(g_Context, Nothing)
      m_View.GetDialogState(settings)
      settings.SetAsDefaults()
    Catch e As Exception
      g_Context.DisplayAppException(e, Localizer.Message("UnableToSetDefaults", Nothing, Nothing, Nothing), False)
    End Try
  End Sub

  Public Sub ResetToDefaults() Handles m_View.ResetToDefaults
    ' Only the view is refilled here; the live settings change only if the user then clicks OK.
    Dim settings = New SimulationSettings(g_Context, Nothing)
    m_View.SetDialogState(settings)
  End Sub
#End Region

#Region "Edit simulation names"
  Public Sub DisplaySimulationNamesDialog(p_Settings As SimulationNamesSettings) _
      Handles m_View.DisplaySimulationNamesDialog
    ' The lambda runs while the dialog is temporarily closed, and the edited names are then pushed
    ' back into the view.
    CloseTemporarily(
          Sub()
            SimulationNamesDialogController.Display(p_Settings)
            m_View.SimulationNamesDialogClosed(p_Settings.SimulationNames)
          End Sub)
  End Sub
#End Region

End Class
