' Runs the modal what-if analysis settings dialog and copies the edited form state back into the
' caller's settings only when it ends with OK. The shared Display creates and disposes the form
' and wraps it in a controller that handles the view's events. Those events save the current form
' state as defaults, reset the form from a newly built settings object, or close the dialog for a
' while to pick a range or edit search ranges. Edited search ranges are kept in a field and
' written out only when the main dialog ends with OK.
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Friend Class WhatIfAnalysisSettingsDialogController
    Inherits DialogController

    ''' <summary>
    ''' Stays Nothing until the search ranges sub-dialog is accepted, so an OK with no range edits
    ''' writes nothing.
    ''' </summary>
    Private m_SearchRanges As IEnumerable(Of WhatIfAnalysisSearchRange)

    Private WithEvents m_View As IWhatIfAnalysisSettingsDialog

    Public Shared Function Display(ByRef p_Settings As WhatIfAnalysisSettings, Optional ByVal p_Parent As Form = Nothing) As Boolean

        Using s_DialogForm As ModelUI.WhatIfAnalysisSettingsDialog = New ModelUI.WhatIfAnalysisSettingsDialog(Globals.g_Context)

            Dim s_Controller As New WhatIfAnalysisSettingsDialogController(s_DialogForm)
            Return s_Controller.DisplayDialog(p_Settings, p_Parent)
        End Using
    End Function

    Private Sub New(p_Form As ModelUI.WhatIfAnalysisSettingsDialog)

        MyBase.New(p_Form)

        m_View = p_Form
    End Sub

    Private Function DisplayDialog(ByRef p_Settings As WhatIfAnalysisSettings, p_Parent As Form) As Boolean

        ' The form is filled from the caller's settings before the modal loop and read back only
        ' on OK.
        Me.m_View.SetDialogState(p_Settings, False)

        If Globals.g_Context.DisplayModalDialog(Me, p_Parent, Nothing) = DialogResult.OK Then

            ' On Cancel this is skipped, so p_Settings keeps the values it was passed with.
            Me.m_View.GetDialogState(p_Settings)

            If m_SearchRanges IsNot Nothing Then
                WhatIfAnalysisSearchRange.WriteSearchRanges(Globals.g_Context, m_SearchRanges)
            End If

            Return True
        Else
            Return False
        End If

    End Function

    Private Sub SetAsDefaults() Handles m_View.SetAsDefaults

        Try
            ' The form's current values go into a new settings object that is saved, leaving the
            ' caller's settings unchanged.
            Dim settings As WhatIfAnalysisSettings = New WhatIfAnalysisSettings(Globals.g_Context, True)
            Me.m_View.GetDialogState(settings)
            settings.SaveAsDefaults()
        Catch exception As Exception
            Globals.g_Context.DisplayAppException(exception, Globals.g_Context.CommonString(CommonString.APlugin_UnableToCreateSettingsCommand), False)
        End Try
    End Sub

    Private Sub ResetToDefaults() Handles m_View.ResetToDefaults

        Try
            Dim s_Settings = New WhatIfAnalysisSettings(Globals.g_Context, False)

            ' Only the form is refreshed; p_Settings changes only if the user then presses OK.
            Me.m_View.SetDialogState(s_Settings, False)
        Catch exception As Exception
            Globals.g_Context.DisplayAppException(exception, Globals.g_Context.CommonString(CommonString.APlugin_UnableToResetSettingsCommand), False)
        End Try
    End Sub

    Private Sub DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector

        CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

    Private Sub DisplayExcelRangeSelector() Handles m_View.DisplaySearchRangesDialog

        CloseTemporarily(Sub()

                             Try
                                 ' Now let the user manipulate search ranges,
                                 ' and return the settings to the form.
                                 Dim s_SkipSheet = Function(xlWS As Excel.Worksheet) RiskWorkbook.IsInternalWorksheet(xlWS, True)
                                 ' Earlier accepted edits are reused so reopening shows them;
                                 ' otherwise ranges are read fresh, skipping internal worksheets.
                                 Dim s_SearchRanges As IEnumerable(Of WhatIfAnalysisSearchRange) = If(m_SearchRanges, WhatIfAnalysisSearchRange.ReadSearchRanges(Globals.g_Context, s_SkipSheet))

                                 ' A cancelled sub-dialog leaves m_SearchRanges as it was.
                                 If WhatIfAnalysisSearchRangesDialogController.Display(s_SearchRanges, Nothing) Then
                                     Me.m_SearchRanges = s_SearchRanges
                                 End If

                             Catch exception As Exception
                                 Throw
                             End Try
                         End Sub)
    End Sub
End Class
