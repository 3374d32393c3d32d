Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' Asks for the password of a protected worksheet. OK closes the dialog only once the password
''' given unprotects the sheet (the check is the manager's); the layout is that of
''' ProtectedWorkbookDialog, whose designer takes its prompt text from this dialog's resources.
''' </summary>
Public Class ProtectedSheetDialog
    Inherits GalvatorDialog

    Private ReadOnly m_Context As AddinContext
    ''' <summary>
    ''' Tries the typed text against the sheet and returns True when it unprotected it; the dialog
    ''' does no check of its own.
    ''' </summary>
    Private ReadOnly m_TryPassword As Func(Of String, Boolean)

    Friend WithEvents DXLabelPrompt As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalTLPLabelPassword As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextEditPassword As Galvator.DT.CoreUI.PalTextEdit

    Public Sub New(p_Context As AddinContext, p_TryPassword As Func(Of String, Boolean))
        MyBase.New(p_Context)
        m_Context = p_Context
        m_TryPassword = p_TryPassword
        InitializeComponent()

        Me.HelpButtonVisible = False
        Me.Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(Me.PalTLPLabelPassword, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Masks the typed password.
        Me.PalTextEditPassword.Properties.UseSystemPasswordChar = True
    End Sub

    Private Sub InitializeComponent()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(ProtectedSheetDialog))
        Dim Layout As New TableLayoutPanel With {.ColumnCount = 2, .RowCount = 3, .Dock = DockStyle.Fill, .Name = "TableLayoutPanel1"}
        Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        Layout.RowStyles.Add(New RowStyle())
        Layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 10.0!))
        Layout.RowStyles.Add(New RowStyle())
        Me.DXLabelPrompt = New DevExpress.XtraEditors.LabelControl With {.Name = "DXLabelPrompt", .Dock = DockStyle.Fill, .UseMnemonic = False}
        Me.DXLabelPrompt.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelPrompt.Text = resources.GetString("DXLabelPrompt.Text")
        Me.PalTLPLabelPassword = New Galvator.DT.CoreUI.PalTLPLabel With {.Name = "PalTLPLabelPassword", .Text = "Password"}
        Me.PalTextEditPassword = New Galvator.DT.CoreUI.PalTextEdit With {.Name = "PalTextEditPassword", .Dock = DockStyle.Top}
        Layout.Controls.Add(Me.DXLabelPrompt, 0, 0)
        Layout.SetColumnSpan(Me.DXLabelPrompt, 2)
        Layout.Controls.Add(Me.PalTLPLabelPassword, 0, 2)
        Layout.Controls.Add(Me.PalTextEditPassword, 1, 2)
        Me.DXPanelMain.Controls.Add(Layout)
        Me.ClientSize = New Size(434, 168)
        Me.Name = "ProtectedSheetDialog"
        Me.Text = "ProtectedSheetDialog"
    End Sub

    ''' <summary>
    ''' Used to show the dialog modally and to report a wrong password.
    ''' </summary>
    Public ReadOnly Property Context As AddinContext
        Get
            Return m_Context
        End Get
    End Property

    ''' <summary>
    ''' A prompt of Nothing keeps the standard text. True when the sheet was unprotected.
    ''' </summary>
    Public Function DisplayDialog(p_DialogPrompt As String) As Boolean
        ' A Nothing or empty prompt leaves the text read from resources in InitializeComponent.
        If Not String.IsNullOrEmpty(p_DialogPrompt) Then Me.DXLabelPrompt.Text = p_DialogPrompt
        ' True only when the form closes with OK, which OnOKClick sets only after a password
        ' worked.
        Return (Context.DisplayModalDialog(Me, Nothing, Nothing) = Windows.Forms.DialogResult.OK)
    End Function

    Private Function ValidatePassword() As Boolean
        ' Each wrong try shows an error and leaves the dialog open for another attempt.
        If Not m_TryPassword(Me.PalTextEditPassword.Text) Then
            Context.DisplayFormError(Me,
                                     Me.Localizer.Message("IncorrectPassword", Nothing, Nothing, Nothing),
                                     Nothing, Nothing, Nothing, -1)
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' DialogResult None keeps the modal form open; the result is set after the base handler
        ' runs, so this line decides whether the dialog closes.
        Me.DialogResult = If(ValidatePassword(), Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.None)
    End Sub

    Protected Overrides Sub OnCancelClick(sender As Object, e As EventArgs)
        MyBase.OnCancelClick(sender, e)
        ' Cancel always closes the dialog, so DisplayDialog returns False.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

End Class
