Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

''' <summary>
''' Dialog controller class to show, get and set the state of the Swap Out dialog.
''' </summary>
Friend Class FunctionSwapOutDialogController
	Inherits DialogController

	''' <summary>
	''' Holds the last settings confirmed with OK during this session. It is Nothing before the
	''' first OK and after ResetSessionSettings.
	''' </summary>
	Private Shared s_FunctionSwapOutSettings As FunctionSwapOutSettings

	Public Shared Sub ResetSessionSettings()
		s_FunctionSwapOutSettings = Nothing
	End Sub

	''' <summary>
	''' Display the Swap Out Dialog.
	''' </summary>
	''' <param name="p_Settings">Collects the user settings</param>
	''' <param name="p_Parent">The parent window for this dialog when it is modal to some other window</param>
	''' <returns>true if the user clicks OK</returns>
	Public Overloads Shared Function Display(ByRef p_Settings As FunctionSwapOutSettings, Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean
		Using l_Dialog As New FunctionSwapOutDialog(g_Context)
			Dim l_Controller As New FunctionSwapOutDialogController(l_Dialog)
			Dim l_Result As Boolean = l_Controller.DisplayDialog(p_Parent, p_Settings)
			' Telemetry is recorded only when DisplayDialog returned True. That excludes
			' Cancel and the early return when no functions are present.
			If l_Result Then g_Context.Telemetry.RecordEvent_Swap_Swapout()
			Return l_Result
		End Using
	End Function

	Public Overloads Shared Function Display(Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean
		' Falls back to new settings when nothing has been confirmed yet in this session.
		Dim l_Settings As FunctionSwapOutSettings = If(s_FunctionSwapOutSettings, New FunctionSwapOutSettings(g_Context, False))
		Return Display(l_Settings, p_Parent)
	End Function

#Region " Dialog Control "

	''' <summary>
	''' Create a controller object for a dialog.
	''' </summary>
	''' <param name="p_Form">The form to be controlled</param>
	Private Sub New(p_Form As FunctionSwapOutDialog)
		MyBase.New(p_Form)
		m_View = p_Form
	End Sub

	''' <summary>
	''' Display the Swap Out Dialog.
	''' </summary>
	''' <param name="p_Parent">The parent window for this dialog when it is modal to some other window</param>
	''' <param name="p_Settings">Collects the user settings</param>
	''' <returns>true if the user clicks OK</returns>
	Private Function DisplayDialog(p_Parent As System.Windows.Forms.Form, ByRef p_Settings As FunctionSwapOutSettings) As Boolean
		' if they don't have any functions names in their workbook, then tell them so
		If g_Context.KnownWorkbooks.Item(g_Context.ExcelApplication.ActiveWorkbook) Is Nothing Then
			' Only the active workbook is checked. When it has no known entry, the message is
			' shown, the dialog never opens and no swap takes place.
			g_Context.DisplayAppMessage(Localizer.Message("UnableToSwapOutWithoutFunctions", Nothing, Nothing, Nothing))
			Return False
		End If

		m_View.SetDialogState(p_Settings)
		' display the dialog
		If g_Context.DisplayModalDialog(Me, p_Parent, Nothing) <> DialogResult.OK Then
			Return False
		End If

		' get the dialog state
		m_View.GetDialogState(p_Settings)

		' The swap runs before the settings are stored. If it throws, the session settings
		' keep their old value and Excel is not updated.
		FunctionSwapCommands.SwapRiskFunctionsOut(p_Settings)
		' Save Settings for next time in this session when there is no argument
		s_FunctionSwapOutSettings = p_Settings

		' SwapRiskFunctions may have deleted a range name, inserted a function, etc.
		'   ?? this used to have to be done in 4.04 because Excel didn't update correctly (same problem in all other products)
		g_ExcelInterface.Update(True, True, False)

		Return True
	End Function

#End Region

#Region " Helper Functions "

	Private WithEvents m_View As IFunctionSwapOutDialog

	''' <summary>
	''' Set the current state of the dialog as the default preferences for future use.
	''' </summary>
	Private Sub m_View_SetAsDefaults() Handles m_View.SetAsDefaults
		Try
			' A separate settings object is filled from the dialog and saved, so the session
			' settings and p_Settings are not changed.
			Dim l_Prefs As New FunctionSwapOutSettings(g_Context, True)
			m_View.GetDialogState(l_Prefs)
			l_Prefs.SaveAsDefaults()
		Catch ex As Exception
			g_Context.DisplayAppException(ex, g_Context.CommonString(DT.Core.CommonString.ErrorSettingDefaults))
		End Try
	End Sub

	''' <summary>
	''' Reset the default preferences for this dialog to their factory settings.
	''' </summary>
	Private Sub m_View_ResetToDefaults() Handles m_View.ResetToDefaults
		Try
			' Only the dialog controls are reset. Nothing is stored until the user clicks OK.
			Dim l_Prefs As New FunctionSwapOutSettings(g_Context, False)
			m_View.SetDialogState(l_Prefs)
		Catch ex As Exception
			g_Context.DisplayAppException(ex, g_Context.CommonString(DT.Core.CommonString.ErrorResettingDefaults))
		End Try
	End Sub

	''' <summary>
	''' Display the cell formatting preferences dialog.
	''' </summary>
	Private Sub m_View_DisplayColorCellsPreferencesDialog() Handles m_View.DisplayColorCellsPreferencesDialog
		' This dialog closes temporarily while the nested dialog is open. The current state is
		' copied into a new settings object for it, and the state is written back only when
		' the nested dialog returns True, so cancelling there leaves the controls unchanged.
		CloseTemporarily(Sub()
							 Dim l_Prefs As New FunctionSwapOutSettings(g_Context, True)
							 m_View.GetDialogState(l_Prefs)

							 If ColorCellsPreferencesDialogController.Display(l_Prefs.CellFormattingPreferences) Then
								 m_View.SetDialogState(l_Prefs)
							 End If
						 End Sub)
	End Sub

	''' <summary>
	''' Display the thumbnail settings dialog.
	''' </summary>
	Private Sub m_View_DisplayThumbnailSettingsDialog() Handles m_View.DisplayThumbnailSettingsDialog
		' Same pattern as the color cells handler. Thumbnail edits reach the view only through
		' SetDialogState(l_Prefs).
		CloseTemporarily(Sub()
							 Dim l_Prefs As New FunctionSwapOutSettings(g_Context, True)
							 m_View.GetDialogState(l_Prefs)

							 Dim l_ThumbnailSettings As FunctionSwapThumbnailSettings = l_Prefs.ThumbnailSettings

							 If ThumbnailSettingsDialogController.Display(l_ThumbnailSettings) Then
								 m_View.SetDialogState(l_Prefs)
							 End If
						 End Sub)
	End Sub

	''' <summary>
	''' Display the Excel report destination query dialog.
	''' </summary>
	Private Sub m_View_DisplayExcelReportDestinationQueryDialog() Handles m_View.DisplayExcelReportDestinationQueryDialog
		CloseTemporarily(Sub()
							 Dim l_Prefs As New FunctionSwapOutSettings(g_Context, True)
							 m_View.GetDialogState(l_Prefs)

							 ' The color scheme and target workbook come from
							 ' l_Prefs.SummaryReportSettings. The view is updated only when
							 ' QueryUser returns True.
							 If ExcelReportDestinationQueryDialog.QueryUser(g_Context, Nothing, l_Prefs.SummaryReportSettings.ColorScheme, l_Prefs.SummaryReportSettings.ReportWhichExcelWorkbook, False) Then
								 m_View.SetDialogState(l_Prefs)
							 End If
						 End Sub)
	End Sub

#End Region

End Class
