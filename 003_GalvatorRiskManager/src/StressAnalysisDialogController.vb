' Runs the stress-analysis setup dialog and turns its outcome into two flags for the caller:
' whether to save the settings and whether to run the analysis. While the dialog is open, the view
' raises events that this controller serves: range picking, a callout tied to the monitored cell,
' and opening the input-group dialog to add or edit a group. The callout held in m_Callout is
' closed when DisplayDialog ends, whether it returns normally or throws.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Class StressAnalysisDialogController
    Inherits DialogController

    '= Construction

	Private WithEvents m_View As IStressAnalysisDialog
	Private m_Callout As CellCallout = Nothing

	Private Sub New(p_Dialog As StressAnalysisDialog)
        MyBase.New(p_Dialog)
		m_View = p_Dialog
	End Sub


	'= Public static methods

	Public Shared Sub Display(ByRef p_Settings As StressAnalysisSetup, ByRef p_SaveSetting As Boolean,
		ByRef p_PerformAnalysis As Boolean)

		Using l_Dialog = New StressAnalysisDialog(g_Context)
			Dim l_Controller = New StressAnalysisDialogController(l_Dialog)

			l_Controller.DisplayDialog(p_Settings, p_SaveSetting, p_PerformAnalysis)
		End Using
	End Sub


	'= Local Display Methods

	Private Sub DisplayDialog(ByRef p_Settings As StressAnalysisSetup, ByRef p_SaveSetting As Boolean,
		ByRef p_PerformAnalysis As Boolean)

		Try
			m_View.SetDialogState(p_Settings)

			Dim l_FormPosition As FormPosition = Nothing

			If p_Settings.CellToMonitor IsNot Nothing Then
				' When a cell to monitor is already set, the dialog is placed relative to that
				' cell. Otherwise the position stays Nothing.
				l_FormPosition = XLRange.AutoFormPosition(p_Settings.CellToMonitor, Form, True)
			End If

			Dim l_Result As DialogResult = g_Context.DisplayModalDialog(Me, Nothing, l_FormPosition)

			Select Case l_Result
				Case DialogResult.OK
					m_View.GetDialogState(p_Settings)

					' If ActionToPerform matches neither case, both flags keep whatever values the
					' caller passed in.
					Select Case m_View.ActionToPerform
						Case IStressAnalysisDialog.Action.SaveAndExit
							p_SaveSetting = True
							p_PerformAnalysis = False

						Case IStressAnalysisDialog.Action.PerformAnalysis
							p_SaveSetting = True
							p_PerformAnalysis = True

					End Select

				Case DialogResult.Cancel
					p_SaveSetting = False
					p_PerformAnalysis = False

				' Any result other than OK or Cancel throws, but the Finally block still closes
				' the callout first.
				Case Else
					Throw New ArgumentOutOfRangeException("IStressAnalysisDialog returned value")
			End Select

		Finally
			UpdateCallout(Nothing)
		End Try

	End Sub


	Private Sub DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) _
	Handles m_View.DisplayExcelRangeSelector
		CloseTemporarilyToDisplayRangeSelector(p_Args)
	End Sub


	Private Sub UpdateCallout(p_CellToMonitor As Microsoft.Office.Interop.Excel.Range) Handles m_View.UpdateCallout

		' An existing callout is closed when its anchor differs from the requested cell. This
		' includes a Nothing request, which is how the Finally in DisplayDialog removes it.
		If m_Callout IsNot Nothing AndAlso Not XLRange.Equivalent(m_Callout.AnchorCell, p_CellToMonitor) Then
			CType(m_Callout, Form).Close()
			m_Callout = Nothing
		End If

		' A new callout is created only when none remains, so repeated calls with the same cell
		' reuse the current one.
		If m_Callout Is Nothing AndAlso p_CellToMonitor IsNot Nothing Then
			m_Callout = New CellCallout(g_Context, p_CellToMonitor, Form)
		End If
	End Sub


	Private Sub AddInputGroup(ByRef p_InputGroup As StressAnalysisSetup.InputGroup) Handles m_View.AddInputGroup
		'' We are creating a new input group
		p_InputGroup = Nothing
		' Clearing p_InputGroup first makes StressInputDialogController build a fresh group. If
		' the user cancels, the group comes back as Nothing.
		StressInputDialogController.Display(p_InputGroup, Form)
	End Sub


	''' <summary>
	''' The existing group is edited in place. On Cancel, the input dialog sets p_InputGroup to
	''' Nothing, so the handler sees Nothing after a cancelled edit.
	''' </summary>
	Private Sub EditInputGroup(ByRef p_InputGroup As StressAnalysisSetup.InputGroup) Handles m_View.EditInputGroup
		'' We are editing an existing input group
		StressInputDialogController.Display(p_InputGroup, Form)
	End Sub


End Class
