Imports Galvator.DT.[Native]
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

''' <summary>
''' Shows the clear-data dialog and clears the chosen items once the user confirms.
''' </summary>
Friend Class ClearAtRiskDataDialogController
	Inherits DialogController

	'= Construction

	Private WithEvents m_View As IClearAtRiskDataDialog

	Private Sub New(p_Dialog As ClearAtRiskDataDialog)
		MyBase.New(p_Dialog)
		m_View = p_Dialog
	End Sub


#Region "Display Methods"

	'= Static display methods
	''' <summary>
	''' Display the dialog
	''' </summary>
	''' <returns>True if user clicks OK, False otherwise</returns>
	Public Shared Function Display() As Boolean

		Using l_Dialog = New ClearAtRiskDataDialog(g_Context)
			Dim l_Controller = New ClearAtRiskDataDialogController(l_Dialog)
			' Starts at zero. The dialog fills it with the user's choices only on OK.
			Dim l_Items As ClearDataItem = (0)
			If Not l_Controller.DisplayDialog(l_Items) Then
				Return False
			End If

			' Telemetry and the clear run only after OK. On Cancel nothing is recorded or
			' cleared.
			g_Context.Telemetry.RecordEvent_Utilities_ClearData()
			g_Application.ClearData(l_Items)

			Return True
		End Using

	End Function


	'= Local display
	''' <summary>
	''' Display the dialog.
	''' </summary>
	''' <returns>True if user clicks OK, False if user clicks Cancel</returns>
	Private Function DisplayDialog(ByRef p_Items As ClearDataItem) As Boolean

		m_View.SetDialogState(p_Items)

		If g_Context.DisplayModalDialog(Me) = DialogResult.OK Then
			m_View.GetDialogState(p_Items)
			Return True
		End If

		Return False
	End Function

#End Region
End Class
