Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

''' <summary>
''' Dialog controller class to support fitting copulas
''' </summary>
''' <threadsafety static="true" instance="false"/>
Friend Class FitCopulaDialogController
	Inherits DialogController

	''' <summary>
	''' Display the Copula Fit Definition Dialog and collect the user settings.
	''' </summary>
	''' <param name="p_FitDefinition">Information about the copulas you want to fit</param>
	''' <returns>the collected settings or Nothing if the user cancels</returns>
	Public Overloads Shared Function Display(p_FitDefinition As CopulaFitDefinition) As FitCopulaDialogResults
		' The Using block disposes the dialog when Display returns, on both the OK and the
		' cancel path, so the controller never outlives its form.
		Using l_Dialog As New FitCopulaDialog(g_Context)
			Dim l_Controller As New FitCopulaDialogController(l_Dialog)
			Return l_Controller.DisplayDialog(p_FitDefinition)
		End Using
	End Function

#Region " Dialog Control "

	''' <summary>
	''' Create a controller to control the dialog
	''' </summary>
	''' <param name="p_Dialog">the dialog the controller will control</param>
	Private Sub New(p_Dialog As FitCopulaDialog)
		MyBase.New(p_Dialog)
		' m_View is declared WithEvents, so assigning it here is what connects
		' DisplayExcelRangeSelector to this dialog's event.
		m_View = p_Dialog
	End Sub

	''' <summary>
	''' Display the Fit Distribution Definition Dialog
	''' </summary>
	''' <returns>True if the user clicks OK</returns>
	Private Function DisplayDialog(p_FitDefinition As CopulaFitDefinition) As FitCopulaDialogResults
		' specify state of the dialog
		m_View.SetDialogState(p_FitDefinition)

		' display the dialog
		g_Context.DisplayModalDialog(Me)

		' test result
		If Form.DialogResult = DialogResult.Cancel Then Return Nothing

		' get params from dialog
		Return m_View.GetDialogState()
	End Function

#End Region

#Region " Supporting Members "

	Private WithEvents m_View As IFitCopulaDialog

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

End Class
