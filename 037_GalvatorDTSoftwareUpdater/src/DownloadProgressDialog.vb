' Shows download status text in a topmost dialog and reports user actions and lifecycle changes as
' events for other code to handle. On load it registers itself as the active form, stays on top
' and hands the foreground to the configured parent window. When closing, it drops topmost and
' gives the foreground back. Callers call ConfigureDialogState with each new status text and mode,
' which sets the buttons and label colour. Button clicks and closing only raise events and never
' touch the download themselves.
Imports System.ComponentModel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Friend Class DownloadProgressDialog
    Inherits GalvatorDialog

    Public Sub New()
        MyBase.New(g_Context)

        ' This call is required by the designer.
        InitializeComponent()

        Text = Localizer.WindowCaption

        HelpButtonVisible = False
        OKButtonText = g_Context.CommonString(CommonString.OK)
        ' Mnemonics are off so an ampersand in the status text shows as itself rather than marking
        ' an access key.
        DXLabelInfo.UseMnemonic = False
        Text = Localizer.WindowCaption

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Public Event DialogActivated(p_Active As Boolean)
    Public Event DialogClosedByUser()
    Public Event DownloadCancelledByUser()
    Public Event DialogClosing()

    Private Sub DownloadProgressDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        g_ActiveForm = Me
        WindowAPI.SetTopmost(Me.Handle, True)
        ' Lets the configured process take the foreground before the parent window is brought
        ' forward below.
        WindowAPI.AllowSetForegroundWindow(g_Configuration.ProcessID)
        ' The splash screen lives in a different process to the update dialog so
        ' we need to allow foregrounding & setting foreground window
        If (Not WindowAPI.IsMinimized(g_Configuration.ParentHwnd)) Then
            WindowAPI.SetForegroundWindow(g_Configuration.ParentHwnd, False)
        End If

        ' Listeners learn the dialog is showing only after the window changes above are done;
        ' FormClosing later raises this with False.
        RaiseEvent DialogActivated(True)
    End Sub

    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        MyBase.OnClosing(e)
        WindowAPI.SetTopmost(Me.Handle, False)
        ' Unlike on load, the parent is brought forward here even when it is minimized.
        WindowAPI.AllowSetForegroundWindow(g_Configuration.ProcessID)
        WindowAPI.SetForegroundWindow(g_Configuration.ParentHwnd, False)
    End Sub
    ''' <summary>
    ''' Configures the dialog in response to the download progress mode
    ''' </summary>
    ''' <param name="p_DownloadStatusText">Status text to display</param>
    ''' <param name="p_DownloadProgressMode">Download progress mode</param>
    Public Sub ConfigureDialogState(p_DownloadStatusText As String, p_DownloadProgressMode As DownloadProgressMode)

        DXLabelInfo.Text = p_DownloadStatusText
        ' The colour is reset on every call so the red set for Failed does not carry over into a
        ' later mode.
        DXLabelInfo.Appearance.ForeColor = SystemColors.ControlText

        Select Case p_DownloadProgressMode

            Case DownloadProgressMode.None, DownloadProgressMode.Initializing, DownloadProgressMode.CanceledByUser

                OKButtonVisible = False
                CancelButtonText = g_Context.CommonString(CommonString.Cancel)
                CancelButtonVisible = True

            Case DownloadProgressMode.Starting, DownloadProgressMode.InProgress, DownloadProgressMode.Success

                OKButtonVisible = False
                ' During and after the download the Cancel button is captioned OK, but clicking it
                ' still runs OnCancelClick and raises DownloadCancelledByUser.
                CancelButtonText = g_Context.CommonString(CommonString.OK)
                CancelButtonVisible = True

            Case DownloadProgressMode.Failed
                OKButtonVisible = False
                OKButtonText = g_Context.CommonString(CommonString.Cancel)
                CancelButtonVisible = True
                DXLabelInfo.Appearance.ForeColor = Color.Red

        End Select

    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        RaiseEvent DialogClosedByUser()

    End Sub

    Protected Overrides Sub OnCancelClick(sender As Object, e As EventArgs)
        MyBase.OnCancelClick(sender, e)
        ' Raised after the base handler whatever caption the button shows, so listeners cannot
        ' tell from this event which label the user saw.
        RaiseEvent DownloadCancelledByUser()

    End Sub
    Private Sub DialogDownloadProgressDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        g_DebugLog.WriteText("DownloadProgressDialog::DialogDownloadProgressDialog_FormClosing", False)
        RaiseEvent DialogActivated(False)
    End Sub

    Private Sub DownloadProgressDialog_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        RaiseEvent DialogClosing()
    End Sub
End Class
