Imports System

''' <summary>
''' Interface to SimpleLoadingWindow. 
''' </summary>
''' <remarks></remarks>
''' 
Public Interface ISimpleLoadingWindow

	''' <summary>
	''' Sets the caption on the window.
	''' </summary>
	''' <value>Caption to set on the window.</value>
	''' <remarks></remarks>
	Property WindowCaption As String

	''' <summary>
	''' Sets the title value for the control.
	''' </summary>
	''' <value>Title to set on the window, on the control itself.</value>
	''' <remarks></remarks>
	Property LoadingTitle As String

	''' <summary>
	''' Sets the description text for the control. Description is below the title.
	''' </summary>
	''' <value>Sets the description text on the control.</value>
	''' <remarks></remarks>
	Property LoadingDescription As String

	''' <summary>
	''' Refreshes the window and repaints it. If you change the window caption, title, or description you 
	''' must call this method.
	''' </summary>
	''' <remarks></remarks>
	Sub Refresh()

	''' <summary>
	''' Closes and destroys the window.
	''' </summary>
	''' <remarks></remarks>
	Sub Close()

	''' <summary>
	''' Set's this window's parent Window. Must not be Nothing.
	''' </summary>
	''' <param name="p_NewParentHwnd">Window handle of the new parent.</param>
	''' <remarks></remarks>
	Sub ChangeParentWindow(p_NewParentHwnd As IntPtr)

	''' <summary>
	''' Returns True if the Cancel button has been pressed and the caller should cancel processing.
	''' </summary>
	''' <remarks></remarks>
	ReadOnly Property Canceled As Boolean

	''' <summary>
	''' Enables/Disables mouse events on all application windows.
	''' </summary>
	''' <param name="p_Enable">True if we should enable all windows.</param>
	''' <remarks></remarks>
	Sub AllowWindowingOperations(p_Enable As Boolean)

End Interface
