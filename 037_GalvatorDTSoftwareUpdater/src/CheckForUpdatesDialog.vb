' Shows an update prompt whose buttons only raise events, leaving every update action to the host
' that subscribes. The constructor localizes the controls and hides the postpone row unless
' postponing is allowed. ConfigureDialogState fills in the message and postpone days after
' construction. Load makes the window topmost and raises DialogActivated(True); closing clears
' topmost, hands focus to the parent window and raises DialogActivated(False).
Imports System.ComponentModel
Imports Galvator.DT.CoreUI

Friend Class CheckForUpdatesDialog
  Inherits Galvator.DT.CoreUI.GalvatorDialog


  ''' <summary>
  ''' Set once in the constructor and read only there, to decide whether the postpone controls are
  ''' shown.
  ''' </summary>
  Private m_AllowPostpone As Boolean
  Public Sub New(ByVal p_AllowPostpone As Boolean)
    MyBase.New(Globals.g_Context)
    m_AllowPostpone = p_AllowPostpone

    Me.Visible = False
    Me.InitializeComponent()

    Me.Text = Me.Localizer.WindowCaption
    Me.HelpButtonVisible = False
    Me.OKButtonText = Globals.g_Context.CommonString(Core.CommonString.Ok)
    Me.CancelButtonVisible = False
    Me.Text = Me.Localizer.WindowCaption

    Me.Localizer.SetControlText(Me.DXButtonDownload)
    Me.Localizer.SetControlText(Me.DXButtonGetInfo)
    Me.Localizer.SetControlText(Me.DXButtonPostpone)
    Me.Localizer.SetControlText(Me.DXLabelDownload)
    Me.Localizer.SetControlText(Me.DXLabelGetInfo)
    ' The button and its label are hidden together so no orphaned postpone text remains.
    If Not m_AllowPostpone Then
      Me.DXButtonPostpone.Visible = False
      Me.DXLabelPostpone.Visible = False
    End If
  End Sub
  Private Sub CheckForUpdatesWindow_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    Globals.g_ActiveForm = Me

    WindowAPI.SetTopmost(Me.Handle, True)
    ' Grants the configured process the right to take the foreground, and the parent is only
    ' raised when it is not minimized.
    WindowAPI.AllowSetForegroundWindow(Globals.g_Configuration.ProcessID)

    If Not WindowAPI.IsMinimized(Globals.g_Configuration.ParentHwnd) Then
      WindowAPI.SetForegroundWindow(Globals.g_Configuration.ParentHwnd, False)
    End If

    RaiseEvent DialogActivated(True)
  End Sub


  ''' <summary>
  ''' The base handler runs first, then topmost is dropped and focus goes back to the parent window.
  ''' </summary>
  Protected Overrides Sub OnClosing(e As CancelEventArgs)
    MyBase.OnClosing(e)

    WindowAPI.SetTopmost(Me.Handle, False)
    WindowAPI.AllowSetForegroundWindow(Globals.g_Configuration.ProcessID)
    WindowAPI.SetForegroundWindow(Globals.g_Configuration.ParentHwnd, False)
  End Sub
  Public Event DialogActivated(ByVal p_Active As Boolean)
  Public Event DialogClosedByUser()
  Public Event InstallButtonClicked()
  Public Event DownloadButtonClicked()
  Public Event PostponeButtonClicked()
  Public Event GetInfoButtonClicked()


  ''' <summary>
  ''' The day count is passed as a format argument to the localized postpone label, so 3 is inserted
  ''' as "3".
  ''' </summary>
  Public Sub ConfigureDialogState(ByVal p_DaysToPostpone As Integer, ByVal p_MessageText As String)
    Me.Localizer.SetControlText(Me.DXLabelPostpone, , p_DaysToPostpone.ToString)
    Me.DXLabelMain.Text = p_MessageText
  End Sub
  ''' <summary>
  ''' The base OK handling runs before the host learns the user closed the dialog.
  ''' </summary>
  Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
    MyBase.OnOKClick(sender, e)
    RaiseEvent DialogClosedByUser()
  End Sub

  Private Sub DXButtonDownload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DXButtonDownload.Click
    RaiseEvent DownloadButtonClicked()
  End Sub

  Private Sub DXButtonGetInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DXButtonGetInfo.Click
    RaiseEvent GetInfoButtonClicked()
  End Sub

  Private Sub DXButtonPostpone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DXButtonPostpone.Click
    RaiseEvent PostponeButtonClicked()
  End Sub

  Private Sub CheckForUpdatesWindow_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    Globals.g_DebugLog.WriteText("CheckForUpdatesDialog::CheckForUpdatesWindow_FormClosing", False)

    ' Pairs with the True raised on Load, so the host sees when the dialog stops being active.
    RaiseEvent DialogActivated(False)
  End Sub
End Class
