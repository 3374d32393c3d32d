Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' Shows a modal password prompt and hands each typed password to the ProtectedWorkbookInfo that
''' opened it. The dialog stays open until one of those passwords unprotects the workbook or the
''' user cancels. DisplayDialog sets the prompt text and shows the form through the context.
''' OnOKClick runs Validate, which calls back into the info object and reports a wrong password as a
''' form error. So an OK result means the workbook was already unprotected before the dialog closed.
''' </summary>
Public Class ProtectedWorkbookDialog
    Inherits GalvatorDialog

    ''' <summary>
    ''' Info object that created this dialog; its AttemptToUnprotect_TryPassword both tests a
    ''' password and, on success, records and stores it.
    ''' </summary>
    Private m_ProtectedWorkbookInfo As ProtectedWorkbookInfo
    Private _Context As AddinContext

    Public Sub New(p_Context As AddinContext,
                   p_ProtectedWorkbookInfo As ProtectedWorkbookInfo)

        MyBase.New(p_Context)
        InitializeComponent()

        m_ProtectedWorkbookInfo = p_ProtectedWorkbookInfo
        _Context = p_Context

        Me.HelpButtonVisible = False
        Me.Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(Me.PalTLPLabelPassword, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.DXLabelPrompt.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        ' Masks the typed password.
        Me.PalTextEditPassword.Properties.UseSystemPasswordChar = True
    End Sub

    Public ReadOnly Property Context As AddinContext
        Get
            Return _Context
        End Get
    End Property

    Public Function DisplayDialog(p_DialogPrompt As String) As Boolean

        Me.DXLabelPrompt.Text = p_DialogPrompt
        ' True only when the dialog closed with OK, which OnOKClick sets only after a password
        ' actually worked.
        Return (Context.DisplayModalDialog(Me, Nothing, Nothing) = Windows.Forms.DialogResult.OK)
    End Function

    Private Function Validate() As Boolean

        ' A successful try here leaves the workbook unprotected immediately; nothing else needs to
        ' happen when the dialog closes.
        If Not m_ProtectedWorkbookInfo.AttemptToUnprotect_TryPassword(
                Me.PalTextEditPassword.Text) Then
            Context.DisplayFormError(Me,
                                     Me.Localizer.Message("IncorrectPassword", Nothing, Nothing, Nothing),
                                     Nothing, Nothing, Nothing, -1)
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub OnOKClick(sender As Object,
                                      e As EventArgs)
        MyBase.OnOKClick(sender, e)

        ' Setting None after a failed try keeps the modal form open so the user can retype, and it
        ' overrides whatever result the base handler set.
        Me.DialogResult = If(Validate(),
                             Windows.Forms.DialogResult.OK,
                             Windows.Forms.DialogResult.None)
    End Sub

    Protected Overrides Sub OnCancelClick(sender As Object,
                                          e As EventArgs)
        MyBase.OnCancelClick(sender, e)

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Protected Overrides Sub OnHelpButtonClicked(e As System.ComponentModel.CancelEventArgs)
        MyBase.OnHelpButtonClicked(e)

        Context.DisplayCommonHelp(CommonHelpContext.None)
    End Sub

End Class
