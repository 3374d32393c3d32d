' Declares the general preferences dialog. SetDialogState and GetDialogState copy a Preferences
' object in and out, and one event requests the percentile preferences dialog.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main

Public Interface IGeneralPreferencesDialog

#Region "Events"
    Event ShowPercentilePreferencesDialog()

#End Region

#Region "Public Methods"
    Sub SetDialogState(ByVal p_Preferences As Preferences)
    Sub GetDialogState(ByVal p_Preferences As Preferences)
#End Region

End Interface
