Imports System
Imports System.Collections.Generic

''' <summary>
''' Interface to WelcomeScreen user control.
''' </summary>
''' <remarks></remarks>
Public Interface IWelcomeScreen

	'*************************************************************
	'********************** Properties ***************************
	'*************************************************************

	''' <summary>
	''' Sets the caption for the Recent Files group.
	''' </summary>
	''' <value>Caption for the Recent Files group</value>
	''' <remarks></remarks>
	Property RecentFilesTitle As String

	''' <summary>
	''' Sets the caption for the Resources group.
	''' </summary>
	''' <value>Caption for the Resources group</value>
	''' <remarks></remarks>
	Property ResourcesTitle As String

	'*************************************************************
	'********************** Events ***************************** 
	'*************************************************************

	''' <summary>
	''' Occurs when the (Don't) Show this dialog at startup is selected or deselected.
	''' </summary>
	''' <param name="p_ShowAtStartup">Whether to show the Welcome dialog at startup.</param>
	''' <remarks></remarks>
	Event ShowAtStartupChecked(p_ShowAtStartup As Boolean)

	''' <summary>
	''' Occurs when a Recent File or Resource is selected.
	''' </summary>
	''' <param name="p_SelectedLink">Contains the opened link.</param>
	''' <remarks></remarks>
	Event SelectedLinkClick(p_SelectedLink As String)

	'*************************************************************
	'********************** Methods **************************** 
	'*************************************************************

	''' <summary>
	''' Set the state of the dialog.
	''' </summary>
	''' <param name="p_RecentFiles">List of recently opened files.</param>
	''' <param name="p_Resources">List of available resources.</param>
	''' <param name="p_ShowAtStartup">Whether to show the Welcome dialog at startup.</param>
	''' <remarks></remarks>
	Sub UpdateDialogState(p_RecentFiles As IEnumerable(Of String), p_Resources As IEnumerable(Of String), p_ShowAtStartup As Boolean)

End Interface
