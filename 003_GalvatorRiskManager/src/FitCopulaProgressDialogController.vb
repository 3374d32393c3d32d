Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

''' <summary>
''' Dialog controller class to display progress data when fitting copulas
''' </summary>
''' <threadsafety static="true" instance="false"/>
Friend Class FitCopulaProgressDialogController
	Inherits DialogController

	''' <summary>
	''' Display the progress dialog
	''' </summary>
	''' <param name="p_FitDefinition">The copula fit definition given by the user that specifies the copulas to fit</param>
	''' <returns>True if the user clicks OK, false if the user clicks Cancel</returns>
	Public Overloads Shared Function Display(p_FitDefinition As CopulaFitDefinition) As Boolean
		' The fit definition goes to the dialog's constructor, so the dialog has it before it
		' is ever shown.
		Using l_Dialog As New FitCopulaProgressDialog(g_Context, p_FitDefinition)
			Dim l_Controller As New FitCopulaProgressDialogController(l_Dialog)
			Return l_Controller.DisplayDialog(p_FitDefinition)
		End Using
	End Function

#Region " Dialog Control "

	''' <summary>
	''' Create a controller to control the dialog
	''' </summary>
	''' <param name="p_Dialog">the dialog the controller will control</param>
	Private Sub New(p_Dialog As FitCopulaProgressDialog)
		MyBase.New(p_Dialog)
		' Assigning the WithEvents field ties this controller to the dialog's events for as
		' long as the dialog lives.
		m_View = p_Dialog
	End Sub

	''' <summary>
	''' Display the Fit Distribution Progress Dialog
	''' </summary>
	''' <param name="p_FitDefinition">The copula fit definition given by the user that specifies the copulas to fit</param>
	''' <returns>True if the user clicks OK, false if the user clicks Cancel</returns>
	Private Function DisplayDialog(p_FitDefinition As CopulaFitDefinition) As Boolean
		' Any result other than OK, including closing the window, returns False.
		Return g_Context.DisplayModalDialog(Me) = DialogResult.OK
	End Function

#End Region

#Region " Supporting Members "

	Private WithEvents m_View As IFitCopulaProgressDialog

#End Region

End Class
