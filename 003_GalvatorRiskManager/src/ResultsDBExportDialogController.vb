Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

''' <summary>
''' Shows the results export dialog and writes the user's choices into the caller's settings.
''' </summary>
Friend Class ResultsDBExportDialogController
    Inherits DialogController

    '= Construction

    Private WithEvents m_View As IResultsDBExportDialog

    Private Sub New(p_Dialog As ResultsDBExportDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub


#Region "Display Methods"

    '= Static display methods

    ''' <summary>
    ''' Display the results export dialog
    ''' </summary>
    ''' <param name="p_ExportResultsSettings">Settings filled in from the dialog.</param>
    ''' <returns>True if user clicks OK, False otherwise</returns>
    Public Shared Function Display(p_ExportResultsSettings As ResultsDBModel.ExportResultsSettings) As Boolean

        ' The dialog is disposed when the Using block ends, whichever way the method returns.
        Using l_Dialog = New ResultsDBExportDialog(g_Context)
            Dim l_Controller = New ResultsDBExportDialogController(l_Dialog)
            If Not l_Controller.DisplayDialog(p_ExportResultsSettings) Then
                Return False
            End If
            Return True
        End Using

    End Function


    '= Local display

    ''' <summary>
    ''' Display the dialog.
    ''' </summary>
    ''' <returns>True if user clicks OK, False if user clicks Cancel</returns>
    Private Function DisplayDialog(p_ExportResultsSettings As ResultsDBModel.ExportResultsSettings) As Boolean

        ' No argument is passed, so the dialog does not start from the caller's settings; they
        ' are only written.
        m_View.SetDialogState()

        If g_Context.DisplayModalDialog(Me) = DialogResult.OK Then
            ' Settings are written only on OK. On Cancel they stay as the caller passed them.
            m_View.GetDialogState(p_ExportResultsSettings)
            Return True
        End If

        Return False
    End Function

#End Region
End Class
