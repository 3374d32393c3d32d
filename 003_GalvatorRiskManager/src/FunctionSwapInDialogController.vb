Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

''' <summary>
''' Dialog controller class to show, get and set the state of the Swap In dialog.
''' </summary>
Friend Class FunctionSwapInDialogController
	Inherits DialogController

	''' <summary>
	''' Holds the last settings confirmed with OK during this session. It is Nothing before the
	''' first OK and after ResetSessionSettings.
	''' </summary>
	Private Shared s_FunctionSwapInSettings As FunctionSwapInSettings

	Public Shared Sub ResetSessionSettings()
		' After this call, the parameterless Display starts again from new
		' FunctionSwapInSettings(g_Context, False).
		s_FunctionSwapInSettings = Nothing
	End Sub

	''' <summary>
	''' Display the Swap In Dialog and collect user settings.
	''' </summary>
	''' <param name="p_Settings">collects the user settings</param>
	''' <param name="p_Parent">The parent window for this dialog when it is modal to some other window</param>
	''' <returns>true if the user clicks OK</returns>
	Public Overloads Shared Function Display(ByRef p_Settings As FunctionSwapInSettings, Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean
		Using l_Dialog As New FunctionSwapInDialog(g_Context)
			Dim l_Controller As New FunctionSwapInDialogController(l_Dialog)
			Dim l_Result As Boolean = l_Controller.DisplayDialog(p_Parent, p_Settings)
			' Telemetry is recorded only when the user clicked OK and the swap ran.
			If l_Result Then g_Context.Telemetry.RecordEvent_Swap_Swapin()
			Return l_Result
		End Using
	End Function

	Public Overloads Shared Function Display(Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean
		' Falls back to new settings when nothing has been confirmed yet in this session.
		Dim l_Settings As FunctionSwapInSettings = If(s_FunctionSwapInSettings, New FunctionSwapInSettings(g_Context, False))
		Return Display(l_Settings, p_Parent)
	End Function

#Region " Dialog Control "

	Private Sub New(p_Form As FunctionSwapInDialog)
		MyBase.New(p_Form)
		m_View = p_Form
	End Sub

	Private Function DisplayDialog(p_Parent As System.Windows.Forms.Form, ByRef p_Settings As FunctionSwapInSettings) As Boolean
		' specify state of dialog
		m_View.SetDialogState(p_Settings)

		' display the dialog
		If g_Context.DisplayModalDialog(Me, p_Parent, Nothing) <> DialogResult.OK Then
			Return False
		End If

		' handle the dialog results
		m_View.GetDialogState(p_Settings)
		' The swap runs before the settings are stored. If it throws, the session settings
		' keep their old value and Excel is not updated.
		FunctionSwapCommands.SwapRiskFunctionsIn(p_Settings)
		' Save Settings for next time in this session when there is no argument
		s_FunctionSwapInSettings = p_Settings

		' SwapRiskFunctions may have deleted a range name, inserted a function, etc.
		'   ?? this used to have to be done in 4.04 because Excel didn't update correctly (same problem in all other products)
		g_ExcelInterface.Update(True, True, False)

		Return True
	End Function

#End Region

#Region " Helper Functions "

	Private WithEvents m_View As IFunctionSwapInDialog

	Private Sub m_View_SetAsDefaults() Handles m_View.SetAsDefaults
		Try
			' A separate settings object is filled from the dialog and saved, so the session
			' settings and p_Settings are not changed.
			Dim l_Prefs As New FunctionSwapInSettings(g_Context, True)
			m_View.GetDialogState(l_Prefs)
			l_Prefs.SaveAsDefaults()
		Catch ex As Exception
			g_Context.DisplayAppException(ex, g_Context.CommonString(DT.Core.CommonString.ErrorSettingDefaults))
		End Try
	End Sub

	Private Sub m_View_ResetToDefaults() Handles m_View.ResetToDefaults
		Try
			' Only the dialog controls are reset. Nothing is stored until the user clicks OK.
			Dim l_Prefs As New FunctionSwapInSettings(g_Context, False)
			m_View.SetDialogState(l_Prefs)
		Catch ex As Exception
			g_Context.DisplayAppException(ex, g_Context.CommonString(DT.Core.CommonString.ErrorResettingDefaults))
		End Try
	End Sub

#End Region


End Class
