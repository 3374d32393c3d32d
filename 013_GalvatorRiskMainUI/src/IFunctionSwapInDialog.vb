' Declares a swap-in preferences dialog that loads and returns FunctionSwapInSettings.
' GetDialogState's ByRef argument lets the dialog hand back a replacement object.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main

Public Interface IFunctionSwapInDialog

#Region "Events"

    Event SetAsDefaults()
    Event ResetToDefaults()

#End Region

#Region "Public Methods"

    Sub SetDialogState(ByVal p_SwapPreferences As FunctionSwapInSettings)
    Sub GetDialogState(ByRef p_SwapPreferences As FunctionSwapInSettings)

#End Region

End Interface
