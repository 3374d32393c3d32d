Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' This is the base for a simulation run. Start fixes the order of steps and the state restored
''' afterwards, and derived classes fill in the abstract steps.
''' </summary>
Friend MustInherit Class SimRunner
    Private m_OriginalEnableEvents As Boolean
    Private m_MinimizedWindows As MinimizedWindows = Nothing

#Region "Supports minimizing/restoring autosave"
    Private m_AutoSaveTurnedOffWorkbooks As List(Of Workbook) = New List(Of Workbook)
#End Region
#Region "Suppressing then restoring console callout activity"
    'At present we only suppress console callout-related event processing
    'in Excel during a simulation run. This is because the only 'problem'
    'with console callout refreshing is an accumulation of unprocessed events
    'waiting to be processed when Excel is free. If we've reset to (say) a
    'List simulation before Excel events restart being processed following
    'a simulation then Excel could step into Live mode temporarily when
    'these pending events are processed and the user asked to confirm whether
    'to save the results of a Live simulation. This is best avoided.
    'So we currently turn off only *callout-based* event processing during
    'a simulation run, not all Excel event processing.
    '(Note 13Nov08: as a belt and braces measure we now reset to List mode
    'if the user asks to save the results of a Live simulation.)
    Private m_OriginalCellCalloutUpdateEnabled As Boolean
#End Region

    Protected Sub New(ByVal p_Settings As SimulationSettings)
        ' Both preconditions are checked when the runner is built, so a caller gets
        ' InvalidOperationException before Start changes any state.
        If g_ExcelInterface.UIMode = InterfaceMode.FunctionsRemoved Then
            Throw New InvalidOperationException(g_Context.ResourceString(LocalizedStringCategory.RiskManager, "SimRunner_Message_FunctionsAreSwappedOut", Nothing, Nothing, Nothing, Nothing))
        End If
        If Not XLApplication.HasActiveWorkbook(g_ExcelApplication) Then
            Throw New InvalidOperationException(g_Context.ResourceString(LocalizedStringCategory.RiskManager, "SimRunner_Message_ThereIsNoActiveWorkbook", Nothing, Nothing, Nothing, Nothing))
        End If
        Me.m_Settings = p_Settings
    End Sub
    'During a session where the end user runs multiple simulations we display
    'a small nag dialog every so often.
    Private Shared s_NumSimulationsPerformedInSession As Integer = 0
#Region "Entry point - the 'Play' method called to start a run"
    Public Sub Start()
        g_Context.DebugLog.WriteText("SimRunner.Start entered.", False)
        Dim runStopwatch As New Stopwatch
        runStopwatch.Start()

        'Set up telemetry custom properties (derived classes may add to this)
        Me.m_TelemetryCustomData = New Dictionary(Of String, String)
        m_OriginalEnableEvents = g_ExcelApplication.EnableEvents

        Try
            'Conditionally display about dialog
            s_NumSimulationsPerformedInSession += 1
            If g_Context.License.LicenseType = ProductLicenseType.Trial Then
                ' The counter is shared and goes up even for runs that are later cancelled or
                ' fail. With a Trial licence the dialog appears on runs 5, 10, 15 and so on.
                If s_NumSimulationsPerformedInSession Mod 5 = 0 Then
                    RiskMenuCommands.DisplayAboutDialog()
                End If
            End If

            If SRA.SRAMain.SRAModelExists(g_Context) Then
                m_TelemetryDataForSRA = True
                If g_Simulation.Settings.MultipleCPUMode <> Main.MultipleCPUMode.Disabled Then
                    ' Cancelling here throws OperationCanceledException. It then goes through
                    ' HandleRunException and the Finally block like any other aborted run.
                    ' With alerts off, the answer is taken as OK.
                    If Not g_Context.DisplayAppOKCancelQuery(g_Context.ResourceString(LocalizedStringCategory.RiskManager, "SimRunner_Message_SRAMultiCPUNotSupported", Nothing, Nothing, Nothing, Nothing), DisplayAlertsOffQueryAction.ReturnTrue, Nothing) Then
                        Throw New OperationCanceledException
                    End If
                End If
            End If

            g_ExcelInterface.SetUIMode(InterfaceMode.Simulating, True)

            m_OriginalEnableEvents = g_ExcelApplication.EnableEvents
            g_ExcelApplication.EnableEvents = False
            m_OriginalCellCalloutUpdateEnabled = g_Context.CellCalloutUpdatingEnabled
            g_Context.CellCalloutUpdatingEnabled = False

            'Turn off auto-save on all workbooks...
            For Each wb As Workbook In g_ExcelApplication.Workbooks
                ' Only workbooks that had autosave on are recorded. The Finally block then
                ' switches autosave back on for just these, leaving workbooks the user had
                ' turned off unchanged.
                If XLWorkbook.AutoSaveOn(wb) Then
                    XLWorkbook.AutoSaveOn(wb) = False
                    m_AutoSaveTurnedOffWorkbooks.Add(wb)
                End If
            Next

            If g_Simulation.Settings.MinimizeExcel Then
                MinimizeExcelWindows(False)
            End If

            'Do this now, so that we can still see the settings dialog (if it's not modal - currently all Risk dialogs are non-modal)
            g_Context.AppEnabledState = AppEnabledState.RibbonAndMenuOnly

            'First take a copy of the current sim results filters so that we can restore them from time to 
            'time between simulations
            'This is needed because we want to save/restore the filters if the user happens to change them
            'during the output settings dialog (after a simulation run).
            'The main complication is that we have to handle this for the case where we've not yet even serialized the current filters 
            'into the results (e.g. for the case where you want set the filters then don't run).
            If g_Context.SimulationResults IsNot Nothing Then
                ' The filters must be copied before ClearResults runs further down, because
                ' clearing discards the results they are read from.
                g_Simulation.StoredFilters = g_Context.SimulationResults.StoreFilters
            End If

            'Before clearing results, take note of the fact that these settings etc. are about to be used in a simulation.
            g_Simulation.Settings.BeingUsedInSimulation()

            PrepareForRun()

            g_Simulation.ClearResults(True, False)

            'Create data structure to collect types of input distributions
            Try
                g_SRAMain?.PrepareForSimulationRun()
            Catch ex As Exception
                Throw
            End Try
            PerformRun()
            Try
                ' Failures while finishing the SRA part are swallowed so the results can still
                ' be shown. Failures while preparing it are rethrown and abort the run.
                g_SRAMain?.FinishSimulationRun()
            Catch
            End Try

            g_Context.KnownWorkbooks.CleanUpSerializationRecords()

            ' Windows are restored before the result windows are updated so those windows open
            ' over a visible Excel. The later call in the Finally block then does nothing,
            ' because restoring sets m_MinimizedWindows to Nothing.
            If m_MinimizedWindows IsNot Nothing Then
                UnminimizeExcelWindows(False)
            End If
            UpdateSimulationResultWindowsDuringSimulation(SimulationStateChange.SimulatedCompleted)
            RiskResultsGraphs.Update()

            DisplayResultsAndReports()

            If g_Simulation.Results IsNot Nothing AndAlso g_Simulation.Results.RiskLibraryPropertyFunctionFound Then
                g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.RiskManager, "SimRunner_Message_RiskLibraryDeprecatedWarning", Nothing, Nothing, Nothing, Nothing), False, Nothing)
            End If

        Catch meOperationCanceled As OperationCanceledException
            g_DebugLog.WriteText("Run cancelled.", False)
            HandleRunException(meOperationCanceled)
            Throw meOperationCanceled
        Catch meCOM As System.Runtime.InteropServices.COMException
            g_DebugLog.WriteText($"COM run exception: {meCOM.Message}", False)
            HandleRunException(meCOM)
            Throw
        Catch meGeneral As Exception
            g_DebugLog.WriteText($"Run Exception: {meGeneral.Message}", False)
            HandleRunException(meGeneral)
            'Note: we don't normally pass exception message details to the end user. However
            'in the case of a crash, I think our best chance of diagnosing it and
            'fixing before the next release is to show the end user the gory details.
            Throw New PalDisplayableException($"{GenericFailureMessage}{vbCrLf}{vbCrLf}{meGeneral.Message}")
        Finally
            ' This block runs after success, cancellation and failure alike, so every setting
            ' changed at the top of the Try is put back here whatever happened.
            CleanupRun()

            ' Derived runners can skip re-protecting sheets, but workbook protection is always
            ' restored.
            If Not Me.DontReprotectSheetsOnCleanup Then
                g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
            End If
            g_Context.ProtectedWorkbookManager.RestoreWorkbookProtection()

            g_ExcelApplication.EnableEvents = m_OriginalEnableEvents
            g_Context.AppEnabledState = AppEnabledState.AllowedIfNonAppRelatedModalDialogShown
            CleanupRun2()
            UnminimizeExcelWindows(False)
            g_Context.CellCalloutUpdatingEnabled = m_OriginalCellCalloutUpdateEnabled
            For Each l_AutoSaveTurnedOffWorksheet In m_AutoSaveTurnedOffWorkbooks
                XLWorkbook.AutoSaveOn(l_AutoSaveTurnedOffWorksheet) = True
            Next

            ' These query suppressions last for one run only and are cleared every time.
            g_SuppressLoadSimulationSettingsQuery = False
            g_SuppressLoadWhatIfAnalysisSettingsQuery = False

            WindowAPI.SetForegroundWindow(g_Context.ExcelHwnd, False)
            g_ExcelInterface.BrowseModeController?.ActivateWindow()
            ' The mode is chosen by whether a browse window exists now, not by the mode in
            ' force before the run.
            g_ExcelInterface.SetUIMode(If(g_ExcelInterface.BrowseModeController Is Nothing, InterfaceMode.StandardOperation, InterfaceMode.BrowsingResults), False)

            ' Callout updating ends enabled whatever value was saved at the start.
            g_Context.CellCalloutUpdatingEnabled = True
            runStopwatch.Stop()
            ' The format prints days.hours:minutes:seconds.milliseconds. A run of 65.25
            ' seconds shows as "00.00:01:05.250".
            g_Context.DebugLog.WriteText($"SimRunner.Start exited. Total run-time: {runStopwatch.Elapsed.ToString("dd\.hh\:mm\:ss\.fff")}", False)
        End Try
    End Sub

    ''' <summary>
    ''' Any aborted run closes every result window, Gantt chart included, and clears results.
    ''' This leaves no partial output behind.
    ''' </summary>
    Protected Overridable Sub HandleRunException(ex As Exception)
        'For consistency with handling of the above we dispose of all results windows incl. (perhaps) Gantt chart.
        CloseAllSimulationResultsWindows(True)
        g_Simulation.ClearResults(False, True)
    End Sub

    Protected Sub CloseAllSimulationResultsWindows(Optional p_CloseGanttChartWindow As Boolean = True)
        ' Walking from the end keeps the remaining indexes valid if closing a window removes
        ' its controller from the list.
        For i As Integer = g_ExcelInterface.WindowControllers.Count - 1 To 0 Step -1
            Dim wndCtlr As AddinModelessWindowController = g_ExcelInterface.WindowControllers(i)
            If TypeOf wndCtlr Is SimResultWindowController Then
                wndCtlr.CloseWindow()
            End If
            If p_CloseGanttChartWindow Then
                If TypeOf wndCtlr Is SRA.GanttChartWindowController Then
                    wndCtlr.CloseWindow()
                End If
            End If
        Next
    End Sub

    Friend Sub UpdateSimulationResultWindowsDuringSimulation(ByVal p_Change As SimulationStateChange)
        For i As Integer = g_ExcelInterface.WindowControllers.Count - 1 To 0 Step -1
            Dim wndCtlr As SimResultWindowController = TryCast(g_ExcelInterface.WindowControllers(i), SimResultWindowController)
            If wndCtlr IsNot Nothing Then
                ' A False return means the window cannot show the new state, so it is closed
                ' rather than left stale.
                If Not wndCtlr.SimulationUpdate(p_Change) Then
                    wndCtlr.CloseWindow()
                End If
            End If
        Next
        g_DebugLog.WriteText("Simulated Result Windows Updated", False)
    End Sub

#End Region

#Region "Object model plus internals"
    Public ReadOnly Property SimulationSettings() As SimulationSettings
        Get
            Return m_Settings
        End Get
    End Property
    Private m_Settings As SimulationSettings

#End Region

#Region "Utility methods - will be inherited by all derived classes"
    'only the workbook name, if you want to pass events. if not in dt process code i don't need the workbook
    ' index.
    Protected Function QualifyMacroName(ByVal wb As Workbook, ByVal p_MacroName As String) As String
        ' For example, macro "Run" in workbook "My Book.xlsm" becomes "'My Book.xlsm'!Run",
        ' and the quotes keep the space valid. "Other.xlsm!Run" is already qualified and comes
        ' back unchanged. Nothing or "" returns "".
        If p_MacroName Is Nothing OrElse p_MacroName = "" Then
            Return ""
        ElseIf p_MacroName.Contains("!") Then
            Return p_MacroName
        Else
            Return "'" & wb.Name & "'!" & p_MacroName
        End If
    End Function
#End Region

#Region "Window minimization/maximization"
    Protected Sub MinimizeExcelWindows(p_InMiddleOfRunningSimulation As Boolean)
        m_MinimizedWindows = XLApplication.MinimizeAllWindows(g_ExcelApplication)
    End Sub
    Protected Sub UnminimizeExcelWindows(p_InMiddleOfRunningSimulation As Boolean)
        Dim l_ScreenUpdating As Boolean
        If m_MinimizedWindows IsNot Nothing Then
            ' Screen updating is forced on only while restoring in the middle of a run. The
            ' previous value is put back after the message pumping below.
            If p_InMiddleOfRunningSimulation Then
                l_ScreenUpdating = g_ExcelApplication.ScreenUpdating
                g_ExcelApplication.ScreenUpdating = True
            End If
            m_MinimizedWindows.Restore()
            ' Clearing this makes a second call a no-op, so restoring can be requested both on
            ' success and in cleanup.
            m_MinimizedWindows = Nothing
            'Sometimes with Excel 2010 un-minimizing windows in this way will
            'leave them un-focused on some occasion, yet send them to the back if
            'you run another Excel simulation.
            'This hack appears to bring them back from the dead and avoid this happening.
            WindowAPI.SetTopmost(XLApplication.Hwnd(g_ExcelApplication), True)
            WindowAPI.SetTopmost(XLApplication.Hwnd(g_ExcelApplication), False)

            If p_InMiddleOfRunningSimulation Then
                'This hack is necessary on Excel 2007: there is some async behaviour
                'which needs to be encouraged along. Expecially at the point where Worksheet has
                'catchup called if it sees changes on a worksheet which it is told to watch.
                For i As Integer = 1 To 1000
                    System.Windows.Forms.Application.DoEvents()
                Next
                g_ExcelApplication.ScreenUpdating = l_ScreenUpdating
            End If
        End If
    End Sub
#End Region

#Region "Methods to aid the creation of automatic result windows when the run is finished"
    Protected Sub CreateAutomaticResultWindows(ByVal p_CreatedForLiveUpdate As Boolean, Optional ByVal p_SuppressBrowseWindow As Boolean = False, Optional ByVal p_SuppressSummaryResultsWindow As Boolean = False)
        ' A summary-only setting, or suppressing browse, closes any browse window. List or
        ' Live display opens one only if none is already open.
        If p_SuppressBrowseWindow OrElse m_Settings.AutomaticResultsDisplay = AutomaticResultsDisplay.SummaryWindow Then
            g_ExcelInterface.StopBrowsingResults(False)
        ElseIf (m_Settings.AutomaticResultsDisplay = AutomaticResultsDisplay.OutputGraph Or
                m_Settings.AutomaticResultsDisplay = AutomaticResultsDisplay.OutputGraph) AndAlso
               g_ExcelInterface.BrowseModeController Is Nothing Then
            'Ensure that the live update isn't happening at moment when user makes the automatic browse window
            g_Context.CellCalloutUpdatingEnabled = True
            g_ExcelInterface.StartBrowsingResults()
            ' Callouts are enabled only for the moment the browse window is created, then
            ' turned off again for the rest of the run.
            g_Context.CellCalloutUpdatingEnabled = False

            'Workaround: let the Excel message queue empty and catch up here so that 
            'the live click from any live output cell doesn't trigger us to go back into
            'live mode without the save results query being asked.
            'Possibly Excel-specific?
            If p_CreatedForLiveUpdate Then
                WindowsMessageUtil.FlushMouseMessages(IntPtr.Zero)
                System.Windows.Forms.Application.DoEvents()
            End If
        End If
        If p_SuppressSummaryResultsWindow Then
            'Even if asked not to return results in batch-driven simulations, we always 
            'create the standard results window if and only if convergence checking is active
            'and this is a live update (in this case at present the convergence check
            'summary is only available in the results window)
            'Ensure that there's nothing cunning hanging around (from a previous run) to trouble us.
            Dim l_SummaryResultsWindow As ResultsSummaryWindowController = g_ExcelInterface.WindowControllers.FindWindowOfType(Of ResultsSummaryWindowController)()
            If l_SummaryResultsWindow IsNot Nothing Then
                l_SummaryResultsWindow.CloseWindow()
            End If
        ElseIf g_ExcelInterface.WindowControllers.FindWindowOfType(Of ResultsSummaryWindowController)() Is Nothing Then 'Make sure not already present
            If m_Settings.AutomaticResultsDisplay = AutomaticResultsDisplay.SummaryWindow OrElse
                (m_Settings.ConvergenceTestingEnabled AndAlso p_CreatedForLiveUpdate) Then
                ' An empty result set, with no saved input samples and no outputs, gets no
                ' summary window.
                If g_Context.SimulationResults.NumInputsWithSavedSamples > 0 OrElse g_Context.SimulationResults.NumOutputs > 0 Then
                    Dim l_SummaryWindowController = New ResultsSummaryWindowController(True)
                    l_SummaryWindowController.Display(DetermineGoodPositionForSummaryWindow)
                End If
            End If
        End If
        If p_CreatedForLiveUpdate Then
            g_Context.AppEnabledState = g_Context.AppEnabledState 'To retrigger tooltips in particular and to make sure recalc cache updated
        End If
    End Sub

    Private Function DetermineGoodPositionForSummaryWindow() As FormPosition
        Dim bwind As BrowseResultsWindowController = g_ExcelInterface.BrowseModeController
        ' With no browse window, no position is worked out for the summary window.
        If bwind Is Nothing Then Return Nothing
        ' The summary window is anchored lower-left on the screen that holds the browse
        ' window.
        Return New FormPosition(System.Windows.Forms.Screen.FromHandle(bwind.Form.Handle), FormPosition.AnchorPoint.LowerLeft, WindowController.InflationFactorFromCurrentUserPreference)
    End Function
#End Region

#Region "Support collection of telemetry information"
    ''' <summary>
    ''' We derived class to pass in (where applicable) data whose schema
    ''' will be uploaded to Sentinel at the end of each run
    ''' </summary>
    Public ReadOnly Property TelemetryCustomData As Dictionary(Of String, String)
        Get
            Return m_TelemetryCustomData
        End Get
    End Property
    Private m_TelemetryCustomData As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Indicates whether information indicating a valid VDC model was present during the run.
    ''' </summary>
    Public ReadOnly Property TelemetryDataForSRA As Boolean
        Get
            Return m_TelemetryDataForSRA
        End Get
    End Property
    Private m_TelemetryDataForSRA As Boolean = False
#End Region

#Region "For derived classes to implement"
    ''' <summary>
    ''' Call order within Start is PrepareForRun, then PerformRun, then
    ''' DisplayResultsAndReports, with CleanupRun and CleanupRun2 always run from the Finally
    ''' block. PrepareForRun runs after batch mode is set, events are off and filters are
    ''' stored, but before results are cleared.
    ''' </summary>
    Protected MustOverride Sub PrepareForRun()
    Protected MustOverride Sub PerformRun()
    Protected MustOverride Sub DisplayResultsAndReports()
    Protected MustOverride Sub CleanupRun()
    Protected MustOverride Sub CleanupRun2()
    Protected MustOverride ReadOnly Property DontReprotectSheetsOnCleanup As Boolean

    Public MustOverride Sub UpdateLiveWindows()
    Protected MustOverride ReadOnly Property GenericFailureMessage As String
#End Region

End Class
