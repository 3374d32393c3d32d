Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI

''' <summary>
''' The <see cref="DialogController"/> for the <see cref="InputCategoriesDialog"/>.
''' </summary>
''' <remarks></remarks>
Class InputCategoriesDialogController
    Inherits DialogController

    ''' <summary>
    ''' Holds the <see cref="IInputCategoriesDialog"/> view assigned to this controller.
    ''' </summary>
    Private WithEvents m_View As IInputCategoriesDialog

#Region "Constructor"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_Form"></param>
    ''' <remarks></remarks>
    Private Sub New(ByVal p_Form As InputCategoriesDialog)

        ' call the base class with the associated dialog type
        MyBase.New(p_Form)

        ' save the view
        m_View = p_Form

    End Sub

#End Region

#Region "Display"

    ''' <summary>
    ''' Instructs the controller to display the <see cref="InputCategoriesDialog"/>.
    ''' </summary>
    ''' <param name="p_UseAutomaticCategory">Whether automatic category should be used.</param>
    ''' <param name="p_SelectedCategory">The selected category.</param>
    ''' <param name="p_HeadingType">The type of heading selected.</param>
    ''' <param name="p_Parent">The parent form in order to center the InputCategoriesDialog.</param>
    ''' <returns>Whether analysis should be performed.</returns>
    ''' <remarks></remarks>
    Public Shared Function Display(ByRef p_UseAutomaticCategory As Boolean, ByRef p_SelectedCategory As FlexibleValue, _
                                   p_HeadingType As HeadingType, Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean

        ' The Using block disposes the dialog when DisplayDialog returns.
        Using Form As New InputCategoriesDialog(g_Context)

            ' wrap the view with the controller and have it invoke the view on our behalf
            Dim _Controller As New InputCategoriesDialogController(Form)
            ' p_Parent is Nothing when the caller omits it and is passed straight to the modal
            ' display.
            Return _Controller.DisplayDialog(p_Parent, p_UseAutomaticCategory, p_SelectedCategory, p_HeadingType)

        End Using

    End Function


    ''' <summary>
    ''' Displays the <see cref="InputCategoriesDialog"/> view to the user.
    ''' </summary>
    ''' <param name="p_Parent">The parent form to show this dialog on top of.</param>
    ''' <param name="p_UseAutomaticCategory">Whether automatic category should be used.</param>
    ''' <param name="p_SelectedCategory">The selected category.</param>
    ''' <param name="p_HeadingType">The type of selected heading.</param>
    ''' <returns>Whether analysis should be performed.</returns>
    ''' <remarks></remarks>
    Private Function DisplayDialog(ByVal p_Parent As System.Windows.Forms.Form, ByRef p_UseAutomaticCategory As Boolean, ByRef p_SelectedCategory As FlexibleValue, _
                                   p_HeadingType As HeadingType) As Boolean

        ' Determine if any changes are made and whether or not we want to run an initialAnalysis.
        Dim _PastStateIsAutomatic As Boolean
        ' These are snapshots of the incoming values, taken before GetDialogState can
        ' overwrite the ByRef arguments, so that a change can be detected afterwards.
        Dim _PastSelectedCatagory As FlexibleValue
        _PastStateIsAutomatic = p_UseAutomaticCategory
        _PastSelectedCatagory = p_SelectedCategory

        ' intialize the state of the dialog based on the parameters passed in
        m_View.SetDialogState(p_UseAutomaticCategory, p_SelectedCategory, p_HeadingType)

        Select Case g_Context.DisplayModalDialog(Me, p_Parent, Nothing)

            Case Windows.Forms.DialogResult.OK
                ' Returns if an analysis should be run and gives us a selected heading
                m_View.GetDialogState(p_UseAutomaticCategory, p_SelectedCategory)
                ' There is no refresh when automatic category was on before and is still on,
                ' or when the selection is the same object as before. Is compares references,
                ' so an equal but new FlexibleValue counts as a change.
                If (_PastStateIsAutomatic And p_UseAutomaticCategory) OrElse (_PastSelectedCatagory Is p_SelectedCategory) Then
                    Return False
                Else
                    ' The workbook is updated here, before True tells the caller to run
                    ' analysis.
                    g_ExcelInterface.Update(True, True, False)
                    Return True
                End If

            ' Cancel and every other result return False and leave both ByRef arguments as
            ' passed in.
            Case Else
                Return False

        End Select

    End Function


    ''' <summary>
    ''' Displays an <see cref="ExcelRangeSelector"/>.
    ''' </summary>
    ''' <param name="p_Args"></param>
    ''' <remarks></remarks>
    Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector

        ' Range selection is delegated to the base class with the view's arguments unchanged.
        MyBase.CloseTemporarilyToDisplayRangeSelector(p_Args)

    End Sub

#End Region

End Class
