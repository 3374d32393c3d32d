' Shows a modal dialog for choosing the simulated-result references to plot on a scatter graph,
' and answers the view's requests to pick X or Y references from an Excel range. Display builds
' the view and controller and disposes the view when done. DisplayDialog copies the chosen
' references back only when the dialog returns OK. QueryModelReference keeps prompting for a range
' until the user cancels or picks one that parses without a displayable error.
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Friend Class ScatterGraphSelectorDialogController
	Inherits DialogController

	'= C'tor
	Private WithEvents m_View As IScatterGraphSelectorDialog

	Private Sub New(p_Form As ScatterGraphSelectorDialog)
		MyBase.New(p_Form)
		m_View = p_Form
	End Sub

	''' <summary>
	''' The owner of this form; we really should be passed the ParentForm
	''' </summary>
	Private m_Parent As Form



	'= Static Display Method
	Public Shared Function Display(ByRef p_References As IEnumerable(Of SimulatedResultReference),
								   Optional p_Parent As Form = Nothing) As Boolean
		Using dlg = New ScatterGraphSelectorDialog(g_Context)
			Dim ctrl As New ScatterGraphSelectorDialogController(dlg)
			Return ctrl.DisplayDialog(p_References, p_Parent)
		End Using
	End Function

	'= Local display
	Private Function DisplayDialog(ByRef p_References As IEnumerable(Of SimulatedResultReference),
								   p_Parent As Form) As Boolean
		m_Parent = p_Parent
		' Any result other than OK, Cancel included, leaves p_References untouched and returns
		' False.
		If g_Context.DisplayModalDialog(Me, p_Parent) <> DialogResult.OK Then
			Return False
		Else
			m_View.GetDialogState(p_References)
			Return True
		End If
	End Function


	Private Sub QueryModelReference(p_IsYAxis As Boolean, ByRef p_Range As Range,
									ByRef p_References As IEnumerable(Of SimulatedResultReference)) _
	Handles m_View.QueryModelReferences

		' The loop repeats only after an invalid selection. The prompt reappears preset with the
		' last accepted range, or with the range the caller passed in.
		While True
			Dim l_InitialAddress As String = If(p_Range Is Nothing, "", XLRange.DequalifiedAddress(p_Range,
																								   p_Range.Worksheet))

			Dim l_Prompt As String

			If p_IsYAxis Then
				l_Prompt = Localizer.Message("SelectExcelRangeForY")
			Else
				l_Prompt = Localizer.Message("SelectExcelRangeForX")
			End If

			Dim l_UserRange As Range = XLRange.QueryUser(g_Context.ExcelApplication, l_Prompt, g_Context.ProductName,
														 l_InitialAddress, True)

			' Cancelling the range prompt returns with p_References and p_Range unchanged.
			If l_UserRange Is Nothing Then
				Return
			End If

			Try
				If l_UserRange IsNot Nothing Then

					' The X-axis call passes Integer.MaxValue as its fourth argument, while the
					' Y-axis call uses the method's defaults.
					If p_IsYAxis Then
						' Y-Axis
						p_References = ModelSelection.GetSimulatedResultReferencesFromRange(l_UserRange)
					Else
						' X-Axis
						p_References = ModelSelection.GetSimulatedResultReferencesFromRange(l_UserRange,,, Integer.MaxValue)
					End If

					' p_Range is updated only after the references are read successfully, so a
					' failed parse never changes the stored range.
					p_Range = l_UserRange
				End If
			Catch ex As PalDisplayableException
				Dim l_Message As String = g_Context.ResourceString(LocalizedStringCategory.ModelSelection,
															 "ModelSelection_Message_InvalidSelection",
															 ex.Message)
				g_Context.DisplayAppMessage(l_Message)
				Continue While
			End Try

			Exit While
		End While
	End Sub


End Class
