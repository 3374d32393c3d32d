' Edits a single stress-analysis input group in a modal dialog and hands back the edited group, a
' new one, or Nothing on cancel. The view's events are served here: range selection, editing
' substitution functions through a nested dialog, and showing Excel's function wizard against a
' real cell. For the wizard, the cell's formula and the active cell are changed only temporarily
' and restored in a Finally block, so the worksheet ends as it began.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Class StressInputDialogController
	Inherits DialogController

	'= Construction

	Private WithEvents m_View As IStressInputDialog

	Private Sub New(p_Dialog As StressInputDialog)
		MyBase.New(p_Dialog)
		m_View = p_Dialog
	End Sub


	'= Public static methods

	Public Shared Sub Display(ByRef p_Settings As StressAnalysisSetup.InputGroup, p_ParentForm As Form)
		Using l_Dialog = New StressInputDialog(g_Context)
			Dim l_Controller = New StressInputDialogController(l_Dialog)

			l_Controller.DisplayDialog(p_Settings, p_ParentForm)
		End Using
	End Sub


	'= Local Display Methods

	Private Sub DisplayDialog(ByRef p_Settings As StressAnalysisSetup.InputGroup, p_ParentForm As Form)

		' A Nothing group means a new group is being added. One is built here so the view always
		' has an object to load and fill.
		If p_Settings Is Nothing Then
			p_Settings = New StressAnalysisSetup.InputGroup(g_Context)
		End If

		m_View.SetDialogState(p_Settings)

		Dim l_Result As DialogResult = g_Context.DisplayModalDialog(Me, p_ParentForm)

		Select Case l_Result
			Case DialogResult.OK
				m_View.GetDialogState(p_Settings)

			Case DialogResult.Cancel
				' Cancel returns Nothing even when an existing group was passed in, so callers
				' must treat Nothing as no result.
				p_Settings = Nothing

			Case Else
				Throw New ArgumentOutOfRangeException("IStressInputDialog returned value")
		End Select

	End Sub


	Private Sub DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) _
	Handles m_View.DisplayExcelRangeSelector
		CloseTemporarilyToDisplayRangeSelector(p_Args)
	End Sub

	Private Sub EditSubstitutionFunctions(ByRef p_Inputs As StressAnalysisSetup.AnalysisInput()) _
	Handles m_View.EditSubstitutionFunctions

		' The same array reference is passed on. The nested dialog replaces it with Nothing on
		' Cancel.
		StressSubstitutionFunctionsDialogController.Display(p_Inputs, Form)
	End Sub


	Private Sub ShowFunctionWizard(p_Cell As Microsoft.Office.Interop.Excel.Range, p_InitialFunction As String,
								   p_CallbackSetNewFunction As Action(Of String)) _
	Handles m_View.ShowFunctionWizard

		' Save active cell
		Dim l_InitialActiveCell As Microsoft.Office.Interop.Excel.Range = Context.ExcelApplication.ActiveCell

		' Save existing formula
		Dim l_ExistingFormula As String = XLRange.GetFormulaX(Context, p_Cell)

		Try
			' Set cell to the original formula with stress cells plugged in
			p_Cell.Activate()
			' The cell is activated and given the starting formula so the wizard opens on it. This
			' write and the read-back use the Local variants, while the saved and restored formula
			' use the non-Local ones.
			XLRange.SetFormulaXLocal(g_Context, p_Cell, p_InitialFunction)

			Dim l_HaveNewFunction As Boolean = False
			Try
				' Show Function wizard
				l_HaveNewFunction = XLApplication.ShowFunctionWizard(g_ExcelApplication)
			Catch ex As Exception
				' If the wizard throws, the error is reported and l_HaveNewFunction stays False.
				' The callback is skipped, but the Finally cleanup still runs.
				g_Context.DisplayFormMessage(Form, Localizer.Message("InvalidSubstitutionFunction"))
			End Try

			If l_HaveNewFunction Then
				' Get new formula
				Dim l_NewFunction As String = XLRange.GetFormulaXLocal(Context, p_Cell)

				' Save it into calling dialog
				p_CallbackSetNewFunction(l_NewFunction)
			End If

		Finally
			' Restore active cell
			l_InitialActiveCell.Activate()

			' Restore existing formula
			XLRange.SetFormulaX(Context, p_Cell, l_ExistingFormula)
		End Try

	End Sub

End Class
