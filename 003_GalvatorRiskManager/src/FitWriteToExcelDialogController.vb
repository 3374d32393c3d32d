' Shows the dialog for writing fit results to Excel. The view is loaded with the results and
' function options, and only on OK are the function options updated from it; the results are only
' passed to the view.
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.ModelUI

Friend Class FitWriteToExcelDialogController
    Inherits DialogController

    Public Shared Function Display(ByVal p_FitResults As FitResultCollection,
                                   ByVal p_FunctionOptions As FitFunctionOptions) As Boolean
        Using l_Form = New FitWriteToExcelDialog(g_Context)
            Dim l_Controller As New FitWriteToExcelDialogController(l_Form)
            Return l_Controller.DisplayDialog(p_FitResults, p_FunctionOptions)
        End Using
    End Function

    Private Sub New(ByVal p_Dialog As FitWriteToExcelDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    Private Function DisplayDialog(ByVal p_FitResults As FitResultCollection,
                                   ByVal p_FunctionOptions As FitFunctionOptions) As Boolean
        m_View.SetDialogState(p_FitResults, p_FunctionOptions)

        ' Any non-OK result returns False without reading the view, so p_FunctionOptions keeps its
        ' incoming values.
        If g_Context.DisplayModalDialog(Me, Nothing, Nothing) <> DialogResult.OK Then
            Return False
        End If

        m_View.GetDialogState(p_FunctionOptions)

        Return True
    End Function

    Private WithEvents m_View As IFitWriteToExcelDialog

End Class
