' Holds the settings for a dialog that defines a distribution: a location and debug text, one of
' three interface modes, and Boolean flags named for enabled actions, read-only state and the kind
' of cell.
Imports Galvator.Risk.Main
Imports Galvator.DT.Core

Public Class DefineDistributionDialogConfiguration


#Region "Enums"

  ''' <summary>
  ''' UIMode holds one of these modes; a new instance starts in PanelEdit because it is the zero
  ''' member.
  ''' </summary>
  Public Enum InterfaceMode
    PanelEdit
    FreeEdit
    FunctionSelector
  End Enum

#End Region

#Region "Public Properties"

  Public Property Location As String
  Public Property DebugText As String
  Public Property UIMode As InterfaceMode
  Public Property OKButtonEnabled As Boolean
  Public Property ReplaceFormulaSelectionEnabled As Boolean
  Public Property AppendDistributionEnabled As Boolean
  Public Property RemoveSelectedDistributionEnabled As Boolean
  Public Property AddOverlayEnabled As Boolean
  Public Property ClearOverlaysEnabled As Boolean
  Public Property IsReadOnly As Boolean
  Public Property IsSRAModelCell As Boolean
  Public Property CellContainsUnlicensedDistributionFunction As Boolean

#End Region

End Class
