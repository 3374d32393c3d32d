' Edits sensitivity settings in a modal dialog that can be shown over a given parent form and in a
' chosen display mode. The caller's settings change only on OK. The two default buttons work on
' separate SensitivitySettings objects. One saves the current dialog values as defaults; the other
' reloads the view from defaults without touching the caller's settings until the dialog is
' accepted.
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Friend Class SensitivitySettingsDialogController
    Inherits DialogController

    'Run the dialog
    Public Overloads Shared Function Display(ByRef p_Settings As SensitivitySettings, p_DisplayMode As ISensitivitySettingsDialog.DisplayMode, Optional ByVal p_Parent As Form = Nothing) As Boolean
        Using view = New SensitivitySettingsDialog(g_Context, p_DisplayMode)
            Dim controller As New SensitivitySettingsDialogController(view)
            Return controller.DisplayDialog(p_Settings, p_Parent)
        End Using
    End Function
    Private WithEvents m_View As ISensitivitySettingsDialog
    Private Sub New(p_Form As SensitivitySettingsDialog)
        MyBase.New(p_Form)
        m_View = p_Form
    End Sub

    Private Function DisplayDialog(ByRef p_Settings As SensitivitySettings, p_Parent As Form) As Boolean
        m_View.SetDialogState(p_Settings)
        If g_Context.DisplayModalDialog(Me, p_Parent, Nothing) <> DialogResult.OK Then Return False
        m_View.GetDialogState(p_Settings)
        Return True
    End Function

    Private Sub SetAsDefaults() Handles m_View.SetAsDefaults
        Try
            ' A fresh object receives the dialog's current values, so the settings being edited
            ' stay untouched; any failure is reported to the user instead of escaping the event
            ' handler.
            Dim settings As New SensitivitySettings(g_Context, True)
            m_View.GetDialogState(settings)
            settings.SaveAsDefaults()
        Catch ex As Exception
            g_Context.DisplayAppException(ex, g_Context.CommonString(DT.Core.CommonString.ErrorSavingDefaults, Nothing, Nothing, Nothing), False)
        End Try
    End Sub

    Private Sub ResetToDefaults() Handles m_View.ResetToDefaults
        Try
            ' Created with False, unlike the True in SetAsDefaults; the view is refilled from it,
            ' but the caller's settings change only if the user then presses OK.
            Dim settings As New SensitivitySettings(g_Context, False)
            m_View.SetDialogState(settings)
        Catch ex As Exception
            g_Context.DisplayAppException(ex, g_Context.CommonString(DT.Core.CommonString.ErrorResettingDefaults, Nothing, Nothing, Nothing), False)
        End Try
    End Sub

End Class
