''' <summary>
''' Extends ResultWindowConfiguration with a scenario highlight mode, flags for whether highlighting
''' is enabled and checked, and flags for adding, clearing and managing overlays.
''' </summary>
Public Class ScatterGraphWindowConfiguration
  Inherits ResultWindowConfiguration

#Region "Public Properties"

  Public Property HighlightScenarioMode As Main.ScatterGraphScenarioHighlightMode
  Public Property HighlightScenarioEnabled As Boolean
  Public Property HighlightScenarioChecked As Boolean
  Public Property AddOverlayEnabled As Boolean
  Public Property ClearOverlaysEnabled As Boolean
  Public Property OverlayManagerEnabled As Boolean

#End Region

End Class
