' Drives a grid window that lists simulation results, with iterations as rows and each saved input
' and output per simulation as columns. The constructor builds the field groups and the first
' focus. UpdateWindowInternal then recomputes the configuration from the current results: it caps
' the grid size, clamps the focused iteration and asks the view to apply the new state. View
' events reach the handlers through the WithEvents field, change focus or selection, and mostly
' end by calling UpdateWindowInternal again. SimulationUpdate saves the selection in static locals
' when old results die and restores it when a new run starts or completes, so it relies on
' OldResultsDying arriving first.
Imports Galvator
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.ResultsUI
Imports Galvator.Risk.Reporting

''' <summary>
''' Adds no drawing of its own: it fills the view's WindowConfiguration, relays view requests to
''' ResultCommands and the filter dialogs, and pushes iteration-step selections to Excel.
''' </summary>
Friend Class DataWindowController
    Inherits SimResultWindowController

    'PRIVATE VARIABLES
    Private WithEvents m_View As Galvator.Risk.MainUI.IDataWindow

    'CONSTRUCTOR
    Public Sub New()
        MyBase.New(New Galvator.Risk.ResultsUI.DataWindow(g_Context), True)

        ' From here on, Form and m_View are two views of one window, so changes made through
        ' either one are seen by both.
        m_View = Form

        'set up the window configuration
        With m_View.WindowConfiguration

            ' With several completed simulations the selector starts at -1, which
            ' GetSimResultReferenceList reads as every simulation; with one or none it is pinned
            ' to simulation 0.
            .MultipleSimsEnabled = g_Context.SimulationResults.NumCompletedSimulations > 1
            .MultipleSimsSelectedIndex = If(.MultipleSimsEnabled, -1, 0)
            .MultipleSimsAllOptionAvailable = True
            .FilterActive = False
            .FilterEnabled = True

            ' These predefined columns set NumPredefinedGridColumns in UpdateWindowInternal, so
            ' adding one here widens the fixed area.
            .GroupFields = New RiskFieldInfoCollection("Data", Localizer.ControlText("DXGridData", "Report"))

            .GroupFields.Add(New RiskFieldInfo("GroupType", "Group Type", 0) _
                         With {.IsFixed = True, .AllowFocus = False, .AllowShowHide = False, _
                               .CellBackColor = System.Drawing.Color.Beige})

            ' The header joins four localized row labels with a newline as {0}, so Name,
            ' Description, Cell and Function stack on separate lines to line up with the rows
            ' beside them.
            .GroupFields.Add(
                New RiskFieldInfo("Iteration",
                              String.Format("{1}{0}{2}{0}{3}{0}{4}", System.Environment.NewLine,
                                            Localizer.GridRowHeader("DXGridData", "Name"),
                                            Localizer.GridRowHeader("DXGridData", "Description"),
                                            Localizer.GridRowHeader("DXGridData", "Cell"),
                                            Localizer.GridRowHeader("DXGridData", "Function")),
                              -1) _
                    With {.IsFixed = True, .AllowShowHide = False, .Width = 100, .CellBackColor = System.Drawing.Color.Beige,
                          .AllowSort = True, .DataType = PalFieldDataType.StringNumeric, .SortOrder = PalFieldSortOrder.Ascending})


            ' Name and Function become rows above the iterations, and their count of two is added
            ' to NumGridRows and subtracted again when the focused iteration is clamped.
            .GeneralGroupFields = New RiskFieldInfoCollection("GeneralGroup", Localizer.GridSectionHeader("DXGridData", "General"))
            .GeneralGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Name))
            .GeneralGroupFields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Function))

            ' Starts empty.
            .DataGroupFields = New RiskFieldInfoCollection("DataGroup", Localizer.GridSectionHeader("DXGridData", "Data"))

        End With

        ' The first focus is item 0 of simulation 0, and it is an output whenever any output
        ' exists, otherwise the first input.
        m_View.FocusedResult = New SimulatedResultReference(If(g_Context.SimulationResults.NumOutputs > 0,
                                                               SimulatedResultReferenceType.SimulatedOutput,
                                                               SimulatedResultReferenceType.SimulatedInput),
                                                            0, 0)
        m_View.FocusedIteration = 0
    End Sub

    ''' <summary>
    ''' The base load runs first, so the form exists before its configuration is filled and applied.
    ''' </summary>
    Protected Overrides Sub OnFormLoad()
        MyBase.OnFormLoad()
        UpdateWindowInternal()
    End Sub

    Protected Overrides Sub OnFormClosed()
        MyBase.OnFormClosed()

        'Release the view
        m_View = Nothing
    End Sub

    Public Overrides Sub UpdateWindow()
        MyBase.UpdateWindow()
        UpdateWindowInternal()
    End Sub

    ''' <summary>
    ''' Recomputes the whole configuration from SimulationResults on every call;
    ''' p_IsLiveUpdateRequest only adds a forced repaint at the end, which live updates need during
    ''' a run.
    ''' </summary>
    Private Sub UpdateWindowInternal(Optional p_IsLiveUpdateRequest As Boolean = False)

        'Sets the state of buttons and updates the entries if required
        Const MAX_GRID_ROWS As Integer = 1000000
        Const MAX_GRID_COLUMNS As Integer = 16000

        Dim numSims = g_Context.SimulationResults.NumCompletedSimulations

        With m_View.WindowConfiguration
            .FilterActive = g_Context.SimulationResults.HasActiveFilter
            .MultipleSimsEnabled = numSims > 1

            ' The "all simulations" value of -1 only makes sense with several simulations, so a
            ' single run forces index 0.
            If Not .MultipleSimsEnabled Then
                .MultipleSimsSelectedIndex = 0
            End If

            ' When one simulation is chosen, the focused result keeps its type and item but moves
            ' to that simulation; with -1 it is left as it is.
            If .MultipleSimsSelectedIndex >= 0 Then
                m_View.FocusedResult = New SimulatedResultReference(m_View.FocusedResult.Type, m_View.FocusedResult.ItemIndex,
                                                                    .MultipleSimsSelectedIndex)
            End If

            'Check limits and display warning message
            Dim numIterns = g_Context.SimulationResults.NumCompletedIterations(0)

            ' The column count multiplies the browsable items by the simulation count, e.g. 30
            ' saved inputs plus 5 outputs over 3 simulations give 105 columns, while the row count
            ' comes only from simulation 0's iterations.
            Dim numBrowseParam = (g_Context.SimulationResults.NumInputsWithSavedSamples + g_Context.SimulationResults.NumOutputs) * numSims

            .NumPredefinedGridColumns = .GroupFields.Count
            ' Rows are capped, then the general rows are added, e.g. 2,000,000 iterations give
            ' 1,000,000 + 2 rows.
            .NumGridRows = Math.Min(numIterns, MAX_GRID_ROWS) + .GeneralGroupFields.Count
            .NumGridColumns = Math.Min(numBrowseParam, MAX_GRID_COLUMNS)

            ' Each note is built only when its limit is exceeded, and a newline separates the two
            ' when both apply, so the note is empty for grids within bounds.
            Dim iterationMessage As String = If(numIterns > MAX_GRID_ROWS,
                                         PalTable.Message(g_Context, PalTableMessage.MAX_ITERATION_NOTE, MAX_GRID_ROWS.ToString("N0")) & vbNewLine, "")
            Dim columnMessage As String = If(numBrowseParam > MAX_GRID_COLUMNS,
                                         PalTable.Message(g_Context, PalTableMessage.MAX_COLUMNS_NOTE, MAX_GRID_COLUMNS.ToString("N0")), "")
            .GroupFields.Note = iterationMessage & columnMessage

            ' Each graph option in the view follows the license for the matching feature and is
            ' recomputed on every update.
            .SupportsSpiderGraphs = g_Context.PackFeatureIsLicensed(PackFeature.SensitivityAnalysis)
            .SupportsRegressionMappedValues = g_Context.PackFeatureIsLicensed(PackFeature.RegressionMappedSensitivity)
            .SupportsContributionToVariance = g_Context.PackFeatureIsLicensed(PackFeature.ContributionToVariance)
            .SupportsScenarioGraphs = g_Context.PackFeatureIsLicensed(PackFeature.ScenariosAnalysis)

        End With

        ' NumGridRows also counts the general rows (name and function), so those are taken
        ' off to cap the focused iteration at the last iteration. For example, 500 iterations
        ' plus 2 general rows give 502 rows and a highest allowed value of 499.
        m_View.FocusedIteration = Math.Max(0, Math.Min(m_View.FocusedIteration,
                                                       m_View.WindowConfiguration.NumGridRows - m_View.WindowConfiguration.GeneralGroupFields.Count - 1))

        ' The view reads the configuration and focus set above, so this call must come after all
        ' of them.
        m_View.UpdateWindowState()

        'Round up any grid changes
        If p_IsLiveUpdateRequest Then Form.Refresh()

    End Sub

    ''' <summary>
    ''' The Static locals keep their values between calls on this instance. They carry the selection
    ''' from OldResultsDying to the later SimulationStarted and SimulatedCompleted calls. The
    ''' function returns True when the state change was handled or the selection was found again.
    ''' </summary>
    Public Overrides Function SimulationUpdate(p_State As SimulationStateChange) As Boolean

        Static saveActiveSim As Integer = 0
        Static saveActiveIteration As Integer = 0

        'Preserve the current selection as a DynamicModelReference
        Static saveResultRefForSelectedItem As DynamicModelReference = Nothing

        Select Case p_State

            ' Runs before the old results go away, so the focus is turned into a model reference
            ' that can be looked up again in the results that follow.
            Case SimulationStateChange.OldResultsDying
                'Save selection 
                saveActiveSim = m_View.WindowConfiguration.MultipleSimsSelectedIndex
                saveActiveIteration = m_View.FocusedIteration

                saveResultRefForSelectedItem = DynamicModelReference.CreateFromSimResultReference(m_View.FocusedResult, g_Context.SimulationResults)
                Return If(saveResultRefForSelectedItem Is Nothing, False, True)


            ' Looks up the saved reference in the new results; if it was never saved or no longer
            ' matches, focus falls back to output 0 of simulation 0.
            Case SimulationStateChange.SimulationStarted
                If saveResultRefForSelectedItem IsNot Nothing Then
                    Dim restoredResultRef = saveResultRefForSelectedItem.CreateSimResultReference(g_Context.SimulationResults)

                    If restoredResultRef IsNot Nothing Then
                        'We were able to successfully restore the selection
                        m_View.FocusedResult = restoredResultRef.Value

                        Return True
                    End If
                End If

                'Item not found.  Reset the active parameter if necessary
                m_View.FocusedResult = New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, 0, 0)
                ' Iteration 0 always exists once rows exist, and UpdateWindowInternal clamps it
                ' anyway.
                m_View.FocusedIteration = 0

                Return False

            ' Follows the newest simulation during a run, e.g. with 2 completed simulations the
            ' index becomes 1 and the focus moves to the last completed iteration of simulation 1.
            Case SimulationStateChange.LiveUpdateRequest
                Dim activeSim = g_Context.SimulationResults.NumCompletedSimulations - 1

                m_View.WindowConfiguration.MultipleSimsSelectedIndex = activeSim

                'Set the SimIndex on m_FocusedResult in case we're displaying results from a single sim.
                m_View.FocusedResult = New SimulatedResultReference(m_View.FocusedResult.Type, m_View.FocusedResult.ItemIndex,
                                                                    activeSim)

                ' Before any iteration completes this is -1; the Math.Max in UpdateWindowInternal
                ' raises it to 0.
                m_View.FocusedIteration = g_Context.SimulationResults.NumCompletedIterations(activeSim) - 1

                ' True forces a Form.Refresh so the grid repaints while the run is still going.
                UpdateWindowInternal(True)

                Return True

            Case SimulationStateChange.SimulatedCompleted

                'The Smart Data window does not support remembering multiple
                'selections so we use the following approach.
                'It tries to remember the selected simulation but if
                'the selected simulation is more than the number of simulations remaining
                'it defaults to the last simulation remaining.
                'And for parameters it just remembers the last selected parameter
                Dim numSims = g_Context.SimulationResults.NumCompletedSimulations

                ' E.g. a saved index of 3 with only 2 simulations now left becomes 1, the last
                ' one.
                Dim activeSim = If(saveActiveSim < numSims, saveActiveSim, numSims - 1)

                'Set the SimIndex on m_FocusedResult in case we're displaying results from a single sim.
                Dim focusedResultSimIndex =
                        If(saveResultRefForSelectedItem IsNot Nothing _
                                AndAlso saveResultRefForSelectedItem.SimIndex < numSims,
                        saveResultRefForSelectedItem.SimIndex,
                        numSims - 1)
                m_View.WindowConfiguration.MultipleSimsSelectedIndex = activeSim
                m_View.FocusedResult = New SimulatedResultReference(m_View.FocusedResult.Type, m_View.FocusedResult.ItemIndex,
                                                                    focusedResultSimIndex)
                ' The old iteration is restored as is, and UpdateWindowInternal then clamps it,
                ' e.g. a saved 800 after a new 500-iteration run becomes 499.
                m_View.FocusedIteration = saveActiveIteration

                UpdateWindowInternal()

                Return True

        End Select

        ' Other state changes are not handled here and report False.
        Return False

    End Function


    ''' <summary>
    ''' The guard skips a full reconfiguration when the view reports a value the configuration
    ''' already holds.
    ''' </summary>
    Private Sub ActiveSimulationChanged(p_SimIndex As Integer) Handles m_View.ActiveSimulationChanged
        If m_View.WindowConfiguration.MultipleSimsSelectedIndex <> p_SimIndex Then
            m_View.WindowConfiguration.MultipleSimsSelectedIndex = p_SimIndex
            UpdateWindowInternal()
        End If
    End Sub

    ''' <summary>
    ''' Explore is offered only when a real result is focused, and in step mode the Excel highlight
    ''' follows the new focus.
    ''' </summary>
    Private Sub FocusedResultChanged(p_SimResultRef As SimulatedResultReference) Handles m_View.FocusedResultChanged
        'Set the active simulated result
        If Not m_View.FocusedResult.Equals(p_SimResultRef) Then
            m_View.FocusedResult = p_SimResultRef
            m_View.WindowConfiguration.ExploreEnabled = p_SimResultRef.Type <> SimulatedResultReferenceType.Unspecified

            If m_View.IterationStepModeEnabled Then UpdateIterationStepInfo()
        End If
    End Sub

    ''' <summary>
    ''' Only the focus value and the Excel highlight change here; the grid configuration is not
    ''' rebuilt.
    ''' </summary>
    Private Sub FocusedIterationChanged(p_Iteration As Integer) Handles m_View.FocusedIterationChanged
        If m_View.FocusedIteration <> p_Iteration Then
            m_View.FocusedIteration = p_Iteration

            'Set the color cell in the iteration view in the smart data window
            If m_View.IterationStepModeEnabled Then UpdateIterationStepInfo()

        End If
    End Sub

    Private Sub IterationStepModeChanged(p_IterationStepModeEnabled As Boolean) Handles m_View.IterationStepModeChanged

        'Stepping in this window should be available regardless of whether
        'link browse mode in Excel is active, so it is never useful to
        'suspend the window in that situation.
        If m_View.IterationStepModeEnabled <> p_IterationStepModeEnabled Then

            ' When results do not allow stepping, the mode stays as it was, a message is shown,
            ' and the window is still redisplayed below.
            If g_Context.SimulationResults.IterationStepAllowed Then

                m_View.IterationStepModeEnabled = p_IterationStepModeEnabled

                If m_View.IterationStepModeEnabled Then

                    'We will clear the cell selection when we are stepping along iterations
                    '  as have watermark on selected cell, if any, to help track the step
                    '  required by WindowCommands.
                    g_ExcelInterface.StopBrowsingResults(False)

                    UpdateIterationStepInfo()

                Else

                    ' Leaving step mode clears the shared selection before Excel is refreshed, so
                    ' the step highlight is removed.
                    g_Context.SimulationResults.IterationStepSelection = Nothing

                    g_ExcelInterface.Update(False, True, False)

                End If

            Else

                ' The view's mode flag is left untouched, so the window still shows the mode that
                ' was already in effect.
                g_Context.DisplayFormMessage(Form, Localizer.Message("UnableToEnterIterationStepMode"))

            End If

            'Redisplay data
            UpdateWindowInternal()

        End If

    End Sub


    ''' <summary>
    ''' Without a focused result, all filters are shown; otherwise the focused result's own filter
    ''' is shown, and sorting is offered only when that dialog returns True.
    ''' </summary>
    Private Sub DisplayFilterDialog() Handles m_View.DisplayFilterDialog

        If m_View.FocusedResult.Type = SimulatedResultReferenceType.Unspecified Then

            'View the filters screen so we can start working with filters
            AllFiltersDialogController.Display(Form)

        Else

            Dim result = g_Context.SimulationResults.SimulatedResult(m_View.FocusedResult)

            If SingleFilterDialogController.Display(result, Form) Then

                If g_Context.DisplayFormYesNoQuery(Form, Localizer.Message("DoYouWantToSort", result.Name(True))) Then

                    'The filter has changed - we may need to sort the data based on the filter
                    m_View.ShowDataSortDialog()

                End If

            End If

        End If
    End Sub


    ''' <summary>
    ''' Skips the redisplay when the heading type is unchanged.
    ''' </summary>
    Public Sub DefaultCategoriesOrRangesChanged(p_HeadingType As Galvator.Risk.Main.HeadingType) _
        Handles m_View.DefaultCategoriesOrRangesChanged

        If m_View.WindowConfiguration.DefaultCategoriesOrRanges <> p_HeadingType Then
            m_View.WindowConfiguration.DefaultCategoriesOrRanges = p_HeadingType

            'Redisplay the data
            UpdateWindowInternal()
        End If

    End Sub

    ''' <summary>
    ''' Each graph command gets a one-element array, so graphs show only the focused result, not the
    ''' whole grid.
    ''' </summary>
    Public Sub DisplayDistributionGraph(p_DistributionDisplayFormat As Galvator.Risk.Main.DistDisplayFormat,
                                        p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, p_IsOverlay As Boolean) _
        Handles m_View.DisplayDistributionGraph
        ResultCommands.DisplayDistributionGraph(p_DistributionDisplayFormat, p_DistributionSecondaryOverlay,
                                                New SimulatedResultReference() {m_View.FocusedResult}, p_IsOverlay)
    End Sub

    Public Sub DisplaySensitivityGraph(p_SensitivityGraphType As SensitivityGraphType, p_IsOverlay As Boolean) _
        Handles m_View.DisplaySensitivityGraph

        ResultCommands.DisplaySensitivityGraph(p_SensitivityGraphType, New SimulatedResultReference() {m_View.FocusedResult},
                                               Nothing, p_IsOverlay)
    End Sub

    Public Sub DisplayScenarioGraph(p_ScenarioIndex As Integer) _
        Handles m_View.DisplayScenarioGraph

        ResultCommands.DisplayScenarioGraph(p_ScenarioIndex, New SimulatedResultReference() {m_View.FocusedResult},
                                           Nothing)
    End Sub


    ''' <summary>
    ''' Copies the same set of results that export uses, built from the simulation selection.
    ''' </summary>
    Private Sub CopyDataToClipboard(p_IncludeHeaders As Boolean, p_IncludeGeneralGroup As Boolean) _
        Handles m_View.CopyDataToClipboard

        Dim list = GetSimResultReferenceList()

        ResultCommands.CopyDataToClipboard(Form, list,
                                           p_IncludeHeaders, p_IncludeGeneralGroup, True)
    End Sub

    Public Sub ExportDataToExcel() Handles m_View.ExportDataToExcel

        Dim list = GetSimResultReferenceList()

        ResultCommands.ExportDataToExcel(Form, list, True, Nothing)

    End Sub

    ''' <summary>
    ''' Builds the step selection from the focus. Without a focused result only the simulation index
    ''' is set; otherwise the simulation comes from the result itself and that result is
    ''' highlighted.
    ''' </summary>
    Private Sub UpdateIterationStepInfo()

        'Set the color cell in the iteration view in the smart data window

        Dim selection = New IterationStepSelection

        With selection
            .Iteration = m_View.FocusedIteration

            If m_View.FocusedResult.Type = SimulatedResultReferenceType.Unspecified Then
                .Simulation = m_View.FocusedResult.SimIndex
                .HighlightedItem = Nothing
            Else
                Dim simResult = g_Context.SimulationResults.SimulatedResult(m_View.FocusedResult)
                .Simulation = simResult.SimulationIndex
                .HighlightedItem = simResult

                ' The result's Excel cell is selected only when no browse-mode controller is
                ' active, and results without a cell are skipped by the null-conditional call.
                If g_ExcelInterface.BrowseModeController Is Nothing Then
                    simResult.ExcelCell?.SetAsSelection(False)
                End If

            End If
        End With

        ' The selection is published before Excel is updated, so the update draws the new
        ' highlight.
        g_Context.SimulationResults.IterationStepSelection = selection
        g_ExcelInterface.Update(False, True, False)

    End Sub

    ''' <summary>
    ''' Lists outputs first and then saved inputs, with simulations as the inner loop. For example,
    ''' index -1, 2 simulations, 2 outputs and 1 input give O0S0, O0S1, O1S0, O1S1, I0S0, I0S1,
    ''' while index 1 keeps only the S1 entries.
    ''' </summary>
    Private Function GetSimResultReferenceList() As IEnumerable(Of SimulatedResultReference)

        Dim NumSimulations = g_Context.SimulationResults.NumCompletedSimulations

        Dim multipleSimsSelectedIndex = m_View.WindowConfiguration.MultipleSimsSelectedIndex

        Dim list = New List(Of SimulatedResultReference)

        '*** copy the output data
        Dim firstSimToCopy = If(multipleSimsSelectedIndex >= 0, multipleSimsSelectedIndex, 0)
        Dim lastSimToCopy = If(multipleSimsSelectedIndex >= 0, multipleSimsSelectedIndex, NumSimulations - 1)

        For OutputNumber = 0 To g_Context.SimulationResults.NumOutputs - 1

            For Simulation = firstSimToCopy To lastSimToCopy
                Dim simResultRef As New SimulatedResultReference _
                    (SimulatedResultReferenceType.SimulatedOutput, OutputNumber, Simulation)
                list.Add(simResultRef)
            Next

        Next

        '*** copy the input data
        For InputNumber = 0 To g_Context.SimulationResults.NumInputsWithSavedSamples - 1

            For Simulation = firstSimToCopy To lastSimToCopy
                Dim simResultRef As New SimulatedResultReference _
                    (SimulatedResultReferenceType.SimulatedInput, InputNumber, Simulation)
                list.Add(simResultRef)
            Next

        Next

        Return list

    End Function

    ''' <summary>
    ''' Drop handling on this form is switched on only for the length of one drag, and the Finally
    ''' block removes the handlers so they do not stack up over repeated drags.
    ''' </summary>
    Public Sub GraphDragStart() Handles m_View.GraphDragStart

        'Drag and drop the current simulated result into a new graph
        Form.AllowDrop = True

        AddHandler Form.DragDrop, AddressOf Me.OnFormDragDrop
        AddHandler Form.GiveFeedback, AddressOf Me.OnFormGiveFeedback
        AddHandler Form.DragEnter, AddressOf Me.OnFormDragEnter

        Try

            Dim simulationResult = g_Context.SimulationResults.SimulatedResult(m_View.FocusedResult)

            ' Exit Try still runs the Finally block, so the handlers are removed even when no
            ' result is focused.
            If simulationResult Is Nothing Then Exit Try

            Dim windowController As New BrowseResultsWindowController(simulationResult, DistDisplayFormat.ContinuousFitted, DistSecondaryAxisOverlay.None)
            Dim data As New DataObject
            data.SetData("BrowseWindowDrag", windowController)

            ' DoDragDrop returns only when the drag ends; a result of 0 (None) means no target
            ' accepted it, so the graph opens at the cursor instead.
            If Form.DoDragDrop(data, DragDropEffects.Copy) = 0 Then
                windowController.Display(New FormPosition(Cursor.Position, True, WindowController.InflationFactorFromCurrentUserPreference))
            End If

        Catch ex As Exception
            g_Context.DisplayFormError(Form, ex.Message)
        Finally
            RemoveHandler Form.DragDrop, AddressOf Me.OnFormDragDrop
            RemoveHandler Form.GiveFeedback, AddressOf Me.OnFormGiveFeedback
            RemoveHandler Form.DragEnter, AddressOf Me.OnFormDragEnter

            Form.AllowDrop = False
        End Try

    End Sub

    ''' <summary>
    ''' Reads back the controller stored under the same format name by GraphDragStart and opens its
    ''' window where the drop happened.
    ''' </summary>
    Private Sub OnFormDragDrop(ByVal sender As Object, ByVal e As DragEventArgs)

        Dim l_DraggedController As Object = e.Data.GetData("BrowseWindowDrag")

        If l_DraggedController IsNot Nothing Then
            DirectCast(l_DraggedController, BrowseResultsWindowController).Display(New FormPosition(Cursor.Position, True, InflationFactorFromCurrentUserPreference))
        End If

    End Sub

    ''' <summary>
    ''' Any drag entering this form is shown as a copy, so a drop back onto the data window is
    ''' accepted.
    ''' </summary>
    Private Sub OnFormDragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub OnFormGiveFeedback(ByVal sender As Object, ByVal e As GiveFeedbackEventArgs)
        ' With a copy effect, the cursor shows copy inside the form's desktop bounds and no-drop
        ' outside them.
        Dim IsInForm As Boolean = Form.DesktopBounds.Contains(Cursor.Position)

        e.UseDefaultCursors = False
        If (e.Effect = DragDropEffects.Copy) Then
            Cursor.Current = If(IsInForm, CustomCursors.GetCustomCursor(CustomCursor.CopyCursor), CustomCursors.GetCustomCursor(CustomCursor.NoDrop))
        ElseIf (e.Effect = DragDropEffects.None) Then
            Cursor.Current = CustomCursors.GetCustomCursor(CustomCursor.CopyCursor)
        End If
    End Sub

End Class
