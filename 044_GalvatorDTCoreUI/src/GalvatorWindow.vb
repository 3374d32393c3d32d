' Base dialog window with a help button and a close button. The context constructor sets a minimum
' size, lets Escape trigger the close button and applies the help icon and localized texts. Button
' clicks and F1 both go through the overridable OnHelpClick and OnCloseClick, so subclasses supply
' help behaviour; by default help does nothing and close closes the window.
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core

Public Class GalvatorWindow

    ''' <summary>
    ''' Parameterless constructor passes no context and sets no texts, icon or key handling.
    ''' </summary>
    Public Sub New()
        MyBase.New
        InitializeComponent()
        ' Sending these controls to the back changes their z-order, which WinForms uses for
        ' docking layout.
        DXButtonHelp.SendToBack()
        DXPanelSeparator1.SendToBack()
        DXButtonClose.SendToBack()
    End Sub

    Protected Sub New(p_Context As WinFormsProductContext)
        MyBase.New(p_Context)
        InitializeComponent()
        MinimumSize = New Size(400, 200)
        CancelButton = DXButtonClose
        ApplySVGButtonImage(DXButtonHelp.ImageOptions, SVGButtonImage.Help, 16)
        LocalizeBaseClassControls()
        ' Lets the form see key presses before the focused control, so F1 works anywhere in the
        ' window.
        KeyPreview = True
    End Sub

    Protected Friend Property HelpButtonTooltip As String
        Get
            Return DXButtonHelp.ToolTip
        End Get
        Set(value As String)
            DXButtonHelp.ToolTip = value
        End Set
    End Property

    Protected Friend Property CloseButtonText As String
      Get
        Return DXButtonClose.Text
      End Get
      Set(Value As String)
        DXButtonClose.Text = Value
      End Set
    End Property

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If e.KeyCode = Keys.F1 Then
            ' Marks the key as handled so it isn't processed further.
            e.Handled = True
            OnHelpClick(DXButtonHelp, New EventArgs)
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub

    Protected Overridable Sub OnHelpClick(sender As Object, e As EventArgs)
    End Sub

    Protected Overridable Sub OnCloseClick(sender As Object, e As EventArgs)
        Close
    End Sub

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles DXButtonHelp.Click
        OnHelpClick(sender, e)
    End Sub


    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles DXButtonClose.Click
        OnCloseClick(sender, e)
    End Sub

    Private Sub LocalizeBaseClassControls()
        DXButtonHelp.ToolTip = Context.CommonString(CommonString.Help, Nothing, Nothing, Nothing)
        DXButtonClose.Text = Context.CommonString(CommonString.Close, Nothing, Nothing, Nothing)
    End Sub

    Private Sub DXPanelBottom_MouseClick(sender As Object, e As MouseEventArgs) Handles DXPanelBottom.MouseClick
        ' Developer information needs development mode, a right click and Alt held down.
        If (Context.InDevelopmentMode AndAlso e.Button = MouseButtons.Right AndAlso My.Computer.Keyboard.AltKeyDown) Then
            ' Identify type name of this window ...
            DisplayDeveloperInformation()
        End If
    End Sub

End Class
