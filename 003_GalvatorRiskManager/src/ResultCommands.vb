Option Strict On
#Region " Imports "
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI
Imports Galvator.Risk.ResultsUISupport
Imports Galvator.Risk.Reporting
Imports Galvator.Risk.SRA
#End Region

''' <summary>
''' These are Shared command entry points. The graph commands catch every exception and report
''' it to the user instead of throwing to the caller.
''' </summary>
Public Class ResultCommands

#Region "PRIVATE CONSTANTS"

    ''' <summary>
    ''' The maximum number of consecutive results to allow browsing of when using
    ''' the Tools | Browse Results command - to avoid user confusion.
    ''' </summary>
    Const MAX_NUM_CONSECUTIVE_RESULTS As Integer = 5

    ''' <summary>
    ''' If the number of iterations in a simulation exceeds this amount, the columns
    ''' are taken in chunks so the user is not refused to export all 16,384 columns.
    ''' </summary>
    Const MAX_NUM_EXPORT_COLUMNS As Integer = 16382

    ''' <summary>
    ''' If the number of iterations in a simulation exceeds this amount, the iterations
    ''' are taken in chunks to get around the limitation of Excel of 1,048,576 rows.
    ''' </summary>
    Const MAX_NUM_EXPORT_ROWS As Integer = 1000000

    ''' <summary>
    ''' The export to clipboard or Excel will invoke a progress window if the number of 
    ''' rows and columns to be exported exceeds this product threshold. 
    ''' Export speed, in general, is memory bound, because filling a simulation variable
    ''' from disk is faster than writing the clipboard or Excel output. Testing has shown that
    ''' writing rows can be time-consuming, so we give a progress bar for this case as well.
    ''' </summary>
    Const PROGRESS_WINDOW_THRESHOLD As Long = 100000

#End Region

    ''' <summary>
    ''' Handles the Interop Risk Tool Bar button to Browse a SimulatedResult Above or from a GUI menu item (alt-key=B or B in the tools menu list)
    ''' </summary>
    Public Shared Sub ToggleBrowseResults()
        ' Start browsing results unless we are already browsing them.
        If Globals.g_ExcelInterface.UIMode <> Main.InterfaceMode.BrowsingResults Then
            ' This starts browsing unless the interface is already in browsing mode, in which
            ' case it stops.
            Globals.g_ExcelInterface.StartBrowsingResults()
        Else
            Globals.g_ExcelInterface.StopBrowsingResults(False)
        End If
    End Sub

    ''' <summary>
    ''' Starts the browsing results on the interface
    ''' </summary>
    Public Shared Sub StartBrowsingResults()
        Globals.g_ExcelInterface.StartBrowsingResults()
    End Sub

    ''' <summary>
    ''' Stops the browsing results on the interface
    ''' </summary>
    Public Shared Sub StopBrowsingResults()
        Globals.g_ExcelInterface.StopBrowsingResults(False)
    End Sub

    ''' <summary>
    ''' Command that lets the user display multiple distribution graphs (via the BrowseResultsWindow).
    ''' </summary>
    ''' <param name="p_DisplayFormat">display graph with the specified format</param>
    Public Shared Sub DisplayDistributionGraph(p_DisplayFormat As DistDisplayFormat, p_SecondaryOverlay As DistSecondaryAxisOverlay, Optional p_Results As IEnumerable(Of SimulatedResultReference) = Nothing, Optional p_IsOverlay As Boolean = False)
        Try
            If p_Results Is Nothing OrElse p_Results.Count = 0 Then
                ' Browse a distribution graph.
                Dim ref = ModelSelection.QueryUserForSimulatedResultReference(SimulatedResultReferenceType.Auto, True)
                If Not ref.HasValue Then Return

                ' Display the graph.
                Dim result = Globals.g_Context.SimulationResults.SimulatedResult(ref.Value, -1)
                If result Is Nothing Then Return
                Call New BrowseResultsWindowController(result, p_DisplayFormat, p_SecondaryOverlay).Display(Nothing)

            ElseIf p_IsOverlay AndAlso p_Results.Count > 1 Then
                Dim result = Globals.g_Context.SimulationResults.SimulatedResult(p_Results.FirstOrDefault(), -1)
                If result Is Nothing Then Return

                ' Add overlays
                Dim controller = New BrowseResultsWindowController(result, p_DisplayFormat, p_SecondaryOverlay)
                ' The first reference is the base graph, and the rest are overlays. Example: 4
                ' references give overlays 1 to 3. Count > 1 guarantees at least one overlay.
                Dim overlays = New ArraySegment(Of SimulatedResultReference)(p_Results.ToArray(), 1, p_Results.Count() - 1)

                controller.AddOverlay(overlays)
                controller.Display(Nothing)

            Else
                ' Find an appropriate Form position to display the window.
                Dim position As FormPosition
                ' An active form becomes the parent. Otherwise the window is centered on the
                ' screen under the cursor.
                If Form.ActiveForm IsNot Nothing Then
                    ' Use the active Form as parent.
                    position = New FormPosition(Form.ActiveForm.Handle, WindowController.InflationFactorFromCurrentUserPreference)
                Else
                    ' Create a new Form.
                    position = New FormPosition(Screen.FromPoint(Cursor.Position), FormPosition.AnchorPoint.Center, WindowController.InflationFactorFromCurrentUserPreference)
                End If

                ' We only allow browsing a set amount of results at one time to avoid user confusion.
                Dim numResultsBrowsed = 0
                ' Otherwise, it's just a set of individual simulated results, so display each one separately.
                For Each ref In p_Results
                    ' Results that resolve to Nothing are skipped and do not count toward the
                    ' window limit.
                    Dim result = Globals.g_Context.SimulationResults.SimulatedResult(ref, -1)
                    If result IsNot Nothing Then
                        Dim controller = New BrowseResultsWindowController(result, p_DisplayFormat, p_SecondaryOverlay)
                        controller.Display(position)
                        numResultsBrowsed += 1

                        ' After the fifth window the loop ends before the next position is
                        ' computed. Any remaining results are not shown.
                        If numResultsBrowsed = MAX_NUM_CONSECUTIVE_RESULTS Then Exit For

                        ' Make sure that the next form that gets displayed lies below and to the right of the currently displayed form
                        Dim nextFormLeft = controller.Form.Location.X + (controller.Form.Width - controller.Form.ClientSize.Width)
                        Dim nextFormTop = controller.Form.Location.Y + (controller.Form.Height - controller.Form.ClientSize.Height)

                        ' Each window is offset by the previous form's border and title
                        ' thickness. Example: a form at (100, 100) that is 816 x 639 with a
                        ' 800 x 600 client area puts the next form at (116, 139).
                        Dim nextFormLocation = New Point(nextFormLeft, nextFormTop)
                        position = New FormPosition(nextFormLocation, False, WindowController.InflationFactorFromCurrentUserPreference)
                    End If
                Next

            End If
        Catch ex As Exception
            ' Exceptions are shown to the user with the graph title and are not rethrown.
            Globals.g_Context.DisplayAppException(ex, Globals.g_Context.CommonString(CommonString.MLS_GraphWindowTitle, "Distribution Graph", Nothing, Nothing), False)
        End Try

    End Sub

    ''' <summary>
    ''' Command that lets the user display multiple sensitivity graphs (via the BrowseResultsWindow).
    ''' </summary>
    ''' <param name="p_SensitivityGraphType">the type of sensitivity graph to be displayed</param>
    Public Shared Sub DisplaySensitivityGraph(p_SensitivityGraphType As SensitivityGraphType, Optional p_Results As IEnumerable(Of SimulatedResultReference) = Nothing, Optional p_ConditionalSensitivitySettings As SensitivitySettings = Nothing, Optional p_IsOverlay As Boolean = False)
        Try
            If p_Results Is Nothing OrElse p_Results.Count = 0 Then
                ' Browse a graph.
                Dim ref = ModelSelection.QueryUserForSimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, True)
                If Not ref.HasValue Then Return

                ' Display the graph.
                Dim result = Globals.g_Context.SimulationResults.SimulatedResult(ref.Value, -1)
                If result Is Nothing Then Return
                Call New BrowseResultsWindowController(result, p_SensitivityGraphType, p_ConditionalSensitivitySettings).Display(Nothing)

            ElseIf p_IsOverlay AndAlso p_Results.Count > 1 Then
                Dim result = Globals.g_Context.SimulationResults.SimulatedResult(p_Results.FirstOrDefault(), -1)
                If result Is Nothing Then Return

                ' Add overlays
                Dim controller = New BrowseResultsWindowController(result, p_SensitivityGraphType, p_ConditionalSensitivitySettings)
                Dim overlays = New ArraySegment(Of SimulatedResultReference)(p_Results.ToArray(), 1, p_Results.Count() - 1)

                controller.AddOverlay(overlays)
                controller.Display(Nothing)

            Else
                ' Find an appropriate Form position to display the window.
                Dim position As FormPosition
                If Form.ActiveForm IsNot Nothing Then
                    ' Use the active Form as parent.
                    position = New FormPosition(Form.ActiveForm.Handle, WindowController.InflationFactorFromCurrentUserPreference)
                Else
                    ' Create a new Form.
                    position = New FormPosition(Screen.FromPoint(Cursor.Position), FormPosition.AnchorPoint.Center, WindowController.InflationFactorFromCurrentUserPreference)
                End If

                ' We only allow browsing a set amount of results at one time to avoid user confusion.
                Dim numResultsBrowsed = 0
                ' Otherwise, it's just a set of individual simulated results, so display each one separately.
                For Each ref In p_Results
                    Dim result = Globals.g_Context.SimulationResults.SimulatedResult(ref, -1)
                    ' Only output results get a window in this branch. Other results are
                    ' skipped without counting toward the limit.
                    If result IsNot Nothing AndAlso result.IsOutput Then
                        Dim controller = New BrowseResultsWindowController(result, p_SensitivityGraphType, p_ConditionalSensitivitySettings)
                        controller.Display(position)
                        numResultsBrowsed += 1

                        If numResultsBrowsed = MAX_NUM_CONSECUTIVE_RESULTS Then Exit For

                        ' Make sure that the next form that gets displayed lies below and to the right of the currently displayed form
                        Dim nextFormLeft = controller.Form.Location.X + (controller.Form.Width - controller.Form.ClientSize.Width)
                        Dim nextFormTop = controller.Form.Location.Y + (controller.Form.Height - controller.Form.ClientSize.Height)
                        Dim nextFormLocation = New Point(nextFormLeft, nextFormTop)
                        position = New FormPosition(nextFormLocation, False, WindowController.InflationFactorFromCurrentUserPreference)
                    End If
                Next

            End If
        Catch ex As Exception
            Globals.g_Context.DisplayAppException(ex, Globals.g_Context.CommonString(CommonString.MLS_GraphWindowTitle, "Sensitivity Graph", Nothing, Nothing), False)
        End Try
    End Sub

    ''' <summary>
    ''' Command that lets the user display a collection of Scenario graphs.
    ''' </summary>
    ''' <param name="p_InitialScenario">Optional: The initial scenario value to display</param>
    ''' <param name="p_Results">Optional: The simulation result references to graph, starting with the first scenario value.</param>
    ''' <param name="p_ScenarioSettings">Optional: The scenario settings to use.</param>
    Public Shared Sub DisplayScenarioGraph(p_InitialScenario As Integer, Optional p_Results As IEnumerable(Of SimulatedResultReference) = Nothing, Optional p_ScenarioSettings As ScenarioSettings = Nothing)
        ' Cancelling the query, or a result that resolves to Nothing, returns before telemetry
        ' is recorded. A list of results records telemetry even if none was an output.
        Try
            If p_Results Is Nothing OrElse p_Results.Count = 0 Then
                ' Get an individual Output for the user.
                Dim ref = ModelSelection.QueryUserForSimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, True)
                If Not ref.HasValue Then Return

                ' Display the graph for this Output.
                Dim result = Globals.g_Context.SimulationResults.SimulatedResult(ref.Value, -1)
                If result Is Nothing Then Return
                Call New BrowseResultsWindowController(result, p_InitialScenario, p_ScenarioSettings).Display(Nothing)
            Else

                ' Find an appropriate Form position to display the window.
                Dim position As FormPosition
                If Form.ActiveForm IsNot Nothing Then
                    ' Use the active Form as parent.
                    position = New FormPosition(Form.ActiveForm.Handle, WindowController.InflationFactorFromCurrentUserPreference)
                Else
                    ' Create a new Form.
                    position = New FormPosition(Screen.FromPoint(Cursor.Position), FormPosition.AnchorPoint.Center, WindowController.InflationFactorFromCurrentUserPreference)
                End If

                ' We only allow browsing a set amount of results at one time to avoid user confusion.
                Dim numResultsBrowsed = 0
                ' Otherwise, it's just a set of individual simulated results, so display each one separately.
                For Each ref In p_Results
                    Dim result = Globals.g_Context.SimulationResults.SimulatedResult(ref, -1)
                    If result IsNot Nothing AndAlso result.IsOutput Then
                        Dim controller = New BrowseResultsWindowController(result, p_InitialScenario, p_ScenarioSettings)
                        controller.Display(position)
                        numResultsBrowsed += 1

                        If numResultsBrowsed = MAX_NUM_CONSECUTIVE_RESULTS Then Exit For

                        ' Make sure that the next form that gets displayed lies below and to the right of the currently displayed form
                        Dim nextFormLeft = controller.Form.Location.X + (controller.Form.Width - controller.Form.ClientSize.Width)
                        Dim nextFormTop = controller.Form.Location.Y + (controller.Form.Height - controller.Form.ClientSize.Height)
                        Dim nextFormLocation = New Point(nextFormLeft, nextFormTop)
                        position = New FormPosition(nextFormLocation, False, WindowController.InflationFactorFromCurrentUserPreference)
                    End If
                Next

            End If

            ' Record telemetry.
            Globals.g_Context.Telemetry.RecordEvent_ScenariosWindow_Display()

        Catch ex As Exception
            Globals.g_Context.DisplayAppException(ex, Globals.g_Context.CommonString(CommonString.MLS_GraphWindowTitle, "Scenario Graph", Nothing, Nothing), False)
        End Try

    End Sub


    ''' <summary>
    ''' Command that lets the user display multiple scatter graphs (via the BrowseResultsWindow).
    ''' </summary>
    Public Shared Sub DisplayScatterGraphWindow(ParamArray p_Results() As SimulatedResultReference)
        ' Browse a scatter plot.
        Try
            ' If the caller didn't specify the model element(s) to display, provide default(s).
            If p_Results Is Nothing OrElse p_Results.Count < 2 Then

                ' Try to get the results to display from the excel selection.

                Dim selection As Excel.Range
                selection = XLApplication.SelectionRange(Globals.g_ExcelApplication)

                Dim par As IEnumerable(Of SimulatedResultReference) = Nothing

                Try
                    ' Errors while reading references from the selection are ignored, so an
                    ' unreadable selection falls through to the dialog.
                    par = ModelSelection.GetSimulatedResultReferencesFromRange(selection, SimulatedResultReferenceType.Auto, 1, Integer.MaxValue, 0)
                Catch ex As Exception
                    'Do nothing 
                End Try

                ' Get the results to display from the user.
                If par Is Nothing OrElse par.Count < 2 Then
                    ' The dialog is used only when the selection gave fewer than two
                    ' references. A False return means cancel.
                    If Not ScatterGraphSelectorDialogController.Display(par, Nothing) Then Return
                End If

                p_Results = par.ToArray()

            End If

            Dim resultRefs As New List(Of TwoDSimulatedResultReference)
            ' The first reference is the base, and every other reference is paired with it.
            ' Example: three references give the pairs (r1, r0) and (r2, r0).
            Dim baseResultPair = p_Results(0)

            For i As Integer = 1 To p_Results.Count - 1
                Dim resultRef = p_Results(i)
                Dim resultRefPair As New TwoDSimulatedResultReference(Globals.g_Context, resultRef, baseResultPair)
                resultRefs.Add(resultRefPair)
            Next

            ' Display the graph.
            If resultRefs.Count > 0 Then
                ' With a single reference there are no pairs, so no window is shown and no
                ' telemetry is recorded.
                Dim controller = New ScatterGraphWindowController(resultRefs)
                controller.Display(Nothing)

                ' Record telemetry.
                Globals.g_Context.Telemetry.RecordEvent_ScatterWindow_Display()
            End If

        Catch ex As Exception
            Globals.g_Context.DisplayAppException(ex, Globals.g_Context.CommonString(CommonString.MLS_GraphWindowTitle, "Scatter Plot", Nothing, Nothing), False)
        End Try
    End Sub

    ''' <summary>
    ''' Command that lets the user display multiple summary graphs (via the BrowseResultsWindow).
    ''' </summary>
    Public Shared Sub DisplaySummaryGraphWindow(p_DisplayMode As SummaryGraphWindowDisplayMode, ParamArray p_Results() As SimulatedResultReference)
        ' Browse a summary graph.
        Try
            ' If the caller didn't specify the model element(s) to display, provide default(s).
            If p_Results Is Nothing OrElse p_Results.Count < 1 Then
                ' Get the desired result from the user.
                Dim message = GetMessageString("SelectResultsForSummaryGraph")
                Dim outputs As List(Of SimulatedResultReference) = ModelSelection.QueryUserForModelReferences(SimulatedResultReferenceType.Auto, message, Nothing, 1, 500, 0, True)
                ' Nothing means the user cancelled, so nothing is shown and no telemetry is
                ' recorded.
                If outputs Is Nothing Then Return
                p_Results = outputs.ToArray()
            End If

            ' See if there are more than one sim result in the selected results.  If there is we are comparing two sim results
            ' So set the trial index to invalid so all trial data will be used.
            Dim simIndices = p_Results.[Select](Function(x) x.SimIndex).Distinct()
            ' With more than one distinct SimIndex, trialIndex is -1. Otherwise it is that
            ' single SimIndex.
            Dim trialIndex As Integer = If(simIndices.Count > 1, -1, simIndices.FirstOrDefault())

            ' Display the graph.
            Dim filteredResults = p_Results.Where(Function(x) x.SimIndex = simIndices.FirstOrDefault())
            ' Only references from the first distinct SimIndex are passed on. Example:
            ' SimIndex values {2, 2, 3} give trialIndex -1 and the two references from
            ' simulation 2.
            Dim controller = New SummaryGraphWindowController(trialIndex, filteredResults, p_DisplayMode)
            controller.Display(Nothing)

            ' Record telemetry.
            Globals.g_Context.Telemetry.RecordEvent_TrendWindow_Display()

        Catch ex As Exception
            Globals.g_Context.DisplayAppException(ex, Globals.g_Context.CommonString(CommonString.MLS_GraphWindowTitle, "Summary Graph", Nothing, Nothing), False)
        End Try
    End Sub

    ''' <summary>
    ''' Displays the Data Window
    ''' </summary>
    Public Shared Sub DisplayDataWindow()
        ' The window needs either inputs with saved samples or outputs. Or evaluates both
        ' properties.
        If (Globals.g_Simulation.Results.NumInputsWithSavedSamples > 0) Or (Globals.g_Simulation.Results.NumOutputs > 0) Then
            ' Only one window of this type is kept. An open one is activated, and telemetry is
            ' recorded only when a new window is created.
            Dim controller = Globals.g_ExcelInterface.WindowControllers.FindWindowOfType(Of DataWindowController)()

            ' Activate the window if it's currently open.
            If controller IsNot Nothing Then
                controller.ActivateWindow()
            Else
                ' Otherwise, display the window.
                Globals.g_Context.Telemetry.RecordEvent_DataWindow_Display()

                controller = New DataWindowController()
                controller.Display(Nothing)
            End If
        Else
            Globals.g_Context.DisplayAppMessage(GetMessageString("NoInputsOrOutputsCollectedNoResults"), False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Used to Display the detailed statistics window to the user
    ''' </summary>
    Public Shared Sub DisplayDetailedStatisticsWindow()
        If (Globals.g_Simulation.Results.NumInputsWithSavedSamples > 0) Or (Globals.g_Simulation.Results.NumOutputs > 0) Then
            Dim controller = Globals.g_ExcelInterface.WindowControllers.FindWindowOfType(Of DetailedStatisticsWindowController)()

            ' Activate the window if it's currently open.
            If controller IsNot Nothing Then
                controller.ActivateWindow()
            Else
                ' Otherwise, display the window.
                Globals.g_Context.Telemetry.RecordEvent_DetailsWindow_Display()

                controller = New DetailedStatisticsWindowController()
                controller.Display(Nothing)
            End If
        Else
            Globals.g_Context.DisplayAppMessage(GetMessageString("NoInputsOrOutputsCollectedNoResults"), False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Used to Display the Sensitivity Analysis Window to the user
    ''' </summary>
    Public Shared Sub DisplaySensitivityAnalysisWindow()
        ' Both inputs with saved samples and outputs are required. The input check runs first,
        ' so with neither only the input message is shown.
        If (Globals.g_Simulation.Results.NumInputsWithSavedSamples <= 0) Then
            Globals.g_Context.DisplayAppMessage(GetMessageString("NoInputsCollectedNoSensitivityResults"), False, Nothing)
        ElseIf (Globals.g_Simulation.Results.NumOutputs <= 0) Then
            Globals.g_Context.DisplayAppMessage(GetMessageString("NoOutputsCollectedNoSensitivityResults"), False, Nothing)
        Else
            Dim controller = Globals.g_ExcelInterface.WindowControllers.FindWindowOfType(Of SensitivityAnalysisWindowController)()

            ' Activate the window if it's currently open.
            If controller IsNot Nothing Then
                controller.ActivateWindow()
            Else
                ' Otherwise, display the window.
                Globals.g_Context.Telemetry.RecordEvent_SensitivityWindow_Display()

                controller = New SensitivityAnalysisWindowController()
                controller.Display(Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used to Display the Scenario Analysis Window to the user
    ''' </summary>
    Public Shared Sub DisplayScenarioAnalysisWindow()

        ' Both inputs with saved samples and outputs are required. The input message takes
        ' priority when both are missing.
        If (Globals.g_Simulation.Results.NumInputsWithSavedSamples <= 0) Then
            Globals.g_Context.DisplayAppMessage(GetMessageString("NoInputsCollectedNoScenarioResults"), False, Nothing)
        ElseIf (Globals.g_Simulation.Results.NumOutputs <= 0) Then
            Globals.g_Context.DisplayAppMessage(GetMessageString("NoOutputsCollectedNoScenarioResults"), False, Nothing)
        Else
            Dim controller = Globals.g_ExcelInterface.WindowControllers.FindWindowOfType(Of ScenarioAnalysisWindowController)()

            ' Activate the window if it's currently open.
            If controller IsNot Nothing Then
                controller.ActivateWindow()
            Else
                ' Otherwise, display the window.
                Globals.g_Context.Telemetry.RecordEvent_ScenariosWindow_Display()

                controller = New ScenarioAnalysisWindowController()
                controller.Display(Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Displays the Results Summary Window
    ''' </summary>
    Public Shared Sub DisplayResultsSummaryWindow()
        If (Globals.g_Simulation.Results.NumInputsWithSavedSamples > 0) Or (Globals.g_Simulation.Results.NumOutputs > 0) Then
            Dim controller = Globals.g_ExcelInterface.WindowControllers.FindWindowOfType(Of ResultsSummaryWindowController)()

            ' Display the window if it is not open yet; otherwise activate it.
            If controller Is Nothing Then

                ' Telemetry is recorded only when a new window is created, not when an open
                ' one is activated.
                Globals.g_Context.Telemetry.RecordEvent_ResultsSummaryWindow_Display()

                ' Display the window. 
                controller = New ResultsSummaryWindowController(True)
                controller.Display(Nothing)
            Else
                controller.ActivateWindow()
            End If
        Else
            Globals.g_Context.DisplayAppMessage(GetMessageString("NoInputsOrOutputsCollectedNoResults"), False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Displays the All Filters dialog
    ''' </summary>
    Public Shared Sub DisplayAllFiltersDialog()
        If (Globals.g_Simulation.Results.NumInputsWithSavedSamples > 0) Or (Globals.g_Simulation.Results.NumOutputs > 0) Then
            AllFiltersDialogController.Display(Nothing)
        Else
            Globals.g_Context.DisplayAppMessage(GetMessageString("NoInputsOrOutputsCollectedNoFilters"), False, Nothing)
        End If
    End Sub

#Region "Get and Format the localized strings for messages and exported data"

    ''' <summary>
    ''' Retrieves and format a string table entry for this Risk Manager using one or more substitution arguments.
    ''' </summary>
    ''' <param name="p_PartialResourceKey">The partial resource key used to look up the desired Risk Manager string table entry.
    ''' If the key is not found, it is assumed to contain the string to format and not a string table key.  Then it is formatted with the given substitution args.</param>
    ''' <param name="p_SubstitutionArg0">The first substitution argument: Optional</param>
    ''' <param name="p_SubstitutionArg1">The second substitution argument: Optional</param>
    ''' <param name="p_SubstitutionArg2">The third substitution argument: Optional</param>
    ''' <param name="p_SubstitutionArg3">The fourth substitution argument: Optional</param>
    ''' <returns>The formatted string</returns>
    Private Shared Function GetMessageString(p_PartialResourceKey As String, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing, Optional p_SubstitutionArg3 As String = Nothing) As String
        ' The key is the fixed prefix plus the partial key. Example:
        ' "SelectResultsForSummaryGraph" looks up
        ' "ResultCommands_Message_SelectResultsForSummaryGraph".
        Return Globals.g_Context.ResourceString(LocalizedStringCategory.RiskManagerCustomString, "ResultCommands_Message_" & p_PartialResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

    ''' <summary>
    ''' Retrieves and format a string table entry for this Risk Manager using one or more substitution arguments.
    ''' </summary>
    ''' <param name="p_PartialResourceKey">The partial resource key used to look up the desired Risk Manager string table entry.
    ''' If the key is not found, it is assumed to contain the string to format and not a string table key.  Then it is formatted with the given substitution args.</param>
    ''' <param name="p_SubstitutionArg0">The first substitution argument: Optional</param>
    ''' <param name="p_SubstitutionArg1">The second substitution argument: Optional</param>
    ''' <param name="p_SubstitutionArg2">The third substitution argument: Optional</param>
    ''' <param name="p_SubstitutionArg3">The fourth substitution argument: Optional</param>
    ''' <returns>The formatted string</returns>
    Private Shared Function GetExportDataString(p_PartialResourceKey As String, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing, Optional p_SubstitutionArg3 As String = Nothing) As String
        ' Export labels use the prefix "ResultCommands_ExportData_". Example: "Name" looks up
        ' "ResultCommands_ExportData_Name".
        Return Globals.g_Context.ResourceString(LocalizedStringCategory.RiskManagerCustomString, "ResultCommands_ExportData_" & p_PartialResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

#End Region 'Get and Format the localized strings for messages and exported data

#Region "Context Menu Commands for Browse Results Window - Copy Data to Clipboard, Export to Excel"

    ''' <summary>
    ''' This structure is used to cache information about the exported variables.
    ''' </summary>
    Private Structure CachedVariableInformation
        ''' <summary>
        ''' Both modes fill the header fields. Excel mode fills only ExcelExport and clipboard
        ''' mode fills only ClipboardSampleText, so the other array stays Nothing.
        ''' </summary>
        Public Name, Description, Cell, FunctionText As String
        Public ClipboardSampleText() As String
        Public ExcelExport(,) As Object
        Public NumberFormatLocal As String
        Public CategoryOrRange As String
    End Structure

    ''' <summary>
    ''' Given a SimulatedResult-producing object (like a browse results window),
    ''' export the current sample data to the Windows clipboard in tab-delimited text format
    ''' (for pasting into Excel, Word, and other applications).  Exports the current data 
    ''' set as integer-formatted iterations, and does not display cumulative stats, though
    ''' those options may be considered for a future revision.
    ''' </summary>
    ''' <param name="p_Form">The WinForm that generated this command (for message modality and wait cursor)</param>
    ''' <param name="p_Results">A simulation result reference to copy</param>
    ''' <param name="p_IncludeHeaders">Whether to add the name and description of the
    ''' distribution AND the corresponding cell and formula to the copied data. Defaults to false.</param>
    ''' <param name="p_IncludeIterations">True: export data by row as iteration by iteration</param>
    ''' <returns>True if successful; False if an error occurs</returns>
    Public Shared Function CopyDataToClipboard(p_Form As Form, p_Results As IEnumerable(Of SimulatedResultReference),
                                               Optional p_IncludeHeaders As Boolean = False,
                                               Optional p_IncludeGeneralGroup As Boolean = False,
                                               Optional p_IncludeIterations As Boolean = False) As Boolean
        Dim cache() As CachedVariableInformation = Nothing
        Dim progressWindow As ISimpleProgressWindow = Nothing

        Try
            ' The wait cursor, cache and progress window are all released in Finally, so every
            ' Return False (cancel) and every error path resets them.
            p_Form.UseWaitCursor = True
            ' Rows are the largest completed-iteration count across the results' simulations.
            ' Shorter results leave empty fields in the rows past their own sample count.
            Dim numRows = GetMaxNumIterations(p_Results)
            Dim numColumns = p_Results.Count
            ' Limit the max. rows and columns to the limits of Excel
            If numRows > MAX_NUM_EXPORT_ROWS Then numRows = MAX_NUM_EXPORT_ROWS
            ' The clipboard uses the same row and column caps as the Excel export, but cuts
            ' silently with no limit message.
            If numColumns > MAX_NUM_EXPORT_COLUMNS Then numColumns = MAX_NUM_EXPORT_COLUMNS

            ' If we'll need to export a lot of data, provide the appropriate progress and
            ' cancel opportunity window.
            If (CLng(numRows) * CLng(numColumns) > PROGRESS_WINDOW_THRESHOLD) Then
                ' CLng keeps the product from overflowing Integer, since 1,000,000 x 16,382
                ' exceeds Integer.MaxValue. The test is strict. Example: 10,000 rows x 11
                ' columns = 110,000 shows the window, while 10,000 x 10 = 100,000 does not.
                progressWindow = Globals.g_Context.ShowSimpleProgressWindow(PalTable.ProgressText(Globals.g_Context, PalTableProgressText.ProgressCaption_CopyingData, Nothing, Nothing, Nothing), Nothing, p_Form, Nothing, True)
            End If

            ' The progress window's first phase counts one step per column while the cache is
            ' built. A False return means cancel and goes through Finally without a message.
            If Not PrepareExportCache(False, p_Results, numRows, numColumns, cache, progressWindow) Then
                ' Canceled
                Return False
            End If

            ' The four header rows are counted in MaxCount whether or not headers are written.
            ' The clipboard general group is two rows (Graph and Category), against four in
            ' the Excel export.
            Dim numHeaderRows As Integer = 4
            Dim numGeneralGroupRows As Integer = If(p_IncludeGeneralGroup, 2, 0)

            If progressWindow IsNot Nothing Then
                ' Create a progress bar for the rest of the work
                progressWindow.ProgressText = PalTable.ProgressText(Globals.g_Context, PalTableProgressText.ProgressText_CollectingAndFormattingSampleData, Nothing, Nothing, Nothing)
                progressWindow.CurrentCount = 0
                progressWindow.MaxCount = numRows + numHeaderRows + numGeneralGroupRows
            End If

            ' Allocate space for the string builder. Allow an average of 10 chars per 
            ' column, times number of rows and columns.
            Dim sbCapacity As Long = 10L * (numRows + numGeneralGroupRows) * numColumns
            Dim sb As New System.Text.StringBuilder(If(sbCapacity <= Integer.MaxValue, CInt(sbCapacity), 0))

            ' Headers - name and description within rows
            If p_IncludeHeaders Then
                ' Copy the name row to the Clipboard string
                If p_IncludeIterations Then sb.Append(GetExportDataString("Name"))
                ' With iterations, each header row starts with its label and every value is
                ' preceded by a tab. Without iterations, tabs only separate values. Example
                ' for 2 variables: "Name<tab>A<tab>B" versus "A<tab>B".
                For usefulColumn = 0 To numColumns - 1
                    If p_IncludeIterations OrElse usefulColumn > 0 Then sb.Append(vbTab)
                    sb.Append(cache(usefulColumn).Name)
                Next
                sb.Append(vbNewLine)
                If IncrementExportProgress(progressWindow) Then Return False

                ' Copy the description row to the Clipboard string
                If p_IncludeIterations Then sb.Append(GetExportDataString("Description"))
                For usefulColumn = 0 To numColumns - 1
                    If p_IncludeIterations OrElse usefulColumn > 0 Then sb.Append(vbTab)
                    sb.Append(cache(usefulColumn).Description)
                Next
                sb.Append(vbNewLine)
                If IncrementExportProgress(progressWindow) Then Return False

                ' Copy the cell address row to the Clipboard string
                If p_IncludeIterations Then sb.Append(GetExportDataString("Cell"))
                For usefulColumn = 0 To numColumns - 1
                    If p_IncludeIterations OrElse usefulColumn > 0 Then sb.Append(vbTab)
                    sb.Append(cache(usefulColumn).Cell)
                Next
                sb.Append(vbNewLine)
                If IncrementExportProgress(progressWindow) Then Return False

                ' Copy the cell formula row to the Clipboard string
                If p_IncludeIterations Then sb.Append(GetExportDataString("Function"))
                For usefulColumn = 0 To numColumns - 1
                    If p_IncludeIterations OrElse usefulColumn > 0 Then sb.Append(vbTab)
                    sb.Append(cache(usefulColumn).FunctionText)
                Next
                sb.Append(vbNewLine)
                If IncrementExportProgress(progressWindow) Then Return False

            End If

            If p_IncludeGeneralGroup Then
                ' Copy the graph label row to the Clipboard string
                sb.Append(GetExportDataString("Graph"))
                sb.Append(vbNewLine)
                If IncrementExportProgress(progressWindow) Then Return False

                ' Copy the category row to the Clipboard string
                sb.Append(GetExportDataString("Category"))
                ' The category row always starts with its label and a tab, even when
                ' iterations are excluded. In that mode it has one more field than the data
                ' rows.
                For usefulColumn = 0 To numColumns - 1
                    sb.Append(vbTab)
                    sb.Append(cache(usefulColumn).CategoryOrRange)
                Next
                sb.Append(vbNewLine)

                If IncrementExportProgress(progressWindow) Then Return False
            End If

            ' Copy them by rows or columns.
            If p_IncludeIterations Then
                ' By iteration
                For row = 0 To numRows - 1
                    ' Iteration numbers are 1-based.
                    sb.Append(CStr(row + 1))
                    For usefulColumn = 0 To numColumns - 1
                        sb.Append(vbTab)
                        sb.Append(cache(usefulColumn).ClipboardSampleText(row))
                    Next
                    sb.Append(vbNewLine)
                    If IncrementExportProgress(progressWindow) Then Return False
                Next
            Else
                ' By distribution.
                For row = 0 To numRows - 1
                    ' Data is tab-delimited: one line per sample per output, iaw/ Excel OLE
                    For usefulColumn = 0 To numColumns - 2
                        ' The last column is appended after the loop so no trailing tab is
                        ' written. This relies on numColumns being at least 1 whenever numRows
                        ' is above 0.
                        sb.Append(cache(usefulColumn).ClipboardSampleText(row))
                        sb.Append(vbTab)
                    Next
                    sb.Append(cache(numColumns - 1).ClipboardSampleText(row))
                    sb.Append(vbNewLine)

                    If IncrementExportProgress(progressWindow) Then Return False
                Next
            End If

            ' Put sampled data out on Windows Clipboard.
            Dim clipboardObject As New DataObject()
            clipboardObject.SetText(sb.ToString())
            ' With copy set to False, the data does not stay on the clipboard after the
            ' application exits.
            Clipboard.SetDataObject(clipboardObject, False)
            Return True

        Catch ex As Exception
            ' Errors are shown and logged and give False, the same return value as a cancel,
            ' which shows no message.
            Globals.g_Context.DisplayAppException(ex, PalTable.Message(Globals.g_Context, PalTableMessage.UnknownClipboardCopyError, Nothing, Nothing, Nothing), False)
            Globals.g_Context.DebugLog.WriteText("Error copying simulation data to clipboard: " & ex.Message, False)
            Return False
        Finally
            ' Get rid of the cache before we leave.
            If cache IsNot Nothing Then
                ' NOTE: we don't bother to call a GC Finalizer sweep here 
                ' because we are expecting to use more memory preparing the data for
                ' the clipboard at the end of our work anyway - and it might
                ' essentially reuse the same buffer we just freed.
                cache = Nothing
            End If

            If progressWindow IsNot Nothing Then
                progressWindow.Close()
                progressWindow = Nothing
            End If

            p_Form.UseWaitCursor = False
        End Try ' Catch for main processing routine

    End Function

    ''' <summary>
    ''' Exports the current data set to be exported in a tabular column format, 
    ''' much as users try to do on their own. However
    ''' unlike them, sampled values are vertical as just-in-time recalculation
    ''' column reference formulas for simple graphics. For summary statistics 
    ''' such as means and other results, we write literal values because it may be
    ''' true that the recalculated version of the summary statistics value
    ''' in a direct column reference would in fact reflect the post-simulation
    ''' state of the workbook's calculation state, and hence might not reflect
    ''' the results at the time of simulation if the simulation modified the 
    ''' workbook.
    ''' </summary>
    ''' <param name="p_Form">The WinForm that generated this command (for message modality and wait cursor)</param>
    ''' <param name="p_Results">A list of SimulatedResultReferences to copy</param>
    ''' <returns>True if successful; False if an error occurs</returns>
    Public Shared Function ExportDataToExcel(p_Form As Form,
                                             p_Results As IEnumerable(Of SimulatedResultReference),
                                             Optional p_IncludeGeneralGroup As Boolean = False,
                                             Optional ByRef p_Report As Report = Nothing) As Boolean
        Dim progressWindow As ISimpleProgressWindow = Nothing
        Dim savedInterfaceState As InterfaceState = Nothing

        Try

            ' The Excel interface state is saved here and restored in Finally on every exit,
            ' including cancel and error.
            savedInterfaceState = XLApplication.SetInterfaceState(Globals.g_Context.ExcelApplication, PalTable.ProgressText(Globals.g_Context, PalTableProgressText.ProgressText_ExportingData, Nothing, Nothing, Nothing), True, False, True, True, True, False)

            ' A report is created, and the user is asked for a destination, only when the
            ' caller passes none. Because p_Report is ByRef, the caller gets the new report
            ' back and later calls can reuse it without asking again. Cancelling the dialog
            ' returns False with no message.
            If p_Report Is Nothing Then
                p_Report = New Report(New DXReportObject)
                With p_Report
                    ' Not user selectable at this time...Note
                    ' a print preview is not made for Excel, only for user-selected forms of PDF print options and the like
                    .DevExReport.ReportOutput = ReportDestinationType.Excel
                    .DevExReport.ReportName = Globals.g_Context.ProductName & " - " & GetExportDataString("ReportName")
                    .DevExReport.ExportAsValue = True

                    ' Display a compound destination and color scheme query dialog with default values indicating
                    ' that we wish to add a new worksheet on the current Excel workbook.
                    If Not ExcelReportDestinationQueryDialog.QueryUser(Globals.g_Context, p_Form,
                      .DevExReport.ColorScheme, .DevExReport.ReportWhichExcelWorkbook,
                      True, ReportExcelWorkbookType.ActiveWorkbook) Then

                        Return False
                    End If
                End With
            End If

            ' Get the various numbers we use to limit or export
            Dim scale = WinFormUtil.DPIScaleFactor(p_Form, True)
            Dim rowLimitUsed As Boolean = False, columnLimitUsed As Boolean = False
            Dim numRows = GetMaxNumIterations(p_Results), numColumns = p_Results.Count
            Dim rowSheetLimitUsed As Boolean = False, columnSheetLimitUsed As Boolean = False

            ' If using existing workbooks, calculate maximum number of iterations possible for this workbook/worksheet.
            ' Yes, most Excel sheets can export the maximum number of rows or columns, but at least one version
            ' of Excel crashes if you fill the last column or row without limiting either the rows or the columns too
            ' (i.e. you can export 16,384 columns on all, but you can only export 1,048,576 rows if you also limit the
            ' columns to 16,382 or less). Unfortunately as I understand it we do not have enough memory to export
            ' a predictable number of rows and the maximum number of columns, and there are some precedents for not 
            ' being able to guarantee that we can always export a full row. Hence, we allow limiting the rows and columns.
            If numRows > MAX_NUM_EXPORT_ROWS Then
                ' The row and column flags record which caps applied so the matching limit
                ' message can be chosen.
                numRows = MAX_NUM_EXPORT_ROWS
                rowLimitUsed = True
            End If
            If numColumns > MAX_NUM_EXPORT_COLUMNS Then
                numColumns = MAX_NUM_EXPORT_COLUMNS
                columnLimitUsed = True
            End If

            ' On an existing workbook, the active sheet's size also caps the export, leaving
            ' 10 rows and 3 columns spare. Example: a 1,048,576 x 16,384 sheet allows
            ' 1,048,566 rows and 16,381 columns. Rows stay at the 1,000,000 cap, but 16,382 or
            ' more results are cut to 16,381 and the sheet-limit message is used.
            If p_Report.DevExReport.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook Then
                Dim excelWorksheet As Excel.Worksheet
                excelWorksheet = CType(Globals.g_Context.ExcelApplication.ActiveSheet, Excel.Worksheet)

                Dim sheetMaxRows = excelWorksheet.Rows.Count
                Dim sheetMaxColumns = excelWorksheet.Columns.Count

                If numRows > sheetMaxRows - 10 Then
                    numRows = sheetMaxRows - 10
                    rowLimitUsed = True
                    rowSheetLimitUsed = True
                End If

                If numColumns > sheetMaxColumns - 3 Then
                    numColumns = sheetMaxColumns - 3
                    columnLimitUsed = True
                    columnSheetLimitUsed = True
                End If
            End If

            ' Maximum iteration and/or distribution variables have been exceeded.  
            Dim limitMessage As String = Nothing
            ' Sheet-derived limits use the "Excel..." message keys, and constant caps use the
            ' plain keys. Either way the message reports the capped counts.
            If columnSheetLimitUsed Or rowSheetLimitUsed Then
                ' Display strings to acknowledge the maximum iterations 
                ' have been exceeded. 
                If rowLimitUsed And columnLimitUsed Then
                    limitMessage = GetExportDataString("ExcelRowAndColumnLimitMessage",
                                                       numRows.ToString("N0"),
                                                       numColumns.ToString("N0"))
                ElseIf rowLimitUsed = True Then
                    limitMessage = GetExportDataString("ExcelRowLimitMessage",
                                                       numRows.ToString("N0"))
                ElseIf columnLimitUsed = True Then
                    limitMessage = GetExportDataString("ExcelColumnLimitMessage",
                                                       numColumns.ToString("N0"))
                End If
            Else
                If rowLimitUsed And columnLimitUsed Then
                    limitMessage = GetExportDataString("RowAndColumnLimitMessage",
                        numRows.ToString("N0"), numColumns.ToString("N0"))
                ElseIf rowLimitUsed Then
                    limitMessage = GetExportDataString("RowLimitMessage",
                                                       numRows.ToString("N0"))
                ElseIf columnLimitUsed Then
                    limitMessage = GetExportDataString("ColumnLimitMessage",
                                                       numColumns.ToString("N0"))
                End If
            End If

            Dim wb = New ExcelReportWorkbook(Globals.g_Context, p_Report.DevExReport.ReportWhichExcelWorkbook)

            ' New report worksheet with a place for a graph as the first item, header info, then the 
            ' data pushed to the right so the header column(s) can club the columns apart.
            Dim reportSheet = wb.NewReportWorksheet(GetExportDataString("ReportName"), Nothing)
            reportSheet.ApplyDefaults(False, False, True)

            ' In VB, comparing a String with Nothing through <> treats Nothing as "". An empty
            ' message therefore also gets the header without message text.
            If limitMessage <> Nothing Then
                reportSheet.AddHeaderRange(p_Report.DevExReport.ReportName, SVGButtonImage.DistributionGraphMasterGraph, limitMessage)
            Else
                reportSheet.AddHeaderRange(p_Report.DevExReport.ReportName, SVGButtonImage.DistributionGraphMasterGraph)
            End If
            reportSheet.AddSpacingColumn()

            ' Set up progress tracking
            If (CLng(numRows) * CLng(numColumns) > PROGRESS_WINDOW_THRESHOLD) Then
                progressWindow = Globals.g_Context.ShowSimpleProgressWindow(PalTable.ProgressText(Globals.g_Context, PalTableProgressText.ProgressCaption_CopyingData, Nothing, Nothing, Nothing), Nothing, p_Form, Nothing, True)
            End If

            If progressWindow IsNot Nothing Then
                ' Create a progress bar for the rest of the work
                progressWindow.ProgressText = PalTable.ProgressText(Globals.g_Context, PalTableProgressText.ProgressText_ExportingData, Nothing, Nothing, Nothing)
                progressWindow.CurrentCount = 0
                ' In this path the progress bar advances one step per exported variable
                ' column.
                progressWindow.MaxCount = numColumns
            End If

            ' Constants that determine how much information is exported to Excel.
            Const NUM_ROWS_NAME_DESC_CELL_AND_FUNCTION As Integer = 4
            ' Add 1 for possible extra text display
            Dim numRowsForGeneralGroup As Integer = If(p_IncludeGeneralGroup, 4, 0)
            Const NUM_COLUMNS_HEADER_COLUMN As Integer = 1

            ' Example: 1,000 rows and 3 results with the general group give 1,000 + 4 + 4 rows
            ' by 3 + 1 columns, which is 1,008 x 4. The range is taken from CurrentCell before
            ' any column is written.
            Dim TotalRange = XLRange.Resize(reportSheet.CurrentCell, numRows + NUM_ROWS_NAME_DESC_CELL_AND_FUNCTION + numRowsForGeneralGroup, numColumns + NUM_COLUMNS_HEADER_COLUMN)

            ' Write header row index column in rows
            ExportRowHeaderColumn(reportSheet.CurrentCell, numRows, numColumns, p_IncludeGeneralGroup, scale)

            ' Write column data to the Excel columns.
            For i As Integer = 0 To numColumns - 1
                ' Gather information about this data distribution
                Dim varInfo As CachedVariableInformation
                ' Excel export builds one column's cache at a time, so only one variable's
                ' samples are held in memory at once. The clipboard path caches every column
                ' first.
                varInfo = CreateCachedVariableInformation(True, p_Results(i), numRows)
                ' Export this column 
                ExportOneVariableToExcelColumn(XLRange.Offset(reportSheet.CurrentCell, 0, i + NUM_COLUMNS_HEADER_COLUMN),
                                               varInfo, numRows, p_IncludeGeneralGroup, p_Results(i), scale)
                ' On cancel the loop stops, but formatting and activation still run and True
                ' is returned. The columns written so far stay on the sheet.
                If IncrementExportProgress(progressWindow) Then Exit For

                ' i Mod 50 = 0 is also true for i = 0. The sweep runs after columns 1, 51, 101
                ' and so on.
                If i Mod 50 = 0 Then
                    ' Call a garbage collector and finalizers now and then
                    ' otherwise if we leak a small amount of memory due to some oherwise
                    ' small bug in Excel interop,and the fact that the GC doesn't see the virtual
                    ' or native memory being used by the low-level interop so ignores it, we can 
                    ' quickly use up all the available memory and crash. To date the 0.5k-1k leak per
                    ' transaction due to Excel interop did not seem to make a difference even though it
                    ' was noted in our memory instrumentation.
                    GCUtil.CollectAndRunFinalizers()
                End If
            Next

            reportSheet.FormatTable(TotalRange, p_Report.DevExReport.ColorScheme = ReportColorScheme.Plain, NUM_ROWS_NAME_DESC_CELL_AND_FUNCTION, 1, False)

            wb.ActivateFirstWorksheetCreated()

            If p_Report.DevExReport.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook Then

                ' Place the browse results window in the foreground
                Globals.g_Context.ReparentModelessWindowsIfAppropriate(False, IntPtr.Zero)
            End If
            Return True

        Catch ex As Exception
            Globals.g_Context.DisplayAppException(ex, Globals.g_Context.CommonString(CommonString.MLS_ExportDataTitle, Nothing, Nothing, Nothing), False)
            Globals.g_Context.DebugLog.WriteText("Error exporting simulation data to Excel: " & ex.Message, False)
            Return False
        Finally
            If progressWindow IsNot Nothing Then
                progressWindow.Close()
                progressWindow = Nothing
            End If
            ' The restore runs before the final GC sweep, whether the export succeeded, was
            ' cancelled or failed.
            If Not (savedInterfaceState Is Nothing) Then
                ' Now, at last, restore the interface state from the interface in the Finally clause.
                savedInterfaceState.Restore(Globals.g_Context.ExcelApplication, False)
                savedInterfaceState = Nothing
            End If
            ' Lots of memory could have been allocated by Excel, even if failed, 
            ' and Excel doesn't correctly allow for it, so run a fulll GC/Finalizer sweep
            ' just in case, if possible it won't be too late to find more memory.
            GCUtil.CollectAndRunFinalizers()
        End Try

    End Function

    ''' <summary>
    ''' Exports the row header column: the Name, Description, Cell and Function labels
    ''' (and optionally the general group labels), followed by the iteration numbers.
    ''' </summary>
    Private Shared Sub ExportRowHeaderColumn(p_StartingCell As Excel.Range, p_NumRows As Integer, p_NumColumns As Integer, p_IncludeGeneralGroup As Boolean, p_DPIScaleFactor As Double)
        ' The fixed offsets below must stay in step with curRow. curRow ends at 4, or at 8
        ' with the general group, which is the row where the iteration numbers start. The same
        ' offsets are used for the variable columns.
        Dim curRow As Integer = 0
        ' Output Name information in a single row in the column header
        XLRange.Offset(p_StartingCell, 0, 0).Value = GetExportDataString("Name")
        curRow += 1

        ' Output Description information in a single row in the column header
        XLRange.Offset(p_StartingCell, 1, 0).Value = GetExportDataString("Description")
        curRow += 1

        ' Output Cell Address information in a single row in the column header
        XLRange.Offset(p_StartingCell, 2, 0).Value = GetExportDataString("Cell")
        curRow += 1

        ' Output Cell Formula information in a single row in the column header
        XLRange.Offset(p_StartingCell, 3, 0).Value = GetExportDataString("Function")
        curRow += 1

        If p_IncludeGeneralGroup Then
            XLRange.Offset(p_StartingCell, 4, 0).Value = GetExportDataString("GeneralGroup")
            curRow += 1

            XLRange.Offset(p_StartingCell, 5, 0).Value = GetExportDataString("Graph")
            curRow += 1

            XLRange.Offset(p_StartingCell, 6, 0).Value = GetExportDataString("Category")
            curRow += 1

            XLRange.Offset(p_StartingCell, 7, 0).Value = GetExportDataString("DataGroup")
            curRow += 1

            ' Row height in points is 3600 / (scale x 96). Example: scale 1.0 gives 37.5
            ' points and scale 1.5 gives 25.
            XLRange.Offset(p_StartingCell, 5, 0).RowHeight = CSng(3600 / (p_DPIScaleFactor * 96))

            ' Merges span the header column plus every variable column. Example: 3 variables
            ' merge 4 cells.
            XLRange.Resize(XLRange.Offset(p_StartingCell, 4, 0), 1, p_NumColumns + 1).Merge(False)
            XLRange.Resize(XLRange.Offset(p_StartingCell, 7, 0), 1, p_NumColumns + 1).Merge(False)

            ' Group the graph and category rows and the sample data rows.
            p_StartingCell.Worksheet.Outline.SummaryRow = Excel.XlSummaryRow.xlSummaryAbove
            ' With the summary row above, rows 5-6 (graph and category) form one outline
            ' group. The sample rows starting at row 8 form another, so each can be collapsed
            ' on its own.
            XLRange.Resize(XLRange.Offset(p_StartingCell, 5, 0), 2, Integer.MinValue).EntireRow.Group()
            XLRange.Resize(XLRange.Offset(p_StartingCell, 8, 0), p_NumRows, Integer.MinValue).EntireRow.Group()
        End If

        ' Output the Row header numbers for the Sample data
        Dim samples(p_NumRows - 1, 0) As Integer
        ' Iteration numbers are 1-based. They are built into a 2-D, one-column array so the
        ' whole column is written with a single Value assignment instead of one interop call
        ' per cell.
        For i As Integer = 0 To p_NumRows - 1
            samples(i, 0) = i + 1
        Next

        Dim sampleRange = XLRange.Resize(XLRange.Offset(p_StartingCell, curRow, 0), p_NumRows, Integer.MinValue)
        sampleRange.Value = samples
        ' This width matches the data columns set in ExportOneVariableToExcelColumn.
        sampleRange.EntireColumn.ColumnWidth = 13.57
        sampleRange.EntireColumn.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
    End Sub

    ''' <summary>
    ''' The row layout must match ExportRowHeaderColumn. Rows 0-3 hold name, description, cell
    ''' and function. With the general group, row 4 is the group title, row 5 the graph, row 6
    ''' the category and row 7 the data group, and data starts at row 8. Without it, data starts
    ''' at row 4.
    ''' </summary>
    Private Shared Sub ExportOneVariableToExcelColumn(p_StartingCell As Excel.Range, p_Info As CachedVariableInformation, p_NumRows As Integer, p_IncludeGeneralGroup As Boolean, p_Result As SimulatedResultReference, p_DPIScaleFactor As Double)
        Const NUM_HEADER_ROWS As Integer = 4
        Dim numGeneralGroupRows As Integer = If(p_IncludeGeneralGroup, 4, 0)

        ' First write the header stuff.
        Dim headerRange = XLRange.Resize(p_StartingCell, NUM_HEADER_ROWS, Integer.MinValue)

        Dim values(3, 0) As String
        values(0, 0) = p_Info.Name
        values(1, 0) = p_Info.Description
        values(2, 0) = p_Info.Cell
        values(3, 0) = p_Info.FunctionText
        headerRange.Value = values

        ' Now, write the data.
        Dim dataRange = XLRange.Resize(XLRange.Offset(p_StartingCell, NUM_HEADER_ROWS + numGeneralGroupRows, 0), p_NumRows, Integer.MinValue)
        ' ExcelExport was sized to p_NumRows rows, so it fills dataRange exactly.
        dataRange.Value = p_Info.ExcelExport
        ' This is Nothing when the result has no Excel cell, through the null-conditional in
        ' CreateCachedVariableInformation.
        dataRange.NumberFormatLocal = p_Info.NumberFormatLocal
        dataRange.EntireColumn.ColumnWidth = 13.57

        If p_IncludeGeneralGroup Then
            XLRange.Offset(p_StartingCell, 6, 0).Value = p_Info.CategoryOrRange

            ' Every variable reuses the same temp file name. The picture is embedded before
            ' the next variable overwrites the file, because AddPicture below is called with
            ' LinkToFile false and SaveWithDocument true.
            Dim fileName = System.IO.Path.GetTempPath()
            Dim graphFormat As ImageFileFormat = ImageFileFormat.Png
            Dim graphFileName = "RiskDistributionGraph." & graphFormat.ToString()
            Dim filepath As String = System.IO.Path.Combine(fileName, graphFileName)

            Dim ResultsToGraph As SimulatedResultReference() = Nothing
            ' A tornado output/input reference is graphed together with the input that has the
            ' same ItemIndex and SimIndex. Every other type is graphed alone.
            If p_Result.Type = SimulatedResultReferenceType.TornadoOutputInput Then
                Dim tornadoResult As New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, p_Result.ItemIndex, p_Result.SimIndex)
                ResultsToGraph = New SimulatedResultReference() {p_Result, tornadoResult}
            Else
                ResultsToGraph = New SimulatedResultReference() {p_Result}
            End If

            ' Make the graph and save it in a file, then export the graph file into the image column in the current row.
            Using dg As DistributionGraph = Graphs.SimResultDistributionGraph(Globals.g_Context, ResultsToGraph, True)
                Dim width As Integer = CInt(100 * p_DPIScaleFactor) ' This is the main width dimension for export
                Dim height As Integer = CInt(50 * p_DPIScaleFactor)
                ' Size scales with DPI, and CInt rounds half to even. Example: scale 1.25
                ' gives 125 x 62, because 62.5 rounds to 62.
                dg.SaveImageFile(filepath, graphFormat, width, height, True)
                'graph file may not have exported correctly
            End Using

            ' If the graph file was not written, no picture is added and no error is raised.
            If System.IO.File.Exists(filepath) Then
                With XLRange.Offset(p_StartingCell, 5, 0)
                    ' The picture takes the position and size of the row-5 cell in this
                    ' column, which is the graph row. Locking the aspect ratio and using
                    ' xlMoveAndSize keep it tied to that cell when rows are resized or the
                    ' outline group is collapsed.
                    Dim excelPicture As Excel.Shape = .Worksheet.Shapes.AddPicture(filepath, MsoTriState.msoFalse, MsoTriState.msoTrue, CSng(.Left), CSng(.Top), CSng(.Width), CSng(.Height))
                    excelPicture.LockAspectRatio = MsoTriState.msoTrue
                    excelPicture.Placement = Excel.XlPlacement.xlMoveAndSize
                End With
            End If
        End If

    End Sub

    ''' <summary>
    ''' Pre-collect the variable information, including sample data, for the desired range of iterations
    ''' in a O(n) loop to avoid accessing and re-accessing the simulated result again and again in a (K x n^2)
    ''' loop where K is the overhead in the function containing the loop.
    ''' </summary>
    ''' <param name="p_ExcelExportMode">(If True: use the ExcelExport member, otherwise use the ClipboardSampleText member.) Full cache for Excel export. A single data type cache for Clipboard export.</param>
    ''' <param name="p_Results">The list of references to simulation results</param>
    ''' <param name="p_MaxRows">The maximum number of rows to export; typically the same for all the variables</param>
    ''' <param name="p_MaxColumns">The maximum number of columns to export; yield a useful "header" column and up to p_MaxColumms vertical variable columns</param>
    ''' <param name="p_ExportCache">A Galvator collection with all pre-collected information but only for the number of iterations to be exported</param>
    ''' <param name="p_ProgressWindow">Optional object to update with current progress or, if Nothing, does not use a progress window</param>
    ''' <returns>True if completed, False if canceled [always True if p_ProgressWindow is Nothing]</returns>
    ''' <remarks>This function may tak a considerable time to complete depending on the number of iterations required and number of variables.</remarks>
    Private Shared Function PrepareExportCache(p_ExcelExportMode As Boolean, p_Results As IEnumerable(Of SimulatedResultReference), p_MaxRows As Integer, p_MaxColumns As Integer, ByRef p_ExportCache() As CachedVariableInformation, Optional p_ProgressWindow As ISimpleProgressWindow = Nothing) As Boolean
        ' Establish how much information we're going to have to collect: one row (of several variables) at a time during the write
        ' so each variable is collected once.
        If p_ProgressWindow IsNot Nothing Then
            ' Create a progress bar for the cache creation.
            p_ProgressWindow.CurrentCount = 0
            ' Cache building advances one step per variable.
            p_ProgressWindow.MaxCount = p_MaxColumns
        End If

        ' With 0 columns the cache becomes an empty array. A cancel returns False and leaves
        ' the cache partly filled.
        ReDim p_ExportCache(p_MaxColumns - 1) ' Use Array extents convention rather than ReDimPreserve Rules
        For i As Integer = 0 To p_MaxColumns - 1
            ' NOTE: when writing the data to the file, we keep rows that are longer than a particular distribution
            ' as the rows could be trimmed in congruence with each other to fit in an Excel sheet.

            ' NOTE: All these array calcuations require a good amount of memory, but a speed savings
            ' make up for the over-allocation of strings and string building intermediate efforts
            p_ExportCache(i) = CreateCachedVariableInformation(p_ExcelExportMode, p_Results(i), p_MaxRows)
            If IncrementExportProgress(p_ProgressWindow) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Collect the variable information for the specified result
    ''' </summary>
    ''' <param name="p_ExcelExportMode">True if the Excel export array version is desired. (For clipboard, use the text array.)</param>
    Private Shared Function CreateCachedVariableInformation(p_ExcelExportMode As Boolean, p_ResultRef As SimulatedResultReference, p_MaxRows As Integer) As CachedVariableInformation
        Dim cvi As CachedVariableInformation
        cvi = Nothing
        Dim result = Globals.g_Context.SimulationResults.SimulatedResult(p_ResultRef, -1)
        ' At most p_MaxRows samples are requested, and fewer when the result has fewer in
        ' total. Example: p_MaxRows 5,000 and NumSamplesTotal 3,000 gives 3,000 samples.
        Dim samples As Double() = result.GetSamples(True, False, False, 0, Math.Min(p_MaxRows, result.NumSamplesTotal))
        ' These are just the filtered samples, not all samples.
        Dim numValidSamples As Integer = samples.Length

        ' Allow a full row of data export even if samples are CDateTime to get around date problems
        ' Yes, we could exclude things that are not random variables, but it would be better to be consistent among rows
        Dim formatAsDate As Boolean = result.FormatAsDate
        Dim lang = Globals.g_Context.Language

        ' For an OutputComparison result with a saved first-simulation snapshot, the samples
        ' are replaced by the snapshot's raw data and the description gets a suffix.
        ' numValidSamples was measured on the first samples array, so the loops below read
        ' that many values from the snapshot. The snapshot must hold at least that many.
        Dim isRiskOptimizerOriginalSimulationData = p_ResultRef.Type = SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation AndAlso Globals.g_Context.SimulationResults.RISKOptimizerFirstSimulationDataSnapshot IsNot Nothing
        If isRiskOptimizerOriginalSimulationData Then
            samples = Globals.g_Context.SimulationResults.RISKOptimizerFirstSimulationDataSnapshot.RawData(0, -1)
        End If

        ' cvi is a local Structure variable, so the With block assigns into that variable
        ' itself. The filled copy is what gets returned.
        With cvi
            ' Get the variable name, description, cell reference, and formula out first
            .Name = result.Name(True)
            .Description = result.Description(SimResultDescriptionStyle.InputOutputTableHeader, True) & If(isRiskOptimizerOriginalSimulationData, " - " & Globals.g_Context.ResourceString(LocalizedStringCategory.RiskManagerCustomString, "RiskOptimizer_Original", Nothing, Nothing, Nothing, Nothing), "")
            .Cell = result.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook)
            .FunctionText = result.FormulaLocal
            .NumberFormatLocal = result.ExcelCell?.NumberFormatLocal?.ToString()
            .CategoryOrRange = If(result.IsOutput, result.OutputRangeName(HeadingType.Detailed), result.InputCategoryName(HeadingType.Standard))

            If p_ExcelExportMode Then
                ' In the Excel export mode, the ExcelExport buffer is created and filled with numeric values
                ReDim .ExcelExport(p_MaxRows - 1, 0)
                ' Only the first numValidSamples entries are filled. Rows beyond this result's
                ' sample count stay Nothing and export as empty cells. NaN samples go in as
                ' their formatted text, and every other sample stays numeric.
                For j As Integer = 0 To numValidSamples - 1
                    If Double.IsNaN(samples(j)) Then
                        .ExcelExport(j, 0) = FormatUtil.FormatSampledDataValue(samples(j), formatAsDate, lang)
                    Else
                        .ExcelExport(j, 0) = samples(j)
                    End If
                Next
            Else
                ' In the clipboard mode, the ClipboardSampleText buffer is created and filled with type String.
                ReDim .ClipboardSampleText(p_MaxRows - 1)
                For j As Integer = 0 To numValidSamples - 1
                    ' In clipboard mode every sample becomes text. Unfilled trailing entries
                    ' stay Nothing, and appending them to the StringBuilder adds nothing, so
                    ' short columns produce empty fields.
                    .ClipboardSampleText(j) = FormatUtil.FormatSampledDataValue(samples(j), formatAsDate, lang)
                Next
            End If
        End With

        Return cvi
    End Function

    ''' <summary>
    ''' Convenience function to handle incrementing (if not Nothing) and checking for Cancel clicked on the progress window.
    ''' (It was way to easy to forget to check for Cancel after incrementing.)
    ''' </summary>
    ''' <param name="p_ProgressWindow">May be Nothing, or the window to increment and check for cancellation</param>
    ''' <returns>True if Cancel button clicked on window or window cancel property has been set by other means.</returns>
    Private Shared Function IncrementExportProgress(p_ProgressWindow As ISimpleProgressWindow) As Boolean
        ' With no window there is no cancel, so False is always returned. Otherwise the count
        ' is raised first and then Canceled is read, so a cancel shows up at the next
        ' increment.
        If p_ProgressWindow Is Nothing Then
            IncrementExportProgress = False
        Else
            p_ProgressWindow.CurrentCount = p_ProgressWindow.CurrentCount + 1
            IncrementExportProgress = p_ProgressWindow.Canceled
        End If
    End Function

    ''' <summary>
    ''' Searches all requested results and returns the maximum number of samples of all the variables in the list.
    ''' </summary>
    Private Shared Function GetMaxNumIterations(p_Results As IEnumerable(Of SimulatedResultReference)) As Integer
        Dim numRows As Integer = 0
        ' The maximum is taken per distinct simulation, not per result. Example: results from
        ' a 1,000-iteration simulation and a 5,000-iteration simulation give 5,000. With no
        ' results the answer is 0.
        For Each simIndex As Integer In p_Results.[Select](Function(x) x.SimIndex).Distinct()
            numRows = Math.Max(numRows, Globals.g_Context.SimulationResults.NumCompletedIterations(simIndex))
        Next

        Return numRows
    End Function

#End Region

End Class
