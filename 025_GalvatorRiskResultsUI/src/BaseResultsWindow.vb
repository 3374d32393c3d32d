Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports DevExpress.XtraEditors
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
''' <summary>
''' Provides a base class for all Results windows. The class provides a standard collection of chrome, and related functionality
''' </summary>
Public Class BaseResultsWindow
    Inherits GalvatorWindow

#Region "Members"

    ''' <summary>
    ''' Set while code assigns DXCheckButtonFilter.Checked itself, so CheckedChanged does not treat
    ''' that assignment as a user click.
    ''' </summary>
    Private m_PreventEvents As Boolean
    Private _Context As RiskContext
    Private _WindowConfiguration As ResultWindowConfiguration
    Private _Localizer As FormLocalizer

#End Region
#Region "Constructor"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' In this path Context, WindowConfiguration and Localizer stay Nothing, so the toolbar
        ' gets the literal tooltip texts. Members that read those values need the other
        ' constructor.
        InitializeControls()
    End Sub

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_ResultWindowConfiguration As ResultWindowConfiguration)
        MyBase.New(p_Context)
        _WindowConfiguration = p_ResultWindowConfiguration
        _Context = p_Context
        ' Created before InitializeControls, because the tooltip lookups there read Localizer and
        ' fall back to literal texts only when it is Nothing.
        _Localizer = New FormLocalizer(p_Context, Me, GetType(BaseResultsWindow))
        InitializeControls()
    End Sub

    ''' <summary>
    ''' Called to initialize the control
    ''' </summary>
    Private Sub InitializeControls()
        'Initialize the designer genersted controls
        InitializeComponent()
        'Update the toolbar
        InitializeDropDownButton(DXDropDownButtonSimulation, SVGButtonImage.Summary, If(Localizer Is Nothing, "Simulation", Localizer.ControlToolTip(DXDropDownButtonSimulation)))
        InitializeCheckButton(DXCheckButtonFilter, SVGButtonImage.SubsetFilter, If(Localizer Is Nothing, "Define Filter", Localizer.ControlToolTip(DXCheckButtonFilter)))
        InitializeDropDownButton(DXDropDownButtonOverlays, SVGButtonImage.Overlay, If(Localizer Is Nothing, "Overlay", Localizer.ControlToolTip(DXDropDownButtonOverlays)))
        InitializeStandardDropDownButton(DXDropDownButtonSettings, StandardDropDownButton.Settings)
        ' The export handler casts the drop-down to a bars PopupMenu, so this must stay a
        ' PopupMenu tied to BarManager.
        InitializeStandardDropDownButton(DXDropDownButtonExport, StandardDropDownButton.Export, New PopupMenu(BarManager))
    End Sub
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
    End Sub
#End Region

#Region "Shared Properties"

    Public ReadOnly Property Context As RiskContext
        Get
            Return _Context
        End Get
    End Property
    Protected ReadOnly Property WindowConfiguration() As ResultWindowConfiguration
        Get
            Return _WindowConfiguration
        End Get
    End Property
    Private ReadOnly Property Localizer() As FormLocalizer
        Get
            Return _Localizer
        End Get
    End Property
#End Region

#Region "Overridables"

    ''' <summary>
    ''' Called to indicate the state of that window has changed in response to a data update.
    ''' </summary>
    Public Overridable Sub UpdateWindowState()
        'Update the filter button
        m_PreventEvents = True
        ' Reads WindowConfiguration, so it must be set. The flag set above keeps the Checked
        ' assignment below from reaching OnFilterClick.
        With WindowConfiguration
            'Update the sim and filter buttons
            DXDropDownButtonSimulation.Enabled = .MultipleSimsEnabled
            DXCheckButtonFilter.Enabled = .FilterEnabled
            ' Goes through CheckedChanged, which the flag turns into a no-op.
            DXCheckButtonFilter.Checked = .FilterActive
            DXCheckButtonFilter.Visible = .FilterButtonVisible
            'These should be handled in the layout designer
            DXPanelSeparator4.Visible = .FilterButtonVisible

            DXDropDownButtonOverlays.Visible = .OverlayButtonVisible
            ' The separator follows the overlay button so a hidden button leaves no stray gap.
            DXPanelSeparatorOverlays.Visible = .OverlayButtonVisible
            DXDropDownButtonOverlays.Enabled = .OverlayButtonEnabled

            DXDropDownButtonSettings.Visible = .SettingsButtonVisible
            DXDropDownButtonSettings.Enabled = .SettingsButtonEnabled
        End With
        m_PreventEvents = False
    End Sub

    ''' <summary>
    ''' Called to specify the active simulation has changed. When overriden one should always call MyBase.OnSimulationChanged(p_SimulationIndex) directly.
    ''' </summary>
    ''' <param name="p_SimulationIndex"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub OnSimulationChanged(ByVal p_SimulationIndex As Integer)
    End Sub

    ''' <summary>
    ''' Called to initialize the list of simulations that are available
    ''' </summary>
    ''' <remarks>Enables derived classes to intercept the button click and add additional content to the callers menu</remarks>
    Protected Overridable Sub OnSimulationMenuShowing(ByVal p_Menu As DXPopupMenu)
        'Get the sim names
        Dim sims As String() = Context.SimulationResults.SimulationNames
        ' When there are no names, the menu stays as the caller left it, which is empty when
        ' opened from the button.
        If sims IsNot Nothing Then
            'Load the new list
            With DirectCast(DXDropDownButtonSimulation.DropDownControl, DXPopupMenu)
                ' Cleared again so a direct call also starts from an empty list.
                .Items.Clear()
                'Add the all item, if appropriate
                If WindowConfiguration.MultipleSimsAllOptionAvailable Then
                    ' Tag -1 means all simulations. It is checked when MultipleSimsSelectedIndex
                    ' is -1.
                    .Items.Add(New DXMenuCheckItem(Localizer.MenuItemText(DXDropDownButtonSimulation, "AllSimulations"), WindowConfiguration.MultipleSimsSelectedIndex = -1, Nothing, AddressOf OnSimulationMenu_CheckedChanged) With {.Tag = -1})
                End If
                'Add the items to the menu
                For i As Integer = 0 To sims.Count - 1
                    ' Tags are 0-based indexes. BeginGroup on the first one separates them from
                    ' the All item. For example, names {"A","B"} with selected index 1 give
                    ' All(-1) and A(0) unchecked and B(1) checked.
                    .Items.Add(New DXMenuCheckItem(sims(i), WindowConfiguration.MultipleSimsSelectedIndex = i, Nothing, AddressOf OnSimulationMenu_CheckedChanged) With {.Tag = i, .BeginGroup = i = 0})
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Called to specify filtering is applied to the data.
    ''' </summary>
    ''' <param name="p_IsChecked">True if filtering is active</param>
    ''' <remarks></remarks>
    Protected Overridable Sub OnFilterClick(ByVal p_IsChecked As Boolean)
    End Sub

    ''' <summary>
    ''' Called to initialize the list of overlays that are available
    ''' </summary>
    ''' <remarks>Enables derived classes to intercept the button click and add additional content to the callers menu</remarks>
    Protected Overridable Sub OnOverlayMenuShowing(ByVal p_Menu As DXPopupMenu)
    End Sub

    ''' <summary>
    ''' Called to initialize the list of display settings that are available
    ''' </summary>
    ''' <remarks>Enables derived classes to intercept the button click and add additional content to the callers menu</remarks>
    Protected Overridable Sub OnSettingsMenuShowing(ByVal p_Menu As DXPopupMenu)
    End Sub

    ''' <summary>
    ''' Called to initialize the list of export options that are available
    ''' </summary>
    ''' <remarks>Enables derived classes to intercept the button click and add additional content to the callers menu</remarks>
    Protected Overridable Sub OnExportMenuShowing(ByVal p_Menu As BarItemLinkCollection)
    End Sub

#End Region

#Region "Event Handlers"

#Region "Simulations Button"

    ''' <summary>
    ''' Called to populate the list of simulations when the menu is about to be shown
    ''' </summary>
    Private Sub DXDropDownButtonSimulation_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonSimulation.ShowDropDownControl
        'Initialize the menu
        Dim menu As DXPopupMenu = DirectCast(DXDropDownButtonSimulation.DropDownControl, DXPopupMenu)
        ' Cleared on every opening so overrides rebuild the items from scratch and nothing
        ' accumulates.
        menu.Items.Clear()
        OnSimulationMenuShowing(menu)
    End Sub

    ''' <summary>
    ''' Called when the user selects a simulation
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnSimulationMenu_CheckedChanged(sender As Object, e As EventArgs)
        ' The Tag holds the index, or -1 for all. This is the value passed to OnSimulationChanged.
        Dim sim As Integer = CInt(DirectCast(sender, DXMenuCheckItem).Tag)
        OnSimulationChanged(sim)
    End Sub

#End Region

#Region "Filter Button"

    ''' <summary>
    ''' Called when the filter button is clicked. Note we can't rely on the standard event as thr Checked property flips prior to the event being invoked. We therefore
    ''' flip the argument to match the state that the use requested
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DXCheckButtonFilter_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButtonFilter.CheckedChanged
        ' The button has already flipped Checked when this runs. The requested state is captured,
        ' then the button is put back to FilterActive. Only the derived class, through
        ' OnFilterClick and the configuration, decides what the button finally shows.
        If m_PreventEvents = False Then
            'Derived classes can prevent the clicking of the button from changing the checked state by handling OnFilterClick
            Dim btn As CheckButton = DirectCast(sender, CheckButton)
            Dim isChecked As Boolean = btn.Checked
            'Set the state of the button to match the filter state
            m_PreventEvents = True
            ' The flag is set around this assignment so the revert does not re-enter this handler.
            ' If OnFilterClick leaves FilterActive unchanged, the button keeps its old state.
            btn.Checked = WindowConfiguration.FilterActive
            ' Repaints now so the reverted state shows before OnFilterClick runs.
            btn.Refresh()
            m_PreventEvents = False
            'Notify the derived class that a change is about to occur so that the derived can flip the state as required prior to updating the state
            OnFilterClick(isChecked)
            'Give the focus away from the button so that it does not appear checked
            ActiveControl = Nothing
        End If
    End Sub

#End Region

#Region "Overlay Button"

    ''' <summary>
    ''' Called to popylate the list of overlays when the menu is about to be shown
    ''' </summary>
    Private Sub DXDropDownButtonOverlays_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonOverlays.ShowDropDownControl
        'Initialize the menu
        Dim menu As DXPopupMenu = DirectCast(e.DropDownControl, DXPopupMenu)
        menu.Items.Clear()
        OnOverlayMenuShowing(menu)
    End Sub

#End Region

#Region "Settings Button"

    ''' <summary>
    ''' Called to popylate the list of settings when the menu is about to be shown
    ''' </summary>
    Private Sub DXDropDownButtonSettings_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonSettings.ShowDropDownControl
        'Initialize the menu
        Dim menu As DXPopupMenu = DirectCast(e.DropDownControl, DXPopupMenu)
        menu.Items.Clear()
        OnSettingsMenuShowing(menu)
    End Sub

#End Region

#Region "Export Button"

    ''' <summary>
    ''' Called to popylate the list of export options when the menu is about to be shown
    ''' </summary>
    Private Sub DXDropDownButtonExport_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonExport.ShowDropDownControl
        'Initialize the menu
        Dim menu As PopupMenu = DirectCast(e.DropDownControl, PopupMenu)
        ' Uses ItemLinks because this is a bars PopupMenu, not a DXPopupMenu.
        menu.ItemLinks.Clear()
        OnExportMenuShowing(menu.ItemLinks)
    End Sub

#End Region

#End Region

End Class
