''' <summary>
''' Interface to Galvator.DT.CoreUI.TableSettingsDialog user control.
''' </summary>
''' <remarks></remarks>
Public Interface ITableSettingsDialog

	'*************************************************************
	'********************** Events ***************************** 
	'*************************************************************

	''' <summary>
	''' Occurs when the [Set As Defaults] button is clicked.
	''' </summary>
	''' <remarks></remarks>
	Event SetAsDefaults()

	''' <summary>
	''' Occurs when the [Reset To Defaults] button is clicked.
	''' </summary>
	''' <remarks></remarks>
	Event ResetToDefaults()

	''' <summary>
	''' Occurs when the [Help] button is clicked.
	''' </summary>
	''' <remarks></remarks>
	Event DisplayHelp()

	'*************************************************************
	'********************** Methods **************************** 
	'*************************************************************

	''' <summary>
	''' Set the state of the dialog.
	''' </summary>
	''' <param name="p_TableFields">Contains the definitions and settings for the dialog.</param>
	''' <remarks></remarks>
	Sub SetDialogState(p_TableFields As PalFieldInfoCollection)

	''' <summary>
	''' Get the state of the dialog. Called upon selecting [Ok] from the dialog.
	''' </summary>
	''' <param name="p_TableFields">Shall contain the new state of the table settings upon exit of the dialog.</param>
	''' <remarks></remarks>
	Sub GetDialogState(ByRef p_TableFields As PalFieldInfoCollection)

End Interface
