' Edits an array of stress-analysis inputs in a modal dialog and lets the user build a formula
' with Excel's function wizard. DisplayDialog loads the array into the view and reads it back on
' OK, while Cancel replaces the caller's array with Nothing. ShowFunctionWizard borrows a
' worksheet cell: it saves the active cell and formula, writes the starting formula, runs the
' wizard, and passes the result to the view's callback. It then restores both the active cell and
' the formula.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Class StressSubstitutionFunctionsDialogController
    Inherits DialogController

    '= Construction

	Private WithEvents m_View As IStressSubstitutionFunctionsDialog

	Private Sub New(p_Dialog As StressSubstitutionFunctionsDialog)
        MyBase.New(p_Dialog)
		m_View = p_Dialog
	End Sub


	'= Public static methods

	Public Shared Sub Display(ByRef p_Settings As StressAnalysisSetup.AnalysisInput(), p_ParentForm As Form)
		Using l_Dialog = New StressSubstitutionFunctionsDialog(g_Context)
			Dim l_Controller = New StressSubstitutionFunctionsDialogController(l_Dialog)

			l_Controller.DisplayDialog(p_Settings, p_ParentForm)
		End Using
	End Sub


	'= Local Display Methods

	Private Sub DisplayDialog(ByRef p_Settings As StressAnalysisSetup.AnalysisInput(), p_ParentForm As Form)

		m_View.SetDialogState(p_Settings)

		Dim l_Result As DialogResult = g_Context.DisplayModalDialog(Me, p_ParentForm)

		Select Case l_Result
			Case DialogResult.OK
				m_View.GetDialogState(p_Settings)

			Case DialogResult.Cancel
				' Because p_Settings is ByRef, this Nothing flows back through
				' StressInputDialogController's handler to its view.
				p_Settings = Nothing

			Case Else
				Throw New ArgumentOutOfRangeException("IStressSubstitutionFunctionsDialog returned value")
		End Select
	End Sub


	Private Sub ShowFunctionWizard(p_Cell As Microsoft.Office.Interop.Excel.Range, p_InitialFunction As String,
								   p_CallbackSetNewFunction As Action(Of String)) _
	Handles m_View.ShowFunctionWizard

		' Save active cell
		Dim l_InitialActiveCell As Microsoft.Office.Interop.Excel.Range = Context.ExcelApplication.ActiveCell

		' Save existing formula
		Dim l_ExistingFormula As String = XLRange.GetFormulaX(Context, p_Cell)

		' The flag starts False, so if the wizard throws, the callback is skipped.
		Dim l_LaunchedFunctionWizard As Boolean
		Try
			' Set cell to the original formula with stress cells plugged in
			p_Cell.Activate()
			XLRange.SetFormulaXLocal(g_Context, p_Cell, p_InitialFunction)

			' Show Function wizard
			Try
				l_LaunchedFunctionWizard = XLApplication.ShowFunctionWizard(g_ExcelApplication)
			Catch ex As Exception
				g_Context.DisplayFormMessage(Form, Localizer.Message("InvalidFormula"))
			End Try

			' The new formula is read only after the wizard reports success, before the Finally
			' block puts the saved formula back.
			If l_LaunchedFunctionWizard Then
				Dim l_NewFunction As String = XLRange.GetFormulaXLocal(Context, p_Cell)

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
