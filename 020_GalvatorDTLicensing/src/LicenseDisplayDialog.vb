' Shows license information text, up to four action button and label pairs, and an Advanced
' drop-down menu, and hands every user choice to its owner through events rather than acting on
' it. The constructor stores the IsCryptlexLicense flag and sets captions, then
' ConfigureDialogState must be called to fill the memo, the buttons and the menu. Each button and
' menu item carries its enum value in its Tag, which the shared click handlers cast back and raise
' as PerformLicenseAction or PerformAdvancedCommand. Pressing OK runs the base handling and then
' raises DialogClosedByUser.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI


Friend Class LicenseDisplayDialog
    Inherits GalvatorDialog

#Region "TYPES/CONSTANTS"

    ''' <summary>
    ''' Equals the number of designer button/label pairs: ConfigureDialogState loops this many times
    ''' and ConfigureOneLicenseActionButton throws for any index outside 0 to 3, so raising it also
    ''' needs new controls and Select cases.
    ''' </summary>
    Public Const MAX_NUM_LICENSE_BUTTONS As Integer = 4

#End Region

#Region "EVENTS"

    Public Event DialogClosedByUser()
    Public Event PerformLicenseAction(ByVal p_Action As ClientLicenseAction)
    Public Event PerformAdvancedCommand(ByVal p_Command As AdvancedCommand)

#End Region

#Region "MEMBER VARIABLES"

    ''' <summary>
    ''' Set only in the constructor, and read when each button is configured to decide whether the
    ''' Repair action is disabled.
    ''' </summary>
    Private _IsCryptlexLicense As Boolean

#End Region

#Region "CONSTRUCTOR"

    Public Sub New(ByVal p_IsCryplexLicense As Boolean)
        MyBase.New(g_Context)

        ' This call is required by the designer.
        InitializeComponent()

        ' Set the "IsCryptlexLicense" member variable.
        _IsCryptlexLicense = p_IsCryplexLicense

        ' Setup this form.

        ' set the window title
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

        ' configure the OK button
        Me.OKButtonText = g_Context.CommonString(CommonString.Close, Nothing, Nothing, Nothing)
        Me.CancelButtonVisible = False

        ' configure this form's drop buttons
        Localizer.SetControlText(DXDropButtonAdvanced, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Only a placeholder so the drop button has a menu before ConfigureDialogState replaces it
        ' with a populated one.
        Dim l_AdvancedPopupMenu As DXPopupMenu = New DXPopupMenu()
        DXDropButtonAdvanced.DropDownControl = l_AdvancedPopupMenu

    End Sub

#End Region

#Region "PROPERTIES"

    Public ReadOnly Property IsCryptlexLicense As Boolean
        Get
            Return _IsCryptlexLicense
        End Get
    End Property

#End Region

#Region "PUBLIC METHODS"

    ''' <summary>
    ''' Configures the presentation of the license information.
    ''' </summary>
    ''' <param name="p_LicenseInfoText">The text to display to the user that shows scenarios and their associated license types.</param>
    ''' <param name="p_ButtonActions">The actions to allow the user to take on this dialog.</param>
    ''' <param name="p_IncludeExtendTrialOption">Whether or not to include the extend trial menu item in the Advanced dropdown menu.</param>
    Public Sub ConfigureDialogState(ByVal p_LicenseInfoText As String, ByVal p_ButtonActions As IEnumerable(Of ClientLicenseAction), Optional ByVal p_IncludeExtendTrialOption As Boolean = False)

        ' Configure the memo text.
        DXMemoLicenseInfo.Text = StringUtil.RemoveTrailingString(p_LicenseInfoText, vbCrLf)

        ' configure the action buttons
        Dim l_ButtonActionCount = p_ButtonActions.Count
        ' Every slot is configured on each call, so unused slots are reset with None. For example,
        ' with two actions, slots 0 and 1 are shown and slots 2 and 3 are hidden. Any actions past
        ' the fourth are ignored.
        For i = 0 To MAX_NUM_LICENSE_BUTTONS - 1

            Dim l_ButtonActionVal = ClientLicenseAction.None
            If i < l_ButtonActionCount Then
                l_ButtonActionVal = p_ButtonActions(i)
            End If

            ConfigureOneLicenseActionButton(i, l_ButtonActionVal)
        Next

        ' configure the advanced dropdown
        Dim l_AdvancedPopupMenu As New DXPopupMenu()
        ' A fresh menu is built on each call, so calling this method again does not duplicate
        ' items. The AdvancedCommand argument identifies the item when AdvancedCommandClicked
        ' runs.
        DXPopupMenuUtil.AddMenuItem(l_AdvancedPopupMenu, Localizer.MenuItemText(DXDropButtonAdvanced, "ViewLicenseInformation", Nothing, Nothing, Nothing), AddressOf AdvancedCommandClicked, True, False, AdvancedCommand.ViewLicenseInformation, Nothing)
        DXPopupMenuUtil.AddMenuItem(l_AdvancedPopupMenu, Localizer.MenuItemText(DXDropButtonAdvanced, "ViewHostInformation", Nothing, Nothing, Nothing), AddressOf AdvancedCommandClicked, True, False, AdvancedCommand.GetHostIDInformation, Nothing)
        DXPopupMenuUtil.AddMenuItem(l_AdvancedPopupMenu, Localizer.MenuItemText(DXDropButtonAdvanced, "ExecuteLicenseCommand", Nothing, Nothing, Nothing), AddressOf AdvancedCommandClicked, True, False, AdvancedCommand.ExecuteLicenseCommand, Nothing)

        ' Extend trial appears only when the caller asks for it, and it is always the last item.
        If p_IncludeExtendTrialOption Then
            DXPopupMenuUtil.AddMenuItem(l_AdvancedPopupMenu, Localizer.MenuItemText(DXDropButtonAdvanced, "ExtendTrial", Nothing, Nothing, Nothing), AddressOf AdvancedCommandClicked, True, False, AdvancedCommand.ExtendCryptlexTrial, Nothing)
        End If
        DXDropButtonAdvanced.DropDownControl = l_AdvancedPopupMenu

    End Sub

#End Region

#Region "PRIVATE METHODS"

    Private Sub ConfigureOneLicenseActionButton(ByVal p_ButtonIndex As Integer, ByVal p_ButtonAction As ClientLicenseAction)

        Dim l_Button As SimpleButton = Nothing
        Dim l_Label As LabelControl = Nothing
        Select Case p_ButtonIndex
            Case 0
                l_Button = DXButtonAction1
                l_Label = DXLabelAction1
            Case 1
                l_Button = DXButtonAction2
                l_Label = DXLabelAction2
            Case 2
                l_Button = DXButtonAction3
                l_Label = DXLabelAction3
            Case 3
                l_Button = DXButtonAction4
                l_Label = DXLabelAction4
            Case Else
                Throw New ArgumentOutOfRangeException("ButtonIndex")
        End Select

        ' If the action is present, configure the button.
        If p_ButtonAction <> ClientLicenseAction.None Then
            ' Localized keys are built from the enum member name. For example, Repair looks up
            ' "ActionButtonText_Repair" and "ActionButtonDescription_Repair".
            l_Button.Text = Localizer.OtherText("ActionButtonText_" & p_ButtonAction.ToString, Nothing, Nothing, Nothing)
            l_Label.Text = " - " & Localizer.OtherText("ActionButtonDescription_" & p_ButtonAction.ToString, Nothing, Nothing, Nothing)
            ' ActionButtonClicked reads this Tag. For None it is left unchanged, but the button is
            ' hidden, so it cannot be clicked.
            l_Button.Tag = p_ButtonAction
        End If

        ' Configure the visibility of the button/label pair.
        l_Button.Visible = (p_ButtonAction <> ClientLicenseAction.None)
        l_Label.Visible = (p_ButtonAction <> ClientLicenseAction.None)

        Dim l_ActionButtonAndLabelEnabled = True
        ' Repair stays visible but is disabled for Cryptlex licenses. Every other action, and
        ' None, is enabled.
        If Me.IsCryptlexLicense AndAlso (p_ButtonAction = ClientLicenseAction.Repair) Then
            l_ActionButtonAndLabelEnabled = False
        End If

        l_Button.Enabled = l_ActionButtonAndLabelEnabled
        l_Label.Enabled = l_ActionButtonAndLabelEnabled


    End Sub

    Private Sub LicenseDisplayDialog_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Don't select any text in the memo edit control.
        DXMemoLicenseInfo.SelectionStart = 0
        ' Clears the selection once the form is shown, so text assigned earlier does not appear
        ' highlighted.
        DXMemoLicenseInfo.SelectionLength = 0
    End Sub

    Protected Overrides Sub OnHelpClick(sender As System.Object, e As System.EventArgs)
        g_Context.DisplayHelp()
    End Sub

    Protected Overrides Sub OnOKClick(sender As System.Object, e As System.EventArgs)
        ' The base close handling runs before the owner is notified.
        MyBase.OnOKClick(sender, e)
        RaiseEvent DialogClosedByUser()
    End Sub

    Private Sub ActionButtonClicked(sender As Object, e As EventArgs) Handles DXButtonAction1.Click, DXButtonAction2.Click, DXButtonAction3.Click, DXButtonAction4.Click

        ' The cast relies on the Tag set in ConfigureOneLicenseActionButton. Only visible buttons
        ' can raise Click.
        Dim l_ClientLicenseAction As ClientLicenseAction = CType(CType(sender, SimpleButton).Tag, ClientLicenseAction)

        RaiseEvent PerformLicenseAction(l_ClientLicenseAction)

    End Sub

    Private Sub AdvancedCommandClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The cast relies on the menu item's Tag holding the AdvancedCommand value passed to
        ' AddMenuItem in ConfigureDialogState.
        Dim l_AdvancedCommand As AdvancedCommand = CType(CType(sender, DXMenuItem).Tag, AdvancedCommand)
        RaiseEvent PerformAdvancedCommand(l_AdvancedCommand)


    End Sub


#End Region

End Class
