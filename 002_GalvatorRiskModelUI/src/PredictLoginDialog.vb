' Edits the host, user and password of a PredictLoginData through the IPredictLoginDialog
' interface. Callers load values with SetDialogState and read them back with GetDialogState once
' the dialog closes with OK. Clicking OK closes the dialog only when ValidateDialog passes. The
' constructor must run InitializeComponent before InitializeControls, because InitializeControls
' configures controls that the designer creates.
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

Public Class PredictLoginDialog
    Implements MainUI.IPredictLoginDialog

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitializeControls()
    End Sub

    ''' <summary>
    ''' Hides the base Context so that it is returned as a RiskContext; the cast relies on the base
    ''' holding the context passed to the constructor.
    ''' </summary>
    Public Shadows ReadOnly Property Context As RiskContext
        Get
            Return CType(MyBase.Context, RiskContext)
        End Get
    End Property

    '
    ' Initialize all of the controls on the Dialog Screen
    '
    Private Sub InitializeControls()
        Me.Localizer.SetWindowCaption()
        Me.Localizer.SetControlText(PalGroupLogin)
        Me.Localizer.SetControlText(PalTLPLabelHost)
        Me.Localizer.SetControlText(PalTLPLabelUser)
        Me.Localizer.SetControlText(PalTLPLabelPassword)

        PalTextEditHost.Manager().ConfigureTextField(Me.Context, PalTLPLabelHost)
        PalTextEditUser.Manager().ConfigureTextField(Me.Context, PalTLPLabelUser)
        PalTextEditPassword.Manager().ConfigureTextField(Me.Context, PalTLPLabelPassword)
        PalTextEditPassword.Properties.PasswordChar = "*"c
    End Sub

    '
    ' Set the current state of the dialog
    '
    Public Sub SetDialogState(ByVal p_LoginData As PredictLoginData) Implements MainUI.IPredictLoginDialog.SetDialogState
        PalTextEditHost.Text = p_LoginData.Host
        PalTextEditUser.Text = p_LoginData.User
        PalTextEditPassword.Text = p_LoginData.Password
    End Sub

    '
    ' Retrieve the current state of the dialog
    '
    Public Sub GetDialogState(ByRef p_LoginData As PredictLoginData) Implements MainUI.IPredictLoginDialog.GetDialogState
        ' The parameter is ByRef, so a caller holding a structure still receives the edited text.
        p_LoginData.Host = PalTextEditHost.Text
        p_LoginData.User = PalTextEditUser.Text
        p_LoginData.Password = PalTextEditPassword.Text
    End Sub

    Public Function ValidateDialog() As Boolean Implements MainUI.IPredictLoginDialog.ValidateDialog
        Dim u_Success As Boolean
        Dim u_Message As String

        ' The first field that fails its check ends validation, so later fields and the host check
        ' are skipped.
        If Not PalTextEditHost.Manager.ValidateInteractive() Then
            Return False
        End If
        If Not PalTextEditUser.Manager.ValidateInteractive() Then
            Return False
        End If
        If Not PalTextEditPassword.Manager.ValidateInteractive() Then
            Return False
        End If
        u_Success = Uri.IsWellFormedUriString(PalTextEditHost.Text, UriKind.Absolute)
        If Not u_Success Then
            u_Message = Me.Localizer.Message("InvalidHost")
            Me.Context.DisplayFormError(Me, u_Message)
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' None keeps the form open so the user can correct the input, and OK closes it.
        Me.DialogResult = If(Me.ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Me.Context.DisplayHelp(HelpContext.PredictLoginDialog)
    End Sub

End Class
