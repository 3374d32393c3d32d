Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

''' <summary>
''' Dialog controller class to show, get and set the state of the Table Settings dialog.
''' </summary>
''' <threadsafety static="true" instance="false"/>
Friend Class TableSettingsDialogController
	Inherits DialogController

	''' <summary>
	''' Display the Table Settings Dialog and collect the user settings.
	''' </summary>
	''' <param name="p_TableSettings">Information about the table fields and setting defaults.  Returns the collected settings.</param>
	''' <param name="p_Parent">The parent window for this dialog when it is modal to some other window</param>
	''' <returns>True if the user clicks OK</returns>
	Public Overloads Shared Function Display(ByRef p_TableSettings As TableSettings, Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean
		' DirectCast throws InvalidCastException if g_Context is not a WinFormsProductContext.
		Using l_Dialog As New TableSettingsDialog(DirectCast(g_Context, WinFormsProductContext))
			Dim l_Controller As New TableSettingsDialogController(l_Dialog)

			' p_TableSettings.TableFields is written back only when the user clicks OK.
			If l_Controller.DisplayDialog(p_Parent, p_TableSettings) Then
				' The spreadsheet is refreshed only after OK. Cancel leaves both the settings
				' and the sheet untouched.
				g_ExcelInterface.Update(True, True, False)
				Return True
			End If

			Return False
		End Using
	End Function

#Region " Dialog Control "

	''' <summary>
	''' Create a controller to control a dialog
	''' </summary>
	''' <param name="p_Form">the form the controller will control</param>
	Private Sub New(p_Form As TableSettingsDialog)
		MyBase.New(p_Form)
		m_View = p_Form
	End Sub

	''' <summary>
	''' Display the Table Settings Dialog
	''' </summary>
	''' <param name="p_Parent">The parent window for this dialog when it is modal to some other window</param>
	''' <param name="p_TableSettings">Information about the table fields and setting defaults.  Returns the collected settings.</param>
	''' <returns>True if the user clicks OK</returns>
	Private Function DisplayDialog(p_Parent As System.Windows.Forms.Form, ByRef p_TableSettings As TableSettings) As Boolean
		' make copy of current settings which we can modify if the user clicks Set As Defaults or Reset to Defaults
		m_TableSettings = p_TableSettings.Clone

		' set the field information based on what is passed in
		m_View.SetDialogState(p_TableSettings.TableFields)

		' display the modal dialog
		If g_Context.DisplayModalDialog(Me, p_Parent, Nothing) <> DialogResult.OK Then
			Return False
		End If

		' get the state of the dialog
		m_View.GetDialogState(p_TableSettings.TableFields)

		Return True
	End Function

#End Region

#Region " Helper Functions "

	Private WithEvents m_View As ITableSettingsDialog
	''' <summary>
	''' Set in DisplayDialog before the dialog is shown. The handlers below read TableFields,
	''' ParentRegistryKey and Help from it, so they assume DisplayDialog has already run.
	''' </summary>
	Private m_TableSettings As TableSettings

	''' <summary>
	''' Set the current state of the dialog as the default settings for future use.
	''' </summary>
	Private Sub m_View_SetAsDefaults() Handles m_View.SetAsDefaults
		Try
			' Builds a separate settings object from the dialog's current state and saves it.
			' The caller's p_TableSettings is not changed, so saving defaults does not stand
			' in for OK.
			Dim l_Prefs As New TableSettings(g_Context, m_TableSettings.TableFields, m_TableSettings.ParentRegistryKey, True)
			m_View.GetDialogState(l_Prefs.TableFields)
			l_Prefs.SaveAsDefaults()
		Catch ex As Exception
			' The error is reported and swallowed, so the dialog stays open and the user can
			' carry on.
			g_Context.DisplayAppException(ex, g_Context.CommonString(DT.Core.CommonString.ErrorSettingDefaults))
		End Try
	End Sub

	''' <summary>
	''' Reset the dialog to the default settings.
	''' </summary>
	Private Sub m_View_ResetToDefaults() Handles m_View.ResetToDefaults
		Try
			Dim l_Prefs As New TableSettings(g_Context, m_TableSettings.TableFields, m_TableSettings.ParentRegistryKey, False)
			' Only the dialog controls change. The caller sees the reset values only if the
			' user then clicks OK.
			m_View.SetDialogState(l_Prefs.TableFields)
		Catch ex As Exception
			g_Context.DisplayAppException(ex, g_Context.CommonString(DT.Core.CommonString.ErrorResettingDefaults))
		End Try
	End Sub

	''' <summary>
	''' Display the help for the table settings.
	''' </summary>
	Private Sub m_View_DisplayHelp() Handles m_View.DisplayHelp
		g_Context.DisplayHelp(m_TableSettings.Help)
	End Sub

#End Region

End Class
