''' <summary>
''' Presents a scatter graph of simulation results and turns its toolbar menus into events declared
''' by MainUI.IScatterGraphWindow. Each menu hook first lets the base class add its own items, then
''' appends scatter-specific ones whose enabled and checked states come from the
''' ScatterGraphWindowConfiguration handed to the base at construction. Clicking an item calls a
''' handler here that raises the matching interface event, so the graph, overlay, export and filter
''' work is done by whoever subscribes. Raising an event with no subscribers does nothing, so an
''' item without a subscriber has no effect.
''' </summary>
Public Class ScatterGraphWindow
	Inherits ResultGraphWindow
    Implements MainUI.IScatterGraphWindow

    Public Sub New(ByVal p_Context As Risk.Main.RiskContext)
        ' A new scatter configuration goes to the base constructor, and the menu hooks below read
        ' it back through WindowConfiguration as the scatter type.
        MyBase.New(p_Context, New MainUI.ScatterGraphWindowConfiguration())
        InitializeComponent()
    End Sub

#Region " MainUI.IScatterGraphWindow interface implementation "

    Public ReadOnly Property GraphControl As DT.Graphing.GraphControl Implements MainUI.IScatterGraphWindow.GraphControl
        Get
            ' Hands out the designer's graph control so that subscribers can draw the scatter data
            ' and overlays on it.
            Return Me.GraphCtrl
        End Get
    End Property

    '' Window Configuration Triggers
    Private ReadOnly Property IScatterGraphWindow_WindowConfiguration As MainUI.ScatterGraphWindowConfiguration Implements MainUI.IScatterGraphWindow.WindowConfiguration
        Get
            ' Returns the base configuration as the scatter type, which depends on the constructor
            ' having supplied a ScatterGraphWindowConfiguration.
            Return MyBase.WindowConfiguration
        End Get
    End Property
    Public Overrides Sub UpdateWindowState() Implements Galvator.Risk.MainUI.IScatterGraphWindow.UpdateWindowState
        ' The override adds nothing and only delegates, so the interface member can map onto the
        ' base behaviour.
        MyBase.UpdateWindowState()
    End Sub

    '' Overlay Menu Triggers
    Protected Overrides Sub OnOverlayMenuShowing(ByVal p_Menu As DevExpress.Utils.Menu.DXPopupMenu)
        ' The base items come first, so the overlay entries appear after them.
        MyBase.OnOverlayMenuShowing(p_Menu)
        Dim l_Config As MainUI.ScatterGraphWindowConfiguration = Me.WindowConfiguration
        ' Add Overlay is enabled or disabled by the configuration's AddOverlayEnabled flag each
        ' time the menu opens.
        DT.CoreUI.DXPopupMenuUtil.AddMenuItem(p_Menu, MyBase.Localizer.MenuItemText("DXDropDownButtonOverlays", "AddOverlay", Nothing, Nothing, Nothing), AddressOf Me.OverlayMenu_AddOverlay, l_Config.AddOverlayEnabled, True, Nothing, Nothing)
        DT.CoreUI.DXPopupMenuUtil.AddMenuItem(p_Menu, MyBase.Localizer.MenuItemText("DXDropDownButtonOverlays", "ClearOverlays", Nothing, Nothing, Nothing), AddressOf Me.OverlayMenu_ClearOverlays, l_Config.ClearOverlaysEnabled, False, Nothing, Nothing)
    End Sub
    Private Event AddOverlay() Implements MainUI.IScatterGraphWindow.AddOverlay
    ''' <summary>
    ''' Wired as the Add Overlay click handler; it forwards the click with no arguments.
    ''' </summary>
    Public Sub OverlayMenu_AddOverlay(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent AddOverlay()
    End Sub
    Private Event ClearOverlays() Implements MainUI.IScatterGraphWindow.ClearOverlays
    Public Sub OverlayMenu_ClearOverlays(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ClearOverlays()
    End Sub
    Private Event DisplayOverlayManager As MainUI.IScatterGraphWindow.DisplayOverlayManagerEventHandler Implements MainUI.IScatterGraphWindow.DisplayOverlayManager

    '' SettingsMenu Menu Triggers
    Protected Overrides Sub OnSettingsMenuShowing(ByVal p_Menu As DevExpress.Utils.Menu.DXPopupMenu)
        MyBase.OnSettingsMenuShowing(p_Menu)
        DT.CoreUI.DXPopupMenuUtil.AddMenuItem(p_Menu, MyBase.Localizer.MenuItemText("DXDropDownButtonSettings", "GraphFormattingOptions", Nothing, Nothing, Nothing), AddressOf Me.SettingsMenu_DisplayGraphFormattingOptions, True, False, Nothing, Nothing)
        DT.CoreUI.DXPopupMenuUtil.AddMenuItem(p_Menu, MyBase.Localizer.MenuItemText("DXDropDownButtonSettings", "ResetGraphToDefaults", Nothing, Nothing, Nothing), AddressOf Me.SettingsMenu_ResetToDefaults, True, False, Nothing, Nothing)
        Dim l_Config As MainUI.ScatterGraphWindowConfiguration = Me.WindowConfiguration
        ' The highlight item's text depends on the mode: conditional sensitivity shows key input
        ' scenarios, and user scenario shows the output scenario. Any other mode adds no highlight
        ' item. Both labels share one handler and the same checked and enabled flags.
        Select Case l_Config.HighlightScenarioMode
            Case Main.ScatterGraphScenarioHighlightMode.ConditionalSensitivity
                DT.CoreUI.DXPopupMenuUtil.AddCheckMenuItem(p_Menu, MyBase.Localizer.MenuItemText("DXDropDownButtonSettings", "HighlightKeyInputScenarios", Nothing, Nothing, Nothing), AddressOf Me.SettingsMenu_HighlightScenarios, l_Config.HighlightScenarioChecked, l_Config.HighlightScenarioEnabled, False, Nothing, Nothing)
            Case Main.ScatterGraphScenarioHighlightMode.UserScenario
                DT.CoreUI.DXPopupMenuUtil.AddCheckMenuItem(p_Menu, MyBase.Localizer.MenuItemText("DXDropDownButtonSettings", "HighlightOutputScenario", Nothing, Nothing, Nothing), AddressOf Me.SettingsMenu_HighlightScenarios, l_Config.HighlightScenarioChecked, l_Config.HighlightScenarioEnabled, False, Nothing, Nothing)
        End Select
    End Sub
    Private Event DisplayGraphFormattingOptions() Implements MainUI.IScatterGraphWindow.DisplayGraphFormattingOptions
    Public Sub SettingsMenu_DisplayGraphFormattingOptions(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent DisplayGraphFormattingOptions()
    End Sub
    Private Event DisplayScenarioOverlayChanged(ByVal p_DisplayScenarioOverlay As Boolean) Implements MainUI.IScatterGraphWindow.DisplayScenarioOverlayChanged
    Private Sub SettingsMenu_HighlightScenarios(ByVal sender As Object, ByVal e As EventArgs)
        ' CType throws InvalidCastException if this handler is attached to anything other than a
        ' DXMenuCheckItem. The item's Checked value at click time is what subscribers receive.
        Dim l_CurrentState As Boolean = CType(sender, DevExpress.Utils.Menu.DXMenuCheckItem).Checked
        RaiseEvent DisplayScenarioOverlayChanged(l_CurrentState)
    End Sub
    Private Event ResetSettingsToDefaults() Implements MainUI.IScatterGraphWindow.ResetSettingsToDefaults
    Public Sub SettingsMenu_ResetToDefaults(ByVal sender As Object, ByVal e As EventArgs)
        Dim l_Context As DT.CoreUI.WinFormsProductContext = Me.Context
        ' Asks the user to confirm with a yes/no prompt. Answering no exits without raising the
        ' reset event.
        If Not (l_Context.DisplayFormYesNoQuery(Me, MyBase.Localizer.Message("ResetGraph", Nothing, Nothing, Nothing), Nothing, Nothing)) Then Exit Sub
        RaiseEvent ResetSettingsToDefaults()
    End Sub

    '' Export Menu Triggers
    Protected Overrides Sub OnExportMenuShowing(ByVal p_Menu As DevExpress.XtraBars.BarItemLinkCollection)
        MyBase.OnExportMenuShowing(p_Menu)

        ' This localizer is keyed to ResultGraphWindow, so the export texts are looked up under
        ' that type. The other menus use MyBase.Localizer instead.
        Dim l_Localizer As New DT.CoreUI.FormLocalizer(Me.Context, Me, GetType(ResultGraphWindow))

        '' Group: Simulation Data
        DT.CoreUI.DXPopupMenuUtil.AddBarHeaderItem(p_Menu, l_Localizer.MenuItemText("DXDropDownButtonExport", "SimulationData", Nothing, Nothing, Nothing), True, False, Nothing)
        ' Copy and Export sit under the Simulation Data header and are always enabled.
        DT.CoreUI.DXPopupMenuUtil.AddBarButtonItem(p_Menu, l_Localizer.MenuItemText("DXDropDownButtonExport", "CopyData", Nothing, Nothing, Nothing), AddressOf Me.ExportMenu_CopyData, True, False, Nothing, Nothing)
        DT.CoreUI.DXPopupMenuUtil.AddBarButtonItem(p_Menu, l_Localizer.MenuItemText("DXDropDownButtonExport", "ExportData", Nothing, Nothing, Nothing), AddressOf Me.ExportMenu_ExportData, True, False, Nothing, Nothing)
    End Sub
    Private Event CopyDataToClipboard() Implements MainUI.IScatterGraphWindow.CopyDataToClipboard
    Private Sub ExportMenu_CopyData(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent CopyDataToClipboard()
    End Sub
    Private Event ExportDataToExcel() Implements MainUI.IScatterGraphWindow.ExportDataToExcel
    Private Sub ExportMenu_ExportData(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ExportDataToExcel()
    End Sub

    '' Help Button Triggers
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        ' Runs after the base click handling and opens the help topic for the scatter graph
        ' window.
        Me.Context.DisplayHelp(Main.HelpContext.ScatterGraphWindow)
    End Sub

    '' Simulation Selection Triggers
    Protected Overrides Sub OnSimulationChanged(ByVal p_SimulationIndex As Integer)
        MyBase.OnSimulationChanged(p_SimulationIndex)
        ' Base handling runs first, then subscribers receive the same simulation index.
        RaiseEvent ActiveSimulationChanged(p_SimulationIndex)
    End Sub
    Private Event ActiveSimulationChanged(p_SimulationIndex As Integer) Implements MainUI.IScatterGraphWindow.ActiveSimulationChanged
    Protected Overrides Sub OnFilterClick(ByVal p_IsChecked As Boolean)
        MyBase.OnFilterClick(p_IsChecked)
        ' The checked state goes only to the base class. The filter dialog request carries no
        ' state.
        RaiseEvent DisplayFilterDialog()
    End Sub
    Private Event DisplayFilterDialog() Implements MainUI.IScatterGraphWindow.DisplayFilterDialog
    Private Event GraphChanged() Implements MainUI.IScatterGraphWindow.GraphChanged
    Private m_PreventEvents As Boolean

#End Region

End Class
