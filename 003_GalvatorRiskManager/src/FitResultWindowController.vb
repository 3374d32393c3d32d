' Drives the fit-results window by connecting the view, its fit selector, the two bootstrap tables
' and one shared graph control to a FitResultCollection. The constructor seeds the window
' configuration and any saved graph serializations from the fit definition, then renders once.
' Selection, ranking, display-format, view-change and reset events all end in
' UpdateWindowInternal, which dispatches on the active view to a per-view routine that lazily
' creates that view's graph manager from its saved serialization, feeds it the current selection
' and installs its graph. On close, each graph that was built is serialized back into the fit
' definition found by MetaGUID, and the managers are disposed. Other handlers write the chosen fit
' as a worksheet formula, start a refit, or chart in Excel.
Option Strict On
Option Explicit On

Imports Localization = Galvator.DT.Core
Imports LocalizationUI = Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.DT.DataViewer
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Graphing
Imports xlapp = Microsoft.Office.Interop.Excel
Imports Galvator.Risk.ResultsDB
Imports Galvator.DT.Native

''' <summary>
''' Manage the generic Fit Results window
''' </summary>
''' <remarks></remarks>
Friend Class FitResultWindowController
    Inherits WindowController

    ''' <summary>
    ''' Supplies the fit definition, fit input, best-fit lookup and formula text used throughout; it
    ''' is set once in the constructor and never replaced.
    ''' </summary>
    Private m_FitResults As FitResultCollection
    ''' <summary>
    ''' Declared WithEvents so the View_ handlers below are attached; setting it to Nothing on close
    ''' detaches them.
    ''' </summary>
    Private WithEvents m_View As IFitResultWindow
    ''' <summary>
    ''' Captured from m_View.WindowConfiguration in the constructor; View_ResetGraphToDefaults and
    ''' View_WriteToExcel read it here, while the update path reads m_View.WindowConfiguration
    ''' directly.
    ''' </summary>
    Private m_ViewConfiguration As FitResultWindowConfiguration
    ''' <summary>
    ''' Its SelectedItemsChanged event triggers a refresh unless m_PreventEvents is set.
    ''' </summary>
    Private WithEvents m_FitSelector As IFitResultSelector
    ''' <summary>
    ''' Used only by the bootstrap confidence-interval view; its selected parameter picks what the
    ''' graph shows.
    ''' </summary>
    Private WithEvents m_ParameterConfidenceTable As IFitParameterConfidenceTable
    ''' <summary>
    ''' Used only by the bootstrap goodness-of-fit view; its selected statistic picks what the graph
    ''' shows.
    ''' </summary>
    Private WithEvents m_GOFTable As IFitGOFTable
    ''' <summary>
    ''' One control is shared by all five views; each per-view update replaces its Graph with the
    ''' graph of that view's manager.
    ''' </summary>
    Private WithEvents m_GraphControl As GraphControl
    ''' <summary>
    ''' The graph managers are created on first display of their view and kept across view switches,
    ''' so formatting done in one view survives switching away; they are disposed only on reset of
    ''' that view or on close.
    ''' </summary>
    Private m_ComparisonGraphManager As FitComparisonGraphManager
    ''' <summary>
    ''' PP and QQ plots use the same manager type, told apart by the PlotType passed at creation.
    ''' </summary>
    Private m_PPGraphManager As FitPPQQGraphManager
    Private m_QQGraphManager As FitPPQQGraphManager
    Private m_ParamConfidenceGraphManager As FitParameterConfidenceGraphManager
    Private m_GOFGraphManager As FitGOFGraphManager
    ''' <summary>
    ''' The five serialization strings are loaded from the fit definition in the constructor, handed
    ''' to each manager when it is created, refreshed from live graphs on close and written back.
    ''' </summary>
    Private m_ComparisonGraphSerialization As String = Nothing
    Private m_PPGraphSerialization As String = Nothing
    Private m_QQGraphSerialization As String = Nothing
    Private m_BootstrapParamGraphSerialization As String = Nothing
    Private m_BootstrapGOFGraphSerialization As String = Nothing
    ''' <summary>
    ''' Set while UpdateWindowInternal runs so that selection events raised by its own property
    ''' changes do not start a nested update.
    ''' </summary>
    Private m_PreventEvents As Boolean = False

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="p_FitResults"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p_FitResults As FitResultCollection)
        ' The base class receives a newly created FitResultsWindow; Form below refers to it.
        MyBase.New(New FitResultsWindow(g_Context), False, False)

        ' Stored before any other step because the configuration and selector setup below read
        ' from it.
        m_FitResults = p_FitResults

        '-------------------------------------------------------------------------
        ' Load the view and set up the configuration
        '-------------------------------------------------------------------------
        m_View = DirectCast(Form, IFitResultWindow)
        ' Populated before the selector and tables are initialized, so the first render sees a
        ' complete configuration.
        m_ViewConfiguration = m_View.WindowConfiguration
        With m_ViewConfiguration
            .FitResults = p_FitResults
            ' Refit is offered only when the fit definition's data source is ArtistWindowData.
            .RefitOptionAvailable = (p_FitResults.FitDefinition.DataSource = FitDataSource.ArtistWindowData)
            ' The window always opens on the fit comparison view, which is why only the comparison
            ' manager is built during construction.
            .ActiveView = FitResultWindowView.FitComparison
            .DistributionDisplayFormat = DistDisplayFormat.Density
            ' Initial ranking comes from the definition's best-fit selector statistic; the user
            ' can change it later through FitRankingMethodChanged.
            .FitRankingMethod = m_FitResults.FitDefinition.BestFitSelectorStatistic
            ' Bootstrap views are made available only when the collection had bootstrapping
            ' enabled.
            .BootstrapResultsAvailable = m_FitResults.BootstrapEnabled
        End With

        '-------------------------------------------------------------------------
        ' For the FitSelector, show all fits in the configuration
        '-------------------------------------------------------------------------
        m_FitSelector = m_View.ResultSelector
        ' The selector is given the whole collection before a selection is set on it.
        m_FitSelector.InitializeControl(g_Context, p_FitResults)

        '-------------------------------------------------------------------------
        ' Select the best fit initially
        '-------------------------------------------------------------------------
        Dim bestFit As FitResult = m_FitResults.BestFit(CType(-1, FitStatistic)) 'This fetches the best overall fit
        ' When no best fit is returned, the selection is left as the selector initialized it.
        If Not bestFit Is Nothing Then
            m_FitSelector.SelectedFits = New FitResult() {bestFit}
        End If

        '-------------------------------------------------------------------------
        ' Init the bootstrap parameter ranking view
        '-------------------------------------------------------------------------
        m_ParameterConfidenceTable = m_View.ParameterConfidenceTable
        ' Initialized here even if bootstrapping is off, so the bootstrap views never see an
        ' uninitialized table.
        m_ParameterConfidenceTable.InitializeControl(g_Context)

        '-------------------------------------------------------------------------
        ' Init the bootstrap GOF view
        '-------------------------------------------------------------------------
        m_GOFTable = m_View.GOFTable
        ' Same initialization as the parameter table, for the goodness-of-fit table.
        m_GOFTable.InitializeControl(g_Context)

        m_GraphControl = m_View.GraphControl
        ' Enables the chart-in-Excel command, whose request is handled by
        ' GraphControl_ChartInExcelRequest at the end of the class.
        m_GraphControl.ChartInExcelEnabled = True

        '------------------------------------------------------------------------
        ' Load graph mementos (if available)
        '------------------------------------------------------------------------
        With p_FitResults.FitDefinition
            ' Loaded before the first update, because each manager reads its serialization only
            ' once, when it is created.
            m_ComparisonGraphSerialization = .ComparisonGraphSerialization
            m_PPGraphSerialization = .PPGraphSerialization
            m_QQGraphSerialization = .QQGraphSerialization
            m_BootstrapParamGraphSerialization = .BootstrapParamGraphSerialization
            m_BootstrapGOFGraphSerialization = .BootstrapGOFGraphSerialization
        End With

        ' First render; with ActiveView set to FitComparison above, this creates the comparison
        ' manager from its saved state.
        UpdateWindowInternal()
        ' Records the initial view; view changes are recorded later in View_ActiveViewChanged.
        g_Context.Telemetry.RecordEvent_FitResults_View(m_ViewConfiguration.ActiveView.ToString)
    End Sub

    ''' <summary>
    ''' App has sent the Window Destroy message
    ''' </summary>
    Protected Overrides Sub OnFormClosed()
        ' Base close handling runs first; the graph managers below are still alive so their graphs
        ' can be serialized.
        MyBase.OnFormClosed()

        ' The live definition is looked up by MetaGUID in the known workbooks; if none is found,
        ' nothing is saved, though the managers are still disposed below.
        Dim objDefn As FitDefinition = g_Context.KnownWorkbooks.FitDefinitionByMetaGUID(m_FitResults.FitDefinition.MetaGUID)
        If Not objDefn Is Nothing Then
            '------------------------------------------------------------------------
            ' Save graph mementos (if available)
            '------------------------------------------------------------------------
            If (Not m_ComparisonGraphManager Is Nothing) Then
                ' Only views the user opened have a manager; for any other view the string loaded
                ' in the constructor, or cleared by a reset, is written back as it stands.
                m_ComparisonGraphSerialization = m_ComparisonGraphManager.Graph.SerializeToString
            End If
            If (Not m_PPGraphManager Is Nothing) Then
                m_PPGraphSerialization = m_PPGraphManager.Graph.SerializeToString
            End If
            If (Not m_QQGraphManager Is Nothing) Then
                m_QQGraphSerialization = m_QQGraphManager.Graph.SerializeToString
            End If
            If (Not m_ParamConfidenceGraphManager Is Nothing) Then
                m_BootstrapParamGraphSerialization = m_ParamConfidenceGraphManager.Graph.SerializeToString
            End If
            If (Not m_GOFGraphManager Is Nothing) Then
                m_BootstrapGOFGraphSerialization = m_GOFGraphManager.Graph.SerializeToString
            End If

            ' All five strings are written back to the live definition, not to
            ' m_FitResults.FitDefinition.
            objDefn.ComparisonGraphSerialization = m_ComparisonGraphSerialization
            objDefn.PPGraphSerialization = m_PPGraphSerialization
            objDefn.QQGraphSerialization = m_QQGraphSerialization
            objDefn.BootstrapParamGraphSerialization = m_BootstrapParamGraphSerialization
            objDefn.BootstrapGOFGraphSerialization = m_BootstrapGOFGraphSerialization
        End If

        ' Disposal follows serialization because serializing reads each manager's Graph.
        If (Not m_ComparisonGraphManager Is Nothing) Then
            m_ComparisonGraphManager.Dispose()
            m_ComparisonGraphManager = Nothing
        End If

        If (Not m_PPGraphManager Is Nothing) Then
            m_PPGraphManager.Dispose()
            m_PPGraphManager = Nothing
        End If

        If (Not m_QQGraphManager Is Nothing) Then
            m_QQGraphManager.Dispose()
            m_QQGraphManager = Nothing
        End If

        If (Not m_ParamConfidenceGraphManager Is Nothing) Then
            m_ParamConfidenceGraphManager.Dispose()
            m_ParamConfidenceGraphManager = Nothing
        End If

        If (Not m_GOFGraphManager Is Nothing) Then
            m_GOFGraphManager.Dispose()
            m_GOFGraphManager = Nothing
        End If

        ' Clearing the WithEvents fields detaches their event handlers from the closed view and
        ' graph control.
        m_View = Nothing
        m_GraphControl = Nothing
    End Sub

    ''' <summary>
    ''' Framework has requested a survival check of the window
    ''' </summary>
    Public Overrides Function SurvivalCheck() As Boolean
        Try
            ' The window survives as long as the fit definition's workbook still exists in Excel.
            Return XLApplication.ItemStillExists(m_FitResults.FitDefinition.ExcelWorkbook)
        Catch e As Exception
            ' If the check throws, the window is kept alive rather than closed.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Framework has requested that the window be updated with current data
    ''' </summary>
    Public Overrides Sub UpdateWindow()
        ' The base update runs before this window's own refresh.
        MyBase.UpdateWindow()
        ' Shares the same refresh path as every event handler in this class.
        UpdateWindowInternal()
    End Sub

    ''' <summary>
    ''' Update the window state from the underlying data
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateWindowInternal()
        '-------------------------------------------------------------------------
        ' Record that events should be ignored during UpdateWindow
        '-------------------------------------------------------------------------
        m_PreventEvents = True
        ' Everything inside runs with m_PreventEvents set; the Finally block clears it and turns
        ' redraw back on even when an exception is raised.
        Try
            '-------------------------------------------------------------------------
            ' Disable graph redraw
            '-------------------------------------------------------------------------
            m_GraphControl.Redraw = False

            ' The active view is read here once to set up the selector before the dispatch below.
            Dim activeView As FitResultWindowView = m_View.WindowConfiguration.ActiveView
            ' Bootstrap views work on one fit, so multi-select is turned off; for example, in
            ' BootstrapGoodnessOfFit this sets AllowMultipleSelections to False, and in
            ' FitComparison to True.
            m_FitSelector.AllowMultipleSelections = Not (activeView = FitResultWindowView.BootstrapConfidenceIntervals Or activeView = FitResultWindowView.BootstrapGoodnessOfFit)

            '-------------------------------------------------------------------------
            ' Get a list of fit results that we want to show
            '-------------------------------------------------------------------------
            m_FitSelector.RankStatistic = m_View.WindowConfiguration.FitRankingMethod
            ' Read after RankStatistic is set, so the selection reflects the current ranking.
            Dim selectedFits As IEnumerable(Of FitResult) = m_FitSelector.SelectedFits
            ' Nothing when no fit is selected; the bootstrap views then receive Nothing and show
            ' an empty graph or table.
            Dim firstFit As FitResult = selectedFits.FirstOrDefault()

            '-----------------------------------------------------------------------
            ' Switch the active page on the view based on the current view mode
            ' and then validate the UI for the mode.
            '-----------------------------------------------------------------------
            Select Case m_View.WindowConfiguration.ActiveView
                ' Comparison, PP and QQ views receive every selected fit; the two bootstrap views
                ' receive only the first.
                Case FitResultWindowView.FitComparison
                    UpdateWindow_FitComparison(selectedFits)
                Case FitResultWindowView.PPGraph
                    UpdateWindow_PPGraph(selectedFits)
                Case FitResultWindowView.QQGraph
                    UpdateWindow_QQGraph(selectedFits)
                Case FitResultWindowView.BootstrapGoodnessOfFit
                    UpdateWindow_BootstrapGOF(firstFit)
                Case FitResultWindowView.BootstrapConfidenceIntervals
                    UpdateWindow_BootstrapConfidenceIntervals(firstFit)
                Case Else
                    ' An unknown view throws here; the Catch below reports it and the Finally
                    ' still restores state.
                    Throw New ArgumentOutOfRangeException("ActiveView")
            End Select

            '-------------------------------------------------------------------------
            ' Update UI based on selected chart
            '-------------------------------------------------------------------------
            m_View.WindowConfiguration.WriteToExcelEnabled = _
                (Not firstFit Is Nothing AndAlso XLApplication.HasActiveWorksheet(g_ExcelApplication))
            ' Called after WriteToExcelEnabled is set, which is true only when a fit is selected
            ' and Excel has an active worksheet.
            m_View.UpdateWindowState()
            Form.Refresh()
        Catch e As Exception
            ' Failures are shown to the user and not rethrown, so an event handler calling this
            ' never fails.
            g_Context.DisplayAppException(e, "Unable to update window.", False)
        Finally
            ' Cleared here so that later user selections are handled again.
            m_PreventEvents = False
            m_GraphControl.Redraw = True
        End Try
    End Sub

    ''' <summary>
    ''' Update GUI from FitResults object for the fit comparison view
    ''' </summary>
    ''' <param name="p_SelectedFits">Full set of selected fits</param>
    ''' <remarks></remarks>
    Private Sub UpdateWindow_FitComparison(ByVal p_SelectedFits As IEnumerable(Of FitResult))
        '-----------------------------------------------------------------------
        ' Create the specialized view if we haven't yet
        '-----------------------------------------------------------------------
        If (m_ComparisonGraphManager Is Nothing) Then
            ' Built on first display with the saved serialization; later calls reuse the same
            ' manager and keep its formatting.
            m_ComparisonGraphManager = New FitComparisonGraphManager(g_Context, _
                    m_FitResults.FitInput, _
                    m_ComparisonGraphSerialization, _
                    True, False)
        End If

        '-----------------------------------------------------------------------
        ' Update the specialized view with our selected results (plural now)
        '-----------------------------------------------------------------------
        m_ComparisonGraphManager.FitResults = p_SelectedFits
        m_ComparisonGraphManager.Update()

        '-----------------------------------------------------------------------
        ' Install this graph into the window
        '-----------------------------------------------------------------------
        m_GraphControl.Graph = m_ComparisonGraphManager.DistributionGraph
    End Sub

    ''' <summary>
    ''' Update GUI from FitResults object for PP Plot view
    ''' </summary>
    ''' <param name="p_SelectedFits">Full set of selected fits</param>
    ''' <remarks></remarks>
    Private Sub UpdateWindow_PPGraph(ByVal p_SelectedFits As IEnumerable(Of FitResult))
        '-----------------------------------------------------------------------
        ' Create the specialized view if we haven't yet
        '-----------------------------------------------------------------------
        If (m_PPGraphManager Is Nothing) Then
            ' Same lazy creation as the comparison view, with PlotType.PPPlot and the PP
            ' serialization.
            m_PPGraphManager = New FitPPQQGraphManager(g_Context, _
                    FitPPQQGraphManager.PlotType.PPPlot, _
                    m_FitResults.FitInput, _
                    m_PPGraphSerialization, _
                    True, False)
        End If

        '-----------------------------------------------------------------------
        ' Update the specialized view with our selected results (plural now)
        '-----------------------------------------------------------------------
        m_PPGraphManager.FitResults = p_SelectedFits
        ' Update rebuilds the line graph from the fits assigned just above.
        m_PPGraphManager.Update()

        '-----------------------------------------------------------------------
        ' Install this graph into the window
        '-----------------------------------------------------------------------
        m_GraphControl.Graph = m_PPGraphManager.LineGraph
    End Sub

    ''' <summary>
    ''' Update GUI from FitResults object for QQ Plot view
    ''' </summary>
    ''' <param name="p_SelectedFits">Full set of selected fits</param>
    ''' <remarks></remarks>
    Private Sub UpdateWindow_QQGraph(ByVal p_SelectedFits As IEnumerable(Of FitResult))
        '-----------------------------------------------------------------------
        ' Create the specialized view if we haven't yet
        '-----------------------------------------------------------------------
        If (m_QQGraphManager Is Nothing) Then
            ' Same as the PP view, but with PlotType.QQPlot and the QQ serialization.
            m_QQGraphManager = New FitPPQQGraphManager(g_Context, _
                    FitPPQQGraphManager.PlotType.QQPlot, _
                    m_FitResults.FitInput, _
                    m_QQGraphSerialization, _
                    True, False)
        End If

        '-----------------------------------------------------------------------
        ' Update the specialized view with our selected results (plural now)
        '-----------------------------------------------------------------------
        m_QQGraphManager.FitResults = p_SelectedFits
        ' Update rebuilds the line graph from the fits assigned just above.
        m_QQGraphManager.Update()

        '-----------------------------------------------------------------------
        ' Install this graph into the window
        '-----------------------------------------------------------------------
        m_GraphControl.Graph = m_QQGraphManager.LineGraph
    End Sub

    ''' <summary>
    ''' Update GUI from FitResults object for Bootstrap Parameter view
    ''' </summary>
    ''' <param name="p_SelectedFit">Selected Fit</param>
    ''' <remarks></remarks>
    Private Sub UpdateWindow_BootstrapConfidenceIntervals(ByVal p_SelectedFit As FitResult)
        '-----------------------------------------------------------------------
        ' Pass the selected fit to parameter table
        '-----------------------------------------------------------------------
        m_ParameterConfidenceTable.FitResult = p_SelectedFit

        '-----------------------------------------------------------------------
        ' Create the specialized view if we haven't yet
        '-----------------------------------------------------------------------
        Dim fitparm As FitParameter = m_ParameterConfidenceTable.SelectedParameter
        ' Created on first display from the saved bootstrap parameter serialization, then reused.
        If (m_ParamConfidenceGraphManager Is Nothing) Then
            m_ParamConfidenceGraphManager = New FitParameterConfidenceGraphManager(g_Context, _
                m_BootstrapParamGraphSerialization, True, False)
        End If

        ' The graph shows only the parameter selected in the table.
        m_ParamConfidenceGraphManager.FitParameter = fitparm
        m_ParamConfidenceGraphManager.Update()

        '-----------------------------------------------------------------------
        ' Install this graph into the window
        '-----------------------------------------------------------------------
        m_GraphControl.Graph = m_ParamConfidenceGraphManager.DistributionGraph
    End Sub

    ''' <summary>
    ''' Update GUI from FitResults object for Bootstrap GOF view
    ''' </summary>
    ''' <param name="p_SelectedFit">Selected fit</param>
    ''' <remarks></remarks>
    Private Sub UpdateWindow_BootstrapGOF(ByVal p_SelectedFit As FitResult)
        '-----------------------------------------------------------------------
        ' Pass the selected fit to GOF table
        '-----------------------------------------------------------------------
        m_GOFTable.FitResult = p_SelectedFit

        '-----------------------------------------------------------------------
        ' Create the specialized view if we haven't yet
        '-----------------------------------------------------------------------
        Dim testStat As FitStatistic = m_GOFTable.SelectedStatistic
        If (m_GOFGraphManager Is Nothing) Then
            ' Created on first display from the saved bootstrap goodness-of-fit serialization,
            ' then reused.
            m_GOFGraphManager = New FitGOFGraphManager(g_Context, m_BootstrapGOFGraphSerialization, True, False)
        End If

        ' With no selected fit the manager gets Nothing; otherwise it gets the fit's test
        ' statistic for the statistic chosen in the table.
        m_GOFGraphManager.TestStatistic = If(p_SelectedFit Is Nothing, Nothing, p_SelectedFit.TestStatistic(testStat))
        m_GOFGraphManager.Update()

        '-----------------------------------------------------------------------
        ' Install this graph into the window
        '-----------------------------------------------------------------------
        m_GraphControl.Graph = m_GOFGraphManager.DistributionGraph
    End Sub

    ''' <summary>
    ''' Ignored while UpdateWindowInternal is running, because the update itself changes the
    ''' selector's properties.
    ''' </summary>
    Private Sub FitSelector_SelectedItemsChanged() Handles m_FitSelector.SelectedItemsChanged
        If (m_PreventEvents = False) Then
            UpdateWindowInternal()
        End If
    End Sub

    ''' <summary>
    ''' Not guarded by m_PreventEvents; it stores the new ranking, then refreshes, which pushes the
    ''' ranking to the selector.
    ''' </summary>
    Private Sub View_FitRankingMethodChanged(ByVal p_FitStatistic As FitStatistic) _
    Handles m_View.FitRankingMethodChanged
        m_View.WindowConfiguration.FitRankingMethod = p_FitStatistic
        UpdateWindowInternal()
    End Sub

    ''' <summary>
    ''' Formatting is applied to whichever graph is currently installed.
    ''' </summary>
    Private Sub View_DisplayGraphFormattingOptions() Handles m_View.DisplayGraphFormattingOptions
        m_View.GraphControl.Graph.ShowOptionsDialog()
        ' Refreshes so the view picks up any change made in the dialog.
        UpdateWindowInternal()
    End Sub

    Private Sub View_ResetGraphToDefaults() Handles m_View.ResetGraphToDefaults
        ' The installed graph is detached first because it belongs to the manager about to be
        ' disposed.
        m_GraphControl.Graph = Nothing

        ' Only the active view is reset; the other views keep their managers and saved state.
        Select Case m_ViewConfiguration.ActiveView
            Case FitResultWindowView.FitComparison
                If (Not m_ComparisonGraphManager Is Nothing) Then
                    m_ComparisonGraphManager.Dispose()
                    m_ComparisonGraphManager = Nothing
                End If
                ' With the string cleared, the manager rebuilt by the update below starts without
                ' saved state; its new graph is what gets serialized on close.
                m_ComparisonGraphSerialization = Nothing

            Case FitResultWindowView.PPGraph
                If (Not m_PPGraphManager Is Nothing) Then
                    m_PPGraphManager.Dispose()
                    m_PPGraphManager = Nothing
                End If
                m_PPGraphSerialization = Nothing

            Case FitResultWindowView.QQGraph
                If (Not m_QQGraphManager Is Nothing) Then
                    m_QQGraphManager.Dispose()
                    m_QQGraphManager = Nothing
                End If
                m_QQGraphSerialization = Nothing

            Case FitResultWindowView.BootstrapConfidenceIntervals
                If (Not m_ParamConfidenceGraphManager Is Nothing) Then
                    m_ParamConfidenceGraphManager.Dispose()
                    m_ParamConfidenceGraphManager = Nothing
                End If
                m_BootstrapParamGraphSerialization = Nothing

            Case FitResultWindowView.BootstrapGoodnessOfFit
                If (Not m_GOFGraphManager Is Nothing) Then
                    m_GOFGraphManager.Dispose()
                    m_GOFGraphManager = Nothing
                End If
                m_BootstrapGOFGraphSerialization = Nothing

        End Select

        ' Recreates the manager for the active view and installs its graph.
        UpdateWindowInternal()
    End Sub

    ''' <summary>
    ''' Closes this window and starts a new interactive fit using the live fit definition.
    ''' </summary>
    Private Sub View_RefitRequested() Handles m_View.RefitRequested
        '-----------------------------------------------------------------------
        ' Find the fit definition to refit
        '-----------------------------------------------------------------------
        Dim definition As FitDefinition = Nothing
        Try
            Dim fitDefn As FitDefinition = m_FitResults.FitDefinition
            If Not fitDefn Is Nothing Then
                ' The definition is looked up by MetaGUID, the same way OnFormClosed finds it.
                definition = g_Context.KnownWorkbooks.FitDefinitionByMetaGUID(fitDefn.MetaGUID)
            End If
            If (definition Is Nothing) Then
                ' Thrown to reach the Catch, which shows the message; definition stays Nothing, so
                ' no refit starts.
                Throw New PalDisplayableException("Unable to locate fit definition.")
            Else
                ' The window is closed before the refit starts.
                CloseWindow()
            End If
        Catch e As Exception
            g_Context.DisplayAppException(e, "Unable to refit data.", False)
        End Try

        '-----------------------------------------------------------------------
        ' Re-fit the data
        '-----------------------------------------------------------------------
        If Not definition Is Nothing Then
            ' Runs whenever a definition was found, including the case where CloseWindow raised an
            ' exception that was caught above.
            Galvator.Risk.Manager.DistributionFitting.PerformFitInteractively(definition, False, Nothing)
        End If
    End Sub

    Private Sub View_ActiveViewChanged(ByVal p_NewMode As FitResultWindowView) _
    Handles m_View.ActiveViewChanged
        ' The new view is stored before refreshing so that the dispatch in UpdateWindowInternal
        ' picks it.
        m_View.WindowConfiguration.ActiveView = p_NewMode
        UpdateWindowInternal()
        Try
            ' A telemetry failure is only logged, so it never blocks the view change.
            g_Context.Telemetry.RecordEvent_FitResults_View(p_NewMode.ToString)
        Catch ex As Exception
            g_Context.DebugLog.WriteText("Error writing telemetry: " & ex.Message, False)
        End Try
    End Sub

    Private Sub View_DistributionDisplayFormatChanged(ByVal p_DisplayFormat As DistDisplayFormat) _
    Handles m_View.DistributionDisplayFormatChanged
        ' Changing the display format always switches the window to the fit comparison view.
        m_View.WindowConfiguration.ActiveView = FitResultWindowView.FitComparison
        m_View.WindowConfiguration.DistributionDisplayFormat = p_DisplayFormat
        UpdateWindowInternal()
    End Sub

    Private Sub ParameterConfidenceTable_SelectedParameterChanged(ByVal p_FitParameter As FitParameter) _
    Handles m_ParameterConfidenceTable.SelectedParameterChanged
        ' Ignored during UpdateWindowInternal, for the same reason as the fit selector event.
        If (m_PreventEvents = False) Then
            UpdateWindowInternal()
        End If
    End Sub

    Private Sub GOFTable_SelectedStatisticChanged(ByVal p_Statistic As FitStatistic) _
    Handles m_GOFTable.SelectedStatisticChanged
        ' Ignored during UpdateWindowInternal, for the same reason as the fit selector event.
        If (m_PreventEvents = False) Then
            UpdateWindowInternal()
        End If
    End Sub

    ''' <summary>
    ''' Writes the first selected fit to a user-chosen worksheet cell as a formula, then closes the
    ''' window.
    ''' </summary>
    Private Sub View_WriteToExcel() Handles m_View.WriteToExcel
        Try
            ' Is Excel running?
            If (Not XLApplication.HasActiveWorksheet(g_ExcelApplication)) Then
                ' Returns silently when there is no active worksheet to write to.
                Return
            End If

            ' Only the first selected fit is written, even when several are selected.
            Dim selectedResult As FitResult = m_FitSelector.SelectedFits.FirstOrDefault()
            If (selectedResult Is Nothing) Then
                Return
            End If

            '-----------------------------------------------------------------------
            ' Put up the dialog that prompts the user for function options
            '-----------------------------------------------------------------------
            Dim optsDialog As New FitFunctionOptions
            With optsDialog
                .SelectorStatistic = m_ViewConfiguration.FitRankingMethod
                ' The ranking statistic is kept only if the selected fit is also the best fit by
                ' it; for example, if the user picked the second-ranked fit, the dialog starts
                ' with FitStatistic.None.
                If (.SelectorStatistic <> FitStatistic.None) Then
                    If selectedResult IsNot m_FitResults.BestFit(.SelectorStatistic) Then
                        .SelectorStatistic = FitStatistic.None
                    End If
                End If
                optsDialog.FitName = selectedResult.FitName
            End With
            ' Returns without writing when the options dialog returns False.
            If Not FitWriteToExcelDialogController.Display(m_FitResults, optsDialog) Then
                Return
            End If

            '-----------------------------------------------------------------------
            ' Bring up the Excel range selector
            '-----------------------------------------------------------------------
            g_ExcelInterface.StopBrowsingResults(False)
            ' The proposed address shown in the range picker comes from
            ' LocateDefaultDestinationCell.
            Dim proposedDest As String = LocateDefaultDestinationCell.AddressLocal
            Dim cell As xlapp.Range = _
                 XLRange.QueryUser(g_ExcelApplication, _
                                   Localizer.Message("WriteToCell", Nothing, Nothing, Nothing), _
                                   g_Context.ProductName, _
                                   proposedDest, _
                                   True, _
                                   Nothing)
            ' Nothing here means the user cancelled the range picker.
            If (cell Is Nothing) Then
                Return
            End If
            ' A multi-cell selection is reduced to its first cell.
            cell = XLRange.Cell(cell, 1)
            XLRange.CheckSingleCellFormulaIsEditable(g_Context, cell, True)

            '-----------------------------------------------------------------------
            ' Add the Excel function into the target cell
            '-----------------------------------------------------------------------
            If ((m_FitResults.FitInput.ValuesAreDates) AndAlso Not CBool(cell.HasFormula)) Then
                ' Date format is applied only to date inputs and only when the cell does not
                ' already hold a formula.
                cell.NumberFormat = "m/d/yyyy"
            End If
            ' The formula text comes from the collection using the options chosen in the dialog.
            Dim fitFunction As String = m_FitResults.ConstructLocalFitFunction(optsDialog)
            ' Combines the new formula with what the target cell already holds before it is
            ' written.
            fitFunction = FunctionUtilities.ReplaceFirstInputOrAppend(g_Context, cell, fitFunction)
            XLRange.SetFormulaXLocal(g_Context, cell, fitFunction)

            Try
                ' A telemetry failure is only logged, so the write still completes and the window
                ' still closes.
                g_Context.Telemetry.RecordEvent_FitResults_WriteFunction(optsDialog.FitName)
            Catch ex As Exception
                g_Context.DebugLog.WriteText("Error writing telemetry: " & ex.Message, False)
            End Try

            ' Selects the written cell before the window closes.
            XLRange.SetAsSelection(cell, False)

            ' Finally, close window
            CloseWindow()
        Catch e As Exception
            ' Any failure in the steps above is shown to the user and the window stays open.
            g_Context.DisplayAppException(e, "Unable to write the fitted Excel function to Excel.", False)
        End Try
    End Sub

    ''' <summary>
    ''' Determine where to write the information initially
    ''' </summary>
    ''' <returns>The proposed destination</returns>
    ''' <remarks></remarks>
    Private Function LocateDefaultDestinationCell() As xlapp.Range
        ' Proposes a target cell: the active cell if it is empty, otherwise the first empty cell
        ' found right of, left of or above the data range, falling back to the active cell.
        Dim retval As xlapp.Range

        ' Start with the current cell
        Dim candidate As xlapp.Range = g_ExcelApplication.ActiveCell
        ' An empty active cell is used as it stands.
        If (candidate.Value() Is Nothing) Then
            ' Activecell is empty, so go ahead and use it
            retval = candidate
        Else
            ' Try a reasonable fallback if appropriate -- below the right end of the selected data range
            If (m_FitResults.FitDefinition Is Nothing) Then
                ' Without a fit definition there is no data range to place the cell near.
                retval = candidate
            Else
                Dim dataRange As xlapp.Range = m_FitResults.FitDefinition.DataRange
                ' Without a data range the active cell is used.
                If (dataRange Is Nothing) Then
                    retval = candidate
                Else
                    Dim ws As xlapp.Worksheet = XLRange.ParentWorksheet(candidate)
                    ' Neighbours of the data range are tried only when it lies on the active
                    ' cell's worksheet.
                    If Not XLRange.IsInWorksheet(dataRange, ws) Then
                        retval = candidate
                    Else
                        ' Example: data in B2:D20 starts at column 2 with 3 columns, so 5 is
                        ' compared with the sheet's column count; the cell tried is E2, just right
                        ' of the range on its first row.
                        If ((dataRange.Column + dataRange.Columns.Count) < ws.Columns.Count) Then
                            ' Can we offset to the right by enough to go out of range?
                            Dim offsetRange As xlapp.Range = XLRange.Cell(dataRange, 1).Offset(0, dataRange.Columns.Count)
                            If (offsetRange.Value Is Nothing) Then
                                retval = offsetRange
                                GoTo Exit_LocateDefaultDestinationCell
                            End If
                        End If
                        ' Tried only when the range does not start in column 1; for B2:D20 this is
                        ' A2.
                        If (dataRange.Column > 1) Then
                            ' Can we offset to the left by one cell?
                            Dim offsetRange As xlapp.Range = XLRange.Cell(dataRange, 1).Offset(0, -1)
                            If (offsetRange.Value Is Nothing) Then
                                retval = offsetRange
                                GoTo Exit_LocateDefaultDestinationCell
                            End If
                        End If
                        ' Tried only when the range does not start in row 1; the omitted column
                        ' offset keeps the same column, so for B2:D20 this is B1.
                        If (dataRange.Row > 1) Then
                            ' Can we offset up by one cell?
                            Dim offsetRange As xlapp.Range = XLRange.Cell(dataRange, 1).Offset(-1, )
                            If (offsetRange.Value Is Nothing) Then
                                retval = offsetRange
                                GoTo Exit_LocateDefaultDestinationCell
                            End If
                        End If
                        ' Ran out of ideas, simply use active cell
                        retval = candidate
                    End If
                End If
            End If
        End If
' Every branch that chose a neighbour cell jumps here with retval set.
Exit_LocateDefaultDestinationCell:
        Return retval
    End Function

    Private Sub GraphControl_ChartInExcelRequest(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles m_GraphControl.ChartInExcelRequest
        Try
            ' Charts whichever graph is currently installed, using this window's form as owner.
            m_GraphControl.Graph.ChartInExcelInteractive(Me.Form)
        Catch ex As Exception
            ' Failures are shown to the user rather than raised from the event.
            g_Context.DisplayAppException(ex, "Chart in Excel failed.", False)
        End Try
    End Sub

End Class
