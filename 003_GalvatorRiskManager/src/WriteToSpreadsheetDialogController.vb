Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

''' <summary>
''' Dialog controller class to support writing the copula structure into a spreadsheet.
''' </summary>
''' <threadsafety static="true" instance="false"/>
Friend Class WriteToSpreadsheetDialogController
	Inherits DialogController

	''' <summary>
	''' Display the Write to Spreadsheet Dialog and collect the user settings.
	''' </summary>
	''' <param name="p_Copula">Information about the copula structure that the output should be written in</param>
	''' <returns>True if the user clicks OK, false if the user clicks Cancel</returns>
	Public Overloads Shared Function Display(p_Copula As Copula) As Boolean
		' The Using block disposes the dialog when Display returns, on both the OK and the
		' cancel path.
		Using l_Dialog As New WriteToSpreadsheetDialog(g_Context)
			Dim l_Controller As New WriteToSpreadsheetDialogController(l_Dialog)
			Return l_Controller.DisplayDialog(p_Copula)
		End Using
	End Function

#Region " Dialog Control "

	''' <summary>
	''' Create a controller to control a dialog
	''' </summary>
	''' <param name="p_Dialog">the dialog the controller will control</param>
	Public Sub New(p_Dialog As WriteToSpreadsheetDialog)
		MyBase.New(p_Dialog)
		' Assigning the WithEvents field is what connects DisplayExcelRangeSelector to this
		' dialog's event.
		m_View = p_Dialog
	End Sub

	''' <summary>
	''' Display the Write to Spreadsheet Dialog
	''' </summary>
	''' <param name="p_Copula">Information about the copula structure that the output should be written in</param>
	''' <returns>True if the user clicks OK, false if the user clicks Cancel</returns>
	Private Function DisplayDialog(p_Copula As Copula) As Boolean
		' The copula must be set into the view before the modal display, because the dialog is
		' filled from it.
		m_View.SetDialogState(p_Copula)

		' Any result other than OK, including closing the window, returns False.
		Return g_Context.DisplayModalDialog(Me) = DialogResult.OK
	End Function

	''' <summary>
	''' Responds when the user clicks the button to identify values or a range of cells on the spreadsheet using
	''' the red arrow in the dialog
	''' </summary>
	Private Sub DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
		' Hands the request to the base class, which closes this dialog temporarily so the
		' user can pick cells on the sheet.
		CloseTemporarilyToDisplayRangeSelector(p_Args)
	End Sub

#End Region

#Region " Helper Functions "

	Private WithEvents m_View As IWriteToSpreadsheetDialog

#End Region

End Class
