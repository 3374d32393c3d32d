' Defines a scatter graph window that exposes its GraphControl and configuration. It raises events
' for formatting, filtering, overlays, simulation changes, resetting defaults and copying or
' exporting data, and leaves the handling to its subscriber. UpdateWindowState refreshes the
' window.
Imports Galvator.DT.Graphing

Public Interface IScatterGraphWindow

#Region "Events"

    Event GraphChanged()

    Event ActiveSimulationChanged(ByVal p_SimIndex As Integer)

    Event DisplayFilterDialog()

    Event DisplayGraphFormattingOptions()

    Event DisplayScenarioOverlayChanged(ByVal p_Value As Boolean)

    Event AddOverlay()

    Event ClearOverlays()

    Event DisplayOverlayManager()

    Event ResetSettingsToDefaults()

    Event CopyDataToClipboard()

    Event ExportDataToExcel()

#End Region

#Region "Properties"

    ReadOnly Property GraphControl() As GraphControl

    ReadOnly Property WindowConfiguration() As ScatterGraphWindowConfiguration

#End Region

#Region "Methods"

    Sub UpdateWindowState()

#End Region

End Interface
