' Edits data viewer options in a modal dialog and refreshes the Excel interface when the changes
' are accepted. Display owns the view for the duration of the call. DisplayDialog loads the
' options into the view, shows it, and copies the edited values back only on OK. The view's range
' selector request goes to the base class helper, which hides the form temporarily.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Friend Class DataViewerOptionsDialogController
    Inherits DialogController

    Private WithEvents m_View As IDataViewerOptionsDialog
    Private Sub New(p_Dialog As DataViewerOptionsDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    Public Overloads Shared Function Display(p_Options As DataViewerOptions) As Boolean
        Using view = New DataViewerOptionsDialog(g_Context)
            Dim controller As New DataViewerOptionsDialogController(view)
            Dim result As Boolean = controller.DisplayDialog(p_Options)
            ' The refresh runs only after accepted changes.
            If result Then g_ExcelInterface.Update(False, True, False)
            Return result
        End Using
    End Function

    Private Function DisplayDialog(p_Settings As DataViewerOptions) As Boolean
        m_View.SetDialogState(p_Settings)

        If g_Context.DisplayModalDialog(Me, Nothing, Nothing) <> DialogResult.OK Then Return False
        ' Cancel or any other non-OK result returns before this line, leaving p_Options untouched.
        m_View.GetDialogState(p_Settings)
        Return True
    End Function

    Public Sub DisplayExcelSelector(p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        ' close low-level form so it won't obstruct RiskRibbon when displaying modal Excel range selector
        CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub
End Class
