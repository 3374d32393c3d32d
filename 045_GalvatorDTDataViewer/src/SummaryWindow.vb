' Hosts a data viewer window that shows one data set in six views: a summary grid of per-variable
' statistics with histogram thumbnails, a correlation matrix of thumbnail graphs, and overlay,
' trend, box-whisker and letter-value graphs. m_DisplayMode picks the view, and each view button
' leads into UpdateWindow, which builds or refreshes that view's control and syncs visibility and
' button states while m_PreventEvents is set. Graphs and their data sources are built on the first
' visit to a view and rebuilt only when a dirty flag or a cleared data source calls for it. Work
' the window does not do itself (defaults, graph preferences, help, reports, dragging graphs out,
' charting in Excel) is raised as ISummaryWindow events for the host. On closing, each graph that
' was created is serialized into m_Settings, and a graph that still matches a freshly made default
' is stored as an empty string.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel


Public Class SummaryWindow
   Implements ISummaryWindow

   ''' <summary>
   ''' These events are Private and reachable only through ISummaryWindow, so a host must subscribe
   ''' through the interface. RequestDefaultSettings passes a string the handler may fill.
   ''' ApplyPreferencesToGraph lets the host format a newly made graph before it is used or
   ''' serialized.
   ''' </summary>
   Private Event ApplicationDefaultsChanged As ISummaryWindow.PersistDefaultSettingsEventHandler Implements ISummaryWindow.PersistDefaultSettings
   Private Event RequestDefaultSettings As ISummaryWindow.RequestDefaultSettingsEventHandler Implements ISummaryWindow.RequestDefaultSettings
   Private Event ApplyPreferencesToGraph As ISummaryWindow.ApplyPreferencesToGraphEventHandler Implements ISummaryWindow.ApplyPreferencesToGraph
   Private Event GraphDragOccurred As ISummaryWindow.GraphDragOccurredEventHandler Implements ISummaryWindow.GraphDragOccurred
   Private Event DisplayHelp As ISummaryWindow.DisplayHelpEventHandler Implements ISummaryWindow.DisplayHelp
   Private Event DisplaySummaryColumnConfigurationDialogHelp As ISummaryWindow.DisplaySummaryColumnConfigurationDialogHelpEventHandler Implements ISummaryWindow.DisplaySummaryColumnConfigurationDialogHelp
   Private Event SummaryViewReportRequested As ISummaryWindow.SummaryViewReportRequestedEventHandler Implements ISummaryWindow.SummaryViewReportRequested
   Private Event ChartInExcel As ISummaryWindow.ChartInExcelEventHandler Implements ISummaryWindow.ChartInExcel

   ''' <summary>
   ''' Delegates to m_Settings, so it is valid only until FormClosing disposes m_Settings and sets
   ''' it to Nothing. Every grid and graph handler below reaches the data through this property.
   ''' </summary>
   Private Property DataSet() As DataSet
   	Get
   		Return m_Settings.DataSet
   	End Get
   	Set(ByVal value As DataSet)
   		m_Settings.DataSet = value
   	End Set
   End Property

   ''' <summary>
   ''' Exposes the shared graph host control. UpdateWindow swaps its Graph between the overlay,
   ''' trend, box-whisker and letter-value graphs, so its content depends on the current view.
   ''' </summary>
   Public ReadOnly Property GraphControl() As GraphControl Implements ISummaryWindow.GraphControl
   	Get
   		Return GraphCtrl
   	End Get
   End Property

   ''' <summary>
   ''' Sets up every view's control to fill the window and makes the summary grid the starting view.
   ''' It ends with UpdateWindow, so the grid is built and shown before the form first appears.
   ''' </summary>
   Public Sub New(ByVal p_Context As AddinContext, ByVal p_Settings As Settings, ByVal p_UseCumulativeDescendingPercentiles As Boolean)
   	MyBase.New(p_Context)
   	' The thumbnail cache is created before InitializeComponent.
   	' GridViewSummary_CustomUnboundColumnData skips the Graph column while this field is Nothing.
   	m_SummaryViewImageCache = New ImageCache(SUMMARYVIEW_IMAGE_CACHE_SIZE)
   	InitializeComponent()
   	' m_Settings must be set before UpdateWindow runs, because the DataSet property and the
   	' summary grid's field list both read it.
   	m_Settings = p_Settings
   	m_UseCumulativeDescendingPercentiles = p_UseCumulativeDescendingPercentiles
   	GridSummary.Dock = DockStyle.Fill
   	ImageGridCorrelation.Dock = DockStyle.Fill
   	GraphCtrl.Dock = DockStyle.Fill
   	m_DisplayMode = DataViewDisplayMode.SummaryView
   	' Marks the summary view as fully stale. UpdateSummaryView resets this to None once it has
   	' rebuilt the grid.
   	m_SummaryViewDirtyState = SummaryViewDirtyState.All
   	' Excel charting starts enabled. ViewButton_CheckChanged later turns it off only for the
   	' letter-value view.
   	GraphCtrl.ChartInExcelEnabled = True
   	Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
   	InitializeCheckButton(DXCheckButtonSummaryView, SVGButtonImage.DataSummary, Localizer.ControlToolTip(DXCheckButtonSummaryView, Nothing, Nothing, Nothing, Nothing))
   	InitializeCheckButton(DXCheckButtonCorrelationView, SVGButtonImage.CorrelationMatrix, Localizer.ControlToolTip(DXCheckButtonCorrelationView, Nothing, Nothing, Nothing, Nothing))
   	InitializeCheckButton(DXCheckButtonOverlayView, SVGButtonImage.OverlayGraph, Localizer.ControlToolTip(DXCheckButtonOverlayView, Nothing, Nothing, Nothing, Nothing))
   	InitializeCheckButton(DXCheckButtonTrendView, SVGButtonImage.TrendGraph, Localizer.ControlToolTip(DXCheckButtonTrendView, Nothing, Nothing, Nothing, Nothing))
   	InitializeCheckButton(DXCheckButtonBoxplotView, SVGButtonImage.BoxPlot, Localizer.ControlToolTip(DXCheckButtonBoxplotView, Nothing, Nothing, Nothing, Nothing))
   	InitializeCheckButton(DXCheckButtonLetterValueView, SVGButtonImage.LetterValuePlot, Localizer.ControlToolTip(DXCheckButtonLetterValueView, Nothing, Nothing, Nothing, Nothing))
   	InitializeStandardDropDownButton(DXDropDownButtonSettings, StandardDropDownButton.Settings, Nothing)
   	InitializeStandardDropDownButton(DXDropDownButtonExport, StandardDropDownButton.Export, Nothing)
   	DXGridUtil.RemoveIconsFromFindPanelPopups(GridSummary, BarManager)
   	' An empty string means no thumbnail template has been built yet. MakeDistributionGraph and
   	' MakeScatterGraph fill these on their first small-graph call and reuse them afterward.
   	m_DefaultSerializationHistogram = ""
   	m_DefaultSerializationScatter = ""
   	UpdateWindow()
   End Sub

   ''' <summary>
   ''' Saves state in a fixed order. Graph serializations go into m_Settings first, then the data
   ''' set serialization is written, and only then is m_Settings disposed. The serialization helpers
   ''' read m_Settings (OverlayGraphSerializationString reads OverlayGraphVariables), so disposing
   ''' it earlier would break them.
   ''' </summary>
   Private Sub DataViewerForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
   	If m_Settings IsNot Nothing Then
   		' Only graphs that were actually created, meaning their view was visited, are serialized.
   		' Settings for views that were never opened keep the values they were loaded with.
   		If m_OverlayGraph IsNot Nothing Then
   			m_Settings.OverlayGraphSerialization = OverlayGraphSerializationString()
   		End If
   		If m_TrendGraph IsNot Nothing Then
   			m_Settings.TrendGraphSerialization = TrendGraphSerializationString()
   		End If
   		If m_BoxWhiskerGraph IsNot Nothing Then
   			m_Settings.BoxplotSerialization = BoxPlotSerializationString()
   		End If
   		If m_LetterValueGraph IsNot Nothing Then
   			m_Settings.LetterValueSerialization = LetterValueSerializationString()
   		End If
   		m_Settings.WriteDataSetSerialization()
   	End If
   	' Dropping the cache makes later Graph-column requests from the grid skip image creation
   	' instead of touching a released cache.
   	m_SummaryViewImageCache = Nothing
   	If m_Settings IsNot Nothing Then
   		m_Settings.Dispose()
   		m_Settings = Nothing
   	End If
   End Sub

   ''' <summary>
   ''' The single refresh point for the window. It updates the current view's content, shows the
   ''' matching control, and re-syncs all view buttons. Button and menu handlers change
   ''' m_DisplayMode or dirty flags and then call this.
   ''' </summary>
   Public Sub UpdateWindow()
   	' Setting Checked on the view buttons below raises CheckedChanged. This flag makes
   	' ViewButton_CheckChanged ignore those events, so the handler does not call back into
   	' UpdateWindow. The Finally block clears the flag even when an update throws.
   	m_PreventEvents = True
   	Try
   		Select Case m_DisplayMode
   			Case DataViewDisplayMode.SummaryView
   				UpdateSummaryView()
   			Case DataViewDisplayMode.CorrelationView
   				UpdateCorrelationView()
   			Case DataViewDisplayMode.OverlayView
   				UpdateOverlayView()
   			Case DataViewDisplayMode.TrendView
   				UpdateTrendView()
   			Case DataViewDisplayMode.BoxplotView
   				UpdateBoxplotView()
   			Case DataViewDisplayMode.LetterValue
   				UpdateLetterValueView()
   		End Select
   		' The two grid controls and GraphCtrl share the same docked area, so exactly one of them
   		' should be visible for the current mode.
   		GridSummary.Visible = (m_DisplayMode = DataViewDisplayMode.SummaryView)
   		ImageGridCorrelation.Visible = (m_DisplayMode = DataViewDisplayMode.CorrelationView)
   		Select Case m_DisplayMode
   			Case DataViewDisplayMode.SummaryView, DataViewDisplayMode.CorrelationView
   				GraphCtrl.Graph = Nothing
   			Case DataViewDisplayMode.OverlayView
   				GraphCtrl.Graph = m_OverlayGraph
   			Case DataViewDisplayMode.TrendView
   				GraphCtrl.Graph = m_TrendGraph
   			Case DataViewDisplayMode.BoxplotView
   				GraphCtrl.Graph = m_BoxWhiskerGraph
   			Case DataViewDisplayMode.LetterValue
   				GraphCtrl.Graph = m_LetterValueGraph
   		End Select
   		' GraphCtrl is shown only when the current mode has supplied a graph. Summary and
   		' correlation modes clear it.
   		GraphCtrl.Visible = (GraphCtrl.Graph IsNot Nothing)
   		' The correlation view has no settings menu items (see
   		' DXDropButtonSettings_ShowDropDownControl), so the button is disabled there.
   		DXDropDownButtonSettings.Enabled = Not (m_DisplayMode = DataViewDisplayMode.CorrelationView)
   		' The correlation button is available only when the data set reports that its variables
   		' can be paired. The current mode is not checked here.
   		DXCheckButtonCorrelationView.Enabled = Me.DataSet.VariablesCanBePaired
   		' Re-asserting every button's Checked state makes them act like radio buttons. If the user
   		' clicks the button of the view already shown, it unchecks itself, the handler keeps the
   		' same mode, and this line checks it again.
   		DXCheckButtonSummaryView.Checked = (m_DisplayMode = DataViewDisplayMode.SummaryView)
   		DXCheckButtonCorrelationView.Checked = (m_DisplayMode = DataViewDisplayMode.CorrelationView)
   		DXCheckButtonOverlayView.Checked = (m_DisplayMode = DataViewDisplayMode.OverlayView)
   		DXCheckButtonTrendView.Checked = (m_DisplayMode = DataViewDisplayMode.TrendView)
   		DXCheckButtonBoxplotView.Checked = (m_DisplayMode = DataViewDisplayMode.BoxplotView)
   		DXCheckButtonLetterValueView.Checked = (m_DisplayMode = DataViewDisplayMode.LetterValue)
   		' A Static local keeps its value between calls on this window. The first call records a
   		' one-time display event, and later calls record a view event only when the mode has
   		' changed. For example, switching to TrendView sends "trendview".
   		Static lastDisplayMode As Nullable(Of DataViewDisplayMode) = Nothing
   		If Not lastDisplayMode.HasValue Then
   			Context.Telemetry?.RecordEvent_DataViewer_Display()
   		End If
   		If Not lastDisplayMode.HasValue OrElse m_DisplayMode <> lastDisplayMode Then
   			Context.Telemetry?.RecordEvent_DataViewer_View(m_DisplayMode.ToString().ToLower())
   		End If
   		lastDisplayMode = m_DisplayMode
   	Finally
   		m_PreventEvents = False
   	End Try
   End Sub

   Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)
   	RaiseEvent DisplayHelp()
   End Sub

   Protected Overrides Sub OnCloseClick(ByVal sender As Object, ByVal e As EventArgs)
   	Me.Close()
   End Sub

   ''' <summary>
   ''' Rebuilds the settings menu each time it opens, so its items match the current view. Graph
   ''' views get formatting and variable selection; the summary view gets column settings and a Find
   ''' toggle whose check mark reflects whether the find panel is visible.
   ''' </summary>
   Private Sub DXDropButtonSettings_ShowDropDownControl(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.ShowDropDownControlEventArgs) Handles DXDropDownButtonSettings.ShowDropDownControl
   	Dim menu As DXPopupMenu = DirectCast(DXDropDownButtonSettings.DropDownControl, DXPopupMenu)
   	menu.Items.Clear()
   	Select Case m_DisplayMode
   		Case DataViewDisplayMode.SummaryView
   			DXPopupMenuUtil.AddMenuItem(menu, Localizer.MenuItemText(DXDropDownButtonSettings, "TableSettings", Nothing, Nothing, Nothing), AddressOf SettingsMenu_ConfigureColumns, True, False, Nothing, Nothing)
   			DXPopupMenuUtil.AddCheckMenuItem(menu, Localizer.MenuItemText(DXDropDownButtonSettings, "Find", Nothing, Nothing, Nothing), AddressOf SettingsMenu_Find, GridViewSummary.IsFindPanelVisible, GridViewSummary.OptionsFind.AllowFindPanel, True, Nothing, Nothing)
   		Case DataViewDisplayMode.OverlayView, DataViewDisplayMode.TrendView, DataViewDisplayMode.BoxplotView, DataViewDisplayMode.LetterValue
   			DXPopupMenuUtil.AddMenuItem(menu, Localizer.MenuItemText(DXDropDownButtonSettings, "GraphFormattingOptions", Nothing, Nothing, Nothing), AddressOf SettingsMenu_ShowGraphOptionsDialog, True, False, Nothing, Nothing)
   			DXPopupMenuUtil.AddMenuItem(menu, Localizer.MenuItemText(DXDropDownButtonSettings, "SelectVariablesToGraph", Nothing, Nothing, Nothing), AddressOf SettingsMenu_SelectVariablesToGraph, True, False, Nothing, Nothing)
   	End Select
   End Sub

   Private Sub SettingsMenu_ConfigureColumns(ByVal sender As Object, ByVal e As EventArgs)
   	SummaryView_ChangeColumnConfiguration()
   End Sub

   ''' <summary>
   ''' Toggles the grid's find panel. The view is focused before the panel is shown so the panel
   ''' opens on the grid.
   ''' </summary>
   Private Sub SettingsMenu_Find(ByVal sender As Object, ByVal e As EventArgs)
   	With GridViewSummary
   		If .IsFindPanelVisible Then
   			.HideFindPanel()
   		Else
   			.Focus()
   			.ShowFindPanel()
   		End If
   	End With
   End Sub

   Private Sub SettingsMenu_ShowGraphOptionsDialog(ByVal sender As Object, ByVal e As EventArgs)
   	' Graph views always have a graph on GraphCtrl by this point, because UpdateWindow assigns it
   	' before the menu can open.
   	GraphCtrl.Graph.ShowOptionsDialog()
   End Sub

   ''' <summary>
   ''' Overlay has its own variable list and curve limit. Trend, box-whisker and letter-value views
   ''' share TrendAndBoxplotGraphVariables, so one dialog serves all three.
   ''' </summary>
   Private Sub SettingsMenu_SelectVariablesToGraph(ByVal sender As Object, ByVal e As EventArgs)
   	Select Case m_DisplayMode
   		Case DataViewDisplayMode.OverlayView
   			OverlayView_ChangeVariablesToGraph()
   		Case DataViewDisplayMode.TrendView, DataViewDisplayMode.BoxplotView, DataViewDisplayMode.LetterValue
   			TrendOrBoxPlotView_ChangeVariablesToGraph()
   	End Select
   End Sub

   ''' <summary>
   ''' Handles all six view buttons. The mode follows the sender whether the button was checked or
   ''' unchecked, and UpdateWindow then corrects every button's Checked state. Events raised while
   ''' UpdateWindow is running are ignored through m_PreventEvents.
   ''' </summary>
   Private Sub ViewButton_CheckChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXCheckButtonBoxplotView.CheckedChanged, DXCheckButtonTrendView.CheckedChanged, DXCheckButtonOverlayView.CheckedChanged, DXCheckButtonCorrelationView.CheckedChanged, DXCheckButtonSummaryView.CheckedChanged, DXCheckButtonLetterValueView.CheckedChanged
   	If Not m_PreventEvents Then
   		If sender Is DXCheckButtonSummaryView Then
   			m_DisplayMode = DataViewDisplayMode.SummaryView
   		End If
   		If sender Is DXCheckButtonCorrelationView Then
   			m_DisplayMode = DataViewDisplayMode.CorrelationView
   		End If
   		If sender Is DXCheckButtonOverlayView Then
   			m_DisplayMode = DataViewDisplayMode.OverlayView
   		End If
   		If sender Is DXCheckButtonTrendView Then
   			m_DisplayMode = DataViewDisplayMode.TrendView
   		End If
   		If sender Is DXCheckButtonBoxplotView Then
   			m_DisplayMode = DataViewDisplayMode.BoxplotView
   		End If
   		If sender Is DXCheckButtonLetterValueView Then
   			m_DisplayMode = DataViewDisplayMode.LetterValue
   		End If
   		' Excel charting is switched off only for the letter-value view. Every other mode turns it
   		' back on.
   		GraphControl.ChartInExcelEnabled = Not (m_DisplayMode = DataViewDisplayMode.LetterValue)
   		' Clearing the active control takes focus off the clicked button before the view changes.
   		Me.ActiveControl = Nothing
   		UpdateWindow()
   	End If
   End Sub

   ''' <summary>
   ''' Rebuilds the export menu each time it opens. The summary and correlation views add their own
   ''' items, and the graph views use GraphCtrl's standard export menu. A mode not listed throws
   ''' rather than showing an empty menu.
   ''' </summary>
   Private Sub DXDropDownButtonExport_ShowDropDownControl(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.ShowDropDownControlEventArgs) Handles DXDropDownButtonExport.ShowDropDownControl
   	Dim menu As DXPopupMenu = DirectCast(DXDropDownButtonExport.DropDownControl, DXPopupMenu)
   	menu.Items.Clear()
   	Select Case m_DisplayMode
   		Case DataViewDisplayMode.SummaryView
   			SummaryView_ConstructExportMenu(menu)
   		Case DataViewDisplayMode.CorrelationView
   			CorrelationView_ConstructExportMenu(menu)
   		Case DataViewDisplayMode.OverlayView
   			GraphCtrl.ConstructStandardExportMenu(menu, False)
   		Case DataViewDisplayMode.TrendView
   			GraphCtrl.ConstructStandardExportMenu(menu, False)
   		Case DataViewDisplayMode.BoxplotView
   			GraphCtrl.ConstructStandardExportMenu(menu, False)
   		Case DataViewDisplayMode.LetterValue
   			GraphCtrl.ConstructStandardExportMenu(menu, False)
   		Case Else
   			Throw New ArgumentOutOfRangeException(m_DisplayMode.ToString())
   	End Select
   End Sub

   ''' <summary>
   ''' Passes the graph currently on GraphCtrl to the host. Which graph that is depends on the view
   ''' UpdateWindow last showed.
   ''' </summary>
   Private Sub GraphCtrl_ChartInExcelRequest(ByVal sender As Object, ByVal e As EventArgs) Handles GraphCtrl.ChartInExcelRequest
   	RaiseEvent ChartInExcel(GraphCtrl.Graph)
   End Sub

   ''' <summary>
   ''' Builds a histogram for one variable in two steps. It first builds a template graph with a
   ''' single distribution curve, host preferences and the percentile direction, and serializes it.
   ''' It then creates the real graph from that string and binds curve 0 to the variable's data. For
   ''' grid thumbnails the template also hides legend, delimiters, markers, title, gridlines and
   ''' axis titles, and its string is cached, so preferences are applied once per window. Full-size
   ''' graphs rebuild the template on every call.
   ''' </summary>
   Private Function MakeDistributionGraph(ByVal p_Variable As DataVariable, ByVal p_SmallGraphForGridImage As Boolean) As DistributionGraph
   	Dim serialization As String = ""
   	If p_SmallGraphForGridImage Then
   		serialization = m_DefaultSerializationHistogram
   	End If
   	Dim histogram As DistributionGraph
   	Dim snapshot As Native.DataSnapshot
   	' An empty serialization means no cached thumbnail template exists, or this is a full-size
   	' graph, which always builds a fresh template.
   	If serialization = "" Then
   		Dim templateGraph As New DistributionGraph(GraphUsage.Normal, "", Context)
   		templateGraph.Curves.AddEx(CurveType.DistributionCurve, CurveClassification.Standard, Nothing, "", -1)
   		RaiseEvent ApplyPreferencesToGraph(templateGraph)
   		templateGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
   		If p_SmallGraphForGridImage Then
   			templateGraph.Legend.Visible = False
   			templateGraph.Delimiters.Visible = False
   			templateGraph.Markers.Visible = False
   			templateGraph.Title.Visible = False
   			templateGraph.XAxis.DisplayGridLines = False
   			templateGraph.XAxis.AutomaticTitleText = ""
   			templateGraph.XAxis.ForceHorizontalTickLabels = False
   			templateGraph.YAxis.DisplayGridLines = False
   			templateGraph.YAxis.DisplayAxis(True) = False
   			templateGraph.YAxis.AutomaticTitleText = ""
   		End If
   		serialization = templateGraph.SerializeToString()
   		If p_SmallGraphForGridImage Then
   			m_DefaultSerializationHistogram = serialization
   		End If
   		' The template exists only to produce the serialization string and is disposed straight
   		' away. The caller owns the returned graph and must dispose it.
   		templateGraph.Dispose()
   	End If
   	histogram = New DistributionGraph(GraphUsage.Normal, serialization, Context)
   	If Not p_SmallGraphForGridImage Then
   		histogram.Title.AutomaticMainText = p_Variable.Name
   	End If
   	snapshot = p_Variable.DataSnapshot
   	histogram.Curves(0).ChangeDataSource(New SimResultDataSource(snapshot), p_Variable.Name)
   	' Date scaling and the Excel number format are taken from the variable each time, because the
   	' cached template carries no per-variable state.
   	histogram.XAxis.DateScaling = snapshot.ValuesAreDates
   	histogram.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = p_Variable.ExcelNumberFormat
   	Return histogram
   End Function

   ''' <summary>
   ''' Builds the same two-step way as MakeDistributionGraph, using a scatter curve. The thumbnail
   ''' template also turns off the confidence ellipse. In the correlation grid, X is the column
   ''' variable and Y is the row variable.
   ''' </summary>
   Private Function MakeScatterGraph(ByVal p_DataVariableX As DataVariable, ByVal p_DataVariableY As DataVariable, ByVal p_SmallGraphForGridImage As Boolean) As ScatterGraph
   	Dim serialization As String = ""
   	If p_SmallGraphForGridImage Then
   		serialization = m_DefaultSerializationScatter
   	End If
   	Dim xValues, yValues As Double()
   	Dim points(,) As Double
   	Dim i As Integer
   	Dim newGraph As ScatterGraph
   	If serialization = "" Then
   		Dim templateGraph As New ScatterGraph(GraphUsage.Normal, "", Context)
   		templateGraph.Curves.AddEx(CurveType.ScatterCurve, CurveClassification.Scatter, Nothing, "", -1)
   		RaiseEvent ApplyPreferencesToGraph(templateGraph)
   		templateGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
   		If p_SmallGraphForGridImage Then
   			templateGraph.Legend.Visible = False
   			templateGraph.Delimiters.Visible = False
   			templateGraph.XAxis.DisplayGridLines = False
   			templateGraph.XAxis.ForceHorizontalTickLabels = False
   			templateGraph.YAxis.DisplayGridLines = False
   			templateGraph.YAxis.DisplayGridLines = False
   			templateGraph.ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.Off
   		End If
   		serialization = templateGraph.SerializeToString()
   		If p_SmallGraphForGridImage Then
   			m_DefaultSerializationScatter = serialization
   		End If
   		templateGraph.Dispose()
   	End If
   	xValues = p_DataVariableX.DataSnapshot.RawData(0, -1)
   	yValues = p_DataVariableY.DataSnapshot.RawData(0, -1)
   	' Packs the data into a 2-by-N array, with row 0 holding X and row 1 holding Y. N comes from
   	' the X data, so the Y array must be at least as long. For example, 3 samples give points(0,
   	' 0..2) = x and points(1, 0..2) = y.
   	points = New Double(1, xValues.Length - 1) {}
   	For i = 0 To xValues.Length - 1
   		points(0, i) = xValues(i)
   		points(1, i) = yValues(i)
   	Next
   	newGraph = New ScatterGraph(GraphUsage.Normal, serialization, Context)
   	newGraph.Curves(0).ChangeDataSource(New ScatterDataSource(points, p_DataVariableX.DataSnapshot.Statistics.StandardDeviation, p_DataVariableY.DataSnapshot.Statistics.StandardDeviation), Nothing)
   	newGraph.XAxis.DateScaling = p_DataVariableX.DataSnapshot.ValuesAreDates
   	newGraph.YAxis.DateScaling = p_DataVariableY.DataSnapshot.ValuesAreDates
   	newGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = p_DataVariableX.ExcelNumberFormat
   	newGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = p_DataVariableY.ExcelNumberFormat
   	If Not p_SmallGraphForGridImage Then
   		newGraph.XAxis.AutomaticTitleText = p_DataVariableX.Name
   		newGraph.YAxis.AutomaticTitleText = p_DataVariableY.Name
   		newGraph.Curves(0).InfoPanelXLabel = p_DataVariableX.Name
   		newGraph.Curves(0).InfoPanelYLabel = p_DataVariableY.Name
   	Else
   		' A thumbnail has no axis titles. Instead its description shows the correlation
   		' coefficient to three decimals with a leading "0" removed, so 0.857 is shown as ".857".
   		newGraph.Title.AutomaticDescriptionText = StringUtil.RemoveLeadingString(Me.DataSet.GetCorrelationCoefficient(p_DataVariableX.Index, p_DataVariableY.Index).ToString("N3"), "0")
   	End If
   	Return newGraph
   End Function

   ''' <summary>
   ''' Builds the grid's columns only the first time, when no data source is attached yet. On every
   ''' call it refreshes percentile captions and reorders columns from m_Settings.TableFields, all
   ''' inside Begin/EndDataUpdate so the grid repaints once.
   ''' </summary>
   Private Sub UpdateSummaryView()
   	With GridViewSummary
   		.BeginDataUpdate()
   		If .DataSource Is Nothing Then
   			ApplyCustomizationsToGridView(GridViewSummary, m_Settings.TableFields, Me.DataSet.Count)
   		End If
   		' Percentile captions are refreshed from settings on every update. The caption matters
   		' beyond display, because CustomUnboundColumnData and the report exporter parse the
   		' percentile value out of the column caption.
   		Dim p1Field As DataViewerSummaryFieldInfo = m_Settings.TableFields(DataViewerSummaryColumn.P1)
   		Dim p1Column As GridColumn = .Columns.ColumnByFieldName(p1Field.Name)
   		If p1Column IsNot Nothing Then
   			p1Column.Caption = p1Field.Caption
   		End If
   		Dim p2Field As DataViewerSummaryFieldInfo = m_Settings.TableFields(DataViewerSummaryColumn.P2)
   		Dim p2Column As GridColumn = .Columns.ColumnByFieldName(p2Field.Name)
   		If p2Column IsNot Nothing Then
   			p2Column.Caption = p2Field.Caption
   		End If
   		Dim visibleIndex As Integer = 0
   		' Visible, ungrouped fields are laid out in GroupIndex order at consecutive positions 0,
   		' 1, 2 and so on. When the target slot is past a column's current position, the column is
   		' hidden first, and setting VisibleIndex then shows it again at the target slot.
   		For Each field As DataViewerSummaryFieldInfo In m_Settings.TableFields.OrderBy(Function(x) x.GroupIndex)
   			Dim column As GridColumn = .Columns.ColumnByFieldName(field.Name)
   			If column IsNot Nothing Then
   				With column
   					DXGridUtil.UpdateUnboundGridColumnProperties(column, field)
   					If Not field.GroupEnabled AndAlso field.Visible Then
   						If visibleIndex > .VisibleIndex Then
   							.Visible = False
   						End If
   						.VisibleIndex = visibleIndex
   						visibleIndex += 1
   					End If
   				End With
   			End If
   		Next
   		' Best fit runs after every update, so column widths follow the refreshed content.
   		DXGridUtil.ApplyBestFit(GridViewSummary, GridBestFitMode.Fast, -1, "Name", 0, 300)
   		.EndDataUpdate()
   	End With
   	m_SummaryViewDirtyState = SummaryViewDirtyState.None
   End Sub

   ''' <summary>
   ''' Rebuilds all columns as unbound columns, one per field in p_Fields order. This order is why
   ''' ColumnWidthChanged can map a column's AbsoluteIndex back to its field. The graph column shows
   ''' image bytes in Clip mode, so thumbnails are drawn at their own size, not scaled.
   ''' </summary>
   Private Sub ApplyCustomizationsToGridView(ByRef p_GridView As GridView, ByVal p_Fields As DataViewerSummaryFieldInfoCollection, ByVal p_NumRows As Integer)
   	With p_GridView
   		DXGridUtil.ApplyGridViewDefaults(GridViewSummary, False, False, True, True)
   		.OptionsCustomization.AllowColumnMoving = True
   		.GridControl.ForceInitialize()
   		.Columns.Clear()
   		For Each field As DataViewerSummaryFieldInfo In p_Fields
   			Dim column As GridColumn = DXGridUtil.AddUnboundGridColumn(p_GridView, field, True)
   			Select Case field.SummaryColumn
   				Case DataViewerSummaryColumn.Graph
   					Dim pictureEdit As New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit With {.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Clip}
   					column.ColumnEdit = pictureEdit
   			End Select
   		Next
   	End With
   	' Attaches an unbound source with one row per data set variable. Row indexes therefore equal
   	' DataSet indexes, and the cell and filter handlers rely on that.
   	DXGridUtil.AttachUnboundSource(p_GridView, p_NumRows)
   End Sub

   ''' <summary>
   ''' Supplies every cell value on demand, using ListSourceRowIndex as the DataSet index. Any
   ''' exception is swallowed, which leaves that cell empty instead of breaking the grid's paint.
   ''' </summary>
   Private Sub GridViewSummary_CustomUnboundColumnData(ByVal sender As Object, ByVal e As CustomColumnDataEventArgs) Handles GridViewSummary.CustomUnboundColumnData
   	Try
   		Dim snapshot As Native.DataSnapshot = Me.DataSet(e.ListSourceRowIndex).DataSnapshot
   		Select Case e.Column.FieldName
   			Case "Name"
   				e.Value = Me.DataSet(e.ListSourceRowIndex).Name
   			Case "Graph"
   				If m_SummaryViewImageCache IsNot Nothing Then
   					' The key includes the column width, so resizing the Graph column produces new
   					' thumbnails at the new width. For example, row 3 at width 120 is stored as
   					' "Hist_3_120".
   					Dim cacheKey As String = String.Format("Hist_{0}_{1}", e.ListSourceRowIndex, e.Column.VisibleWidth)
   					Dim imageBytes As Byte() = m_SummaryViewImageCache.GetItem_ByteArray(cacheKey)
   					Dim imageHeight As Integer
   					If imageBytes Is Nothing Then
   						Using histogram As DistributionGraph = MakeDistributionGraph(Me.DataSet(e.ListSourceRowIndex), True)
   							' The height is 50 scaled by the grid's DPI factor, the same value
   							' CalcRowHeight uses, so a thumbnail fills its row exactly.
   							imageHeight = CInt(e.Column.View.GridControl.ScaleFactor.Height * 50.0F)
   							histogram.ConstructBitmapByteArray(e.Column.VisibleWidth, imageHeight, True, imageBytes)
   							m_SummaryViewImageCache.AddItem(cacheKey, imageBytes)
   						End Using
   					End If
   					e.Value = imageBytes
   				End If
   			Case "Min"
   				e.Value = snapshot.Statistics.Minimum
   			Case "Mean"
   				e.Value = snapshot.Statistics.Mean
   			Case "Max"
   				e.Value = snapshot.Statistics.Maximum
   			Case "Median"
   				' The median is read as the 0.5 point of the distribution, not from the Statistics
   				' object.
   				e.Value = snapshot.PtoX(0.5)
   			Case "Mode"
   				e.Value = snapshot.Statistics.Mode
   			Case "SD"
   				e.Value = snapshot.Statistics.StandardDeviation
   			Case "Variance"
   				e.Value = snapshot.Statistics.Variance
   			Case "Skewness"
   				e.Value = snapshot.Statistics.Skewness
   			Case "Kurtosis"
   				e.Value = snapshot.Statistics.Kurtosis
   			Case "Count"
   				e.Value = snapshot.Statistics.NumValuesUsedForStatistics
   			Case "LPercentile", "UPercentile"
   				' Upper and lower percentile columns get their probability from their own caption,
   				' read in the window's percentile direction, so changing the caption changes the
   				' value computed.
   				Dim percentile As Double = FormatUtil.UnformatPercentileLabel(e.Column.Caption, m_UseCumulativeDescendingPercentiles)
   				e.Value = snapshot.PtoX(percentile)
   			Case Else
   				' Fields not listed above get an empty string.
   				e.Value = ""
   		End Select
   	Catch ex As Exception
   	End Try
   End Sub

   ''' <summary>
   ''' Only Double values are reformatted, using the variable's own number formatter. Names and
   ''' image bytes keep their default display, and a formatting failure leaves the grid's default
   ''' text.
   ''' </summary>
   Private Sub GridViewSummary_CustomColumnDisplayText(ByVal sender As Object, ByVal e As CustomColumnDisplayTextEventArgs) Handles GridViewSummary.CustomColumnDisplayText
   	If e.Value IsNot Nothing AndAlso e.Value.GetType() Is GetType(Double) Then
   		Try
   			Dim variable As DataVariable = Me.DataSet(e.ListSourceRowIndex)
   			Dim value As Double = DirectCast(e.Value, Double)
   			e.DisplayText = GetFormattedValue(e.Column.FieldName, variable, value)
   		Catch ex As Exception
   		End Try
   	End If
   End Sub

   ''' <summary>
   ''' Data rows are given the same scaled height as the thumbnails. Negative handles, such as group
   ''' rows, keep the grid's default height.
   ''' </summary>
   Private Sub GridViewSummary_CalcRowHeight(ByVal sender As Object, ByVal e As RowHeightEventArgs) Handles GridViewSummary.CalcRowHeight
   	If e.RowHandle >= 0 Then
   		Dim view As GridView = CType(sender, GridView)
   		e.RowHeight = CInt(view.GridControl.ScaleFactor.Height * 50.0F)
   	End If
   End Sub

   ''' <summary>
   ''' A possible drag starts only on a plain left click (no modifier keys) in a data row of the
   ''' Graph column. Any other mouse-down leaves the stored start point unchanged, and MouseUp
   ''' clears it.
   ''' </summary>
   Private Sub GridViewSummary_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles GridViewSummary.MouseDown
   	Dim hitInfo As GridHitInfo = CType(sender, GridView).CalcHitInfo(New Point(e.X, e.Y))
   	If Not (Control.ModifierKeys <> Keys.None Or hitInfo.Column Is Nothing) AndAlso (e.Button = MouseButtons.Left And hitInfo.RowHandle >= 0 And hitInfo.Column.FieldName = "Graph") Then
   		m_DragStartPosition = e.Location
   	End If
   End Sub

   Private Sub GridViewSummary_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles GridViewSummary.MouseUp
   	m_DragStartPosition = Point.Empty
   End Sub

   ''' <summary>
   ''' Starts a drag only after the left button has moved at least 5 pixels from the recorded start,
   ''' and only while still over the Graph column. Any failure is swallowed so a bad drag does not
   ''' disturb the grid.
   ''' </summary>
   Private Sub GridViewSummary_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles GridViewSummary.MouseMove
   	Try
   		If e.Button <> MouseButtons.Left Then
   			Return
   		End If
   		If m_DragStartPosition.IsEmpty Then
   			Return
   		End If
   		If DrawingUtil.PointDistance(e.Location, m_DragStartPosition) < 5 Then
   			Return
   		End If
   		Dim variable As DataVariable
   		Dim dragData As DataObject
   		With CType(sender, GridView).CalcHitInfo(New Point(e.X, e.Y))
   			If .Column Is Nothing OrElse .Column.FieldName <> "Graph" Then
   				Return
   			End If
   			variable = Me.DataSet(.View.GetDataSourceRowIndex(.RowHandle))
   		End With
   		dragData = New DataObject()
   		dragData.SetData("GalvatorGraphDrag", GridSummary)
   		GridSummary.AllowDrop = True
   		' DoDragDrop blocks until the drop ends. GraphDragOccurred is raised after it returns with
   		' a full-size histogram and the cursor's screen position, whatever drop effect was
   		' reported. The host then owns that graph.
   		GridSummary.DoDragDrop(dragData, DragDropEffects.Copy)
   		GridSummary.AllowDrop = False
   		m_DragStartPosition = Point.Empty
   		RaiseEvent GraphDragOccurred(MakeDistributionGraph(variable, False), System.Windows.Forms.Cursor.Position)
   	Catch ex As Exception
   	End Try
   End Sub

   ''' <summary>
   ''' Replaces the standard drag cursors with the distribution cursor for the whole drag.
   ''' </summary>
   Private Sub GridSummary_GiveFeedback(ByVal sender As Object, ByVal e As GiveFeedbackEventArgs) Handles GridSummary.GiveFeedback
   	e.UseDefaultCursors = False
   	System.Windows.Forms.Cursor.Current = CustomCursors.GetCustomCursor(CustomCursor.Distribution)
   End Sub

   ''' <summary>
   ''' The two copy items copy the whole grid, with and without headers. Print, PDF and Excel only
   ''' raise SummaryViewReportRequested with a destination, and GenerateSummaryViewReport below is
   ''' the grid-report side that fills the report.
   ''' </summary>
   Private Sub SummaryView_ConstructExportMenu(ByVal p_Menu As DXPopupMenu)
   	DXPopupMenuUtil.AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonExport, "CopyData", Nothing, Nothing, Nothing), Sub(sender As Object, e As EventArgs) DXGridUtil.CopyGridView(GridViewSummary, False, True, 100000, 16000, Nothing), True, False, Nothing, Nothing)
   	DXPopupMenuUtil.AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonExport, "CopyDataWithHeaders", Nothing, Nothing, Nothing), Sub(sender As Object, e As EventArgs) DXGridUtil.CopyGridView(GridViewSummary, True, True, 100000, 16000, Nothing), True, False, Nothing, Nothing)
   	DXPopupMenuUtil.AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonExport, "PrintTable", Nothing, Nothing, Nothing), Sub(sender As Object, e As EventArgs) RaiseEvent SummaryViewReportRequested(ReportDestinationType.Print), True, True, Nothing, Nothing)
   	DXPopupMenuUtil.AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonExport, "SaveAsPDFFile", Nothing, Nothing, Nothing), Sub(sender As Object, e As EventArgs) RaiseEvent SummaryViewReportRequested(ReportDestinationType.PDF), True, False, Nothing, Nothing)
   	DXPopupMenuUtil.AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonExport, "ExportToExcel", Nothing, Nothing, Nothing), Sub(sender As Object, e As EventArgs) RaiseEvent SummaryViewReportRequested(ReportDestinationType.Excel), True, False, Nothing, Nothing)
   End Sub

   ''' <summary>
   ''' Hooks per-cell export formatting, sets the report and worksheet names, and produces a grid
   ''' report from GridViewSummary. Values are exported as plain values only when the report uses
   ''' the plain color scheme.
   ''' </summary>
   Private Sub GenerateSummaryViewReport(ByVal p_Report As Report) Implements ISummaryWindow.GenerateSummaryViewReport
   	With p_Report
   		AddHandler .CustomizeCell, AddressOf OnReport_CustomizeCell
   		.DevExReport.ExportAsValue = (.DevExReport.ColorScheme = ReportColorScheme.Plain)
   		.DevExReport.ReportName = Localizer.MiscText("DataSummaryReportHeader", Nothing, Nothing, Nothing)
   		GridViewSummary.ViewCaption = Localizer.MiscText("DataSummaryReportWorksheetName", Nothing, Nothing, Nothing)
   		.GenerateGridReport(DirectCast(Context, AddinContext), Me, New GridView() {GridViewSummary})
   	End With
   End Sub

   ''' <summary>
   ''' Formats exported cells for Excel. Double data cells get the number format of their variable
   ''' and statistic. Percentile headers whose caption parses to a number are replaced by that
   ''' number with a format derived from the caption, so the header cell holds a real value. Errors
   ''' are swallowed and the default export is kept.
   ''' </summary>
   Private Sub OnReport_CustomizeCell(ByVal s As GridView, ByVal e As DevExpress.Export.CustomizeCellEventArgs)
   	If e.Value IsNot Nothing Then
   		Try
   			If e.AreaType = DevExpress.Export.SheetAreaType.DataArea Then
   				If e.Value.GetType() IsNot GetType(Double) Then
   					Return
   				End If
   				Dim value As Double = DirectCast(e.Value, Double)
   				Dim variable As DataVariable = Me.DataSet(e.DataSourceRowIndex)
   				Dim numberFormat As String = GetXLNumberFormat(e.ColumnFieldName, variable, value)
   				e.Formatting.NumberFormat = CType(numberFormat, DevExpress.Export.Xl.XlNumberFormat)
   				e.Handled = True
   			ElseIf e.AreaType = DevExpress.Export.SheetAreaType.Header Then
   				If Not e.ColumnFieldName.EndsWith("Percentile") Then
   					Return
   				End If
   				Dim caption As String = s.Columns.ColumnByFieldName(e.ColumnFieldName).Caption
   				Dim percentile As Double = FormatUtil.UnformatPercentileLabel(caption, False)
   				If Not Double.IsNaN(percentile) Then
   					e.Formatting.NumberFormat = CType(ParsedExcelNumberFormat.ExcelNumberFormatString(caption, "General"), DevExpress.Export.Xl.XlNumberFormat)
   					e.Value = percentile
   					e.Handled = True
   				End If
   			End If
   		Catch ex As Exception
   		End Try
   	End If
   End Sub

   ''' <summary>
   ''' Maps a column's field name to the matching statistic and asks the variable's formatter for an
   ''' equivalent Excel format. Unlisted fields keep "General".
   ''' </summary>
   Private Function GetXLNumberFormat(ByVal p_FieldName As String, ByVal p_Variable As DataVariable, ByVal p_Value As Double) As String
   	Dim formatter As DistributionNumberFormatter = p_Variable(Context)
   	Dim numberFormat As String = "General"
   	Select Case p_FieldName
   		Case "Min"
   			numberFormat = formatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Minimum)
   		Case "Max"
   			numberFormat = formatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Maximum)
   		Case "Mean"
   			numberFormat = formatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Mean)
   		Case "Mode"
   			numberFormat = formatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Mode)
   		Case "Median"
   			numberFormat = formatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Median)
   		Case "SD"
   			numberFormat = formatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.StdDeviation)
   		Case "Variance"
   			numberFormat = formatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Variance)
   		Case "Skewness"
   			numberFormat = formatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Skewness)
   		Case "Kurtosis"
   			numberFormat = formatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Kurtosis)
   		Case "LPercentile", "UPercentile"
   			numberFormat = formatter.ExcelNumberFormatEquivalent(p_Value, DistributionStatistic.Percentile)
   	End Select
   	Return numberFormat
   End Function

   ''' <summary>
   ''' The display-text counterpart of GetXLNumberFormat, with the same field-to-statistic mapping,
   ''' passing True to FormatStatistic.
   ''' </summary>
   Private Function GetFormattedValue(ByVal p_FieldName As String, ByVal p_Variable As DataVariable, ByVal p_Value As Double) As String
   	Dim formatter As DistributionNumberFormatter = p_Variable(Context)
   	Dim formatted As String = "N"
   	Select Case p_FieldName
   		Case "Min"
   			formatted = formatter.FormatStatistic(p_Value, DistributionStatistic.Minimum, True)
   		Case "Max"
   			formatted = formatter.FormatStatistic(p_Value, DistributionStatistic.Maximum, True)
   		Case "Mean"
   			formatted = formatter.FormatStatistic(p_Value, DistributionStatistic.Mean, True)
   		Case "Mode"
   			formatted = formatter.FormatStatistic(p_Value, DistributionStatistic.Mode, True)
   		Case "Median"
   			formatted = formatter.FormatStatistic(p_Value, DistributionStatistic.Median, True)
   		Case "SD"
   			formatted = formatter.FormatStatistic(p_Value, DistributionStatistic.StdDeviation, True)
   		Case "Variance"
   			formatted = formatter.FormatStatistic(p_Value, DistributionStatistic.Variance, True)
   		Case "Skewness"
   			formatted = formatter.FormatStatistic(p_Value, DistributionStatistic.Skewness, True)
   		Case "Kurtosis"
   			formatted = formatter.FormatStatistic(p_Value, DistributionStatistic.Kurtosis, True)
   		Case "LPercentile", "UPercentile"
   			formatted = formatter.FormatStatistic(p_Value, DistributionStatistic.Percentile, True)
   	End Select
   	Return formatted
   End Function

   ''' <summary>
   ''' Edits table columns in a modal dialog. It is Public so callers outside this window can open
   ''' it as well. Settings change only on OK, and then UpdateWindow rebuilds the grid from the
   ''' edited TableFields. Any failure, including one in the dialog's constructor, is reported with
   ''' the dialog caption, which is empty if the dialog was never created.
   ''' </summary>
   Public Sub SummaryView_ChangeColumnConfiguration()
   	Dim dialogCaption As String = ""
   	Try
   		Using dialog As New TableSettingsDialog(Context)
   			dialogCaption = dialog.Text
   			m_Settings.TableFields.Caption = Localizer.ControlText(GridSummary.Name, "Report", Nothing, Nothing, Nothing, Nothing)
   			' Reset asks the host for the default settings string, builds a temporary Settings
   			' from whatever the handler left in defaultsSerialization, and loads only its
   			' TableFields into the dialog. m_Settings is not touched.
   			AddHandler dialog.ResetToDefaults, Sub()
   				                                   Try
   					                                   Dim defaultsSerialization As String = Nothing
   					                                   Dim defaultSettings As Settings
   					                                   RaiseEvent RequestDefaultSettings(defaultsSerialization)
   					                                   defaultSettings = New Settings(Context, Nothing, Nothing, Nothing, defaultsSerialization)
   					                                   dialog.SetDialogState(defaultSettings.TableFields)
   				                                   Catch ex As Exception
   					                                   Context.DisplayAppException(ex, Context.CommonString(CommonString.ErrorResettingDefaults, Nothing, Nothing, Nothing), False)
   				                                   End Try
   			                                   End Sub
   			' Set-as-defaults writes the dialog state into a clone, so the window's own settings
   			' change only if the user later presses OK. The clone's defaults blob is then handed
   			' to the host.
   			AddHandler dialog.SetAsDefaults, Sub()
   				                                 Try
   					                                 Dim newDefaults As Settings = m_Settings.Clone()
   					                                 dialog.GetDialogState(newDefaults.TableFields)
   					                                 RaiseEvent ApplicationDefaultsChanged(newDefaults.ApplicationDefaultsSerializationBlob)
   				                                 Catch ex As Exception
   					                                 Context.DisplayAppException(ex, Context.CommonString(CommonString.ErrorSettingDefaults, Nothing, Nothing, Nothing), False)
   				                                 End Try
   			                                 End Sub
   			AddHandler dialog.DisplayHelp, Sub() RaiseEvent DisplaySummaryColumnConfigurationDialogHelp()
   			dialog.SetDialogState(m_Settings.TableFields)
   			If Context.DisplayModalDialog(dialog, Me, Nothing) = DialogResult.OK Then
   				dialog.GetDialogState(m_Settings.TableFields)
   				UpdateWindow()
   			End If
   		End Using
   	Catch ex As Exception
   		Context.DisplayAppException(ex, Context.CommonString(CommonString.ErrorInDialog, dialogCaption, Nothing, Nothing), False)
   	End Try
   End Sub

   ''' <summary>
   ''' Stores the new width in settings. This relies on a column's AbsoluteIndex equaling its
   ''' field's DataViewerSummaryColumn value, which matches the order in which
   ''' ApplyCustomizationsToGridView adds the columns.
   ''' </summary>
   Private Sub GridViewSummary_ColumnWidthChanged(ByVal sender As Object, ByVal e As ColumnEventArgs) Handles GridViewSummary.ColumnWidthChanged
   	Dim field As DataViewerSummaryFieldInfo = m_Settings.TableFields(CType(e.Column.AbsoluteIndex, DataViewerSummaryColumn))
   	If field IsNot Nothing Then
   		field.Width = e.Column.Width
   	End If
   End Sub

   ''' <summary>
   ''' Hides suppressed variables from the summary grid. The correlation view and the Excel matrix
   ''' check the same Suppressed flag.
   ''' </summary>
   Private Sub GridViewSummary_CustomRowFilter(ByVal sender As Object, ByVal e As RowFilterEventArgs) Handles GridViewSummary.CustomRowFilter
   	Try
   		e.Visible = Not Me.DataSet(e.ListSourceRow).Suppressed
   		e.Handled = True
   	Catch ex As Exception
   	End Try
   End Sub

   ''' <summary>
   ''' Shows the variable name in the row indicator. The row handle is mapped to a data source index
   ''' first, because sorting and filtering change handle order.
   ''' </summary>
   Private Sub GridViewSummary_CustomDrawRowIndicator(ByVal sender As Object, ByVal e As RowIndicatorCustomDrawEventArgs) Handles GridViewSummary.CustomDrawRowIndicator
   	If e.RowHandle >= 0 Then
   		Try
   			Dim rowIndex As Integer = CType(sender, GridView).GetDataSourceRowIndex(e.RowHandle)
   			e.Info.DisplayText = Me.DataSet(rowIndex).Name
   		Catch ex As Exception
   		End Try
   	End If
   End Sub

   ''' <summary>
   ''' Adds selection and copy items to the grid's row and column menus. Select All starts a new
   ''' group only if the menu already has visible items. Select Column and Select Row appear only in
   ''' cell-select mode with more than two visible columns. The copy items are enabled only when
   ''' something is selected.
   ''' </summary>
   Private Sub GridViewSummary_PopupMenuShowing(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs) Handles GridViewSummary.PopupMenuShowing
   	If e.MenuType = GridMenuType.Row Or e.MenuType = GridMenuType.Column Then
   		Dim view As GridView = TryCast(sender, GridView)
   		Dim items As DXMenuItemCollection = e.Menu.Items
   		Dim canSelectRowsAndColumns As Boolean = view.VisibleColumns.Count > 2 AndAlso view.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect
   		Dim hasSelection As Boolean = view.SelectedRowsCount > 0
   		items.Add(New DXMenuItem(Localizer.MenuItemText(GridSummary.Name, "SelectAll", Nothing, Nothing, Nothing), Sub() view.SelectAll()) With {.BeginGroup = e.Menu.Items.Any(Function(x) x.Visible), .Enabled = view.OptionsSelection.MultiSelect})
   		If canSelectRowsAndColumns Then
   			items.Add(New DXMenuItem(Localizer.MenuItemText(GridSummary.Name, "SelectColumn", Nothing, Nothing, Nothing), Sub()
   				                                                                                                             ' The target column is found by hit-testing the
   				                                                                                                             ' mouse position at the moment the item is invoked.
   				                                                                                                             Dim clientPoint As Point = view.GridControl.PointToClient(Control.MousePosition)
   				                                                                                                             Dim hitInfo As GridHitInfo = view.CalcHitInfo(clientPoint)
   				                                                                                                             If hitInfo.Column IsNot Nothing Then
   					                                                                                                             DXGridUtil.SelectAllInColumn(view, hitInfo.Column, False, False)
   				                                                                                                             End If
   			                                                                                                             End Sub))
   			items.Add(New DXMenuItem(Localizer.MenuItemText(GridSummary.Name, "SelectRow", Nothing, Nothing, Nothing), Sub() DXGridUtil.SelectAllInRow(view, view.FocusedRowHandle, False)))
   		End If
   		items.Add(New DXMenuItem(Localizer.MenuItemText(GridSummary.Name, "CopySelection", Nothing, Nothing, Nothing), Sub() DXGridUtil.CopyGridView(view, False, False, 100000, 16000, Nothing)) With {.Enabled = hasSelection, .BeginGroup = canSelectRowsAndColumns})
   		items.Add(New DXMenuItem(Localizer.MenuItemText(GridSummary.Name, "CopyWithHeaders", Nothing, Nothing, Nothing), Sub() DXGridUtil.CopyGridView(view, True, False, 100000, 16000, Nothing)) With {.Enabled = hasSelection})
   	End If
   End Sub

   ''' <summary>
   ''' Configures the correlation grid once per window as a square matrix, with the same variable
   ''' names for rows and columns. Suppressed variables hide both their row and their column. The
   ''' cell images come later, on demand, through ImageRequest.
   ''' </summary>
   Private Sub UpdateCorrelationView()
   	If Not m_CorrelationViewInitialized Then
   		Dim i As Integer
   		Dim names(Me.DataSet.Count - 1) As String
   		For i = 0 To Me.DataSet.Count - 1
   			names(i) = Me.DataSet(i).Name
   		Next
   		ImageGridCorrelation.ConfigureControl(names, names, CORRELATION_GRAPH_WIDTH, CORRELATION_GRAPH_HEIGHT, -1, -1, True, False, False)
   		ImageGridCorrelation.ImageDragAndDropEnabled = True
   		For i = 0 To Me.DataSet.Count - 1
   			If Me.DataSet(i).Suppressed Then
   				ImageGridCorrelation.RowVisible(i) = False
   				ImageGridCorrelation.ColumnVisible(i) = False
   			End If
   		Next
   		m_CorrelationViewInitialized = True
   	End If
   End Sub

   ''' <summary>
   ''' Draws one matrix cell. Diagonal cells get a histogram of the variable, and other cells get a
   ''' scatter with the column variable on X and the row variable on Y. If the graph reports error
   ''' text, its bitmap is discarded and the cell gets no image. Otherwise the grid takes ownership
   ''' of the bitmap. The graph itself is always disposed.
   ''' </summary>
   Private Sub ImageGridCorrelation_ImageRequest(ByVal p_Sender As Object, ByVal p_EventArgs As ImageGridRequestEventArgs) Handles ImageGridCorrelation.ImageRequest
   	Dim cellGraph As Graph = Nothing
   	Try
   		If p_EventArgs.RowIndex = p_EventArgs.ColumnIndex Then
   			cellGraph = MakeDistributionGraph(Me.DataSet(p_EventArgs.RowIndex), True)
   		Else
   			cellGraph = MakeScatterGraph(Me.DataSet(p_EventArgs.ColumnIndex), Me.DataSet(p_EventArgs.RowIndex), True)
   		End If
   		Dim cellBitmap As Bitmap = cellGraph.ConstructBitmap(New System.Drawing.Size(p_EventArgs.Width, p_EventArgs.Height), False)
   		If cellGraph.ErrorText <> "" Then
   			cellBitmap.Dispose()
   			p_EventArgs.ImageShouldBeDisposed = False
   			p_EventArgs.Image = Nothing
   		Else
   			p_EventArgs.ImageShouldBeDisposed = True
   			p_EventArgs.Image = cellBitmap
   		End If
   	Catch ex As Exception
   	Finally
   		If cellGraph IsNot Nothing Then
   			cellGraph.Dispose()
   		End If
   	End Try
   End Sub

   Private Sub CorrelationView_ConstructExportMenu(ByVal p_Menu As DXPopupMenu)
   	DXPopupMenuUtil.AddMenuItem(p_Menu, Localizer.MenuItemText(DXDropDownButtonExport, "MatrixInExcel", Nothing, Nothing, Nothing), AddressOf CorrelationView_MatrixInExcelMenuItemInvoked, True, False, Nothing, Nothing)
   End Sub

   ''' <summary>
   ''' Writes the correlation matrix of non-suppressed variables to Excel at a cell the user picks.
   ''' The range is count+1 square to hold a header row and a header column. Existing content is
   ''' overwritten only after the user confirms. If the user cancels the prompt or there are no
   ''' variables, nothing is written.
   ''' </summary>
   Private Sub CorrelationView_MatrixInExcelMenuItemInvoked(ByVal sender As Object, ByVal e As EventArgs)
   	Dim variables As New List(Of DataVariable)
   	Dim i, count As Integer
   	Dim addin As AddinContext
   	Dim targetRange As Excel.Range
   	Dim values(,) As Object
   	Dim row, col As Integer
   	For i = 0 To Me.DataSet.Count - 1
   		If Not Me.DataSet(i).Suppressed Then
   			variables.Add(Me.DataSet(i))
   		End If
   	Next
   	count = variables.Count
   	If count <> 0 Then
   		addin = DirectCast(Context, AddinContext)
   		targetRange = XLRange.QueryUser(addin.ExcelApplication, Localizer.MiscText("PromptForMatrixStartingCell", Nothing, Nothing, Nothing), Context.ProductName, "", True, Nothing)
   		If targetRange IsNot Nothing Then
   			targetRange = targetRange.Resize(count + 1, count + 1)
   			If XLRange.IsEmpty(targetRange) OrElse addin.DisplayFormYesNoQuery(Me, Context.CommonString(CommonString.OverwriteExistingData, Nothing, Nothing, Nothing), Nothing, Nothing) Then
   				' The (count+1)-by-(count+1) array is filled only on and below the diagonal. With
   				' 3 variables it is 4 by 4: names sit in row 0 and column 0, and coefficients fill
   				' (1,1), (2,1), (2,2), (3,1), (3,2) and (3,3), leaving the upper triangle empty.
   				values = New Object(count, count) {}
   				For row = 0 To count - 1
   					values(row + 1, 0) = variables(row).Name
   					values(0, row + 1) = variables(row).Name
   					For col = 0 To row
   						values(row + 1, col + 1) = m_Settings.DataSet.GetCorrelationCoefficient(variables(row).Index, variables(col).Index)
   					Next
   				Next
   				' Screen updating is turned off for the bulk write and formatting, and the Finally
   				' block turns it back on even if an Excel call fails.
   				addin.ExcelApplication.ScreenUpdating = False
   				Try
   					targetRange.Value = values
   					ApplyStandardTableFormatting(targetRange, True)
   					' Offsetting by one row and one column skips the headers, so only the
   					' coefficients get right alignment, the fill color and the three-decimal
   					' format.
   					Dim matrixRange As Excel.Range = targetRange.Offset(1, 1).Resize(count, count)
   					matrixRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
   					matrixRange.Interior.Color = 13434879
   					matrixRange.NumberFormat = "0.000"
   					XLRange.SetAsSelection(targetRange, False)
   				Finally
   					addin.ExcelApplication.ScreenUpdating = True
   				End Try
   			End If
   		End If
   	End If
   End Sub

   ''' <summary>
   ''' Applies a thick outer border, hairline inner borders and 9-point text. The first row becomes
   ''' a gray, centered header with a double bottom border, and the first column is left aligned and
   ''' optionally gray to match the header.
   ''' </summary>
   Private Sub ApplyStandardTableFormatting(ByVal p_Range As Excel.Range, ByVal p_ApplyHeaderColorToFirstColumn As Boolean)
   	With p_Range
   		.Font.Size = 9
   		.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick, Excel.XlColorIndex.xlColorIndexAutomatic)
   		.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline
   		.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline
   	End With
   	Dim headerRow As Excel.Range = CType(p_Range.Rows(1), Excel.Range)
   	headerRow.Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlDouble
   	headerRow.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
   	headerRow.Interior.Color = RGB(192, 192, 192)
   	With CType(p_Range.Columns(1), Excel.Range)
   		.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
   		If p_ApplyHeaderColorToFirstColumn Then
   			.Interior.Color = RGB(192, 192, 192)
   		End If
   	End With
   End Sub

   ''' <summary>
   ''' Turns a dragged matrix cell into a full-size graph for the host, using the same cell-to-graph
   ''' mapping as ImageRequest. The host owns the graph it receives.
   ''' </summary>
   Private Sub ImageGridCorrelation_ImageDragCompleted(ByVal p_Sender As Object, ByVal p_EventArgs As ImageGridImageDragEventArgs) Handles ImageGridCorrelation.ImageDragCompleted
   	If p_EventArgs.RowIndex = p_EventArgs.ColumnIndex Then
   		RaiseEvent GraphDragOccurred(MakeDistributionGraph(Me.DataSet(p_EventArgs.RowIndex), False), p_EventArgs.Location)
   	Else
   		Dim scatter As ScatterGraph = MakeScatterGraph(Me.DataSet(p_EventArgs.ColumnIndex), Me.DataSet(p_EventArgs.RowIndex), False)
   		RaiseEvent GraphDragOccurred(scatter, p_EventArgs.Location)
   	End If
   End Sub

   ''' <summary>
   ''' Creates the trend graph on first use from its saved serialization. It rebinds the graph only
   ''' when the graph, its data source or the variable selection is new. The data source is shared
   ''' with the box-whisker view, so whichever view builds it first serves both.
   ''' </summary>
   Private Sub UpdateTrendView()
   	If m_TrendGraph Is Nothing Then
   		m_TrendGraph = MakeNewTrendGraph(m_Settings.TrendGraphSerialization)
   		m_TrendVariablesAreDirty = True
   	End If
   	If m_SummaryDataSource Is Nothing Then
   		m_SummaryDataSource = MakeSummaryDataSource()
   		m_TrendVariablesAreDirty = True
   	End If
   	If m_TrendVariablesAreDirty Then
   		m_TrendGraph.GlobalDataSource = m_SummaryDataSource
   		' Date scaling and the Excel format come from the first variable of the whole data set,
   		' not from the selected variables, so all plotted variables are treated as having that
   		' variable's type.
   		m_TrendGraph.YAxis.DateScaling = Me.DataSet(0).DataSnapshot.ValuesAreDates
   		m_TrendGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = Me.DataSet(0).ExcelNumberFormat
   		m_TrendVariablesAreDirty = False
   	End If
   End Sub

   ''' <summary>
   ''' Host preferences are applied only when there is no saved serialization, so saved user
   ''' formatting is not overwritten. The percentile direction is set in both cases.
   ''' </summary>
   Private Function MakeNewTrendGraph(ByVal p_SerializationString As String) As SummaryTrendGraph
   	Dim trendGraph As New SummaryTrendGraph(GraphUsage.Normal, p_SerializationString, Context)
   	If String.IsNullOrEmpty(p_SerializationString) Then
   		RaiseEvent ApplyPreferencesToGraph(trendGraph)
   	End If
   	trendGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
   	Return trendGraph
   End Function

   ''' <summary>
   ''' Box-whisker counterpart of UpdateTrendView, with its own dirty flag, sharing
   ''' m_SummaryDataSource.
   ''' </summary>
   Private Sub UpdateBoxplotView()
   	If m_BoxWhiskerGraph Is Nothing Then
   		m_BoxWhiskerGraph = MakeNewBoxplotGraph(m_Settings.BoxplotSerialization)
   		m_BoxPlotVariablesAreDirty = True
   	End If
   	If m_SummaryDataSource Is Nothing Then
   		m_SummaryDataSource = MakeSummaryDataSource()
   		m_BoxPlotVariablesAreDirty = True
   	End If
   	If m_BoxPlotVariablesAreDirty Then
   		m_BoxWhiskerGraph.GlobalDataSource = m_SummaryDataSource
   		m_BoxWhiskerGraph.YAxis.DateScaling = Me.DataSet(0).DataSnapshot.ValuesAreDates
   		m_BoxWhiskerGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = Me.DataSet(0).ExcelNumberFormat
   		m_BoxPlotVariablesAreDirty = False
   	End If
   End Sub

   Private Function MakeNewBoxplotGraph(ByVal p_SerializationString As String) As SummaryBoxWhiskerGraph
   	Dim boxplotGraph As New SummaryBoxWhiskerGraph(GraphUsage.Normal, p_SerializationString, Context)
   	If String.IsNullOrEmpty(p_SerializationString) Then
   		RaiseEvent ApplyPreferencesToGraph(boxplotGraph)
   	End If
   	boxplotGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
   	Return boxplotGraph
   End Function

   ''' <summary>
   ''' Builds a one-row table of summary statistics, with one column per selected trend/box-whisker
   ''' variable. Percentiles are read from each variable's distribution. With no variables selected
   ''' it returns Nothing, so the field stays Nothing and every later update tries again to build
   ''' and bind it.
   ''' </summary>
   Private Function MakeSummaryDataSource() As SummaryDataSource
   	Dim numVariables As Integer = m_Settings.TrendAndBoxplotGraphVariables.Count
   	Dim summarySource As SummaryDataSource
   	Dim stats(,) As SummaryStatistics
   	Dim additionalStats(,) As AdditionalStatistics
   	Dim labels() As String
   	Dim variable As DataVariable
   	Dim snapshot As Native.DataSnapshot
   	Dim i As Integer
   	Dim variableStats As Native.Statistics
   	If numVariables = 0 Then
   		Return Nothing
   	End If
   	summarySource = New SummaryDataSource(1, numVariables)
   	stats = New SummaryStatistics(0, numVariables - 1) {}
   	additionalStats = New AdditionalStatistics(0, numVariables - 1) {}
   	labels = New String(numVariables - 1) {}
   	For i = 0 To numVariables - 1
   		variable = m_Settings.TrendAndBoxplotGraphVariables(i)
   		snapshot = variable.DataSnapshot
   		variableStats = snapshot.Statistics
   		With stats(0, i)
   			.Mean = variableStats.Mean
   			.Mode = variableStats.Mode
   			.Minimum = variableStats.Minimum
   			.Maximum = variableStats.Maximum
   			.StdDeviation = variableStats.StandardDeviation
   			.P1 = snapshot.PtoX(0.01)
   			.P5 = snapshot.PtoX(0.05)
   			.P10 = snapshot.PtoX(0.1)
   			.P25 = snapshot.PtoX(0.25)
   			.P50 = snapshot.PtoX(0.5)
   			.P75 = snapshot.PtoX(0.75)
   			.P90 = snapshot.PtoX(0.9)
   			.P95 = snapshot.PtoX(0.95)
   			.P99 = snapshot.PtoX(0.99)
   		End With
   		With additionalStats(0, i)
   			Dim lowerLimit, upperLimit As Double
   			.Skewness = variableStats.Skewness
   			.Kurtosis = variableStats.Kurtosis
   			.NumValuesUsedForStatistics = variableStats.NumValuesUsedForStatistics
   			.NumErrorValues = variableStats.NumErrorValues
   			.NumFilteredValues = variableStats.NumFilteredValues
   			Dim p25 As Double = stats(0, i).P25
   			Dim p75 As Double = stats(0, i).P75
   			' Outlier fences are placed a constant multiple of the interquartile range outside the
   			' quartiles. For example, with P25 = 10 and P75 = 20 the range is 10, the lower fence
   			' is 10 minus the constant times 10, and the upper fence is 20 plus the same amount.
   			Dim interquartileRange As Double = p75 - p25
   			lowerLimit = p25 - OUTLIERS_FENCE_CONSTANT * interquartileRange
   			upperLimit = p75 + OUTLIERS_FENCE_CONSTANT * interquartileRange
   			Dim rawData As Double() = snapshot.RawData(0, -1)
   			If rawData IsNot Nothing Then
   				' Values strictly outside the fences become outliers. Where returns a lazy query,
   				' evaluated when the graph enumerates it. When no raw data is available, Outliers
   				' is left unset.
   				.Outliers = rawData.Where(Function(x) x > upperLimit Or x < lowerLimit)
   			End If
   			.OutliersLowerLimit = lowerLimit
   			.OutliersUpperLimit = upperLimit
   		End With
   		labels(i) = variable.Name
   	Next
   	summarySource.SetData(stats, additionalStats)
   	summarySource.SetOutputLabels(labels)
   	Return summarySource
   End Function

   ''' <summary>
   ''' The three summary graph views share one variable list, so a change marks all three dirty and
   ''' drops both data sources. They are rebuilt on the next UpdateWindow, and immediately for
   ''' whichever view is showing.
   ''' </summary>
   Private Sub TrendOrBoxPlotView_ChangeVariablesToGraph()
   	Using dialog As New SelectVariablesDialog(DirectCast(Context, AddinContext), Me, Me.DataSet, 500)
   		If dialog.ShowWindow(m_Settings.TrendAndBoxplotGraphVariables) Then
   			m_TrendVariablesAreDirty = True
   			m_BoxPlotVariablesAreDirty = True
   			m_LetterValueVariablesAreDirty = True
   			m_SummaryDataSource = Nothing
   			m_SummaryLetterValueDataSource = Nothing
   			UpdateWindow()
   		End If
   	End Using
   End Sub

   ''' <summary>
   ''' Produces the saved form of the trend graph, or an empty string when it matches a freshly made
   ''' default graph. Before comparing, it clears the data-dependent state on both graphs (curve
   ''' descriptions, date scaling and number format), so only formatting differences count. This
   ''' changes the live graph, and it is called only from FormClosing.
   ''' </summary>
   Private Function TrendGraphSerializationString() As String
   	If m_TrendGraph Is Nothing Then
   		Throw New NullReferenceException("TrendGraph")
   	End If
   	Dim currentSerialization, defaultSerialization As String
   	For Each curve As GraphCurve In m_TrendGraph.Curves
   		curve.Description = ""
   	Next
   	m_TrendGraph.YAxis.DateScaling = False
   	m_TrendGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = ""
   	m_TrendGraph.CalculateManually()
   	currentSerialization = m_TrendGraph.SerializeToString()
   	Using defaultGraph As SummaryTrendGraph = MakeNewTrendGraph("")
   		For i As Integer = 0 To defaultGraph.Curves.Count - 1
   			defaultGraph.Curves(i).Description = ""
   		Next
   		defaultGraph.CalculateManually()
   		defaultSerialization = defaultGraph.SerializeToString()
   	End Using
   	If currentSerialization = defaultSerialization Then
   		Return ""
   	Else
   		Return currentSerialization
   	End If
   End Function

   ''' <summary>
   ''' Box-whisker counterpart of TrendGraphSerializationString, with the same reset-then-compare
   ''' steps.
   ''' </summary>
   Private Function BoxPlotSerializationString() As String
   	If m_BoxWhiskerGraph Is Nothing Then
   		Throw New NullReferenceException("BoxWhiskerGraph")
   	End If
   	Dim currentSerialization, defaultSerialization As String
   	For Each curve As GraphCurve In m_BoxWhiskerGraph.Curves
   		curve.Description = ""
   	Next
   	m_BoxWhiskerGraph.YAxis.DateScaling = False
   	m_BoxWhiskerGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = ""
   	m_BoxWhiskerGraph.CalculateManually()
   	currentSerialization = m_BoxWhiskerGraph.SerializeToString()
   	Using defaultGraph As SummaryBoxWhiskerGraph = MakeNewBoxplotGraph("")
   		For i As Integer = 0 To defaultGraph.Curves.Count - 1
   			defaultGraph.Curves(i).Description = ""
   		Next
   		defaultGraph.CalculateManually()
   		defaultSerialization = defaultGraph.SerializeToString()
   	End Using
   	If currentSerialization = defaultSerialization Then
   		Return ""
   	Else
   		Return currentSerialization
   	End If
   End Function

   ''' <summary>
   ''' Letter-value counterpart of UpdateTrendView. It uses its own data source,
   ''' m_SummaryLetterValueDataSource, but the same variable list as the trend and box-whisker
   ''' views.
   ''' </summary>
   Private Sub UpdateLetterValueView()
   	If m_LetterValueGraph Is Nothing Then
   		m_LetterValueGraph = MakeNewLetterValueGraph(m_Settings.LetterValueSerialization)
   		m_LetterValueVariablesAreDirty = True
   	End If
   	If m_SummaryLetterValueDataSource Is Nothing Then
   		m_SummaryLetterValueDataSource = MakeSummaryLetterValueDataSource()
   		m_LetterValueVariablesAreDirty = True
   	End If
   	If m_LetterValueVariablesAreDirty Then
   		m_LetterValueGraph.GlobalDataSource = m_SummaryLetterValueDataSource
   		m_LetterValueGraph.YAxis.DateScaling = Me.DataSet(0).DataSnapshot.ValuesAreDates
   		m_LetterValueGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = Me.DataSet(0).ExcelNumberFormat
   		m_LetterValueVariablesAreDirty = False
   	End If
   End Sub

   ''' <summary>
   ''' Builds one row of letter-value statistics per selected variable: moments, the median, counts,
   ''' and the letter boxes and outliers computed from the variable's sample array. With no
   ''' variables selected it returns Nothing.
   ''' </summary>
   Private Function MakeSummaryLetterValueDataSource() As SummaryLetterValueDataSource
   	Dim numVariables As Integer = m_Settings.TrendAndBoxplotGraphVariables.Count
   	If numVariables = 0 Then
   		Return Nothing
   	End If
   	Dim summarySource As New SummaryLetterValueDataSource(1, numVariables)
   	Dim stats(0, numVariables - 1) As SummaryLetterValueStatistics
   	Dim labels(numVariables - 1) As String
   	Dim variable As DataVariable
   	Dim snapshot As Native.DataSnapshot
   	For i As Integer = 0 To numVariables - 1
   		variable = m_Settings.TrendAndBoxplotGraphVariables(i)
   		snapshot = variable.DataSnapshot
   		Dim variableStats As Native.Statistics = snapshot.Statistics
   		With stats(0, i)
   			.Mean = variableStats.Mean
   			.Mode = variableStats.Mode
   			.Minimum = variableStats.Minimum
   			.Maximum = variableStats.Maximum
   			.Median = snapshot.PtoX(0.5)
   			.StdDeviation = variableStats.StandardDeviation
   			.Kurtosis = variableStats.Kurtosis
   			.Skewness = variableStats.Skewness
   			.NumErrorValues = variableStats.NumErrorValues
   			.NumFilteredValues = variableStats.NumFilteredValues
   			.NumValuesUsedForStatistics = variableStats.NumValuesUsedForStatistics
   			Dim samples As Double() = snapshot.Data
   			CreateLetterValueDefinitions(samples, .LetterBoxDefinitions, .Outliers)
   		End With
   		labels(i) = variable.Name
   	Next
   	summarySource.SetData(stats)
   	summarySource.SetOutputLabels(labels)
   	Return summarySource
   End Function

   ''' <summary>
   ''' Computes nested letter-value boxes and the outliers beyond them. Box bounds are taken by
   ''' position from both ends of p_Samples, so they are order statistics only when the array is
   ''' sorted ascending. With no samples, neither ByRef output is assigned.
   ''' </summary>
   Private Sub CreateLetterValueDefinitions(ByVal p_Samples As Double(), ByRef p_LetterValueBoxes As IEnumerable(Of LetterValueBoxDefinition), ByRef p_Outliers As IEnumerable(Of Double))
   	Dim minimum, maximum As Double
   	Dim numSamples As Integer = p_Samples.Count()
   	If numSamples <> 0 Then
   		' The box count by sample size is floor(log2 n) − max(floor(log2(n × 0.01)), 0) + 1. For n
   		' = 1000 that is 9 − 3 + 1 = 7. For n = 1 it is 0 − 0 + 1 = 1.
   		Dim numBoxesBySampleSize As Integer = CInt(Math.Floor(Math.Log(numSamples, 2)) - Math.Max(Math.Floor(Math.Log(numSamples * 0.01, 2)), 0) + 1)
   		Dim normalDist As IntPtr = FitLib.DistNew()
   		FitLib.DistSetRiskFunction(normalDist, "RiskNormal(0,1)", False)
   		' z is the standard normal 97.5% point, about 1.96, so 2z² is about 7.68. The
   		' confidence-based count is floor(log2 n − log2(2z²)) + 1, which for n = 1000 is
   		' floor(9.97 − 2.94) + 1 = 8. The larger of the two counts, 8 here, is used.
   		Dim z As Double = FitLib.DistPToX(normalDist, 0.975, True)
   		FitLib.DistFree(normalDist)
   		Dim numBoxesByConfidence As Integer = CInt(Math.Floor(Math.Log(numSamples, 2) - Math.Log(2 * Math.Pow(z, 2), 2)) + 1)
   		Dim numBoxes As Integer = Math.Max(numBoxesBySampleSize, numBoxesByConfidence)
   		Dim boxes(numBoxes - 1) As LetterValueBoxDefinition
   		' The first depth is the median depth, (n + 1) / 2. Each later depth is (floor(previous) +
   		' 1) / 2. For n = 1000 the depths run 500.5, 250.5, 125.5, 63, 32, 16.5, 8.5, 4.5.
   		Dim depth As Double = (numSamples + 1) / 2
   		minimum = Double.MaxValue
   		maximum = Double.MinValue
   		Dim outliers As Double()
   		For k As Integer = 0 To numBoxes - 1
   			If k > 0 Then
   				depth = (Math.Floor(depth) + 1) / 2
   			End If
   			' An integer depth d takes the d-th value from each end. A fractional depth averages
   			' the two neighbours on each side. For depth 500.5, index is 499, the lower bound
   			' averages samples 499 and 500, and the upper bound averages samples 499 and 500
   			' counted from the top (indexes 500 and 499).
   			If DoubleUtil.IsIntegerDoubleValue(depth, True) Then
   				boxes(k).LowerBound = p_Samples(CInt(depth) - 1)
   				boxes(k).UpperBound = p_Samples(numSamples - CInt(depth))
   			Else
   				Dim index As Integer = CInt(Math.Floor(depth)) - 1
   				Dim lowerValue As Double = p_Samples(index)
   				Dim upperValue As Double = p_Samples(index + 1)
   				boxes(k).LowerBound = (lowerValue + upperValue) / 2
   				lowerValue = p_Samples(numSamples - index - 2)
   				upperValue = p_Samples(numSamples - index - 1)
   				boxes(k).UpperBound = (lowerValue + upperValue) / 2
   			End If
   			' minimum and maximum end as the extremes over all box bounds, which are the bounds of
   			' the outermost box. Outliers are the samples strictly beyond them.
   			minimum = Math.Min(minimum, boxes(k).LowerBound)
   			minimum = Math.Min(minimum, boxes(k).UpperBound)
   			maximum = Math.Max(maximum, boxes(k).LowerBound)
   			maximum = Math.Max(maximum, boxes(k).UpperBound)
   		Next
   		outliers = p_Samples.Where(Function(x) x < minimum Or x > maximum).ToArray()
   		p_LetterValueBoxes = boxes
   		p_Outliers = outliers
   	End If
   End Sub

   ''' <summary>
   ''' Letter-value counterpart of MakeNewTrendGraph, with the same rule that preferences are
   ''' applied only when there is no saved serialization.
   ''' </summary>
   Private Function MakeNewLetterValueGraph(ByVal p_SerializationString As String) As SummaryLetterValueGraph
   	Dim letterValueGraph As New SummaryLetterValueGraph(GraphUsage.Normal, p_SerializationString, Context)
   	If String.IsNullOrEmpty(p_SerializationString) Then
   		RaiseEvent ApplyPreferencesToGraph(letterValueGraph)
   	End If
   	letterValueGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
   	Return letterValueGraph
   End Function

   ''' <summary>
   ''' Letter-value counterpart of TrendGraphSerializationString, with the same reset-then-compare
   ''' steps.
   ''' </summary>
   Private Function LetterValueSerializationString() As String
   	If m_LetterValueGraph Is Nothing Then
   		Throw New NullReferenceException("LetterValueGraph")
   	End If
   	Dim currentSerialization, defaultSerialization As String
   	For Each curve As GraphCurve In m_LetterValueGraph.Curves
   		curve.Description = ""
   	Next
   	m_LetterValueGraph.YAxis.DateScaling = False
   	m_LetterValueGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = ""
   	m_LetterValueGraph.CalculateManually()
   	currentSerialization = m_LetterValueGraph.SerializeToString()
   	Using defaultGraph As SummaryLetterValueGraph = MakeNewLetterValueGraph("")
   		For i As Integer = 0 To defaultGraph.Curves.Count - 1
   			defaultGraph.Curves(i).Description = ""
   		Next
   		defaultGraph.CalculateManually()
   		defaultSerialization = defaultGraph.SerializeToString()
   	End Using
   	If currentSerialization = defaultSerialization Then
   		Return ""
   	Else
   		Return currentSerialization
   	End If
   End Function

   ''' <summary>
   ''' Creates the overlay graph on first use. When the selection is dirty, it binds curves 0
   ''' through 9 in order to the selected overlay variables and clears the remaining curves' data
   ''' sources, so removed variables disappear from the graph.
   ''' </summary>
   Private Sub UpdateOverlayView()
   	If m_OverlayGraph Is Nothing Then
   		m_OverlayGraph = MakeNewOverlayGraph(m_Settings.OverlayGraphSerialization)
   		m_OverlayVariablesAreDirty = True
   	End If
   	If m_OverlayVariablesAreDirty Then
   		For i As Integer = 0 To 9
   			If i < m_Settings.OverlayGraphVariables.Count Then
   				m_OverlayGraph.Curves(i).ChangeDataSource(New SimResultDataSource(m_Settings.OverlayGraphVariables(i).DataSnapshot), m_Settings.OverlayGraphVariables(i).Name)
   			Else
   				m_OverlayGraph.Curves(i).ChangeDataSource(Nothing, "")
   			End If
   		Next
   		m_OverlayGraph.XAxis.DateScaling = Me.DataSet(0).DataSnapshot.ValuesAreDates
   		m_OverlayVariablesAreDirty = False
   	End If
   End Sub

   ''' <summary>
   ''' Pads the graph with distribution curves up to the collection's allowed maximum, so every
   ''' selectable variable has a curve. A graph restored from a serialization that already has
   ''' curves only gets the missing ones added.
   ''' </summary>
   Private Function MakeNewOverlayGraph(ByVal p_SerializationString As String) As DistributionGraph
   	Dim overlayGraph As New DistributionGraph(GraphUsage.Normal, p_SerializationString, Context)
   	Dim curveCount As Integer = overlayGraph.Curves.Count
   	For i As Integer = curveCount To overlayGraph.Curves.MaximumAllowed - 1
   		overlayGraph.Curves.Add(CurveType.DistributionCurve, Nothing, "", -1)
   	Next
   	If String.IsNullOrEmpty(p_SerializationString) Then
   		RaiseEvent ApplyPreferencesToGraph(overlayGraph)
   	End If
   	overlayGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
   	Return overlayGraph
   End Function

   Private Sub OverlayView_ChangeVariablesToGraph()
   	' The dialog's selection limit is the overlay graph's curve maximum, so this runs only after
   	' UpdateOverlayView has created m_OverlayGraph, which is the case whenever the overlay
   	' settings menu can open.
   	Using dialog As New SelectVariablesDialog(DirectCast(Context, AddinContext), Me, Me.DataSet, m_OverlayGraph.Curves.MaximumAllowed)
   		If dialog.ShowWindow(m_Settings.OverlayGraphVariables) Then
   			m_OverlayVariablesAreDirty = True
   			UpdateWindow()
   		End If
   	End Using
   End Sub

   ''' <summary>
   ''' Same reset-then-compare scheme as the other graphs. With no overlay variables selected it
   ''' returns an empty string right away. The default graph binds every curve to the first selected
   ''' variable's data, so both graphs are calculated with data before their serializations are
   ''' compared.
   ''' </summary>
   Private Function OverlayGraphSerializationString() As String
   	If m_OverlayGraph Is Nothing Then
   		Throw New NullReferenceException("OverlayGraph")
   	End If
   	Dim currentSerialization, defaultSerialization As String
   	If m_Settings.OverlayGraphVariables.Count = 0 Then
   		Return ""
   	End If
   	For Each curve As GraphCurve In m_OverlayGraph.Curves
   		curve.Description = ""
   	Next
   	m_OverlayGraph.XAxis.DateScaling = False
   	m_OverlayGraph.CalculateManually()
   	currentSerialization = m_OverlayGraph.SerializeToString()
   	Using defaultGraph As DistributionGraph = MakeNewOverlayGraph("")
   		For i As Integer = 0 To defaultGraph.Curves.Count - 1
   			defaultGraph.Curves(i).ChangeDataSource(New SimResultDataSource(m_Settings.OverlayGraphVariables(0).DataSnapshot), Nothing)
   			defaultGraph.Curves(i).Description = ""
   		Next
   		defaultGraph.CalculateManually()
   		defaultSerialization = defaultGraph.SerializeToString()
   	End Using
   	If currentSerialization = defaultSerialization Then
   		Return ""
   	Else
   		Return currentSerialization
   	End If
   End Function

   ''' <summary>
   ''' Forces a full garbage collection and runs pending finalizers once the window has closed,
   ''' before the base class finishes its close handling.
   ''' </summary>
   Protected Overrides Sub OnClosed(ByVal e As EventArgs)
   	GCUtil.CollectAndRunFinalizers()
   	MyBase.OnClosed(e)
   End Sub

End Class
