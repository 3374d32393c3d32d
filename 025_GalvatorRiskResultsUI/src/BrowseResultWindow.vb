Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.Risk.Main

''' <summary>
''' The browse window: the graph of the result under the Excel selection (distribution, sensitivity
''' or scenario display). Every choice leaves the window as an event; the controller draws.
''' </summary>
Public Class BrowseResultWindow
    Inherits ResultsUI.BaseResultsWindow
    Implements MainUI.IBrowseResultWindow

#Region "Event Declarations"
    ''' <summary>
    ''' The window draws nothing itself; each choice leaves as one of these events. Those raised
    ''' from the combos are suppressed while m_PreventEvents is True.
    ''' </summary>
    Private Event ActiveSimulationChanged(p_SimIndex As Integer) Implements MainUI.IBrowseResultWindow.ActiveSimulationChanged
    Private Event DisplayFilterDialog() Implements MainUI.IBrowseResultWindow.DisplayFilterDialog
    Private Event DisplayPercentileDefaultsDialog() Implements MainUI.IBrowseResultWindow.DisplayPercentileDefaultsDialog
    Private Event DisplayGraphFormattingOptions() Implements MainUI.IBrowseResultWindow.DisplayGraphFormattingOptions
    Private Event AddOverlay() Implements MainUI.IBrowseResultWindow.AddOverlay
    Private Event ClearOverlays() Implements MainUI.IBrowseResultWindow.ClearOverlays
    Private Event DisplayOverlayManager() Implements MainUI.IBrowseResultWindow.DisplayOverlayManager
    Private Event DisplaySensitivitySettings() Implements MainUI.IBrowseResultWindow.DisplaySensitivitySettings
    Private Event DisplayScenarioSettings() Implements MainUI.IBrowseResultWindow.DisplayScenarioSettings
    Private Event ResetSettingsToDefaults() Implements MainUI.IBrowseResultWindow.ResetSettingsToDefaults
    Private Event DisplayModeChanged(p_NewDisplayMode As BrowseWindowDisplayMode) Implements MainUI.IBrowseResultWindow.DisplayModeChanged
    Private Event DistributionGraphDisplayFormatSelected(p_DistributionDisplayFormat As DistDisplayFormat) Implements MainUI.IBrowseResultWindow.DistributionGraphDisplayFormatSelected
    Private Event DistributionGraphCumulativeOverlaySelected(p_Option As DistSecondaryAxisOverlay) Implements MainUI.IBrowseResultWindow.DistributionGraphCumulativeOverlaySelected
    Private Event SensitivityGraphTypeSelected(p_SensitivityGraphType As SensitivityGraphType) Implements MainUI.IBrowseResultWindow.SensitivityGraphTypeSelected
    Private Event SelectedScenarioChanged(p_ScenarioIndex As Integer) Implements MainUI.IBrowseResultWindow.SelectedScenarioChanged
    Private Event ScenarioDisplayModeChanged(selectedDisplayMode As ScenarioDisplayMode) Implements MainUI.IBrowseResultWindow.ScenarioDisplayModeChanged
    Private Event FitDistribution() Implements MainUI.IBrowseResultWindow.FitDistribution
    Private Event UseAsBrowseWindowChanged(p_UseAsBrowseWindow As Boolean) Implements MainUI.IBrowseResultWindow.UseAsBrowseWindowChanged
    Private Event TimerUpdate() Implements MainUI.IBrowseResultWindow.TimerUpdate
    Private Event NavigationKeyPressed(p_Backwards As Boolean, ByRef p_WasHandled As Boolean) Implements MainUI.IBrowseResultWindow.NavigationKeyPressed
    Private Event CopyDataToClipboard() Implements MainUI.IBrowseResultWindow.CopyDataToClipboard
    Private Event ExportDataToExcel() Implements MainUI.IBrowseResultWindow.ExportDataToExcel
#End Region

    ''' <summary>
    ''' Set during UpdateWindowState so that putting the configuration's values into the combos is
    ''' not reported back as a user choice.
    ''' </summary>
    Private m_PreventEvents As Boolean

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context, New MainUI.BrowseResultWindowConfiguration)
        InitializeComponent()
        ' The combos hold the enum values themselves. The handlers cast SelectedItem straight
        ' back, and UpdateWindowState selects items by enum value.
        FillCombo(DXComboDisplayMode, GetType(BrowseWindowDisplayMode))
        FillCombo(DXComboFormat, GetType(DistDisplayFormat))
        FillCombo(DXComboOverlay, GetType(DistSecondaryAxisOverlay))
        FillCombo(DXComboSensitivity, GetType(SensitivityGraphType))
        FillCombo(DXComboScenarioMode, GetType(ScenarioDisplayMode))
        ' The form sees key presses before the focused control does.
        KeyPreview = True
    End Sub

    Private Shared Sub FillCombo(p_Combo As DevExpress.XtraEditors.ComboBoxEdit, p_Enum As Type)
        ' Items are listed in the order Enum.GetValues returns them, which is sorted by underlying
        ' value.
        For Each l_Value In [Enum].GetValues(p_Enum)
            p_Combo.Properties.Items.Add(l_Value)
        Next
    End Sub

#Region "IBrowseResultWindow"
    Public ReadOnly Property GraphControl As GraphControl Implements MainUI.IBrowseResultWindow.GraphControl
        Get
            Return DXGraphControl
        End Get
    End Property

    Public Shadows ReadOnly Property WindowConfiguration As MainUI.BrowseResultWindowConfiguration Implements MainUI.IBrowseResultWindow.WindowConfiguration
        Get
            ' The constructor passes a BrowseResultWindowConfiguration to the base class, which is
            ' what this cast expects.
            Return DirectCast(MyBase.WindowConfiguration, MainUI.BrowseResultWindowConfiguration)
        End Get
    End Property

    ''' <summary>Shows the choices that belong to the display mode, set to the configuration's values.</summary>
    Public Overrides Sub UpdateWindowState() Implements MainUI.IBrowseResultWindow.UpdateWindowState
        ' The base update runs first; then every combo change below happens under the guard.
        MyBase.UpdateWindowState()
        m_PreventEvents = True
        With WindowConfiguration
            DXComboDisplayMode.SelectedItem = .DisplayMode
            ' The mode can be changed only when sensitivities and scenarios are allowed; otherwise
            ' the combo stays on the configured mode.
            DXComboDisplayMode.Enabled = .SensitivitiesAndScenariosAllowed
            ' Format and overlay appear only in distribution mode, and fitting also needs
            ' SupportsDistributionFitting.
            Dim l_Distribution As Boolean = .DisplayMode = BrowseWindowDisplayMode.Distribution
            DXComboFormat.Visible = l_Distribution
            DXComboOverlay.Visible = l_Distribution
            DXButtonFit.Visible = l_Distribution AndAlso .SupportsDistributionFitting
            ' Hidden combos are still set, so they already show the configured value when the mode
            ' switches to them.
            DXComboFormat.SelectedItem = .DistributionDisplayFormat
            DXComboOverlay.SelectedItem = .DistributionSecondaryAxisOverlay
            DXComboSensitivity.Visible = .DisplayMode = BrowseWindowDisplayMode.Sensitivity
            DXComboSensitivity.SelectedItem = .SelectedSensitivityType
            DXComboScenario.Visible = .DisplayMode = BrowseWindowDisplayMode.Scenarios
            DXComboScenarioMode.Visible = DXComboScenario.Visible
            ' The scenario list is rebuilt on every call. A SelectedScenario past the end gives no
            ' selection: with 3 descriptions, index 5 becomes -1.
            DXComboScenario.Properties.Items.Clear()
            If .ScenarioDescriptions IsNot Nothing Then DXComboScenario.Properties.Items.AddRange(.ScenarioDescriptions.ToArray())
            DXComboScenario.SelectedIndex = If(.SelectedScenario < DXComboScenario.Properties.Items.Count, .SelectedScenario, -1)
            DXComboScenarioMode.SelectedItem = .ScenarioDisplayMode
        End With
        m_PreventEvents = False
    End Sub
#End Region

#Region "Controls"
    Private Sub DXComboDisplayMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboDisplayMode.SelectedIndexChanged
        ' A cleared selection (Nothing) raises nothing.
        If Not m_PreventEvents AndAlso DXComboDisplayMode.SelectedItem IsNot Nothing Then RaiseEvent DisplayModeChanged(CType(DXComboDisplayMode.SelectedItem, BrowseWindowDisplayMode))
    End Sub

    Private Sub DXComboFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboFormat.SelectedIndexChanged
        If Not m_PreventEvents AndAlso DXComboFormat.SelectedItem IsNot Nothing Then RaiseEvent DistributionGraphDisplayFormatSelected(CType(DXComboFormat.SelectedItem, DistDisplayFormat))
    End Sub

    Private Sub DXComboOverlay_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboOverlay.SelectedIndexChanged
        If Not m_PreventEvents AndAlso DXComboOverlay.SelectedItem IsNot Nothing Then RaiseEvent DistributionGraphCumulativeOverlaySelected(CType(DXComboOverlay.SelectedItem, DistSecondaryAxisOverlay))
    End Sub

    Private Sub DXComboSensitivity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboSensitivity.SelectedIndexChanged
        If Not m_PreventEvents AndAlso DXComboSensitivity.SelectedItem IsNot Nothing Then RaiseEvent SensitivityGraphTypeSelected(CType(DXComboSensitivity.SelectedItem, SensitivityGraphType))
    End Sub

    Private Sub DXComboScenario_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboScenario.SelectedIndexChanged
        ' Index -1 means no scenario and raises nothing.
        If Not m_PreventEvents AndAlso DXComboScenario.SelectedIndex >= 0 Then RaiseEvent SelectedScenarioChanged(DXComboScenario.SelectedIndex)
    End Sub

    Private Sub DXComboScenarioMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboScenarioMode.SelectedIndexChanged
        If Not m_PreventEvents AndAlso DXComboScenarioMode.SelectedItem IsNot Nothing Then RaiseEvent ScenarioDisplayModeChanged(CType(DXComboScenarioMode.SelectedItem, ScenarioDisplayMode))
    End Sub

    Private Sub DXButtonFit_Click(sender As Object, e As EventArgs) Handles DXButtonFit.Click
        ' The button click and the timer tick have no guard; they always raise their events.
        RaiseEvent FitDistribution()
    End Sub

    Private Sub DXTimer_Tick(sender As Object, e As EventArgs) Handles DXTimer.Tick
        RaiseEvent TimerUpdate()
    End Sub

    ''' <summary>Tab and Shift+Tab move the browse selection to the next or previous result.</summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Masking with KeyCode strips the modifiers, so Tab and Shift+Tab both match. The Shift
        ' flag becomes p_Backwards, so Shift+Tab asks to move backwards.
        If (keyData And Keys.KeyCode) = Keys.Tab Then
            Dim l_Handled As Boolean = False
            RaiseEvent NavigationKeyPressed((keyData And Keys.Shift) = Keys.Shift, l_Handled)
            ' Returning True when the handler takes the key stops the normal Tab focus move;
            ' otherwise the key goes on to the base class.
            If l_Handled Then Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
#End Region

#Region "Toolbar"
    Protected Overrides Sub OnSimulationChanged(p_SimulationIndex As Integer)
        MyBase.OnSimulationChanged(p_SimulationIndex)
        ' The base class handles the change first; then the controller hears the same index.
        RaiseEvent ActiveSimulationChanged(p_SimulationIndex)
    End Sub

    Protected Overrides Sub OnFilterClick(p_IsChecked As Boolean)
        MyBase.OnFilterClick(p_IsChecked)
        RaiseEvent DisplayFilterDialog()
    End Sub

    Protected Overrides Sub OnOverlayMenuShowing(p_Menu As DXPopupMenu)
        MyBase.OnOverlayMenuShowing(p_Menu)
        With WindowConfiguration
            ' Each item's enabled state comes from the configuration at the time this menu is
            ' built.
            DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Localizer.MiscText("AddOverlay"), Sub(s, e) RaiseEvent AddOverlay(), .AddOverlayEnabled)
            DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Localizer.MiscText("ClearOverlays"), Sub(s, e) RaiseEvent ClearOverlays(), .ClearOverlaysEnabled)
            DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Localizer.MiscText("OverlayManager"), Sub(s, e) RaiseEvent DisplayOverlayManager(), .OverlayManagerEnabled)
        End With
    End Sub

    Protected Overrides Sub OnSettingsMenuShowing(p_Menu As DXPopupMenu)
        MyBase.OnSettingsMenuShowing(p_Menu)
        With WindowConfiguration
            DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Localizer.MiscText("GraphFormattingOptions"), Sub(s, e) RaiseEvent DisplayGraphFormattingOptions())
            DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Localizer.MiscText("PercentileDefaults"), Sub(s, e) RaiseEvent DisplayPercentileDefaultsDialog())
            If .SensitivitySettingsVisible Then DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Localizer.MiscText("SensitivitySettings"), Sub(s, e) RaiseEvent DisplaySensitivitySettings())
            If .ScenarioSettingsVisible Then DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Localizer.MiscText("ScenarioSettings"), Sub(s, e) RaiseEvent DisplayScenarioSettings())
            ' The event carries the opposite of the current setting, so each click toggles whether
            ' this window is the browse window.
            Dim l_BrowseMode As Boolean = Not .BrowseModeWindow
            DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Localizer.MiscText("UseAsBrowseWindow"), Sub(s, e) RaiseEvent UseAsBrowseWindowChanged(l_BrowseMode), True, True)
            DXPopupMenuUtil.AddMenuItem(p_Menu.Items, Localizer.MiscText("ResetToDefaults"), Sub(s, e) RaiseEvent ResetSettingsToDefaults())
        End With
    End Sub

    Protected Overrides Sub OnExportMenuShowing(p_Menu As BarItemLinkCollection)
        MyBase.OnExportMenuShowing(p_Menu)
        ' These two export items are added after the base class's own entries.
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("CopyData"), Sub(s, e) RaiseEvent CopyDataToClipboard())
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, Localizer.MiscText("ExportToExcel"), Sub(s, e) RaiseEvent ExportDataToExcel())
    End Sub
#End Region

End Class
