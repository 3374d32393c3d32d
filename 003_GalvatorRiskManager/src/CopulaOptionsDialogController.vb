Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports System.Windows.Forms

''' <summary>
''' Controller for the copula options dialog. Display builds one dialog and one controller per
''' call, and both live only for that call.
''' </summary>
Friend Class CopulaOptionsDialogController
    Inherits DialogController

    ''' <summary>
    ''' Holds the <see cref="ICopulaOptionsDialog"/> view assigned to this controller.
    ''' </summary>
    Private WithEvents m_View As ICopulaOptionsDialog

#Region "Constructor"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_Dialog"></param>
    ''' <remarks></remarks>
    Private Sub New(ByVal p_Dialog As CopulaOptionsDialog)

        ' call the base class with the associated dialog type
        MyBase.New(p_Dialog)

        ' save the view
        m_View = p_Dialog

    End Sub

#End Region

#Region "Public Entrypoint"

    ''' <summary>
    ''' Entrypoint to this controller.  This function will create, display, and destroy our CopulaOptionsDialog instance.
    ''' </summary>
    ''' <param name="p_DialogMode"></param>
    ''' <param name="p_Range"></param>
    ''' <param name="p_InputsAlreadyInDialog"></param>
    ''' <param name="p_MaxInputs"></param>
    ''' <param name="p_DialogCorrelationMethod"></param>
    ''' <param name="p_TypeOfCorrelatedFunctions"></param>
    ''' <param name="p_AttachmentList"></param>
    ''' <param name="p_CorrelationDefinition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Display( _
        ByVal p_DialogMode As CopulaOptionsDialogMode, _
        ByVal p_Range As Microsoft.Office.Interop.Excel.Range, _
        ByVal p_InputsAlreadyInDialog As CorrelationAttachmentInstanceCollection, _
        ByVal p_MaxInputs As Integer, _
        ByVal p_DialogCorrelationMethod As CorrelationMethod, _
        ByVal p_TypeOfCorrelatedFunctions As TypeOfCorrelatedFunctions, _
        ByRef p_AttachmentList As List(Of CorrelationAttachmentInput), _
        ByRef p_CorrelationDefinition As CorrelationDefinition) _
        As CopulaOptionsDialogResult

        ' The Using block disposes the dialog on every exit: the early Return, the thrown
        ' exception, or a normal end. Nothing may keep the view after Display returns.
        Using _Dialog As CopulaOptionsDialog = New CopulaOptionsDialog( _
            g_Context, _
            p_DialogMode, _
            p_MaxInputs, _
            p_DialogCorrelationMethod, _
            p_TypeOfCorrelatedFunctions)

            ' Create a controller instance to show and dispose the dialog.
            Dim _Controller As New CopulaOptionsDialogController(_Dialog)
            Return _Controller.DisplayDialog(p_Range, p_InputsAlreadyInDialog, p_AttachmentList, p_CorrelationDefinition)

        End Using

    End Function

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Displays the <see cref="ICopulaOptionsDialog"/> to the user with the current settings.
    ''' </summary>
    ''' <param name="p_Range"></param>
    ''' <param name="p_InputsAlreadyInDialog"></param>
    ''' <param name="p_AttachmentList"></param>
    ''' <param name="p_CorrelationDefinition"></param>
    ''' <remarks></remarks>
    Private Function DisplayDialog( _
        ByVal p_Range As Microsoft.Office.Interop.Excel.Range, _
        ByVal p_InputsAlreadyInDialog As CorrelationAttachmentInstanceCollection, _
        ByRef p_AttachmentList As List(Of CorrelationAttachmentInput), _
        ByRef p_CorrelationDefinition As CorrelationDefinition) _
        As CopulaOptionsDialogResult

        ' The range and the inputs already in the dialog must reach the view before the modal
        ' call, because the view only has this state while it is shown.
        m_View.SetDialogState(p_Range, p_InputsAlreadyInDialog)

        ' Display the dialog to the user
        Select Case g_Context.DisplayModalDialog(Me, Nothing, Nothing)

            Case Windows.Forms.DialogResult.OK
                ' On OK the view fills the ByRef attachment list and correlation definition,
                ' and its result goes back to the caller unchanged.
                Return m_View.GetDialogOutput(p_AttachmentList, p_CorrelationDefinition)

            Case Windows.Forms.DialogResult.Cancel
                ' Cancel leaves both ByRef arguments as passed in and returns the result whose
                ' numeric value is zero.
                Return 0

            Case Else
                ' Any other modal result throws, so the caller never reads outputs that the
                ' view did not fill.
                Throw New ArgumentOutOfRangeException("RepeatedCorrelationOptionsDialog return mode")

        End Select

    End Function

#End Region

End Class
