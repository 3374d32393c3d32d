Option Explicit On
Option Strict On

Imports Galvator.Risk.Main

''' <summary>
''' GetDialogState's range argument is Optional ByRef with Nothing as its default, so callers
''' that omit it receive no range text.
''' </summary>
Public Interface IReportSetupDialog

#Region "Events"

    Event DisplayScenarioAnalysisSettingsDialog()

    Event DisplaySensitivitySettingsDialogForOutputReport()

    Event DisplaySensitivitySettingsDialogForSensitivityReport()

    ''' <summary>
    ''' The tag is typed Object, so handlers must cast it. UpdateTileSelection takes the same
    ''' untyped tag.
    ''' </summary>
    Event TileBarSelectionChanged(ByVal ItemTag As Object)

    ''' <summary>
    ''' Both reset and set-as-default pass the ReportSetup the dialog is working on, leaving the
    ''' handler to decide what is stored.
    ''' </summary>
    Event ResetSettingsToDefault(ByVal settings As ReportSetup)

    Event SetSettingsToDefault(ByVal settings As ReportSetup)

#End Region

#Region "Method Interface"


    ''' <summary>
    ''' Set the dialog's current state according to the Report Setup object provided.
    ''' </summary>
    ''' <param name="p_Settings">The Report Setup object</param>
    Sub SetDialogState(ByVal p_Settings As ReportSetup)

    ''' <summary>
    ''' Retrieve the dialog's current state in a Report Setup object.
    ''' </summary>
    ''' <param name="p_Settings">The Report Setup object into which current state is copied.</param>
    Sub GetDialogState(ByVal p_Settings As ReportSetup, Optional ByRef p_ExcelSelectedRange As String = Nothing)

    ''' <summary>
    ''' Copy into the Report Setup object the choices an update of the settings takes.
    ''' </summary>
    Sub GetDialogStateForUpdates(ByVal p_Settings As ReportSetup)

    ''' <summary>
    ''' Show the given Report Setup object's settings in the dialog.
    ''' </summary>
    Sub UpdateSettings(ByVal settings As ReportSetup)

    ''' <summary>
    ''' This mirrors TileBarSelectionChanged and lets the caller move the tile selection using
    ''' the same tag.
    ''' </summary>
    Sub UpdateTileSelection(ByVal ItemTag As Object)

    ''' <summary>
    ''' Get or set the Scenario Analysis report settings.
    ''' </summary>
    Property ScenarioAnalysisSettings() As ScenarioSettings

    ''' <summary>
    ''' Get or set the sensitivity report settings.
    ''' </summary>
    Property SensitivitySettings() As SensitivitySettings

    ''' <summary>
    ''' Get the configuration of the dialog.
    ''' </summary>
    ReadOnly Property DialogConfiguration() As ReportSetupDialogConfiguration

#End Region

End Interface
