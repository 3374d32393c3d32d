Imports Galvator.DT.Core

''' <summary>
''' This class presents a dialog within the GalvatorDialog framework. The existing form is embedded
''' within a overall framework that provides the Galvator standard dialog screen controls; this permits 
''' application developers to immediately construct the main part of a dialog.
''' </summary>
Public Class GalvatorDialog

    Inherits GalvatorForm

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' This constructor skips localization, so the buttons keep the designer texts and Help
        ' gets no tooltip.
        MyBase.New()
        InitializeComponent()

        ' Each SendToBack pushes the control behind the previous ones. Docking works from the back
        ' of the z-order, so Cancel docks first at the far right, then its separator, OK and the
        ' OK separator. The Help button docks left. Changing this order swaps the buttons on
        ' screen.
        DXButtonHelp.SendToBack()
        DXPanelOKSeparator.SendToBack()
        DXButtonOK.SendToBack()
        DXPanelCancelSeparator.SendToBack()
        DXButtonCancel.SendToBack()
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="p_Context">The WinFormsProductContext instance for this application.</param>
    Public Sub New(ByVal p_Context As WinFormsProductContext)
        MyBase.New(p_Context)
        InitializeComponent()


        'Galvator - 854  - main Dialog frame help skinning
        ApplySVGButtonImage(DXButtonHelp.ImageOptions, SVGButtonImage.Help, 16)

        ' This reads Context, so it must run after the base constructor that receives the context.
        ' Texts set before this point are overwritten.
        LocalizeBaseClassControls()
        ' The form sees keys before the focused control, so F1 reaches OnKeyDown wherever focus
        ' is.
        Me.KeyPreview = True
    End Sub

#Region "Closure Properties"

    ''' <summary>
    ''' Determines whether the Help button is visible. True if visible, False if not visible.
    ''' </summary>
    Protected Property HelpButtonVisible As Boolean
        Set(ByVal value As Boolean)
            DXButtonHelp.Visible = value
        End Set
        Get
            Return DXButtonHelp.Visible
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets the text in the Help button tooltip.
    ''' </summary>
    Protected Friend Property HelpButtonTooltip As String
        Set(ByVal value As String)
            DXButtonHelp.ToolTip = value
        End Set
        Get
            Return DXButtonHelp.ToolTip
        End Get
    End Property

    ''' <summary>
    ''' Determines whether the OK button is visible. True if visible, False if not visible.
    ''' </summary>
    Protected Property OKButtonVisible As Boolean
        Set(ByVal value As Boolean)
            DXButtonOK.Visible = value
            ' The separator goes with its button, so no stray gap is left.
            DXPanelOKSeparator.Visible = value
        End Set
        Get
            ' Control.Visible reads False until the form is shown, even after setting True.
            Return DXButtonOK.Visible
        End Get
    End Property

    ''' <summary>
    ''' Determines whether the Cancel button is visible. True if visible, False if not visible.
    ''' </summary>
    Protected Property CancelButtonVisible As Boolean
        Set(ByVal value As Boolean)
            DXButtonCancel.Visible = value
            DXPanelCancelSeparator.Visible = value
        End Set
        Get
            Return DXButtonCancel.Visible
        End Get

    End Property

    ''' <summary>
    ''' Gets or sets the text in the OK button.
    ''' </summary>
    Protected Friend Property OKButtonText As String
        Set(ByVal p_Value As String)
            DXButtonOK.Text = p_Value
        End Set
        Get
            Return DXButtonOK.Text
        End Get
    End Property


    ''' <summary>
    ''' Determines whether the OK button is enabled. True if enabled, False if not enabled.
    ''' </summary>
    Protected Property OKButtonEnabled As Boolean
        Set(ByVal value As Boolean)
            DXButtonOK.Enabled = value
        End Set
        Get
            Return DXButtonOK.Enabled
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets the text in the Cancel button.
    ''' </summary>
    Protected Friend Property CancelButtonText As String
        Set(ByVal p_Value As String)
            DXButtonCancel.Text = p_Value
        End Set
        Get
            Return DXButtonCancel.Text
        End Get
    End Property

#End Region


#Region "Closure Events"

    ''' <summary>
    ''' Handles the click event on the Help button of the Closure control. This event
    ''' is intended to be overridden by the derived class.
    ''' </summary>
    ''' <param name="sender">The root control of the embedded application.</param>
    ''' <param name="e">The EventArgs instance associated with this event.</param>
    Protected Overridable Sub OnHelpClick(sender As Object, e As EventArgs)
        'Do nothing
    End Sub

    ''' <summary>
    ''' Handles the click event on the OK button of the Closure control. This event
    ''' is intended to be overridden by the derived class.
    ''' </summary>
    ''' <param name="sender">The root control of the embedded application.</param>
    ''' <param name="e">The EventArgs instance associated with this event.</param>
    Protected Overridable Sub OnOKClick(sender As Object, e As EventArgs)
        'Do nothing
    End Sub

    ''' <summary>
    ''' Handles the click event on the Cancel button of the Closure control. This event
    ''' is intended to be overridden by the derived class.
    ''' </summary>
    ''' <param name="sender">The root control of the embedded application.</param>
    ''' <param name="e">The EventArgs instance associated with this event.</param>
    Protected Overridable Sub OnCancelClick(sender As Object, e As EventArgs)
        'Do nothing
    End Sub

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles DXButtonHelp.Click
        OnHelpClick(sender, e)
    End Sub

    ''' <summary>
    ''' The OK button has no DialogResult, so OK never closes the dialog by itself. Enter arrives
    ''' here through AcceptButton.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles DXButtonOK.Click
        OnOKClick(sender, e)
    End Sub

    ''' <summary>
    ''' The Cancel button has DialogResult Cancel, so a modal dialog closes after this returns.
    ''' Escape also arrives here through CancelButton.
    ''' </summary>
    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles DXButtonCancel.Click
        OnCancelClick(sender, e)

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Localizes the button in PanelBottom.
    ''' </summary>
    Private Sub LocalizeBaseClassControls()
        'CommonString #37 = "Help"
        DXButtonHelp.ToolTip = Context.CommonString(CType(37, CommonString), Nothing, Nothing, Nothing)
        'CommonString #8 = "&OK"
        DXButtonOK.Text = Context.CommonString(CType(8, CommonString), Nothing, Nothing, Nothing)
        'CommonString #2 - "&Cancel
        DXButtonCancel.Text = Context.CommonString(CType(2, CommonString), Nothing, Nothing, Nothing)
    End Sub

#End Region

#Region "Protected Methods"

    Protected Sub ButtonHelp_Select()
        DXButtonHelp.Select()
    End Sub

    Protected Sub ButtonOK_Select()
        DXButtonOK.Select()
    End Sub

    Protected Sub ButtonCancel_Select()
        DXButtonCancel.Select()
    End Sub

#End Region

    ''' <summary>
    ''' This only fires on the bottom panel's area not covered by the buttons.
    ''' </summary>
    Private Sub DXPanelBottom_MouseClick(sender As Object, e As MouseEventArgs) Handles DXPanelBottom.MouseClick
        'Include the object diagnostics information on the ALT+right mouse click
        If Context.InDevelopmentMode AndAlso e.Button = Windows.Forms.MouseButtons.Right AndAlso My.Computer.Keyboard.AltKeyDown Then
            DisplayDeveloperInformation()
        End If

    End Sub

    ''' <summary>
    ''' F1 calls OnHelpClick even when the Help button is hidden or disabled. The base method is
    ''' skipped, so KeyDown handlers never see F1.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.F1 Then
            e.Handled = True
            OnHelpClick(Me.DXButtonHelp, New System.EventArgs)
            Exit Sub
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub


End Class
