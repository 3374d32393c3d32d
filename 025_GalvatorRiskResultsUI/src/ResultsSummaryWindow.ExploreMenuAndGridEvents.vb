' Builds the Explore menu and handles the tab, button and grid events of the results summary
' window, which shows inputs, outputs and statistic functions in three grid views on separate
' tabs. Most handlers turn control events into the window's own events (display mode, issues view,
' focused result, graph drag, filter dialog, active simulation) or write column layout and sort
' state back into WindowConfiguration.ActiveFields. An inputs-view row is mapped to a full
' simulation-result index by adding NumOutputs × NumCompletedSimulations, both when focusing a row
' and when formatting its cells. Many handlers skip their work while m_PreventEvents is set.
' MouseDown stores m_GridViewHitInfo so that MouseMove can start a graph drag.
Imports System.Runtime.InteropServices
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class ResultsSummaryWindow
    Inherits ResultGridWindow
    Implements IResultsSummaryWindow

#Region "Fields"

#End Region 'Fields

#Region "Events"

#End Region 'Events

#Region "Methods"

#Region "Overrides"

    ''' <summary>
    ''' Rebuilds the Explore menu for the current display mode after the base class has added its
    ''' own items; each item's enabled flag comes from the mode and from the Supports... flags of
    ''' the ResultWindowConfiguration.
    ''' </summary>
    Protected Overrides Sub OnExploreMenuShowing(p_Menu As BarItemLinkCollection)
        MyBase.OnExploreMenuShowing(p_Menu)

        ' True in the Inputs and Outputs modes and false for StatisticFunctions, so the
        ' distribution, scatter and summary graph entries are disabled on the statistic functions
        ' tab.
        Dim l_TornadoEnabled As Boolean = (WindowConfiguration.DisplayMode = ResultsSummaryWindowDisplayMode.Inputs _
                    Or WindowConfiguration.DisplayMode = ResultsSummaryWindowDisplayMode.Outputs)

        ' Sensitivity and scenario graphs are enabled only on the outputs tab.
        Dim l_OutputMode As Boolean = (WindowConfiguration.DisplayMode = ResultsSummaryWindowDisplayMode.Outputs)

        ' Menu and submenu texts in this method are looked up with ResultGridWindow as the
        ' resource type, while the scatter and summary items below use the base Localizer.
        Dim l_Localizer = New FormLocalizer(Context, Me, GetType(ResultGridWindow))
        DXPopupMenuUtil.AddBarHeaderItem(p_Menu, l_Localizer.MenuItemText("DXDropDownButtonExplore", "GraphSelectedResults", Nothing, Nothing, Nothing), True, False, Nothing)

        Dim l_DistributionMenu As BarSubItem = DXPopupMenuUtil.AddBarSubMenu(p_Menu, l_Localizer.SubmenuHeadingText("DXDropDownButtonExplore", "Distribution", Nothing, Nothing, Nothing), l_TornadoEnabled, False, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_DistributionMenu, EnumText.DistDisplayFormat(Context, DistDisplayFormat.Histogram, True), AddressOf OnDistributionPlot_Histogram, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_DistributionMenu, EnumText.DistDisplayFormat(Context, DistDisplayFormat.Boxplot, True), AddressOf OnDistributionPlot_Boxplot, True, True, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_DistributionMenu, EnumText.DistDisplayFormat(Context, DistDisplayFormat.Violinplot, True), AddressOf OnDistributionPlot_Violinplot, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_DistributionMenu, EnumText.DistDisplayFormat(Context, DistDisplayFormat.CumulativeAscending, True), AddressOf OnDistributionPlot_ECDF, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_DistributionMenu, EnumText.DistDisplayFormat(Context, DistDisplayFormat.Trend, True), AddressOf OnDistributionPlot_Trend, True, True, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_DistributionMenu, EnumText.DistDisplayFormat(Context, DistDisplayFormat.Letter_Value, True), AddressOf OnDistributionPlot_Letter_Value, True, False, Nothing, Nothing)

        ' The cumulative overlay submenu sits inside the distribution submenu, so it can only be
        ' reached when that parent is enabled.
        Dim l_OverlayMenu As BarSubItem = DXPopupMenuUtil.AddBarSubMenu(l_DistributionMenu, l_Localizer.SubmenuHeadingText("DXDropDownButtonExplore", "CumulativeOverlay", Nothing, Nothing, Nothing), True, True, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_OverlayMenu, EnumText.DistSecondaryAxisOverlay(Context, DistSecondaryAxisOverlay.CumulativeAscending, True), AddressOf OnDistributionPlot_CumulativeOverlay_ECDF, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_OverlayMenu, EnumText.DistSecondaryAxisOverlay(Context, DistSecondaryAxisOverlay.CumulativeDescending, True), AddressOf OnDistributionPlot_CumulativeOverlay_1ECDF, True, False, Nothing, Nothing)

        Dim l_SensitivityMenu As BarSubItem = DXPopupMenuUtil.AddBarSubMenu(p_Menu, l_Localizer.SubmenuHeadingText("DXDropDownButtonExplore", "Sensitivity", Nothing, Nothing, Nothing), l_OutputMode, False, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_SensitivityMenu, l_Localizer.MenuItemText("DXDropDownButtonExplore", "Tornado", EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.BarGraph_Aligned, True), Nothing, Nothing), AddressOf OnSensitivityTornadoPlotBarGraphAligned, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_SensitivityMenu, l_Localizer.MenuItemText("DXDropDownButtonExplore", "Tornado", EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.BarGraph_Separate, True), Nothing, Nothing), AddressOf OnSensitivityTornadoPlotBarGraphSeparate, True, False, Nothing, Nothing)
        ' The rank plot is always enabled; the other graph types only when the configuration supports them.
        DXPopupMenuUtil.AddBarButtonItem(l_SensitivityMenu, l_Localizer.MenuItemText("DXDropDownButtonExplore", "Tornado", EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.Rank_Plot, True), Nothing, Nothing), AddressOf OnSensitivityTornadoRankPlot, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_SensitivityMenu, l_Localizer.MenuItemText("DXDropDownButtonExplore", "Tornado", EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.Regression_Value, True), Nothing, Nothing), AddressOf OnSensitivityTornadoRegressionValue, DirectCast(WindowConfiguration, ResultWindowConfiguration).SupportsRegressionMappedValues, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_SensitivityMenu, l_Localizer.MenuItemText("DXDropDownButtonExplore", "Tornado", EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.ContributionToVariance, True), Nothing, Nothing), AddressOf OnSensitivityTornadoContributiontoVariance, DirectCast(WindowConfiguration, ResultWindowConfiguration).SupportsContributionToVariance, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_SensitivityMenu, l_Localizer.MenuItemText("DXDropDownButtonExplore", "Spider", EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.BarGraph_Aligned, False), Nothing, Nothing), AddressOf OnSensitivitySpiderPlot, DirectCast(WindowConfiguration, ResultWindowConfiguration).SupportsSpiderGraphs, True, Nothing, Nothing)

        ' The scenario submenu needs both output mode and scenario graph support; its buttons are
        ' all enabled, so this flag alone gates them.
        Dim l_ScenarioMenu As BarSubItem = DXPopupMenuUtil.AddBarSubMenu(p_Menu, l_Localizer.SubmenuHeadingText("DXDropDownButtonExplore", "Scenario", Nothing, Nothing, Nothing), l_OutputMode AndAlso DirectCast(WindowConfiguration, ResultWindowConfiguration).SupportsScenarioGraphs, False, Nothing)
        ' A ScenarioSettings object is created each time the menu opens, so the list reflects the
        ' scenarios as they are at that moment.
        Dim ScenarioSetting = New Galvator.Risk.Main.ScenarioSettings(Context, False)
        For Each sc In ScenarioSetting.Scenarios
            ' l_Index is declared inside the loop body, so each lambda below captures its own copy
            ' and each button plots its own scenario; the description receives the 1-based number,
            ' e.g. index 0 is shown as scenario 1.
            Dim l_Index As Integer = ScenarioSetting.Scenarios.IndexOf(sc)
            Dim l_Text As String = sc.Description(Context, l_Index + 1, True)
            DXPopupMenuUtil.AddBarButtonItem(l_ScenarioMenu, l_Text, Sub(o As Object, args As ItemClickEventArgs) OnScenarioPlot(l_Index), True, False, Nothing, Nothing)
        Next

        DXPopupMenuUtil.AddBarButtonItem(p_Menu, MyBase.Localizer.MenuItemText("DXDropDownButtonExplore", "ScatterPlot", Nothing, Nothing, Nothing), AddressOf OnScatterPlot, l_TornadoEnabled AndAlso DirectCast(WindowConfiguration, Risk.MainUI.ResultWindowConfiguration).SupportsScatterPlots, False, Nothing, Nothing)

        Dim l_SummaryMenu As BarSubItem = DXPopupMenuUtil.AddBarSubMenu(p_Menu, l_Localizer.SubmenuHeadingText("DXDropDownButtonExplore", "SummaryGraphs", Nothing, Nothing, Nothing), l_TornadoEnabled, False, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_SummaryMenu, MyBase.Localizer.MenuItemText("DXDropDownButtonExplore", "SummaryBoxplot", Nothing, Nothing, Nothing), AddressOf OnDistSummaryBoxplotGraph, l_TornadoEnabled AndAlso DirectCast(WindowConfiguration, Risk.MainUI.ResultWindowConfiguration).SupportsSummaryBoxPlots, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_SummaryMenu, MyBase.Localizer.MenuItemText("DXDropDownButtonExplore", "SummaryTrend", Nothing, Nothing, Nothing), AddressOf OnDistSummaryTrendGraph, l_TornadoEnabled, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(l_SummaryMenu, MyBase.Localizer.MenuItemText("DXDropDownButtonExplore", "SummaryLetterValue", Nothing, Nothing, Nothing), AddressOf OnDistSummaryLetterValueGraph, l_TornadoEnabled AndAlso DirectCast(WindowConfiguration, Risk.MainUI.ResultWindowConfiguration).SupportsSummaryLetterValueGraphs, False, Nothing, Nothing)

    End Sub

    ''' <summary>Open the help system with the topic or glossary item identified</summary>
    ''' <param name="sender">original sender of the event</param>
    ''' <param name="e">Event parameters</param>
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        ' The base handling runs first, then the window-specific help topic is shown.
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(HelpContext.ResultsSummaryWindow)
    End Sub

    ''' <summary>
    ''' The checked state is passed only to the base class; listeners just get a request to show the
    ''' filter dialog.
    ''' </summary>
    Protected Overrides Sub OnFilterClick(p_IsChecked As Boolean)
        MyBase.OnFilterClick(p_IsChecked)
        RaiseEvent DisplayFilterDialog()
    End Sub

    ''' <summary>
    ''' The base class handles the change first, then the index is forwarded to listeners unchanged.
    ''' </summary>
    Protected Overrides Sub OnSimulationChanged(p_SimulationIndex As Integer)
        MyBase.OnSimulationChanged(p_SimulationIndex)
        RaiseEvent ActiveSimulationChanged(p_SimulationIndex)
    End Sub

#End Region 'Overrides

#Region "WinForms and developer express control events"

    ''' <summary>The TabControl SelectedPageChanged event
    ''' * Update the spreadsheet with the new data
    ''' </summary>
    ''' <param name="sender">The control sending the event</param>
    ''' <param name="e">The event parameters</param>
    Private Sub DXTabMain_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) _
        Handles DXTabMain.SelectedPageChanged
        If (Not m_PreventEvents) Then
            ' Any column customization form open on a view is closed so it does not stay on screen
            ' after the tab changes.
            For Each gv In {DXGridViewInputs, DXGridViewOutputs, DXGridViewStatisticFunctions}
                gv.HideCustomization()
            Next
            ' The page index is cast straight to the display mode, so the tab order must match the
            ' enum order (Inputs, Outputs, StatisticFunctions).
            Dim dm = CType(DXTabMain.SelectedTabPageIndex, ResultsSummaryWindowDisplayMode)
            RaiseEvent DisplayModeChanged(dm)
        End If
    End Sub

    Private Sub DXCheckButtonIssuesView_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButtonIssuesView.CheckedChanged
        If (Not m_PreventEvents) Then
            ' The sender is cast to a CheckButton, so this handler is only for check buttons.
            Dim b = CType(sender, DevExpress.XtraEditors.CheckButton)
            RaiseEvent IssuesViewChanged(b.Checked)
        End If
    End Sub

    Private Sub OnGridView_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) _
        Handles DXGridViewInputs.PopupMenuShowing,
                DXGridViewOutputs.PopupMenuShowing,
                DXGridViewStatisticFunctions.PopupMenuShowing
        ' Only row menus on data rows get the extra items; group rows and header or footer menus
        ' are left as the grid builds them.
        If (e.MenuType = GridMenuType.Row And Not e.HitInfo.InGroupRow) Then
            ' The view is captured here so the reset and clear actions act on the view that was
            ' clicked, even though one handler serves all three grids.
            Dim l_View = e.HitInfo.View
            'real data table ie not group row

            DXPopupMenuUtil.AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.BestFitAllColumns, Nothing, Nothing, Nothing),
                                        Sub(o As Object, args As EventArgs)
                                            OnFormat()
                                        End Sub, True, True, Nothing, Nothing)
            DXPopupMenuUtil.AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.ResetAllColumns, Nothing, Nothing, Nothing),
                                        Sub(o As Object, args As EventArgs) OnResetLayoutClick(l_View, args), True, False, Nothing, Nothing)
            DXPopupMenuUtil.AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.ClearAllSortingGrouping, Nothing, Nothing, Nothing),
                                        Sub(o As Object, args As EventArgs) OnClearSorting(l_View, args), True, False, Nothing, Nothing)
        End If
    End Sub

    Private Sub OnGridView_CustomDrawEmptyForeground(sender As Object, e As CustomDrawEventArgs) _
        Handles DXGridViewInputs.CustomDrawEmptyForeground,
                DXGridViewOutputs.CustomDrawEmptyForeground,
                DXGridViewStatisticFunctions.CustomDrawEmptyForeground
        ' Custom drawing is done only in the issues view; otherwise the grid draws its empty area
        ' as usual.
        If (IssuesViewEnabled) Then
            ' The default background is drawn first, then the "no issues" text is drawn on top of
            ' it.
            e.DefaultDraw()

            Dim l_Text = MyBase.Localizer.MiscText("NoIssuesFound", Nothing, Nothing, Nothing)
            Dim l_TextSize As Size = e.Appearance.CalcTextSize(e.Cache, l_Text, e.Bounds.Width).ToSize()
            ' The text is centred in the bounds, e.g. width 400 and text width 100 give a left
            ' edge of X + 150; the same is done vertically.
            Dim l_Left As Integer = e.Bounds.X + (e.Bounds.Width - l_TextSize.Width) \ 2
            Dim l_Top As Integer = e.Bounds.Y + (e.Bounds.Height - l_TextSize.Height) \ 2
            Dim l_Rect As Rectangle = New Rectangle(New Point(l_Left, l_Top), l_TextSize)

            e.Appearance.DrawString(e.Cache, l_Text, l_Rect)

            ' Setting Handled stops the grid from drawing the empty area again over the text.
            e.Handled = True
        End If
    End Sub

    Private Sub OnGridView_ColumnPositionChanged(sender As Object, e As EventArgs) _
        Handles DXGridViewInputs.ColumnPositionChanged,
                DXGridViewOutputs.ColumnPositionChanged,
                DXGridViewStatisticFunctions.ColumnPositionChanged
        If (Not m_PreventEvents) Then
            ' The sender is cast to a GridColumn, and its visibility is stored on the matching
            ' ActiveFields entry by FieldName; a column without an entry is ignored.
            Dim l_Column As GridColumn = CType(sender, GridColumn)
            Dim l_Field As RiskFieldInfo = WindowConfiguration.ActiveFields.Item(l_Column.FieldName)
            If (l_Field IsNot Nothing) Then
                l_Field.Visible = l_Column.Visible
            End If
        End If
    End Sub

    Private Sub OnGridView_ColumnWidthChanged(sender As Object, e As ColumnEventArgs) _
        Handles DXGridViewInputs.ColumnWidthChanged,
                DXGridViewOutputs.ColumnWidthChanged,
                DXGridViewStatisticFunctions.ColumnWidthChanged
        ' Widths are written back even while m_PreventEvents is set, since this handler does not
        ' check that flag.
        Dim l_Field As RiskFieldInfo = WindowConfiguration.ActiveFields.Item(e.Column.FieldName)
        If (l_Field IsNot Nothing) Then
            l_Field.Width = e.Column.Width
        End If
    End Sub

    Private Sub OnGridView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) _
        Handles DXGridViewInputs.FocusedRowChanged,
                DXGridViewOutputs.FocusedRowChanged,
                DXGridViewStatisticFunctions.FocusedRowChanged
        Dim gv As GridView = CType(sender, GridView)
        ' An invalid handle, such as when no row is focused, disables Filter and Explore; a valid
        ' handle raises the focused result and sets both flags from the row type.
        If gv.IsValidRowHandle(e.FocusedRowHandle) Then
            Dim rowIndex As Integer
            Dim simResult As SimulatedResultReference
            Select Case WindowConfiguration.DisplayMode
                Case ResultsSummaryWindowDisplayMode.Inputs
                    ' In the full result index all output results come first, so an inputs row is
                    ' offset by NumOutputs × NumCompletedSimulations; with 3 outputs and 100
                    ' simulations, data-source row 0 becomes index 300.
                    rowIndex = gv.GetDataSourceRowIndex(e.FocusedRowHandle) + Context.SimulationResults.NumOutputs * Context.SimulationResults.NumCompletedSimulations
                    simResult = Utilities.GetSimulationResultReferenceByFullIndex(Context.SimulationResults, rowIndex, -1)
                Case ResultsSummaryWindowDisplayMode.Outputs
                    rowIndex = gv.GetDataSourceRowIndex(e.FocusedRowHandle)
                    simResult = Utilities.GetSimulationResultReferenceByFullIndex(Context.SimulationResults, rowIndex, -1)
                Case ResultsSummaryWindowDisplayMode.StatisticFunctions
                    rowIndex = gv.GetDataSourceRowIndex(e.FocusedRowHandle)
                    ' Statistic function rows are resolved with the second lookup, so their
                    ' indices are not shifted.
                    simResult = Utilities.GetSimulationResultReferenceByFullIndex2(Context.SimulationResults, rowIndex, -1)
            End Select
            ' If DisplayMode matches none of the three cases, simResult is still Nothing when the
            ' event is raised.
            RaiseEvent FocusResultChanged(simResult)
            '*3607-15431: Properly enable/disable right-click commands when a row group is selected
            Dim DataRowEnabled As Boolean = Not gv.IsGroupRow(e.FocusedRowHandle)
            WindowConfiguration.FilterEnabled = DataRowEnabled
            WindowConfiguration.ExploreEnabled = DataRowEnabled
        Else
            WindowConfiguration.FilterEnabled = False
            WindowConfiguration.ExploreEnabled = False
        End If
        ' The window state is refreshed on every focus change so the command states follow the new
        ' Filter and Explore flags.
        MyBase.UpdateWindowState()
    End Sub

    Private Sub OnGridView_RowCountChanged(sender As Object, e As EventArgs) _
        Handles DXGridViewInputs.RowCountChanged,
                DXGridViewOutputs.RowCountChanged,
                DXGridViewStatisticFunctions.RowCountChanged
        If (Not m_PreventEvents) Then
            Dim gv As GridView = CType(sender, GridView)

            ' The tab caption is based on the configured display mode, not on which grid raised
            ' the event.
            Dim dm As ResultsSummaryWindowDisplayMode = WindowConfiguration.DisplayMode
            Dim ttlcount As Integer = GetTotalCountByDisplayMode(dm)
            ' DataRowCount counts only rows that pass the current filter, so the caption can show
            ' filtered and total counts.
            Dim filtercount As Integer = gv.DataRowCount

            UpdateTabCaption(dm, ttlcount, filtercount)
        End If
    End Sub

    Private Sub OnGridView_CalcRowHeight(sender As Object, e As RowHeightEventArgs) _
        Handles DXGridViewInputs.CalcRowHeight,
                DXGridViewOutputs.CalcRowHeight
        ' Only data rows (handle 0 or more) get the fixed height; the statistic functions view is
        ' not handled and keeps its default rows.
        If e.RowHandle >= 0 Then
            Dim view As GridView = CType(sender, GridView)
            ' The base height of 50 is scaled by the control's scale factor, e.g. a factor of 1.5
            ' gives rows 75 pixels high.
            e.RowHeight = CInt(CSng(view.GridControl.ScaleFactor.Height * 50))
        End If
    End Sub

    Private Sub DXGridViewOutputs_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) _
        Handles DXGridViewOutputs.RowCellStyle
        ' Only the convergence test status column is coloured, and only when it has a value.
        If e.Column IsNot Nothing AndAlso e.CellValue IsNot Nothing AndAlso e.Column.FieldName = "ConvergenceTestStatus" Then
            ' Selected cells keep the grid's selection colours; the tint is applied only to
            ' unselected cells.
            Dim useColorScheme As Boolean = Not CType(sender, GridView).IsCellSelected(e.RowHandle, e.Column)
            Dim CellTest As String = DirectCast(e.CellValue, String)
            Dim color0 As Color = Color.FromArgb(55, 55, 125)
            If useColorScheme Then
                Dim newColor As Color = Color.Empty
                Dim value As Double = Risk.MainUI.Utilities.GetUnformattedValue(e.CellValue.ToString)
                ' Text that does not parse to a number gets the base colour at full strength.
                If Double.IsNaN(value) Then
                    newColor = color0
                Else
                    Dim hue As Double = Double.NaN
                    Dim saturation As Double = Double.NaN
                    Dim luminosity As Double = Double.NaN
                    ColorUtil.ColorToHSV(color0, hue, saturation, luminosity)

                    ' The parsed value blends the base colour towards white: value 1 keeps the
                    ' base colour, value 0 gives zero saturation and luminosity 1, and value 0.5
                    ' halves the saturation and moves luminosity halfway to 1.
                    saturation = saturation * value
                    luminosity = 1 - (1 - luminosity) * value

                    newColor = ColorUtil.ColorFromHSV(hue, saturation, luminosity)
                End If
                e.Appearance.BackColor = newColor
                ' The text colour is chosen to contrast with the computed background so the value
                ' stays readable.
                e.Appearance.ForeColor = ColorUtil.TextConstrastColor(newColor)
            End If
        End If
    End Sub

    Private Sub OnGridView_MouseDown(sender As Object, e As MouseEventArgs) Handles DXGridViewInputs.MouseDown,
                                                                                    DXGridViewOutputs.MouseDown
        Dim gv = CType(sender, GridView)
        ' The stored hit is cleared on every press, so a drag can only start from the press that
        ' just happened.
        m_GridViewHitInfo = Nothing

        Dim hitInfo = gv.CalcHitInfo(New Point(e.X, e.Y))
        ' A drag candidate is stored only for a plain left click, with no modifier keys, on a data
        ' row's Graph column.
        If ((Control.ModifierKeys = System.Windows.Forms.Keys.None) And hitInfo.Column IsNot Nothing _
        AndAlso (e.Button = MouseButtons.Left And hitInfo.RowHandle >= 0 And hitInfo.Column.FieldName = "Graph")) Then
            m_GridViewHitInfo = hitInfo
        End If
    End Sub

    Private Sub OnGridView_MouseMove(sender As Object, e As MouseEventArgs) Handles DXGridViewInputs.MouseMove,
                                                                                    DXGridViewOutputs.MouseMove
        ' Each move with the left button held after such a press raises GraphDragStart.
        If (e.Button = MouseButtons.Left And m_GridViewHitInfo IsNot Nothing) Then
            RaiseEvent GraphDragStart()
        End If
    End Sub

    Private Sub OnGridView_EndSorting(sender As Object, e As EventArgs) _
            Handles DXGridViewInputs.EndSorting,
                DXGridViewOutputs.EndSorting,
                DXGridViewStatisticFunctions.EndSorting
        If (Not m_PreventEvents) Then
            ' Only the first sorted column is written back to the configuration.
            Dim gcol As GridColumn = CType(sender, GridView).SortedColumns.FirstOrDefault()
            If (gcol Is Nothing) Then
                Return
            End If

            Dim field = WindowConfiguration.ActiveFields(gcol.FieldName)
            If (field IsNot Nothing) Then
                ' All field sort orders are cleared before one is set, so the configuration holds
                ' at most one sorted field.
                WindowConfiguration.ActiveFields.ClearSorting()
                field.SortOrder = gcol.SortOrder
            End If
        End If
    End Sub

    Private Sub OnGridView_CustomRowFilter(sender As Object, e As RowFilterEventArgs) _
        Handles DXGridViewInputs.CustomRowFilter,
                DXGridViewOutputs.CustomRowFilter,
                DXGridViewStatisticFunctions.CustomRowFilter
        Dim gv = CType(sender, ColumnView)

        ' Check for single sim mode
        If DirectCast(WindowConfiguration, ResultWindowConfiguration).MultipleSimsEnabled Then
            Dim index = DirectCast(WindowConfiguration, ResultWindowConfiguration).MultipleSimsSelectedIndex
            ' A negative selected index means no single simulation is chosen, so every
            ' simulation's rows pass this check.
            If index >= 0 Then
                ' Rows are taken to cycle through the simulations in order, so the row index
                ' modulo NumSimulations gives its simulation; with 3 simulations, row 7 belongs to
                ' simulation 1.
                Dim simIndex = CType(e.ListSourceRow Mod WindowConfiguration.NumSimulations, Integer)
                If index <> simIndex Then
                    e.Visible = False
                    e.Handled = True
                    Return
                End If
            End If
        End If

        ' In the issues view a row is shown only if its Status collection has an item located in
        ' the risk table; a missing or non-collection status hides the row.
        If (IssuesViewEnabled) Then
            Dim issues = TryCast(gv.GetListSourceRowCellValue(e.ListSourceRow, "Status"), RiskTableStatusItemCollection)
            e.Visible = (issues IsNot Nothing AndAlso issues.HasItem(RiskTableStatusLocation.RiskTable))
            ' Outside the issues view Handled stays false, so the grid's own filter decides
            ' visibility.
            e.Handled = True
        End If
    End Sub

    Private Sub DXGridViewInputs_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles DXGridViewInputs.CustomColumnDisplayText
        ' Only Double cells are reformatted; other values keep the grid's default display text.
        If Not e.Value Is Nothing AndAlso e.Value.GetType Is GetType(Double) Then
            ' Uses the same NumOutputs × NumCompletedSimulations offset as focus handling so the
            ' right input result formats the cell.
            Dim simresult As SimulatedResult = Utilities.GetSimulationResultByFullIndex(Context.SimulationResults, e.ListSourceRowIndex + Context.SimulationResults.NumOutputs * Context.SimulationResults.NumCompletedSimulations, -1)
            If Not simresult Is Nothing Then
                Dim fltValue As Double = DirectCast(e.Value, Double)
                ' If no result is found for the row, the default display text is kept.
                e.DisplayText = GetSimResultFormattedValue(e.Column.FieldName, simresult, fltValue)
            End If
        End If
    End Sub

    Private Sub DXGridViewOutputs_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles DXGridViewOutputs.CustomColumnDisplayText
        If Not e.Value Is Nothing AndAlso e.Value.GetType Is GetType(Double) Then
            Dim simresult As SimulatedResult = Utilities.GetSimulationResultByFullIndex(Context.SimulationResults, e.ListSourceRowIndex, -1)
            If Not simresult Is Nothing Then
                Dim fltValue As Double = DirectCast(e.Value, Double)
                e.DisplayText = GetSimResultFormattedValue(e.Column.FieldName, simresult, fltValue)
            End If
        End If
    End Sub

    Private Sub DXGridViewStatisticFunctions_CustomColumnDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles DXGridViewStatisticFunctions.CustomColumnDisplayText
        If Not e.Value Is Nothing AndAlso e.Value.GetType Is GetType(Double) Then
            Dim simstat As SimulatedStatFunction = Utilities.GetSimulatedStatFunctionByFullIndex(Context.SimulationResults, e.ListSourceRowIndex, -1)
            ' Every Double column of a statistic function row shows the function's own
            ' FormattedValue, whichever column it is.
            If Not simstat Is Nothing Then e.DisplayText = simstat.FormattedValue
        End If
    End Sub

#End Region 'WinForms and developer express control events

#End Region 'Methods

End Class
