' Lets the user pick, in a modal dialog owned by the given parent form, up to a set number of
' curve sources for a summary graph. The maximum is passed to the view's constructor. The chosen
' list is written back into p_CurveSources, and telemetry is recorded, only when the dialog
' returns OK. Range-picking requests from the view are answered by ModelSelection.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.ResultsUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Friend Class SummaryGraphManagerDialogController
	Inherits DialogController

	'= C'tor
	Private WithEvents m_View As ISummaryGraphManagerDialog

	Private Sub New(p_Dialog As SummaryGraphManagerDialog)
		MyBase.New(p_Dialog)
		m_View = p_Dialog
	End Sub


	'= Static display methods

	''' <summary>
	''' Display the summary graph curve selection dialog
	''' </summary>
	Public Shared Function Display(p_ParentForm As Form, ByRef p_CurveSources As List(Of SimulatedResultReference),
						   p_MaxNumCurves As Integer) As Boolean

		Using l_Dialog = New SummaryGraphManagerDialog(g_Context, p_MaxNumCurves)
			Dim l_Controller = New SummaryGraphManagerDialogController(l_Dialog)
			Dim l_OK = l_Controller.DisplayDialog(p_ParentForm, p_CurveSources)

			If l_OK Then
				g_Context.Telemetry.RecordEvent_TrendWindow_SummaryManager()
			End If

			Return l_OK
		End Using

	End Function


	'= Local display
	Private Function DisplayDialog(p_ParentForm As Form, ByRef p_CurveSources As List(Of SimulatedResultReference)) _
	As Boolean

		m_View.SetDialogState(p_CurveSources)

		' Cancel or any other non-OK result leaves p_CurveSources exactly as the caller passed it.
		Dim l_Result As DialogResult = g_Context.DisplayModalDialog(Me, p_ParentForm)
		If l_Result = DialogResult.OK Then
			m_View.GetDialogState(p_CurveSources)
			Return True
		End If

		Return False
	End Function


	Private Sub QueryModelReference(p_Type As SimulatedResultReferenceType,
									ByRef p_References As List(Of SimulatedResultReference)) _
	Handles m_View.QueryModelReferences
		' Passes 1 and 100 as the last two arguments and leaves the middle two at their defaults.
		' The result replaces p_References outright.
		p_References = ModelSelection.QueryUserForModelReferences(p_Type,,, 1, 100)
	End Sub


End Class
