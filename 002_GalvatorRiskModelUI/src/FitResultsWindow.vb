' Shows the results of a distribution fit as graphs, bootstrap tables or a summary table, and acts
' as a passive view behind the IFitResultWindow interface. Menu and button handlers never change
' the window's own state. They only raise interface events, sometimes after a confirmation prompt.
' All visible state comes from the shared FitResultWindowConfiguration object, which outside code
' reaches through WindowConfiguration and changes in place. A change takes effect when
' UpdateWindowState is called, or when a dropdown menu that reads the configuration is next
' opened.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Simulation
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Partial Public Class FitResultsWindow : Inherits GalvatorWindow : Implements Galvator.Risk.MainUI.IFitResultWindow

    ''' <summary>
    ''' Supplies localized messages, the yes/no prompt, help display and the context the summary
    ''' table is initialized with.
    ''' </summary>
    Private m_Context As RiskContext
    ''' <summary>
    ''' Created once and never replaced, so the object handed out by WindowConfiguration is the same
    ''' one that UpdateWindowState and the dropdown builders read.
    ''' </summary>
    Private m_Configuration As New FitResultWindowConfiguration

#Region "IFitResultWindow Members"

    ''' <summary>
    ''' The events are declared Private but implement interface events, so they can only be handled
    ''' through an IFitResultWindow reference.
    ''' </summary>
    Private Event FitRankingMethodChanged(ByVal p_FitStat As FitStatistic) Implements IFitResultWindow.FitRankingMethodChanged
    Private Event RefitRequested() Implements IFitResultWindow.RefitRequested

    Private Event DistributionDisplayFormatChanged(ByVal p_Format As DistDisplayFormat) Implements IFitResultWindow.DistributionDisplayFormatChanged
    Private Event DisplayGraphFormattingOptions() Implements IFitResultWindow.DisplayGraphFormattingOptions
    Private Event ResetGraphToDefaults() Implements IFitResultWindow.ResetGraphToDefaults
    Private Event ActiveViewChanged(ByVal p_View As FitResultWindowView) Implements IFitResultWindow.ActiveViewChanged

    Private Event WriteToExcel() Implements IFitResultWindow.WriteToExcel

    ''' <summary>
    ''' Returns the live instance rather than a copy, so callers edit the window's state directly
    ''' and then call UpdateWindowState to apply it.
    ''' </summary>
    Private ReadOnly Property WindowConfiguration As FitResultWindowConfiguration Implements IFitResultWindow.WindowConfiguration
        Get
            Return m_Configuration
        End Get
    End Property

    Private ReadOnly Property GraphControl As GraphControl Implements IFitResultWindow.GraphControl
        Get
            Return Me.GraphCtrl
        End Get
    End Property

    Public ReadOnly Property ResultSelector As IFitResultSelector Implements IFitResultWindow.ResultSelector
        Get
            Return Me.PalFitSelector
        End Get
    End Property

    Public ReadOnly Property ParameterConfidenceTable As IFitParameterConfidenceTable Implements IFitResultWindow.ParameterConfidenceTable
        Get
            Return Me.PalConfidenceTable
        End Get
    End Property

    Public ReadOnly Property GOFTable As IFitGOFTable Implements IFitResultWindow.GOFTable
        Get
            Return Me.PalGOFTable
        End Get
    End Property

    ''' <summary>
    ''' Applies the configuration to the controls: it maps ActiveView to panel visibility and menu
    ''' check marks, and the availability flags to Enabled states. For example, with ActiveView =
    ''' BootstrapGoodnessOfFit the GOF table is shown, the confidence table is hidden, both split
    ''' panels are visible and only the bootstrap menu is checked.
    ''' </summary>
    Public Sub UpdateWindowState() Implements IFitResultWindow.UpdateWindowState

        With m_Configuration
            Me.PalConfidenceTable.Visible = (.ActiveView = FitResultWindowView.BootstrapConfidenceIntervals)
            Me.PalGOFTable.Visible = (.ActiveView = FitResultWindowView.BootstrapGoodnessOfFit)
            ' For any view other than the two bootstrap views, the split collapses to Panel2
            ' alone.
            Me.DXSplitBootstrap.PanelVisibility = If((.ActiveView = FitResultWindowView.BootstrapConfidenceIntervals _
                                      OrElse .ActiveView = FitResultWindowView.BootstrapGoodnessOfFit), DevExpress.XtraEditors.SplitPanelVisibility.Both, DevExpress.XtraEditors.SplitPanelVisibility.Panel2)
            Me.PalSummaryTable.Visible = (.ActiveView = FitResultWindowView.SummaryTable)
            ' The bootstrap menu is disabled when no bootstrap results exist, but its Checked
            ' state below is still computed from ActiveView alone.
            Me.PalCheckMenuBootstrapAnalysis.Enabled = .BootstrapResultsAvailable
            Me.PalCheckMenuFitComparison.Checked = (.ActiveView = FitResultWindowView.FitComparison)
            Me.PalCheckMenuPPGraph.Checked = (.ActiveView = FitResultWindowView.PPGraph)
            Me.PalCheckMenuQQGraph.Checked = (.ActiveView = FitResultWindowView.QQGraph)
            ' Or rather than OrElse makes no difference here, because both operands are plain
            ' Boolean comparisons.
            Me.PalCheckMenuBootstrapAnalysis.Checked = (.ActiveView = FitResultWindowView.BootstrapConfidenceIntervals Or .ActiveView = FitResultWindowView.BootstrapGoodnessOfFit)
            Me.PalCheckMenuSummaryTable.Checked = (.ActiveView = FitResultWindowView.SummaryTable)
            Me.DXButtonBack.Enabled = .RefitOptionAvailable
            Me.DXButtonWriteToExcel.Enabled = .WriteToExcelEnabled
            ' The summary table is re-initialized with the current FitResults on every call, even
            ' when another view is active.
            Me.PalSummaryTable.InitializeControl(m_Context, .FitResults)
        End With

    End Sub

#End Region

#Region " Constructor "
    ''' <summary>
    ''' Stores the context, builds the designer controls, docks the content controls to fill their
    ''' containers, then assigns icons, tooltips and captions through the localizer.
    ''' </summary>
    Public Sub New(ByVal p_Context As Risk.Main.RiskContext)
        MyBase.New(p_Context)

        m_Context = p_Context

        ' This call is required by the designer.
        InitializeComponent()

        ' Initialize UserControls to fill panels
        Me.PalSummaryTable.Dock = DockStyle.Fill
        ' Fill docking lets each table and the bootstrap split take the whole area of its
        ' container instead of keeping its designer size.
        Me.DXSplitBootstrap.Dock = DockStyle.Fill

        Me.PalConfidenceTable.Dock = DockStyle.Fill
        Me.PalGOFTable.Dock = DockStyle.Fill

        Me.GraphControl.SplitterWidth(True) = 230

        ' Initialize text and menus for appropriate controls
        Me.Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

        Me.InitializeStandardDropDownButton(Me.DXDropDownButtonSettings, StandardDropDownButton.Settings, Nothing)

        ' Each view-switch check menu gets its icon followed by its localized tooltip; the same
        ' pattern repeats for all five view menus.
        Me.PalCheckMenuFitComparison.SVGButtonImage = SVGButtonImage.GraphTypeDistribution
        Me.Localizer.SetControlTooltip(Me.PalCheckMenuFitComparison, Nothing, Nothing, Nothing, Nothing)
        Me.PalCheckMenuPPGraph.SVGButtonImage = SVGButtonImage.FitPPPlot
        Me.Localizer.SetControlTooltip(Me.PalCheckMenuPPGraph, Nothing, Nothing, Nothing, Nothing)
        Me.PalCheckMenuQQGraph.SVGButtonImage = SVGButtonImage.FitQQPlot
        Me.Localizer.SetControlTooltip(Me.PalCheckMenuQQGraph, Nothing, Nothing, Nothing, Nothing)
        Me.PalCheckMenuBootstrapAnalysis.SVGButtonImage = SVGButtonImage.BootstrapAnalysis
        Me.Localizer.SetControlTooltip(Me.PalCheckMenuBootstrapAnalysis, Nothing, Nothing, Nothing, Nothing)
        Me.PalCheckMenuSummaryTable.SVGButtonImage = SVGButtonImage.FitSummaryTable
        Me.Localizer.SetControlTooltip(Me.PalCheckMenuSummaryTable, Nothing, Nothing, Nothing, Nothing)

        Me.InitializeStandardDropDownButton(Me.DXDropDownButtonExport, StandardDropDownButton.Export, Nothing)
        Me.Localizer.SetControlText(Me.DXButtonBack, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(Me.DXButtonWriteToExcel, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub
#End Region

#Region "Settings Menu"

    ''' <summary>
    ''' Rebuilds the settings menu from scratch on every open, so check marks and enabled states
    ''' reflect the ranking method and fit results at that moment.
    ''' </summary>
    Private Sub DXDropDownButtonSettings_ShowDropDownControl(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.ShowDropDownControlEventArgs) Handles DXDropDownButtonSettings.ShowDropDownControl
        Dim popupMenu As DevExpress.Utils.Menu.DXPopupMenu = CType(e.DropDownControl, DevExpress.Utils.Menu.DXPopupMenu)
        popupMenu.Items.Clear()
        Dim fitRankingSubMenu As DevExpress.Utils.Menu.DXSubMenuItem = DXPopupMenuUtil.AddSubMenu(popupMenu, Me.Localizer.MenuItemText(Me.DXDropDownButtonSettings, "FitRanking", Nothing, Nothing, Nothing), True, False, Nothing)

        ' The value -1 cast to FitStatistic is a sentinel for ranking by name. It gets the "Name"
        ' caption and is always enabled, while real statistics are enabled only when the fit
        ' results report them as relevant.
        Dim addFitStatisticMenuItem As Action(Of FitStatistic, Boolean) = _
            Sub(statistic, beginGroup)
                Dim itemText As String = If(statistic = CType(-1, FitStatistic), Me.Localizer.MenuItemText(Me.DXDropDownButtonSettings, "Name", Nothing, Nothing, Nothing), EnumText.FitStatistic(Me.m_Context, statistic, FitStatisticDescriptionFormat.FullDescription, True))
                Dim selected As Boolean = (statistic = Me.m_Configuration.FitRankingMethod)
                Dim isEnabled As Boolean = (statistic = CType(-1, FitStatistic) OrElse Me.m_Configuration.FitResults.FitStatisticIsRelevant(statistic))
                ' The statistic is stored as the item's tag and read back in
                ' DXDropDownButtonSettings_FitRankingChanged.
                DXPopupMenuUtil.AddCheckMenuItem(fitRankingSubMenu, itemText, AddressOf DXDropDownButtonSettings_FitRankingChanged, selected, isEnabled, beginGroup, statistic, Nothing)
            End Sub
        addFitStatisticMenuItem.Invoke(CType(-1, FitStatistic), False)
        ' Anderson-Darling and chi-squared share one slot that begins a new group. When
        ' Anderson-Darling is relevant it appears and chi-squared is not offered at all; otherwise
        ' chi-squared takes its place.
        If Me.m_Configuration.FitResults.FitStatisticIsRelevant(FitStatistic.AndersonDarling) Then addFitStatisticMenuItem.Invoke(FitStatistic.AndersonDarling, True) Else addFitStatisticMenuItem.Invoke(FitStatistic.ChiSq, True)
        addFitStatisticMenuItem.Invoke(FitStatistic.Shapiro, False)
        addFitStatisticMenuItem.Invoke(FitStatistic.KolmogorovSmirnov, False)
        addFitStatisticMenuItem.Invoke(FitStatistic.AIC, True)
        addFitStatisticMenuItem.Invoke(FitStatistic.BIC, False)
        addFitStatisticMenuItem.Invoke(FitStatistic.HannanQuinn, False)

        ' Add Graph Dropdown menu items
        DXPopupMenuUtil.AddMenuItem(popupMenu, Me.Localizer.MenuItemText(Me.DXDropDownButtonSettings, "GraphFormattingOptions", Nothing, Nothing, Nothing), AddressOf Me.DXDropDownButtonSettings_DisplayGraphFormattingOptions, Me.GraphControl.Graph IsNot Nothing, True, Nothing, Nothing)
        DXPopupMenuUtil.AddMenuItem(popupMenu, Me.Localizer.MenuItemText(Me.DXDropDownButtonSettings, "ResetGraphToDefaults", Nothing, Nothing, Nothing), AddressOf Me.DXDropDownButtonSettings_ResetGraphToDefaults, Me.GraphControl.Graph IsNot Nothing, False, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Recovers the statistic from the clicked item's tag, including the -1 name sentinel, and
    ''' forwards it without updating the configuration itself.
    ''' </summary>
    Private Sub DXDropDownButtonSettings_FitRankingChanged(sender As Object, e As EventArgs)
        Dim newStat = DirectCast(CType(sender, DevExpress.Utils.Menu.DXMenuItem).Tag, FitStatistic)
        RaiseEvent FitRankingMethodChanged(newStat)
    End Sub

    Private Sub DXDropDownButtonSettings_DisplayGraphFormattingOptions(sender As Object, e As EventArgs)
        RaiseEvent DisplayGraphFormattingOptions()
    End Sub

    Private Sub DXDropDownButtonSettings_ResetGraphToDefaults(sender As Object, e As EventArgs)
        ' The reset event is raised only when the user answers yes; on a no answer nothing
        ' happens.
        If Me.m_Context.DisplayFormYesNoQuery(Me, Me.Localizer.Message("ResetGraphConfirmation", Nothing, Nothing, Nothing), Nothing, Nothing) Then RaiseEvent ResetGraphToDefaults()
    End Sub

    Private Sub DXDropDownButtonSettings_Refit(sender As Object, e As EventArgs)
        RaiseEvent RefitRequested()
    End Sub

#End Region

#Region "FitComparisonMenu Handlers"
    ''' <summary>
    ''' Rebuilds the format list on every open. An item is checked only when it matches the
    ''' configured format and the fit comparison view is active, so while another view is showing no
    ''' format is checked.
    ''' </summary>
    Private Sub PalCheckMenuFitComparison_ShowDropDownControl(sender As Object, e As EventArgs) Handles PalCheckMenuFitComparison.ShowDropDownControl
        Dim dropDownMenu As DevExpress.Utils.Menu.DXPopupMenu = DirectCast(sender, PalCheckMenu).DropDownMenu
        dropDownMenu.Items.Clear()
        Dim addFormatItem As Action(Of DistDisplayFormat, Boolean, Boolean) = _
            Sub(format, isEnabled, beginGroup)
                DXPopupMenuUtil.AddCheckMenuItem(dropDownMenu, EnumText.DistDisplayFormat(m_Context, format, True), AddressOf PalCheckMenuFitComparison_MenuItemChosen, m_Configuration.DistributionDisplayFormat = format AndAlso m_Configuration.ActiveView = FitResultWindowView.FitComparison, isEnabled, beginGroup, format, Nothing)
            End Sub

        ' Enablement depends on the input type. Discrete input disables RelativeFrequency and
        ' ContinuousFitted and enables DiscreteProbability, while continuous input does the
        ' reverse. Density and both cumulative formats are always enabled.
        Dim continuous As Boolean = Not Me.m_Configuration.FitResults.FitInput.IsDiscrete
        addFormatItem(DistDisplayFormat.Density, True, False)
        addFormatItem(DistDisplayFormat.RelativeFrequency, continuous, True)
        addFormatItem(DistDisplayFormat.ContinuousFitted, continuous, False)
        addFormatItem(DistDisplayFormat.DiscreteProbability, Not continuous, False)
        addFormatItem(DistDisplayFormat.CumulativeAscending, True, True)
        addFormatItem(DistDisplayFormat.CumulativeDescending, True, False)
    End Sub

    ''' <summary>
    ''' Raises only the format change, with the format taken from the item's tag; any switch to the
    ''' comparison view is left to the event's handler.
    ''' </summary>
    Private Sub PalCheckMenuFitComparison_MenuItemChosen(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent DistributionDisplayFormatChanged(DirectCast(DirectCast(sender, DevExpress.Utils.Menu.DXMenuItem).Tag, DistDisplayFormat))
    End Sub
#End Region

#Region "PPGraphMenu Handlers"
    ''' <summary>
    ''' This menu has no items, so opening its dropdown is itself the request to switch to the P-P
    ''' view.
    ''' </summary>
    Private Sub PalCheckMenuPPGraph_ShowDropDownControl(sender As Object, e As EventArgs) Handles PalCheckMenuPPGraph.ShowDropDownControl
        RaiseEvent ActiveViewChanged(FitResultWindowView.PPGraph)
    End Sub
#End Region

#Region "QQGraphMenu Handlers"
    ''' <summary>
    ''' As with the P-P menu, opening this dropdown directly requests the Q-Q view.
    ''' </summary>
    Private Sub PalCheckMenuQQGraph_ShowDropDownControl(sender As Object, e As EventArgs) Handles PalCheckMenuQQGraph.ShowDropDownControl
        RaiseEvent ActiveViewChanged(FitResultWindowView.QQGraph)
    End Sub
#End Region

#Region "BootstrapAnalysisMenu Handlers"

    Private Sub PalCheckMenuBootstrapAnalysis_ShowDropDownControl(sender As Object, e As EventArgs) Handles PalCheckMenuBootstrapAnalysis.ShowDropDownControl
        ' Offers the two bootstrap views as always-enabled items, each with its view value stored
        ' as the tag and checked when it is the active view.
        Dim dropDownMenu As DevExpress.Utils.Menu.DXSubMenuItem = DirectCast(DirectCast(sender, PalCheckMenu).DropDownMenu, DevExpress.Utils.Menu.DXSubMenuItem)
        dropDownMenu.Items.Clear()
        DXPopupMenuUtil.AddCheckMenuItem(dropDownMenu, Localizer.MenuItemText(PalCheckMenuBootstrapAnalysis, "ParameterConfidenceIntervals", Nothing, Nothing, Nothing), AddressOf PalCheckMenuBootstrapAnalysis_MenuItemChosen, Me.m_Configuration.ActiveView = FitResultWindowView.BootstrapConfidenceIntervals, True, False, FitResultWindowView.BootstrapConfidenceIntervals, Nothing)
        DXPopupMenuUtil.AddCheckMenuItem(dropDownMenu, Localizer.MenuItemText(PalCheckMenuBootstrapAnalysis, "GoodnessOfFitStatistics", Nothing, Nothing, Nothing), AddressOf PalCheckMenuBootstrapAnalysis_MenuItemChosen, Me.m_Configuration.ActiveView = FitResultWindowView.BootstrapGoodnessOfFit, True, False, FitResultWindowView.BootstrapGoodnessOfFit, Nothing)
    End Sub

    Private Sub PalCheckMenuBootstrapAnalysis_MenuItemChosen(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The tag holds the FitResultWindowView set when the item was added, so the chosen
        ' bootstrap view is forwarded unchanged.
        RaiseEvent ActiveViewChanged(DirectCast(DirectCast(sender, DevExpress.Utils.Menu.DXMenuItem).Tag, FitResultWindowView))
    End Sub
#End Region

#Region "SummaryTableMenu Handlers"
    ''' <summary>
    ''' Opening this dropdown directly requests the summary table view.
    ''' </summary>
    Private Sub PalCheckMenuSummaryTable_ShowDropDownControl(sender As Object, e As EventArgs) Handles PalCheckMenuSummaryTable.ShowDropDownControl
        RaiseEvent ActiveViewChanged(FitResultWindowView.SummaryTable)
    End Sub
#End Region

#Region "Export Menu"
    ''' <summary>
    ''' The export menu is rebuilt on each open and targets whatever is on screen: the summary
    ''' table's export items in summary view, otherwise the graph's.
    ''' </summary>
    Private Sub DXDropDownButtonExport_ShowDropDownControl(sender As Object, e As DevExpress.XtraEditors.ShowDropDownControlEventArgs) Handles DXDropDownButtonExport.ShowDropDownControl
        Dim popupMenu As DevExpress.Utils.Menu.DXPopupMenu = CType(e.DropDownControl, DevExpress.Utils.Menu.DXPopupMenu)
        popupMenu.Items.Clear()
        If WindowConfiguration.ActiveView = FitResultWindowView.SummaryTable Then
            Me.PalSummaryTable.ConstructStandardExportMenu(popupMenu, False)
        Else
            Me.GraphControl.ConstructStandardExportMenu(popupMenu, False)
        End If
    End Sub
#End Region

#Region "Help handler"
    ''' <summary>
    ''' The base help handling runs first, then help is shown for the fit results window topic.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Me.m_Context.DisplayHelp(HelpContext.FitResultWindow)
    End Sub
#End Region

#Region "Export Menu Handlers"
    ''' <summary>
    ''' Enabled only when WriteToExcelEnabled was true at the last UpdateWindowState.
    ''' </summary>
    Private Sub DXButtonWriteToExcel_Click(sender As Object, e As EventArgs) Handles DXButtonWriteToExcel.Click
        RaiseEvent WriteToExcel()
    End Sub
#End Region

#Region "Back Button Handlers"
    ''' <summary>
    ''' The back button requests a refit and is enabled only when RefitOptionAvailable was true at
    ''' the last UpdateWindowState.
    ''' </summary>
    Private Sub DXButtonBack_Click(sender As Object, e As EventArgs) Handles DXButtonBack.Click
        RaiseEvent RefitRequested()
    End Sub
#End Region

End Class
