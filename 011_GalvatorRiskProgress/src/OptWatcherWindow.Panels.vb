' Declares two DevExpress panel fields of the watcher form as WithEvents, so other parts of this
' partial class can attach handlers with Handles clauses.
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.PalCoreTLP
Imports Galvator.DT.Graphing
Imports Galvator.Risk.Accessible
Imports Galvator.Risk.Main

Partial Friend Class OptWatcherWindow
    Inherits GalvatorForm
    Implements IOptWatcherWindowStopped

#Region "Properties"
    Private WithEvents PanelControl2 As DevExpress.XtraEditors.PanelControl
    ''' <summary>
    ''' Protected, unlike the panel above, so forms derived from this window can reach it.
    ''' </summary>
    Protected WithEvents DXPanelMain As DevExpress.XtraEditors.PanelControl

#End Region

End Class
