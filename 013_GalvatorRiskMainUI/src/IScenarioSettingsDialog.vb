Option Explicit On
Option Strict On

Imports Galvator.Risk.Main

''' <summary>
''' GetDialogState takes the settings ByRef, so the implementation may hand back a different
''' ScenarioSettings object rather than only filling the one passed in.
''' </summary>
Public Interface IScenarioSettingsDialog

#Region "Event Interface"

    ''' <summary>
    ''' Set the dialog's current state as defaults for new models.
    ''' </summary>
    Event SetAsDefaults()

    ''' <summary>
    ''' Reset the dialog's state to default settings.
    ''' </summary>
    Event ResetToDefaults()

#End Region

#Region "Properties"

    ''' <summary>
    ''' Get the configuration of the dialog.
    ''' </summary>
    ReadOnly Property DialogConfiguration() As ScenarioSettingsDialogConfiguration

#End Region

#Region "Method Interface"

    ''' <summary>
    ''' Set the dialog's state to the state indicated by the settings parameter.
    ''' </summary>
    ''' <param name="p_Settings">The settings to be applied.</param>
    Sub SetDialogState(ByVal p_Settings As ScenarioSettings)

    ''' <summary>
    ''' Retrieve the dialog's current state in an object.
    ''' </summary>
    ''' <param name="p_Settings">The object to be populated with settings data from the dialog.</param>
    Sub GetDialogState(ByRef p_Settings As ScenarioSettings)

#End Region

#Region "Public Structures, Enumerations and Constants"

    'The Preferences Dialog sets Default Parameters only
    Enum DisplayMode
        ''' <summary>
        ''' Standard is zero, the value any unset DisplayMode field holds.
        ''' </summary>
        Standard
        PreferencesDialog
    End Enum


#End Region

End Interface
