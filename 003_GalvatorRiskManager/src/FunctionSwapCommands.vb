' Swaps spreadsheet risk functions out of the open Excel workbooks and back in again, and handles
' everything that depends on that swap. The entry points either show the swap dialogs or call
' SwapRiskFunctionsOut / SwapRiskFunctionsIn directly. Both hand the actual swap to
' RunningExcelSimLibContext and read back one tuple per workbook (name, outcome, error text), then
' call UpdateInterface and UpdateSwapState before any post-processing. After a swap-out,
' post-processing can add cell colouring, comment thumbnails, summary report sheets and saved
' simulation data. After a swap-in, it removes the comments and report sheets again, finding them
' through a tag prefix in comment alternative text and a shared defined name. All of this works on
' shared global state (g_Context, g_ExcelInterface, g_SRAMain), and each Excel-heavy step saves
' the application interface state and restores it in Finally.
Imports System.IO
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Excel = Microsoft.Office.Interop.Excel

Public Class FunctionSwapCommands

    ''' <summary>
    ''' Defined name placed on cell A1 of each summary report sheet by AddSummaryReport.
    ''' RemoveSummaryReport deletes whichever sheet carries this name, so both must use the same
    ''' value; report sheets in workbooks saved under a different name would no longer be found.
    ''' </summary>
    Private Const SWAP_REPORT_DEFINED_NAME As String = "RiskSwapReportSheet"

    ' Toolbar & XDK swap functions
    Public Shared Sub XDKSwapOutFunctions()
        ' Called from 1) /RawFunction Command via SwapOut Toolbar button; 2) XDK Command Library (if unconnected);
        '             3) Risk.SwapOutFunctions API

        If g_ExcelInterface.UIMode <> Risk.Main.InterfaceMode.Clean Then
            ' Swap-out is only allowed from the clean interface mode. Any other mode, including
            ' the functions-removed mode that UpdateInterface sets after a swap-out, raises the
            ' localized error, so a second swap-out is refused.
            Throw New InvalidOperationException(GetResourceString("Message_UnableToSwapOut"))
        End If

        ' With alerts on, the choice goes through the swap-out dialog. With alerts off no dialog
        ' may appear, so SwapRiskFunctionsOut runs immediately with a settings object built from
        ' g_Context.
        If g_Context.DisplayAlerts Then
            FunctionSwapOutDialogController.Display(CType(Nothing, Form))
        Else
            ' Alerts are off (XDK library called while unconnected), so just set up for in-code swapping);
            SwapRiskFunctionsOut(New FunctionSwapOutSettings(g_Context, False))
        End If

    End Sub
    ''' <summary>
    ''' Mirror of XDKSwapOutFunctions: swap-in is permitted only while the interface is in the
    ''' functions-removed mode that a successful swap-out leaves behind.
    ''' </summary>
    Public Shared Sub XDKSwapInFunctions()
        ' Called from 1) /RawFunction Command via SwapIn Toolbar button; 2) XDK Command Library (if unconnected);
        '             3) Risk.SwapInFunctions API

        If g_ExcelInterface.UIMode <> Risk.Main.InterfaceMode.FunctionsRemoved Then
            Throw New InvalidOperationException(GetResourceString("Message_UnableToSwapIn"))
        End If

        ' Alerts decide between the swap-in dialog and an immediate swap with default settings;
        ' SwapRiskFunctionsIn also forces its preview mode to Never when alerts are off.
        If g_Context.DisplayAlerts Then
            FunctionSwapInDialogController.Display(CType(Nothing, Form))
        Else
            ' Alerts are off (XDK library called while unconnected), so just set up for in-code swapping)
            SwapRiskFunctionsIn(New FunctionSwapInSettings(g_Context, False))
        End If

    End Sub

    ' Common swap functions
    Public Shared Sub SwapRiskFunctionsOut(ByVal p_Settings As FunctionSwapOutSettings)
        ' Cell-formatting Enabled is captured before anything changes, because post-processing
        ' forces it to True to apply colours. Finally puts the original value back on every path,
        ' including cancellation and errors.
        Dim l_InitialEnabledState As Boolean = g_Context.Preferences.CellFormatting.Enabled
        ' Stays Nothing until SetInterfaceState returns, so Finally only restores a state that was
        ' actually taken.
        Dim l_InterfaceState As InterfaceState = Nothing
        Try
            ' Modeless windows are closed before Excel's interface state is changed and the swap
            ' modifies the workbooks.
            g_Context.CloseAllModelessWindows()
            l_InterfaceState = XLApplication.SetInterfaceState(g_Context.ExcelApplication, "", True, True, True, True, True, False)

            ' Must have up to date scan results if we're going to include cell colors, thumbnails or reports
            If p_Settings.IncludeColorCells Or p_Settings.IncludeThumbnails Or p_Settings.IncludeSummaryReport Then _
                g_Context.PerformModelScan(True, True, False, False)

            ' Determine static value type
            Dim l_SwapOutStaticType As Native.SamplingType
            ' Maps the static-value choice onto the native sampling type passed to the swap:
            ' NoChange to LatinHypercube, TrueExpectedValue to TrueEv, Median to Median and
            ' Percentile to PToX. An unmapped value throws ArgumentOutOfRangeException, which the
            ' generic Catch reports as a swap-out failure.
            Select Case p_Settings.RiskStaticReplacement
                Case StaticValueType.NoChange
                    l_SwapOutStaticType = Native.SamplingType.LatinHypercube
                Case StaticValueType.TrueExpectedValue
                    l_SwapOutStaticType = Native.SamplingType.TrueEv
                Case StaticValueType.Median
                    l_SwapOutStaticType = Native.SamplingType.Median
                Case StaticValueType.Percentile
                    l_SwapOutStaticType = Native.SamplingType.PToX
                Case Else
                    Throw New ArgumentOutOfRangeException("RiskStaticReplacement")
            End Select
            ' The percentile is set only for the Percentile choice, and before the swap call, so
            ' it is in place when the PToX type is used.
            If (p_Settings.RiskStaticReplacement = StaticValueType.Percentile) Then
                RskLib.RSK5_SetSamplingPercentile(g_Context.HVars, p_Settings.RiskStaticReplacementPercentile)
            End If

            ' =====================================================
            ' Do the swapping
            Dim l_SwapResults() As Tuple(Of String, SwapAttemptResult, String) = RunningExcelSimLibContext.SwapRiskFunctionsOut(l_SwapOutStaticType)
            ' =====================================================

            If Not (l_InterfaceState Is Nothing) Then
                ' The interface state is restored straight after the swap, before messages and
                ' post-processing, which set their own states. Clearing the variable stops Finally
                ' from restoring it a second time.
                l_InterfaceState.Restore(g_Context.ExcelApplication, False)
                l_InterfaceState = Nothing
            End If

            ' True when at least one workbook reports SwappedOk, which is enough to switch the
            ' interface and run post-processing. For results (A: SwappedOk, B: ThrewException),
            ' this is True, l_NoFunctionsToSwap is False and l_SomeFailed is True. Post-processing
            ' therefore runs for A, and B's error text is still reported afterwards.
            Dim l_AllSucceeded As Boolean = l_SwapResults.Any(Function(x) x.Item2 = SwapAttemptResult.SwappedOk)
            ' All returns True for an empty array, so a swap that returns no tuples is reported
            ' the same way as one where every workbook had nothing to swap.
            Dim l_NoFunctionsToSwap As Boolean = l_SwapResults.All(Function(x) x.Item2 = SwapAttemptResult.NothingToDo)
            Dim l_SomeFailed As Boolean = l_SwapResults.Any(Function(x) x.Item2 = SwapAttemptResult.ThrewException)

            ' Thrown before any UI mode or workbook swap state changes; the generic Catch shows
            ' the message.
            If l_NoFunctionsToSwap Then
                Throw New InvalidOperationException(GetResourceString("Message_NoFunctionsToSwapOut"))
            End If

            ' UpdateInterface and UpdateSwapState must run before the post-processing steps.
            ' AddThumbnails and AddSummaryReport only touch workbooks whose FunctionSwapState is
            ' already SwapOut, and UpdateSwapState sets that state only for workbooks whose tuple
            ' says SwappedOk.
            If l_AllSucceeded Then
                UpdateInterface(FunctionSwapState.SwapOut)
                UpdateSwapState(l_SwapResults, FunctionSwapState.SwapOut)

                ' Do post swap-out processing
                If p_Settings.IncludeColorCells Then
                    ' Copies the dialog's colour preferences into the shared preferences and
                    ' forces Enabled on, then UpdateInterfaceForPreferenceChanges applies them.
                    ' Enabled is reset to its saved value in Finally, after the colouring has been
                    ' applied.
                    With g_Context.Preferences.CellFormatting
                        .Enabled = True
                        .Style = p_Settings.CellFormattingPreferences.Style
                        .InputColor = p_Settings.CellFormattingPreferences.InputColor
                        .OutputColor = p_Settings.CellFormattingPreferences.OutputColor
                        .StatisticColor = p_Settings.CellFormattingPreferences.StatisticColor
                        .OptimizerVariableColor = p_Settings.CellFormattingPreferences.OptimizerVariableColor
                        .MaxCount = p_Settings.CellFormattingPreferences.MaxCount
                    End With
                    g_ExcelInterface.ColorCellsManager.UpdateInterfaceForPreferenceChanges(True, True)
                End If

                ' Thumbnails and summary reports throw OperationCanceledException when their
                ' progress window is cancelled. That ends post-processing here, so later steps
                ' such as saving simulation data are skipped, and the dedicated Catch swallows it
                ' without a message.
                If p_Settings.IncludeThumbnails Then
                    AddThumbnails(p_Settings.ThumbnailSettings)
                End If

                If p_Settings.IncludeSummaryReport Then
                    AddSummaryReport(p_Settings.SummaryReportSettings)
                End If

                ' Last post-processing step; it catches its own errors, so a failure there never
                ' reaches the swap-out error message.
                If p_Settings.SaveSimulationData Then
                    SaveSimulationData()
                End If

            End If

            ' Failures are reported only after successful workbooks have been fully processed.
            ' Each ThrewException tuple adds its Item3 text on its own line, and the combined text
            ' is thrown so the generic Catch shows it under the swap-out failure title.
            If l_SomeFailed Then
                Dim l_FailureMessage As String = ""
                For Each l_Results In (From x In l_SwapResults Where x.Item2 = SwapAttemptResult.ThrewException)
                    l_FailureMessage = l_FailureMessage & l_Results.Item3 & System.Environment.NewLine
                Next
                Throw New InvalidOperationException(l_FailureMessage)
            End If

        Catch ex As OperationCanceledException
            ' Don't need to do anything

        Catch ex As Exception
            ' Every other error, including the ones thrown above on purpose, is shown to the user
            ' here and not propagated to the toolbar or API caller.
            g_Context.DisplayAppException(ex, GetResourceString("Message_UnableToSwapOut"), False)

        Finally
            ' Restores the interface only if the early restore after the swap did not run, for
            ' example when the scan or the swap call threw.
            If Not (l_InterfaceState Is Nothing) Then l_InterfaceState.Restore(g_Context.ExcelApplication, False)
            g_Context.Preferences.CellFormatting.Enabled = l_InitialEnabledState
        End Try
    End Sub
    ''' <summary>
    ''' Swaps functions back in, optionally letting the user preview each cell change through
    ''' FunctionSwapPreviewCallback. It then returns the interface to clean mode and removes the
    ''' comments and report sheets added at swap-out. Errors are shown to the user and not rethrown.
    ''' </summary>
    Public Shared Sub SwapRiskFunctionsIn(ByVal p_Settings As FunctionSwapInSettings)
        ' Saved because the post-swap-in step turns cell formatting off; Finally puts the saved
        ' value back.
        Dim l_InitialEnabledState As Boolean = g_Context.Preferences.CellFormatting.Enabled
        Try
            ' Check for Hidden sheet
            For Each l_Workbook As RiskWorkbook In g_Context.KnownWorkbooks
                ' Workbooks still marked SwappedOutSpreadsheetLevel only produce a message each;
                ' the loop does not stop the swap-in call below.
                If l_Workbook.FunctionSwapState = FunctionSwapState.SwappedOutSpreadsheetLevel Then
                    g_Context.DisplayAppMessage(GetResourceString("Message_UnableToSwapOutWithoutHiddenSheet", l_Workbook.Workbook.Name), False, Nothing)
                End If
            Next l_Workbook

            ' Determine change preview mode 
            Dim l_SwapInChangePromptMode As RunningExcelSimLibContext.SwapInChangePromptMode
            ' The preview choice only matters when alerts are on. All maps to Always,
            ' ModifiedFormulasAndStaticValues to AnyChange, ModifiedFormulas to
            ' AnyChangeExceptStaticValue, and None to Never. With alerts off the mode is Never, so
            ' no preview dialog can appear.
            If g_Context.DisplayAlerts Then
                Select Case p_Settings.PreviewChanges
                    Case FunctionSwapPreviewChanges.All
                        l_SwapInChangePromptMode = RunningExcelSimLibContext.SwapInChangePromptMode.Always
                    Case FunctionSwapPreviewChanges.ModifiedFormulasAndStaticValues
                        l_SwapInChangePromptMode = RunningExcelSimLibContext.SwapInChangePromptMode.AnyChange
                    Case FunctionSwapPreviewChanges.ModifiedFormulas
                        l_SwapInChangePromptMode = RunningExcelSimLibContext.SwapInChangePromptMode.AnyChangeExceptStaticValue
                    Case FunctionSwapPreviewChanges.None
                        l_SwapInChangePromptMode = RunningExcelSimLibContext.SwapInChangePromptMode.Never
                    Case Else
                        Throw New ArgumentOutOfRangeException("FunctionSwapPreviewChanges")
                End Select
            Else
                l_SwapInChangePromptMode = RunningExcelSimLibContext.SwapInChangePromptMode.Never
            End If

            ' The callback is passed by name as a string that matches FunctionSwapPreviewCallback
            ' below, so renaming that method means changing this literal too.
            Dim l_SwapResults() As Tuple(Of String, SwapAttemptResult, String) =
                RunningExcelSimLibContext.SwapRiskFunctionsIn(g_Interop, "FunctionSwapPreviewCallback", l_SwapInChangePromptMode)

            Dim l_AnySucceeded As Boolean = l_SwapResults.Any(Function(x) x.Item2 = SwapAttemptResult.SwappedOk)
            Dim l_AllFailedToSwap As Boolean = l_SwapResults.All(Function(x) x.Item2 = SwapAttemptResult.NothingToDo)
            Dim l_SomeFailed As Boolean = l_SwapResults.Any(Function(x) x.Item2 = SwapAttemptResult.ThrewException)

            ' Unlike swap-out, the interface is switched back to clean mode both when some
            ' workbook swapped in and when every tuple is NothingToDo (including an empty result).
            ' So the interface also returns to clean mode when no workbook had anything left to
            ' swap in.
            If l_AnySucceeded Or l_AllFailedToSwap Then
                UpdateInterface(FunctionSwapState.SwapIn)
                UpdateSwapState(l_SwapResults, FunctionSwapState.SwapIn)

                ' Do post swap-in processing
                g_Context.Preferences.CellFormatting.Enabled = False
                ' After cell formatting is turned off and that change applied, the comments and
                ' report sheets are removed. These removals only visit workbooks that
                ' UpdateSwapState has just marked SwapIn, and each swallows its own errors.
                g_ExcelInterface.ColorCellsManager.UpdateInterfaceForPreferenceChanges(True, False)
                RemoveThumbnails()
                RemoveSummaryReport()
            End If

            ' Same failure reporting as swap-out: ThrewException texts are joined one per line and
            ' shown through the Catch below. This runs after the clean-up, so workbooks that did
            ' swap in are still cleaned.
            If l_SomeFailed Then
                Dim l_FailureMessage As String = ""
                For Each l_Results In (From x In l_SwapResults Where x.Item2 = SwapAttemptResult.ThrewException)
                    l_FailureMessage = l_FailureMessage & l_Results.Item3 & System.Environment.NewLine
                Next
                Throw New InvalidOperationException(l_FailureMessage)
            End If

        Catch ex As Exception
            g_Context.DisplayAppException(ex, GetResourceString("Message_UnableToSwapIn"), False)

        Finally
            g_Context.Preferences.CellFormatting.Enabled = l_InitialEnabledState
        End Try
    End Sub
    ''' <summary>
    ''' Called back during swap-in with a workbook name and a flat array holding five strings per
    ''' changed cell: sheet!address, formula before swap, after swap, current, and recommended. It
    ''' builds one preview entry per cell and shows the preview dialog. It returns one string per
    ''' cell chosen by the user, or Nothing when the dialog is not accepted or anything throws.
    ''' </summary>
    Public Shared Function FunctionSwapPreviewCallback(ByVal p_Workbook As String, ByVal p_InputArray As String()) As String()
        Try
            Dim l_Workbook As Excel.Workbook
            Dim l_InputArray As String()
            Dim l_Sheet As String, l_CellAddress As String
            Dim l_BeforeSwap As String, l_AfterSwap As String, l_Current As String, l_Recommended As String
            Dim l_Locked As Boolean

            ' An empty workbook name or an empty array raises ArgumentException, which lands in
            ' the Catch at the end, so the caller just receives Nothing.
            If String.IsNullOrWhiteSpace(p_Workbook) Then
                Throw New ArgumentException("Workbook")
            End If

            If p_InputArray Is Nothing OrElse p_InputArray.Length = 0 Then
                Throw New ArgumentException("InputArray")
            End If
            l_InputArray = p_InputArray

            ' Group width of the flat input array. For a 10-element array, indices 0 and 5 start
            ' the two groups, so the loop builds two preview entries. A length that is not a
            ' multiple of five makes the last group read past the end, and that exception also
            ' ends in a Nothing return.
            Dim l_ItemsInGroup As Integer = 5 '(Sheet & Cell address, BeforeSwap, AfterSwap, Current, Recommended)
            Dim l_CellCount As Integer = l_InputArray.Length \ l_ItemsInGroup

            Dim l_TempPreviewResults As New List(Of FunctionSwapPreview)
            l_Workbook = XLWorkbook.FromName(g_ExcelApplication, p_Workbook)

            ' The loop runs over the array's actual bounds, stepping one group at a time; for a
            ' normal .NET array these are 0 and Length - 1.
            Dim l_ArrayStart As Integer = LBound(l_InputArray)
            Dim l_ArrayEnd As Integer = UBound(l_InputArray)

            For l_i As Integer = l_ArrayStart To l_ArrayEnd Step l_ItemsInGroup

                ' Splits the first item of a group at "!". For "Sheet1!$B$3" the sheet is
                ' "Sheet1", and the address becomes "B3" once the dollar signs are removed. An
                ' item without "!" yields one part, and reading index 1 throws.
                Dim l_SheetAndCell As String() = l_InputArray(l_i).Split("!"c)
                l_Sheet = l_SheetAndCell(0)
                l_CellAddress = l_SheetAndCell(1).Replace("$", "")

                l_BeforeSwap = l_InputArray(l_i + 1)
                l_AfterSwap = l_InputArray(l_i + 2)
                l_Current = l_InputArray(l_i + 3)
                l_Recommended = l_InputArray(l_i + 4)

                ' Locked is read only for SRA model worksheets. On any other sheet, or when
                ' g_SRAMain is Nothing, the entry is marked unlocked whatever the cell's own
                ' protection flag says.
                l_Locked = False
                Dim l_Worksheet As Excel.Worksheet = XLWorksheet.FromName(l_Workbook, l_Sheet)
                If (Not g_SRAMain Is Nothing) AndAlso g_SRAMain.CheckIfWorksheetIsSRAModelWS(l_Worksheet) Then
                    l_Locked = CBool(l_Worksheet.Range(l_CellAddress).Locked)
                End If

                Dim l_PreviewResult As New FunctionSwapPreview(l_Sheet, l_CellAddress, l_BeforeSwap, l_AfterSwap, l_Current, l_Recommended, l_Locked)
                l_TempPreviewResults.Add(l_PreviewResult)

            Next l_i

            ' The same entries passed to the dialog are read back by index afterwards to build the
            ' answer.
            Dim l_PreviewResults As IEnumerable(Of FunctionSwapPreview) = l_TempPreviewResults.ToArray
            ' True means the user accepted the preview. The returned array then has one element
            ' per cell, in the same order as the input groups, so element i answers group i.
            If FunctionSwapPreviewDialogController.Display(p_Workbook, l_PreviewResults, Nothing) Then
                ' Return current contents
                Dim l_ReturnArrayEnd As Integer = l_PreviewResults.Count - 1
                Dim l_ReturnArray(l_ReturnArrayEnd) As String

                For l_i As Integer = 0 To l_ReturnArrayEnd
                    ' Each entry's Selection picks which of its texts is sent back for that cell.
                    ' Other returns the entry's Other text, which does not come from the input
                    ' array. An unknown selection throws, which turns the whole result into
                    ' Nothing.
                    Select Case l_PreviewResults(l_i).Selection
                        Case FunctionSwapPreviewFormula.BeforeSwap
                            l_ReturnArray(l_i) = l_PreviewResults(l_i).BeforeSwap
                        Case FunctionSwapPreviewFormula.AfterSwap
                            l_ReturnArray(l_i) = l_PreviewResults(l_i).AfterSwap
                        Case FunctionSwapPreviewFormula.Current
                            l_ReturnArray(l_i) = l_PreviewResults(l_i).Current
                        Case FunctionSwapPreviewFormula.Recommended
                            l_ReturnArray(l_i) = l_PreviewResults(l_i).Recommended
                        Case FunctionSwapPreviewFormula.Other
                            l_ReturnArray(l_i) = l_PreviewResults(l_i).Other
                        Case Else
                            Throw New ArgumentException("FunctionSwapInPreviewSelection")
                    End Select
                Next l_i

                Return l_ReturnArray
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ' Every error, including the argument checks above, becomes a Nothing return instead
            ' of propagating into the swap-in call.
            Return Nothing
        End Try
    End Function

    ' Post swap-out processing that needs to be done after swap-out is complete
    Private Shared Sub SaveSimulationData()
        ' Writes the current simulation results into each known workbook that has results. Once
        ' the estimated results file reaches the size limit, it saves them to that workbook's
        ' external file instead. Errors are swallowed both per workbook and for the whole method,
        ' so SwapRiskFunctionsOut never sees a failure from here.
        Dim l_InterfaceState As InterfaceState = Nothing
        Dim l_WindowHandle As ISimpleProgressWindow = Nothing
        Dim l_ProgressTitle As String, l_ProgressDetail As String
        Try
            l_ProgressTitle = GetResourceString("ProgressTitle_SaveSimulationData")
            l_ProgressDetail = GetResourceString("ProgressText_SavingSimulationData")
            l_InterfaceState = XLApplication.SetInterfaceState(g_ExcelApplication, l_ProgressDetail, False, False, True, True, True, False)
            l_WindowHandle = g_Context.ShowSimpleProgressWindow(l_ProgressDetail, l_ProgressTitle, Nothing, Nothing, True)

            For Each l_Workbook As RiskWorkbook In g_Context.KnownWorkbooks
                Try
                    l_WindowHandle.ProgressText = GetResourceString("ProgressText_WorkingOnWorkbook", l_Workbook.Workbook.Name)
                    ' Progress is the workbook's position in KnownWorkbooks as a percentage of the
                    ' count; CInt rounds, so position 1 of 4 shows 25.
                    l_WindowHandle.PercentDone = CInt(g_Context.KnownWorkbooks.IndexOf(l_Workbook.Workbook) / g_Context.KnownWorkbooks.Count * 100)
                    ' Exit Sub on cancel still runs the Finally block, which closes the progress
                    ' window and restores the interface state.
                    If l_WindowHandle.Canceled Then Exit Sub
                    ' Store results from this workbook
                    If l_Workbook.HasSimulationResults Then
                        ' 200 MB
                        If g_Context.NativeContext.EstimateResultsFileSize() >= 209715200 Then
                            ' Too much simulation data, save to external file
                            Dim l_Filename As String = l_Workbook.SimulationDataStorageSettings.ExternalFileName
                            ' At or above 200 × 1024 × 1024 = 209,715,200 estimated bytes, the
                            ' results go to the workbook's configured external file name instead
                            ' of into the workbook.
                            RskLib.RSK7_SaveReviewFile(g_Context.HVars, l_Filename)
                            ' Must set simulationResults.HasBeenSavedToExternalFile = True to avoid user being prompted to save to external during post-swapOut .XLA save
                            g_Context.SimulationResults.HasBeenSavedToExternalFile = True
                            ' After the external save the loop ends with Exit For, so no later
                            ' workbook in KnownWorkbooks gets its results written in this pass.
                            Dim l_Message As String = GetResourceString("Message_TooMuchSimulationData", l_Filename)
                            g_Context.DisplayAppMessage(l_Message, False, Nothing)
                            Exit For
                        Else

                            ' Below the size limit the results from g_Simulation are written into
                            ' this workbook; an exception is caught per workbook, so the next one
                            ' is still tried.
                            l_Workbook.SimulationDataWriteToWorkbook(g_Simulation.Results)

                        End If
                    End If
                Catch ex As Exception
                    ' Exceptions in SimulationDataWriteToWorkbook are ignored

                End Try
            Next l_Workbook

        Catch ex As Exception
            ' No place to do much with exceptions at this point

        Finally
            If Not (l_WindowHandle Is Nothing) Then
                l_WindowHandle.Close()
                l_WindowHandle = Nothing
            End If

            If Not (l_InterfaceState Is Nothing) Then l_InterfaceState.Restore(g_ExcelApplication, False)
        End Try
    End Sub
    ''' <summary>
    ''' Generates the swapped outputs, inputs and statistic-function report sheets after a swap-out.
    ''' It produces either one set per swapped-out workbook or one set in a new workbook, then tags
    ''' cell A1 of each generated sheet with SWAP_REPORT_DEFINED_NAME for RemoveSummaryReport.
    ''' Errors, including OperationCanceledException from a cancelled progress window, are rethrown
    ''' to SwapRiskFunctionsOut.
    ''' </summary>
    Private Shared Sub AddSummaryReport(ByVal p_SummaryReportSettings As FunctionSwapSummaryReportSettings)
        Dim l_InterfaceState As InterfaceState = Nothing
        ' Holds whichever report's progress window is open, so Finally can close it if generation
        ' throws or is cancelled. It is set back to Nothing as soon as a report finishes normally.
        Dim l_WindowHandle As ISimpleProgressWindow = Nothing

        Try
            Dim l_ProgressTitle As String = GetResourceString("ProgressTitle_SummarySheets")
            Dim l_ProgressText As String = GetResourceString("ProgressText_AddingSummarySheets")
            l_InterfaceState = XLApplication.SetInterfaceState(g_ExcelApplication, l_ProgressText, False, True, True, True, True, False)

            ' Function to wrap the creation of the Report object and also startup the ProgressDialog
            Dim l_GetNewProgressDialogReport As Func(Of String, Report) = Function(p_ProgressText As String) As Report
                                                                              ' Builds a fresh report per call with Excel output,
                                                                              ' the chosen colour scheme and target-workbook mode,
                                                                              ' and opens its own progress window. ExportAsValue
                                                                              ' is True only for the Plain colour scheme.
                                                                              Dim l_Report As New Report(New DXReportObject)
                                                                              With l_Report
                                                                                  .DevExReport.ReportOutput = ReportDestinationType.Excel
                                                                                  .DevExReport.ReportName = GetResourceString("SummaryReport_Title")
                                                                                  .DevExReport.ColorScheme = p_SummaryReportSettings.ColorScheme
                                                                                  .DevExReport.ReportWhichExcelWorkbook = p_SummaryReportSettings.ReportWhichExcelWorkbook
                                                                                  .DevExReport.ExportAsValue = (.DevExReport.ColorScheme = ReportColorScheme.Plain)
                                                                                  .ProgressDialog = g_Context.ShowSimpleProgressWindow(p_ProgressText, l_ProgressTitle, Nothing, Nothing, True)
                                                                              End With
                                                                              Return l_Report
                                                                          End Function

            ' The three report types, in generation order; the same array later drives the search
            ' for the generated sheets by their localized titles.
            Dim l_Reports() As FunctionSwapReportType = New FunctionSwapReportType() {
                FunctionSwapReportType.SwappedOutputs,
                FunctionSwapReportType.SwappedInputs,
                FunctionSwapReportType.SwappedStatisticFunctions
            }

            Dim l_WorkbooksAdded As New List(Of Excel.Workbook)

            ' Handle report for each workbook
            Select Case p_SummaryReportSettings.ReportWhichExcelWorkbook
                Case ReportExcelWorkbookType.ActiveWorkbook
                    ' Only workbooks in the model scan whose known-workbook entry is SwapOut get a
                    ' report, which relies on UpdateSwapState having already run.
                    For Each l_Workbook As Excel.Workbook In g_Context.ModelScan.Workbooks
                        Dim l_RiskWorkbook As RiskWorkbook = g_Context.KnownWorkbooks.Item(l_Workbook)
                        If Not (l_RiskWorkbook Is Nothing) AndAlso l_RiskWorkbook.FunctionSwapState = FunctionSwapState.SwapOut Then

                            'Activate the workbook; do this to ensure that an individual summary report is placed into the right workbook.
                            l_Workbook.Activate()
                            Dim l_Report As Report = l_GetNewProgressDialogReport(GetResourceString("ProgressText_WorkingOnWorkbook", l_Workbook.Name))
                            l_WindowHandle = l_Report.ProgressDialog
                            ' When the simulation results include this workbook, the report comes
                            ' from the results-summary controller; otherwise it comes from the
                            ' model-list controller.
                            If Not (g_Context.SimulationResults Is Nothing) AndAlso g_Context.SimulationResults.Workbooks.Contains(l_Workbook) Then
                                ResultsSummaryWindowController.GenerateSwapReport(l_Report, l_Reports, l_Workbook.Name)
                            Else
                                ModelListDialogController.GenerateSwapReport(l_Report, l_Reports, l_Workbook.Name)
                            End If

                            ' Cancellation is checked after each report. A cancelled window raises
                            ' OperationCanceledException and leaves l_WindowHandle set, so Finally
                            ' closes it. Otherwise the window is closed here and the workbook is
                            ' remembered for tagging.
                            If l_WindowHandle.Canceled Then
                                Throw New OperationCanceledException
                            Else
                                l_WindowHandle.Close()
                                l_WindowHandle = Nothing
                                l_WorkbooksAdded.Add(l_Workbook)
                            End If
                        End If
                    Next l_Workbook

                ' A single report set goes into a new workbook, and whatever workbook is active
                ' after generation is recorded as the one to tag. Here the results controller is
                ' used whenever any simulation results exist.
                Case ReportExcelWorkbookType.NewWorkbook
                    Dim l_Report As Report = l_GetNewProgressDialogReport(l_ProgressText)
                    l_WindowHandle = l_Report.ProgressDialog
                    If Not (g_Context.SimulationResults Is Nothing) Then
                        ResultsSummaryWindowController.GenerateSwapReport(l_Report, l_Reports, Nothing)
                    Else
                        ModelListDialogController.GenerateSwapReport(l_Report, l_Reports, Nothing)
                    End If

                    If l_WindowHandle.Canceled Then
                        Throw New OperationCanceledException
                    Else
                        l_WindowHandle.Close()
                        l_WindowHandle = Nothing
                        l_WorkbooksAdded.Add(g_Context.ExcelApplication.ActiveWorkbook)
                    End If
                ' Any other target-workbook mode raises NotImplementedException, which reaches the
                ' caller through the rethrow below.
                Case Else
                    Throw New NotImplementedException()
            End Select

            ' Each generated sheet is looked up by the localized title of its report type, and a
            ' missing sheet is skipped. For two workbooks with all three report sheets, six sheets
            ' get the name on their A1 cell.
            For Each l_Workbook In l_WorkbooksAdded
                For Each l_ReportType As FunctionSwapReportType In l_Reports
                    Dim l_SheetTitle As String = Galvator.Risk.Main.EnumText.FunctionSwapReportType(g_Context, l_ReportType)

                    Dim l_Worksheet As Excel.Worksheet = XLWorkbook.Worksheet(l_Workbook, l_SheetTitle)
                    If Not (l_Worksheet Is Nothing) Then
                        Dim l_ReportRange As Excel.Range = CType(l_Worksheet.Cells(1, 1), Excel.Range)
                        ' The name is set through the worksheet. RemoveSummaryReport looks for it
                        ' both at workbook level and on every worksheet, so each tagged sheet can
                        ' be found again.
                        Call XLWorksheet.DefinedNameSetRange(l_Worksheet, SWAP_REPORT_DEFINED_NAME, l_ReportRange, False, True, True)
                    End If

                Next l_ReportType
            Next l_Workbook


        Catch ex As Exception
            Throw ex

        Finally
            If Not (l_WindowHandle Is Nothing) Then
                l_WindowHandle.Close()
                l_WindowHandle = Nothing
            End If

            If Not (l_InterfaceState Is Nothing) Then l_InterfaceState.Restore(g_ExcelApplication, False)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the summary report sheets in every known workbook already marked SwapIn, locating
    ''' them only through SWAP_REPORT_DEFINED_NAME, so sheets without the name are never touched.
    ''' Errors are ignored per workbook and overall, so swap-in carries on even when a sheet cannot
    ''' be deleted.
    ''' </summary>
    Private Shared Sub RemoveSummaryReport()
        Dim l_InterfaceState As InterfaceState = Nothing
        Try
            Dim l_ProgressText As String = GetResourceString("ProgressText_RemovingSummarySheets")
            l_InterfaceState = XLApplication.SetInterfaceState(g_ExcelApplication, l_ProgressText, False, True, True, True, True, False)

            For Each l_RiskWorkbook In g_Context.KnownWorkbooks
                Try
                    Dim l_Workbook As Excel.Workbook = l_RiskWorkbook.Workbook

                    If l_RiskWorkbook.FunctionSwapState = FunctionSwapState.SwapIn Then

                        ' If defined name doesn't point to a worksheet (summary report tab in UI), there's nothing to delete
                        Dim l_RangeOnSheet As Excel.Range = XLWorkbook.DefinedNameGetRange(l_Workbook, SWAP_REPORT_DEFINED_NAME)
                        ' A workbook-level name, when present, points at one report sheet, which
                        ' is deleted by its sheet name.
                        If Not (l_RangeOnSheet Is Nothing) Then XLWorkbook.DeleteWorksheetIfExists(l_Workbook, l_RangeOnSheet.Worksheet.Name)

                        ' Also check other worksheets for the defined name
                        For Each l_Worksheet As Excel.Worksheet In l_Workbook.Worksheets
                            ' Each worksheet is then asked for its own copy of the name, and the
                            ' sheet it points at is deleted.
                            l_RangeOnSheet = XLWorksheet.DefinedNameGetRange(l_Worksheet, SWAP_REPORT_DEFINED_NAME)
                            If Not (l_RangeOnSheet Is Nothing) Then XLWorkbook.DeleteWorksheetIfExists(l_Workbook, l_RangeOnSheet.Worksheet.Name)
                        Next l_Worksheet

                    End If

                Catch ex As Exception
                    ' Ignore exceptions for this workbook

                End Try
            Next l_RiskWorkbook


        Catch ex As Exception
            ' No place to do much with exception

        Finally
            If Not (l_InterfaceState Is Nothing) Then l_InterfaceState.Restore(g_ExcelApplication, False)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a comment to scanned cells in swapped-out workbooks: a graph picture for outputs (and
    ''' inputs, if chosen), or a text summary for statistic functions. It walks the native scan's
    ''' workbooks, worksheets and cells, skipping workbooks that are not open or not SwapOut and
    ''' sheets that SRA claims. Protected sheets are unprotected first, and protection is restored
    ''' once in Finally.
    ''' </summary>
    Private Shared Sub AddThumbnails(ByVal p_ThumbnailSettings As FunctionSwapThumbnailSettings)
        Dim l_InterfaceState As InterfaceState = Nothing
        Dim l_WindowHandle As ISimpleProgressWindow = Nothing
        ' Set when any sheet was unprotected, so that a single RestoreSheetProtection call in
        ' Finally runs whether the loop finished, failed or was cancelled.
        Dim l_UnprotectedAndShouldReprotect As Boolean = False
        Try
            Dim l_ProgressTitle As String = GetResourceString("ProgressTitle_Thumbnails")
            Dim l_ProgressText As String = GetResourceString("ProgressText_AddingThumbnails")
            l_InterfaceState = XLApplication.SetInterfaceState(g_ExcelApplication, l_ProgressText, False, True, True, True, True, False)
            l_WindowHandle = g_Context.ShowSimpleProgressWindow(l_ProgressText, l_ProgressTitle, Nothing, Nothing, True)

            ' Uses the scan that SwapRiskFunctionsOut refreshed before the swap because thumbnails
            ' were requested. Scanned workbooks are matched to open Excel workbooks by name.
            Dim l_FullScan As ScanResults = g_Context.ModelScan.NativeScan
            For l_W As Integer = 0 To l_FullScan.Workbooks.Length - 1
                Dim l_WW As Galvator.DT.Simulation.Excel.Workbook = l_FullScan.Workbooks(l_W)
                Dim l_ExcelWorkbook As Excel.Workbook = XLWorkbook.FromName(g_Context.ExcelApplication, l_WW.Name)
                If Not (l_ExcelWorkbook Is Nothing) Then
                    Dim l_RiskWorkbook As RiskWorkbook = g_Context.KnownWorkbooks.Item(l_ExcelWorkbook)
                    If Not (l_RiskWorkbook Is Nothing) AndAlso l_RiskWorkbook.FunctionSwapState = FunctionSwapState.SwapOut Then

                        For l_WS As Integer = 0 To l_WW.Worksheets.Length - 1
                            Dim l_WSWS As Galvator.DT.Simulation.Excel.Worksheet = l_WW.Worksheets(l_WS)
                            Dim l_CellCount As Integer = l_WSWS.Cells.Length

                            ' Check if Sheet is SRA Model sheet, don't put comments on SRA Model sheets
                            Dim l_ExcelWorksheet As Excel.Worksheet = XLWorksheet.FromName(l_ExcelWorkbook, l_WSWS.Name)
                            ' SRA sheets get no comments. A protected sheet that cannot be
                            ' unprotected is skipped by Continue For, which moves to the next
                            ' worksheet.
                            If (g_SRAMain Is Nothing) OrElse (Not g_SRAMain.CheckIfWorksheetIsSRASheet(l_ExcelWorksheet, True)) Then
                                If l_ExcelWorksheet IsNot Nothing AndAlso l_ExcelWorksheet.ProtectContents Then
                                    If Not g_Context.ProtectedSheetManager.UnprotectSheet(l_ExcelWorksheet, Nothing) Then Continue For
                                    l_UnprotectedAndShouldReprotect = True
                                End If


                                l_WindowHandle.ProgressText = GetResourceString("ProgressText_WorkingOnWorksheet", XLWorksheet.ToDialogDisplayString(l_ExcelWorksheet))

                                ' For each cell, an output graph is tried first, then an input
                                ' graph only when the setting covers inputs, then statistic text.
                                ' The first that succeeds stops the others, so a cell gets at most
                                ' one thumbnail.
                                For l_C As Integer = 0 To l_CellCount - 1
                                    Dim l_NativeCell As Cell = l_WSWS.Cells(l_C)
                                    ' Try Graph for static output
                                    Dim l_CommentSpecified As Boolean = CreateThumbnailComment(l_NativeCell, RiskFunctionType.Output, p_ThumbnailSettings)
                                    ' Try Graph for distributions
                                    If Not l_CommentSpecified Then
                                        If p_ThumbnailSettings.FunctionType = FunctionSwapThumbnailFunctionType.OutputsAndInputs Then
                                            l_CommentSpecified = CreateThumbnailComment(l_NativeCell, RiskFunctionType.Input, p_ThumbnailSettings)
                                        End If
                                    End If
                                    ' Try Stat function
                                    If Not l_CommentSpecified Then l_CommentSpecified = CreateThumbnailComment(l_NativeCell, RiskFunctionType.Statistic, p_ThumbnailSettings)

                                    ' Progress is per worksheet: after cell index 1 of 4 it shows
                                    ' CInt(100 * 2 / 4) = 50. A cancelled window throws
                                    ' OperationCanceledException, which is rethrown to
                                    ' SwapRiskFunctionsOut and ends post-processing.
                                    l_WindowHandle.PercentDone = CInt(100 * (l_C + 1) / l_CellCount)
                                    If l_WindowHandle.Canceled Then Throw New OperationCanceledException
                                Next l_C
                            End If
                            ' End check of SRA Model Sheet
                        Next l_WS
                    End If
                End If
            Next l_W

        Catch ex As Exception
            Throw ex

        Finally
            If Not (l_WindowHandle Is Nothing) Then
                l_WindowHandle.Close()
                l_WindowHandle = Nothing
            End If

            If Not (l_InterfaceState Is Nothing) Then l_InterfaceState.Restore(g_ExcelApplication, False)

            ' Protection is restored after the progress window closes and the interface state is
            ' restored, and only if this run unprotected a sheet.
            If l_UnprotectedAndShouldReprotect Then g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every comment whose shape alternative text starts with the tag prefix written by
    ''' CreateThumbnailComment, on all worksheets of known workbooks marked SwapIn. Protected sheets
    ''' are unprotected first or skipped if that fails, and protection is restored once in Finally.
    ''' Errors are ignored per workbook and overall.
    ''' </summary>
    Private Shared Sub RemoveThumbnails()
        Dim l_InterfaceState As InterfaceState = Nothing
        Dim l_UnprotectedAndShouldReprotect As Boolean = False
        Try
            Dim l_ProgressText As String = GetResourceString("ProgressText_RemovingThumbnails")
            l_InterfaceState = XLApplication.SetInterfaceState(g_ExcelApplication, l_ProgressText, False, True, True, True, True, False)

            For Each l_RiskWorkbook In g_Context.KnownWorkbooks
                Try
                    Dim l_Workbook As Excel.Workbook = l_RiskWorkbook.Workbook
                    If l_RiskWorkbook.FunctionSwapState = FunctionSwapState.SwapIn Then
                        For Each l_Worksheet As Excel.Worksheet In l_Workbook.Worksheets
                            If l_Worksheet.ProtectContents Then
                                If Not g_Context.ProtectedSheetManager.UnprotectSheet(l_Worksheet, Nothing) Then Continue For
                                l_UnprotectedAndShouldReprotect = True
                            End If

                            ' Only comments carrying the tag prefix are deleted; comments without
                            ' it remain.
                            For Each l_Comment As Comment In l_Worksheet.Comments
                                If l_Comment.Shape.AlternativeText.StartsWith("@RISK~") Then l_Comment.Delete()
                            Next l_Comment
                        Next l_Worksheet
                    End If

                Catch ex As Exception
                    ' Ignore exceptions for this workbook

                End Try
            Next l_RiskWorkbook


        Catch ex As Exception
            ' No place to do much with exception

        Finally
            If Not (l_InterfaceState Is Nothing) Then l_InterfaceState.Restore(g_ExcelApplication, False)
            If (l_UnprotectedAndShouldReprotect) Then
                g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Adds one comment to the cell for the given function kind and returns True only when it was
    ''' created. Inputs and outputs get a distribution-graph picture built from the cell's last
    ''' input or output; statistic functions get formatted text. False means nothing applied or
    ''' something failed, since every exception is caught, and the caller then tries the next kind.
    ''' </summary>
    Private Shared Function CreateThumbnailComment(ByVal p_Cell As Cell, ByVal p_FuncType As RiskFunctionType, ByVal p_ThumbnailSettings As FunctionSwapThumbnailSettings) As Boolean
        ' return True if thumbnail comment was created
        If p_FuncType = RiskFunctionType.Input And p_ThumbnailSettings.FunctionType = FunctionSwapThumbnailFunctionType.Outputs Then Return False
        Try
            ' The scanned cell's fully qualified address is resolved to a live range; an
            ' unresolved address means no comment.
            Dim l_ExcelRange As Excel.Range = XLRange.FromFullyQualifiedString(p_Cell.FullyQualifiedAddress, g_ExcelApplication)
            If l_ExcelRange Is Nothing Then Return False

            Select Case p_FuncType
                Case RiskFunctionType.Input, RiskFunctionType.Output
                    Dim l_InputOrOutput As InputOrOutput = Nothing

                    If p_FuncType = RiskFunctionType.Output Then
                        If (p_Cell.Outputs Is Nothing) OrElse (p_Cell.Outputs.Length = 0) Then Return False
                        ' When a cell has several outputs (or inputs), only the last one is
                        ' graphed.
                        l_InputOrOutput = p_Cell.Outputs(p_Cell.Outputs.Length - 1)
                    Else
                        If (p_Cell.Inputs Is Nothing) OrElse (p_Cell.Inputs.Length = 0) Then Return False
                        l_InputOrOutput = p_Cell.Inputs(p_Cell.Inputs.Length - 1)
                    End If

                    ' Need to make a temp file.
                    Dim l_DPI_X As Single, l_DPI_Y As Single
                    Dim l_DPISizeModX As Double, l_DPISizeModY As Double
                    ' Screen DPI from a desktop Graphics scales a 96-DPI base picture. At 144 DPI
                    ' and Medium size, the image is 512 × 1.5 × 1.0 = 768 by 300 × 1.5 = 450
                    ' pixels.
                    Using l_Graphics As Graphics = Drawing.Graphics.FromHwnd(IntPtr.Zero)
                        l_DPI_X = l_Graphics.DpiX
                        l_DPI_Y = l_Graphics.DpiY
                        l_DPISizeModX = l_DPI_X / 96 'Get the scale on the image
                        l_DPISizeModY = l_DPI_Y / 96 'The image is designed for 96 DPI
                    End Using
                    Dim l_GraphSizeModifier As Double
                    ' Large scales the picture by 1.25, Medium by 1.0 and Small by 0.75.
                    Select Case p_ThumbnailSettings.GraphSize
                        Case WindowSize.Large
                            l_GraphSizeModifier = 1.25
                        Case WindowSize.Medium
                            l_GraphSizeModifier = 1.0
                        Case WindowSize.Small
                            l_GraphSizeModifier = 0.75
                    End Select
                    Dim l_ImageWidth As Double = 512 * l_DPISizeModX * l_GraphSizeModifier
                    Dim l_ImageHeight As Double = 300 * l_DPISizeModY * l_GraphSizeModifier
                    Dim l_CommentSize As New Size(CInt(l_ImageWidth), CInt(l_ImageHeight))

                    ' Small thumbnails never include the statistics legend, whatever the setting
                    ' says.
                    Dim l_IncludeLegend As Boolean = (p_ThumbnailSettings.IncludeStatisticsLegend AndAlso (p_ThumbnailSettings.GraphSize <> WindowSize.Small))

                    Dim l_CommentImage As String = GetCommentImageForInputOrOutput(l_InputOrOutput, l_CommentSize, l_IncludeLegend)
                    ' The image helper returns Nothing or a path; File.Exists is False for
                    ' Nothing, so a failed or missing image means no comment is added.
                    If Not File.Exists(l_CommentImage) Then Return False

                    Dim l_CommentShape As Excel.Shape = l_ExcelRange.AddComment().Shape

                    l_CommentShape.Fill.UserPicture(l_CommentImage)

                    ' The tag prefix plus the cell's relative A1 address marks this comment for
                    ' RemoveThumbnails, which deletes by prefix only.
                    l_CommentShape.AlternativeText = "@RISK~" & l_ExcelRange.Address(False, False, XlReferenceStyle.xlA1)
                    ' Pixels are converted to points (72 per inch) with the same DPI, so the size
                    ' in points does not depend on screen DPI. Medium at 144 DPI gives 768 × 72 /
                    ' 144 = 384 by 225 points, the same as at 96 DPI; Large gives 480 by 281.25
                    ' and Small 288 by 168.75.
                    l_CommentShape.Width = l_CommentSize.Width * 72 / l_DPI_X
                    l_CommentShape.Height = l_CommentSize.Height * 72 / l_DPI_Y


                Case RiskFunctionType.Statistic
                    Dim l_StatFunc As Galvator.DT.Simulation.Excel.CellRefFunc = Nothing
                    ' Takes the first of the cell's functions whose token type is a statistic,
                    ' optimizer or theoretical statistic function. If there is none, l_StatFunc
                    ' stays Nothing, GetCommentTextForStatFunction returns Nothing, and no comment
                    ' is made.
                    If (p_Cell.CellRefFuncs Is Nothing) OrElse (p_Cell.CellRefFuncs.Length = 0) Then Return False
                    For l_Function As Integer = 0 To p_Cell.CellRefFuncs.Length - 1
                        Select Case p_Cell.CellRefFuncs(l_Function).TokenType
                            Case ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction,
                                 ParsedExcelFormula.Token.TokenTypes.RiskOptimizer,
                                 ParsedExcelFormula.Token.TokenTypes.RiskTheoStatisticFunction
                                l_StatFunc = p_Cell.CellRefFuncs(l_Function)
                                Exit For
                        End Select
                    Next

                    ' No name or function
                    Dim l_StatName As String = Nothing
                    Dim l_StatFunction As String = Nothing
                    Dim l_Message As String = GetCommentTextForStatFunction(l_StatFunc, l_StatName, l_StatFunction)

                    ' A Nothing or empty message means no comment.
                    If String.IsNullOrEmpty(l_Message) Then Return False

                    ' Create cell comment
                    Dim l_CommentShape As Excel.Shape = l_ExcelRange.AddComment().Shape

                    ' Formatting code for the cell comment ******************************************************

                    Dim l_R As TextFrame = l_CommentShape.TextFrame
                    ' Base formatting for the whole message is 10-point Calibri, not bold, on a
                    ' fill chosen by scheme colour index 1, with the frame sized to fit the text;
                    ' bold spans are applied afterwards.
                    l_R.Characters.Font.Size = 10
                    l_R.Characters.Font.Name = "Calibri"
                    l_R.Characters.Font.Bold = False
                    l_R.Characters.Text = l_Message
                    l_CommentShape.Fill.ForeColor.SchemeColor = 1
                    l_CommentShape.TextFrame.AutoSize = True
                    ' Tagged with the prefix and the statistic's local function text, so
                    ' RemoveThumbnails deletes it at swap-in.
                    l_CommentShape.AlternativeText = "@RISK~" & l_StatFunction

                    ' Change the formatting
                    With l_CommentShape.TextFrame
                        Dim l_TargetString As String = "Target"
                        ' Positions are 1-based InStr results on the message text. The first bold
                        ' span runs from the start through the first line feed, covering the
                        ' header line. The second runs from the start through the first colon
                        ' after that, covering the field-caption line.
                        Dim l_StartPosOfTarget As Integer = InStr(l_Message, vbLf) + 1
                        .Characters(1, InStr(l_Message, vbLf)).Font.Bold = True
                        .Characters(1, InStr(l_StartPosOfTarget, l_Message, ":")).Font.Bold = True

                        ' A line beginning with "Target " is bolded only when one exists; the
                        ' statistic line's "name = " part is then bolded by its position.
                        If InStr(l_Message, vbLf & l_TargetString & " ") > 0 Then
                            .Characters(InStr(l_Message, vbLf & l_TargetString & " "), Len(vbLf & l_TargetString & " ")).Font.Bold = True
                        End If

                        ' Change formatting of statistic line
                        .Characters(InStr(l_Message, vbLf & l_StatName & " = "), Len(vbLf & l_StatName & " = ")).Font.Bold = True

                    End With
                    ' **********************************************
                Case Else
                    ' Only Input, Output and Statistic are handled; anything else throws, and the
                    ' Catch turns that into False.
                    Throw New Exception("FuncType")

            End Select
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Builds the comment text for a statistic-type function and fills p_StatName and p_StatFunc by
    ''' reference, for the caller's bold formatting and comment tag. Returns Nothing for a Nothing
    ''' function, an unsupported token type or any exception, and in those cases the ByRef outputs
    ''' may be left unset.
    ''' </summary>
    Private Shared Function GetCommentTextForStatFunction(ByVal p_CellRefFunc As Galvator.DT.Simulation.Excel.CellRefFunc, ByRef p_StatName As String, ByRef p_StatFunc As String) As String
        If p_CellRefFunc Is Nothing Then Return Nothing
        Try
            Dim l_StatCategoryText As String, l_StatTarget As String
            Dim l_ResultAsString As String

            Select Case p_CellRefFunc.TokenType
                Case Galvator.DT.ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskOptimizer
                    ' Optimizer functions are always described from the scanned model, under the
                    ' simulated optimizer statistic category.
                    Dim l_OptimizerCellRefFunc As New Main.ScannedModelStatFunction(g_Context, Main.StatFunctionCategory.SimulatedOptimizerStatistic, p_CellRefFunc)
                    p_StatName = l_OptimizerCellRefFunc.Name
                    p_StatFunc = l_OptimizerCellRefFunc.LocalFunction
                    l_StatCategoryText = Galvator.Risk.Main.EnumText.StatFunctionCategory(g_Context, l_OptimizerCellRefFunc.Category, True)
                    l_StatTarget = l_OptimizerCellRefFunc.TargetName(True)
                    l_ResultAsString = l_OptimizerCellRefFunc.FormattedValue

                Case Galvator.DT.ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction,
                     Galvator.DT.ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskTheoStatisticFunction
                    ' With simulation results present, the value comes from the run results. The
                    ' simulation index passed is StdRecalcActiveSimulationNumber - 1, so a setting
                    ' of 1 gives index 0. Without results, it comes from the scanned model.
                    If Not (g_Context.SimulationResults Is Nothing) Then
                        ' The function is cast to InputOrOutput to get the Index that links it to
                        ' the run results; a failed cast ends in the Catch and a Nothing return.
                        Dim l_CellRefFunc As New CellRefFuncWithRunResults(g_Context.SimulationResults.NativeResults, DirectCast(p_CellRefFunc, InputOrOutput).Index)

                        Dim l_StatCellRefFunc As Main.SimulatedStatFunction
                        If p_CellRefFunc.TokenType = Galvator.DT.ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction Then
                            l_StatCellRefFunc = New Main.SimulatedStatFunction(g_Context.SimulationResults, StatFunctionCategory.SimResult, l_CellRefFunc, 0, g_Simulation.Settings.StdRecalcActiveSimulationNumber - 1)
                        Else
                            l_StatCellRefFunc = New Main.SimulatedStatFunction(g_Context.SimulationResults, StatFunctionCategory.SimResult, l_CellRefFunc, 0, g_Simulation.Settings.StdRecalcActiveSimulationNumber - 1)
                        End If
                        p_StatName = l_StatCellRefFunc.Name
                        p_StatFunc = l_StatCellRefFunc.LocalFunction
                        l_StatCategoryText = Galvator.Risk.Main.EnumText.StatFunctionCategory(g_Context, l_StatCellRefFunc.Category, True)
                        l_StatTarget = l_StatCellRefFunc.TargetName(True)
                        l_ResultAsString = l_StatCellRefFunc.FormattedValue

                    Else
                        Dim l_StatCellRefFunc As Main.ScannedModelStatFunction
                        If p_CellRefFunc.TokenType = Galvator.DT.ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction Then
                            l_StatCellRefFunc = New Main.ScannedModelStatFunction(g_Context, StatFunctionCategory.SimResult, p_CellRefFunc)
                        Else
                            l_StatCellRefFunc = New Main.ScannedModelStatFunction(g_Context, StatFunctionCategory.SimResult, p_CellRefFunc)
                        End If
                        p_StatName = l_StatCellRefFunc.Name
                        p_StatFunc = l_StatCellRefFunc.LocalFunction
                        l_StatCategoryText = Galvator.Risk.Main.EnumText.StatFunctionCategory(g_Context, l_StatCellRefFunc.Category, True)
                        l_StatTarget = l_StatCellRefFunc.TargetName(True)
                        l_ResultAsString = l_StatCellRefFunc.FormattedValue

                    End If

                Case Else
                    Return Nothing
            End Select

            ' Format slots: {0} newline, {1} category, {2} target, {3} statistic name, {4}
            ' formatted value, {5} the localized Function field caption. The result is a header
            ' line with the category, "caption: target", and "name = value", separated by blank
            ' lines. This is the layout CreateThumbnailComment searches when bolding.
            Return String.Format("@RISK - {1}{0}{0}{5}: {2}{0}{0}{3} = {4}",
                                 System.Environment.NewLine, l_StatCategoryText, l_StatTarget, p_StatName, l_ResultAsString,
                                 RiskTable.FieldCaption(g_Context, Galvator.Risk.Main.RiskFieldCommonType.[Function], Nothing, Nothing, Nothing))

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Renders a graph for an input or output to a PNG in the temp folder and returns its path, or
    ''' Nothing on failure. Simulated results are graphed first. If there are none, or that fails,
    ''' outputs get Nothing, while inputs fall back to a theoretical graph, either time-series or
    ''' single distribution.
    ''' </summary>
    Private Shared Function GetCommentImageForInputOrOutput(ByVal p_InputOutput As InputOrOutput, ByVal p_GraphSize As Size, ByVal p_IncludeStats As Boolean) As String
        Try
            ' Temp Directory
            Dim l_TempFolder As String = Path.GetTempPath 'Set the Temp Workspace.
            Dim l_FileFormat As Galvator.DT.Graphing.ImageFileFormat = Galvator.DT.Graphing.ImageFileFormat.PNG
            Dim l_IsOutput As Boolean = (TypeOf p_InputOutput Is Galvator.DT.Simulation.Output)
            ' The file name depends only on input versus output, so each call overwrites the
            ' previous picture; CreateThumbnailComment loads it into the comment fill before the
            ' next cell. The enum's ToString supplies the extension, giving RiskOutput.PNG or
            ' RiskInput.PNG.
            Dim l_FileName As String = If(l_IsOutput, "RiskOutput", "RiskInput") & "." & l_FileFormat.ToString
            Dim l_Filepath As String = IO.Path.Combine(l_TempFolder, l_FileName)

            If Not (g_Context.SimulationResults Is Nothing) Then
                Try
                    ' Create Image from graph of results
                    Dim l_GraphRefs() As SimulatedResultReference = Nothing
                    If l_IsOutput Then
                        Dim l_ExcelRange As Excel.Range = XLRange.FromFullyQualifiedString(DirectCast(p_InputOutput, Galvator.DT.Simulation.Excel.Output).Cell.FullyQualifiedAddress, g_ExcelApplication)
                        ' The result reference is looked up from the live cell, using
                        ' StdRecalcActiveSimulationNumber - 1 as the simulation index.
                        Dim l_ResultRef As SimulatedResultReference = g_Context.SimulationResults.SimulatedResultReferenceFromCell(l_ExcelRange, SimulatedResultReferenceType.SimulatedOutput, g_Simulation.Settings.StdRecalcActiveSimulationNumber - 1, 0, False).Value
                        l_GraphRefs = New SimulatedResultReference() {l_ResultRef}
                    Else
                        Dim l_ExcelRange As Excel.Range = XLRange.FromFullyQualifiedString(DirectCast(p_InputOutput, Galvator.DT.Simulation.Excel.Input).Cell.FullyQualifiedAddress, g_ExcelApplication)
                        Dim l_ResultRef As SimulatedResultReference = g_Context.SimulationResults.SimulatedResultReferenceFromCell(l_ExcelRange, SimulatedResultReferenceType.SimulatedInput, g_Simulation.Settings.StdRecalcActiveSimulationNumber - 1, 0, False).Value
                        ' Inputs are graphed with two references: the one found for the cell, and
                        ' a second built from its item and simulation indexes.
                        Dim l_ResultRef2 As SimulatedResultReference = New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, l_ResultRef.ItemIndex, l_ResultRef.SimIndex)

                        l_GraphRefs = New SimulatedResultReference() {l_ResultRef, l_ResultRef2}
                    End If

                    ' Using disposes the graph once the image is saved; with p_IncludeStats set,
                    ' the legend shows the stats view.
                    Using l_Graph As Galvator.DT.Graphing.DistributionGraph = Main.Graphs.SimResultDistributionGraph(g_Context, l_GraphRefs, True)
                        If p_IncludeStats Then
                            l_Graph.Legend.InfoPanelActiveView = "StatsLegend"
                        End If
                        l_Graph.SaveImageFile(l_Filepath, l_FileFormat, p_GraphSize.Width, p_GraphSize.Height, False)
                    End Using
                    ' Returning here skips the theoretical fallback; any exception in this block
                    ' falls through to it instead.
                    Return l_Filepath
                Catch ex As Exception
                    ' Do nothing - fall back to theoretical graphs
                End Try
            End If

            ' Outputs have no theoretical graph, so without usable simulated results they get no
            ' picture and therefore no thumbnail.
            If l_IsOutput Then
                ' No theoretical graph available
                Return Nothing
            End If

            ' Try Theoretical Graphs
            Dim l_ModelInput As Main.ModelInput = g_Context.ModelScan.GetModelInput(p_InputOutput.Index)


            ' The model input is found by the function's Index in the scan. Time-series inputs get
            ' a trend graph over all their time periods, where the stats flag only toggles the
            ' legend. Other inputs get a single-distribution graph with the stats legend view.
            If l_ModelInput.IsTimeSeries Then

                ' Create Image from graph of Time series theoretical dists.
                Using l_Graph As Galvator.DT.Graphing.SummaryTrendGraph = Main.Graphs.TheoreticalTimeSeriesGraph(g_Context,
                                                                                                            l_ModelInput,
                                                                                                            l_ModelInput.NumTimePeriods, True, True)

                    l_Graph.Legend.Visible = p_IncludeStats
                    l_Graph.SaveImageFile(l_Filepath, l_FileFormat, p_GraphSize.Width, p_GraphSize.Height, False)

                End Using

            Else
                ' Create Image from graph of theoretical distribution
                Using l_TheoreticalGraph As Galvator.DT.Graphing.DistributionGraph = Main.Graphs.TheoreticalDistributionGraph(
                            g_Context, New Main.ModelInput() {l_ModelInput}, True)

                    If p_IncludeStats Then
                        l_TheoreticalGraph.Legend.InfoPanelActiveView = "StatsLegend"
                    End If

                    l_TheoreticalGraph.SaveImageFile(l_Filepath, l_FileFormat, p_GraphSize.Width, p_GraphSize.Height, False)

                End Using
            End If

            Return l_Filepath

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' Public InterfaceUtil
    Public Shared Sub CheckIfSwapInRequired(ByVal p_Workbook As Main.RiskWorkbook)
        ' Decides for the given workbook whether a swap-in is needed, based on the current
        ' interface mode and the workbook's swap state. It either shows the swap-in dialog, swaps
        ' in silently with no preview, or does nothing. A Nothing workbook is ignored, and errors
        ' are shown, not thrown.
        If p_Workbook Is Nothing Then Exit Sub
        Try
            Dim l_ExcelWorkbook As Excel.Workbook = p_Workbook.Workbook
            Dim l_SwapState As FunctionSwapState = p_Workbook.FunctionSwapState

            ' Do we need to do something special because of a swapped out file?
            Select Case g_ExcelInterface.UIMode

                ' In clean mode, a swapped-out workbook first switches the interface to
                ' functions-removed mode through UpdateInterface, then the swap-in dialog is
                ' shown.
                Case InterfaceMode.Clean

                    If l_SwapState = FunctionSwapState.SwapOut Then
                        UpdateInterface(FunctionSwapState.SwapOut)

                        FunctionSwapInDialogController.Display(CType(Nothing, Form))
                    End If

                ' Here only the dialog is shown; the interface mode is left as it is.
                Case InterfaceMode.ModelFunctionsAreActuallyFunctions

                    If l_SwapState = FunctionSwapState.SwapOut Then
                        FunctionSwapInDialogController.Display(CType(Nothing, Form))
                    End If

                Case InterfaceMode.FunctionsRemoved

                    Dim l_RunSwapInFromVBATrue As Boolean = False

                    Select Case l_SwapState
                        ' A workbook with no swap state is swapped in when it is the only known
                        ' workbook, or when a fresh scan lists it among the model's workbooks.
                        Case FunctionSwapState.None

                            If g_Context.KnownWorkbooks.Count = 1 Then
                                l_RunSwapInFromVBATrue = True

                            Else
                                g_Context.PerformModelScan(False, True, False, False)
                                If g_Context.ModelScan.Workbooks.Contains(l_ExcelWorkbook) Then l_RunSwapInFromVBATrue = True
                            End If

                        ' Swapped-out workbooks open the dialog only when they are the only known
                        ' workbook; with other workbooks open, nothing happens.
                        Case FunctionSwapState.SwapOut, FunctionSwapState.SwappedOutSpreadsheetLevel

                            If g_Context.KnownWorkbooks.Count = 1 Then
                                FunctionSwapInDialogController.Display(CType(Nothing, Form))
                            End If

                        Case FunctionSwapState.SwapIn
                            l_RunSwapInFromVBATrue = True

                    End Select

                    ' The silent swap-in is blocked while any known workbook is still swapped out,
                    ' and a message is shown instead. Otherwise swap-in runs with previews
                    ' switched off.
                    If l_RunSwapInFromVBATrue Then

                        If g_Context.KnownWorkbooks.HasFunctionSwappedOutWorkbook Then
                            g_Context.DisplayAppMessage(GetResourceString("Message_OpenWorkbookWithUnswappedFunctions"), False, Nothing)
                        Else
                            Dim s As New Main.FunctionSwapInSettings(g_Context, False)
                            s.PreviewChanges = FunctionSwapPreviewChanges.None
                            SwapRiskFunctionsIn(s)
                        End If

                    End If

            End Select


        Catch ex As Exception
            g_Context.DisplayAppException(ex, GetResourceString("Message_UnableToCheckIfSwapInIsRequired"), False)

        End Try
    End Sub

    ' Helper function to update the swap state of the RiskWorkbook objects
    Private Shared Sub UpdateSwapState(ByVal p_WBSwapResults() As Tuple(Of String, SwapAttemptResult, String), ByVal p_SwapState As FunctionSwapState)
        ' Sets p_SwapState on each known workbook whose name has a SwappedOk tuple; workbooks with
        ' NothingToDo or ThrewException keep their old state. Matching is by workbook name, an
        ' exception for one workbook only skips that workbook, and a Nothing array changes
        ' nothing.
        If Not (p_WBSwapResults Is Nothing) Then

            ' Update Swap State for WBs swapped
            For Each l_RiskWorkbook As Main.RiskWorkbook In g_Context.KnownWorkbooks
                Try
                    If p_WBSwapResults.Any(Function(x) x.Item1 = l_RiskWorkbook.Workbook.Name AndAlso x.Item2 = SwapAttemptResult.SwappedOk) Then
                        l_RiskWorkbook.FunctionSwapState = p_SwapState
                    End If
                Catch ex As Exception

                End Try
            Next l_RiskWorkbook
        End If
    End Sub
    ''' <summary>
    ''' Switches the interface between its swapped-out and clean modes. Swap-out re-registers
    ''' functions with False, sets functions-removed mode, cleans serialization records and stops
    ''' in-cell error checking. Swap-in re-registers with True, sets clean mode, forces a full
    ''' recalculation of all open workbooks, and restarts error checking. SRA, when loaded, is told
    ''' of either change; any other state does nothing.
    ''' </summary>
    Private Shared Sub UpdateInterface(ByVal p_SwapState As Main.FunctionSwapState)
        Select Case p_SwapState
            Case Main.FunctionSwapState.SwapOut
                ' Do post swap-out processing

                ' Set the simlib running context up for function swapping if needed
                Call RunningExcelSimLibContext.ReregisterFunctionsBasedOnAtRiskSwappedState(False)

                g_ExcelInterface.SetUIMode(InterfaceMode.FunctionsRemoved, False)
                g_Context.KnownWorkbooks.CleanUpSerializationRecords()

                g_ExcelInterface.StopCheckingFunctionErrorsInCell()
                If Not (g_SRAMain Is Nothing) Then _
                    g_SRAMain.PrepareForFunctionSwap(p_SwapState)


            Case Main.FunctionSwapState.SwapIn
                ' Do post swap-in processing

                ' Set the simlib running context up for function swapping if needed
                Call RunningExcelSimLibContext.ReregisterFunctionsBasedOnAtRiskSwappedState(True)

                ' The full recalculation runs after the mode change and before error checking
                ' restarts, so the restored formulas are recomputed first.
                g_ExcelInterface.SetUIMode(InterfaceMode.Clean, True)

                ' Recalc the Excel workbooks
                g_Context.ExcelApplication.CalculateFull()

                g_ExcelInterface.StartCheckingFunctionErrorsInCell()

                ' Update SRA UI
                If Not (g_SRAMain Is Nothing) Then
                    g_SRAMain.PrepareForFunctionSwap(p_SwapState)
                End If

            Case Else
                Return

        End Select
    End Sub

    ' Shorter version of global ResourceString() function
    Private Shared Function GetResourceString(ByVal p_PartialResourceKey As String, Optional ByVal p_SubstitutionArg0 As String = Nothing,
                                              Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing,
                                              Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
        ' Prefixes the key with this class's name, so "Message_UnableToSwapIn" looks up
        ' "FunctionSwapCommands_Message_UnableToSwapIn" among the generated messages, passing up
        ' to four optional substitution arguments.
        Return g_Context.ResourceString(LocalizedStringCategory.wdGeneratedMessages, "FunctionSwapCommands_" & p_PartialResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

End Class
