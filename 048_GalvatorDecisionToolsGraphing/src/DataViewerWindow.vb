' Shows a modeless window that presents the variables of a DataSet in five switchable views: a
' virtual-mode summary grid with a histogram thumbnail per row, a correlation matrix of histogram
' and scatter tiles, and overlay, trend and box-plot graphs hosted in one GraphCtrl. ShowWindow
' checks the data set, loads or adopts DataViewerSettings and calls UpdateWindow(True), which
' raises a change flag for every view. Each Update*View method then builds its view lazily the
' first time its mode is selected and afterwards redoes only the work its dirty flags name. The
' summary view keeps its pending work in a bit-flag enum, the graph views use Boolean flags, and
' trend and box plot share one SummaryDataSource. Drags out of the grid or matrix raise
' GraphDragEvent with a full-size graph, Excel menu items write reports through interop ranges,
' and on close each graph that was built is serialized back into the settings.
Imports System.Drawing.Imaging
Imports System.IO
Imports Galvator
Imports Galvator.DecisionTools.Core
Imports Microsoft.VisualBasic

Public Class DataViewerWindow
    Inherits System.Windows.Forms.Form

#Region "Structures and Enumerations"
    ''' <summary>
    ''' The numeric values of these modes index m_ApplicationSettingsChangeFlags directly, so
    ''' SummaryView through BoxplotView map to slots 0 through 4.
    ''' </summary>
    Public Enum DataViewDisplayMode
        SummaryView
        CorrelationView
        OverlayView
        TrendView
        BoxplotView
        ''' <summary>
        ''' Count sentinel, 5 here: it sizes the change-flag array and bounds the reset loop in
        ''' UpdateWindow, so a new view must be inserted before it or its flag slot will not exist.
        ''' </summary>
        SizeOfEnumeration
    End Enum

    ''' <summary>
    ''' Bits combine with Or and are tested with And. ShowWindow starts at NeedsInitialization Or
    ''' ColumnConfigurationChanged = 3; a pending settings change in UpdateSummaryView adds
    ''' InteriorRefreshNeeded to give 7, and every pass ends back at None.
    ''' </summary>
    <Flags()> _
    Private Enum SummaryViewDirtyState
        None = 0
        NeedsInitialization = 1
        ColumnConfigurationChanged = 2
        InteriorRefreshNeeded = 4
        All = -1
    End Enum

    ''' <summary>
    ''' Payload of GraphDragEvent: the drop point and a newly built full-size graph. The window
    ''' keeps no reference to that graph once the event is raised, so its lifetime is up to the
    ''' handlers.
    ''' </summary>
    Public Class DataViewDragDropEventArgs
        Public Sub New(ByVal p_Location As Point, ByVal p_Graph As Graph)
            m_Location = p_Location
            m_Graph = p_Graph
        End Sub
        Public ReadOnly Property Location() As Point
            Get
                Return m_Location
            End Get
        End Property
        Public ReadOnly Property Graph() As Graph
            Get
                Return m_Graph
            End Get
        End Property
        Private m_Location As Point
        Private m_Graph As Graph
    End Class

    'used for Chart in Excel events
    Public Class ChartInExcelEventArgs
        Public Sub New(ByVal p_Graph As Graph)
            m_Graph = p_Graph
        End Sub
        Public ReadOnly Property Graph() As Graph
            Get
                Return m_Graph
            End Get
        End Property
        Private m_Graph As Graph
    End Class

    ''' <summary>
    ''' Raised after a drag from the summary grid's graph column (with the screen cursor position)
    ''' and after an image drag completes in the correlation matrix (with the location the image
    ''' grid reports).
    ''' </summary>
    Public Event GraphDragEvent(ByVal sender As Object, ByVal e As DataViewDragDropEventArgs)
#End Region

#Region "Internal Data Members"
    'GraphControl (used for overlay and trend graphs) require the control to have a non-null graph in order to determine baseline
    ' appearance. Do not allow this to happen. If there are no curves, then display the control but with a null graph.

    Dim m_DataSet As DataSet
    ''' <summary>
    ''' Owned by this window: FormClosing writes the graph serializations into it, calls
    ''' WriteDataSetSerialization and then disposes it and sets it to Nothing.
    ''' </summary>
    Dim m_Settings As DataViewerSettings
    ''' <summary>
    ''' Created in LocalizeForm and read by every context menu and Excel report, so LocalizeForm has
    ''' to run before any menu can open.
    ''' </summary>
    Private m_StringServer As StringServer
    Private m_AppContext As DecisionToolsContext

    ''' <summary>
    ''' Written only by ShowWindow and OptionView_ClickEvent; UpdateWindow and the menu dispatchers
    ''' read it to choose which view's code runs.
    ''' </summary>
    Dim m_DisplayMode As DataViewDisplayMode

    'Flags for tracking application setting changes, which greatly influence display of elements of the window.
    ' Elements in array are sized by DataViewDisplayMode.SizeOfEnumeration
    Dim m_ApplicationSettingsChangeFlags() As Boolean = New Boolean(DataViewDisplayMode.SizeOfEnumeration - 1) {}
    ''' <summary>
    ''' Cached serializations of the small grid-image graphs. UpdateWindow(True) empties both;
    ''' MakeScatterGraph refills the scatter one the next time it builds a small graph, so defaults
    ''' are reapplied once per reset rather than per tile.
    ''' </summary>
    Private m_DefaultSerializationHistogram As String
    Private m_DefaultSerializationScatter As String
    ''' <summary>
    ''' Captured from CumulativeDescendingPercentilesQuery only when defaults are reapplied, then
    ''' copied into each graph and passed to the summary column configuration.
    ''' </summary>
    Private m_UseCumulativeDescendingPercentiles As Boolean

    ''' <summary>
    ''' Pending summary-grid work; UpdateSummaryView performs it and resets this to None.
    ''' </summary>
    Dim m_SummaryViewDirtyState As SummaryViewDirtyState
    ''' <summary>
    ''' Holds histogram bitmaps as byte arrays keyed "Hist_" plus the row index. Cleared when
    ''' defaults are reapplied and set to Nothing on close, which CellValueNeeded checks before
    ''' every use.
    ''' </summary>
    Private m_SummaryViewImageCache As ImageCache

    ''' <summary>
    ''' The correlation grid's labels and hidden rows are configured once; later passes only refresh
    ''' images.
    ''' </summary>
    Dim m_CorrelationViewInitialized As Boolean

    ''' <summary>
    ''' Nothing until the overlay view is first shown; FormClosing persists its serialization only
    ''' if it was built.
    ''' </summary>
    Dim m_OverlayGraph As DistributionGraph
    Dim m_OverlayVariablesAreDirty As Boolean

    ''' <summary>
    ''' Shared by the trend and box-plot graphs. Set back to Nothing when their variable list
    ''' changes, so whichever of the two views updates next rebuilds it and both mark their
    ''' variables dirty.
    ''' </summary>
    Dim m_SummaryDataSource As SummaryDataSource
    Dim m_TrendGraph As SummaryTrendGraph
    Dim m_TrendVariablesAreDirty As Boolean

    ''' <summary>
    ''' Nothing until the box-plot view is first shown; FormClosing persists its serialization only
    ''' if it exists.
    ''' </summary>
    Dim m_BoxWhiskerGraph As SummaryBoxWhiskerGraph
    Dim m_BoxPlotVariablesAreDirty As Boolean

    Dim m_DragCursor As Cursor
    ''' <summary>
    ''' An empty point means no drag is armed; it is set by a left press on a Graph cell and cleared
    ''' on mouse up and after each drag.
    ''' </summary>
    Dim m_DragStartPosition As Point

    ''' <summary>
    ''' At most one menu is kept: every builder disposes the previous strip before creating a new
    ''' one, and FormClosing disposes the last.
    ''' </summary>
    Dim m_ContextMenu As ContextMenuStrip

#End Region

    Public Sub New()
        ' The cache is created before InitializeComponent, with the SUMMARYVIEW_IMAGE_CACHE_SIZE
        ' constant (100) as its constructor argument.
        m_SummaryViewImageCache = New ImageCache(SUMMARYVIEW_IMAGE_CACHE_SIZE)
        Me.InitializeComponent()
    End Sub

#Region "Public Methods and Properties"
    ''' <summary>
    ''' Entry point for callers: the data set must be non-null and hold at least two variables, or
    ''' an exception is thrown before any state is stored. The window is shown modelessly over
    ''' p_ParentWindow.
    ''' </summary>
    Sub ShowWindow(ByVal p_DataSet As DataSet, ByVal p_ParentWindow As IWin32Window, ByVal p_AppContext As DecisionToolsContext, Optional ByVal p_StartLocation As Point = Nothing, Optional ByVal p_Settings As DataViewerSettings = Nothing)
        If p_DataSet Is Nothing Then
            Throw New ArgumentNullException("DataSet")
        End If
        ' For example a data set with Count = 1 throws ArgumentException here and the form is
        ' never shown.
        If p_DataSet.Count < 2 Then
            Throw New ArgumentException("DataSet must contain at least 2 variables.")
        End If

        m_DataSet = p_DataSet
        m_AppContext = p_AppContext
        ' An omitted Point arrives as (0,0), which IsEmpty reports as unset; a caller asking for
        ' the screen origin therefore also keeps the designer's start position.
        If Not p_StartLocation.IsEmpty Then
            Me.StartPosition = Windows.Forms.FormStartPosition.Manual
            Me.Location = p_StartLocation
        End If

        If p_Settings Is Nothing Then
            'load settings with DataSet
            m_Settings = New DataViewerSettings(p_DataSet, Nothing, "", "")
        Else
            'use already-persisted settings
            m_Settings = p_Settings
        End If

        m_DisplayMode = DataViewDisplayMode.SummaryView

        ' Forces the first summary pass to build the grid and configure its columns;
        ' UpdateWindow(True) below then adds InteriorRefreshNeeded as well.
        m_SummaryViewDirtyState = SummaryViewDirtyState.NeedsInitialization Or SummaryViewDirtyState.ColumnConfigurationChanged

        ' Cursor shown by GridSummary_GiveFeedback during drags; disposed in FormClosing.
        m_DragCursor = New Cursor(My.Resources.DragIcon.Handle)
        ' The grid, the correlation image grid and GraphCtrl all sit at the panel origin at full
        ' panel size; UpdateWindow decides which of them is visible.
        Me.GridSummary.Location = New Point(0, 0)
        Me.GridSummary.Size = Me.PanelMain.Size
        Me.ImageGridCorrelation.Location = New Point(0, 0)
        Me.ImageGridCorrelation.Size = Me.PanelMain.Size
        Me.GraphCtrl.Location = New Point(0, 0)
        Me.GraphCtrl.Size = Me.PanelMain.Size
        ' The Chart in Excel command on GraphCtrl is offered only when the application context
        ' reports support for it.
        Me.GraphCtrl.ChartInExcelEnabled = m_AppContext.ChartInExcelSupported
        WinFormUtil.ScaleControlsForHighDPI(Me)

        ' Builds m_StringServer, which the tooltips here and every later context menu depend on.
        LocalizeForm()
        ' Passing True raises every view's change flag and clears caches; since the mode was just
        ' set to SummaryView, only the summary grid is built at this point.
        UpdateWindow(True)
        '------------------------------------------
        'temporarily remove Excel COM message filter for Show() to prevent sporadic RPC_E_CALL_REJECTED errors
        Dtools.RestoreExcelCOMMessageFilter()
        Me.Show(p_ParentWindow)
        Dtools.UndoRestoreExcelCOMMessageFilter()
    End Sub

    ''' <summary>
    ''' Shown fires once per window, so the context receives a single ModelessFormShown call to pair
    ''' with ModelessFormClosed on closing.
    ''' </summary>
    Private Sub RiskDataViewerWindow_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        'Shown is fired when the window is shown, that is, its visible attribute has been set to true, for the first time.
        If Not m_AppContext Is Nothing Then m_AppContext.ModelessFormShown(Me)
    End Sub

    ''' <summary>
    ''' One of two FormClosing handlers in this class; the other persists settings and releases
    ''' resources, and both run on every close.
    ''' </summary>
    Private Sub RiskDataViewerWindow_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'FormClosing is fired when the window is about to be closed.
        If Not m_AppContext Is Nothing Then m_AppContext.ModelessFormClosed(Me)
    End Sub

    ''' <summary>
    ''' Refreshes the current view and the toolbar state. With p_ReapplyDefaults, every view's flag
    ''' is raised and both serialization caches and the image cache are cleared, so each view
    ''' reapplies defaults when it next updates.
    ''' </summary>
    Sub UpdateWindow(ByVal p_ReapplyDefaults As Boolean)
        If p_ReapplyDefaults Then
            'Set change flags to True so that UpdateWindow will perform an update even if parameters haven't
            ' changed.
            For i As Integer = 0 To DataViewDisplayMode.SizeOfEnumeration - 1
                m_ApplicationSettingsChangeFlags(i) = True
            Next i

            'clear caches
            m_SummaryViewImageCache.Clear()
            m_DefaultSerializationHistogram = ""
            m_DefaultSerializationScatter = ""
            m_UseCumulativeDescendingPercentiles = CumulativeDescendingPercentilesQuery()
        End If

        'Update each viewer configuration so that when switching to a view we don't always pay the update
        ' cost. This also has the effect of setting up each viewer based on the current application setting 
        ' when this method is called.
        Select Case m_DisplayMode
            ' Only the view for the current mode is updated; the other views keep their raised
            ' flags until their mode is selected.
            Case DataViewDisplayMode.SummaryView : UpdateSummaryView()
            Case DataViewDisplayMode.CorrelationView : UpdateCorrelationView()
            Case DataViewDisplayMode.OverlayView : UpdateOverlayView()
            Case DataViewDisplayMode.TrendView : UpdateTrendView()
            Case DataViewDisplayMode.BoxplotView : UpdateBoxplotView()
        End Select

        ' Summary and correlation views have their own controls; GraphCtrl is used by the other
        ' three modes.
        Me.GridSummary.Visible = (m_DisplayMode = DataViewDisplayMode.SummaryView)
        Me.ImageGridCorrelation.Visible = (m_DisplayMode = DataViewDisplayMode.CorrelationView)

        Select Case m_DisplayMode
            ' Clearing the graph in the two non-graph modes also hides GraphCtrl through the
            ' visibility line below.
            Case DataViewDisplayMode.SummaryView, DataViewDisplayMode.CorrelationView : GraphCtrl.Graph = Nothing
            Case DataViewDisplayMode.OverlayView : GraphCtrl.Graph = m_OverlayGraph
            Case DataViewDisplayMode.TrendView : GraphCtrl.Graph = m_TrendGraph
            Case DataViewDisplayMode.BoxplotView : GraphCtrl.Graph = m_BoxWhiskerGraph
        End Select
        'Don't try to update the graph if we don't have anything to put in it. This causes
        ' undesirable recomputation of graph bounds anyway.
        GraphCtrl.Visible = (Not GraphCtrl.Graph Is Nothing)

        'Update enabled states
        CommandGraphOptions.Enabled = (m_DisplayMode = DataViewDisplayMode.OverlayView Or _
                                       m_DisplayMode = DataViewDisplayMode.TrendView Or _
                                       m_DisplayMode = DataViewDisplayMode.BoxplotView)
        CommandSummaryViewColumnConfiguration.Enabled = (m_DisplayMode = DataViewDisplayMode.SummaryView)
        ' The correlation view is offered only when the data set reports its variables can be
        ' paired, since the matrix needs pairwise scatter data and coefficients.
        OptionCorrelationView.Enabled = m_DataSet.VariablesCanBePaired

        'Update checked states
        OptionSummaryView.Checked = (m_DisplayMode = DataViewDisplayMode.SummaryView)
        OptionCorrelationView.Checked = (m_DisplayMode = DataViewDisplayMode.CorrelationView)
        OptionOvelayView.Checked = (m_DisplayMode = DataViewDisplayMode.OverlayView)
        OptionTrendView.Checked = (m_DisplayMode = DataViewDisplayMode.TrendView)
        OptionBoxplotView.Checked = (m_DisplayMode = DataViewDisplayMode.BoxplotView)
    End Sub

    ''' <summary>
    ''' Exposes the current mode to derived classes; there is no setter, so modes change only
    ''' through the option buttons.
    ''' </summary>
    Protected ReadOnly Property DisplayMode() As DataViewDisplayMode
        Get
            Return m_DisplayMode
        End Get
    End Property

    ''' <summary>
    ''' Persists graph layouts first, while m_Settings is still alive, then releases the cache,
    ''' cursor, settings and menu. Each graph is serialized only if its view was opened, so
    ''' untouched views keep their stored strings.
    ''' </summary>
    Private Sub DataViewerForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'Persist display parameters
        If Not m_Settings Is Nothing Then
            If Not m_OverlayGraph Is Nothing Then
                m_Settings.OverlayGraphSerialization = OverlayGraphSerializationString()
            End If
            If Not m_TrendGraph Is Nothing Then
                m_Settings.TrendGraphSerialization = TrendGraphSerializationString()
            End If
            If Not m_BoxWhiskerGraph Is Nothing Then
                m_Settings.BoxplotSerialization = BoxPlotSerializationString()
            End If

            ' Written before the Dispose below; reversing these would write from a disposed
            ' object.
            m_Settings.WriteDataSetSerialization()
        End If

        ' Dropping the cache makes later CellValueNeeded calls skip the Graph column instead of
        ' touching a released cache.
        m_SummaryViewImageCache = Nothing
        If Not m_DragCursor Is Nothing Then
            m_DragCursor.Dispose()
            m_DragCursor = Nothing
        End If
        If Not m_Settings Is Nothing Then
            m_Settings.Dispose()
            m_Settings = Nothing
        End If
        If Not m_ContextMenu Is Nothing Then
            m_ContextMenu.Dispose()
            m_ContextMenu = Nothing
        End If
    End Sub



    ''' <summary>
    ''' Builds the string server for this window's resource prefix and uses it for the caption,
    ''' tooltips and Close button, then applies the context's recommended font.
    ''' </summary>
    Sub LocalizeForm()
        m_StringServer = Localization.CreateStringServer("Galvator.DecisionTools.Graphing.StringResources", m_AppContext.Language, GetType(DataViewerWindow).Assembly, "DataViewerWindow_")

        Me.Text = m_StringServer.GetResourceString("*WindowCaption", m_AppContext.DefaultWindowCaption)

        ToolTips.SetToolTip(Me.CommandHelp, m_StringServer.GetCommonString(CommonString.Help))
        ToolTips.SetToolTip(Me.CommandGraphOptions, m_StringServer.GetResourceString("OptionsDialog_WindowCaption"))
        ToolTips.SetToolTip(Me.CommandExport, m_StringServer.GetCommonString(CommonString.CommandExport))
        ToolTips.SetToolTip(Me.CommandSummaryViewColumnConfiguration, m_StringServer.GetResourceString("*TooltipText_ConfigureColumns"))
        ToolTips.SetToolTip(Me.OptionSummaryView, m_StringServer.GetResourceString("*TooltipText_SummaryView"))
        ToolTips.SetToolTip(Me.OptionCorrelationView, m_StringServer.GetResourceString("*TooltipText_CorrelationView"))
        ToolTips.SetToolTip(Me.OptionOvelayView, m_StringServer.GetResourceString("*TooltipText_OverlayView"))
        ToolTips.SetToolTip(Me.OptionTrendView, m_StringServer.GetResourceString("*TooltipText_TrendView"))
        ToolTips.SetToolTip(Me.OptionBoxplotView, m_StringServer.GetResourceString("*TooltipText_BoxplotView"))

        'common strings
        Me.CommandClose.Text = m_StringServer.GetCommonString(CommonString.Close)

        ' Applied last so the font covers the controls whose text was just set.
        m_AppContext.ApplyRecommendedFontToFormControls(Me)
    End Sub
#End Region

#Region "Graph Menu Events"
    ''' <summary>
    ''' Rebuilds a two-item menu each click: one opens the options dialog of GraphCtrl.Graph, the
    ''' other picks variables for the current graph view. The button is enabled only in overlay,
    ''' trend and box-plot modes, where GraphCtrl.Graph is set.
    ''' </summary>
    Private Sub CommandGraphOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandGraphOptions.Click
        If Not m_ContextMenu Is Nothing Then
            m_ContextMenu.Dispose()
            m_ContextMenu = Nothing
        End If

        m_ContextMenu = New ContextMenuStrip

        'Add menu items
        m_ContextMenu.Items.Add(New ToolStripMenuItem(m_StringServer.GetResourceString("*MenuItem_GraphOptions"), Nothing, New System.EventHandler(AddressOf GraphOptionsContextMenu_ShowGraphOptionsDialog)))
        m_ContextMenu.Items.Add(New ToolStripMenuItem(m_StringServer.GetResourceString("*MenuItem_SelectVariablesToGraph"), Nothing, New System.EventHandler(AddressOf GraphOptionsContextMenu_SelectVariablesToGraph)))

        ' A single Alt keystroke is sent and pending messages are processed before the menu is
        ' shown at (5,5) on the button.
        SendKeys.SendWait("%")
        Application.DoEvents()
        m_ContextMenu.Show(DirectCast(sender, Control), New Point(5, 5))
    End Sub

    Private Sub GraphOptionsContextMenu_ShowGraphOptionsDialog(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Relies on the options button being enabled only in modes where UpdateWindow assigned a
        ' graph; in the other modes Graph is Nothing.
        Me.GraphCtrl.Graph.ShowOptionsDialog()
    End Sub

    Private Sub GraphOptionsContextMenu_SelectVariablesToGraph(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Overlay keeps its own variable list, while trend and box plot share one, so both of
        ' those modes open the same selection dialog.
        Select Case Me.m_DisplayMode
            Case DataViewDisplayMode.OverlayView : Me.OverlayView_ChangeVariablesToGraph()
            Case DataViewDisplayMode.TrendView, DataViewDisplayMode.BoxplotView : Me.TrendOrBoxPlotView_ChangeVariablesToGraph()
        End Select
    End Sub
#End Region

#Region "Summary and Create Graph Menu Event Handlers"
    ''' <summary>
    ''' Routes the export button to the menu for the current view; trend and box plot share a
    ''' handler, and any other mode value, such as SizeOfEnumeration, throws.
    ''' </summary>
    Private Sub CommandExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandExport.Click
        Dim control As Control = DirectCast(sender, Control)
        Dim p As New Point(5, 5)
        Select Case m_DisplayMode
            Case DataViewDisplayMode.SummaryView : SummaryView_DisplayExportMenu(control, p)
            Case DataViewDisplayMode.CorrelationView : CorrelationView_DisplayExportMenu(control, p)
            Case DataViewDisplayMode.OverlayView : OverlayView_DisplayExportMenu(control, p)
            Case DataViewDisplayMode.BoxplotView, DataViewDisplayMode.TrendView : TrendOrBoxPlotView_DisplayExportMenu(control, p)
            Case Else : Throw New EnumerationException(m_DisplayMode)
        End Select
    End Sub
    Private Sub CommandSummaryViewColumnConfiguration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandSummaryViewColumnConfiguration.Click
        SummaryView_ChangeColumnConfiguration()
    End Sub

    ''' <summary>
    ''' One handler serves all five option buttons; the sender identifies the new mode, then
    ''' UpdateWindow(False) brings that view up to date without resetting defaults.
    ''' </summary>
    Private Sub OptionView_ClickEvent(ByVal sender As Object, ByVal e As EventArgs) Handles OptionCorrelationView.Click, OptionOvelayView.Click, OptionSummaryView.Click, OptionTrendView.Click, OptionBoxplotView.Click
        If sender Is Me.OptionSummaryView Then m_DisplayMode = DataViewDisplayMode.SummaryView
        If sender Is Me.OptionCorrelationView Then m_DisplayMode = DataViewDisplayMode.CorrelationView
        If sender Is Me.OptionOvelayView Then m_DisplayMode = DataViewDisplayMode.OverlayView
        If sender Is Me.OptionTrendView Then m_DisplayMode = DataViewDisplayMode.TrendView
        If sender Is Me.OptionBoxplotView Then m_DisplayMode = DataViewDisplayMode.BoxplotView

        Me.UpdateWindow(False)
    End Sub

    Private Sub CommandClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandClose.Click
        Me.Close()
    End Sub
#End Region

#Region "Configure Single Variable Graph"
    ''' <summary>
    ''' Shared helper usable without a window: builds a DistributionGraph from an empty
    ''' serialization and hands it to the configure routine below.
    ''' </summary>
    Public Shared Function MakeSingleVariableGraph(ByVal p_Variable As DataVariable, ByVal p_AppContext As DecisionToolsContext) As DistributionGraph
        MakeSingleVariableGraph = New DistributionGraph(GraphUsage.Unspecified, "", p_AppContext)
        MakeSingleVariableGraph_Configure(MakeSingleVariableGraph, p_Variable)
    End Function

    ''' <summary>
    ''' Adds a single SimResultCurve over the variable's snapshot, titled with the variable name,
    ''' and copies the variable's date scaling and Excel number format onto the graph.
    ''' </summary>
    Private Shared Sub MakeSingleVariableGraph_Configure(ByVal p_Graph As DistributionGraph, ByVal p_Variable As DataVariable)
        'This method is shared by both the single variable GraphForm UI and by DataViewer UI.
        '
        'This function blindly constructs and configures a Distribution Graph for a given variables. Assumes
        ' previous existance of variable was checked for.
        Dim l_DataSnapshot As DataSnapshot = p_Variable.DataSnapshot
        p_Graph.Title.AutomaticMainText = p_Variable.Name
        p_Graph.Curves.AddEx(CurveType.SimResultCurve, CurveClassification.Input, New SimResultDataSource(l_DataSnapshot), p_Variable.Name)
        p_Graph.XAxis.DateScaling = l_DataSnapshot.ValuesAreDates
        p_Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = p_Variable.ExcelNumberFormat
    End Sub

    ''' <summary>
    ''' Builds a scatter of X against Y. Small grid images reuse a cached template serialization
    ''' with legend, delimiters, grid lines, axis titles and the confidence ellipse turned off;
    ''' full-size graphs start from a freshly made default every time.
    ''' </summary>
    Private Function MakeScatterGraph(ByVal p_DataVariableX As DataVariable, ByVal p_DataVariableY As DataVariable, ByVal p_SmallGraphForGridImage As Boolean) As ScatterGraph
        'this function blindly constructs and configures a Scatter Graph for the given variables. Assumes
        ' previous existance of variables was checked for.

        Dim p_SerializationString As String
        p_SerializationString = ""
        ' Only small graphs read the cache, so a full-size graph always reapplies current
        ' defaults.
        If p_SmallGraphForGridImage Then
            p_SerializationString = m_DefaultSerializationScatter
        End If
        ' Empty means no template yet (first small graph since the last reset) or a full-size
        ' request; either way a throwaway graph with one scatter curve is configured and
        ' serialized.
        If p_SerializationString = "" Then
            Dim l_DefaultGraph As New ScatterGraph(GraphUsage.Unspecified, "", m_AppContext)
            l_DefaultGraph.Curves.AddEx(CurveType.ScatterCurve, CurveClassification.Input, Nothing, "")
            ApplyDefaultGraphSettings(l_DefaultGraph)
            l_DefaultGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
            If p_SmallGraphForGridImage Then
                l_DefaultGraph.Legend.Visible = False
                l_DefaultGraph.Delimiters.Visible = False
                l_DefaultGraph.XAxis.DisplayGridLines = False
                l_DefaultGraph.XAxis.AutomaticTitleText = ""
                l_DefaultGraph.XAxis.ForceHorizontalTickLabels = False
                l_DefaultGraph.YAxis.DisplayGridLines = False
                l_DefaultGraph.YAxis.DisplayGridLines = False
                l_DefaultGraph.YAxis.AutomaticTitleText = ""
                l_DefaultGraph.ConfidenceEllipseDisplayMode = ConfidenceEllipseDisplayMode.Off
                l_DefaultGraph.Title.DescriptionIsAutomatic = True
                l_DefaultGraph.Title.MainTextIsAutomatic = True
            End If
            ' The template graph is only a source for the string and is disposed; the returned
            ' graph is built from the string below.
            p_SerializationString = l_DefaultGraph.SerializeToString()
            ' Cached only for small graphs, so up to one template is built per reset for all
            ' correlation tiles.
            If p_SmallGraphForGridImage Then m_DefaultSerializationScatter = p_SerializationString
            l_DefaultGraph.Dispose()
        End If

        Dim p_XValues As Double() = p_DataVariableX.DataSnapshot.RawData
        Dim p_YValues As Double() = p_DataVariableY.DataSnapshot.RawData

        ' Two-row matrix: row 0 holds X values and row 1 Y values, sized by X. For 1000 X values
        ' this is (1, 999), and Y must hold at least 1000 values or the copy loop fails.
        Dim p_DataMatrix(1, p_XValues.Length - 1) As Double

        For i As Integer = 0 To p_XValues.Length - 1
            p_DataMatrix(0, i) = p_XValues(i)
            p_DataMatrix(1, i) = p_YValues(i)
        Next i

        MakeScatterGraph = New ScatterGraph(GraphUsage.Unspecified, p_SerializationString, m_AppContext)

        ' The serialized template carries one curve, so curve 0 receives the paired data together
        ' with both standard deviations.
        MakeScatterGraph.Curves(0).ChangeDataSource(New ScatterDataSource(p_DataMatrix, p_DataVariableX.DataSnapshot.StdDev, p_DataVariableY.DataSnapshot.StdDev), "")

        MakeScatterGraph.XAxis.DateScaling = p_DataVariableX.DataSnapshot.ValuesAreDates
        MakeScatterGraph.YAxis.DateScaling = p_DataVariableY.DataSnapshot.ValuesAreDates
        MakeScatterGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = p_DataVariableX.ExcelNumberFormat
        MakeScatterGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = p_DataVariableY.ExcelNumberFormat
        MakeScatterGraph.PlotArea.WatermarkText = m_AppContext.GraphWatermarkText

        ' Full-size graphs label axes and the info panel with variable names; small tiles instead
        ' show the pair's correlation coefficient formatted to three decimals as the description.
        If Not p_SmallGraphForGridImage Then
            MakeScatterGraph.XAxis.AutomaticTitleText = p_DataVariableX.Name
            MakeScatterGraph.YAxis.AutomaticTitleText = p_DataVariableY.Name
            MakeScatterGraph.Curves(0).InfoPanelXLabel = p_DataVariableX.Name
            MakeScatterGraph.Curves(0).InfoPanelYLabel = p_DataVariableY.Name
        Else
            'for small image control, only show the correlation description, no title
            MakeScatterGraph.Title.AutomaticDescriptionText = StringUtil.RemoveLeadingString(m_DataSet.GetCorrelationCoefficient(p_DataVariableX.Index, p_DataVariableY.Index).ToString("N3"), "0")
        End If
    End Function
#End Region

    ''' <summary>
    ''' Empty in this class; called whenever a graph is made from an empty serialization or defaults
    ''' are reapplied, so overrides shape every default graph.
    ''' </summary>
    Protected Overridable Sub ApplyDefaultGraphSettings(ByVal p_Graph As Graph)
        'for derived class override
    End Sub

    ''' <summary>
    ''' The base class always answers False; the result is read only when UpdateWindow runs with
    ''' p_ReapplyDefaults.
    ''' </summary>
    Protected Overridable Function CumulativeDescendingPercentilesQuery() As Boolean
        'derived class override to enable cdp functionality
        Return False
    End Function

#Region "Graphing a DataSet Over Time"
    ''' <summary>
    ''' Any exception from the Excel charting request is swallowed, so a rejected request leaves the
    ''' window unchanged.
    ''' </summary>
    Private Sub GraphCtrl_ChartInExcelRequest(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphCtrl.ChartInExcelRequest
        Try
            m_AppContext.ChartInExcel(GraphCtrl.Graph)
        Catch ex As System.Exception
            'display rejected -- user didn't save view context menu or
            ' it was already displayed at the time that the Chart in Excel click was registered
        End Try
    End Sub
#End Region

#Region "Summary"
    ''' <summary>
    ''' First folds a pending settings change into the dirty bits, then performs initialization,
    ''' column configuration and a repaint in that order, skipping any whose bit is clear. Trace
    ''' from ShowWindow: 3 becomes 7, all three steps run, and the state returns to None.
    ''' </summary>
    Private Sub UpdateSummaryView()
        If m_ApplicationSettingsChangeFlags(DataViewDisplayMode.SummaryView) Then
            m_SummaryViewDirtyState = m_SummaryViewDirtyState Or _
                                    SummaryViewDirtyState.ColumnConfigurationChanged Or _
                                    SummaryViewDirtyState.InteriorRefreshNeeded
            m_ApplicationSettingsChangeFlags(DataViewDisplayMode.SummaryView) = False
        End If

        ' Initialization must come first because it clears and rebuilds the columns that the
        ' configuration step below adjusts.
        If (m_SummaryViewDirtyState And SummaryViewDirtyState.NeedsInitialization) Then UpdateSummaryView_Initialize()
        ' Column visibility and layout come from the settings, taking the cumulative descending
        ' percentile option into account.
        If (m_SummaryViewDirtyState And SummaryViewDirtyState.ColumnConfigurationChanged) Then _
            m_Settings.UpdateSummaryViewGridColumns(Me.GridSummary, m_UseCumulativeDescendingPercentiles, m_AppContext)
        ' A repaint makes the virtual grid ask again for every visible cell, so changed settings
        ' show up in values and thumbnails.
        If (m_SummaryViewDirtyState And SummaryViewDirtyState.InteriorRefreshNeeded) Then Me.GridSummary.Refresh()

        m_SummaryViewDirtyState = SummaryViewDirtyState.None
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch: clears rows and columns, lets the settings create the
    ''' columns, turns on virtual mode and adds one row per variable, hiding suppressed ones. Layout
    ''' is suspended so the rows are added in one pass.
    ''' </summary>
    Private Sub UpdateSummaryView_Initialize()
        With Me.GridSummary
            .SuspendLayout()
            .Font = New Font("Tahoma", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            ' Row count goes to 0 before the columns are cleared so no rows remain while the
            ' column set is replaced.
            .RowCount = 0
            .Columns.Clear()

            m_Settings.ConfigureSummaryViewGridColumns(Me.GridSummary, m_UseCumulativeDescendingPercentiles, m_AppContext)

            ' In virtual mode the grid stores no cell values; every value comes from
            ' GridSummary_CellValueNeeded on demand.
            .VirtualMode = True

            .RowTemplate.Height = SUMMARY_ROW_HEIGHT
            .RowHeadersWidth = SUMMARYVIEW_IMAGE_CACHE_SIZE
            ' Row i corresponds to data set variable i; the value, drag and report code all rely
            ' on this one-to-one mapping, with suppressed variables kept as hidden rows rather
            ' than removed.
            .RowCount = m_DataSet.Count
            For i As Integer = 0 To .RowCount - 1
                .Rows(i).Visible = Not m_DataSet(i).Suppressed
                .Rows(i).HeaderCell.Value = m_DataSet(i).Name
            Next i

            .ResumeLayout()
        End With
    End Sub

    ''' <summary>
    ''' Supplies cell values for the virtual grid by column name. The Graph column returns cached
    ''' histogram bytes, building and caching them on a miss; statistic columns format the
    ''' snapshot's values. Any exception leaves the cell without a value.
    ''' </summary>
    Private Sub GridSummary_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles GridSummary.CellValueNeeded
        Try
            Dim p_DataSnapshot As DataSnapshot = m_DataSet(e.RowIndex).DataSnapshot

            Select Case DirectCast(sender, DataGridView).Columns(e.ColumnIndex).Name
                Case "Graph"
                    ' The cache is Nothing after the window starts closing, and then the cell is
                    ' left without an image.
                    If Me.m_SummaryViewImageCache Is Nothing Then
                        Exit Select
                    End If
                    Dim l_Bytes() As Byte
                    ' Keys are per row, e.g. "Hist_3" for row 3, so a resized column keeps showing
                    ' the bitmap built at the old size until the cache is cleared.
                    l_Bytes = m_SummaryViewImageCache.GetItem_ByteArray("Hist_" & e.RowIndex)
                    If l_Bytes Is Nothing Then
                        Dim l_Graph As DistributionGraph
                        l_Graph = MakeHistogramGraph(m_DataSet(e.RowIndex), True)
                        ' Bitmap is 3 pixels smaller than the cell each way; a 120-wide column in
                        ' a 75-high row gives 117 by 72.
                        l_Graph.ConstructBitmapByteArray(GridSummary.Columns(e.ColumnIndex).Width - 3, _
                                             GridSummary.Rows(e.RowIndex).Height - 3, _
                                             True, l_Bytes)
                        Me.m_SummaryViewImageCache.AddItem("Hist_" & e.RowIndex, l_Bytes)
                        l_Graph.Dispose()
                    End If
                    e.Value = l_Bytes
                    Return

                ' Location statistics pass False and spread or shape statistics pass True as the
                ' second FormatDistributedValue argument.
                Case "Min" : e.Value = m_DataSet(e.RowIndex).FormatDistributedValue(p_DataSnapshot.Minimum, False) : Return
                Case "Mean" : e.Value = m_DataSet(e.RowIndex).FormatDistributedValue(p_DataSnapshot.Mean, False) : Return
                Case "Max" : e.Value = m_DataSet(e.RowIndex).FormatDistributedValue(p_DataSnapshot.Maximum, False) : Return
                ' Median is the value at cumulative probability 0.5.
                Case "Median" : e.Value = m_DataSet(e.RowIndex).FormatDistributedValue(p_DataSnapshot.PtoX(0.5), False) : Return
                Case "Mode" : e.Value = m_DataSet(e.RowIndex).FormatDistributedValue(p_DataSnapshot.Mode, False) : Return
                Case "SD" : e.Value = m_DataSet(e.RowIndex).FormatDistributedValue(p_DataSnapshot.StdDev, True) : Return
                Case "Variance" : e.Value = m_DataSet(e.RowIndex).FormatDistributedValue(p_DataSnapshot.Variance, True) : Return
                Case "Skewness" : e.Value = m_DataSet(e.RowIndex).FormatDistributedValue(p_DataSnapshot.Skewness, True) : Return
                Case "Kurtosis" : e.Value = m_DataSet(e.RowIndex).FormatDistributedValue(p_DataSnapshot.Kurtosis, True) : Return
                ' P1 and P2 are percentile columns whose probabilities come from the settings, so
                ' changing them in the column dialog changes these cells after the refresh.
                Case "P1" : e.Value = m_DataSet(e.RowIndex).FormatDistributedValue(p_DataSnapshot.PtoX(m_Settings.SummaryViewP1), False) : Return
                Case "P2" : e.Value = m_DataSet(e.RowIndex).FormatDistributedValue(p_DataSnapshot.PtoX(m_Settings.SummaryViewP2), False) : Return

                ' Count is the raw sample count and bypasses the variable's value formatting.
                Case "Count" : e.Value = p_DataSnapshot.Count : Return
                Case Else : e.Value = "" : Return
            End Select
        Catch ex As Exception
            'invalid request
        End Try
    End Sub

    ''' <summary>
    ''' A left press arms a drag only when it lands on a data cell of the Graph column. A right
    ''' press first makes the clicked cell current if it is not already selected, so the menu's Copy
    ''' acts on it, then opens the summary export menu.
    ''' </summary>
    Private Sub GridSummary_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridSummary.MouseDown
        If e.Button = MouseButtons.Left Then
            Dim l_HitInfo As DataGridView.HitTestInfo
            l_HitInfo = Me.GridSummary.HitTest(e.X, e.Y)
            ' Header hits return negative indexes and never arm a drag.
            If l_HitInfo.ColumnIndex < 0 Or l_HitInfo.RowIndex < 0 Then _
                Return
            If Me.GridSummary.Columns(l_HitInfo.ColumnIndex).Name <> "Graph" Then _
                Return

            l_HitInfo = Nothing
            m_DragStartPosition = e.Location

        ElseIf e.Button = MouseButtons.Right Then
            Dim l_HitInfo As DataGridView.HitTestInfo
            l_HitInfo = Me.GridSummary.HitTest(e.X, e.Y)

            'allow right-click on unselected item to select that item respectively
            If l_HitInfo.ColumnIndex >= 0 And l_HitInfo.RowIndex >= 0 Then
                ' Changing CurrentCell replaces the selection; an already-selected cell is left
                ' alone so a multi-cell selection survives the right-click.
                If Not Me.GridSummary.Rows(l_HitInfo.RowIndex).Cells(l_HitInfo.ColumnIndex).Selected Then
                    Me.GridSummary.CurrentCell = Me.GridSummary.Rows(l_HitInfo.RowIndex).Cells(l_HitInfo.ColumnIndex)
                End If
            End If

            l_HitInfo = Nothing
            SummaryView_DisplayExportMenu(Me.GridSummary, e.Location)
        End If
    End Sub

    ''' <summary>
    ''' Releasing the button without a drag disarms it.
    ''' </summary>
    Private Sub GridSummary_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridSummary.MouseUp
        m_DragStartPosition = Nothing
    End Sub

    ''' <summary>
    ''' Starts a drag once the armed left button has moved at least 5 units from the press point
    ''' over column 0 of a data row. DoDragDrop blocks until the drop ends; afterwards a full-size
    ''' histogram is built and sent with the screen cursor position through GraphDragEvent.
    ''' </summary>
    Private Sub GridSummary_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridSummary.MouseMove
        If e.Button <> MouseButtons.Left Then Return
        If m_DragStartPosition.IsEmpty Then Return
        If DrawingUtil.PointDistance(e.Location, m_DragStartPosition) < 5 Then Return

        Dim l_HitInfo As DataGridView.HitTestInfo
        l_HitInfo = Me.GridSummary.HitTest(e.Location.X, e.Location.Y)
        ' Column 0 is checked by position here, while the press handler checked by the column name
        ' "Graph".
        If l_HitInfo.ColumnIndex <> 0 Or l_HitInfo.RowIndex < 0 Then Return

        Dim l_DataVariable As DataVariable = m_DataSet(l_HitInfo.RowIndex)
        l_HitInfo = Nothing

        Dim dataObj As New DataObject
        ' The data object carries the grid itself under the "GalvatorGraphDrag" format; the graph
        ' is sent only through the event raised after the drop.
        dataObj.SetData("GalvatorGraphDrag", GridSummary)
        GridSummary.AllowDrop = True
        ' AllowDrop is on only for the duration of this call. The DoDragDrop result is not
        ' examined, so the event below follows every drag started here.
        GridSummary.DoDragDrop(dataObj, DragDropEffects.Copy)
        GridSummary.AllowDrop = False
        m_DragStartPosition = Nothing

        Dim l_Graph As Graph
        l_Graph = MakeHistogramGraph(l_DataVariable, False)
        RaiseEvent GraphDragEvent(Me, New DataViewDragDropEventArgs(System.Windows.Forms.Cursor.Position, l_Graph))
    End Sub

    ''' <summary>
    ''' Replaces the default drag cursors with the resource cursor built in ShowWindow.
    ''' </summary>
    Private Sub GridSummary_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles GridSummary.GiveFeedback
        e.UseDefaultCursors = False
        System.Windows.Forms.Cursor.Current = m_DragCursor
    End Sub

    ''' <summary>
    ''' Copy is always offered; Report in Excel appears only when the context has an Excel
    ''' application.
    ''' </summary>
    Private Sub SummaryView_DisplayExportMenu(ByVal p_OwnerControl As Control, ByVal p_Position As Point)
        If Not m_ContextMenu Is Nothing Then
            m_ContextMenu.Dispose()
            m_ContextMenu = Nothing
        End If

        m_ContextMenu = New ContextMenuStrip

        'Add menu items
        m_ContextMenu.Items.Add(New ToolStripMenuItem(m_StringServer.GetResourceString("*MenuItem_Copy"), Nothing, New System.EventHandler(AddressOf SummaryView_CopyMenuItemInvoked)))
        If Not m_AppContext.ExcelApplication Is Nothing Then
            m_ContextMenu.Items.Add(New ToolStripMenuItem(m_StringServer.GetResourceString("*MenuItem_ReportInExcel"), Nothing, New System.EventHandler(AddressOf SummaryView_ReportInExcelMenuItemInvoked)))
        End If

        SendKeys.SendWait("%")
        m_ContextMenu.Show(p_OwnerControl, p_Position)
    End Sub

    ''' <summary>
    ''' With exactly one selected cell in the Graph column, the histogram is copied as a bitmap
    ''' sized like the cell thumbnail. Otherwise the grid's text is copied with each pair of
    ''' adjacent tabs collapsed to one.
    ''' </summary>
    Private Sub SummaryView_CopyMenuItemInvoked(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.GridSummary.SelectedCells.Count = 1 Then
            If Me.GridSummary.Columns(Me.GridSummary.SelectedCells(0).ColumnIndex).Name = "Graph" Then
                Dim p_Row As Integer = Me.GridSummary.SelectedCells(0).RowIndex
                Dim p_Column As Integer = Me.GridSummary.SelectedCells(0).ColumnIndex
                Dim l_Graph As Graph = MakeHistogramGraph(m_DataSet(p_Row), True)
                l_Graph.CopyToClipoard(ImageClipboardFormat.Bitmap, True, Me.GridSummary.Columns(p_Column).Width - 3, Me.GridSummary.Rows(p_Row).Height - 3, False)
                Return
            End If
        End If

        ' The clipboard content covers the selected cells, as produced by the grid's current copy
        ' mode.
        Dim l_DataObject As DataObject = Me.GridSummary.GetClipboardContent()
        Dim l_Text As String

        ' For example "Mean<TAB><TAB>4.2" becomes "Mean<TAB>4.2".
        l_Text = Replace(l_DataObject.GetText, Chr(9) & Chr(9), Chr(9))
        Clipboard.SetDataObject(New DataObject("System.String", l_Text))
    End Sub

    ''' <summary>
    ''' Writes a summary report to a new worksheet: header, then the grid text pasted through the
    ''' clipboard, then formatting, then one histogram picture per visible row centred in the second
    ''' column. Workbook and worksheet are disposed in Finally.
    ''' </summary>
    Private Sub SummaryView_ReportInExcelMenuItemInvoked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim l_ReportBook As ExcelReportWorkbook = m_AppContext.GetReportWorkbook()
        ' No report workbook means nothing is created and nothing needs disposing.
        If l_ReportBook Is Nothing Then Return

        Dim l_ReportSheet As ExcelReportWorksheet
        l_ReportSheet = l_ReportBook.NewReportWorksheet(m_StringServer.GetResourceString("*ReportWorksheetName_DataView"))

        Try
            l_ReportSheet.AddHeaderRange(m_StringServer.GetResourceString("*ReportWorksheetHeaderText_DataSummaryReport") _
            , New String() {m_StringServer.GetResourceString("*ReportWorksheetSubHeaderText_DataRange") & vbTab & m_DataSet.DisplayName})

            l_ReportSheet.AdvanceCurrentCell(1, 0)

            'If no variables, don't try to paste anything
            Dim l_UnsuppressedVariableCount As Integer = m_DataSet.NumUnsuppressedVariables
            ' Returning here still runs the Finally block, so the header-only sheet is kept and
            ' the objects are released.
            If l_UnsuppressedVariableCount = 0 Then Return

            'Copy a textual representation of the grid to the clipboard so that it can be pasted into the worksheet
            GridSummary.SelectAll()
            ' Header text is forced into the copied text for the paste, then the grid's copy mode
            ' is restored so ordinary copies are unaffected.
            GridSummary.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
            Clipboard.SetDataObject(GridSummary.GetClipboardContent)
            GridSummary.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithAutoHeaderText

            'Paste into the new worksheet. Then reshape the pasted range so that we can format it. Note that
            ' we need it resized before running a band. But the pasting done by a band isn't done through
            ' an Excel.Range object so there's no resize problems on output.
            Dim l_Range As Microsoft.Office.Interop.Excel.Range 'Source and selection after paste
            l_Range = l_ReportSheet.CurrentCell
            ' One row per unsuppressed variable plus a header row, one column per visible summary
            ' column plus the name column. With 4 unsuppressed variables and 5 visible columns
            ' this is 5 rows by 6 columns.
            l_Range = ExcelUtil.RangeResize(l_Range, l_UnsuppressedVariableCount + 1, m_Settings.SummaryViewNumVisibleColumns + 1)
            Dim l_HeaderRange As Microsoft.Office.Interop.Excel.Range = DirectCast(l_Range.Rows(1), Microsoft.Office.Interop.Excel.Range)
            Dim l_DataRange As Microsoft.Office.Interop.Excel.Range

            ' Data range is the report range minus its header row; in the example, 4 rows starting
            ' one row down.
            l_DataRange = ExcelUtil.RangeOffset(ExcelUtil.RangeResize(l_Range, l_Range.Rows.Count - 1, Int32.MinValue), 1, 0)

            'Paste content that corresponds to text summary fields
            l_ReportSheet.ExcelWorksheet.Paste(l_Range)

            'assign headers
            DirectCast(l_HeaderRange.Cells(1), Microsoft.Office.Interop.Excel.Range).Value = m_StringServer.GetResourceString("*SummaryColumnName_Name")

            l_Range.Font.Bold = False
            l_Range.ColumnWidth = 15

            'draw borders and headers for text fields
            l_Range.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium
            l_Range.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium
            l_Range.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium
            l_Range.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium
            l_Range.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft

            l_HeaderRange.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin

            l_DataRange.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlHairline
            l_DataRange.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideHorizontal).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlHairline

            ' Tall data rows leave room for the histogram pictures pasted below.
            l_DataRange.RowHeight = 60

            'Variables for image placement in Excel
            Dim l_LeftOffset As Single
            Dim l_HeaderCellIndex As Integer
            Dim l_TopOffset As Single

            ' Horizontal centre of the report's second column; each picture is centred on it.
            l_LeftOffset = CType(DirectCast(l_Range.Columns(2), Microsoft.Office.Interop.Excel.Range).Left, Single) + (CType(DirectCast(l_Range.Columns(2), Microsoft.Office.Interop.Excel.Range).Width, Single) / 2)

            'paste in images
            l_HeaderCellIndex = 0
            ' Hidden (suppressed) rows were not pasted, so a separate counter tracks which report
            ' row each visible variable landed in.
            For i As Integer = 0 To Me.GridSummary.Rows.Count - 1
                If Me.GridSummary.Rows(i).Visible Then
                    l_HeaderCellIndex += 1  'assume lead header is hidden in GridSummary

                    Dim l_MemoryStream As System.IO.MemoryStream
                    ' In virtual mode reading Value raises CellValueNeeded, so the bytes come from
                    ' the image cache or are built on the spot.
                    l_MemoryStream = New IO.MemoryStream(DirectCast(Me.GridSummary.Rows(i).Cells(0).Value, Byte()))
                    Dim l_Bitmap As New Bitmap(l_MemoryStream)
                    System.Windows.Forms.Clipboard.SetImage(l_Bitmap)
                    l_Bitmap.Dispose()
                    l_MemoryStream.Dispose()
                    ' Pasting an image adds a new shape; it is taken to be the last item in the
                    ' Shapes collection.
                    l_ReportSheet.ExcelWorksheet.Paste(l_Range)

                    'Align the pasted bitmap with the cell the report item belongs to.
                    Dim p_PastedShape As Microsoft.Office.Interop.Excel.Shape = l_ReportSheet.ExcelWorksheet.Shapes.Item(l_ReportSheet.ExcelWorksheet.Shapes.Count)
                    p_PastedShape.Left = l_LeftOffset - (p_PastedShape.Width / 2)
                    ' Vertical centre of report row l_HeaderCellIndex + 1; the first visible
                    ' variable has index 1 and lands in row 2, just under the header.
                    p_PastedShape.Top = (CType(DirectCast(l_Range.Rows(l_HeaderCellIndex + 1), Microsoft.Office.Interop.Excel.Range).Top, Single) + (CType(DirectCast(l_Range.Rows(l_HeaderCellIndex + 1), Microsoft.Office.Interop.Excel.Range).Height, Single) / 2)) - (p_PastedShape.Height / 2)
                    p_PastedShape = Nothing
                End If
            Next i

            l_ReportSheet.AddSpacingColumn()

        Finally
            If Not l_ReportBook Is Nothing Then
                l_ReportBook.Dispose()
                l_ReportBook = Nothing
            End If
            If Not l_ReportSheet Is Nothing Then
                l_ReportSheet.Dispose()
                l_ReportSheet = Nothing
            End If
        End Try
    End Sub

#Region "Summary Configuration"
    ''' <summary>
    ''' Opens the column dialog against the live settings; only when it returns True are the columns
    ''' reconfigured and the grid repainted through UpdateWindow(False).
    ''' </summary>
    Sub SummaryView_ChangeColumnConfiguration()
        Dim l_Dialog As New DataViewerSummaryColumnConfigurationDialog
        If l_Dialog.ShowWindow(Me, m_AppContext, m_Settings, m_UseCumulativeDescendingPercentiles) Then
            m_SummaryViewDirtyState = (m_SummaryViewDirtyState Or _
                                      SummaryViewDirtyState.ColumnConfigurationChanged Or _
                                      SummaryViewDirtyState.InteriorRefreshNeeded)
            UpdateWindow(False)
        End If
    End Sub

    Public Event ApplicationDefaultsChanged(ByVal sender As Object, ByVal e As DataViewerApplicationDefaultsChangedEventArgs)
    ''' <summary>
    ''' Exceptions thrown by handlers are ignored, so raising this event never interrupts the
    ''' caller.
    ''' </summary>
    Friend Sub RaiseApplicationDefaultsChangedEvent(ByVal p_NewSettingsBlob As String)

        On Error Resume Next
        RaiseEvent ApplicationDefaultsChanged(Me, New DataViewerApplicationDefaultsChangedEventArgs(p_NewSettingsBlob))
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Carries the new settings blob to ApplicationDefaultsChanged handlers unchanged.
    ''' </summary>
    Public Class DataViewerApplicationDefaultsChangedEventArgs
        Public Sub New(ByVal p_SerializationBlob As String)
            m_SerializationBlob = p_SerializationBlob
        End Sub

        Public ReadOnly Property SerializationBlob() As String
            Get
                Return m_SerializationBlob
            End Get
        End Property

        Private m_SerializationBlob As String
    End Class
#End Region


    ''' <summary>
    ''' Stores each resized column's width multiplied by the window's DPI scale factor. The column
    ''' index is cast to DataViewerSummaryColumn, so grid column order must match that enumeration.
    ''' </summary>
    Private Sub GridSummary_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles GridSummary.ColumnWidthChanged
        m_Settings.SummaryViewColumnWidth(CType(e.Column.Index, DataViewerSummaryColumn)) = CInt(e.Column.Width * WinFormUtil.DPIScaleFactor(Me))
    End Sub

#End Region

#Region "Correlation"
    ''' <summary>
    ''' First call labels rows and columns with every variable name and hides suppressed ones, so
    ''' image indexes equal data set indexes. A raised settings flag then forces all tiles to be
    ''' requested again.
    ''' </summary>
    Private Sub UpdateCorrelationView()
        If Not m_CorrelationViewInitialized Then
            Dim labels(m_DataSet.Count - 1) As String
            For i As Integer = 0 To m_DataSet.Count - 1
                labels(i) = m_DataSet(i).Name
            Next i
            ' Tiles use the 260 by 200 correlation size constants.
            Me.ImageGridCorrelation.ConfigureControl(labels, labels, CORRELATION_GRAPH_WIDTH, CORRELATION_GRAPH_HEIGHT, -1, -1, True)
            Me.ImageGridCorrelation.ImageDragAndDropEnabled = True

            'image grid doesn't know about suppressed dataset variables, so make them hidden
            For i As Integer = 0 To m_DataSet.Count - 1
                ' Each suppressed variable hides both its row and its column, keeping the matrix
                ' square.
                If m_DataSet(i).Suppressed Then
                    Me.ImageGridCorrelation.RowVisible(i) = False
                    Me.ImageGridCorrelation.ColumnVisible(i) = False
                End If
            Next i

            m_CorrelationViewInitialized = True
        End If

        ' The flag is still raised from ShowWindow on the first visit, so the first display also
        ' performs a full refresh.
        If m_ApplicationSettingsChangeFlags(DataViewDisplayMode.CorrelationView) Then
            m_ApplicationSettingsChangeFlags(DataViewDisplayMode.CorrelationView) = False
            Me.ImageGridCorrelation.Refresh(True)
        End If
    End Sub

    ''' <summary>
    ''' Supplies one tile: the diagonal shows a small histogram, off-diagonal cells show a small
    ''' scatter with the column's variable on X and the row's on Y. Row 2, column 0 plots variable 0
    ''' against variable 2.
    ''' </summary>
    Private Sub ImageGridCorrelation_ImageRequest(ByVal p_Sender As Object, ByVal p_EventArgs As ImageGridRequestEventArgs) Handles ImageGridCorrelation.ImageRequest
        Dim l_Graph As Graph
        If p_EventArgs.RowIndex = p_EventArgs.ColumnIndex Then
            l_Graph = MakeHistogramGraph(m_DataSet(p_EventArgs.RowIndex), True)
        Else
            l_Graph = MakeScatterGraph(m_DataSet(p_EventArgs.ColumnIndex), m_DataSet(p_EventArgs.RowIndex), True)
        End If
        ' The bitmap is drawn at the size the grid asks for; the graph itself is disposed at the
        ' end either way.
        Dim p_Bitmap As Bitmap = l_Graph.ConstructBitmap(New Size(p_EventArgs.Width, p_EventArgs.Height), False)

        ' A graph with error text yields no image and its bitmap is disposed here; otherwise the
        ' grid takes the bitmap and is told to dispose it.
        If l_Graph.ErrorText <> "" Then
            p_Bitmap.Dispose()
            p_EventArgs.ImageShouldBeDisposed = False
            p_EventArgs.Image = Nothing
        Else
            p_EventArgs.ImageShouldBeDisposed = True
            p_EventArgs.Image = p_Bitmap
        End If

        l_Graph.Dispose()
    End Sub

    ''' <summary>
    ''' Right-click on the matrix opens the correlation export menu at the mouse position.
    ''' </summary>
    Private Sub ImageGridCorrelation_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ImageGridCorrelation.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            CorrelationView_DisplayExportMenu(Me.ImageGridCorrelation, e.Location)
        End If
    End Sub

    ''' <summary>
    ''' Matrix in Excel appears only with an Excel application present; Copy is always added.
    ''' </summary>
    Private Sub CorrelationView_DisplayExportMenu(ByVal p_OwnerControl As Control, ByVal p_Position As Point)
        If Not m_ContextMenu Is Nothing Then
            m_ContextMenu.Dispose()
            m_ContextMenu = Nothing
        End If

        m_ContextMenu = New ContextMenuStrip

        'Add menu items
        If Not m_AppContext.ExcelApplication Is Nothing Then
            m_ContextMenu.Items.Add(New ToolStripMenuItem(m_StringServer.GetResourceString("*MenuItem_MatrixInExcel"), Nothing, New System.EventHandler(AddressOf CorrelationView_MatrixInExcelMenuItemInvoked)))
        End If
        m_ContextMenu.Items.Add(New ToolStripMenuItem(m_StringServer.GetResourceString("*MenuItem_Copy"), Nothing, New System.EventHandler(AddressOf CorrelationView_CopyMenuItemInvoked)))

        SendKeys.SendWait("%")
        Application.DoEvents()
        m_ContextMenu.Show(p_OwnerControl, p_Position)
    End Sub

    ''' <summary>
    ''' Writes the lower triangle of the correlation matrix of unsuppressed variables, with the
    ''' diagonal, into a user-chosen Excel range, with names along the top row and left column.
    ''' Cells above the diagonal are left empty.
    ''' </summary>
    Private Sub CorrelationView_MatrixInExcelMenuItemInvoked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim p_Variables As New List(Of DataVariable)

        For i As Integer = 0 To Me.m_DataSet.Count - 1
            If Not Me.m_DataSet(i).Suppressed Then
                p_Variables.Add(Me.m_DataSet(i))
            End If
        Next

        ' With no unsuppressed variables nothing is written and the user is not prompted.
        Dim p_UnsuppressedDataSetCount As Integer = p_Variables.Count
        If p_UnsuppressedDataSetCount = 0 Then Return

        Dim p_TargetRange As Microsoft.Office.Interop.Excel.Range
        p_TargetRange = ExcelUtil.RangeQueryUser(m_AppContext.ExcelApplication, Me _
            , m_StringServer.GetResourceString("*PromptMessage_MatrixStartingCell"), m_AppContext.DefaultWindowCaption, "", True)
        If p_TargetRange Is Nothing Then Return
        ' Starting cell grows to count + 1 square; for 3 variables, 4 by 4. A non-empty target
        ' asks before overwriting.
        p_TargetRange = p_TargetRange.Resize(p_UnsuppressedDataSetCount + 1, p_UnsuppressedDataSetCount + 1)
        If Not ExcelUtil.RangeIsEmpty(p_TargetRange) Then
            If Not m_AppContext.DisplayDialogYesNoQuery(Me, Localization.GetCommonString(CommonString.QueryOverwriteReportExcelRange, m_AppContext), Nothing, Nothing) Then Return
        End If

        ' the +1 grows the array by one for placing the headers
        Dim DataArray(p_UnsuppressedDataSetCount, p_UnsuppressedDataSetCount) As Object

        ' DataArray(n, n) has indexes 0 to n in each dimension, so with 3 variables it is 4 by 4
        ' and matches the resized range; row 0 and column 0 hold names.
        For i As Integer = 0 To p_UnsuppressedDataSetCount - 1
            DataArray(i + 1, 0) = p_Variables(i).Name
            DataArray(0, i + 1) = p_Variables(i).Name
            ' j stops at i, so only the lower triangle and the diagonal are filled.
            For j As Integer = 0 To i
                DataArray(i + 1, j + 1) = Me.m_DataSet.GetCorrelationCoefficient(p_Variables(i).Index, p_Variables(j).Index)
            Next
        Next

        'turn off display
        m_AppContext.ExcelApplication.ScreenUpdating = False
        ' Screen updating is restored in Finally even if writing or formatting fails.
        Try
            ' insert correlation data into range - note Variant implicit conversion 
            p_TargetRange.Value = DataArray

            ApplyStandardTableFormatting(p_TargetRange, True)

            ' format correlation data range
            Dim p_TargetDataRange As Microsoft.Office.Interop.Excel.Range
            ' Data block excludes the name row and column: offset one each way, n by n.
            p_TargetDataRange = p_TargetRange.Offset(1, 1).Resize(p_UnsuppressedDataSetCount, p_UnsuppressedDataSetCount)
            p_TargetDataRange.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight
            p_TargetDataRange.Interior.Color = 13434879
            p_TargetDataRange.NumberFormat = "0.000"
            p_TargetDataRange = Nothing

            ' Leaves the finished table selected in Excel.
            ExcelUtil.RangeSelect(p_TargetRange)
        Finally
            'return the screen updating to enabled
            m_AppContext.ExcelApplication.ScreenUpdating = True
        End Try
    End Sub

    ''' <summary>
    ''' Standard formatting for tables output in Excel.
    ''' </summary>
    ''' <param name="p_Range">The range to be formatted</param>
    ''' <param name="p_ApplyHeaderColorToFirstColumn">True if formatting should be applied to the first column as well</param>
    Private Sub ApplyStandardTableFormatting(ByVal p_Range As Microsoft.Office.Interop.Excel.Range, ByVal p_ApplyHeaderColorToFirstColumn As Boolean)
        With p_Range
            .Font.Size = 9

            .BorderAround(Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous, Microsoft.Office.Interop.Excel.XlBorderWeight.xlThick, Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexAutomatic)
            .Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideHorizontal).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlHairline
            .Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical).Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlHairline
        End With

        'format header
        With DirectCast(p_Range.Rows(1), Microsoft.Office.Interop.Excel.Range)
            ' The header row gets a double bottom border, centred text and the same grey fill used
            ' below for the first column.
            .Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlDouble
            .HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            .Interior.Color = RGB(192, 192, 192)
        End With

        'format header text
        With DirectCast(p_Range.Columns(1), Microsoft.Office.Interop.Excel.Range)
            ' First column is left-aligned; the header fill is added only when requested.
            .HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
            If p_ApplyHeaderColorToFirstColumn Then
                .Interior.Color = RGB(192, 192, 192)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Copies the current tile's bitmap; the Using block disposes it after the clipboard call.
    ''' </summary>
    Private Sub CorrelationView_CopyMenuItemInvoked(ByVal sender As Object, ByVal e As System.EventArgs)
        Using p_Bitmap As Bitmap = Me.ImageGridCorrelation.CurrentImageBitmap
            If Not p_Bitmap Is Nothing Then
                Clipboard.SetImage(p_Bitmap)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Called when a tile drag finishes: builds a full-size histogram for a diagonal tile or a
    ''' full-size scatter otherwise, and raises GraphDragEvent at the location the image grid
    ''' reports.
    ''' </summary>
    Private Sub ImageGridCorrelation_ImageDragCompleted(ByVal p_Sender As Object, ByVal p_EventArgs As ImageGridImageDragEventArgs) Handles ImageGridCorrelation.ImageDragCompleted
        Dim l_Graph As Graph
        If p_EventArgs.RowIndex = p_EventArgs.ColumnIndex Then
            l_Graph = MakeHistogramGraph(m_DataSet(p_EventArgs.RowIndex), False)
        Else
            l_Graph = MakeScatterGraph(m_DataSet(p_EventArgs.ColumnIndex), m_DataSet(p_EventArgs.RowIndex), False)
        End If

        RaiseEvent GraphDragEvent(Me, New DataViewDragDropEventArgs(p_EventArgs.Location, l_Graph))
    End Sub
#End Region

#Region "Trend"
    ''' <summary>
    ''' Builds the trend graph once from the persisted serialization, then reapplies defaults on a
    ''' raised settings flag, rebuilds the shared summary data if needed and rebinds it when
    ''' variables are dirty. The shared source is Nothing when no variables are selected, so each
    ''' call then retries building it and rebinds Nothing.
    ''' </summary>
    Private Sub UpdateTrendView()
        If m_TrendGraph Is Nothing Then
            m_TrendGraph = MakeNewTrendGraph(m_Settings.TrendGraphSerialization)
            ' The new graph already has the current percentile option, so the settings flag is
            ' cleared to avoid applying defaults on top of a restored layout.
            m_ApplicationSettingsChangeFlags(DataViewDisplayMode.TrendView) = False
            m_TrendVariablesAreDirty = True
        End If
        If m_ApplicationSettingsChangeFlags(DataViewDisplayMode.TrendView) Then
            m_ApplicationSettingsChangeFlags(DataViewDisplayMode.TrendView) = False
            ApplyDefaultGraphSettings(m_TrendGraph)
            m_TrendGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
        End If

        ' Either view can create the shared source; whichever does also marks its own variables
        ' dirty, and the selection dialog marks both.
        If m_SummaryDataSource Is Nothing Then
            m_SummaryDataSource = MakeSummaryDataSource()
            m_TrendVariablesAreDirty = True
        End If
        If m_TrendVariablesAreDirty Then
            m_TrendGraph.GlobalDataSource = m_SummaryDataSource
            ' Date scaling and number format are taken from the data set's first variable.
            m_TrendGraph.YAxis.DateScaling = m_DataSet(0).DataSnapshot.ValuesAreDates
            m_TrendGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = m_DataSet(0).ExcelNumberFormat
            m_TrendVariablesAreDirty = False
        End If
    End Sub

    ''' <summary>
    ''' Empty serialization means a default graph, so defaults are applied only then; the percentile
    ''' option and watermark are set in both cases.
    ''' </summary>
    Private Function MakeNewTrendGraph(ByVal p_SerializationString As String) As SummaryTrendGraph
        MakeNewTrendGraph = New SummaryTrendGraph(GraphUsage.Unspecified, p_SerializationString, m_AppContext)

        If p_SerializationString = "" Then
            ApplyDefaultGraphSettings(MakeNewTrendGraph)
        End If
        MakeNewTrendGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
        MakeNewTrendGraph.PlotArea.WatermarkText = m_AppContext.GraphWatermarkText
    End Function
#End Region

#Region "Boxplot"
    ''' <summary>
    ''' Same sequence as UpdateTrendView, for the box-plot graph and its own flags, sharing the same
    ''' SummaryDataSource.
    ''' </summary>
    Private Sub UpdateBoxplotView()
        If m_BoxWhiskerGraph Is Nothing Then
            m_BoxWhiskerGraph = MakeNewBoxplotGraph(m_Settings.BoxplotSerialization)
            m_ApplicationSettingsChangeFlags(DataViewDisplayMode.BoxplotView) = False
            m_BoxPlotVariablesAreDirty = True
        End If
        If m_ApplicationSettingsChangeFlags(DataViewDisplayMode.BoxplotView) Then
            m_ApplicationSettingsChangeFlags(DataViewDisplayMode.BoxplotView) = False
            ApplyDefaultGraphSettings(m_BoxWhiskerGraph)
            m_BoxWhiskerGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
        End If

        If m_SummaryDataSource Is Nothing Then
            m_SummaryDataSource = MakeSummaryDataSource()
            m_BoxPlotVariablesAreDirty = True
        End If
        If m_BoxPlotVariablesAreDirty Then
            m_BoxWhiskerGraph.GlobalDataSource = m_SummaryDataSource
            m_BoxWhiskerGraph.YAxis.DateScaling = m_DataSet(0).DataSnapshot.ValuesAreDates
            m_BoxWhiskerGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = m_DataSet(0).ExcelNumberFormat
            m_BoxPlotVariablesAreDirty = False
        End If
    End Sub

    ''' <summary>
    ''' Mirrors MakeNewTrendGraph: defaults only for an empty serialization, percentile option and
    ''' watermark always.
    ''' </summary>
    Private Function MakeNewBoxplotGraph(ByVal p_SerializationString As String) As SummaryBoxWhiskerGraph
        MakeNewBoxplotGraph = New SummaryBoxWhiskerGraph(GraphUsage.Unspecified, p_SerializationString, m_AppContext)

        If p_SerializationString = "" Then
            ApplyDefaultGraphSettings(MakeNewBoxplotGraph)
        End If
        MakeNewBoxplotGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
        MakeNewBoxplotGraph.PlotArea.WatermarkText = m_AppContext.GraphWatermarkText
    End Function

#End Region

#Region "General Trend/Boxplot Routine"
    ''' <summary>
    ''' Builds a 1 by N summary table, one column per selected variable, with mean, mode, extremes,
    ''' standard deviation and the 1st through 99th percentiles, labelled with variable names.
    ''' Returns Nothing when the selection is empty.
    ''' </summary>
    Private Function MakeSummaryDataSource() As SummaryDataSource
        If m_Settings.TrendAndBoxplotGraphVariables.Count = 0 Then Return Nothing
        MakeSummaryDataSource = New SummaryDataSource(1, m_Settings.TrendAndBoxplotGraphVariables.Count)

        ' Array bound (0, N - 1) gives one row and N columns; for 3 variables, indexes (0,0) to
        ' (0,2).
        Dim p_SummaryArray(0, m_Settings.TrendAndBoxplotGraphVariables.Count - 1) As SummaryStatistics
        Dim p_Labels(m_Settings.TrendAndBoxplotGraphVariables.Count - 1) As String
        Dim p_DataSnapshot As DataSnapshot
        Dim p_DataVariable As DataVariable
        For i As Integer = 0 To m_Settings.TrendAndBoxplotGraphVariables.Count - 1
            p_DataVariable = m_Settings.TrendAndBoxplotGraphVariables(i)
            p_DataSnapshot = p_DataVariable.DataSnapshot
            With p_SummaryArray(0, i)
                .Mean = p_DataSnapshot.Mean
                .Mode = p_DataSnapshot.Mode
                .Minimum = p_DataSnapshot.Minimum
                .Maximum = p_DataSnapshot.Maximum
                .StdDeviation = p_DataSnapshot.StdDev
                ' Percentiles come from PtoX at fixed probabilities, e.g. 0.25 for P25 and 0.5 for
                ' P50.
                .P1 = p_DataSnapshot.PtoX(0.01)
                .P5 = p_DataSnapshot.PtoX(0.05)
                .P10 = p_DataSnapshot.PtoX(0.1)
                .P25 = p_DataSnapshot.PtoX(0.25)
                .P50 = p_DataSnapshot.PtoX(0.5)
                .P75 = p_DataSnapshot.PtoX(0.75)
                .P90 = p_DataSnapshot.PtoX(0.9)
                .P95 = p_DataSnapshot.PtoX(0.95)
                .P99 = p_DataSnapshot.PtoX(0.99)
            End With
            p_Labels(i) = p_DataVariable.Name
        Next i

        MakeSummaryDataSource.SetData(p_SummaryArray)
        MakeSummaryDataSource.SetOutputLabels(p_Labels)
    End Function

    ''' <summary>
    ''' The menu is the graph's own context menu converted to a WinForms strip; it is not stored in
    ''' m_ContextMenu.
    ''' </summary>
    Private Sub TrendOrBoxPlotView_DisplayExportMenu(ByVal p_OwnerControl As Control, ByVal p_Position As Point)
        Dim l_Menu As ContextMenuStrip
        l_Menu = GraphCtrl.Graph.CreateContextMenu(Nothing, True).ConvertToNETNativeContextMenu()
        l_Menu.Show(p_OwnerControl, p_Position)
    End Sub

    ''' <summary>
    ''' Lets the user choose up to 500 variables for trend and box plot. On confirmation both views
    ''' are marked dirty and the shared data source is dropped, so the view shown next rebuilds it.
    ''' </summary>
    Private Sub TrendOrBoxPlotView_ChangeVariablesToGraph()
        Dim l_Dialog As New DataViewerSelectVariablesDialog
        If l_Dialog.ShowWindow(Me, m_AppContext, m_DataSet, m_Settings.TrendAndBoxplotGraphVariables, 500) Then
            m_TrendVariablesAreDirty = True
            m_BoxPlotVariablesAreDirty = True

            'we just changed which variables should summarized. Delete summary records so that they regenerate
            m_SummaryDataSource = Nothing
            ' Only the current view rebuilds now; the other one sees its dirty flag when selected.
            UpdateWindow(False)
        End If
    End Sub
#End Region

#Region "Trend Serialization"
    ''' <summary>
    ''' Returns the trend graph's serialization, or an empty string when it matches a freshly made
    ''' default graph, so only real customizations are persisted. Data-specific parts are cleared on
    ''' the live graph first; only FormClosing calls this.
    ''' </summary>
    Private Function TrendGraphSerializationString() As String
        If m_TrendGraph Is Nothing Then Throw New NullReferenceException("TrendGraph")

        'Need to confirm that graph is in a state where it could be recreated without 
        ' a DataSet. First remove anything that refers to the DataSet.
        ' Because of the current summary datasource data, we explicitly reserialize with the same result
        ' Then clear out any output data
        For Each l_Curve As GraphCurve In m_TrendGraph.Curves
            l_Curve.Description = ""
        Next l_Curve
        ' Date scaling, number format and curve descriptions come from the data set, so they are
        ' blanked to make the string comparable with a data-free default.
        m_TrendGraph.YAxis.DateScaling = False
        m_TrendGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = ""
        m_TrendGraph.CalculateManually()
        Dim p_NewSerializationString As String = m_TrendGraph.SerializeToString

        Dim l_TestGraph As SummaryTrendGraph
        ' The comparison graph is built with the current defaults and percentile option, so
        ' equality means nothing was customized.
        l_TestGraph = MakeNewTrendGraph("")
        For i As Integer = 0 To l_TestGraph.Curves.Count - 1
            l_TestGraph.Curves(0).Description = ""
        Next i
        l_TestGraph.CalculateManually()

        Dim p_InitialDefaultSerializationString As String = l_TestGraph.SerializeToString

        ' An empty return tells the next session to start from defaults instead of a stored
        ' layout.
        If p_NewSerializationString = p_InitialDefaultSerializationString Then
            Return ""
        Else
            Return p_NewSerializationString
        End If
    End Function

    ''' <summary>
    ''' Same comparison as TrendGraphSerializationString, applied to the box-plot graph.
    ''' </summary>
    Private Function BoxPlotSerializationString() As String
        If m_BoxWhiskerGraph Is Nothing Then Throw New NullReferenceException("BoxWhiskerGraph")

        'Need to confirm that graph is in a state where it could be recreated without 
        ' a DataSet. First remove anything that refers to the DataSet.
        ' Because of the current summary datasource data, we explicitly reserialize with the same result
        ' Then clear out any output data
        For Each l_Curve As GraphCurve In m_BoxWhiskerGraph.Curves
            l_Curve.Description = ""
        Next l_Curve
        m_BoxWhiskerGraph.YAxis.DateScaling = False
        m_BoxWhiskerGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = ""
        m_BoxWhiskerGraph.CalculateManually()
        Dim p_NewSerializationString As String = m_BoxWhiskerGraph.SerializeToString

        Dim l_TestGraph As SummaryBoxWhiskerGraph
        l_TestGraph = MakeNewBoxplotGraph("")
        For i As Integer = 0 To l_TestGraph.Curves.Count - 1
            l_TestGraph.Curves(0).Description = ""
        Next i
        l_TestGraph.CalculateManually()

        Dim p_InitialDefaultSerializationString As String = l_TestGraph.SerializeToString

        If p_NewSerializationString = p_InitialDefaultSerializationString Then
            Return ""
        Else
            Return p_NewSerializationString
        End If
    End Function
#End Region

#Region "Overlay"
    ''' <summary>
    ''' Creates the overlay graph once, then on dirty variables binds the selected variables to the
    ''' first curves and clears the rest. With 3 variables, curves 0 to 2 get data and 3 to 9 get
    ''' Nothing.
    ''' </summary>
    Private Sub UpdateOverlayView()
        If m_OverlayGraph Is Nothing Then
            m_OverlayGraph = MakeNewOverlayGraph(m_Settings.OverlayGraphSerialization)
            m_ApplicationSettingsChangeFlags(DataViewDisplayMode.OverlayView) = False
            m_OverlayVariablesAreDirty = True
        End If
        If m_ApplicationSettingsChangeFlags(DataViewDisplayMode.OverlayView) Then
            m_ApplicationSettingsChangeFlags(DataViewDisplayMode.OverlayView) = False
            ApplyDefaultGraphSettings(m_OverlayGraph)
            m_OverlayGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
        End If
        If m_OverlayVariablesAreDirty Then
            ' Curves 0 to 9 are addressed; MakeNewOverlayGraph pads the curve list up to
            ' Curves.MaximumAllowed before this runs.
            For i As Integer = 0 To 9
                If i < m_Settings.OverlayGraphVariables.Count Then
                    m_OverlayGraph.Curves(i).ChangeDataSource(New SimResultDataSource(m_Settings.OverlayGraphVariables(i).DataSnapshot), m_Settings.OverlayGraphVariables(i).Name)
                Else
                    m_OverlayGraph.Curves(i).ChangeDataSource(Nothing, "")
                End If
            Next i
            ' Date scaling follows the data set's first variable.
            m_OverlayGraph.XAxis.DateScaling = m_DataSet(0).DataSnapshot.ValuesAreDates
            m_OverlayVariablesAreDirty = False
        End If
    End Sub

    ''' <summary>
    ''' Fills the curve list up to MaximumAllowed so every overlay slot exists, even when a stored
    ''' serialization holds fewer curves.
    ''' </summary>
    Private Function MakeNewOverlayGraph(ByVal p_SerializationString As String) As DistributionGraph
        MakeNewOverlayGraph = New DistributionGraph(GraphUsage.Unspecified, p_SerializationString, m_AppContext)
        For i As Integer = MakeNewOverlayGraph.Curves.Count To MakeNewOverlayGraph.Curves.MaximumAllowed - 1
            MakeNewOverlayGraph.Curves.Add(CurveType.SimResultCurve)
        Next i
        If p_SerializationString = "" Then
            ApplyDefaultGraphSettings(MakeNewOverlayGraph)
        End If
        MakeNewOverlayGraph.CumulativeDescendingPercentiles = m_UseCumulativeDescendingPercentiles
        MakeNewOverlayGraph.PlotArea.WatermarkText = m_AppContext.GraphWatermarkText
    End Function

    Private Sub OverlayView_DisplayExportMenu(ByVal p_OwnerControl As Control, ByVal p_Position As Point)
        Dim l_Menu As ContextMenuStrip
        l_Menu = GraphCtrl.Graph.CreateContextMenu(Nothing, True).ConvertToNETNativeContextMenu()
        l_Menu.Show(p_OwnerControl, p_Position)
    End Sub

    ''' <summary>
    ''' The dialog limits the choice to the graph's maximum curve count; on confirmation the overlay
    ''' is rebound through UpdateWindow(False).
    ''' </summary>
    Private Sub OverlayView_ChangeVariablesToGraph()
        Dim l_Dialog As New DataViewerSelectVariablesDialog
        If l_Dialog.ShowWindow(Me, m_AppContext, m_DataSet, m_Settings.OverlayGraphVariables, m_OverlayGraph.Curves.MaximumAllowed) Then
            m_OverlayVariablesAreDirty = True
            UpdateWindow(False)
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string when no variables are selected or when the current graph serializes
    ''' the same as a default overlay.
    ''' </summary>
    Private Function OverlayGraphSerializationString() As String
        If m_OverlayGraph Is Nothing Then Throw New NullReferenceException("OverlayGraph")
        ' This early return also guarantees OverlayGraphVariables(0) exists for the comparison
        ' graph below.
        If m_Settings.OverlayGraphVariables.Count = 0 Then Return ""

        'Need to confirm that graph is in a state where it could be recreated without 
        ' a DataSet. First remove anything that refers to the DataSet.
        'Compare result of serializing the current graph vs. the default serialization string
        ' for the UI. If they match, don't persist any graph characteristics.
        For Each l_Curve As GraphCurve In m_OverlayGraph.Curves
            l_Curve.Description = ""
        Next l_Curve
        m_OverlayGraph.XAxis.DateScaling = False
        m_OverlayGraph.CalculateManually()
        Dim p_NewSerializationString As String = m_OverlayGraph.SerializeToString

        Dim l_TestGraph As DistributionGraph
        l_TestGraph = MakeNewOverlayGraph("")
        For i As Integer = 0 To l_TestGraph.Curves.Count - 1
            ' Each curve of the comparison graph gets the first variable's data, so its
            ' serialization has data-bearing curves like the live graph's.
            l_TestGraph.Curves(i).ChangeDataSource(New SimResultDataSource(m_Settings.OverlayGraphVariables(0).DataSnapshot), "")
            l_TestGraph.Curves(i).Description = ""
        Next i
        l_TestGraph.CalculateManually()

        Dim p_InitialDefaultSerializationString As String = l_TestGraph.SerializeToString

        ' Equal strings mean the user changed nothing, so nothing is stored.
        If p_NewSerializationString = p_InitialDefaultSerializationString Then
            Return ""
        Else
            Return p_NewSerializationString
        End If
    End Function
#End Region

#Region "Variables"
    ''' <summary>
    ''' Size of each correlation tile passed to ConfigureControl.
    ''' </summary>
    Private Const CORRELATION_GRAPH_WIDTH As Integer = 260
    Private Const CORRELATION_GRAPH_HEIGHT As Integer = 200
    ''' <summary>
    ''' Summary rows are 75 high; thumbnails are drawn 3 pixels smaller.
    ''' </summary>
    Private Const SUMMARY_ROW_HEIGHT As Integer = 75
    ''' <summary>
    ''' Passed to the ImageCache constructor and also used as the summary grid's row header width.
    ''' </summary>
    Private Const SUMMARYVIEW_IMAGE_CACHE_SIZE As Integer = 100


#End Region

    Private Sub CommandHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandHelp.Click

    End Sub

    Private Sub DataViewerWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
