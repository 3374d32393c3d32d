''' <summary>
''' Presents the updater's install window and turns its button clicks into events for a controller,
''' which calls ConfigureDialogState to switch the buttons and the message as the install status
''' changes. Load raises DialogActivated(True) and FormClosing raises DialogActivated(False), so a
''' listener can count the open dialogs. While shown, the window is kept topmost. OnClosing drops
''' that and hands the foreground back to the parent window whose handle comes from the global
''' configuration.
''' </summary>
Friend Class InstallDialog
    Inherits CoreUI.GalvatorDialog

#Region "Events"

    Public Event DialogActivated(p_Active As Boolean)
    Public Event DialogClosedByUser()
    Public Event InstallClicked()
    Public Event SaveClicked()

#End Region

#Region "Construction"

    Public Sub New()
        MyBase.New(Globals.g_Context)

        InitializeComponent()

        Text = Localizer.WindowCaption()

        Me.HelpButtonVisible = False
        ' Until ConfigureDialogState runs, the OK button is the only close button and is labelled
        ' Cancel; the None state later relabels it Save and shows the real Cancel button.
        Me.OKButtonText = Globals.g_Context.CommonString(Core.CommonString.Cancel)
        Me.CancelButtonVisible = False
        Localizer.SetControlText(DXButtonInstall)
    End Sub

#End Region

#Region "Event Handlers - Form"

    Private Sub InstallDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Globals.g_ActiveForm = Me
        CoreUI.WindowAPI.SetTopmost(Me.Handle, True)
        ' Permits the process whose ID is in the configuration to bring a window to the
        ' foreground, so the parent can take focus afterwards.
        CoreUI.WindowAPI.AllowSetForegroundWindow(Globals.g_Configuration.ProcessID)

        ' If the parent window is remembered as minimized, it will return to it's restored state. To handle this, force the 
        ' IsMinimized = false check for SetForegroundWindow() command.
        If Not CoreUI.WindowAPI.IsMinimized(Globals.g_Configuration.ParentHwnd) Then
            CoreUI.WindowAPI.SetForegroundWindow(Globals.g_Configuration.ParentHwnd, False)
        End If

        RaiseEvent DialogActivated(True)
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
        CoreUI.WindowAPI.SetTopmost(Me.Handle, False)
        CoreUI.WindowAPI.AllowSetForegroundWindow(Globals.g_Configuration.ProcessID)
        CoreUI.WindowAPI.SetForegroundWindow(Globals.g_Configuration.ParentHwnd)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' For None the window offers Install, Save and Cancel, while WaitingForExcel, Complete and
    ''' Failed leave only Cancel. The message is set in every case, so an empty string, as the
    ''' controller sends for Failed, leaves the label blank.
    ''' </summary>
    Public Sub ConfigureDialogState(p_InstallStatusText As String, p_InstallStatus As InstallStatus)

        Select Case p_InstallStatus

            Case InstallStatus.None
                DXButtonInstall.Visible = True
                OKButtonVisible = True
                OKButtonText = Localizer.MiscText("SaveButton")
                CancelButtonVisible = True
                CancelButtonText = Globals.g_Context.CommonString(Core.CommonString.Cancel)

            Case InstallStatus.WaitingForExcel, InstallStatus.Complete, InstallStatus.Failed
                DXButtonInstall.Hide()
                OKButtonVisible = False
                CancelButtonVisible = True
                CancelButtonText = Globals.g_Context.CommonString(Core.CommonString.Cancel)

        End Select

        DXLabelMessage.Text = p_InstallStatusText
    End Sub

#End Region

#Region "Event Handlers - Controls"

    Protected Overrides Sub OnCancelClick(sender As Object, e As System.EventArgs)
        MyBase.OnCancelClick(sender, e)
        RaiseEvent DialogClosedByUser()
    End Sub

    Private Sub InstallDialog_InstallClicked(sender As Object, e As EventArgs) Handles DXButtonInstall.Click
        ' Disabled before the event is raised, so a second click cannot start another install
        ' while the first is still waiting on Excel.
        DXButtonInstall.Enabled = False
        RaiseEvent InstallClicked()
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As System.EventArgs)
        MyBase.OnOKClick(sender, e)
        RaiseEvent SaveClicked()
    End Sub

    Private Sub InstallDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Globals.g_DebugLog.WriteText("InstallDialog::InstallDialog_FormClosing")
        RaiseEvent DialogActivated(False)
    End Sub

#End Region

End Class
