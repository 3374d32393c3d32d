' Declares the swap-out preferences dialog, which loads and returns FunctionSwapOutSettings and
' raises defaults events.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main

Public Interface IFunctionSwapOutDialog

#Region "Events"
    Event SetAsDefaults()
    Event ResetToDefaults()

    ''' <summary>
    ''' These three events carry no arguments, so the listener opens each related dialog from its
    ''' own state.
    ''' </summary>
    Event DisplayThumbnailSettingsDialog()
    Event DisplayColorCellsPreferencesDialog()
    Event DisplayExcelReportDestinationQueryDialog()
#End Region

#Region "Public Methods"
    Sub SetDialogState(ByVal p_Settings As FunctionSwapOutSettings)
    Sub GetDialogState(ByRef p_Settings As FunctionSwapOutSettings)
#End Region

End Interface
