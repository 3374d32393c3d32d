' Declares the graphing preferences dialog, which copies GraphingPreferences in and out and
' commits sensitivity and scenario defaults through a separate call.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main

Public Interface IGraphingPreferencesDialog

#Region "Events"
    ''' <summary>
    ''' The handler shows the sub-dialog for the passed settings and sets the ByRef p_Canceled,
    ''' which the raiser reads after RaiseEvent.
    ''' </summary>
    Event ShowSensitivitySettingsDialog(ByVal p_Settings As SensitivitySettings, ByRef p_Canceled As Boolean)
    Event ShowScenarioSettingsDialog(ByVal p_Settings As ScenarioSettings, ByRef p_Canceled As Boolean)
#End Region

#Region "Public Methods"
    Sub SetDialogState(ByVal p_Preferences As GraphingPreferences)
    Sub GetDialogState(ByVal p_Preferences As GraphingPreferences)
    Sub CommitChangesToSensitivityAndScenarioDefaults()

#End Region

End Interface
