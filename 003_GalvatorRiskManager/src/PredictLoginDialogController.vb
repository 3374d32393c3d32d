Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

''' <summary>
''' Shows the login dialog and hands the entered login data back to the caller.
''' </summary>
Friend Class PredictLoginDialogController
    Inherits DialogController

    '= Construction

    Private WithEvents m_View As IPredictLoginDialog

    Private Sub New(p_Dialog As PredictLoginDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub


#Region "Display Methods"

    '= Static display methods

    ''' <summary>
    ''' Display the Predict login dialog
    ''' </summary>
    ''' <param name="p_LoginData">Callers data needed for the dialog.</param>
    ''' <returns>True if the user successfully logs into Predict, false otherwise</returns>
    Public Shared Function Display(ByRef p_LoginData As PredictLoginData) As Boolean

        Using l_Dialog = New PredictLoginDialog(g_Context)
            Dim l_Controller = New PredictLoginDialogController(l_Dialog)
            If Not l_Controller.DisplayDialog(p_LoginData) Then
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
    Private Function DisplayDialog(ByRef p_LoginData As PredictLoginData) As Boolean

        ' The dialog opens pre-filled from the caller's login data.
        m_View.SetDialogState(p_LoginData)

        ' The result is True whenever the dialog closes with OK.
        If g_Context.DisplayModalDialog(Me) = DialogResult.OK Then
            ' ByRef allows GetDialogState to replace the caller's value. Cancel leaves it as
            ' passed.
            m_View.GetDialogState(p_LoginData)
            Return True
        End If

        Return False
    End Function

#End Region
End Class
