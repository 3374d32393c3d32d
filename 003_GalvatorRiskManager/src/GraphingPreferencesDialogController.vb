' Edits graphing preferences in a modal dialog and, after OK, refreshes Excel and records
' telemetry. Display snapshots two preference values before the dialog, because DisplayDialog
' changes the preferences in place. After OK, DisplayDialog copies the view back, commits
' sensitivity and scenario defaults, and persists. The nested sensitivity and scenario settings
' dialogs are opened from view events, parented to this form, and report cancellation back through
' a ByRef flag.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.ModelUI

#Region "GraphingPreferencesDialogController"

Friend Class GraphingPreferencesDialogController
    Inherits DialogController

#Region "Constructors"

    Public Shared Function Display(ByVal p_Preferences As GraphingPreferences,
                      Optional ByVal DefaultTabName As String = "") As Boolean
        ' DefaultTabName chooses the opening tab and is compared against the Gantt tab name later
        ' for telemetry.
        Using l_Form = New GraphingPreferencesDialog(g_Context, DefaultTabName)
            ' Both snapshots must be taken before DisplayDialog, since it overwrites p_Preferences
            ' with the edited values.
            Dim l_BeforeComplementaryColor = p_Preferences.AutomaticColor(AutomaticGraphColor.TornadoSensitivityBarComplementary, False)
            Dim l_BeforeOutliers = p_Preferences.BoxPlotDisplayOutliers

            Dim l_Dlg As GraphingPreferencesDialogController = New GraphingPreferencesDialogController(l_Form)
            Dim result As Boolean = l_Dlg.DisplayDialog(p_Preferences)

            If result Then
                g_ExcelInterface.Update(True, True, False)
                g_Context.Telemetry.RecordEvent_GraphingPreferences_Edit()
                If DefaultTabName = "DXTabPageGantt" Then
                    g_Context.Telemetry.RecordEvent_SRA_Graphing_Preferences_Edit()
                End If
                If p_Preferences.AutomaticColor(AutomaticGraphColor.TornadoSensitivityBarComplementary, False) <> l_BeforeComplementaryColor Then
                    g_Context.Telemetry.RecordEvent_GraphingPreferences_ComplementaryColor()
                End If
                ' This event fires only when outliers change from shown to hidden, not from hidden
                ' to shown.
                If p_Preferences.BoxPlotDisplayOutliers <> l_BeforeOutliers AndAlso Not p_Preferences.BoxPlotDisplayOutliers Then
                    g_Context.Telemetry.RecordEvent_GraphingPreferences_DisablingOutliers()
                End If
            End If

            Return result

        End Using
    End Function

    'Should not be called via public constructor.
    Private Sub New(ByVal p_Dialog As GraphingPreferencesDialog)
        MyBase.New(p_Dialog)

        m_View = p_Dialog

    End Sub
#End Region
#Region "Private members"

    Private WithEvents m_View As IGraphingPreferencesDialog

#End Region
#Region "GraphingPreferencesDialogController overrides"
    Private Function DisplayDialog(ByVal p_Preferences As GraphingPreferences) As Boolean

        m_View.SetDialogState(p_Preferences)

        ' On OK the order is read view, then commit nested defaults, then persist; any other
        ' result skips all three, so nothing is saved.
        If g_Context.DisplayModalDialog(Me, Nothing, Nothing) = DialogResult.OK Then
            m_View.GetDialogState(p_Preferences)
            m_View.CommitChangesToSensitivityAndScenarioDefaults()
            p_Preferences.PersistChanges()
            Return True
        End If
        Return False
    End Function
#End Region

#Region "Event Handlers"

    Private Sub m_View_ShowSensitivitySettingsDialog(ByVal m_Settings As SensitivitySettings,
                                                     ByRef p_Canceled As Boolean) _
    Handles m_View.ShowSensitivitySettingsDialog

        ' p_Canceled is True whenever the nested dialog did not report success; this form is
        ' passed as its parent.
        p_Canceled = Not SensitivitySettingsDialogController.Display(m_Settings, ISensitivitySettingsDialog.DisplayMode.PreferencesDialog, Me.Form)

    End Sub

    Private Sub m_View_ShowScenarioSettingsDialog(ByVal m_Settings As ScenarioSettings,
                                                  ByRef p_Canceled As Boolean) _
    Handles m_View.ShowScenarioSettingsDialog

        p_Canceled = Not ScenarioSettingsDialogController.Display(m_Settings, Me.Form, IScenarioSettingsDialog.DisplayMode.PreferencesDialog)

    End Sub

#End Region

End Class

#End Region
