' Shows a statistics grid in which each row is one statistic field from the window configuration
' and each non-fixed column is one simulated result in one simulation. The grid is unbound:
' CustomUnboundColumnData computes every cell on demand, CustomColumnDisplayText formats it on
' screen, and the report export hooks give it spreadsheet number formats and images.
' UpdateWindowState rebuilds or resizes the grid from the configuration and then moves focus to
' the column of FocusedResult. m_PreventEvents stops that programmatic refocus from raising
' FocusedResultChanged. Menu, mouse and focus handlers do not act on requests themselves; they
' raise the interface events and leave the work to subscribers.
Imports Galvator
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls


Public Class DetailedStatisticsWindow
    Inherits ResultGridWindow
    Implements IDetailedStatisticsWindow
#Region " Member Variables "
    ''' <summary>
    ''' Set to True for the whole of UpdateWindowState. It makes nested calls to UpdateWindowState
    ''' return at once, and it makes DXGridViewStats_FocusedColumnChanged ignore the focus changes
    ''' the update makes itself.
    ''' </summary>
    Private m_PreventEvents As Boolean = False
    ''' <summary>
    ''' Holds the simulation filter applied by the last completed update. It starts at -1, the same
    ''' value that means "show every simulation", so the column visibility pass runs only when the
    ''' configured index differs from what the grid already shows.
    ''' </summary>
    Private m_OldMultipleSimsSelectedIndex As Integer = -1
    ''' <summary>
    ''' Set by MouseDown only for a plain left click on row handle 0 in a non-fixed column, and
    ''' cleared on every MouseDown. While it is set and the left button is held, MouseMove raises
    ''' GraphDragStart.
    ''' </summary>
    Private m_GridViewHitInfo As GridHitInfo
    ''' <summary>
    ''' True only while CopyData runs. The Graph row then returns no thumbnail, so the clipboard
    ''' receives empty cells instead of images.
    ''' </summary>
    Private m_CopyInProgress As Boolean = False
#End Region
#Region " Constructors "
    ''' <summary>
    ''' Builds the form without a RiskContext or window configuration; the members that use Context
    ''' or WindowConfiguration need the other constructor.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        InitializeComponent()
    End Sub
    Public Sub New(ByVal p_Context As RiskContext)
        ' The base stores this configuration instance, and the WindowConfiguration property later
        ' casts it back to DetailedStatisticsWindowConfiguration.
        MyBase.New(p_Context, New DetailedStatisticsWindowConfiguration())
        InitializeComponent()
        Text = Localizer.WindowCaption(Nothing, Nothing, Nothing, Nothing)
    End Sub
#End Region
#Region " Other Members "
    Public Overrides Sub UpdateWindowState() Implements IDetailedStatisticsWindow.UpdateWindowState
        ' The update is skipped when it is already running, which avoids re-entry from grid
        ' events, and while the grid view reports an asynchronous operation in progress.
        If Not m_PreventEvents AndAlso Not DXGridViewStats.IsAsyncInProgress Then
            Try
                m_PreventEvents = True
                MyBase.UpdateWindowState()
                ' The completed simulation count is the stride of the column layout: a result owns
                ' numSimulations adjacent columns, one for each simulation.
                Dim numSimulations As Integer = Context.SimulationResults.NumCompletedSimulations
                Dim multipleSimsSelectedIndex As Integer = Me.WindowConfiguration.MultipleSimsSelectedIndex
                Dim numGridRows As Integer = Me.WindowConfiguration.NumGridRows
                Dim numGridColumns As Integer = Me.WindowConfiguration.NumGridColumns
                Dim numPredefinedColumns As Integer = Me.WindowConfiguration.NumPredefinedGridColumns

                'Apply updated settings to the GridView
                With DXGridStats
                    Try
                        ' Column and row changes are batched between BeginInit and EndInit. The
                        ' Finally block ends the batch even when the update is cancelled.
                        .BeginInit()
                        ' A missing data source means this is the first update, so the unbound
                        ' columns are created from the group fields before anything else.
                        If .DataSource Is Nothing Then
                            ApplyCustomizationsToGridView(DXGridViewStats, WindowConfiguration.GroupFields)
                        End If

                        ' The TryCast result is used directly, so the data source must be an
                        ' UnboundSource at this point. Its row count is set to NumGridRows, and
                        ' the rows are mapped back to fields by GetGroupFieldByIndex.
                        TryCast(.DataSource, DevExpress.Data.UnboundSource).SetRowCount(numGridRows)
                        'If the number of columns has changed since the last update, refresh the grid.
                        If numGridColumns + numPredefinedColumns <> DXGridViewStats.Columns.Count Then
                            ' The grid expects result columns plus predefined columns. For
                            ' example, with NumGridColumns 6 and NumPredefinedGridColumns 2, a
                            ' grid with 8 columns is left alone and any other count triggers a
                            ' rebuild.
                            Utilities.UpdateGridColumns(DXGridViewStats, WindowConfiguration.GroupFields, numGridColumns, numGridRows, 4)
                        End If
                        'update the grid view to show/hide columns if necessary
                        If m_OldMultipleSimsSelectedIndex <> multipleSimsSelectedIndex Then
                            ' A negative index shows every result column, and OrElse then skips
                            ' the Mod. Otherwise only columns whose absolute index falls in that
                            ' simulation stay visible. For example, with 3 simulations and index
                            ' 1, the columns at absolute indexes 1, 4 and 7 are kept. Fixed
                            ' columns are never touched.
                            For Each column As GridColumn In DXGridViewStats.Columns
                                If column.Fixed = FixedStyle.None Then
                                    'until we nail down the issue where the absolute index gets messed up, do check
                                    ' localized to this function as follows...
                                    If multipleSimsSelectedIndex < 0 OrElse multipleSimsSelectedIndex = (column.AbsoluteIndex Mod numSimulations) Then
                                        ' Assigning a visible index both shows the column and
                                        ' places it after the predefined columns.
                                        column.VisibleIndex = column.AbsoluteIndex + numPredefinedColumns
                                    Else
                                        column.Visible = False
                                    End If
                                End If
                            Next
                        End If
                    Catch ex As OperationCanceledException
                        ' an error occured retreiving the data. We will assume that this is because the
                        'user decided to change the window size before the async query had completed.
                        'We will close the window.
                        BeginInvoke(New MethodInvoker(AddressOf Me.Close))
                        ' Close is posted with BeginInvoke so it runs after this method returns.
                        ' Exit Sub skips the focusing step, but EndInit and the reset of
                        ' m_PreventEvents still run in the Finally blocks.
                        Exit Sub
                    Finally
                        .EndInit()
                    End Try
                    ' The unbound values are re-queried only after EndInit, so they reflect the
                    ' new row count and column set.
                    .RefreshDataSource()
                End With

                'Configure the grid views
                With DXGridViewStats
                    ' The default focus is the first row in the statistic-name column. Inputs and
                    ' outputs then override the focused column below, while other reference types
                    ' keep this default.
                    .FocusedRowHandle = 0
                    .FocusedColumn = .Columns.ColumnByFieldName("StatName")
                    If FocusedResult.Type = SimulatedResultReferenceType.SimulatedOutput Then
                        ' Outputs come first, with the simulation index varying fastest. For
                        ' example, with 2 simulations, output item 3 in simulation 1 maps to
                        ' column 3*2+1 = 7.
                        Dim columnIndex As Integer = FocusedResult.ItemIndex * numSimulations + FocusedResult.SimIndex
                        .FocusedColumn = .Columns.Item(columnIndex)
                    ElseIf FocusedResult.Type = SimulatedResultReferenceType.SimulatedInput Then
                        ' Inputs follow all output columns. For example, with 4 outputs and 2
                        ' simulations, input item 1 in simulation 0 maps to 1*2+0+4*2 = 10.
                        Dim columnIndex As Integer = FocusedResult.ItemIndex * numSimulations + FocusedResult.SimIndex + Context.SimulationResults.NumOutputs * numSimulations
                        .FocusedColumn = .Columns.Item(columnIndex)
                    End If
                    ' The cells of the newly focused column are selected so that the selection
                    ' matches the focus.
                    DXGridUtil.SelectAllInColumn(DXGridViewStats, .FocusedColumn, False, False)
                    ' The Note field's warning icon goes on the first visible column; when the
                    ' grid has no visible column this step is skipped.
                    Dim col As GridColumn = .VisibleColumns.FirstOrDefault
                    If col IsNot Nothing Then
                        Utilities.DisplayWarningIconInGridColumn(col, WindowConfiguration.GroupFields.Note)
                    End If
                End With
                ' This line is reached only on a completed update, so a cancelled update leaves
                ' the old index in place and the visibility pass is retried next time.
                m_OldMultipleSimsSelectedIndex = multipleSimsSelectedIndex
            Finally
                ' The guard must be cleared even on exceptions; otherwise every later update and
                ' focus change would be ignored.
                m_PreventEvents = False
            End Try
        End If
    End Sub
    Protected Overrides Sub OnExportMenuShowing(ByVal p_Menu As DevExpress.XtraBars.BarItemLinkCollection)
        ' The base entries are kept and the window adds its own handlers. The two copy actions go
        ' straight to CopyData, while the three report actions go through the size check in
        ' GenerateReportRequest.
        MyBase.OnExportMenuShowing(p_Menu)
        Dim copyWithoutHeaders = Sub(sender As Object, e As EventArgs) CopyData(False)
        Dim copyWithHeaders = Sub(sender As Object, e As EventArgs) CopyData(True)
        Dim copyReport = Sub(sender As Object, e As EventArgs) GenerateReportRequest(ReportDestinationType.Copy)
        Dim wordReport = Sub(sender As Object, e As EventArgs) GenerateReportRequest(ReportDestinationType.Word)
        Dim worksheetReport = Sub(sender As Object, e As EventArgs) GenerateReportRequest(ReportDestinationType.Excel)
        MainUI.Utilities.ApplyDefaultsToExportMenu(Context, p_Menu, _
                                  copyWithoutHeaders, _
                                  copyWithHeaders, _
                                  copyReport, _
                                  wordReport, _
                                  worksheetReport, _
                                  2)
    End Sub
    ''' <summary>
    ''' Copies the visible grid to the clipboard, with or without column headers. Failures are
    ''' reported through the context instead of propagating to the menu.
    ''' </summary>
    Private Sub CopyData(ByVal p_IncludeHeaders As Boolean)
        Try
            ' The flag must be set before the copy so the Graph row supplies no thumbnails while
            ' the grid values are read.
            m_CopyInProgress = True
            ' Column captions and tooltips are refreshed first, so the copied headers match what
            ' the headers show.
            Utilities.ApplyCustomizationsToGridColumns(DXGridViewStats, True)
            DXGridUtil.CopyGridView(DXGridViewStats, p_IncludeHeaders, True, 100000, 16000, Nothing)
        Catch ex As Exception
            Context.DisplayAppException(ex, PalTable.Message(Context, PalTableMessage.ErrorMessageCopyToClipboard, Nothing, Nothing, Nothing), True)
        Finally
            m_CopyInProgress = False
            ' Once the flag is cleared, RefreshData requests the unbound values again so the Graph
            ' row gets its thumbnails back on screen.
            DXGridViewStats.RefreshData()
        End Try
    End Sub
    ''' <summary>
    ''' Limits each report destination by the number of visible grid columns: 16000 for the Excel
    ''' destination and 1000 for the others. Only a grid within the limit raises
    ''' GenerateReportRequested.
    ''' </summary>
    Private Sub GenerateReportRequest(ByVal p_ReportType As ReportDestinationType)
        Dim maxRows As Integer = If(p_ReportType = ReportDestinationType.Excel, 16000, 1000)
        'Check the size of the report. If it seems too big...
        If DXGridViewStats.VisibleColumns.Count > maxRows + 1 Then

            Dim message As String
            ' Each destination has its own message, with the limit formatted as "N0" (for example
            ' "16,000" in an English culture). Any destination not listed here throws instead of
            ' exporting unchecked.
            Select Case p_ReportType
                Case ReportDestinationType.Excel
                    message = RiskTable.Message(Context, RiskTableMessage.UnableToExportToExcel, maxRows.ToString("N0"), Nothing, Nothing)
                Case ReportDestinationType.Word
                    message = RiskTable.Message(Context, RiskTableMessage.UnableToPrintTable, maxRows.ToString("N0"), Nothing, Nothing)
                Case ReportDestinationType.Copy
                    message = RiskTable.Message(Context, RiskTableMessage.UnableToSaveAsPDF, maxRows.ToString("N0"), Nothing, Nothing)
                Case Else
                    Throw New ArgumentOutOfRangeException("ReportType")
            End Select

            'warn the user of the potential sizes.
            Context.DisplayFormMessage(Me, message, Nothing)
        Else
            RaiseEvent GenerateReportRequested(p_ReportType)
        End If
    End Sub
    ''' <summary>
    ''' Called with the report that a GenerateReportRequested subscriber prepares. Captions are
    ''' refreshed and this window's export hooks are attached before the grid is written, so graph
    ''' thumbnails become images and numbers get spreadsheet formats.
    ''' </summary>
    Public Sub GenerateReport(ByVal p_Report As Report) Implements IDetailedStatisticsWindow.GenerateReport
        Utilities.ApplyCustomizationsToGridColumns(DXGridViewStats, True)
        AddHandler p_Report.AfterAddRow, AddressOf OnDetailedStatistic_AfterAddRow
        AddHandler p_Report.CustomizeCell, AddressOf OnDetailedStatistic_CustomizeCell
        p_Report.GenerateGridReport(Context, Me, New GridView() {DXGridViewStats})
    End Sub
    Private ReadOnly Property WindowConfiguration() As DetailedStatisticsWindowConfiguration Implements IDetailedStatisticsWindow.WindowConfiguration
        Get
            ' DirectCast throws if the base holds a configuration of any other type than the one
            ' the context constructor creates.
            Return DirectCast(MyBase.WindowConfiguration, DetailedStatisticsWindowConfiguration)
        End Get
    End Property
    ''' <summary>
    ''' One-time setup of an empty grid view: apply the application defaults, then create one
    ''' unbound column per entry in p_Fields.
    ''' </summary>
    Private Sub ApplyCustomizationsToGridView(ByRef p_GridView As GridView, ByVal p_Fields As RiskFieldInfoCollection)
        With p_GridView
            MainUI.Utilities.ApplyGridViewDefaults(Context, p_GridView, False, False, True, True, True, True)
            .ViewCaption = p_Fields.Caption
            .OptionsFind.AllowFindPanel = False
            .LevelIndent = 0
            ' The control is forced to initialize before the columns are cleared, so the new
            ' columns are added to a view that is fully set up.
            .GridControl.ForceInitialize()
            .Columns.Clear()
            For Each fieldInfo As RiskFieldInfo In p_Fields
                ' Custom sort mode hands ordering to DXGridViewStats_CustomColumnSort, which keeps
                ' the statistic categories in configuration order.
                DXGridUtil.AddUnboundGridColumn(p_GridView, fieldInfo, False).SortMode = DevExpress.XtraGrid.ColumnSortMode.Custom
            Next
            ' Group rows show only the grouped value's display text, without the column caption.
            .GroupFormat = "{1}"
        End With
    End Sub
    ''' <summary>
    ''' Sets the header caption and tooltip of a result column, named with the "Col" prefix, from
    ''' the result found at its absolute index. It is called on every header paint, so captions
    ''' follow the current results. Other columns, and indexes with no result, are left unchanged.
    ''' </summary>
    Friend Sub ApplyCustomizationsToGridColumn(ByRef p_GridColumn As GridColumn, Optional ByRef p_InfoArgs As DevExpress.XtraGrid.Drawing.GridColumnInfoArgs = Nothing)
        If p_GridColumn.FieldName.StartsWith("Col") Then
            Dim result As SimulatedResult = Utilities.GetSimulationResultByFullIndex(Context.SimulationResults, p_GridColumn.AbsoluteIndex, -1)
            If result IsNot Nothing Then
                With p_GridColumn
                    ' Placeholder {0} is the line break, so the text has four lines: result name,
                    ' header-style description, workbook-qualified cell address and the formula.
                    Dim toolTipText As String = String.Format("{1}{0}{2}{0}{3}{0}{4}", _
                                           Environment.NewLine, _
                                           result.Name(True), _
                                           result.Description(SimResultDescriptionStyle.InputOutputTableHeader, True), _
                                           result.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook), _
                                           result.FormulaLocal)

                    .Caption = toolTipText
                    .ToolTip = toolTipText
                    ' Header drawing passes its info args, and only then are the result-specific
                    ' header defaults applied; GenerateReport and CopyData reach the columns
                    ' without them.
                    If p_InfoArgs IsNot Nothing Then
                        Utilities.ApplyDefaultsToGridColumnHeader(result, p_InfoArgs)
                    End If
                End With
            End If
        End If
    End Sub
    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        ' The base handling runs first, then the help topic for this window is shown.
        Context.DisplayHelp(HelpContext.DetailedStatisticsWindow)
    End Sub

    Protected Overrides Sub OnSimulationChanged(ByVal p_SimulationIndex As Integer)
        MyBase.OnSimulationChanged(p_SimulationIndex)
        ' The base handles the simulation switch first; subscribers then learn the new index
        ' through ActiveSimulationChanged.
        RaiseEvent ActiveSimulationChanged(p_SimulationIndex)
    End Sub
    ''' <summary>
    ''' Builds the Explore menu. The Distribution submenu is enabled only for a focused input or
    ''' output, and the Sensitivity submenu only for a focused output. The Scenario submenu also
    ''' needs the configuration to support scenario graphs. Each item only raises a display event.
    ''' </summary>
    Protected Overrides Sub OnExploreMenuShowing(ByVal p_Menu As BarItemLinkCollection)
        MyBase.OnExploreMenuShowing(p_Menu)
        'Mark all the cells in this column as selected, since the Explore submenu acts on all selected columns.
        DXGridUtil.SelectAllInColumn(DXGridViewStats, DXGridViewStats.FocusedColumn, True, False)

        ' The flag is true for both inputs and outputs, because distribution graphs apply to
        ' either, while the flag on the next line singles out outputs for the sensitivity and
        ' scenario submenus.
        Dim isFocusedAnInputOrOutput As Boolean = (FocusedResult.Type = SimulatedResultReferenceType.SimulatedInput Or FocusedResult.Type = SimulatedResultReferenceType.SimulatedOutput)
        Dim isFocusedAnOutput As Boolean = (FocusedResult.Type = SimulatedResultReferenceType.SimulatedOutput)

        ' Menu texts are looked up under the ResultGridWindow form, so this window shares the base
        ' window's Explore wording.
        Dim transFormat As FormLocalizer = New FormLocalizer(Context, Me, GetType(ResultGridWindow))

        'Header for the Grind Results part of the menu items.
        DXPopupMenuUtil.AddBarHeaderItem(p_Menu, _
                                     transFormat.MenuItemText("DXDropDownButtonExplore", "GraphSelectedResults", Nothing, Nothing, Nothing), _
                                     True, False, Nothing)

        'Submenu for Distribution formats.
        Dim distSubMenu As BarSubItem = DXPopupMenuUtil.AddBarSubMenu(p_Menu, _
            transFormat.SubmenuHeadingText("DXDropDownButtonExplore", "Distribution", Nothing, Nothing, Nothing), _
            isFocusedAnInputOrOutput, False, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(distSubMenu, _
            EnumText.DistDisplayFormat(Context, DistDisplayFormat.CumulativeDescending, True), _
            AddressOf DisplayCumulativeDescendingChart, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(distSubMenu, _
            EnumText.DistDisplayFormat(Context, DistDisplayFormat.CumulativeAscending, True), _
            AddressOf DisplayCumulativeAscendingChart, True, True, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(distSubMenu, _
            EnumText.DistDisplayFormat(Context, DistDisplayFormat.RelativeFrequency, True), _
            AddressOf DisplayFrequencyChart, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(distSubMenu, _
            EnumText.DistDisplayFormat(Context, DistDisplayFormat.Tornado, True), _
            AddressOf DisplayDistributionPercentileChart_Tornado, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(distSubMenu, _
            EnumText.DistDisplayFormat(Context, DistDisplayFormat.CumulativeOverlay, True), _
            AddressOf DisplayCumulativeOverlayChart, True, True, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(distSubMenu, _
            EnumText.DistDisplayFormat(Context, DistDisplayFormat.BoxPlot, True), _
            AddressOf DisplayBoxPlotChart, True, False, Nothing, Nothing)

        ' The overlay choices sit in a nested submenu inside the Distribution submenu, and each
        ' item raises a cumulative descending graph with a different secondary axis.
        Dim secondaryAxisOverlaySubMenu As BarSubItem = DXPopupMenuUtil.AddBarSubMenu(distSubMenu, _
            transFormat.SubmenuHeadingText("DXDropDownButtonExplore", "CumulativeOverlay", Nothing, Nothing, Nothing), _
            True, True, Nothing)

        'The options correspond to the axis sitting at the top of the overlay choices, and the ones down on the bottom.
        DXPopupMenuUtil.AddBarButtonItem(secondaryAxisOverlaySubMenu, _
                                         EnumText.DistSecondaryAxisOverlay(Context, DistSecondaryAxisOverlay.CumulativeAscending, True), _
                                         AddressOf DisplayDistributionPercentileChartCumulative_WithHighLow, True, False, Nothing, Nothing)

        DXPopupMenuUtil.AddBarButtonItem(secondaryAxisOverlaySubMenu, _
                                         EnumText.DistSecondaryAxisOverlay(Context, DistSecondaryAxisOverlay.CumulativeDescending, True), _
                                         AddressOf DisplayDistributionPercentileChartCumulative_WithLowHigh, True, False, Nothing, Nothing)

        'Submenu for Sensitivity Charts
        Dim sensitivitySubMenu As BarSubItem = DXPopupMenuUtil.AddBarSubMenu(p_Menu, _
            transFormat.SubmenuHeadingText("DXDropDownButtonExplore", "Sensitivity", Nothing, Nothing, Nothing), _
             isFocusedAnOutput, False, Nothing)
        ' Each tornado or spider item's handler raises DisplaySensitivityGraph with the graph type
        ' that matches its label's format.
        DXPopupMenuUtil.AddBarButtonItem(sensitivitySubMenu, _
            transFormat.MenuItemText("DXDropDownButtonExplore", "Tornado", _
            EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.CorrelationCoefficients, True), Nothing, Nothing), _
            AddressOf DisplaySensitivityChart_RankCorrelation, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(sensitivitySubMenu, _
            transFormat.MenuItemText("DXDropDownButtonExplore", "Tornado", _
            EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.ChangeInOutputStatistic, True), Nothing, Nothing), _
            AddressOf DisplaySensitivityChart_Criticality, True, False, Nothing, Nothing)

        ' Regression-mapped values, contribution to variance and spider items are enabled only
        ' when the window configuration reports support for them.
        DXPopupMenuUtil.AddBarButtonItem(sensitivitySubMenu, _
            transFormat.MenuItemText("DXDropDownButtonExplore", "Tornado", _
            EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.RegressionMappedValues, True), Nothing, Nothing), _
            AddressOf DisplaySensitivityChart_Regression, _
            WindowConfiguration.SupportsRegressionMappedValues, False, Nothing, Nothing)

        DXPopupMenuUtil.AddBarButtonItem(sensitivitySubMenu, _
            transFormat.MenuItemText("DXDropDownButtonExplore", "Tornado", _
            EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.RegressionCoefficients, True), Nothing, Nothing), _
            AddressOf DisplaySensitivityChart_PercentContributionToVariance, True, False, Nothing, Nothing)

        DXPopupMenuUtil.AddBarButtonItem(sensitivitySubMenu, _
            transFormat.MenuItemText("DXDropDownButtonExplore", "Tornado", _
            EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.ContributionToVariance, True), Nothing, Nothing), _
            AddressOf DisplaySensitivityChart_ContributionToVariance, _
            WindowConfiguration.SupportsContributionToVariance, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(sensitivitySubMenu, _
            transFormat.MenuItemText("DXDropDownButtonExplore", "Spider", _
            EnumText.SensitivityTornadoFormat(Context, SensitivityTornadoFormat.CorrelationCoefficients, False), Nothing, Nothing), _
            AddressOf DisplaySensitivityChart_Spider, _
           WindowConfiguration.SupportsSpiderGraphs, _
            True, Nothing, Nothing)

        'Submenu for Scenario Charts
        Dim scenarioSubMenu As BarSubItem = DXPopupMenuUtil.AddBarSubMenu(p_Menu, _
            transFormat.SubmenuHeadingText("DXDropDownButtonExplore", "Scenario", Nothing, Nothing, Nothing), _
            isFocusedAnOutput AndAlso WindowConfiguration.SupportsScenarioGraphs, False, Nothing)

        'get the named scenarios
        Dim scenarioSettings As New ScenarioSettings(Context, False)
        ' The position in the list is the index passed to DisplayScenarioGraph, while the label
        ' numbers the scenarios from 1, so the first scenario shows as 1 and raises 0.
        For Each scenario As ScenarioDefinition In scenarioSettings.Scenarios
            Dim index As Integer = scenarioSettings.Scenarios.IndexOf(scenario)
            Dim description As String = scenario.Description(Context, (index + 1), True)
            DXPopupMenuUtil.AddBarButtonItem(scenarioSubMenu, description, _
                                  Sub(sender As Object, e As ItemClickEventArgs)
                                      ' index is declared inside the loop body, so each lambda
                                      ' captures its own value instead of the last one.
                                      RaiseEvent DisplayScenarioGraph(index)
                                  End Sub, True, False, Nothing, Nothing)
        Next
    End Sub
    ''' <summary>
    ''' These parameterless handlers are accepted as menu callbacks through relaxed delegate
    ''' conversion. Each raises DisplayDistributionGraph with one display format, no secondary
    ''' overlay and False for the distribution overlay.
    ''' </summary>
    Private Sub DisplayCumulativeDescendingChart()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.CumulativeDescending, DistSecondaryAxisOverlay.None, False)
    End Sub
    Private Sub DisplayCumulativeAscendingChart()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.CumulativeAscending, DistSecondaryAxisOverlay.None, False)
    End Sub
    Private Sub DisplayFrequencyChart()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.RelativeFrequency, DistSecondaryAxisOverlay.None, False)
    End Sub
    Private Sub DisplayDistributionPercentileChart_Tornado()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.Tornado, DistSecondaryAxisOverlay.None, False)
    End Sub
    Private Sub DisplayCumulativeOverlayChart()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.CumulativeOverlay, DistSecondaryAxisOverlay.None, False)
    End Sub
    Private Sub DisplayBoxPlotChart()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.BoxPlot, DistSecondaryAxisOverlay.None, False)
    End Sub
    ''' <summary>
    ''' Keeps the cumulative descending main curve and adds a cumulative ascending secondary axis.
    ''' </summary>
    Private Sub DisplayDistributionPercentileChartCumulative_WithHighLow()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.CumulativeDescending, DistSecondaryAxisOverlay.CumulativeAscending, False)
    End Sub
    ''' <summary>
    ''' Here both the main curve and the secondary axis are cumulative descending.
    ''' </summary>
    Private Sub DisplayDistributionPercentileChartCumulative_WithLowHigh()
        RaiseEvent DisplayDistributionGraph(DistDisplayFormat.CumulativeDescending, DistSecondaryAxisOverlay.CumulativeDescending, False)
    End Sub
    ''' <summary>
    ''' The sensitivity handlers always pass False for the cumulative flag, so they differ only in
    ''' graph type.
    ''' </summary>
    Private Sub DisplaySensitivityChart_RankCorrelation()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoCorrelationCoefficients, False)
    End Sub
    Private Sub DisplaySensitivityChart_Criticality()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoChangeInOutputStatistic, False)
    End Sub
    Private Sub DisplaySensitivityChart_Regression()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoRegressionMappedValues, False)
    End Sub
    Private Sub DisplaySensitivityChart_PercentContributionToVariance()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoRegressionCoefficients, False)
    End Sub
    Private Sub DisplaySensitivityChart_ContributionToVariance()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.TornadoContributionToVariance, False)
    End Sub
    Private Sub DisplaySensitivityChart_Spider()
        RaiseEvent DisplaySensitivityGraph(SensitivityGraphType.SpiderChangeInOutputStatistic, False)
    End Sub
    Protected Overrides Sub OnFilterClick(ByVal p_IsChecked As Boolean)
        ' p_IsChecked goes only to the base; the dialog is raised after the focused column's cells
        ' are selected, because the filter acts on the selected columns.
        MyBase.OnFilterClick(p_IsChecked)
        'Mark all the cells in this column as selected, since the filter acts on all selected columns.
        DXGridUtil.SelectAllInColumn(DXGridViewStats, DXGridViewStats.FocusedColumn, True, False)
        RaiseEvent DisplayFilterDialog()
    End Sub
    Protected Overrides Sub OnSettingsMenuShowing(ByVal p_Menu As DXPopupMenu)
        MyBase.OnSettingsMenuShowing(p_Menu)
        ' The percentile item only raises DisplayPercentileDefaultsDialog; the dialog and the
        ' saving of preferences are left to subscribers.
        p_Menu.Items.Add(New DXMenuItem(Localizer.MenuItemText("DXDropDownButtonSettings", "PercentilePreferences", Nothing, Nothing, Nothing), _
            Sub(sender As Object, e As EventArgs)
                RaiseEvent DisplayPercentileDefaultsDialog()
            End Sub))
        ' The three check items behave as a choice group. Each is checked when the configured
        ' heading type equals its own, and clicking one only raises
        ' DefaultCategoriesOrRangesChanged without changing the configuration here.
        Dim defaultCategoriesOrRangesSubMenu As DXSubMenuItem = _
                DXPopupMenuUtil.AddSubMenu(p_Menu, Localizer.SubmenuHeadingText("DXDropDownButtonSettings", "DefaultCategoriesOrRanges", Nothing, Nothing, Nothing), True, False, Nothing)
        DXPopupMenuUtil.AddCheckMenuItem(defaultCategoriesOrRangesSubMenu, _
            Localizer.MenuItemText("DXDropDownButtonSettings", "RowHeading", Nothing, Nothing, Nothing), _
            Sub(sender As Object, e As EventArgs)
                RaiseEvent DefaultCategoriesOrRangesChanged(HeadingType.RowHeading)
            End Sub, _
                Me.WindowConfiguration.DefaultCategoriesOrRanges = HeadingType.RowHeading, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddCheckMenuItem(defaultCategoriesOrRangesSubMenu, _
            Localizer.MenuItemText("DXDropDownButtonSettings", "ColumnHeading", Nothing, Nothing, Nothing), _
            Sub(sender As Object, e As EventArgs)
                RaiseEvent DefaultCategoriesOrRangesChanged(HeadingType.ColumnHeading)
            End Sub, _
                Me.WindowConfiguration.DefaultCategoriesOrRanges = HeadingType.ColumnHeading, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddCheckMenuItem(defaultCategoriesOrRangesSubMenu, _
            Localizer.MenuItemText("DXDropDownButtonSettings", "UserDefined", Nothing, Nothing, Nothing), _
            Sub(sender As Object, e As EventArgs)
                RaiseEvent DefaultCategoriesOrRangesChanged(HeadingType.UserDefined)
            End Sub, _
                Me.WindowConfiguration.DefaultCategoriesOrRanges = HeadingType.UserDefined, True, False, Nothing, Nothing)
    End Sub
#End Region
#Region " Control Event Handlers "
    ''' <summary>
    ''' Records where a possible graph drag starts. The previous hit is cleared first, so a press
    ''' anywhere else cancels a pending drag.
    ''' </summary>
    Private Sub DXGridViewStats_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DXGridViewStats.MouseDown
        Dim view As GridView = DirectCast(sender, GridView)

        m_GridViewHitInfo = Nothing
        Dim hitInfo As GridHitInfo = view.CalcHitInfo(New Point(e.X, e.Y))
        ' The outer check ensures a column was hit, so the inner test can read Column.Fixed
        ' without a null check.
        If Control.ModifierKeys = 0 And hitInfo.Column IsNot Nothing Then
            If e.Button = Windows.Forms.MouseButtons.Left And hitInfo.RowHandle = 0 And hitInfo.Column.Fixed = FixedStyle.None Then
                m_GridViewHitInfo = hitInfo
            End If
        End If
    End Sub

    ''' <summary>
    ''' While a drag is armed and the left button is held, GraphDragStart is raised again on each
    ''' move until the next MouseDown clears the hit info. Otherwise the warning tooltip follows the
    ''' pointer.
    ''' </summary>
    Private Sub DXGridViewStats_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DXGridViewStats.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left And m_GridViewHitInfo IsNot Nothing Then
            RaiseEvent GraphDragStart()
        Else
            Dim view As GridView = DirectCast(sender, GridView)
            Dim hitInfo As GridHitInfo = view.CalcHitInfo(e.Location)
            Utilities.DisplayWarningTooltipInGridColumn(view, hitInfo, WindowConfiguration.GroupFields.Note)
        End If
    End Sub

    Private Sub DXGridViewStats_FocusedColumnChanged(ByVal sender As Object, ByVal e As FocusedColumnChangedEventArgs) Handles DXGridViewStats.FocusedColumnChanged
        ' Focus changes made by UpdateWindowState are ignored here, so only the user's moves are
        ' reported.
        If Not m_PreventEvents Then
            Dim newFocusedResult As SimulatedResultReference
            If e.FocusedColumn IsNot Nothing AndAlso e.FocusedColumn.Fixed = FixedStyle.None Then
                'This is a simresult.
                newFocusedResult = Utilities.GetSimulationResultReferenceByFullIndex(Context.SimulationResults, e.FocusedColumn.AbsoluteIndex, -1)
            Else
                'This is either a fixed column, the statistic name column, or none of the above.
                'We should look for a matching focused result in the same simulation.
                newFocusedResult = New SimulatedResultReference(SimulatedResultReferenceType.Unspecified, 0, FocusedResult.SimIndex)
            End If
            ' The event announces the new reference, but FocusedResult itself is not assigned
            ' here; that is left to subscribers.
            RaiseEvent FocusedResultChanged(newFocusedResult)
            ' Only the base update runs, so the grid is not rebuilt and focus is not moved again
            ' from inside a focus event.
            MyBase.UpdateWindowState()
        End If
    End Sub

    ''' <summary>
    ''' Supplies each unbound cell. The row index picks the statistic field, and the column's
    ''' absolute index picks the simulated result. Each case either sets e.Value and leaves, or sets
    ''' value, and a value still NaN at the end shows the error label.
    ''' </summary>
    Private Sub DXGridViewStats_CustomUnboundColumnData(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles DXGridViewStats.CustomUnboundColumnData
        If e.IsGetData AndAlso e.Column IsNot Nothing Then
            ' Rows map one-to-one to group fields through the source row index, which is the same
            ' lookup used by the style, height, editor and export handlers.
            Dim fieldInfo As RiskFieldInfo = WindowConfiguration.GetGroupFieldByIndex(e.ListSourceRowIndex)

            Select Case e.Column.FieldName
                ' The two caption columns need no simulated result, so they return before the
                ' result lookup.
                Case "StatCategory"
                    e.Value = fieldInfo.Parent.Caption()
                    Exit Sub
                Case "StatName"
                    e.Value = fieldInfo.Caption()
                    Exit Sub
            End Select

            Dim statName As String = fieldInfo.Name
            Dim simulationResult As SimulatedResult = Utilities.GetSimulationResultByFullIndex(Context.SimulationResults, e.Column.AbsoluteIndex, -1)
            Dim value As Double = Double.NaN
            Select Case statName
                Case "Graph"
                    ' During a copy the cell is left empty, so no image reaches the clipboard.
                    If m_CopyInProgress Then
                        Exit Sub
                    End If
                    Dim Scale As SizeF
                    Scale = e.Column.View.GridControl.ScaleFactor
                    ' The thumbnail height is 50 scaled by the vertical factor, for example 75
                    ' pixels at a factor of 1.5. DXGridViewStats_CalcRowHeight uses the same
                    ' value, so the image fills the row, and the width follows the column's
                    ' current width.
                    Dim defaultheight As Integer = CInt(Scale.Height * 50)
                    Dim thumbnailSize = New System.Drawing.Size(e.Column.VisibleWidth, defaultheight)
                    e.Value = simulationResult.StandardThumbnail(thumbnailSize, DT.Graphing.DistributionDisplayFormat.CumulativeAscending)
                    Exit Sub
                Case "Category"
                    Dim headingType As HeadingType = WindowConfiguration.DefaultCategoriesOrRanges
                    ' Outputs show their range name and inputs their category name, both under the
                    ' configured heading type.
                    e.Value = If(simulationResult.IsOutput, _
                        simulationResult.OutputRangeName(headingType), _
                        simulationResult.InputCategoryName(headingType))
                    Exit Sub
                Case "Minimum"
                    value = simulationResult.Statistics.Minimum
                Case "Maximum"
                    value = simulationResult.Statistics.Maximum
                Case "Mean"
                    value = simulationResult.Statistics.Mean
                Case "Mode"
                    value = simulationResult.Statistics.Mode
                Case "Median"
                    ' The median is read from the distribution at probability 0.5 rather than from
                    ' the statistics object.
                    value = simulationResult.PtoX(0.5)
                Case "StdDeviation"
                    value = simulationResult.Statistics.StandardDeviation
                Case "Variance"
                    value = simulationResult.Statistics.Variance
                Case "Skewness"
                    value = simulationResult.Statistics.Skewness
                Case "Kurtosis"
                    value = simulationResult.Statistics.Kurtosis
                Case "Errors"
                    ' Counts are stored as Double, so CustomColumnDisplayText formats them and the
                    ' export applies the "0" format.
                    value = simulationResult.Statistics.NumErrorValues
                Case "FilteredValues"
                    value = simulationResult.Statistics.NumFilteredValues
                Case "FilterMin"
                    ' Without a filter the cell stays empty; this differs from the error label
                    ' that a NaN value gets.
                    If simulationResult.Filter(True) Is Nothing Then
                        Exit Sub
                    End If
                    value = simulationResult.Filter(True).MinX
                Case "FilterMax"
                    If simulationResult.Filter(True) Is Nothing Then
                        Exit Sub
                    End If
                    value = simulationResult.Filter(True).MaxX
                Case "FilterType"
                    If simulationResult.Filter(True) Is Nothing Then
                        Exit Sub
                    End If
                    Select Case simulationResult.Filter(True).FilterType
                        ' None and Off both show the same "None" text, and any filter type not
                        ' listed leaves the cell empty.
                        Case FilterType.None, FilterType.Off
                            e.Value = Localizer.ControlText("DXGridStats_FilterTypeRow", "None", Nothing, Nothing, Nothing, Nothing)
                        Case FilterType.Standard
                            e.Value = Localizer.ControlText("DXGridStats_FilterTypeRow", "Standard", Nothing, Nothing, Nothing, Nothing)
                        Case FilterType.Iteration
                            e.Value = Localizer.ControlText("DXGridStats_FilterTypeRow", "Iteration", Nothing, Nothing, Nothing, Nothing)
                    End Select
                    Exit Sub
                Case Else
                    ' For percentile values, convert from text (which may be an integer-valued percentile) to double.
                    If IsNumeric(statName) Then
                        Dim pValue As Double = CDbl(statName)
                        If Not Double.IsNaN(pValue) Then
                            value = simulationResult.PtoX(If(Context.Preferences.CumulativeDescendingPercentiles, 1 - pValue, pValue))
                        End If
                    End If
            End Select

            If Double.IsNaN(value) Then
                e.Value = Context.CommonString(CommonString.ErrorValueLabelText, Nothing, Nothing, Nothing)
            Else
                e.Value = value
            End If
        End If
    End Sub

    Private Sub DXGridViewStats_CustomColumnDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles DXGridViewStats.CustomColumnDisplayText
        ' Only Double values in non-left-fixed columns are reformatted, so text, thumbnails and
        ' error labels keep their default display.
        If e.Column IsNot Nothing AndAlso e.Column.Fixed <> FixedStyle.Left AndAlso e.ListSourceRowIndex >= 0 AndAlso _
            e.Value IsNot Nothing AndAlso e.Value.GetType Is GetType(Double) Then

            Dim fieldInfo As RiskFieldInfo = WindowConfiguration.GetGroupFieldByIndex(e.ListSourceRowIndex)

            Dim result As SimulatedResult = Utilities.GetSimulationResultByFullIndex(Context.SimulationResults, e.Column.AbsoluteIndex, -1)
            ' Each result has its own number formatter, so one statistic row can show different
            ' precision in different columns.
            Dim numberFormatter As DistributionNumberFormatter = result.NumberFormatter
            Dim statName As String = fieldInfo.Name
            Dim value As Double = CDbl(e.Value)
            Select Case statName
                Case "Minimum"
                    e.DisplayText = numberFormatter.FormatStatistic(value, DistributionStatistic.Minimum, True)
                Case "Maximum"
                    e.DisplayText = numberFormatter.FormatStatistic(value, DistributionStatistic.Maximum, True)
                Case "Mean"
                    e.DisplayText = numberFormatter.FormatStatistic(value, DistributionStatistic.Mean, True)
                Case "Mode"
                    e.DisplayText = numberFormatter.FormatStatistic(value, DistributionStatistic.Mode, True)
                Case "Median"
                    e.DisplayText = numberFormatter.FormatStatistic(value, DistributionStatistic.Median, True)
                Case "StdDeviation"
                    e.DisplayText = numberFormatter.FormatStatistic(value, DistributionStatistic.StdDeviation, True)
                Case "Variance"
                    e.DisplayText = numberFormatter.FormatStatistic(value, DistributionStatistic.Variance, True)
                Case "Skewness"
                    e.DisplayText = numberFormatter.FormatStatistic(value, DistributionStatistic.Skewness, True)
                Case "Kurtosis"
                    e.DisplayText = numberFormatter.FormatStatistic(value, DistributionStatistic.Kurtosis, True)
                Case "Errors"
                    ' Counts use the "N0" format with group separators, so 1234 shows as "1,234"
                    ' in an English culture.
                    e.DisplayText = value.ToString("N0")
                Case "FilteredValues"
                    e.DisplayText = value.ToString("N0")
                Case "FilterMin", "FilterMax"
                    ' A Double appears in these rows only when the result has a filter, which is
                    ' why Filter(True) is read without a null check. Percentile filters show
                    ' percentile labels, and others show distributed values.
                    e.DisplayText = If(result.Filter(True).ValueType = FilterValueType.Percentile, _
                        FormatUtil.FormatPercentileLabel(value, False), _
                        numberFormatter.FormatDistributedValue(value, False, True))
                Case Else
                    ' value is already a Double, so this test passes for every remaining row, and
                    ' each percentile row gets the interim-percentile format.
                    If IsNumeric(value) Then
                        e.DisplayText = numberFormatter.FormatStatistic(value, DistributionStatistic.InterimPercentile, True)
                    End If
            End Select
        End If

    End Sub
    Private Sub DXGridViewStats_CustomDrawColumnHeader(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles DXGridViewStats.CustomDrawColumnHeader
        If e.Column IsNot Nothing Then
            ' Called on every header paint, which keeps the captions and tooltips in step with the
            ' current results.
            ApplyCustomizationsToGridColumn(e.Column, e.Info)
        End If
    End Sub
    Private Sub DXGridViewStats_CustomRowCellEdit(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs) Handles DXGridViewStats.CustomRowCellEdit
        ' Fixed columns and rows with negative handles, such as group rows, keep their default
        ' editor.
        If e.Column.Fixed <> FixedStyle.None Or e.RowHandle < 0 Then
            Exit Sub
        End If
        'Make sure that this category / name combo has a graph.
        Dim view As GridView = DirectCast(sender, GridView)
        Dim sourceIndex As Integer = view.GetDataSourceRowIndex(e.RowHandle)
        Dim fieldInfo As RiskFieldInfo = WindowConfiguration.GetGroupFieldByIndex(sourceIndex)
        Dim statName As String = fieldInfo.Name
        If statName = "Graph" Then
            ' A new picture editor is created for each Graph cell; Clip shows the thumbnail at its
            ' own size without stretching.
            Dim repo As RepositoryItemPictureEdit = New RepositoryItemPictureEdit
            repo.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Clip
            e.RepositoryItem = repo
        End If

    End Sub
    Private Sub DXGridViewStats_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles DXGridViewStats.RowCellStyle
        ' Fixed columns and rows with negative handles keep their own alignment, so this styling
        ' applies only to result cells.
        If e.Column.Fixed <> FixedStyle.None Or e.RowHandle < 0 Then
            Exit Sub
        End If

        Dim view As GridView = DirectCast(sender, GridView)
        Dim sourceIndex As Integer = view.GetDataSourceRowIndex(e.RowHandle)
        Dim fieldInfo As RiskFieldInfo = WindowConfiguration.GetGroupFieldByIndex(sourceIndex)
        Dim statName As String = fieldInfo.Name
        ' Thumbnails are centred, while all other result values are right-aligned so the numbers
        ' line up.
        If statName = "Graph" Then
            'Make sure that this category / name combo has a graph.
            e.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Else
            e.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        End If

    End Sub

    ''' <summary>
    ''' Only the Graph row changes height, to 50 scaled by the vertical factor, the same height as
    ''' the thumbnails; other rows keep the default.
    ''' </summary>
    Private Sub DXGridViewStats_CalcRowHeight(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowHeightEventArgs) Handles DXGridViewStats.CalcRowHeight
        If e.RowHandle < 0 Then
            Exit Sub
        End If

        Dim view As GridView = DirectCast(sender, GridView)
        Dim sourceIndex As Integer = view.GetDataSourceRowIndex(e.RowHandle)
        Dim fieldInfo As RiskFieldInfo = WindowConfiguration.GetGroupFieldByIndex(sourceIndex)
        Dim statName As String = fieldInfo.Name
        If statName = "Graph" Then
            'Make sure that this category / name combo has a graph.
            Dim Scale As SizeF
            Scale = view.GridControl.ScaleFactor
            Dim defaultheight As Integer = CInt(Scale.Height * 50)
            e.RowHeight = defaultheight
        End If
    End Sub

    Private Sub DXGridViewStats_CustomDrawGroupRow(ByVal sender As Object, ByVal e As RowObjectCustomDrawEventArgs) Handles DXGridViewStats.CustomDrawGroupRow
    End Sub

    Private Sub DXGridViewStats_CustomColumnSort(ByVal sender As Object, ByVal e As CustomColumnSortEventArgs) Handles DXGridViewStats.CustomColumnSort
        ' Sorting category cells by source row index keeps rows in configuration order, so each
        ' category's rows stay together. Other columns leave Handled False and get the default
        ' comparison.
        If e.Column.FieldName = "StatCategory" Then
            'Structure the sort such that groups remain adjacent to one another.
            e.Result = Comparer.Default.Compare(e.ListSourceRowIndex1, e.ListSourceRowIndex2)
            e.Handled = True
        End If
    End Sub

    Private Sub DXGridViewStats_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DXGridViewStats.MouseUp
        Dim view As GridView = DirectCast(sender, GridView)

        Dim hitInfo As GridHitInfo = view.CalcHitInfo(e.Location)
        ' A click on a column's filter button selects that column's cells and raises
        ' DisplayFilterDialog. Marking the mouse args handled stops the grid from opening its own
        ' filter popup.
        If hitInfo.HitTest = GridHitTest.ColumnFilterButton Then
            ' select cells associated with this column before showing filter dialog
            DXGridUtil.SelectAllInColumn(view, hitInfo.Column, True, False)
            RaiseEvent DisplayFilterDialog()
            DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Export hook attached by GenerateReport. For the Graph row it inserts each Bitmap thumbnail
    ''' as an image, in the column's visible position and one row above e.DocumentRow.
    ''' OnDetailedStatistic_CustomizeCell clears the cell text for that row.
    ''' </summary>
    Private Sub OnDetailedStatistic_AfterAddRow(ByVal p_View As GridView, ByVal e As DevExpress.Export.AfterAddRowEventArgs)
        Dim sourceIndex As Integer
        If p_View.IsDataRow(e.RowHandle) Then
            sourceIndex = p_View.GetDataSourceRowIndex(e.RowHandle)
            If WindowConfiguration.GetGroupFieldByIndex(sourceIndex).Name = "Graph" Then
                For Each column As GridColumn In p_View.VisibleColumns
                    ' Only Object-typed unbound columns can hold thumbnails, and the exact type
                    ' test skips any image that is not a Bitmap.
                    If column.UnboundType = DevExpress.Data.UnboundColumnType.Object Then
                        Dim cellValue As Object = p_View.GetRowCellValue(e.RowHandle, column)
                        If cellValue IsNot Nothing AndAlso cellValue.GetType Is GetType(System.Drawing.Bitmap) Then
                            Dim thumbnail As System.Drawing.Image = DirectCast(cellValue, System.Drawing.Image)
                            e.ExportContext.InsertImage(thumbnail, New DevExpress.Export.Xl.XlCellRange(New DevExpress.Export.Xl.XlCellPosition(column.VisibleIndex, e.DocumentRow - 1)))
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Export hook that sets spreadsheet number formats for Double result cells and blanks the
    ''' Graph cells. It writes percentile row headings as numbers with a percentile format. Cells
    ''' outside the data area, and empty values, are left untouched.
    ''' </summary>
    Private Sub OnDetailedStatistic_CustomizeCell(ByVal p_View As GridView, ByVal e As DevExpress.Export.CustomizeCellEventArgs)
        If e.AreaType = DevExpress.Export.SheetAreaType.DataArea AndAlso e.Value IsNot Nothing Then
            Dim sourceIndex As Integer = e.DataSourceRowIndex
            Dim statName As String = WindowConfiguration.GetGroupFieldByIndex(sourceIndex).Name
            If e.ColumnFieldName.StartsWith("Col") Then
                If e.Value.GetType Is GetType(Double) Then
                    Dim column As GridColumn = p_View.Columns.ColumnByFieldName(e.ColumnFieldName)
                    Dim result As SimulatedResult = Utilities.GetSimulationResultByFullIndex(Context.SimulationResults, column.AbsoluteIndex, -1)
                    Dim numberFormatter As DistributionNumberFormatter = result.NumberFormatter
                    Dim value As Double = DirectCast(e.Value, Double)
                    ' "General" is kept when no case matches, but every Double reaching the Case
                    ' Else gets the interim-percentile format because IsNumeric is always true for
                    ' it.
                    Dim numberFormat As String = "General"
                    Select Case statName
                        Case "Minimum"
                            numberFormat = numberFormatter.ExcelNumberFormatEquivalent(value, DistributionStatistic.Minimum)
                        Case "Maximum"
                            numberFormat = numberFormatter.ExcelNumberFormatEquivalent(value, DistributionStatistic.Maximum)
                        Case "Mean"
                            numberFormat = numberFormatter.ExcelNumberFormatEquivalent(value, DistributionStatistic.Mean)
                        Case "Mode"
                            numberFormat = numberFormatter.ExcelNumberFormatEquivalent(value, DistributionStatistic.Mode)
                        Case "Median"
                            numberFormat = numberFormatter.ExcelNumberFormatEquivalent(value, DistributionStatistic.Median)
                        Case "StdDeviation"
                            numberFormat = numberFormatter.ExcelNumberFormatEquivalent(value, DistributionStatistic.StdDeviation)
                        Case "Variance"
                            numberFormat = numberFormatter.ExcelNumberFormatEquivalent(value, DistributionStatistic.Variance)
                        Case "Skewness"
                            numberFormat = numberFormatter.ExcelNumberFormatEquivalent(value, DistributionStatistic.Skewness)
                        Case "Kurtosis"
                            numberFormat = numberFormatter.ExcelNumberFormatEquivalent(value, DistributionStatistic.Kurtosis)
                        Case "Errors"
                            numberFormat = "0"
                        Case "FilteredValues"
                            numberFormat = "0"
                        Case "FilterMin", "FilterMax"
                            ' Percentile filters export as "0.00%", so 0.25 shows as 25.00%; other
                            ' filters use the distribution's interim-percentile format.
                            numberFormat = If(result.Filter(True).ValueType = FilterValueType.Percentile, _
                                "0.00%", _
                                numberFormatter.ExcelNumberFormatEquivalent(value, DistributionStatistic.InterimPercentile))
                        Case Else
                            If IsNumeric(value) Then
                                numberFormat = numberFormatter.ExcelNumberFormatEquivalent(value, DistributionStatistic.InterimPercentile)
                            End If
                    End Select
                    e.Formatting.NumberFormat = numberFormat
                    ' Handled tells the exporter to use this format instead of deriving one from
                    ' the grid display text.
                    e.Handled = True
                    Exit Sub
                End If
                ' Reached only for non-Double values. The Graph cell is blanked because
                ' AfterAddRow places the thumbnail image there instead.
                If statName = "Graph" Then
                    e.Value = Nothing
                    e.Handled = True
                    Exit Sub
                End If
            ElseIf e.ColumnFieldName.StartsWith("StatName") AndAlso IsNumeric(statName) Then
                Dim percentile As Double = CDbl(statName)
                If Not Double.IsNaN(percentile) Then
                    e.Formatting.FormatString = DT.XLUtil.Utilities.DefinePercentileXLFormat(percentile, Context.Preferences.CumulativeDescendingPercentiles)
                    e.Value = percentile
                    e.Handled = True
                End If
            End If
        End If
    End Sub
#End Region

#Region "Interface Implementation"


    ''' <summary>
    ''' The window raises these events from its menus, mouse handlers and focus handlers instead of
    ''' carrying out the requests itself.
    ''' </summary>
    Event DisplayPercentileDefaultsDialog() Implements IDetailedStatisticsWindow.DisplayPercentileDefaultsDialog

    Event DisplayFilterDialog() Implements IDetailedStatisticsWindow.DisplayFilterDialog

    Event ActiveSimulationChanged(ByVal p_SimulationIndex As Integer) Implements IDetailedStatisticsWindow.ActiveSimulationChanged

    Public Event FocusedResultChanged(ByVal p_FocusedResult As SimulatedResultReference) Implements IDetailedStatisticsWindow.FocusedResultChanged

    ''' <summary>
    ''' Raised only by GenerateReportRequest, and only after the visible column count passes its
    ''' destination's limit.
    ''' </summary>
    Event GenerateReportRequested(ByVal p_ReportDestinationType As ReportDestinationType) Implements IDetailedStatisticsWindow.GenerateReportRequested

    ''' <summary>
    ''' Raised on each mouse move while a plain left press on row handle 0 of a result column is
    ''' held.
    ''' </summary>
    Public Event GraphDragStart() Implements IDetailedStatisticsWindow.GraphDragStart

    ''' <summary>
    ''' Every call in this window passes False for p_ShowDistributionOverlay.
    ''' </summary>
    Event DisplayDistributionGraph(ByVal p_DisplayFormat As DistDisplayFormat, ByVal p_SecondaryAxisOverlay As DistSecondaryAxisOverlay, ByVal p_ShowDistributionOverlay As Boolean) Implements IDetailedStatisticsWindow.DisplayDistributionGraph

    Event DisplaySensitivityGraph(ByVal p_GraphType As SensitivityGraphType, ByVal p_IsCumulative As Boolean) Implements IDetailedStatisticsWindow.DisplaySensitivityGraph

    Event DisplayScenarioGraph(ByVal p_ScenarioIndex As Integer) Implements IDetailedStatisticsWindow.DisplayScenarioGraph

    ''' <summary>
    ''' Set from outside the window. UpdateWindowState, the Explore menu and FocusedColumnChanged
    ''' read it; FocusedColumnChanged raises FocusedResultChanged without assigning it.
    ''' </summary>
    Public Property FocusedResult() As Risk.Main.SimulatedResultReference Implements Risk.MainUI.IDetailedStatisticsWindow.FocusedResult

    Public Event DefaultCategoriesOrRangesChanged(ByVal p_HeadingType As Main.HeadingType) Implements MainUI.IDetailedStatisticsWindow.DefaultCategoriesOrRangesChanged
#End Region

End Class
