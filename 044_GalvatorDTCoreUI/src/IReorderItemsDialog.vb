Imports System.Collections.Generic

''' <summary>
''' Interface to Galvator.CoreUI.ReorderItemsDialog user control.
''' </summary>
''' <remarks></remarks>
Public Interface IReorderItemsDialog

	'*************************************************************
	'********************** Methods **************************** 
	'*************************************************************

	''' <summary>
	''' Display the reorder items dialog.
	''' </summary>
	''' <param name="p_NewOrder">Contains the new order upon completion if Ok pressed.</param>
	''' <returns>Whether or not the Ok button was pressed.</returns>
	''' <remarks></remarks>
	Function DisplayDialog(ByRef p_NewOrder As List(Of Integer)) As Boolean

End Interface
