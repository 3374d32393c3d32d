' Drives a scenario analysis results window: it configures the view's grid, filter and
' multi-simulation levers, keeps the selected output, scenario and focus consistent, and reacts to
' simulation lifecycle changes. Shared fields carry the user's scenario settings, scatter-matrix
' choice and selected scenario from one window instance to the next within a session. The
' constructor seeds the view from that shared state, OnFormClosed writes it back, and nearly every
' handler funnels into UpdateWindowInternal to rebuild the configuration. Graph drags build a
' scatter graph controller that opens either where it is dropped on this form or at the cursor.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Friend Class ScenarioAnalysisWindowController
Inherits SimResultWindowController

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to the view's events; it is set to
    ''' Nothing on close, so handlers must not run after OnFormClosed.
    ''' </summary>
    Private WithEvents m_View As IScenarioAnalysisWindow
    ''' <summary>
    ''' Nothing means "use defaults"; the constructor then builds fresh ScenarioSettings instead of
    ''' reusing a stored object.
    ''' </summary>
    Private Shared s_ScenarioSettings As ScenarioSettings
    Private Shared s_ShowScatterPlotMatrix As Boolean
    Private Shared s_SelectedScenario As Integer

    ''' <summary>
    ''' Clears the session memory so the next window opens with default settings, scenario 0 and the
    ''' scatter matrix hidden.
    ''' </summary>
    Public Shared Sub ResetSessionSettings()
        s_ScenarioSettings = Nothing
        s_ShowScatterPlotMatrix = False
        s_SelectedScenario = 0
    End Sub

    Public Sub New()
        MyBase.New(New ScenarioAnalysisWindow(Globals.g_Context), True)

        m_View = Form
        With m_View
            With .WindowConfiguration
                ' With more than one completed simulation, the index starts at -1, so no single
                ' simulation is chosen and UpdateWindowInternal skips re-aligning the selected
                ' output.
                .MultipleSimsEnabled = (Globals.g_Context.SimulationResults.NumCompletedSimulations > 1)
                .MultipleSimsSelectedIndex = If(.MultipleSimsEnabled, -1, 0)
                .MultipleSimsAllOptionAvailable = True

                .FilterActive = False
                .FilterEnabled = True

                ' Only the Scenario column is sortable; Rank, Value and ScenarioValue are fixed to
                ' the scenario ordering.
                .Fields = New RiskFieldInfoCollection("Scenarios", Localizer.MiscText("TableNameInReport"))
                With .Fields
                    .Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Scenario))
                    .Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Rank) With {.AllowSort = False})
                    .Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.Value) With {.AllowSort = False})
                    .Add(New RiskFieldInfo(Globals.g_Context, RiskFieldCommonType.ScenarioValue) With {.AllowSort = False})
                End With
            End With

            ' Defaults to the first output of the first simulation; handlers later replace it as
            ' the user picks outputs or simulations.
            .SelectedOutput = Globals.g_Context.SimulationResults.SimulatedOutputResult(0, 0)
            .ScenarioSettings = If(s_ScenarioSettings, New ScenarioSettings(Globals.g_Context, False))
            ' The remembered index must be valid for the settings chosen on the previous line,
            ' because UpdateWindowInternal indexes Scenarios with it.
            .SelectedScenario = s_SelectedScenario
            .ShowScatterPlotMatrix = s_ShowScatterPlotMatrix
        End With
    End Sub

    Protected Overrides Sub OnFormLoad()
        MyBase.OnFormLoad()
        ' Runs after the base load so the view exists before its configuration is rebuilt.
        UpdateWindowInternal()
    End Sub

    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()

        ' Settings are stored only when they differ from the defaults. If the user leaves the
        ' defaults, s_ScenarioSettings is set to Nothing and the next window builds new defaults.
        s_ScenarioSettings = If(m_View.ScenarioSettings.Equals(New ScenarioSettings(Globals.g_Context, False)),
                                Nothing, m_View.ScenarioSettings)
        ' These values are copied before m_View is released below, because afterwards the view can
        ' no longer be read.
        s_ShowScatterPlotMatrix = m_View.ShowScatterPlotMatrix
        s_SelectedScenario = m_View.SelectedScenario

        m_View = Nothing
    End Sub

    Public Overrides Sub UpdateWindow()
        MyBase.UpdateWindow()
        UpdateWindowInternal()
    End Sub

    ''' <summary>
    ''' Rebuilds the window configuration from the current simulation results; only a live update
    ''' passes True, which forces an immediate repaint.
    ''' </summary>
    Private Sub UpdateWindowInternal(Optional ByVal p_IsLiveUpdateRequest As Boolean = False)
        Dim numSims As Integer = Globals.g_Context.SimulationResults.NumCompletedSimulations
        With m_View

            ' Configure which window levers are available
            With .WindowConfiguration
                ' Filter state is re-read every time, because a filter may be applied or cleared
                ' elsewhere between updates.
                .FilterActive = Globals.g_Context.SimulationResults.HasActiveFilter
                .MultipleSimsEnabled = (numSims > 1)
                ' With one simulation there is nothing to choose, so the index is pinned to 0 even
                ' if it held -1 from a multi-simulation run.
                If Not .MultipleSimsEnabled Then _
                    .MultipleSimsSelectedIndex = 0

                ' Ensure the selected output is consistent with selected sim index
                If .MultipleSimsSelectedIndex >= 0 Then _
                    m_View.SelectedOutput = Globals.g_Context.SimulationResults.SimulatedOutputResult(m_View.SelectedOutput.ItemIndex, .MultipleSimsSelectedIndex)

                ' Show note to user if we're showing a subset of data
                Dim maxGridRows As Integer = 1000000     ' draws the table but then Exceptions
                ' Grid size is capped at these limits. For example, 1,500,000 saved samples give
                ' 1,000,000 rows plus a row note, and 10 outputs across 2,000 simulations (20,000)
                ' give 16,000 columns plus a column note.
                Dim maxGridCols As Integer = 16000       ' Lotus limit
                Dim numSavedInputSamples As Integer = Globals.g_Context.SimulationResults.NumInputsWithSavedSamples
                Dim numOutsSims As Integer = Globals.g_Context.SimulationResults.NumOutputs * numSims

                ' The first grid columns are the four fixed fields; the per-output columns counted
                ' in NumGridColumns come after them.
                .NumPredefinedGridColumns = .Fields.Count
                .NumGridRows = System.Math.Min(numSavedInputSamples, maxGridRows)
                .NumGridColumns = System.Math.Min(numOutsSims, maxGridCols)
                ' The row note ends with a newline, so when both limits are exceeded the column
                ' note shows on its own line.
                Dim rowNote As String = If(numSavedInputSamples > maxGridRows,
                                           $"{PalTable.Message(Globals.g_Context, PalTableMessage.GridTooManyRowsFmt, maxGridRows.ToString("N0"))}{System.Environment.NewLine}",
                                           "")
                Dim colNote As String = If(numOutsSims > maxGridCols,
                                           $"{PalTable.Message(Globals.g_Context, PalTableMessage.GridTooManyColumnsFmt, maxGridCols.ToString("N0"))}",
                                           "")
                ' An empty note results when neither limit is exceeded.
                .Fields.Note = $"{rowNote}{colNote}"

                ' Configure supported output graph forms
                .SupportsScatterPlots = Globals.g_Context.PackFeatureIsLicensed(PackFeature.ScatterGraph)
                .SupportsSpiderGraphs = Globals.g_Context.PackFeatureIsLicensed(PackFeature.SpiderGraphs)
                .SupportsRegressionMappedValues = Globals.g_Context.PackFeatureIsLicensed(PackFeature.RegressionMappedValues)
                .SupportsContributionToVariance = Globals.g_Context.PackFeatureIsLicensed(PackFeature.ContributionToVariance)
                .SupportsScenarioGraphs = Globals.g_Context.PackFeatureIsLicensed(PackFeature.ScenarioGraph)
            End With

            ' English fallback title used when no localizer exists; the localized text is built
            ' from the same cell address and scenario description.
            Dim rankTitle As String = $"Rank for {.SelectedOutput.ExcelCellAddressDisplayText()} {.ScenarioSettings.Scenarios(.SelectedScenario).Description(Globals.g_Context)}"
            If Localizer IsNot Nothing Then
                rankTitle = Localizer.MiscText("Rank", .SelectedOutput.ExcelCellAddressDisplayText,
                                               .ScenarioSettings.Scenarios(.SelectedScenario).Description(Globals.g_Context))
            End If

            ' The Rank caption names the output and scenario so the column reflects the current
            ' selection.
            .WindowConfiguration.Fields("Rank").Caption = rankTitle

            ' Restore focused output object
            If .FocusedOutput.IsEmpty Then _
                .FocusedOutput = New SimulatedResultReference(.SelectedOutput)

            ' Pushes all the configuration changes above to the view in one step.
            .UpdateWindowState()
        End With

        If (p_IsLiveUpdateRequest) Then
            Form().Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Preserves the user's output and simulation choice across a rerun: the state is captured when
    ''' old results die and then mapped onto the new results as the run starts, updates live and
    ''' completes.
    ''' </summary>
    Public Overrides Function SimulationUpdate(ByVal p_State As SimulationStateChange) As Boolean
        ' Static locals keep their values between calls for this controller instance, so the
        ' captured reference spans the separate lifecycle notifications.
        Static modelRef As DynamicModelReference = Nothing
        Static multiSimSelIndex As Integer = 0
        Select Case p_State

            Case SimulationStateChange.OldResultsDying
                multiSimSelIndex = m_View.WindowConfiguration.MultipleSimsSelectedIndex
                ' The return value reports whether the selected output could be captured for
                ' re-mapping.
                modelRef = DynamicModelReference.CreateFromSimResult(m_View.SelectedOutput)
                Return modelRef IsNot Nothing

            Case SimulationStateChange.SimulationStarted

                If modelRef IsNot Nothing Then
                    ' The reference is resolved against the new results; it has no value if the
                    ' captured output no longer exists in the model.
                    Dim simResRef As SimulatedResultReference? = modelRef.CreateSimResultReference(Globals.g_Context.SimulationResults)
                    If simResRef.HasValue Then
                        m_View.SelectedOutput = Globals.g_Context.SimulationResults.SimulatedOutputResult(simResRef.Value.ItemIndex, simResRef.Value.SimIndex)
                        Return True
                    End If
                End If

                ' Falls back to the first output of the first simulation and returns False to
                ' signal the previous selection was lost.
                m_View.SelectedOutput = Globals.g_Context.SimulationResults.SimulatedOutputResult(0, 0)
                Return False

            Case SimulationStateChange.LiveUpdateRequest

                ' During a live update the newest simulation, the last completed index, is
                ' selected so the display follows the run in progress.
                Dim selSimIndex As Integer = Globals.g_Context.SimulationResults.NumCompletedSimulations - 1
                m_View.WindowConfiguration.MultipleSimsSelectedIndex = selSimIndex
                m_View.SelectedOutput = Globals.g_Context.SimulationResults.SimulatedOutputResult(m_View.SelectedOutput.ItemIndex, selSimIndex)
                UpdateWindowInternal(True)
                Return True

            Case SimulationStateChange.SimulatedCompleted

                Dim numSims As Integer = Globals.g_Context.SimulationResults.NumCompletedSimulations
                ' The saved selection is restored only if it still exists. For example, saved
                ' index 2 with only 2 completed simulations gives -1, so no single simulation is
                ' chosen, and the output then comes from modelRef's index if valid, otherwise the
                ' last simulation (1).
                Dim selSimIndex As Integer = If(multiSimSelIndex < numSims, multiSimSelIndex, -1)
                Dim curSimIndex As Integer = If(modelRef IsNot Nothing AndAlso modelRef.SimIndex < numSims, modelRef.SimIndex, numSims - 1)
                m_View.WindowConfiguration.MultipleSimsSelectedIndex = selSimIndex
                m_View.SelectedOutput = Globals.g_Context.SimulationResults.SimulatedOutputResult(m_View.SelectedOutput.ItemIndex, curSimIndex)
                UpdateWindowInternal()
                Return True

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Each selection handler ignores a value equal to the current one, so repeated notifications
    ''' don't reset focus or trigger a rebuild.
    ''' </summary>
    Private Sub ActiveSimulationChanged(ByVal p_SimIndex As Integer) Handles m_View.ActiveSimulationChanged
        If m_View.WindowConfiguration.MultipleSimsSelectedIndex = p_SimIndex Then Exit Sub

        m_View.WindowConfiguration.MultipleSimsSelectedIndex = p_SimIndex
        ' Focus is cleared when the simulation, output or scenario changes, so
        ' UpdateWindowInternal can rebuild it from the newly selected output.
        m_View.FocusedOutput = Nothing
        UpdateWindowInternal()
    End Sub

    Private Sub SelectedOutputChanged(ByVal p_SimResult As SimulatedResult) Handles m_View.SelectedOutputChanged
        If (m_View.SelectedOutput.ItemIndex = p_SimResult.ItemIndex) And (m_View.SelectedOutput.SimulationIndex = p_SimResult.SimulationIndex) Then Exit Sub

        m_View.SelectedOutput = p_SimResult
        m_View.FocusedOutput = Nothing
        UpdateWindowInternal()
    End Sub

    Private Sub SelectedScenarioChanged(ByVal p_Scenario As Integer) Handles m_View.SelectedScenarioChanged
        If m_View.SelectedScenario = p_Scenario Then Exit Sub

        m_View.SelectedScenario = p_Scenario
        m_View.FocusedOutput = Nothing
        UpdateWindowInternal()
    End Sub

    ''' <summary>
    ''' Toggling the scatter matrix keeps the current focus, because the selected data is unchanged.
    ''' </summary>
    Private Sub ShowScatterPlotMatrixChecked(ByVal p_Checked As Boolean) Handles m_View.ShowScatterPlotMatrixChecked
        If m_View.ShowScatterPlotMatrix = p_Checked Then Exit Sub

        m_View.ShowScatterPlotMatrix = p_Checked
        UpdateWindowInternal()
    End Sub

    Private Sub DisplayFilterDialog(ByVal p_SimResult As SimulatedResult) Handles m_View.DisplayFilterDialog
        SingleFilterDialogController.Display(p_SimResult, Form)
    End Sub

    Public Sub DisplayScenarioSettingsDialog() Handles m_View.DisplayScenarioSettingsDialog
        With m_View
            ' The current settings object is handed to the dialog together with this form as
            ' owner.
            ScenarioSettingsDialogController.Display(.ScenarioSettings, Form)
        End With
    End Sub

    Public Sub DisplayDistributionGraph(ByVal p_DistributionDisplayFormat As DistDisplayFormat, ByVal p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, ByVal p_IsOverlay As Boolean) Handles m_View.DisplayDistributionGraph
        ' The distribution, sensitivity and scenario graph commands each receive a one-element
        ' array holding only the selected output.
        ResultCommands.DisplayDistributionGraph(p_DistributionDisplayFormat, p_DistributionSecondaryOverlay, New SimulatedResultReference() {New SimulatedResultReference(m_View.SelectedOutput)}, p_IsOverlay)
    End Sub

    Public Sub DisplaySensitivityGraph(ByVal p_SensitivityGraphType As SensitivityGraphType, ByVal p_IsOverlay As Boolean) Handles m_View.DisplaySensitivityGraph
        ResultCommands.DisplaySensitivityGraph(p_SensitivityGraphType, New SimulatedResultReference() {New SimulatedResultReference(m_View.SelectedOutput)}, Nothing, p_IsOverlay)
    End Sub

    Public Sub DisplayScenarioGraph(ByVal p_ScenarioIndex As Integer) Handles m_View.DisplayScenarioGraph
        ResultCommands.DisplayScenarioGraph(p_ScenarioIndex, New SimulatedResultReference() {New SimulatedResultReference(m_View.SelectedOutput)}, Nothing)
    End Sub

    Public Sub GenerateReportRequested(ByVal p_ReportType As ReportDestinationType) Handles m_View.GenerateReportRequested
        ' For Excel output the user picks the workbook and colour scheme first; cancelling the
        ' query exits without generating a report.
        Dim report As New Report(New DXReportObject)
        With report
            .DevExReport.ReportOutput = p_ReportType
            .DevExReport.ReportName = Form.Text
            .DevExReport.ExportAsValue = True

            If .DevExReport.ReportOutput = ReportDestinationType.Excel Then
                If Not ExcelReportDestinationQueryDialog.QueryUser(Globals.g_Context, Form,
                                                                   .DevExReport.ColorScheme,
                                                                   .DevExReport.ReportWhichExcelWorkbook,
                                                                   True) Then Exit Sub

                ' Note - stops worksheet monitoring so we don't receive a selected cell change when the app
                ' activates the items as we create them in the workbook
                Globals.g_ExcelInterface.StopBrowsingResults()
            End If

        End With

        ' The view fills and produces the report using the options set above.
        m_View.GenerateReport(report)
    End Sub

    Private Sub FocusedInputChanged(ByVal p_SimResultRef As SimulatedResultReference) Handles m_View.FocusedInputChanged
        If m_View.FocusedInput.Equals(p_SimResultRef) Then Exit Sub

        m_View.FocusedInput = p_SimResultRef
    End Sub

    Private Sub FocusedOutputChanged(ByVal p_SimResultRef As SimulatedResultReference) Handles m_View.FocusedOutputChanged
        If m_View.FocusedOutput.Equals(p_SimResultRef) Then Exit Sub

        m_View.FocusedOutput = p_SimResultRef
        ' Keeps the focused input on the same simulation as the focused output by re-creating the
        ' input reference with the output's simulation index.
        If m_View.FocusedInput.SimIndex <> p_SimResultRef.SimIndex Then _
            m_View.FocusedInput = New SimulatedResultReference(m_View.FocusedInput, p_SimResultRef.SimIndex)
    End Sub

    ''' <summary>
    ''' Drag handlers are attached before the Try, and the Finally detaches them and disables
    ''' dropping even when the method exits early because no input or output is focused.
    ''' </summary>
    Public Sub GraphDragStart() Handles m_View.GraphDragStart
        Form.AllowDrop = True
        AddHandler Form.DragDrop, AddressOf OnFormDragDrop
        AddHandler Form.GiveFeedback, AddressOf OnFormGiveFeedback
        AddHandler Form.DragEnter, AddressOf OnFormDragEnter

        Try
            Dim simResRefOuput As SimulatedResultReference = m_View.FocusedOutput
            Dim simResRefInput As SimulatedResultReference = m_View.FocusedInput

            If simResRefOuput.IsEmpty Or simResRefInput.IsEmpty Then Exit Sub

            Dim simResRef2D As New TwoDSimulatedResultReference(Globals.g_Context, simResRefInput, simResRefOuput)
            ' Points found in the currently selected scenario are passed as the highlight options
            ' for the new scatter graph.
            Dim newTwoDimWindowController = New ScatterGraphWindowController(simResRef2D, New ScatterGraphHighlightOptions(m_View.ScenarioSettings.Scenarios(m_View.SelectedScenario)))

            Dim data As New DataObject()
            data.SetData("ScatterWindowDrag", newTwoDimWindowController)
            ' DoDragDrop blocks until the drag ends; a drop on this form is handled by
            ' OnFormDragDrop while the call is still running.
            Dim result As DragDropEffects = Form.DoDragDrop(data, DragDropEffects.Copy)
            ' A result of None means no target accepted the drop, so the scatter window opens at
            ' the cursor position instead.
            If result = DragDropEffects.None Then newTwoDimWindowController.Display(New FormPosition(System.Windows.Forms.Cursor.Position, True, WindowController.InflationFactorFromCurrentUserPreference))

        Catch ex As Exception
            ' Any failure while building or dragging is shown to the user against this form rather
            ' than propagated.
            Globals.g_Context.DisplayFormError(Form, ex.Message)
        Finally
            RemoveHandler Form.DragDrop, AddressOf OnFormDragDrop
            RemoveHandler Form.GiveFeedback, AddressOf OnFormGiveFeedback
            RemoveHandler Form.DragEnter, AddressOf OnFormDragEnter

            Form.AllowDrop = False
        End Try
    End Sub
    Private Sub OnFormDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Data lacking the scatter key yields Nothing, so unrelated drops are ignored.
        Dim controller = e.Data.GetData("ScatterWindowDrag")
        If controller Is Nothing Then Exit Sub

        CType(controller, ScatterGraphWindowController).Display(New FormPosition(System.Windows.Forms.Cursor.Position, True, WindowController.InflationFactorFromCurrentUserPreference))
    End Sub

    Private Sub OnFormDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Accepting every drag as Copy lets the scatter controller be dropped back onto this same
        ' form.
        e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub OnFormGiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)
        ' Custom cursors replace the defaults: over this form a Copy drag shows the pie cursor,
        ' while outside it shows no-drop.
        Dim isOverForm As Boolean = Form.DesktopBounds.Contains(Cursor.Position)

        e.UseDefaultCursors = False
        If e.Effect = DragDropEffects.Copy Then
            Cursor.Current = If(isOverForm, CustomCursors.GetCustomCursor(CustomCursor.PieCircle),
                                            CustomCursors.GetCustomCursor(CustomCursor.NoDrop))
            Exit Sub
        End If

        ' With no accepting target the pie cursor still shows, because a drop that ends with None
        ' opens the window at the cursor anyway.
        If e.Effect = DragDropEffects.None Then _
            Cursor.Current = CustomCursors.GetCustomCursor(CustomCursor.PieCircle)
    End Sub

End Class
