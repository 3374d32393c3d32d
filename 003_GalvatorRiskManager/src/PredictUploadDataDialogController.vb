Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

''' <summary>
''' Shows the upload dialog for cost analysis data and returns the edited data on OK.
''' </summary>
Friend Class PredictUploadDataDialogController
    Inherits DialogController

    '= Construction

	Private WithEvents m_View As IPredictUploadDataDialog

	Private Sub New(p_Dialog As PredictUploadDataDialog)
        MyBase.New(p_Dialog)
		m_View = p_Dialog
	End Sub


    #Region "Display Methods"

    '= Static display methods

    ''' <summary>
    ''' Show the upload dialog
    ''' </summary>
    Public Shared Function Display(ByRef p_UploadData As PredictJSON.CostAnalysisData) As Boolean

        Using l_Dialog = New PredictUploadDataDialog(g_Context)
            Dim l_Controller = New PredictUploadDataDialogController(l_Dialog)
            If Not l_Controller.DisplayDialog(p_UploadData) Then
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
	Private Function DisplayDialog(ByRef p_UploadData As PredictJSON.CostAnalysisData) As Boolean

		' The dialog starts from the caller's data.
		m_View.SetDialogState(p_UploadData)

		If g_Context.DisplayModalDialog(Me) = DialogResult.OK Then
			' On Cancel the caller's data is left as passed.
			m_View.GetDialogState(p_UploadData)
			Return True
		End If

		Return False
	End Function

	#End Region
End Class
