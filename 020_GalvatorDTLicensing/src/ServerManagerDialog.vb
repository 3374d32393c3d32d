Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' The network licence server manager: the service state, the licences of the selected licence
''' system (Cryptlex or FlexNet) and the actions on them. Every action is raised as an event for
''' ServerManagerDialogController.
''' </summary>
Friend Class ServerManagerDialog
    Inherits GalvatorDialog

#Region "EVENTS"

    ''' <summary>
    ''' Raised when the user picks the other licence system. RefreshServiceInformation always
    ''' follows it, so the view switches before the refresh.
    ''' </summary>
    Public Event ViewModeChanged(p_ViewMode As ServerViewMode)
    Public Event RefreshServiceInformation()
    Public Event DisplayLicenseStatusDetails()
    Public Event StartService()
    Public Event StopService()
    Public Event ShowServerOptions()
    Public Event ActivateLicense()
    ''' <summary>
    ''' The licence events pass SelectedLicense. UpdateDialog enables their buttons only while a
    ''' licence is selected.
    ''' </summary>
    Public Event DeactivateLicense(p_License As License)
    Public Event RenewLicense(p_License As License)
    Public Event CreateClientINI(p_License As License)
    Public Event RepairLicense(p_License As License)
    Public Event PerformAdvancedCommand(p_Command As AdvancedCommand)
    ''' <summary>
    ''' Resume and Reset are enabled only while the server holds a pending request.
    ''' </summary>
    Public Event ResumePendingActivation()
    Public Event ResetPendingActivation()

#End Region

#Region "CONTROLS"

    Private WithEvents DXRadioViewMode As RadioGroup
    Private DXLabelService As LabelControl
    Private WithEvents DXListLicenses As ListBoxControl
    Private DXMemoLicense As MemoEdit
    Private WithEvents DXButtonRefresh, DXButtonStart, DXButtonStop, DXButtonOptions, DXButtonActivate, DXButtonDeactivate,
        DXButtonRenew, DXButtonClientINI, DXButtonRepair, DXButtonStatus, DXButtonResume, DXButtonReset As SimpleButton
    Private DXDropButtonAdvanced As DropDownButton

    ''' <summary>
    ''' Kept in step with DXListLicenses: list item i shows m_Licenses(i). SelectedLicense depends
    ''' on this.
    ''' </summary>
    Private m_Licenses As New List(Of License)

#End Region

#Region "CONSTRUCTOR"

    Public Sub New()
        MyBase.New(g_Context)
        InitializeComponent()
        Localizer.SetWindowCaption(Nothing)
        ' The dialog ends through a single Close button that acts as OK; there is no Cancel.
        Me.OKButtonText = g_Context.CommonString(CommonString.Close)
        Me.CancelButtonVisible = False
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        DXRadioViewMode = New RadioGroup With {.Dock = DockStyle.Top, .Height = 30}
        DXRadioViewMode.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(ServerViewMode.Cryptlex, "Cryptlex"))
        DXRadioViewMode.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(ServerViewMode.Flexera, "FlexNet"))
        DXLabelService = New LabelControl With {.Name = "DXLabelService", .Dock = DockStyle.Top, .AutoSizeMode = LabelAutoSizeMode.None, .Height = 24}
        DXListLicenses = New ListBoxControl With {.Dock = DockStyle.Left, .Width = 250}
        DXMemoLicense = New MemoEdit With {.Dock = DockStyle.Fill}
        DXMemoLicense.Properties.ReadOnly = True

        Dim l_Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 62}
        Dim l_New = Function(p_Name As String) As SimpleButton
                        Dim l_Button As New SimpleButton With {.Name = p_Name, .Text = p_Name.Substring(8), .Width = 104}
                        l_Buttons.Controls.Add(l_Button)
                        Return l_Button
                    End Function
        DXButtonRefresh = l_New("DXButtonRefresh") : DXButtonStart = l_New("DXButtonStart") : DXButtonStop = l_New("DXButtonStop")
        DXButtonOptions = l_New("DXButtonOptions") : DXButtonStatus = l_New("DXButtonStatus") : DXButtonActivate = l_New("DXButtonActivate")
        DXButtonDeactivate = l_New("DXButtonDeactivate") : DXButtonRenew = l_New("DXButtonRenew") : DXButtonRepair = l_New("DXButtonRepair")
        DXButtonClientINI = l_New("DXButtonClientINI") : DXButtonResume = l_New("DXButtonResume") : DXButtonReset = l_New("DXButtonReset")

        DXDropButtonAdvanced = New DropDownButton With {.Name = "DXDropButtonAdvanced", .Text = "Advanced", .Dock = DockStyle.Left, .Width = 110}
        Dim l_Menu As New DXPopupMenu()
        For Each l_Command As AdvancedCommand In {AdvancedCommand.OpenLicFolder, AdvancedCommand.ViewLicenseInformation, AdvancedCommand.GetHostIDInformation, AdvancedCommand.ExecuteLicenseCommand}
            DXPopupMenuUtil.AddMenuItem(l_Menu, l_Command.ToString, AddressOf AdvancedCommandClicked, True, False, l_Command, Nothing)
        Next
        DXDropButtonAdvanced.DropDownControl = l_Menu
        DXPanelBottom.Controls.Add(DXDropButtonAdvanced)

        DXPanelMain.Controls.Add(DXMemoLicense)
        DXPanelMain.Controls.Add(DXListLicenses)
        DXPanelMain.Controls.Add(l_Buttons)
        DXPanelMain.Controls.Add(DXLabelService)
        DXPanelMain.Controls.Add(DXRadioViewMode)
        Me.ClientSize = New Size(760, 420)
        Me.ResumeLayout(False)
    End Sub

#End Region

#Region "PUBLIC METHODS"

    ''' <summary>
    ''' Shows the server state. p_UpdateLicenseCollections rebuilds the licence list;
    ''' p_ReadServerState first reads the service and licences of the current view from the
    ''' server (the first display does; a refresh by the controller has already done it).
    ''' </summary>
    Public Sub UpdateDialog(p_UpdateLicenseCollections As Boolean, Optional p_ReadServerState As Boolean = True)
        Try
            Me.Cursor = Cursors.WaitCursor
            ' A read failure is only logged, and the dialog still shows whatever state
            ' g_NetworkServer already holds.
            If p_ReadServerState Then
                Select Case g_NetworkServer.ViewMode
                    Case ServerViewMode.Cryptlex
                        ' Only the current view's licence system is read; each system has its own
                        ' refresh call.
                        g_NetworkServer.Refresh_Cryptlex(False)
                    Case ServerViewMode.Flexera
                        g_NetworkServer.Refresh_Flexera(True, p_UpdateLicenseCollections)
                End Select
            End If
        Catch ex As Exception
            g_DebugLog.WriteText("ServerManagerDialog.UpdateDialog: " & ex.Message, False)
        Finally
            Me.Cursor = Cursors.Default
        End Try

        ' Setting the radio value fires EditValueChanged. The handler ignores it because it equals
        ' the current view mode.
        DXRadioViewMode.EditValue = g_NetworkServer.ViewMode
        Dim l_Running As Boolean = g_NetworkServer.ServiceIsRunning
        DXLabelService.Text = Localizer.MiscText(If(l_Running, "ServiceRunning", "ServiceNotRunning"))

        If p_UpdateLicenseCollections Then
            m_Licenses.Clear()
            ' The Cryptlex view lists at most one licence, the server's. The FlexNet view lists
            ' usable licences first, then unusable ones.
            If g_NetworkServer.ViewMode = ServerViewMode.Cryptlex Then
                If g_NetworkServer.CryptlexLicense IsNot Nothing Then m_Licenses.Add(g_NetworkServer.CryptlexLicense)
            Else
                m_Licenses.AddRange(g_NetworkServer.UsableLicenses)
                m_Licenses.AddRange(g_NetworkServer.UnusableLicenses)
            End If
            DXListLicenses.Items.Clear()
            For Each l_License As License In m_Licenses
                DXListLicenses.Items.Add(l_License.ActivationID)
            Next
            ' Selects the first licence. With none listed, nothing is selected, and the memo shows
            ' NoServerLicense.
            If m_Licenses.Count > 0 Then DXListLicenses.SelectedIndex = 0
        End If
        ' Runs even when the list was not rebuilt, so the memo always matches the current
        ' selection.
        ShowSelectedLicense()

        Dim l_Pending As Boolean = g_NetworkServer.PendingRequest IsNot Nothing
        Dim l_HasLicense As Boolean = SelectedLicense() IsNot Nothing
        DXButtonStart.Enabled = Not l_Running
        DXButtonStop.Enabled = l_Running
        ' Status needs a running service and at least one listed licence; the non-short-circuit
        ' And evaluates both sides.
        DXButtonStatus.Enabled = l_Running And m_Licenses.Count > 0
        ' A pending request blocks activation, deactivation and renewal until it is resumed or
        ' reset.
        DXButtonActivate.Enabled = Not l_Pending
        DXButtonDeactivate.Enabled = l_HasLicense And Not l_Pending
        DXButtonRenew.Enabled = l_HasLicense And Not l_Pending
        ' Repair exists only for the FlexNet view.
        DXButtonRepair.Enabled = l_HasLicense And g_NetworkServer.ViewMode = ServerViewMode.Flexera
        DXButtonClientINI.Enabled = l_HasLicense
        DXButtonResume.Enabled = l_Pending
        DXButtonReset.Enabled = l_Pending
    End Sub

    ''' <summary>
    ''' Shows the text of a long operation and disables the dialog until the next UpdateDialog.
    ''' </summary>
    Public Sub UpdateDialogForLongProcess(p_StatusText As String)
        DXMemoLicense.Text = p_StatusText
        ' Every action button is disabled. The next UpdateDialog enables them again according to
        ' the server state.
        For Each l_Button As SimpleButton In {DXButtonRefresh, DXButtonStart, DXButtonStop, DXButtonOptions, DXButtonActivate, DXButtonDeactivate,
                                              DXButtonRenew, DXButtonClientINI, DXButtonRepair, DXButtonStatus, DXButtonResume, DXButtonReset}
            l_Button.Enabled = False
        Next
        ' Repaints at once, so the status text and disabled buttons show before the long operation
        ' starts.
        Refresh()
    End Sub

#End Region

#Region "PRIVATE METHODS"

    Private Function SelectedLicense() As License
        Dim l_Index As Integer = DXListLicenses.SelectedIndex
        ' An index of -1 or past the list gives Nothing, so callers must handle a missing
        ' selection.
        Return If(l_Index >= 0 AndAlso l_Index < m_Licenses.Count, m_Licenses(l_Index), Nothing)
    End Function

    Private Sub ShowSelectedLicense()
        Dim l_License As License = SelectedLicense()
        If l_License Is Nothing Then
            DXMemoLicense.Text = Localizer.MiscText("NoServerLicense")
        Else
            DXMemoLicense.Text = Localizer.MiscText("ActivationID", l_License.ActivationID) & vbCrLf &
                                 Localizer.MiscText("LicenseExpiration", l_License.LicenseExpirationDescription) & vbCrLf &
                                 l_License.MakePermissionDescription(True)
        End If
    End Sub

    Private Sub DXListLicenses_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXListLicenses.SelectedIndexChanged
        ShowSelectedLicense()
    End Sub

    Private Sub DXRadioViewMode_EditValueChanged(sender As Object, e As EventArgs) Handles DXRadioViewMode.EditValueChanged
        ' Skips a cleared value and any value equal to the current mode, so only a real user
        ' change raises events.
        If DXRadioViewMode.EditValue Is Nothing OrElse CType(DXRadioViewMode.EditValue, ServerViewMode) = g_NetworkServer.ViewMode Then Return
        RaiseEvent ViewModeChanged(CType(DXRadioViewMode.EditValue, ServerViewMode))
        RaiseEvent RefreshServiceInformation()
    End Sub

    Private Sub ButtonClicked(sender As Object, e As EventArgs) Handles DXButtonRefresh.Click, DXButtonStart.Click, DXButtonStop.Click,
        DXButtonOptions.Click, DXButtonActivate.Click, DXButtonDeactivate.Click, DXButtonRenew.Click, DXButtonClientINI.Click,
        DXButtonRepair.Click, DXButtonStatus.Click, DXButtonResume.Click, DXButtonReset.Click

        Dim l_License As License = SelectedLicense()
        ' Select Case True runs the first case whose button is the sender; each button raises
        ' exactly one event.
        Select Case True
            Case sender Is DXButtonRefresh : RaiseEvent RefreshServiceInformation()
            Case sender Is DXButtonStart : RaiseEvent StartService()
            Case sender Is DXButtonStop : RaiseEvent StopService()
            Case sender Is DXButtonOptions : RaiseEvent ShowServerOptions()
            Case sender Is DXButtonStatus : RaiseEvent DisplayLicenseStatusDetails()
            Case sender Is DXButtonActivate : RaiseEvent ActivateLicense()
            Case sender Is DXButtonDeactivate : RaiseEvent DeactivateLicense(l_License)
            Case sender Is DXButtonRenew : RaiseEvent RenewLicense(l_License)
            Case sender Is DXButtonClientINI : RaiseEvent CreateClientINI(l_License)
            Case sender Is DXButtonRepair : RaiseEvent RepairLicense(l_License)
            Case sender Is DXButtonResume : RaiseEvent ResumePendingActivation()
            Case sender Is DXButtonReset : RaiseEvent ResetPendingActivation()
        End Select
    End Sub

    Private Sub AdvancedCommandClicked(ByVal sender As Object, ByVal e As EventArgs)
        ' Reads the command back from the clicked item's Tag.
        RaiseEvent PerformAdvancedCommand(CType(CType(sender, DXMenuItem).Tag, AdvancedCommand))
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        g_Context.DisplayHelp()
    End Sub

#End Region

End Class
