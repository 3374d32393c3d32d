Imports Galvator.Risk.Main

''' <summary>
''' GetDialogState takes the preferences ByVal, so it writes into the passed object rather than
''' returning a new one.
''' </summary>
Public Interface IColorCellsPreferencesDialog
    ''' <summary>
    ''' Initializes a ColorCellsPreferences dialog with an instance of CellFormattingPreferences
    ''' </summary>
    Sub SetDialogState(p_Preferences As CellFormattingPreferences)

    ''' <summary>
    ''' If user presses the "OK" button, populates CellFormattingPreferences with the state of the dialog
    ''' </summary>
    Sub GetDialogState(p_Preferences As CellFormattingPreferences)

End Interface
