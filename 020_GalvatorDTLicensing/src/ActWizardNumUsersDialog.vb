' Collects the number of users for an activation request as one step of a wizard. Display fills
' the integer field from the request, shows the dialog modally, then writes the field back into
' the request and returns the outcome recorded by the button handlers. OK advances only when the
' field validates, and Back records a return to the previous step.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Friend Class ActWizardNumUsersDialog
    Inherits GalvatorDialog
    Implements IActWizardDialog

    Private m_Request As ActivationRequest
    Private m_Result As ActivationWizardReturnCode

    Public Sub New(ByVal p_Request As ActivationRequest)
        MyBase.New(g_Context)

        ' This call is required by the designer.
        InitializeComponent()

        m_Request = p_Request

        ' Starting at Cancel means a close that runs none of the Back, OK or Cancel handlers still
        ' reports Cancel.
        m_Result = ActivationWizardReturnCode.Cancel

        MyBase.Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

        MyBase.Localizer.SetControlText(DXLabelPrompt, Nothing, Nothing, Nothing, Nothing, Nothing)

        MyBase.Localizer.SetControlText(DXLabelNumUsers, Nothing, Nothing, Nothing, Nothing, Nothing)

        DXButtonBack.Text = g_Context.CommonString(CommonString.Back, Nothing, Nothing, Nothing)

        MyBase.OKButtonText = g_Context.CommonString(CommonString.OK, Nothing, Nothing, Nothing)

        ' Sets the field up as an integer with bounds 1 and 65535, linked to its label.
        PalTextNumUsers.Manager.ConfigureIntegerField(g_Context, DXLabelNumUsers, 1, 65535)
    End Sub

    Public Function Display() As ActivationWizardReturnCode Implements IActWizardDialog.Display
        ' A zero or negative count shows an empty field instead of a number.
        If (m_Request.NumberOfUsers <= 0) Then
            PalTextNumUsers.Text = ""
        Else
            PalTextNumUsers.Manager.WriteIntegerToControl(m_Request.NumberOfUsers)
        End If

        g_Context.DisplayModalDialog(Me, Nothing, Nothing)

        ' Runs whichever button closed the dialog, so Back and Cancel also overwrite the request.
        ' If this yields Int32.MinValue, the next Display shows an empty field because the value
        ' is not positive.
        m_Request.NumberOfUsers = PalTextNumUsers.Manager.ReadIntegerFromControl(Int32.MinValue)

        Return m_Result
    End Function

    Private Function ValidateDialog() As Boolean
        Dim l_bValid As Boolean = True

        If Not PalTextNumUsers.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
            l_bValid = False
        End If

        Return l_bValid
    End Function

    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As System.EventArgs)
        g_Context.DisplayHelp()
    End Sub

    Private Sub DXButtonBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DXButtonBack.Click
        m_Result = ActivationWizardReturnCode.PreviousDialog
        ' Retry closes the dialog, and m_Result tells the caller to step back.
        DialogResult = System.Windows.Forms.DialogResult.Retry
    End Sub

    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If (ValidateDialog()) Then
            m_Result = ActivationWizardReturnCode.NextDialog
            DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' None keeps the dialog open so the user can correct the entry.
            DialogResult = System.Windows.Forms.DialogResult.None
        End If
    End Sub

    Protected Overrides Sub OnCancelClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Replaces any earlier outcome held in m_Result.
        m_Result = ActivationWizardReturnCode.Cancel
    End Sub

End Class
