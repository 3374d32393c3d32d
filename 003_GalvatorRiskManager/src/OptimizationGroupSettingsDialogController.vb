' Shows a modal dialog for editing the settings of one adjustable cell group. Display creates the
' dialog and its controller. DisplayDialog loads the group into the view, shows it, and writes the
' view's values back into the same group object only when the user confirms with OK. A
' range-selector request from the view closes the dialog temporarily through the base controller.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.XLUtil

''' <summary>
''' Defines the control that handles the GUI side of an adjustable cell group settings dialog.
''' </summary>
''' <remarks></remarks>
Friend Class OptimizationGroupSettingsDialogController
    Inherits DialogController

    Private WithEvents m_View As IOptimizationGroupSettingsDialog

    Public Shared Function Display(p_Group As OptAdjustableCellGroup) As Boolean
        Using Dialog As New OptimizationGroupSettingsDialog(g_Context())
            Dim Controller As New OptimizationGroupSettingsDialogController(Dialog)
            Return Controller.DisplayDialog(p_Group)
        End Using
    End Function

    Private Sub New(p_Dialog As OptimizationGroupSettingsDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    Private Function DisplayDialog(p_Group As OptAdjustableCellGroup) As Boolean

        m_View.SetDialogState(p_Group)

        If g_Context().DisplayModalDialog(Me) <> Windows.Forms.DialogResult.OK Then
            Return False
        End If

        ' This runs only after OK, so Cancel skips copying any view values into the caller's
        ' group.
        m_View.GetDialogState(p_Group)
        Return True
    End Function

    Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

End Class
