Imports System.Collections.Generic

''' <summary>
''' Interface to Galvator.DT.CoreUI.EditTableDialog user control.
''' </summary>
''' <remarks></remarks>
Public Interface IEditTableDialog

	'*************************************************************
	'********************** Properties *************************** 
	'*************************************************************

	''' <summary>
	''' Contains the data values for the table.
	''' </summary>
	''' <remarks></remarks>
	ReadOnly Property Data As List(Of Double())

	'*************************************************************
	'********************** Events *************************** 
	'*************************************************************

	''' <summary>
	''' Occurs when the Table Distribution dialog's Help button is clicked.
	''' </summary>
	''' <remarks></remarks>
	Event DisplayHelp()

	''' <summary>
	''' Occurs when a row is added to the grid.
	''' </summary>
	''' <remarks></remarks>
	Event RowAdded(p_GridData As List(Of Double()), p_Index As Integer)

	''' <summary>
	''' Occurs when a row is deleted from the grid
	''' </summary>
	''' <remarks></remarks>
	Event RowDeleted(p_GridData As List(Of Double()), p_Index As Integer, p_DeletedRow As Double())


	'*************************************************************
	'********************** Methods ****************************** 
	'*************************************************************

	''' <summary>
	''' Display the Table Distribution dialog. 
	''' </summary>
	''' <returns>Whether or not the [Ok] button was selected.</returns>
	''' <remarks></remarks>
	Function DisplayEditor() As Boolean

End Interface
