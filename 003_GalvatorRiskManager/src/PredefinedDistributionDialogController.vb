Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI

''' <summary>
''' The <see cref="DialogController"/> for the <see cref="PredefinedDistributionDialog"/>.
''' </summary>
''' <remarks></remarks>
Class PredefinedDistributionDialogController
    Inherits DialogController

    ''' <summary>
    ''' Holds the <see cref="IPredefinedDistributionDialog"/> view assigned to this controller.
    ''' </summary>
    Private WithEvents m_View As IPredefinedDistributionDialog

#Region "Constructor"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_Dialog"></param>
    ''' <remarks></remarks>
    Private Sub New(ByVal p_Dialog As PredefinedDistributionDialog)

        ' call the base class with the associated dialog type
        MyBase.New(p_Dialog)

        ' save the view
        m_View = p_Dialog

    End Sub

#End Region

#Region "Public Entrypoint"

    ''' <summary>
    ''' Entrypoint to this controller.  This function will create, display, and destroy our PredefinedDistributionDialog instance.
    ''' </summary>
    ''' <param name="p_Item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Display(ByVal p_Item As PredefinedDistribution) As Boolean

        ' UpdateItem runs inside the Using block, after the dialog has closed but before it is
        ' disposed.
        Using _Dialog As New PredefinedDistributionDialog(g_Context)

            ' Create a controller instance to show and dispose the dialog.
            Dim _Controller As New PredefinedDistributionDialogController(_Dialog)

            ' Display the dialog to the user.
            If Not _Controller.DisplayDialog(p_Item) Then Return False

            ' Update the distribution in the known list of distributions.  This will
            ' cause an event which will update all PD-based functions in the workbook.
            g_Context.PredefinedDistributions.UpdateItem(p_Item)

        End Using

        ' True is returned only after UpdateItem has run. A cancelled dialog returns False
        ' earlier, and the known list is left unchanged.
        Return True

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Displays the <see cref="IPredefinedDistributionDialog"/> to the user with the current settings.
    ''' </summary>
    ''' <param name="p_Item"></param>
    ''' <remarks></remarks>
    Private Overloads Function DisplayDialog(ByRef p_Item As PredefinedDistribution) As Boolean

        ' The view is loaded from p_Item before the modal call.
        m_View.SetDialogState(p_Item)

        ' Display the dialog to the user.
        If g_Context.DisplayModalDialog(Me, Nothing, Nothing) = Windows.Forms.DialogResult.OK Then
            ' Dialog was accepted.  Get its state.
            m_View.GetDialogState(p_Item)
            ' On OK p_Item holds the edited state, and Display passes this same object to
            ' UpdateItem.
            Return True
        Else
            ' Dialog was cancelled.
            Return False
        End If

    End Function

#End Region

End Class
