' Shows summary graphs for a list of simulated results in one window, as a trend, a boxplot or a
' letter-value view, for one simulation or for all of them. The controller keeps the result list,
' the chosen simulation, the iteration shown as the simulation path and the run state, and creates
' one graph manager per display mode only when that mode is first shown. UpdateWindowInternal is
' the central path: it pushes state into the managers, puts the active manager's graph on the
' control and rebuilds the window configuration. View events and SimulationUpdate change state and
' then call it. SimulationUpdate depends on OldResultsDying coming before SimulationStarted,
' because the first saves the result references and the second rebuilds them.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Friend Class SummaryGraphWindowController
    Inherits SimResultWindowController

    ''' <summary>
    ''' Upper limit on the result list size, used by AddResultsEnabled, AddResults, both selection
    ''' dialogs and the graph manager dialog.
    ''' </summary>
    Private Const MAX_NUM_RESULTS As Integer = 500

    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive view events; both view fields are cleared
    ''' in OnFormClosed.
    ''' </summary>
    Private WithEvents m_View As ISummaryGraphWindow
    Private WithEvents m_GraphControl As GraphControl
    Private m_DisplayMode As SummaryGraphWindowDisplayMode
    ''' <summary>
    ''' Index of the shown simulation. A negative value reaches GetSimResultReferenceList as "all
    ''' simulations", and the filter check maps -1 to simulation 0.
    ''' </summary>
    Private m_SimIndex As Integer
    ''' <summary>
    ''' Stored with simulation index -1, so entries do not fix a simulation; m_SimIndex picks the
    ''' simulation separately.
    ''' </summary>
    Private m_SimResultReferences As List(Of SimulatedResultReference)
    ''' <summary>
    ''' Zero-based iteration drawn as the simulation path; the view shows it one higher.
    ''' </summary>
    Private m_SimulationPathIndex As Integer
    ''' <summary>
    ''' These three managers stay Nothing until their mode is first displayed, and they go back to
    ''' Nothing after a reset or on close.
    ''' </summary>
    Private m_SummaryTrendManager As SummaryTrendGraphManager = Nothing
    Private m_SummaryBoxplotManager As SummaryBoxplotGraphManager = Nothing
    Private m_SummaryLetterValueManager As SummaryLetterValueGraphManager = Nothing
    ''' <summary>
    ''' True between SimulationStarted and SimulatedCompleted; while set, animation ticks and
    ''' iteration edits are ignored and animation controls are disabled.
    ''' </summary>
    Private m_SimulationIsRunning As Boolean

    Public Sub New(ByVal p_SimIndex As Integer, ByVal p_Results As IEnumerable(Of SimulatedResultReference), ByVal p_InitialDisplayMode As SummaryGraphWindowDisplayMode)
        MyBase.New(New SummaryGraphWindow(g_Context), False)

        ' MyBase.Form is the SummaryGraphWindow passed to the base constructor, held here through
        ' its view interface.
        m_View = MyBase.Form
        m_GraphControl = m_View.GraphControl

        m_DisplayMode = p_InitialDisplayMode
        m_SimIndex = p_SimIndex

        m_SimResultReferences = New List(Of SimulatedResultReference)
        For iResult As Integer = 0 To p_Results.Count - 1
            ' Each incoming reference is copied with simulation index -1, so the list holds only
            ' which results to plot, not which simulation.
            m_SimResultReferences.Add(New SimulatedResultReference(p_Results(iResult), -1))
        Next

        With m_View.WindowConfiguration
            .SupportsSummaryBoxPlots = g_Context.PackFeatureIsLicensed(PackFeature.SummaryBoxplots)
            .SupportsSummaryLetterValueGraphs = g_Context.PackFeatureIsLicensed(PackFeature.SummaryLetterValueGraphs)
            .SupportsScenarioGraphs = g_Context.PackFeatureIsLicensed(PackFeature.SimBrinkScenarioSummary)
            ' An initial mode whose feature is unlicensed falls back to trend; for example, a
            ' boxplot request without the boxplot feature opens as a trend graph.
            If (Not (.SupportsSummaryBoxPlots) AndAlso m_DisplayMode = SummaryGraphWindowDisplayMode.SummaryBoxPlot) _
                Or (Not (.SupportsSummaryLetterValueGraphs) AndAlso m_DisplayMode = SummaryGraphWindowDisplayMode.SummaryLetterValue) Then
                m_DisplayMode = SummaryGraphWindowDisplayMode.SummaryTrend
            End If
        End With
    End Sub

#Region "Window Event Code"

    Protected Overrides Sub OnFormLoad()
        MyBase.OnFormLoad()
        ' First build passes True for both flags, so any existing manager gets the reference list
        ' and is redrawn.
        UpdateWindowInternal(True, True)
    End Sub

    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()
        ' Managers are disposed before the view fields are cleared, because
        ' DisposeAllGraphManagers uses m_GraphControl.
        DisposeAllGraphManagers()
        m_View = Nothing
        m_GraphControl = Nothing
    End Sub

    Private Sub DisposeAllGraphManagers()
        ' The control's graph is detached first so it no longer points at a graph from a manager
        ' that is about to be disposed.
        m_GraphControl.Graph = Nothing
        If m_SummaryTrendManager IsNot Nothing Then
            m_SummaryTrendManager.Dispose()
            m_SummaryTrendManager = Nothing
        End If
        If m_SummaryBoxplotManager IsNot Nothing Then
            m_SummaryBoxplotManager.Dispose()
            m_SummaryBoxplotManager = Nothing
        End If
        If m_SummaryLetterValueManager IsNot Nothing Then
            m_SummaryLetterValueManager.Dispose()
            m_SummaryLetterValueManager = Nothing
        End If
    End Sub

    Public Overrides Function SimulationUpdate(ByVal p_State As SimulationStateChange) As Boolean
        ' Static locals in an instance method are kept per instance, so each window saves its own
        ' references and positions between simulation state changes.
        Static s_SavedModelReferences As List(Of DynamicModelReference) = Nothing
        Static s_SavedSimIndex As Integer = 0
        Static s_SavedIterationNo As Integer = 0

        Select Case p_State
            Case SimulationStateChange.OldResultsDying
                ' Converts the references to model references before the old results are
                ' discarded, then records the simulation and iteration so they can be restored.
                ' Returning False reports that conversion failed.
                s_SavedModelReferences = DynamicModelReference.CreateFromSimResultReference(m_SimResultReferences, g_Context.SimulationResults)
                If s_SavedModelReferences Is Nothing Then Return False
                s_SavedSimIndex = m_SimIndex
                s_SavedIterationNo = m_SimulationPathIndex

            Case SimulationStateChange.SimulationStarted
                ' Rebuilds the references against the new results. The list object is replaced, so
                ' the update passes True to re-push it into the managers.
                m_SimResultReferences = DynamicModelReference.CreateSimResultReferenceList(s_SavedModelReferences, g_Context.SimulationResults)
                s_SavedModelReferences = Nothing
                If m_SimResultReferences Is Nothing Then Return False
                m_SimIndex = 0
                m_SimulationPathIndex = 0
                m_SimulationIsRunning = True
                UpdateWindowInternal(True, True)

            Case SimulationStateChange.LiveUpdateRequest
                ' Follows the newest completed simulation and its last completed iteration, never
                ' below 0. For example, 3 completed simulations with 250 iterations done in the
                ' last gives simulation 2, path index 249.
                m_SimIndex = g_Context.SimulationResults.NumCompletedSimulations - 1
                Try
                    m_SimulationPathIndex = Math.Max(g_Context.SimulationResults.NumCompletedIterations(m_SimIndex) - 1, 0)
                Catch ex As IndexOutOfRangeException
                    m_SimulationPathIndex = 0
                End Try
                UpdateWindowInternal(False, True)

            Case SimulationStateChange.SimulatedCompleted
                ' Saved positions are restored only if still in range; a saved simulation 4 with
                ' only 3 completed becomes 0.
                m_SimIndex = If(s_SavedSimIndex < g_Context.SimulationResults.NumCompletedSimulations, s_SavedSimIndex, 0)
                m_SimulationPathIndex = If(s_SavedIterationNo < g_Context.SimulationResults.NumIterations, s_SavedIterationNo, 0)
                m_SimulationIsRunning = False
                UpdateWindowInternal(False, True)

            Case Else
                ' Any other state change is rejected with an exception.
                Throw New ArgumentOutOfRangeException("State")
        End Select

        Return True
    End Function

    Public Overrides Sub UpdateWindow()
        MyBase.UpdateWindow()
        UpdateWindowInternal(False, True)
    End Sub

    ''' <summary>
    ''' p_ResultReferencesChanged re-pushes the reference list into existing managers;
    ''' p_ExplictlyMarkGraphsDirty forces them to redraw. Redraw is off during the changes and is
    ''' turned back on in Finally, even when an exception occurs.
    ''' </summary>
    Private Sub UpdateWindowInternal(ByVal p_ResultReferencesChanged As Boolean, ByVal p_ExplictlyMarkGraphsDirty As Boolean)
        Try
            m_View.GraphControl.Redraw = False

            If p_ResultReferencesChanged Then
                ' Only managers that already exist are updated here; a manager created later
                ' receives m_SimResultReferences in its constructor.
                If m_SummaryTrendManager IsNot Nothing Then m_SummaryTrendManager.CurveSources = m_SimResultReferences
                If m_SummaryBoxplotManager IsNot Nothing Then m_SummaryBoxplotManager.CurveSources = m_SimResultReferences
                If m_SummaryLetterValueManager IsNot Nothing Then m_SummaryLetterValueManager.CurveSources = m_SimResultReferences
            End If
            If p_ExplictlyMarkGraphsDirty Then
                If m_SummaryTrendManager IsNot Nothing Then m_SummaryTrendManager.MarkGraphDirty()
                If m_SummaryBoxplotManager IsNot Nothing Then m_SummaryBoxplotManager.MarkGraphDirty()
                If m_SummaryLetterValueManager IsNot Nothing Then m_SummaryLetterValueManager.MarkGraphDirty()
            End If

            Select Case m_DisplayMode
                Case SummaryGraphWindowDisplayMode.SummaryTrend
                    Me.Form.Text = Me.Localizer.WindowCaption("SummaryTrend", Nothing, Nothing, Nothing)
                Case SummaryGraphWindowDisplayMode.SummaryBoxPlot
                    Me.Form.Text = Me.Localizer.WindowCaption("SummaryBoxplot", Nothing, Nothing, Nothing)
                Case SummaryGraphWindowDisplayMode.SummaryLetterValue
                    Me.Form.Text = Me.Localizer.WindowCaption("SummaryLetterValue", Nothing, Nothing, Nothing)
            End Select

            ' The Updated* functions create the manager if needed, push the current settings and
            ' call Update before the graph is taken.
            Dim graph As Graph = Nothing
            Select Case m_DisplayMode
                Case SummaryGraphWindowDisplayMode.SummaryTrend
                    graph = UpdatedSummaryTrendManager.Graph
                Case SummaryGraphWindowDisplayMode.SummaryBoxPlot
                    graph = UpdatedSummaryBoxplotManager.Graph
                Case SummaryGraphWindowDisplayMode.SummaryLetterValue
                    graph = UpdatedSummaryLetterValueManager.Graph
                Case Else
                    Throw New ArgumentOutOfRangeException("DisplayMode")
            End Select
            m_View.GraphControl.InfoPanelRememberView = False
            m_View.GraphControl.Graph = graph
            ' The chart export command is offered for trend and boxplot views but not for
            ' letter-value views.
            m_View.GraphControl.ChartInExcelEnabled = (m_DisplayMode <> SummaryGraphWindowDisplayMode.SummaryLetterValue)

            Dim filterActive As Boolean = False
            ' The filter indicator turns on if any plotted result has filtered values in the
            ' selected simulation; the loop stops at the first one.
            For Each simResultReference As SimulatedResultReference In m_SimResultReferences
                If g_Simulation.Results.SimulatedResult(simResultReference, If(m_SimIndex = -1, 0, m_SimIndex)).Statistics.NumFilteredValues > 0 Then
                    filterActive = True
                    Exit For
                End If
            Next

            With m_View.WindowConfiguration
                .MultipleSimsEnabled = g_Context.SimulationResults.NumCompletedSimulations > 1
                .MultipleSimsAllOptionAvailable = True
                .MultipleSimsSelectedIndex = m_SimIndex
                .FilterEnabled = True
                .FilterActive = filterActive
                .AddResultsEnabled = m_SimResultReferences.Count < MAX_NUM_RESULTS
                .DisplayMode = m_DisplayMode
                ' When the mode is trend, the manager was just created above, so it is not
                ' Nothing. AndAlso skips it in the other modes.
                .ShowSimulationPathEnabled = (m_DisplayMode = SummaryGraphWindowDisplayMode.SummaryTrend _
                                              AndAlso m_SummaryTrendManager.ShowSimulationPathEnabled)
                .DisableGraphAnimationControls = m_SimulationIsRunning
                .CurrentIteration = m_SimulationPathIndex + 1
            End With
            m_View.UpdateWindowState()

            Try
                ' Telemetry is sent only when the display mode differs from the last one recorded
                ' for this window. A failure is logged and does not stop the update.
                Static s_LastDisplayMode As SummaryGraphWindowDisplayMode? = Nothing
                If Not s_LastDisplayMode.HasValue OrElse s_LastDisplayMode.Value <> m_DisplayMode Then
                    g_Context.Telemetry.RecordEvent_TrendWindow_View(m_DisplayMode.ToString())
                End If
                s_LastDisplayMode = m_DisplayMode
            Catch ex As Exception
                g_DebugLog.WriteText("Error recording telemetry: " & ex.Message, False)
            End Try

        Finally
            m_View.GraphControl.Redraw = True
        End Try

        Me.Form.Refresh()
    End Sub

    Private Function UpdatedSummaryTrendManager() As SummaryTrendGraphManager
        If m_SummaryTrendManager Is Nothing Then
            ' Created on first use with the current state, then updated each call, so changes to
            ' simulation, path, or animation take effect on every update.
            m_SummaryTrendManager = New SummaryTrendGraphManager(g_Context, m_SimIndex, m_SimResultReferences, True, False, m_View.ShowSimulationPath)
        End If
        m_SummaryTrendManager.SimIndex = m_SimIndex
        m_SummaryTrendManager.ShowSimulationPath = m_View.ShowSimulationPath
        m_SummaryTrendManager.SimulationPathIndex = m_SimulationPathIndex
        ' Animation runs during a simulation even if the user has not switched it on.
        m_SummaryTrendManager.AnimationIsOn = m_View.GraphAnimationIsOn OrElse m_SimulationIsRunning
        m_SummaryTrendManager.Update()
        Return m_SummaryTrendManager
    End Function

    Private Function UpdatedSummaryBoxplotManager() As SummaryBoxplotGraphManager
        If m_SummaryBoxplotManager Is Nothing Then
            m_SummaryBoxplotManager = New SummaryBoxplotGraphManager(g_Context, m_SimIndex, m_SimResultReferences, True, False)
        End If
        m_SummaryBoxplotManager.SimIndex = m_SimIndex
        m_SummaryBoxplotManager.Update()
        Return m_SummaryBoxplotManager
    End Function

    Private Function UpdatedSummaryLetterValueManager() As SummaryLetterValueGraphManager
        If m_SummaryLetterValueManager Is Nothing Then
            m_SummaryLetterValueManager = New SummaryLetterValueGraphManager(g_Context, m_SimIndex, m_SimResultReferences, True, False)
        End If
        m_SummaryLetterValueManager.SimIndex = m_SimIndex
        m_SummaryLetterValueManager.Update()
        Return m_SummaryLetterValueManager
    End Function

    Private Sub GraphControl_ChartInExcelRequest(sender As Object, e As EventArgs) Handles m_GraphControl.ChartInExcelRequest
        Try
            ' Sends the current graph to the spreadsheet chart command; any failure is shown to
            ' the user, not raised.
            m_GraphControl.Graph.ChartInExcelInteractive(Me.Form)
        Catch ex As Exception
            g_Context.DisplayAppException(ex, "Chart in Excel failed.", False)
        End Try
    End Sub

    Private Sub GraphControl_ModalDialogOpen(sender As Object, e As EventArgs) Handles m_GraphControl.ModalDialogOpen
        ' Graph animation is paused while a modal dialog from the graph control is open, and
        ' resumed when it closes.
        m_View.WindowConfiguration.DisableGraphAnimation = True
    End Sub

    Private Sub GraphControl_ModalDialogClose(sender As Object, e As EventArgs) Handles m_GraphControl.ModalDialogClose
        m_View.WindowConfiguration.DisableGraphAnimation = False
    End Sub


#End Region

#Region "Window Command Code"

    Private Sub ActiveSimulationChanged(ByVal p_SimIndex As Integer) Handles m_View.ActiveSimulationChanged
        m_SimIndex = p_SimIndex
        ' The new index reaches the active manager through its Updated* function; graphs are not
        ' marked dirty.
        UpdateWindowInternal(False, False)
    End Sub

    Private Sub DisplayFilterDialog() Handles m_View.DisplayFilterDialog
        ' Graphs are marked dirty only when the dialog reports that filters changed.
        Dim filtersChanged As Boolean = AllFiltersDialogController.Display(Me.Form)
        UpdateWindowInternal(False, filtersChanged)
    End Sub

    Private Sub DisplayModeChanged(ByVal p_NewDisplayMode As SummaryGraphWindowDisplayMode) Handles m_View.DisplayModeChanged
        m_DisplayMode = p_NewDisplayMode
        UpdateWindowInternal(False, False)
    End Sub

    Private Sub DisplayGraphFormattingOptions() Handles m_View.DisplayGraphFormattingOptions
        Try
            ' Errors, including a manager that does not yet exist, are shown as an application
            ' exception.
            ActiveGraphManager.Graph.ShowOptionsDialog()
        Catch ex As Exception
            g_Context.DisplayAppException(ex, "Unable to change graph formatting options", False)
        End Try
    End Sub

    Private Sub ResetSettingsToDefaults() Handles m_View.ResetSettingsToDefaults
        Try
            ' Only the current mode's manager is disposed. The following update creates a new one,
            ' dropping any settings changed on the old one. Exceptions here are swallowed.
            Select Case m_DisplayMode
                Case SummaryGraphWindowDisplayMode.SummaryTrend
                    If m_SummaryTrendManager IsNot Nothing Then
                        m_SummaryTrendManager.Dispose()
                        m_SummaryTrendManager = Nothing
                    End If
                Case SummaryGraphWindowDisplayMode.SummaryBoxPlot
                    If m_SummaryBoxplotManager IsNot Nothing Then
                        m_SummaryBoxplotManager.Dispose()
                        m_SummaryBoxplotManager = Nothing
                    End If
                Case SummaryGraphWindowDisplayMode.SummaryLetterValue
                    If m_SummaryLetterValueManager IsNot Nothing Then
                        m_SummaryLetterValueManager.Dispose()
                        m_SummaryLetterValueManager = Nothing
                    End If
                Case Else
                    Throw New ArgumentOutOfRangeException("DisplayMode")
            End Select
            UpdateWindowInternal(False, False)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub GraphAnimationTick() Handles m_View.GraphAnimationTick
        ' Advances the path one iteration and wraps around; with 100 iterations, index 99 goes to
        ' 0. Ignored while a simulation runs.
        If m_SimulationIsRunning OrElse g_Context.SimulationResults Is Nothing Then Exit Sub
        m_SimulationPathIndex += 1
        If m_SimulationPathIndex >= g_Context.SimulationResults.NumIterations Then m_SimulationPathIndex = 0
        UpdateWindowInternal(False, False)
    End Sub

    Private Sub SwitchedShowSimulationPath() Handles m_View.SwitchedShowSimulationPath
        UpdateWindowInternal(False, False)
    End Sub

    Private Sub SwitchedGraphAnimation() Handles m_View.SwitchedGraphAnimation
        UpdateWindowInternal(False, False)
    End Sub

    ''' <summary>
    ''' p_Iteration is one-based and ByRef, so the clamped value goes back to the view. With 100
    ''' iterations, 0 becomes 1 and 500 becomes 100, which is path index 99. When
    ''' p_OnlyValidateNewNumber is set, only the clamping happens.
    ''' </summary>
    Private Sub CurrentIterationChanged(ByRef p_Iteration As Integer, ByVal p_OnlyValidateNewNumber As Boolean) Handles m_View.CurrentIterationChanged
        If m_SimulationIsRunning OrElse g_Context.SimulationResults Is Nothing Then Exit Sub
        If (p_Iteration > g_Context.SimulationResults.NumIterations) Then p_Iteration = g_Context.SimulationResults.NumIterations
        If (p_Iteration < 1) Then p_Iteration = 1
        If Not p_OnlyValidateNewNumber Then
            m_SimulationPathIndex = p_Iteration - 1
            UpdateWindowInternal(False, False)
        End If
    End Sub

    Private Sub AddResults() Handles m_View.AddResults
        ' Room left under the limit; for example, 495 existing results leave room for 5. The
        ' dialog allows up to the full limit, so extras are dropped in the loop.
        Dim maxAddedResults As Integer = MAX_NUM_RESULTS - m_SimResultReferences.Count
        If maxAddedResults <= 0 Then Exit Sub
        Dim newResults As List(Of SimulatedResultReference) = ModelSelection.QueryUserForModelReferences(SimulatedResultReferenceType.Unspecified, Me.Localizer.Message("SelectResults", Nothing, Nothing, Nothing), "", 1, MAX_NUM_RESULTS, -1, False)
        If newResults Is Nothing Then Exit Sub
        Dim addedResults As New List(Of SimulatedResultReference)
        For Each newResult As SimulatedResultReference In newResults
            If addedResults.Count >= maxAddedResults Then Exit For
            ' A result counts as a duplicate when an existing entry has the same Type and
            ' ItemIndex; only results without such a match are added.
            If m_SimResultReferences.Find(Function(p As SimulatedResultReference) p.Type = newResult.Type AndAlso p.ItemIndex = newResult.ItemIndex).IsEmpty() Then
                addedResults.Add(newResult)
            End If
        Next
        If addedResults.Count > 0 Then
            m_SimResultReferences.AddRange(addedResults)
            UpdateWindowInternal(True, True)
        End If
    End Sub

    Private Sub ReplaceResults() Handles m_View.ReplaceResults
        Dim newResults As List(Of SimulatedResultReference) = ModelSelection.QueryUserForModelReferences(SimulatedResultReferenceType.Unspecified, Me.Localizer.Message("SelectResults", Nothing, Nothing, Nothing), "", 1, MAX_NUM_RESULTS, -1, False)
        If newResults Is Nothing Then Exit Sub
        ' Replaces the list wholesale with the dialog's selection, so the reference list is
        ' re-pushed and graphs marked dirty.
        m_SimResultReferences = newResults
        UpdateWindowInternal(True, True)
    End Sub

    Private Sub DisplaySummaryGraphManager() Handles m_View.DisplaySummaryGraphManager
        ' The dialog gets the live list and the limit; when it returns True, the references are
        ' re-pushed and graphs redrawn.
        If SummaryGraphManagerDialogController.Display(Me.Form, m_SimResultReferences, MAX_NUM_RESULTS) Then UpdateWindowInternal(True, True)
    End Sub

    Private Sub CopyDataToClipboard() Handles m_View.CopyDataToClipboard
        Dim results As IEnumerable(Of SimulatedResultReference) = GetSimResultReferenceList()
        ' Telemetry is recorded only when the copy succeeds.
        If ResultCommands.CopyDataToClipboard(Me.Form, results, False, False, False) Then
            g_Context.Telemetry.RecordEvent_TrendWindow_CopyData()
        End If
    End Sub

    Public Sub ExportDataToExcel() Handles m_View.ExportDataToExcel
        Dim results As IEnumerable(Of SimulatedResultReference) = GetSimResultReferenceList()
        Dim report As Report = Nothing
        ' The report comes back through the ByRef argument and is read for telemetry only on
        ' success.
        If ResultCommands.ExportDataToExcel(Me.Form, results, False, report) Then
            g_Context.Telemetry.RecordEvent_TrendWindow_ExportData(report.DevExReport.ReportWhichExcelWorkbook.ToString())
        End If
    End Sub

#End Region

#Region "Data preparation"

    ''' <summary>
    ''' Returns the manager for the current mode, which is Nothing if that mode has not been
    ''' displayed since creation or reset.
    ''' </summary>
    Private ReadOnly Property ActiveGraphManager As GraphManager
        Get
            Select Case m_DisplayMode
                Case SummaryGraphWindowDisplayMode.SummaryTrend
                    Return m_SummaryTrendManager
                Case SummaryGraphWindowDisplayMode.SummaryBoxPlot
                    Return m_SummaryBoxplotManager
                Case SummaryGraphWindowDisplayMode.SummaryLetterValue
                    Return m_SummaryLetterValueManager
                Case Else
                    Throw New ArgumentOutOfRangeException("DisplayMode")
            End Select
        End Get
    End Property

    Private Function GetSimResultReferenceList() As IEnumerable(Of SimulatedResultReference)
        ' The list comes from the active manager's curve sources, not from m_SimResultReferences,
        ' cast through Object to the curve-graph interface.
        Dim resultRefs As List(Of SimulatedResultReference) = DirectCast(DirectCast(ActiveGraphManager, Object), IOneDimensionalCurveGraph).CurveSources
        Dim newResultList As New List(Of SimulatedResultReference)
        ' With one simulation selected, each reference is tagged with it. Otherwise each is
        ' repeated for the first completed simulations, at most ten. For example, 3 results and 25
        ' completed simulations give 30 references, grouped by result.
        If m_SimIndex >= 0 Then
            For Each simResultRef As SimulatedResultReference In resultRefs
                newResultList.Add(New SimulatedResultReference(simResultRef, m_SimIndex))
            Next
        Else
            Dim maxSimsToInclude As Integer = Math.Min(g_Context.SimulationResults.NumCompletedSimulations, 10)
            For Each simResultRef As SimulatedResultReference In resultRefs
                For iSim As Integer = 0 To maxSimsToInclude - 1
                    newResultList.Add(New SimulatedResultReference(simResultRef, iSim))
                Next
            Next
        End If
        Return newResultList
    End Function

#End Region

End Class
