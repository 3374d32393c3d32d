Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Interface to UtilityDialogs.SimpleProgressWindow. Designed to be low level so that it can be easily invoked
''' from within dll code without adding additional references.
''' </summary>
''' <remarks></remarks>
''' 
Public Interface ISimpleProgressWindow

	''' <summary>
	''' Sets the caption on the window.
	''' </summary>
	''' <value>Caption to set on the window.</value>
	''' <remarks></remarks>
	Property WindowCaption As String

	''' <summary>
	''' Sets the Progress Text value for the control.
	''' </summary>
	''' <value>Text string value to set on the control.</value>
	''' <remarks></remarks>
	Property ProgressText As String

	''' <summary>
	''' Sets the progress indicator to this percent [0:100]
	''' </summary>
	''' <value>[0:100]</value>
	''' <remarks></remarks>
	Property PercentDone As Integer

	''' <summary>
	''' Sets the maximum value of the progress control. Default is 100.
	''' </summary>
	''' <value>>=0</value>
	''' <remarks></remarks>
	Property MaxCount As Integer

	''' <summary>
	''' Increments the count of progress. You should catch ArgumentOutOfRangeException in the event
	''' that you increment it more than you said you would. Only used when largeMarqueeStyle is Determinate.
	''' </summary>
	''' <remarks></remarks>
	Property CurrentCount As Integer

	''' <summary>
	''' Refreshes the window and repaints it. If you change the window caption, progresstext, or progress bar 
	''' indicator you must call this method.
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
