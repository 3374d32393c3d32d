Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' Manual (offline) activation or deactivation: saves the request file for the user to submit
''' and, for an activation, loads the response file that comes back. A saved activation request
''' stays pending until its response is loaded.
''' </summary>
Friend Class ActWizardManualDialog
    Inherits GalvatorDialog
    Implements IActWizardDialog

    ''' <summary>
    ''' The request drives every file operation here; its RequestType decides activation or
    ''' deactivation, and it records and clears the pending state.
    ''' </summary>
    Private m_Request As ActivationRequest
    Private m_IsActivation As Boolean
    ''' <summary>
    ''' Stays Cancel unless a button changes it. Back sets PreviousDialog; a loaded response or a
    ''' saved deactivation request sets LicenseChanged.
    ''' </summary>
    Private m_Result As ActivationWizardReturnCode = ActivationWizardReturnCode.Cancel
    Private DXLabelPrompt As LabelControl
    Private WithEvents DXButtonSaveRequest, DXButtonLoadResponse, DXButtonPrevious As SimpleButton

    Public Sub New(p_Request As ActivationRequest)
        MyBase.New(g_Context)
        m_Request = p_Request
        ' Every request type except LicenseDeactivation is handled as an activation. The flag must
        ' be set before InitializeComponent, because the Load response button is made visible only
        ' for an activation.
        m_IsActivation = m_Request.RequestType <> ActivationRequestType.LicenseDeactivation
        InitializeComponent()
        Localizer.SetWindowCaption(If(m_IsActivation, "Activation", "Deactivation"))
        DXLabelPrompt.Text = Localizer.MiscText(If(m_IsActivation, "ManualActivationInstructions", "ManualDeactivationInstructions"), m_Request.ActivationID)
        ' With no OK button, the dialog closes through Cancel, Back, a loaded response, or a saved
        ' deactivation request.
        OKButtonVisible = False
        CancelButtonText = g_Context.CommonString(CommonString.Cancel)
    End Sub

    Private Sub InitializeComponent()
        DXLabelPrompt = New LabelControl With {.Dock = DockStyle.Top, .AutoSizeMode = LabelAutoSizeMode.Vertical}
        Dim l_Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32}
        DXButtonPrevious = New SimpleButton With {.Name = "DXButtonPrevious", .Text = "< Back", .Width = 120}
        DXButtonSaveRequest = New SimpleButton With {.Name = "DXButtonSaveRequest", .Text = "Save request...", .Width = 120}
        DXButtonLoadResponse = New SimpleButton With {.Name = "DXButtonLoadResponse", .Text = "Load response...", .Width = 120, .Visible = m_IsActivation}
        l_Buttons.Controls.AddRange({DXButtonPrevious, DXButtonSaveRequest, DXButtonLoadResponse})
        DXPanelMain.Controls.Add(DXLabelPrompt)
        DXPanelMain.Controls.Add(l_Buttons)
        ClientSize = New Size(520, 200)
    End Sub

    Public Function Display() As ActivationWizardReturnCode Implements IActWizardDialog.Display
        ' Blocks until the dialog is closed; m_Result then holds whatever the last button set.
        g_Context.DisplayModalDialog(Me)
        ' Closed without a loaded response: an activation whose request was saved is pending.
        If m_Result = ActivationWizardReturnCode.Cancel AndAlso m_IsActivation AndAlso m_Request.PendingManualRequest Then
            Return ActivationWizardReturnCode.LicenseChangePending
        End If
        ' The pending case above applies only to a Cancel result. Any other result is returned
        ' unchanged.
        Return m_Result
    End Function

    Private Function AskFile(p_Save As Boolean) As String
        ' One Using block serves both kinds of dialog through their shared FileDialog base, so
        ' either one is disposed.
        Using l_Dialog As FileDialog = If(p_Save, CType(New SaveFileDialog, FileDialog), New OpenFileDialog)
            l_Dialog.Filter = "Bin File|*.bin|All Files|*.*"
            ' For an activation, saving proposes ActivationRequest.bin and loading proposes
            ' ActivationResponse.bin.
            l_Dialog.FileName = If(m_IsActivation, "Activation", "Deactivation") & If(p_Save, "Request", "Response") & ".bin"
            l_Dialog.InitialDirectory = g_Context.DefaultFileDirectory
            ' If the user cancels, the method returns Nothing and the remembered folder is left
            ' unchanged; both callers then return without doing anything.
            If l_Dialog.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
            ' The chosen folder becomes the starting folder for the next file dialog.
            g_Context.DefaultFileDirectory = IO.Path.GetDirectoryName(l_Dialog.FileName)
            Return l_Dialog.FileName
        End Using
    End Function

    Private Sub DXButtonSaveRequest_Click(sender As Object, e As EventArgs) Handles DXButtonSaveRequest.Click
        Dim l_Path As String = AskFile(True)
        If l_Path Is Nothing Then Return
        Try
            Cursor = Cursors.WaitCursor
            m_Request.SaveManualRequestFile(l_Path)
            ' The cursor is reset before any message box appears. The Catch block resets it too,
            ' so a failure never leaves the wait cursor showing.
            Cursor = Cursors.Default
            If m_IsActivation Then
                ' The activation stays open after the save, waiting for the response file that
                ' comes back.
                m_Request.PersistAsPendingManualRequest()
            Else
                ' A deactivation is complete once its request has been written.
                m_Result = ActivationWizardReturnCode.LicenseChanged
            End If
            g_Context.DisplayFormMessage(Me, Localizer.Message("RequestFileSaved"))
            ' Only a deactivation closes here; an activation dialog stays open so its response can
            ' be loaded.
            If Not m_IsActivation Then Close()
        Catch ex As Exception
            Cursor = Cursors.Default
            ' m_Result is left unchanged and the dialog stays open, so the user can try the save
            ' again.
            g_Context.DisplayFormError(Me, Localizer.Message("UnableToGenerateRequestFile") & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Sub DXButtonLoadResponse_Click(sender As Object, e As EventArgs) Handles DXButtonLoadResponse.Click
        Dim l_Path As String = AskFile(False)
        If l_Path Is Nothing Then Return
        Try
            Cursor = Cursors.WaitCursor
            m_Request.LoadManualResponseFile(l_Path)
            Cursor = Cursors.Default
            ' The pending request is cleared only after the response loads without an exception. A
            ' failing load keeps it pending, and the dialog stays open.
            m_Request.ClearPendingRequest()
            m_Result = ActivationWizardReturnCode.LicenseChanged
            Close()
        Catch ex As Exception
            Cursor = Cursors.Default
            g_Context.DisplayFormError(Me, ex.Message)
        End Try
    End Sub

    Private Sub DXButtonPrevious_Click(sender As Object, e As EventArgs) Handles DXButtonPrevious.Click
        ' Tells the wizard to go back to the previous step instead of cancelling.
        m_Result = ActivationWizardReturnCode.PreviousDialog
        Close()
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        g_Context.DisplayHelp()
    End Sub
End Class
