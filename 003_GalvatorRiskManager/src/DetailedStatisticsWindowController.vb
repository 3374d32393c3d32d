' Drives a grid window that shows statistics, filter details and percentiles for the simulated
' inputs and outputs of the current results, with one column per result and simulation. The
' constructor creates the view and lays out its fixed columns and row groups. UpdateWindowInternal
' then re-syncs that layout with the results, the percentile preferences and the licensed features
' on load, on UpdateWindow and during simulation updates. SimulationUpdate keeps the focused
' result and the selected simulation across a re-run by storing state between calls. The view's
' events are routed to dialogs, graph and report commands, and a drag that opens a browse window
' for the focused result.
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Class DetailedStatisticsWindowController
    Inherits SimResultWindowController

    Public Sub New()
        MyBase.New(New DetailedStatisticsWindow(g_Context), True)

        ' Form is the window the base constructor received; casting it to the interface here lets
        ' the WithEvents field wire the handlers below.
        m_View = CType(Form, IDetailedStatisticsWindow)

        ' ******** Configure the window ********

        With m_View.WindowConfiguration
            ' With 3 completed simulations the selector is enabled and starts at -1, which leaves
            ' the simulation index of the focused result alone in UpdateWindowInternal; with 1
            ' simulation it is disabled and pinned to 0.
            .MultipleSimsEnabled = g_Context.SimulationResults.NumCompletedSimulations > 1
            .MultipleSimsSelectedIndex = If(.MultipleSimsEnabled, -1, 0)
            .MultipleSimsAllOptionAvailable = True
            .FilterActive = False
            .FilterEnabled = True

            .GroupFields = New RiskFieldInfoCollection("Statistics", Localizer.ControlText("DXGridStats", "Report"))

            .GroupFields.Add(New RiskFieldInfo("StatCategory", "Category", 0) With {.IsFixed = True, .AllowFocus = False, .AllowShowHide = False, .CellBackColor = Color.Beige})
            ' The header joins four localized headings with {0} as the line break, so it shows as
            ' four stacked lines.
            .GroupFields.Add(New RiskFieldInfo("StatName", String.Format("{1}{0}{2}{0}{3}{0}{4}", System.Environment.NewLine, Localizer.GridRowHeader("DXGridStats", "Name"), Localizer.GridRowHeader("DXGridStats", "Description"), Localizer.GridRowHeader("DXGridStats", "Cell"), Localizer.GridRowHeader("DXGridStats", "Function")), -1) With {.IsFixed = True, .AllowShowHide = False, .Width = 100, .CellBackColor = Color.Beige})

            .GeneralGroupFields = New RiskFieldInfoCollection("GeneralGroup", Localizer.GridSectionHeader("DXGridStats", "General"))
            .GeneralGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.ID))
            .GeneralGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.SimCount))

            .StatisticGroupFields = New RiskFieldInfoCollection("StatisticGroup", Localizer.GridSectionHeader("DXGridStats", "Statistics"))
            .StatisticGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Mean))
            .StatisticGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.StdDeviation))
            .StatisticGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Variance))
            .StatisticGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.RiskCoeffOfVar))
            .StatisticGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Median))
            .StatisticGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Mode))
            .StatisticGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Skewness))
            .StatisticGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Kurtosis))
            .StatisticGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.RiskErrorMean))
            .StatisticGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Minimum))

            .FilterGroupFields = New RiskFieldInfoCollection("FilterGroup", Localizer.GridSectionHeader("DXGridStats", "Filters"))
            .FilterGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.FilterCount) With {.AllowEdit = False})
            .FilterGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.FilteredValues) With {.AllowEdit = False})
            .FilterGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.FilterIsEmpty) With {.AllowEdit = False})
            .FilterGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.FilterDesc))

            ' The percentile group starts empty; the first UpdatePercentiles call fills it because
            ' m_CachedPercentiles is still Nothing then.
            .PercentileGroupFields = New RiskFieldInfoCollection("PercentileGroup", Localizer.GridSectionHeader("DXGridStats", "Percentiles"))
        End With

        ' Focus starts on item 0 of simulation 0, taken from the outputs when any exist and from
        ' the inputs otherwise.
        m_View.FocusedResult = New SimulatedResultReference(If(g_Context.SimulationResults.NumOutputs > 0, SimulatedResultReferenceType.SimulatedOutput, SimulatedResultReferenceType.SimulatedInput), 0, 0)
    End Sub

    Private WithEvents m_View As IDetailedStatisticsWindow
    ''' <summary>
    ''' Copy of the percentile array last turned into grid rows, compared on each update to decide
    ''' whether those rows must be rebuilt.
    ''' </summary>
    Private m_CachedPercentiles() As Double

    Protected Overrides Sub OnFormLoad()
        MyBase.OnFormLoad()

        UpdateWindowInternal()
    End Sub

    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()

        ' Releases the view interface once the form is gone.
        m_View = Nothing
    End Sub

    Public Overrides Sub UpdateWindow()
        MyBase.UpdateWindow()

        UpdateWindowInternal()
    End Sub

    ''' <summary>
    ''' A live update also forces an immediate repaint, because the simulation is still running.
    ''' </summary>
    Private Sub UpdateWindowInternal(Optional ByVal p_IsLiveUpdateRequest As Boolean = False)
        Dim l_NumSimulations As Integer = g_Context.SimulationResults.NumCompletedSimulations

        With m_View.WindowConfiguration
            .FilterActive = g_Context.SimulationResults.HasActiveFilter

            .MultipleSimsEnabled = l_NumSimulations > 1
            ' With a single simulation the selector is forced back to 0, even if it had been -1.
            If Not .MultipleSimsEnabled Then .MultipleSimsSelectedIndex = 0

            ' A specific simulation moves the focused result to that simulation and keeps its type
            ' and item; -1 keeps the current simulation index.
            If .MultipleSimsSelectedIndex >= 0 Then m_View.FocusedResult = New SimulatedResultReference(m_View.FocusedResult.Type, m_View.FocusedResult.ItemIndex, .MultipleSimsSelectedIndex)

            ' If the percentiles have changed then we need to refresh the percentile rows in the grid
            UpdatePercentiles(m_CachedPercentiles, g_Context.Preferences.Percentiles, g_Context.Preferences.CumulativeDescendingPercentiles)

            ' Set some limits keep the window from taking too long to refresh. Set the limits on rows and columns.
            Const c_MaxRows As Integer = 1000000 ' 1 Million
            Const c_MaxCols As Integer = 16000    ' Approx 3 years worth of daily data for one variable... ;-)
            ' Rows are the sum of the four row groups, so new percentiles change the row count.
            Dim l_NumRows As Integer = .GeneralGroupFields.Count + .StatisticGroupFields.Count + .PercentileGroupFields.Count + .FilterGroupFields.Count
            ' Columns are one per result per simulation, e.g. 10 inputs with saved samples plus 5
            ' outputs over 2 simulations give 30 columns.
            Dim l_NumCols As Integer = (g_Context.SimulationResults.NumInputsWithSavedSamples + g_Context.SimulationResults.NumOutputs) * l_NumSimulations

            ' The two fixed Category and Name columns are counted as predefined, ahead of the
            ' result columns.
            .NumPredefinedGridColumns = .GroupFields.Count
            .NumGridRows = Math.Min(l_NumRows, c_MaxRows)
            ' E.g. 1,200 columns over 20 simulations gives 24,000, which is cut to 16,000 and
            ' triggers the columns note below.
            .NumGridColumns = Math.Min(l_NumCols, c_MaxCols)

            Dim l_RowsMessage As String = If(l_NumRows > c_MaxRows, PalTable.Message(g_Context, PalTableMessage.AllGridNoteHidden_Rows, c_MaxRows.ToString("N0")) & Environment.NewLine, "")
            Dim l_ColsMessage As String = If(l_NumCols > c_MaxCols, PalTable.Message(g_Context, PalTableMessage.AllGridNoteHidden_Cols, c_MaxCols.ToString("N0")), "")
            ' The rows part ends with a line break so both notes stack; when neither limit is
            ' reached the note is empty.
            .GroupFields.Note = l_RowsMessage & l_ColsMessage

            ' Each graph option is offered only when its feature is licensed.
            .SupportsSpiderGraphs = g_Context.PackFeatureIsLicensed(PackFeature.SensitivitySpiderGraph)
            .SupportsRegressionMappedValues = g_Context.PackFeatureIsLicensed(PackFeature.MultipleRegressionWhatIf)
            .SupportsContributionToVariance = g_Context.PackFeatureIsLicensed(PackFeature.SensitivityContributionToVariance)
            .SupportsScenarioGraphs = g_Context.PackFeatureIsLicensed(PackFeature.SensitivityScenarioAnalysis)
        End With

        ' Pushes the new configuration to the view; Form.Refresh then repaints at once instead of
        ' waiting for the message loop.
        m_View.UpdateWindowState()
        If p_IsLiveUpdateRequest Then
            Form.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The static locals keep the focused reference and the selected simulation from
    ''' OldResultsDying so that SimulationStarted and SimulatedCompleted can restore them. Returns
    ''' True where the window kept or moved its focus, and False otherwise or for any other state.
    ''' </summary>
    Public Overrides Function SimulationUpdate(ByVal p_State As SimulationStateChange) As Boolean
        Static s_DynamicRef As DynamicModelReference = Nothing
        Static s_SimulationNumberBForeNextSimulation As Integer = 0

        Select Case p_State
            Case SimulationStateChange.OldResultsDying
                ' The grid window was set to display a specific simulation. So we
                ' need to create a dynamic reference so we can find the corresponding
                ' simulated result object in the new simulation.
                s_SimulationNumberBForeNextSimulation = m_View.WindowConfiguration.MultipleSimsSelectedIndex
                ' Built from the old results before they go, so the same model item can be found
                ' again in the new results.
                s_DynamicRef = DynamicModelReference.CreateFromSimResultReference(m_View.FocusedResult, g_Context.SimulationResults)
                ' False when no reference could be built; the later cases then fall back to
                ' defaults.
                Return s_DynamicRef IsNot Nothing

            Case SimulationStateChange.SimulationStarted
                If s_DynamicRef IsNot Nothing Then
                    ' The nullable result is empty when the item no longer exists in the new
                    ' results.
                    Dim l_NewSimRef As SimulatedResultReference? = s_DynamicRef.CreateSimResultReference(g_Context.SimulationResults)
                    If l_NewSimRef.HasValue Then
                        ' We found the simulated result object corresponding to the simulated
                        ' result object in the previous simulation.
                        m_View.FocusedResult = l_NewSimRef.Value
                        Return True
                    End If
                End If

                'We do not have (or no longer have) a simulated result object
                ' to display so just reset the window to display the "Display Result" message.
                m_View.FocusedResult = New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, 0, 0)
                Return False

            Case SimulationStateChange.LiveUpdateRequest
                ' Follows the newest completed simulation, e.g. index 3 when 4 have completed.
                Dim l_SelectedSimulation As Integer = g_Context.SimulationResults.NumCompletedSimulations - 1
                m_View.WindowConfiguration.MultipleSimsSelectedIndex = l_SelectedSimulation
                m_View.FocusedResult = New SimulatedResultReference(m_View.FocusedResult.Type, m_View.FocusedResult.ItemIndex, l_SelectedSimulation)
                UpdateWindowInternal(True)
                Return True

            Case SimulationStateChange.SimulatedCompleted
                ' The grid window needs to display the particular simulation that it was
                ' displaying before the simulation was run.
                Dim l_NumSims As Integer = g_Context.SimulationResults.NumCompletedSimulations
                ' Restores the earlier selection when it still exists, e.g. 2 becomes 1 if only 2
                ' simulations completed; -1 is always below the count, so it is kept.
                Dim l_SelectedSim As Integer = If(s_SimulationNumberBForeNextSimulation < l_NumSims, s_SimulationNumberBForeNextSimulation, l_NumSims - 1)
                ' The focused simulation comes from the stored reference if it is in range, and
                ' otherwise from the last simulation.
                Dim l_SimResultIndex As Integer = If(s_DynamicRef IsNot Nothing AndAlso s_DynamicRef.SimIndex < l_NumSims, s_DynamicRef.SimIndex, l_NumSims - 1)

                m_View.WindowConfiguration.MultipleSimsSelectedIndex = l_SelectedSim
                m_View.FocusedResult = New SimulatedResultReference(m_View.FocusedResult.Type, m_View.FocusedResult.ItemIndex, l_SimResultIndex)
                UpdateWindowInternal()
                Return True

            Case Else
                Return False

        End Select
    End Function

    Private Sub UpdatePercentiles(ByRef p_OldPercentiles() As Double, ByVal p_NewPercentiles() As Double, ByVal p_CumulativeDescendingPercentiles As Boolean)
        ' Equal only when a cache exists and holds the same values in the same order, so reordered
        ' preferences also cause a rebuild.
        Dim l_AreEqual As Boolean = p_OldPercentiles IsNot Nothing AndAlso p_OldPercentiles.SequenceEqual(p_NewPercentiles)

        If Not l_AreEqual Then
            ' Rows are always built in ascending order, whatever order the preferences use.
            Dim l_SortedPercentiles() As Double = p_NewPercentiles.OrderBy(Function(x) x).ToArray

            m_View.WindowConfiguration.PercentileGroupFields.Clear()
            For l_Index As Integer = 0 To l_SortedPercentiles.Length - 1
                Dim l_Element As Double = l_SortedPercentiles(l_Index)
                ' In cumulative-descending mode the field name is the complement, e.g. 0.05 yields
                ' "0.95", while the label is still formatted from 0.05 with the flag.
                Dim l_ElementFieldName As String = (If(p_CumulativeDescendingPercentiles, 1 - l_Element, l_Element)).ToString()

                Dim l_Label As String = FormatUtil.FormatPercentileLabel(l_Element, p_CumulativeDescendingPercentiles)
                m_View.WindowConfiguration.PercentileGroupFields.Add(New RiskFieldInfo(l_ElementFieldName, l_Label))
            Next
            ' A separate copy is cached so later changes to the preference array are still seen as
            ' different.
            p_OldPercentiles = CType(p_NewPercentiles.Clone, Double())
        End If
    End Sub

    Private Sub ActiveSimulationChanged(ByVal p_SimIndex As Integer) Handles m_View.ActiveSimulationChanged
        ' Skips the refresh when the view reports the simulation that is already selected.
        If m_View.WindowConfiguration.MultipleSimsSelectedIndex <> p_SimIndex Then
            m_View.WindowConfiguration.MultipleSimsSelectedIndex = p_SimIndex
            UpdateWindowInternal()
        End If
    End Sub

    Private Sub FocusedResultChanged(ByVal p_SimResultRef As SimulatedResultReference) Handles m_View.FocusedResultChanged
        ' Explore is enabled only while the focus is on a specific result.
        If Not m_View.FocusedResult.Equals(p_SimResultRef) Then
            m_View.FocusedResult = p_SimResultRef
            m_View.WindowConfiguration.ExploreEnabled = p_SimResultRef.Type <> SimulatedResultReferenceType.Unspecified
        End If
    End Sub

    Public Sub DisplayPercentileDefaultsDialog() Handles m_View.DisplayPercentileDefaultsDialog
        PercentileDefaultsDialogController.Display(Form)
    End Sub

    Private Sub DisplayFilterDialog() Handles m_View.DisplayFilterDialog
        ' With no specific result in focus, the dialog for all filters opens instead of one for a
        ' single result.
        If m_View.FocusedResult.Type = SimulatedResultReferenceType.Unspecified Then
            AllFiltersDialogController.Display(Form)
        Else
            SingleFilterDialogController.Display(g_Context.SimulationResults.SimulatedResult(m_View.FocusedResult), Form)
        End If
    End Sub

    Public Sub DefaultCategoriesOrRangesChanged(ByVal p_HeadingType As HeadingType) Handles m_View.DefaultCategoriesOrRangesChanged
        If m_View.WindowConfiguration.DefaultCategoriesOrRanges <> p_HeadingType Then
            m_View.WindowConfiguration.DefaultCategoriesOrRanges = p_HeadingType
            UpdateWindowInternal()
        End If
    End Sub

    Public Sub DisplayDistributionGraph(ByVal p_DistributionDisplayFormat As DistDisplayFormat, ByVal p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, ByVal p_IsOverlay As Boolean) Handles m_View.DisplayDistributionGraph
        ' Graph commands take an array, here holding only the focused result.
        ResultCommands.DisplayDistributionGraph(p_DistributionDisplayFormat, p_DistributionSecondaryOverlay, {m_View.FocusedResult}, p_IsOverlay)
    End Sub

    Public Sub DisplaySensitivityGraph(ByVal p_SensitivityGraphType As SensitivityGraphType, ByVal p_IsOverlay As Boolean) Handles m_View.DisplaySensitivityGraph
        ResultCommands.DisplaySensitivityGraph(p_SensitivityGraphType, {m_View.FocusedResult}, Nothing, p_IsOverlay)
    End Sub

    Public Sub DisplayScenarioGraph(ByVal p_ScenarioIndex As Integer) Handles m_View.DisplayScenarioGraph
        ResultCommands.DisplayScenarioGraph(p_ScenarioIndex, {m_View.FocusedResult}, Nothing)
    End Sub

    Public Sub GenerateReportRequested(ByVal p_ReportType As ReportDestinationType) Handles m_View.GenerateReportRequested
        ' The report is configured here and handed to the view, which fills it with grid data.
        Dim l_ReportObject As New Report(New DXReportObject)

        With l_ReportObject
            .DevExReport.ReportOutput = p_ReportType
            .DevExReport.ReportName = Form.Text
            If .DevExReport.ReportOutput = ReportDestinationType.Excel Then
                ' Cancelling the Excel destination query ends the request without generating
                ' anything.
                If Not ExcelReportDestinationQueryDialog.QueryUser(g_Context, Form, .DevExReport.ColorScheme, .DevExReport.ReportWhichExcelWorkbook, True, 1) Then Exit Sub
                g_ExcelInterface.StopBrowsingResults(False)
            End If
            ' The plain color scheme exports values only.
            .DevExReport.ExportAsValue = (l_ReportObject.DevExReport.ColorScheme = ReportColorScheme.Plain)
        End With

        m_View.GenerateReport(l_ReportObject)
    End Sub

    ''' <summary>
    ''' Drop is enabled and the handlers are attached before the Try, so the Finally removes them on
    ''' every path, including the early exit when no result is found.
    ''' </summary>
    Public Sub GraphDragStart() Handles m_View.GraphDragStart
        Form.AllowDrop = True

        AddHandler Form.DragDrop, AddressOf OnFormDragDrop
        AddHandler Form.GiveFeedback, AddressOf OnFormGiveFeedback
        AddHandler Form.DragEnter, AddressOf OnFormDragEnter

        Try
            Dim l_SResult As SimulatedResult = g_Context.SimulationResults.SimulatedResult(m_View.FocusedResult)
            If l_SResult Is Nothing Then Exit Sub

            ' The browse window is created up front and carried in the drag data under a custom
            ' format name.
            Dim l_BrowseResultsWindow As New BrowseResultsWindowController(l_SResult)
            Dim l_DataObject As New DataObject
            l_DataObject.SetData("BrowseWindowDrag", l_BrowseResultsWindow)
            ' DoDragDrop blocks until the drag ends; if no target accepted it, the browse window
            ' still opens at the cursor.
            If Form.DoDragDrop(l_DataObject, DragDropEffects.Copy) = DragDropEffects.None Then
                l_BrowseResultsWindow.Display(New FormPosition(System.Windows.Forms.Cursor.Position, True, InflationFactorFromCurrentUserPreference))
            End If

        Catch l_Exception As Exception
            g_Context.DisplayFormError(Form, l_Exception.Message)

        Finally
            RemoveHandler Form.DragDrop, AddressOf OnFormDragDrop
            RemoveHandler Form.GiveFeedback, AddressOf OnFormGiveFeedback
            RemoveHandler Form.DragEnter, AddressOf OnFormDragEnter
            Form.AllowDrop = False

        End Try
    End Sub

    Private Sub OnFormDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' GetData returns Nothing when the dragged data lacks this format, e.g. a drag from
        ' another source.
        Dim l_BrowseResultsWindow As Object = e.Data.GetData("BrowseWindowDrag")

        ' Display the BrowseResultsWindow
        If l_BrowseResultsWindow IsNot Nothing Then
            DirectCast(l_BrowseResultsWindow, BrowseResultsWindowController).Display(New FormPosition(System.Windows.Forms.Cursor.Position, True, InflationFactorFromCurrentUserPreference))
        End If
    End Sub

    Private Sub OnFormDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Accepting Copy lets a drop on this form succeed, so the drop handler opens the window.
        e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub OnFormGiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)
        ' Screen-coordinate test of whether the cursor is still over this form.
        Dim l_IsInFormBounds As Boolean = Form.DesktopBounds.Contains(System.Windows.Forms.Cursor.Position)

        ' Default cursors are turned off so the custom ones set below show.
        e.UseDefaultCursors = False
        If e.Effect = DragDropEffects.Copy Then
            ' While a copy is allowed, the Accept cursor shows over this form and the Open cursor
            ' elsewhere.
            System.Windows.Forms.Cursor.Current = If(l_IsInFormBounds, CustomCursors.GetCustomCursor(CustomCursor.Accept), CustomCursors.GetCustomCursor(CustomCursor.Open))  'Can Drop
        ElseIf e.Effect = DragDropEffects.None Then
            System.Windows.Forms.Cursor.Current = CustomCursors.GetCustomCursor(CustomCursor.Accept) 'Cant Drop
        End If
    End Sub
End Class
