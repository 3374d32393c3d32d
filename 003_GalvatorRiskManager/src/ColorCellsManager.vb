Imports DT = Galvator.DT
Imports DTCore = Galvator.DT.Core
Imports DTCoreUI = Galvator.DT.CoreUI
Imports DTLicensing = Galvator.DT.Licensing
Imports DTParseExcel = Galvator.DT.ParseExcelFormula
Imports DTReporting = Galvator.DT.Reporting
Imports DTSimulation = Galvator.DT.Simulation
Imports DTTimeSeries = Galvator.DT.TimeSeries
Imports DTXLUtil = Galvator.DT.XLUtil
Imports Microsoft.Office.Interop
Imports System.Drawing
Imports VB = Microsoft.VisualBasic

''' <summary>
''' Manager class that handles enabling and positioning foreground/background colors in cells throughout Excel.
''' It enables/disables the automatic update/delete of colors as the enabled state, color, and position change for
''' RISK and Tools inputs, outputs, statistic, and optimization variables cells.
''' </summary>
''' <remarks>
''' <para>This class will ensure a clean separation between the driver of cell formatting and the display of
''' formatting. It will be mainly driven off of the state in the preferences but will also react to 
''' worksheet change events, workbook open events and save events, ensuring consistent state and proper data in defined names</para>
''' </remarks>
Friend Class ColorCellsManager

#Region " Fields "

    ''' <summary>Enumeration of asynchronous actions the cell color manager will use when the system is free to clean up some changes</summary>
    Private Enum AsyncAction
        None = 0
        WorkbookOpen
        WorkbookSaveCallback
    End Enum

#Region " Constant Definitions "

    ''' <summary>Prefix for the standard SimFormula defined names used for cell formatting (note: subprefixes will be added to Input/Output/Statistic)</summary>
    Private Const STANDARD_PREFIX As String = "RiskColorCells"

    ''' <summary>Defined name that references the function text for sim formula and optimizer</summary>
    Private Const FORMULATEXT_DEFINED_NAME As String = STANDARD_PREFIX & "FormulaText"

    ''' <summary>Defined name that references the location after the Function name</summary>
    Private Const FUNCTIONP1_DEFINED_NAME As String = STANDARD_PREFIX & "FunctionP1"

    ''' <summary>Defined name that references the location of the opening parenthesis after the Function name</summary>
    Private Const FUNCTIONP2_DEFINED_NAME As String = STANDARD_PREFIX & "FunctionP2"

    ''' <summary>Defined name that references the function name portion of a sim formula or optimizer cell</summary>
    Private Const FUNCTIONNAME_DEFINED_NAME As String = STANDARD_PREFIX & "FunctionName"

    ''' <summary>Defined name that references the full function name portion of a sim formula or optimizer cell</summary>
    Private Const FUNCTIONNAMEFULL_DEFINED_NAME As String = STANDARD_PREFIX & "FunctionNameFull"

    ''' <summary>Defined name that references the input list for the RiskSimList style function names</summary>
    Private Const INPUTLIST_DEFINED_NAME As String = STANDARD_PREFIX & "InputList"

    ''' <summary>Defined name that references the first subsection of the input list</summary>
    Private Const INPUTSUBLIST1_DEFINED_NAME As String = STANDARD_PREFIX & "InputSubList1"

    ''' <summary>Defined name that references the second subsection of the input list</summary>
    Private Const INPUTSUBLIST2_DEFINED_NAME As String = STANDARD_PREFIX & "InputSubList2"

    ''' <summary>Defined name that references the output list for the RiskSimList style function names</summary>
    Private Const OUTPUTLIST_DEFINED_NAME As String = STANDARD_PREFIX & "OutputList"

    ''' <summary>Defined name that references the statistic list for the RiskSimList style function names</summary>
    Private Const STATSLIST_DEFINED_NAME As String = STANDARD_PREFIX & "StatsList"

    ''' <summary>Prefix for standard simulation formula names</summary>
    Private Const SIMFORMULA_PREFIX As String = "RiskColorCellsSim"

    ''' <summary>Defined name for inputs color management</summary>
    Private Const INPUT_DEFINED_NAME As String = STANDARD_PREFIX & "SimInput"

    ''' <summary>Defined name for outputs color management</summary>
    Private Const OUTPUT_DEFINED_NAME As String = STANDARD_PREFIX & "SimOutput"

    ''' <summary>Defined name for statistics color management</summary>
    Private Const STATISTICS_DEFINED_NAME As String = STANDARD_PREFIX & "SimStatistics"

    ''' <summary>Defined name for optimization variables color management</summary>
    Private Const OPTIMIZER_DEFINED_NAME As String = STANDARD_PREFIX & "Optimization"

    ''' <summary>Defined name for highlighting of cells management</summary>
    Private Const HIGHLIGHT_DEFINED_NAME As String = STANDARD_PREFIX & "Highlight"

    ''' <summary>Defined names we clean up for legacy RISK versions</summary>
    Private Const LEGACY_INPUT_DEFINED_NAME As String = "RiskIsInput"
    Private Const LEGACY_OUTPUT_DEFINED_NAME As String = "RiskIsOutput"
    Private Const LEGACY_STATISTIC_DEFINED_NAME As String = "RiskIsStatistic"
    Private Const LEGACY_OPTIMIZATION_DEFINED_NAME As String = "RiskIsOptimization"

#End Region

#Region " Local shadows of member settings "

    ''' <summary>Last known 'enabled' state of RISK color cells</summary>
    Private m_Enabled As Boolean

    ''' <summary>Last known 'style' of RISK color cells</summary>
    Private m_Style As Galvator.Risk.Main.CellFormattingStyle

    ''' <summary>Last known output color of RISK color cells</summary>
    Private m_OutputColor As Color

    ''' <summary>Last known input color of RISK color cells</summary>
    Private m_InputColor As Color

    ''' <summary>Last known statistic color of RISK color cells</summary>
    Private m_StatisticColor As Color

    ''' <summary>Last known optimizer variable color of RISK color cells</summary>
    Private m_OptimizerVariableColor As Color

#End Region

#Region " Member fields "

    ''' <summary>Currently highlighted cells</summary>
    Private m_HighlightedCells As Microsoft.Office.Interop.Excel.Range = Nothing

    ''' <summary>Action to be taken asynchronously (or skipped)</summary>
    Private m_AsyncAction As AsyncAction = AsyncAction.None

    ''' <summary>Function swap in progress</summary>
    Private m_FunctionSwapOutInProgress As Boolean = False

    ''' <summary>String service - persisted to eliminate interface chatter while Excel is changing focus</summary>
    Private m_StringServer As DTCore.StringServer

#End Region

#End Region

#Region " Constructor "

    ''' <summary>Constructor</summary>
    ''' <remarks>Initialize the cell manager</remarks>
    Public Sub New()
        ' Startup coloring failures are swallowed so construction always completes. The cache
        ' below is refreshed either way.
        Try
            m_StringServer = Globals.g_Context.CreateStringServer(DTCore.LocalizedStringCategory.DTMisc, "ColorCellsManager")

            'get things up to date on startup
            'the color cells manager will bring things up to date if it needs to be enabled at startup
            If Globals.g_Context.Preferences.CellFormatting.Enabled = True Then TurnColorCellsOn()

        Catch ex As System.Exception
        End Try

        'get up to date with the cached prefererences
        UpdateLastKnownPreferencesState()

        'workaround to enable the fact that Risk 8 scan will cover a protected worksheet where Risk 7.6 raised ProtectedWorksheetException
        Call DTXLUtil.Dtools.RiskCellTokenTestingState(True)
    End Sub

#End Region

#Region " Remaining Methods "

#Region " Handlers for preference changes "

    ''' <summary>
    ''' UpdateInterfaceForPreferenceChanges - updates for preference changes if necessary.
    ''' </summary>
    ''' <param name="p_ForceUpdate"></param>
    ''' <param name="p_IsFunctionSwapOutInProgress"></param>
    ''' <remarks> This method detects if a interface update change is necessary or not 
    ''' and forces an update if required.</remarks>
    Public Sub UpdateInterfaceForPreferenceChanges(Optional ByVal p_ForceUpdate As Boolean = False,
                                                   Optional ByVal p_IsFunctionSwapOutInProgress As Boolean = False)

        ' There is no Catch, so exceptions from TurnColorCellsOn reach the caller. The Finally
        ' clears the swap flag on every exit, including the early return, so the flag only holds
        ' for the length of this call.
        Try
            'return if there isn't a current excel active workbook.
            If DTXLUtil.XLApplication.HasActiveWorkbook(Globals.g_ExcelApplication) = False Then
                Exit Sub
            End If

            'check to see if there is a function swap out in progress.
            'this flag is set before removing and adding the optimization defnames transparently and we should not act on this event
            m_FunctionSwapOutInProgress = p_IsFunctionSwapOutInProgress

            Dim Prefs As Galvator.Risk.Main.CellFormattingPreferences = Globals.g_Context.Preferences.CellFormatting

            'Setting forced updates to false will only update if the preferences have changed
            If Prefs.Enabled = True And (m_Enabled = False OrElse p_ForceUpdate = True) Then
                ' Turning on or off rebuilds with the current colors, so no separate style update
                ' is needed on this path. With p_ForceUpdate, the current state is applied again
                ' even if it has not changed.
                TurnColorCellsOn()
            ElseIf Prefs.Enabled = False And (m_Enabled = True OrElse p_ForceUpdate = True) Then
                TurnColorCellsOff()
            ElseIf m_Style <> Prefs.Style OrElse
              m_OutputColor <> Prefs.OutputColor OrElse
              m_InputColor <> Prefs.InputColor OrElse
              m_StatisticColor <> Prefs.StatisticColor OrElse
              m_OptimizerVariableColor <> Prefs.OptimizerVariableColor Then
                'update the style of any highlighted cells
                UpdateStyles()
            End If
        Finally
            'reset the functions swap out flag
            m_FunctionSwapOutInProgress = False
        End Try

    End Sub

    ''' <summary>
    ''' called from the risk main classes where changes are made to the function or parameter changes. It
    ''' signals that something upstream converted an OptQuantity to/from a numeric constant, changed a
    ''' numeric constant to/from an OptQuantity backed by the numeric constant, or many more possibilities
    ''' </summary>
    ''' <param name="p_Workbook">The workbook that is currently in use</param>
    ''' <remarks>This method does not maintain the 'saved' state of the workbook.  If the workbook is
    ''' saved when we are called, it will not be saved when we return!</remarks>
    Public Sub RISKOptimizerModelDefinitionChanged(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)

        ' Acts only while coloring is on. Only the optimizer rules of p_Workbook are rebuilt;
        ' there is no model rescan here.
        If m_Enabled = True Then

            'ensure we do not attempt to color cells while we are busy changing them!
            Dim IState As DTXLUtil.InterfaceState = DTXLUtil.XLApplication.SetInterfaceState(Globals.g_ExcelApplication, m_StringServer.ResourceString("ExcelStatus_ColoringCells", Nothing, Nothing, Nothing), True, True, True, True, True, False)
            DTXLUtil.Dtools.RiskCellTokenTestingState(False) 'Otherwise permanent error message would occur
            Try

                'first clear existing optimization formatting conditions from the active workbook
                For Each ws As Microsoft.Office.Interop.Excel.Worksheet In p_Workbook.Worksheets
                    ' Removes optimizer rules, plus highlight and legacy rules because that flag
                    ' defaults to True. Sim formula rules stay.
                    Call ClearConditionalFormatsFromWorksheet(ws, False, True)
                Next

                'next find the optimizer decision variables
                'determine the worksheet ranges for Optimizer decision variables
                Dim OptimizerVariableRanges As IEnumerable(Of Microsoft.Office.Interop.Excel.Range) = DetermineRISKOptimizerRanges(p_Workbook)

                'Only make defined names if there actually are
                'RISK Optimizer decision variables
                If OptimizerVariableRanges.Count > 0 Then
                    AddColorCellsDefinedNamesToWorkbook(p_Workbook, False)
                End If
                'add a format condition to each range
                For Each range As Microsoft.Office.Interop.Excel.Range In OptimizerVariableRanges

                    ' Be sure the OPTIMIZER_DEFINED_NAME name remains true (set to 1)
                    AddFormatCondition(range, OPTIMIZER_DEFINED_NAME, Globals.g_Context.Preferences.CellFormatting.Style, Globals.g_Context.Preferences.CellFormatting.OptimizerVariableColor)
                Next

            Catch ex As System.Exception
                'Don't throw since we have no way of knowing about the problems we cause
            Finally
                DTXLUtil.Dtools.RiskCellTokenTestingState(True) 'reset RISK permanent error
                If IState IsNot Nothing Then IState.Restore(Globals.g_ExcelApplication, False)
                'make sure color cells preferences are up to date
                UpdateLastKnownPreferencesState()
            End Try

        End If

    End Sub

#End Region

#Region " Handler for RISK Worksheet Change Events "

    ''' <summary>
    ''' Update the cell coloring decisions when the worksheet changed
    ''' </summary>
    ''' <param name="p_ChangedRange">The range that to check for RISK</param>
    Public Sub HandleWorksheetChange(ByVal p_ChangedRange As Microsoft.Office.Interop.Excel.Range)

        ' Uses the cached state, not the preference, so nothing happens while coloring is off.
        If m_Enabled = True Then
            Dim InnerRange As Microsoft.Office.Interop.Excel.Range
            InnerRange = DTXLUtil.XLRange.Cell(p_ChangedRange, 1) 'Get FIRST cell in case of range with multi-cell merge intersection
            Dim ChangedWorksheet As Microsoft.Office.Interop.Excel.Worksheet = DTXLUtil.XLRange.ParentWorksheet(p_ChangedRange)


            If IsCellFormattingLocked(ChangedWorksheet) = False Then 'cannot format with sheet protected

                'perform sim formula color condition checking if changed cell has formula containing 'Risk' keyword (including RISK and Tools)
                If CBool(InnerRange.HasFormula) AndAlso CStr(InnerRange.Formula).ToUpper.Contains("RISK") Then

                    'Make sure that scanned defined names are present, true and visible
                    AddColorCellsDefinedNamesToWorkbook(DTXLUtil.XLRange.ParentWorkbook(p_ChangedRange), False)

                    'update sim formula conditions with newly changed cell
                    'if for some reason the cell already has a conditional format this method will identify this and NOT add to it
                    If RangeHasSimFormulaFormatConditions(p_ChangedRange) = False Then

                        Dim IState As DTXLUtil.InterfaceState = DTXLUtil.XLApplication.SetInterfaceState(Globals.g_ExcelApplication, "", False, False, True, False, False, False)

                        ' All sim rules on the sheet are rebuilt as one set covering their old
                        ' areas plus the changed range.
                        UpdateSimFormulaConditionsOnWorksheet(ChangedWorksheet, p_ChangedRange)

                        IState.Restore(Globals.g_ExcelApplication, False)
                    End If

                End If

                'perform Risk Optimizer variable color condition checking if still intersects with or has existing Risk Optimizer related format condition
                If RangeHasRiskOptimizerFormatConditions(p_ChangedRange) OrElse
                    RangeIntersectsRiskOptimizerRange(p_ChangedRange) Then

                    ' Rebuilt when the change touches an existing optimizer rule or a decision
                    ' variable cell. Variables that were removed from the list then lose their
                    ' color.
                    UpdateRiskOptimizerFormatConditionsOnWorksheet(ChangedWorksheet)
                End If

            End If

        End If

    End Sub

#End Region

#Region " Handlers for key Excel events "

    ''' <summary>
    ''' Perform color cells update whenever a workbook is opened 
    ''' </summary>
    Public Sub HandleWorkbookOpen()

        ' Checks the preference rather than m_Enabled. The rescan runs later in ColorCellsCallback
        ' and covers all known workbooks, not just the one that was opened.
        If Globals.g_Context.Preferences.CellFormatting.Enabled = True Then
            Globals.g_DebugLog.WriteText("Update Color Cells", False)
            ScheduleAsyncAction(AsyncAction.WorkbookOpen)
        End If

    End Sub

    ''' <summary>
    ''' Perform clean up just before saving. We remove the definednames and restore
    ''' the dirty flag.
    ''' </summary>
    Public Sub HandleSpecialBeforeSaveEvent()
        If m_Enabled = True Then
            Try
                For Each ws As Microsoft.Office.Interop.Excel.Workbook In Globals.g_ExcelApplication.Workbooks
                    Call RemoveDefinedNamesFromWorkbook(ws, True)
                Next
            Catch ex As System.Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' clean up before the save call and schedule the defined names to be added back afterwards.
    ''' </summary>
    Public Sub HandleBeforeSaveEvent(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)

        Try
            ' The names are deleted so the saved file does not carry them, and the saved flag is
            ' preserved so the deletion alone does not mark the workbook dirty. They can only be
            ' re-added after the save, hence the scheduled callback.
            If m_Enabled = True Then

                ' remove the defined names before saving
                RemoveDefinedNamesFromWorkbook(p_Workbook, True)
                ScheduleAsyncAction(AsyncAction.WorkbookSaveCallback)
            End If
        Catch ex As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' HandleProductShutdown - remove the defined names from all open workbooks when the product shuts down.
    ''' </summary>
    Public Sub HandleProductShutdown()

        For Each ws As Microsoft.Office.Interop.Excel.Workbook In Globals.g_ExcelApplication.Workbooks
            Try
                ' Each workbook has its own Try, so a failure on one does not stop the rest. Saved
                ' flags are preserved, so the removal alone leaves no workbook unsaved.
                RemoveDefinedNamesFromWorkbook(ws, True)
            Catch
            End Try
        Next

    End Sub

#Region " Core methods "

    ''' <summary>This is the method that is called when the event handlers schedule a call</summary>
    ''' <remarks>This separate layer is used because you can't trap errors raised from methods called through
    ''' Application.Run() with VBA - you can only trap errors within the method that was called.</remarks>
    Public Sub ColorCellsCallback()

        Select Case m_AsyncAction
            Case AsyncAction.WorkbookOpen
                AsyncCallback_WorkbookOpen()

            Case AsyncAction.WorkbookSaveCallback
                AsyncCallback_WorkbookSave()

            Case AsyncAction.None
                'Do nothing, we just got called redundantly.
            Case Else
        End Select

        ' Cleared after dispatch, so an extra queued callback does nothing.
        m_AsyncAction = AsyncAction.None

    End Sub

    ''' <summary>
    ''' AsyncCallback_WorkbookSave - re-add the color cells defined names to the open workbooks
    ''' in response to the before save event's callback.
    ''' </summary>
    Private Sub AsyncCallback_WorkbookSave()

        Try
            For Each ws As Microsoft.Office.Interop.Excel.Workbook In Globals.g_ExcelApplication.Workbooks
                ' Names are re-added to every open workbook with the saved flag preserved, so a
                ' workbook that was just saved stays marked as saved.
                Call AddColorCellsDefinedNamesToWorkbook(ws, True)
            Next

        Catch ex As System.Exception
        End Try

    End Sub

    ''' <summary>Color cells as a response to a WorkbookOpen.</summary>
    ''' <remarks>This code is called when the asynchronous call fires to color cells due to a WorkbookOpen
    ''' event. It is therefore ASYNCHRONOUS with the Excel WorkbookOpen method.</remarks>
    Public Sub AsyncCallback_WorkbookOpen()

        'find the cells that still require color cells management and manage them
        Try

            TurnColorCellsOn()

        Catch ex As System.Exception
            ' This runs from the idle callback with no caller to report to, so errors are shown
            ' here.
            Globals.g_Context.DisplayAppException(ex, Nothing, False)
        End Try

    End Sub

#End Region

#End Region

    ''' <summary>Call to enqueue an action for the next available idle time</summary>
    ''' <param name="p_Action">The action to be taken during an onIdle event</param>
    Private Sub ScheduleAsyncAction(ByVal p_Action As AsyncAction)

        ' Only one action is held. A second schedule before the idle callback runs replaces the
        ' first: an open followed quickly by a save runs only the save re-add.
        m_AsyncAction = p_Action  'Flag what we will actually do
        Globals.g_Context.CallAsynchronously("RiskColorCellsCallback")

    End Sub

    ''' <summary>
    ''' Are cell formatting operations locked for the specified worksheet?
    ''' </summary>
    ''' <param name="p_Worksheet">Worksheet to validate</param>
    ''' <returns>Determination if the specified worksheet and therefore the cell formatting manager, is locked</returns>
    Private Function IsCellFormattingLocked(ByVal p_Worksheet As Microsoft.Office.Interop.Excel.Worksheet) As Boolean

        ' A protected sheet still counts as unlocked when its protection allows formatting cells.
        Return (DTXLUtil.XLWorksheet.IsProtectedFromChangesViaCode(p_Worksheet) AndAlso Not p_Worksheet.Protection.AllowFormattingCells)

    End Function

#Region " Methods for the Cell Coloring when 'Color Cells' is turned ON "

    ''' <summary>Scan model and color the cells</summary>
    Private Sub TurnColorCellsOn()

        'ensure we do not attempt to color cells while we are busy changing them!
        Dim IState As DTXLUtil.InterfaceState = DTXLUtil.XLApplication.SetInterfaceState(Globals.g_ExcelApplication, m_StringServer.ResourceString("ExcelStatus_ColoringCells", Nothing, Nothing, Nothing), True, True, True, True, True, False)
        DTXLUtil.Dtools.RiskCellTokenTestingState(False) 'Otherwise permanent error message would occur

        'we need a complete rescan of the workbook optimizer variable cells, sim formula cells and all ranges in the model
        Try

            'clear any defined names that we have added to the workbooks
            Call ClearColorCellsInfoFromOpenWorkbooks(True, True)

            'if any of the worksheets are protected then color formatting is not supported
            For Each aRiskWB As Galvator.Risk.Main.RiskWorkbook In Globals.g_Context.KnownWorkbooks
                ' One locked sheet in any known workbook aborts the whole pass. By then the
                ' existing color info has already been cleared, and the Catch below turns the
                ' preference off.
                For Each aWS As Microsoft.Office.Interop.Excel.Worksheet In aRiskWB.Workbook.Worksheets
                    If IsCellFormattingLocked(aWS) Then Throw New DTXLUtil.ProtectedSheetsNotSupportedException
                Next
            Next

            'find simulation formula ranges
            If Not (m_FunctionSwapOutInProgress) Then
                ' Skipped during a swap-out; the scan already held in ModelScan is used as it is.
                Globals.g_Context.PerformModelScan(False, True, False, False) 'Do this here BEFORE SetToken so no permanent errors
            End If

            Dim SimModel As DTSimulation.Excel.ScanResults = Globals.g_Context.ModelScan.NativeScan


            'determine the worksheet ranges for Optimizer decision variables
            Dim OptimizerVariableRanges As IEnumerable(Of Microsoft.Office.Interop.Excel.Range) = DetermineRISKOptimizerRanges()

            'Accumulate count of cells and RiskOptimizer inputs and compare to MaxCount
            Dim MaxCountCtr As Integer = 0

            ' The limit counts scanned cells outside SRA worksheets plus every cell of the
            ' decision variable ranges.
            For bk As Integer = 0 To SimModel.Workbooks.Length - 1
                Dim wb As DTSimulation.Excel.Workbook = SimModel.Workbooks(bk)
                Dim ExcelWB As Microsoft.Office.Interop.Excel.Workbook = DTXLUtil.XLWorkbook.FromName(Globals.g_Context.ExcelApplication, wb.Name)
                For ws As Integer = 0 To wb.Worksheets.Length - 1
                    Dim CurrentScannedWS As DTSimulation.Excel.Worksheet = wb.Worksheets(ws)
                    Dim CurrentWS As Microsoft.Office.Interop.Excel.Worksheet = DTXLUtil.XLWorksheet.FromName(ExcelWB, CurrentScannedWS.Name)
                    If Not (Globals.g_SRAMain IsNot Nothing AndAlso (Globals.g_SRAMain.CheckIfWorksheetIsSRASerializationWS(CurrentWS) Or
                        Globals.g_SRAMain.CheckIfWorksheetIsSRACalculationWS(CurrentWS) Or
                        Globals.g_SRAMain.CheckIfWorksheetIsSRAStatisticsWS(CurrentWS))) Then
                        MaxCountCtr += wb.Worksheets(ws).Cells.Length 'counter must equal and not exceed MaxCount
                    End If
                Next
            Next

            For Each OwdRange As Microsoft.Office.Interop.Excel.Range In OptimizerVariableRanges
                MaxCountCtr += OwdRange.Count 'counter must equal and not exceed MaxCount
            Next

            ' Only exceeding MaxCount cancels; a total equal to it proceeds. For example, MaxCount
            ' 1000 with 900 scanned cells and variables covering 150 cells gives 1050, and the
            ' pass cancels before anything is colored.
            If MaxCountCtr > Globals.g_Context.Preferences.CellFormatting.MaxCount Then
                Dim ReturnMessage As String = m_StringServer.ResourceString("Message_UnableToColorCellsDueToMaxCountExceeded", Nothing, Nothing, Nothing)
                DTXLUtil.XLApplication.SetStatusBar(Globals.g_ExcelApplication, ReturnMessage)
                ' Keeps the message on the status bar after IState is restored.
                IState.ClearStatusBarOnRestore = False
                'Must display msg here since Throw below will not display it
                If m_FunctionSwapOutInProgress = True Then
                    Globals.g_Context.DisplayAppMessage(ReturnMessage, False, Nothing)
                End If
                Throw New System.OperationCanceledException()
            End If

            'Color cells in the scanned worksheets
            For bk As Integer = 0 To SimModel.Workbooks.Length - 1
                Dim wb As DTSimulation.Excel.Workbook = SimModel.Workbooks(bk)
                Dim ExcelWB As Microsoft.Office.Interop.Excel.Workbook = DTXLUtil.XLWorkbook.FromName(Globals.g_Context.ExcelApplication, wb.Name)
                ' A scanned workbook that no longer resolves by name is skipped.
                If ExcelWB IsNot Nothing Then
                    For ws As Integer = 0 To wb.Worksheets.Length - 1
                        Dim ScannedWS As DTSimulation.Excel.Worksheet = wb.Worksheets(ws)
                        AddSimFormulaConditionsToScannedWorksheet(ExcelWB, ScannedWS)
                    Next
                    'Make sure that scanned defined names are present, true and visible
                    AddColorCellsDefinedNamesToWorkbook(ExcelWB, False)
                End If
            Next

            'color mark the optimizer variable ranges
            For Each range As Microsoft.Office.Interop.Excel.Range In OptimizerVariableRanges

                'Make sure that scanned defined names are present, true and visible
                AddColorCellsDefinedNamesToWorkbook(DTXLUtil.XLRange.ParentWorkbook(range), False)

                ' Be sure the OPTIMIZER_DEFINED_NAME name remains true (set to 1 for compatibility with pre-SimFormula RISK versions)
                AddFormatCondition(range, OPTIMIZER_DEFINED_NAME, Globals.g_Context.Preferences.CellFormatting.Style, Globals.g_Context.Preferences.CellFormatting.OptimizerVariableColor)
            Next

        Catch ex As System.OperationCanceledException
            'Restore color cells back to off
            Globals.g_Context.Preferences.CellFormatting.Enabled = False
            ' The preference is set off above before the rethrow. Finally then caches that value,
            ' so m_Enabled ends up False and later events skip coloring until the user enables it
            ' again.
            Throw ex

        Catch csne As DTXLUtil.ProtectedSheetsNotSupportedException
            'Restore color cells back to off
            Globals.g_Context.Preferences.CellFormatting.Enabled = False
            ' UpdateInterfaceForPreferenceChanges has no Catch, so this reaches its caller as a
            ' displayable message.
            Throw New DTCore.PalDisplayableException(m_StringServer.ResourceString("Message_UnableToColorCellsOnProtectedWorksheet", Nothing, Nothing, Nothing))

        Finally
            ' Paired with the False call made before the Try, so it must run on every path out.
            DTXLUtil.Dtools.RiskCellTokenTestingState(True) 'reset RISK permanent error
            If IState IsNot Nothing Then IState.Restore(Globals.g_ExcelApplication, False)
            UpdateLastKnownPreferencesState()
        End Try

    End Sub

#End Region

#Region " Methods for the Cell Coloring when 'Color Cells' is turned OFF "

    ''' <summary>Remove internal cell formatting markup</summary>
    Private Sub TurnColorCellsOff()

        'ensure we do not attempt to color cells while we are busy changing them!
        Dim IState As DTXLUtil.InterfaceState = DTXLUtil.XLApplication.SetInterfaceState(Globals.g_ExcelApplication, m_StringServer.ResourceString("ExcelStatus_RemovingCellColoring", Nothing, Nothing, Nothing), True, True, True, True, True, False)
        DTXLUtil.Dtools.RiskCellTokenTestingState(False) 'Otherwise permanent error message would occur
        Try
            'Remove surgically from open workbooks
            ClearColorCellsInfoFromOpenWorkbooks()
        Finally
            DTXLUtil.Dtools.RiskCellTokenTestingState(True) 'reset RISK permanent error
            If IState IsNot Nothing Then IState.Restore(Globals.g_ExcelApplication, False)
            UpdateLastKnownPreferencesState()
        End Try

    End Sub

    ''' <summary>Remove internally created conditional formatting rules, defined names, and other items from open workbooks.  Surgical removal from Risk Workbooks when color cells turned off.</summary>
    ''' <param name="p_SimFormulaInfo">True to remove SimFormula cell conditional formatting, defined names, etc.</param>
    ''' <param name="p_RiskOptimizerInfo">True to remove RiskOptimizer cell conditional formatting, defined names, etc.</param>
    ''' <remarks></remarks>
    Private Sub ClearColorCellsInfoFromOpenWorkbooks(Optional ByVal p_SimFormulaInfo As Boolean = True, Optional ByVal p_RiskOptimizerInfo As Boolean = True)

        For Each aRiskWB As Galvator.Risk.Main.RiskWorkbook In Globals.g_Context.KnownWorkbooks
            ' Each workbook has its own Try, so one failure does not stop the others.
            Try
                'If function swap is in progress then go through all the known workbooks to clear colour cell formats
                'if function swap not in progress then skip the workbooks whose functions are swapped out
                If m_FunctionSwapOutInProgress = False AndAlso aRiskWB.FunctionSwapState = Galvator.Risk.Main.FunctionSwapState.SwapOut Then
                    Continue For
                End If

                'Locally Delete any Defined Names introduced by ColorCells if applicable
                RemoveDefinedNamesFromWorkbook(aRiskWB.Workbook, False, p_SimFormulaInfo, p_RiskOptimizerInfo, False)

                'Locally delete any Rules introduced by ColorCells if applicable
                For Each aWS As Microsoft.Office.Interop.Excel.Worksheet In aRiskWB.Workbook.Worksheets
                    Call ClearConditionalFormatsFromWorksheet(aWS, p_SimFormulaInfo, p_RiskOptimizerInfo)
                Next
            Catch ex As System.Exception
                'Do not report errors from a single workbook
            End Try

        Next

    End Sub

#End Region

#Region " Methods that are used to modify attributes of already color marked cells "

    ''' <summary>
    ''' Update the style and color of all highlighted cells
    ''' </summary>
    Private Sub UpdateStyles()

        'ensure we do not attempt to color cells while we are busy changing them!
        Dim IState As DTXLUtil.InterfaceState = DTXLUtil.XLApplication.SetInterfaceState(Globals.g_ExcelApplication, m_StringServer.ResourceString("ExcelStatus_UpdatingCellColoring", Nothing, Nothing, Nothing), True, True, True, True, True, False)
        DTXLUtil.Dtools.RiskCellTokenTestingState(False) 'Otherwise permanent error message would occur

        Dim Prefs As Galvator.Risk.Main.CellFormattingPreferences = Globals.g_Context.Preferences.CellFormatting

        'Determine which classes of formatting changed
        Dim bOutInStatColorChanged As Boolean = ((m_Style <> Prefs.Style) OrElse (m_OutputColor <> Prefs.OutputColor) OrElse (m_InputColor <> Prefs.InputColor) OrElse (m_StatisticColor <> Prefs.StatisticColor))
        ' A style change affects both classes; a color change affects only its own class. If only
        ' InputColor changed, the sim rules are rebuilt and the optimizer rules are untouched.
        Dim bOptimizerVariableChanged As Boolean = ((m_Style <> Prefs.Style) OrElse (m_OptimizerVariableColor <> Prefs.OptimizerVariableColor))

        Try
            ' Covers every open workbook, not only the known ones.
            For Each oWorkbook As Microsoft.Office.Interop.Excel.Workbook In Globals.g_ExcelApplication.Workbooks

                'No way to nicely find & remove RiskOptimizer formatting conditions without doing it worksheet-at-a-time.
                'So, we just clear out any existing formatting conditions or RiskOptimizer ranges and rescan ALL worksheets in the workbook.
                For Each oWorksheet As Microsoft.Office.Interop.Excel.Worksheet In oWorkbook.Worksheets

                    If bOutInStatColorChanged Then
                        Call UpdateSimFormulaConditionsOnWorksheet(oWorksheet)
                    End If
                    If bOptimizerVariableChanged Then
                        Call UpdateRiskOptimizerFormatConditionsOnWorksheet(oWorksheet)
                    End If

                Next

            Next

        Finally
            DTXLUtil.Dtools.RiskCellTokenTestingState(True) 'reset RISK permanent error
            If IState IsNot Nothing Then IState.Restore(Globals.g_ExcelApplication, False)
            UpdateLastKnownPreferencesState()
        End Try

    End Sub

    ''' <summary>
    ''' Update our local preferences cache
    ''' </summary>
    Private Sub UpdateLastKnownPreferencesState()

        'caches state so that we can detect changes in state in our callbacks
        Dim ColorCellsPrefs As Galvator.Risk.Main.CellFormattingPreferences = Globals.g_Context.Preferences.CellFormatting
        ' This runs in the Finally of every method that changes coloring. The cache therefore
        ' matches the preferences after each attempt, whether it succeeded or not.
        m_Enabled = ColorCellsPrefs.Enabled
        m_Style = ColorCellsPrefs.Style
        m_OutputColor = ColorCellsPrefs.OutputColor
        m_InputColor = ColorCellsPrefs.InputColor
        m_StatisticColor = ColorCellsPrefs.StatisticColor
        m_OptimizerVariableColor = ColorCellsPrefs.OptimizerVariableColor
        ColorCellsPrefs = Nothing

    End Sub

#End Region

#Region " Methods for highlighting when the Preference option is turned ON "

    ''' <summary>
    ''' Highlight a range of cells
    ''' </summary>
    ''' <param name="p_CellsToHighlight">range of cells to highlight</param>
    Public Sub HighlightCells(ByVal p_CellsToHighlight As Microsoft.Office.Interop.Excel.Range)

        Try
            'Remove current highlights or return if already highlighted
            If p_CellsToHighlight Is Nothing Then
                RemoveCellHighlighting()
                Exit Sub
            ElseIf DTXLUtil.XLRange.Equivalent(p_CellsToHighlight, m_HighlightedCells) Then
                ' The same cells are already highlighted, so the existing rule is kept.
                Exit Sub
            End If

            ' The cursor is saved here and put back after the repaint below.
            Dim CurrentCursor As Microsoft.Office.Interop.Excel.XlMousePointer = Globals.g_ExcelApplication.Cursor
            ' Only one highlight exists at a time, so the previous rule and name are removed
            ' first.
            If m_HighlightedCells IsNot Nothing Then RemoveCellHighlighting()
            Dim ParentWB As Microsoft.Office.Interop.Excel.Workbook = DTXLUtil.XLRange.ParentWorkbook(p_CellsToHighlight)
            Dim ParentWS As Microsoft.Office.Interop.Excel.Worksheet = DTXLUtil.XLRange.ParentWorksheet(p_CellsToHighlight)

            ' This allows us to track which cells are highlighted 
            m_HighlightedCells = p_CellsToHighlight

            AddCellHighlightingDefinedNameToWorkbook(ParentWB)

            ' The highlight style and color are fixed and do not follow the user's preferences.
            AddFormatCondition(p_CellsToHighlight, HIGHLIGHT_DEFINED_NAME, Galvator.Risk.Main.CellFormattingStyle.BackgroundColor, Color.Cornsilk)

            ' Turning ScreenUpdating off and on again forces a repaint. This is skipped when
            ' updating is already off, so that state is kept.
            If Globals.g_ExcelApplication.ScreenUpdating Then  'refreshes cells on screen (e.g., if color has changed)
                Globals.g_ExcelApplication.ScreenUpdating = False
                Globals.g_ExcelApplication.ScreenUpdating = True
            End If
            Globals.g_ExcelApplication.Cursor = CurrentCursor

        Catch ex As System.Exception
        End Try

    End Sub

#End Region

#Region " Methods for highlighting when the Preference option is turned OFF "

    ''' <summary>
    ''' Remove formatting for unhighlighted cells when preference option is turned off
    ''' </summary>
    Public Sub RemoveCellHighlighting()

        'Remove current highlights if any
        If m_HighlightedCells IsNot Nothing Then
            ' m_HighlightedCells is cleared only if the removal succeeds, so after a failure the
            ' next call tries again.
            Try
                Dim ParentWB As Microsoft.Office.Interop.Excel.Workbook = DTXLUtil.XLRange.ParentWorkbook(m_HighlightedCells)
                Dim ParentWS As Microsoft.Office.Interop.Excel.Worksheet = DTXLUtil.XLRange.ParentWorksheet(m_HighlightedCells)

                RemoveCellHighlightingDefinedNameFromWorkbook(ParentWB)
                ' Removes only highlight and legacy rules, on the highlighted sheet only.
                ClearConditionalFormatsFromWorksheet(ParentWS, False, False)
                m_HighlightedCells = Nothing
            Catch ex As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Returns the highlighted cells for the preference. 
    ''' </summary>
    Public ReadOnly Property HighlightedCells() As Microsoft.Office.Interop.Excel.Range
        Get
            Return m_HighlightedCells
        End Get
    End Property

#End Region

#Region " Workbook level initialization and formatting condition "

    ''' <summary>
    ''' Delete colorcells defined names and optionally preserve workbook saved state.
    ''' </summary>
    ''' <param name="p_Workbook">Workbook with defined names to delete if present</param>
    ''' <param name="p_PreserveSavedState">Preserve workbook saved/unsaved state</param>
    ''' <param name="p_SimFormulaNames">True to delete simulation formula related defined names</param>
    ''' <param name="p_RiskOptimizerNames">True to delete RiskOptimizer defined names</param>
    ''' <param name="p_HighlightNames">True to delete highlighting defined names</param>
    Private Sub RemoveDefinedNamesFromWorkbook(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook,
                                               ByVal p_PreserveSavedState As Boolean,
                                               Optional ByVal p_SimFormulaNames As Boolean = True,
                                               Optional ByVal p_RiskOptimizerNames As Boolean = True,
                                               Optional ByVal p_HighlightNames As Boolean = True)

        ' Adding or deleting a defined name marks a workbook as changed. With p_PreserveSavedState
        ' the Saved flag is put back at the end.
        Dim initialSavedState As Boolean = False

        If p_PreserveSavedState Then
            initialSavedState = p_Workbook.Saved
        End If

        'Delete (and NOT create) any needed names.
        If p_SimFormulaNames Then
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, FORMULATEXT_DEFINED_NAME)
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, FUNCTIONP1_DEFINED_NAME)
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, FUNCTIONP2_DEFINED_NAME)
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, FUNCTIONNAME_DEFINED_NAME)
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, FUNCTIONNAMEFULL_DEFINED_NAME)

            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, INPUTLIST_DEFINED_NAME)
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, INPUTSUBLIST1_DEFINED_NAME)
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, INPUTSUBLIST2_DEFINED_NAME)
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, OUTPUTLIST_DEFINED_NAME)
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, STATSLIST_DEFINED_NAME)

            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, INPUT_DEFINED_NAME)
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, OUTPUT_DEFINED_NAME)
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, STATISTICS_DEFINED_NAME)
        End If

        If p_RiskOptimizerNames Then
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, OPTIMIZER_DEFINED_NAME)
        End If

        If p_HighlightNames Then
            DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, HIGHLIGHT_DEFINED_NAME)
        End If

        'Remove the defined names used by version of RISK < 7.5
        DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, LEGACY_INPUT_DEFINED_NAME)
        ' Legacy names are deleted whatever flags are passed.
        DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, LEGACY_OUTPUT_DEFINED_NAME)
        DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, LEGACY_STATISTIC_DEFINED_NAME)
        DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, LEGACY_OPTIMIZATION_DEFINED_NAME)

        If p_PreserveSavedState Then p_Workbook.Saved = initialSavedState

    End Sub

    ''' <summary>
    ''' Ensure colorcells defined names exist in the workbook, creating as necessary, optionally preserving saved state
    ''' </summary>
    ''' <param name="p_Workbook">Workbook to add defined names to if not already present</param>
    ''' <param name="p_PreserveSavedState">Preserve workbook saved/unsaved state</param>
    Private Sub AddColorCellsDefinedNamesToWorkbook(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook,
                                                    ByVal p_PreserveSavedState As Boolean)

        Dim AreDefinedNamesVisible As Boolean = False
        Dim initialSavedState As Boolean = False

        If p_PreserveSavedState Then initialSavedState = p_Workbook.Saved

        If m_FunctionSwapOutInProgress = True Then 'no sim formulas exist in the workbook while functions are swapped out
            'add bool defined names
            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, INPUT_DEFINED_NAME, False)) Then
                ' Constant TRUE names make every rule that uses them match, so the range each rule
                ' sits on decides which cells get colored.
                DTXLUtil.XLWorkbook.DefinedNameSetNumericBoolean(p_Workbook, INPUT_DEFINED_NAME, True, False)
            End If

            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, OUTPUT_DEFINED_NAME, False)) Then
                DTXLUtil.XLWorkbook.DefinedNameSetNumericBoolean(p_Workbook, OUTPUT_DEFINED_NAME, True, False)
            End If

            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, STATISTICS_DEFINED_NAME, False)) Then
                DTXLUtil.XLWorkbook.DefinedNameSetNumericBoolean(p_Workbook, STATISTICS_DEFINED_NAME, True, False)
            End If
        Else
            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, FORMULATEXT_DEFINED_NAME, False)) Then
                DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, FORMULATEXT_DEFINED_NAME, GetFormulaTextLocal(), AreDefinedNamesVisible)
            End If

            'Sim formulas are represented within formulas as if they were functions.  ColorCells classifies input, output, and statistic functions by using lists of functions that cause a hit.
            Dim InputListFormula As String = Globals.g_Context.ExcelLocalization.GetTranslatedFormulaTemplate("Search", """Risk*(""", FORMULATEXT_DEFINED_NAME, "1") & "+4"
            Dim StatListFormula As String = Globals.g_Context.ExcelLocalization.GetTranslatedFormulaTemplate("Search", """(""", FORMULATEXT_DEFINED_NAME, FUNCTIONP1_DEFINED_NAME)
            ' FunctionP1 is where the name after the 'Risk' prefix starts: the position of the
            ' first 'Risk*(' match plus 4, the length of 'Risk'. For =RiskAbc(1,2) the match is at
            ' 2, so FunctionP1 is 6.
            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, FUNCTIONP1_DEFINED_NAME, False)) Then
                DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, FUNCTIONP1_DEFINED_NAME, InputListFormula, AreDefinedNamesVisible)
            End If
            ' FunctionP2 searches for '(' starting at FunctionP1, so it finds the parenthesis that
            ' ends this function name. In the same example it is 9.
            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, FUNCTIONP2_DEFINED_NAME, False)) Then
                DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, FUNCTIONP2_DEFINED_NAME, StatListFormula, AreDefinedNamesVisible)
            End If

            ' Add the MID() statement
            Dim FuncNameFull As String = Globals.g_Context.ExcelLocalization.GetTranslatedFormulaTemplate("Mid", FORMULATEXT_DEFINED_NAME, FUNCTIONP1_DEFINED_NAME,
                                                                                                               FUNCTIONP2_DEFINED_NAME & " - " & FUNCTIONP1_DEFINED_NAME)
            ' FunctionNameFull takes FunctionP2 - FunctionP1 characters starting at FunctionP1: 9
            ' - 6 = 3 characters, giving 'Abc'.
            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, FUNCTIONNAMEFULL_DEFINED_NAME, False)) Then
                DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, FUNCTIONNAMEFULL_DEFINED_NAME, FuncNameFull, AreDefinedNamesVisible)
            End If

            ' Add the MID() statement for the function name
            Dim FuncName As String = Globals.g_Context.ExcelLocalization.GetTranslatedFormulaTemplate("Mid", FUNCTIONNAMEFULL_DEFINED_NAME, "1", GetFunctionNameLengthLocal)
            ' FunctionName keeps only the part of FunctionNameFull before 'Multi', or all of it
            ' when 'Multi' is absent. See GetFunctionNameLengthLocal.
            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, FUNCTIONNAME_DEFINED_NAME, False)) Then
                DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, FUNCTIONNAME_DEFINED_NAME, FuncName, AreDefinedNamesVisible)
            End If

            MakeInputListDefinedNames(p_Workbook, AreDefinedNamesVisible)

            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, OUTPUTLIST_DEFINED_NAME, False)) Then
                ' Outputs are recognized by a single name, so this list is a fixed literal.
                DTXLUtil.XLWorkbook.DefinedNameSetStringValue(p_Workbook, OUTPUTLIST_DEFINED_NAME, "|Output|", AreDefinedNamesVisible)
            End If
            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, STATSLIST_DEFINED_NAME, False)) Then
                DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, STATSLIST_DEFINED_NAME, GetStatListFormula, AreDefinedNamesVisible)
            End If

            ' Add input/output/statistic names from the name lists (if applicable)
            Dim SimInputFormula As String = Globals.g_Context.ExcelLocalization.GetTranslatedFormulaTemplate("SearchFound", """|""&RiskColorCellsFunctionName&""|""", INPUTLIST_DEFINED_NAME)
            ' The name is wrapped in '|' on both sides and each list has the form '|a|b|'. So
            ' 'Abc' matches '|Abc|' but not '|Abcd|'.
            Dim SimOutputFormula As String = Globals.g_Context.ExcelLocalization.GetTranslatedFormulaTemplate("SearchFound", """|""&RiskColorCellsFunctionName&""|""", OUTPUTLIST_DEFINED_NAME)
            Dim SimStatFormula As String = Globals.g_Context.ExcelLocalization.GetTranslatedFormulaTemplate("SearchFound", """|""&RiskColorCellsFunctionName&""|""", STATSLIST_DEFINED_NAME)

            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, INPUT_DEFINED_NAME, False)) Then
                DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, INPUT_DEFINED_NAME, SimInputFormula, AreDefinedNamesVisible)
            End If
            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, OUTPUT_DEFINED_NAME, False)) Then
                DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, OUTPUT_DEFINED_NAME, SimOutputFormula, AreDefinedNamesVisible)
            End If
            If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, STATISTICS_DEFINED_NAME, False)) Then
                DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, STATISTICS_DEFINED_NAME, SimStatFormula, AreDefinedNamesVisible)
            End If
        End If

        'Add Optimizer variable defined names (if applicable)
        'Note that we do a simple test here, saying that if the name exists in the document, that is good enough.  It would be way too wasteful to check each
        'range to see if they have been deleted or changed, and especially to test each cell to see if it is in the range.
        If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, OPTIMIZER_DEFINED_NAME, False)) Then
            ' Be sure the OPTIMIZER_DEFINED_NAME name remains true (set to 1 for compatibility with pre-SimFormula RISK versions)
            DTXLUtil.XLWorkbook.DefinedNameSetNumericBoolean(p_Workbook, OPTIMIZER_DEFINED_NAME, True, False)
        End If

        'register workbooks for the special before save events so the defined names are removed on save
        'In Excel 15+, keep the definednames.
        If Globals.g_Context.ExcelMajorVersion < 15 Then
            Globals.g_Context.RegisterWorkbookToReceiveSpecialBeforeSaveEvents(p_Workbook)
        End If
        If p_PreserveSavedState Then p_Workbook.Saved = initialSavedState

    End Sub

    ''' <summary>
    ''' create defined name representation of lists of functions to count as inputs
    ''' </summary>
    ''' <param name="p_Workbook">workbook to add defined names to if necessary</param>
    ''' <param name="p_MakeNamesVisible">True to make defined names visible in the name box, selectable</param>
    Private Sub MakeInputListDefinedNames(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook, ByVal p_MakeNamesVisible As Boolean)

        Dim InputList As List(Of String) = New List(Of String)
        InputList.AddRange(Galvator.Risk.Main.RiskFunctions.List(Globals.g_Context, Galvator.Risk.Main.RiskFunctions.Category.[Function]))
        InputList.AddRange(Galvator.Risk.Main.RiskFunctions.List(Globals.g_Context, Galvator.Risk.Main.RiskFunctions.Category.HybridSimOutputs))
        InputList.AddRange(Galvator.Risk.Main.RiskFunctions.List(Globals.g_Context, Galvator.Risk.Main.RiskFunctions.Category.Constant))
        InputList.AddRange(Galvator.Risk.Main.RiskFunctions.List(Globals.g_Context, Galvator.Risk.Main.RiskFunctions.Category.StochasticFitting))

        ' Distinct drops names that appear in more than one category, so each is listed once.
        Dim InputNameList As List(Of String) = InputList.Distinct.ToList

        'break the list in two, since a single defined name formula is limited in length

        Dim TotalCount As Integer = InputNameList.Count
        ' Example split: 7 names give HalfCount 3 and CountRemove 4, so list A keeps the first 3
        ' and list B the last 4. With 0 names both halves are empty and each sublist is just '||'.
        Dim HalfCount As Integer = TotalCount \ 2
        Dim CountRemove As Integer = TotalCount - HalfCount


        Dim HalfAList As List(Of String) = InputNameList.ToList
        HalfAList.RemoveRange(HalfCount, CountRemove)

        Dim HalfBList As List(Of String) = InputNameList.ToList
        HalfBList.RemoveRange(0, HalfCount)

        ' Each half carries its own '|' delimiters, so the concatenated InputList has '||' at the
        ' join and every name stays bounded on both sides.
        Dim InputListHalfA As String = (DTXLUtil.FormulaUtil.ConvertStringIntoLocalExcelFormula(Globals.g_Context, "|" & String.Join("|", HalfAList) & "|", True))
        ' These three names are written on every call with no existence check, unlike the names in
        ' AddColorCellsDefinedNamesToWorkbook.
        DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, INPUTSUBLIST1_DEFINED_NAME, InputListHalfA, False)

        Dim InputListHalfB As String = (DTXLUtil.FormulaUtil.ConvertStringIntoLocalExcelFormula(Globals.g_Context, "|" & String.Join("|", HalfBList) & "|", True))
        DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, INPUTSUBLIST2_DEFINED_NAME, InputListHalfB, False)

        ' add the complete list as concatenation
        Dim SimInputFormula As String = Globals.g_Context.ExcelLocalization.GetTranslatedFormulaTemplate("Concatenate", INPUTSUBLIST1_DEFINED_NAME, INPUTSUBLIST2_DEFINED_NAME)

        DTXLUtil.XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, INPUTLIST_DEFINED_NAME, SimInputFormula, False)

    End Sub

    ''' <summary>Localize the FORMULATEXT or GET.CELL function</summary>
    Private Function GetFormulaTextLocal() As String

        ' Static in an instance method keeps one value per instance, so the version choice and
        ' translation run only on the first call.
        Static FormulaTextLocal As String = Nothing

        If FormulaTextLocal Is Nothing Then
            ' FORMULATEXT exists from Excel major version 15. Older versions use the macro
            ' function GET.CELL(6, ...), which also returns a cell's formula text.
            Dim TargetFunctionText = If(
                Globals.g_Context.ExcelMajorVersion >= 15,
                "=FORMULATEXT(INDIRECT(ADDRESS(ROW(), COLUMN())))",
                "=GET.CELL(6,INDIRECT(ADDRESS(ROW(), COLUMN())))")
            FormulaTextLocal = Globals.g_Context.ExcelLocalization.TranslateFormula(TargetFunctionText, DTXLUtil.TranslateFormulaMode.USToLocal)
        End If

        Return FormulaTextLocal

    End Function

    ''' <summary>Localize FunctionNameLength definedname string</summary>
    ''' <remarks>Formerly this was 'LEN(RiskColorCellsFunctionNameFull)'</remarks>
    Private Function GetFunctionNameLengthLocal() As String

        Static FunctionNameLengthLocal As String = Nothing

        If FunctionNameLengthLocal Is Nothing Then
            ' For 'AbcMulti', SEARCH gives 4, so the length is 3 and the name becomes 'Abc'.
            ' Without 'Multi', SEARCH errors and IFERROR falls back to the full length.
            Dim TargetFunctionText = "IFERROR(SEARCH(""Multi"",RiskColorCellsFunctionNameFull)-1,LEN(RiskColorCellsFunctionNameFull))"
            FunctionNameLengthLocal = Globals.g_Context.ExcelLocalization.TranslateFormula(TargetFunctionText, DTXLUtil.TranslateFormulaMode.USToLocal)
        End If

        Return FunctionNameLengthLocal

    End Function

    ''' <summary> create defined name formula for the list of functions to count as statistics </summary>
    Private Function GetStatListFormula() As String

        Dim statsListNames As New List(Of String)
        statsListNames.AddRange(Galvator.Risk.Main.RiskFunctions.List(Globals.g_Context, Galvator.Risk.Main.RiskFunctions.Category.StatisticsSimResult))

        Dim StatListFunctions As String = "|" & String.Join("|", statsListNames) & "|"

        Return DTXLUtil.FormulaUtil.ConvertStringIntoLocalExcelFormula(Globals.g_Context, StatListFunctions, True)

    End Function

    ''' <summary>Build the RiskCellHasTokensFromFormula condition formula for the given token argument</summary>
    Private Function ConstructRiskCellHasTokensFromFormulaFunction(ByVal p_TokenArgText As String) As String

        Dim AntiquatedString As String

        If m_FunctionSwapOutInProgress = True Then 'custom formula function is irrelevant while functions are swapped out
            AntiquatedString = "=TRUE"
        ElseIf Globals.g_Context.ExcelMajorVersion >= 15 Then

            AntiquatedString = "=RiskCellHasTokensFromFormula(" & p_TokenArgText & ", FORMULATEXT(INDIRECT(ADDRESS(ROW(), COLUMN()))))"

        Else

            AntiquatedString = "=RiskCellHasTokensFromFormula(" & p_TokenArgText & ", GET.CELL(6,INDIRECT(ADDRESS(ROW(), COLUMN()))))"

        End If

        Return AntiquatedString

    End Function

    ''' <summary>
    ''' Add the cell highlighting defined name if it doesn't already exist
    ''' </summary>
    ''' <param name="p_Workbook">containing workbook</param>
    Private Sub AddCellHighlightingDefinedNameToWorkbook(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)

        If Not (DTXLUtil.XLWorkbook.DefinedNameExists(p_Workbook, HIGHLIGHT_DEFINED_NAME, False)) Then
            ' Be sure the HIGHLIGHT_DEFINED_NAME name remains true
            DTXLUtil.XLWorkbook.DefinedNameSetNumericBoolean(p_Workbook, HIGHLIGHT_DEFINED_NAME, True, False)
        End If

    End Sub

    ''' <summary>
    ''' Remove the cell highlighting defined name from the workbook
    ''' </summary>
    ''' <param name="p_Workbook">containing workbook</param>
    Private Sub RemoveCellHighlightingDefinedNameFromWorkbook(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)

        DTXLUtil.XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, HIGHLIGHT_DEFINED_NAME)

    End Sub

    ''' <summary>
    ''' Clear any ColorCells condition rules from the specified worksheet
    ''' </summary>
    ''' <param name="p_Worksheet">Worksheet to clear of rules</param>
    ''' <param name="p_ClearSimFormulaFormats">True to clear SimFormula related condtion rules</param>
    ''' <param name="p_ClearRISKOptimizerFormats">True to clear RiskOptimizer condtion rules</param>
    ''' <param name="p_ClearHighlightingFormats">True to clear highlight condtion rules</param>
    Private Sub ClearConditionalFormatsFromWorksheet(ByVal p_Worksheet As Microsoft.Office.Interop.Excel.Worksheet,
                                                     Optional ByVal p_ClearSimFormulaFormats As Boolean = True,
                                                     Optional ByVal p_ClearRISKOptimizerFormats As Boolean = True,
                                                     Optional ByVal p_ClearHighlightingFormats As Boolean = True)

        ' The highlight flag defaults to True, so callers that pass only the first two flags also
        ' remove highlight rules on this sheet.
        Dim InitialCount As Integer = p_Worksheet.Cells.FormatConditions.Count
        Dim InitialActiveSheet As Microsoft.Office.Interop.Excel.Worksheet = CType(Globals.g_ExcelApplication.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

        'Flatten out the interface
        p_Worksheet.Activate()

        'walk through each format conditions and delete the rules that we set
        'walk backwards so that we don't squash the items collection with each
        'deletion
        For Count As Integer = InitialCount To 1 Step -1

            Try
                ' TryCast returns Nothing for data bars, color scales, icon sets and other rule
                ' types, so those rules are left untouched.
                Dim fc As Microsoft.Office.Interop.Excel.FormatCondition = TryCast(p_Worksheet.Cells.FormatConditions(Count), Microsoft.Office.Interop.Excel.FormatCondition)

                If fc IsNot Nothing Then

                    Dim Formula As String = fc.Formula1

                    'if the formula string includes the rule name, delete
                    'if it includes legacy inputs or outputs, get rid of it!
                    Dim HasSimFormulaName As Boolean
                    ' SIMFORMULA_PREFIX is the common start of the SimInput, SimOutput and
                    ' SimStatistics names, so one test catches all three.
                    If p_ClearSimFormulaFormats AndAlso VB.InStr(Formula, SIMFORMULA_PREFIX) > 0 Then
                        HasSimFormulaName = True
                    ElseIf p_ClearRISKOptimizerFormats AndAlso VB.InStr(Formula, OPTIMIZER_DEFINED_NAME) > 0 Then
                        HasSimFormulaName = True
                    Else
                        HasSimFormulaName = p_ClearHighlightingFormats AndAlso VB.InStr(Formula, HIGHLIGHT_DEFINED_NAME) > 0
                    End If

                    ' Rules that mention a legacy name are deleted whatever the flags say.
                    If HasSimFormulaName OrElse
                            VB.InStr(Formula, LEGACY_INPUT_DEFINED_NAME) > 0 OrElse
                            VB.InStr(Formula, LEGACY_OUTPUT_DEFINED_NAME) > 0 OrElse
                            VB.InStr(Formula, LEGACY_STATISTIC_DEFINED_NAME) > 0 OrElse
                            VB.InStr(Formula, LEGACY_OPTIMIZATION_DEFINED_NAME) > 0 Then
                        fc.Delete()
                    End If
                End If


            Catch ex As System.Exception
                'ignore this error:  this means that a custom defined name was used in a condition and we don't want to destroy it
            End Try

        Next

        ' Put back the user's active sheet only if the Activate call above changed it.
        If Not DTXLUtil.XLWorksheet.Equivalent(InitialActiveSheet, p_Worksheet) Then
            InitialActiveSheet.Activate()
        End If

    End Sub

    ''' <summary>
    ''' Add a format condition
    ''' </summary>
    ''' <param name="p_Range">Range to add condition to</param>
    ''' <param name="p_ConditionalExpression">conditional expression (defined name without the '=' sign)</param>
    ''' <param name="p_Style">Style of formatting to apply</param>
    ''' <param name="p_Color">Color to apply</param>
    Private Sub AddFormatCondition(ByVal p_Range As Microsoft.Office.Interop.Excel.Range,
                                   ByVal p_ConditionalExpression As String,
                                   ByVal p_Style As Galvator.Risk.Main.CellFormattingStyle,
                                   ByVal p_Color As System.Drawing.Color)

        ' A Nothing range adds nothing, so callers may pass empty result ranges. Each call appends
        ' a new rule, which is why callers clear old rules first.
        If p_Range IsNot Nothing Then
            ' CAREFUL, use of StringUtil.AddLeadingString is to accommodate the inclusion of '='
            Dim fc As Microsoft.Office.Interop.Excel.FormatCondition = CType(p_Range.FormatConditions.Add(
                                                                       Microsoft.Office.Interop.Excel.XlFormatConditionType.xlExpression,
                                                                       System.Reflection.Missing.Value, DTCore.StringUtil.AddLeadingString(p_ConditionalExpression, "="),
                                                                       System.Reflection.Missing.Value, System.Reflection.Missing.Value,
                                                                       System.Reflection.Missing.Value, System.Reflection.Missing.Value,
                                                                       System.Reflection.Missing.Value), Microsoft.Office.Interop.Excel.FormatCondition)

            Select Case p_Style
                Case Galvator.Risk.Main.CellFormattingStyle.BackgroundColor
                    fc.Interior.Color = p_Color
                    ' The font gets a contrasting color so text stays readable on the fill.
                    fc.Font.Color = DTCore.ColorUtil.TextConstrastColor(p_Color)
                Case Galvator.Risk.Main.CellFormattingStyle.FontColor
                    fc.Font.Color = p_Color
                Case Galvator.Risk.Main.CellFormattingStyle.BorderColor
                    fc.Borders.Color = p_Color
                Case Galvator.Risk.Main.CellFormattingStyle.FontAndBorderColor
                    fc.Borders.Color = p_Color
                    fc.Font.Color = p_Color
                Case Else
                    'do nothing
            End Select

        End If
    End Sub

#Region " Methods used to evaluate and add formats to cells and ranges " 'factored out of TurnColorCellsOn(), which is just too big 

    ''' <summary>
    ''' Given a range of cells, does it already have SimFormula format conditions (owned by this object)
    ''' </summary>
    ''' <param name="p_Range">Range to evaluate</param>
    ''' <returns>True = has SimFormula format conditions already</returns>
    Private Function RangeHasSimFormulaFormatConditions(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As Boolean

        For Each aFCObject As Object In p_Range.FormatConditions
            Dim aFC As Microsoft.Office.Interop.Excel.FormatCondition = TryCast(aFCObject, Microsoft.Office.Interop.Excel.FormatCondition)

            Try
                If VB.InStr(aFC.Formula1, STANDARD_PREFIX) > 0 Then
                    Return True
                End If
            Catch ex As System.Exception
                'Ignore then, we couldn't fix it anyway
            End Try

        Next

        'no match
        Return False

    End Function

    ''' <summary>
    ''' Return whether a given range has RISK Optimizer Variable format conditions
    ''' </summary>
    ''' <param name="p_Range">Range to check</param>
    ''' <returns>True = Range has RISK Optimizer Variable format conditions, False = Range does not have RISK Optimizer Variable format conditions</returns>
    Private Function RangeHasRiskOptimizerFormatConditions(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As Boolean


        For Each aFCObject As Object In p_Range.FormatConditions
            Dim aFC As Microsoft.Office.Interop.Excel.FormatCondition = TryCast(aFCObject, Microsoft.Office.Interop.Excel.FormatCondition)


            Try
                If VB.InStr(aFC.Formula1, OPTIMIZER_DEFINED_NAME) > 0 Then
                    Return True
                End If

            Catch ex As System.Exception
                'Ignore then, we couldn't fix it anyway
            End Try

        Next

        'no match
        Return False

    End Function

    ''' <summary>
    ''' Combine the scanned cells into a range and color them according to input/output/statistic status
    ''' </summary>
    ''' <param name="p_ExcelWorkbook">Excel workbook to scan and modify</param>
    ''' <param name="p_ScannedWS">Scanned Worksheet</param>
    Private Sub AddSimFormulaConditionsToScannedWorksheet(ByVal p_ExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook,
                                                          ByVal p_ScannedWS As DTSimulation.Excel.Worksheet)

        Dim ExcelWS As Microsoft.Office.Interop.Excel.Worksheet = DTXLUtil.XLWorksheet.FromName(p_ExcelWorkbook, p_ScannedWS.Name)

        'If worksheet is an SRA sheet, then no need to add sim formula conditions.
        If Globals.g_SRAMain Is Nothing OrElse Globals.g_SRAMain.CheckIfWorksheetIsSRASheet(ExcelWS, True) = False Then
            ' Normally one rule set covers the union of all scanned cells, and the names decide
            ' per cell which color applies. During a swap-out those names are constant TRUE, so
            ' cells are grouped here from the scan results instead.
            If m_FunctionSwapOutInProgress = False Then

                Dim r As Microsoft.Office.Interop.Excel.Range = Nothing
                For Each c As DTSimulation.Excel.Cell In p_ScannedWS.Cells

                    Dim rr As Microsoft.Office.Interop.Excel.Range = DTXLUtil.XLRange.FromFullyQualifiedString(c.FullyQualifiedAddress, Globals.g_ExcelApplication)

                    'Union is fine since conditional formatting will yield same result for all the cells.
                    r = DTXLUtil.XLRange.Union(r, rr)
                Next

                'return if range is nothing.
                If r Is Nothing Then
                    Exit Sub
                End If

                AddSimFormulaFormatConditions(r)
            Else 'function swap is in progress
                Dim iResults As Microsoft.Office.Interop.Excel.Range = Nothing
                Dim oResults As Microsoft.Office.Interop.Excel.Range = Nothing
                Dim sResults As Microsoft.Office.Interop.Excel.Range = Nothing

                For iCell As Integer = 0 To p_ScannedWS.Cells.Length - 1

                    Dim currentCell As DTSimulation.Excel.Cell = p_ScannedWS.Cells(iCell)

                    Dim currentCellInResults As Microsoft.Office.Interop.Excel.Range = DTXLUtil.XLRange.FromFullyQualifiedString(currentCell.FullyQualifiedAddress, Globals.g_ExcelApplication)

                    If currentCellInResults IsNot Nothing Then

                        If currentCell.Inputs.Length > 0 Then


                            If iResults Is Nothing Then
                                iResults = currentCellInResults
                            Else
                                iResults = Globals.g_ExcelApplication.Union(iResults, currentCellInResults)
                            End If
                        End If

                        If currentCell.Outputs.Length > 0 Then

                            If oResults Is Nothing Then
                                oResults = currentCellInResults
                            Else
                                oResults = Globals.g_ExcelApplication.Union(oResults, currentCellInResults)
                            End If
                        End If

                        For Each rt As DTSimulation.Excel.CellRefFunc In currentCell.CellRefFuncs

                            Select Case rt.TokenType
                                Case DTParseExcel.ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction,
                                     DTParseExcel.ParsedExcelFormula.Token.TokenTypes.Percentile,
                                     DTParseExcel.ParsedExcelFormula.Token.TokenTypes.ArrayFunc

                                    If sResults Is Nothing Then
                                        sResults = currentCellInResults
                                    Else
                                        sResults = Globals.g_ExcelApplication.Union(sResults, currentCellInResults)
                                    End If

                                    ' One stat-like token is enough; stop so the cell is added
                                    ' only once.
                                    Exit For
                            End Select

                        Next
                    End If
                Next

                ' Groups with no cells stay Nothing, and AddFormatCondition skips them.
                AddFormatCondition(iResults, INPUT_DEFINED_NAME, Globals.g_Context.Preferences.CellFormatting.Style, Globals.g_Context.Preferences.CellFormatting.InputColor)
                AddFormatCondition(oResults, OUTPUT_DEFINED_NAME, Globals.g_Context.Preferences.CellFormatting.Style, Globals.g_Context.Preferences.CellFormatting.OutputColor)
                AddFormatCondition(sResults, STATISTICS_DEFINED_NAME, Globals.g_Context.Preferences.CellFormatting.Style, Globals.g_Context.Preferences.CellFormatting.StatisticColor)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Add the SimFormula color codings for the given range
    ''' </summary>
    ''' <param name="p_Range">range to recolor</param>
    Private Sub AddSimFormulaFormatConditions(ByVal p_Range As Microsoft.Office.Interop.Excel.Range)

        Dim prefs As Galvator.Risk.Main.CellFormattingPreferences = Globals.g_Context.Preferences.CellFormatting

        ' We want to add the conditional formatting with highest priority first, so execute this in the order (output,input,statistic)
        AddFormatCondition(p_Range, OUTPUT_DEFINED_NAME, prefs.Style, prefs.OutputColor)
        AddFormatCondition(p_Range, INPUT_DEFINED_NAME, prefs.Style, prefs.InputColor)
        AddFormatCondition(p_Range, STATISTICS_DEFINED_NAME, prefs.Style, prefs.StatisticColor)
        prefs = Nothing

    End Sub

    ''' <summary>
    ''' Update the sim formula conditions color coding in the given worksheet
    ''' </summary>
    ''' <param name="p_Worksheet">Worksheet to eval and update conditional formatting on</param>
    ''' <param name="p_AdditionalRangeToAdd">Optionally add this range and merge it with the formatted ranges</param>
    Private Sub UpdateSimFormulaConditionsOnWorksheet(ByVal p_Worksheet As Microsoft.Office.Interop.Excel.Worksheet,
                                                      Optional ByVal p_AdditionalRangeToAdd As Microsoft.Office.Interop.Excel.Range = Nothing)

        'If worksheet is an SRA sheet, then no need to add sim formula conditions.
        If Globals.g_SRAMain Is Nothing OrElse Globals.g_SRAMain.CheckIfWorksheetIsSRASheet(p_Worksheet, True) = False Then

            ' Accumulate all formatting conditions related to this problem into one range
            Dim formattedAreas As Microsoft.Office.Interop.Excel.Range = Nothing

            ' Collect the ranges of the sim formula related format conditions
            For Each aFCObject As Object In p_Worksheet.Cells.FormatConditions
                Dim aFC As Microsoft.Office.Interop.Excel.FormatCondition = TryCast(aFCObject, Microsoft.Office.Interop.Excel.FormatCondition)

                If aFC IsNot Nothing Then
                    Try
                        If VB.InStr(aFC.Formula1, STANDARD_PREFIX) > 0 Then
                            ' AppliesTo is the area a rule covers. These areas are collected so
                            ' the rules can be rebuilt over their union.
                            Dim r As Microsoft.Office.Interop.Excel.Range = aFC.AppliesTo
                            If formattedAreas Is Nothing Then
                                formattedAreas = r
                            Else
                                formattedAreas = Globals.g_ExcelApplication.Union(formattedAreas, r)
                            End If
                        End If
                    Catch ex As System.Exception
                        'Ignore then, we couldn't fix it anyway
                    End Try
                End If

            Next

            'Combine any and all ranges into formattedAreas upon which we will recreate conditional formatting for its entirety
            If p_AdditionalRangeToAdd IsNot Nothing Then formattedAreas = If(formattedAreas Is Nothing, p_AdditionalRangeToAdd, Globals.g_ExcelApplication.Union(formattedAreas, p_AdditionalRangeToAdd))

            'Remove the sim formula conditions and recreate them for the combined range
            ClearConditionalFormatsFromWorksheet(p_Worksheet, True, False)
            ' Clearing before re-adding leaves exactly one sim rule set on the sheet, so repeated
            ' edits do not pile up rules.
            If formattedAreas IsNot Nothing Then AddSimFormulaFormatConditions(formattedAreas)

        End If

    End Sub

    ''' <summary>
    ''' Update the formatting conditions for Optimizer variable ranges on the given worksheet
    ''' </summary>
    ''' <param name="p_Worksheet">Worksheet to eval and update conditional formatting on</param>
    Private Sub UpdateRiskOptimizerFormatConditionsOnWorksheet(ByVal p_Worksheet As Microsoft.Office.Interop.Excel.Worksheet)

        'If worksheet is an SRA sheet, then we do not need to add the format conditions for those sheets.
        If Globals.g_SRAMain Is Nothing OrElse Globals.g_SRAMain.CheckIfWorksheetIsSRASheet(p_Worksheet, True) = False Then

            ClearConditionalFormatsFromWorksheet(p_Worksheet, False, True)

            'Recreate formatting conditions for the optimizer variable cells on this worksheet
            Dim OptimizerVariableRanges As IEnumerable(Of Microsoft.Office.Interop.Excel.Range) = DetermineRISKOptimizerRanges(p_Worksheet)
            For Each TargetRange As Microsoft.Office.Interop.Excel.Range In OptimizerVariableRanges

                AddFormatCondition(TargetRange, OPTIMIZER_DEFINED_NAME, Globals.g_Context.Preferences.CellFormatting.Style, Globals.g_Context.Preferences.CellFormatting.OptimizerVariableColor)

            Next

        End If

    End Sub

    ''' <summary>
    ''' Determine the worksheet ranges for Optimizer decision variables (optimization variable cells are the only RiskOptimizer feature that has an associated cell formatting color)
    ''' </summary>
    ''' <returns>List of the variable ranges for all known optimized variables (Risk Optimizer DecisionVariables) in all workbooks.</returns>
    Private Function DetermineRISKOptimizerRanges() As IEnumerable(Of Microsoft.Office.Interop.Excel.Range)

        Dim VariableRanges As New List(Of Microsoft.Office.Interop.Excel.Range)

        'walk through any optimization problems
        For Each oWorkbook As Microsoft.Office.Interop.Excel.Workbook In Globals.g_ExcelApplication.Workbooks 'for each open workbook
            ' Each cell in OptimizationAdjustableCellAddresses holds an address as text. It is
            ' parsed in US English form relative to the sheet holding the list, so unqualified
            ' addresses resolve to that sheet.
            Dim OwdR As Microsoft.Office.Interop.Excel.Range = DTXLUtil.XLWorkbook.DefinedNameGetRange(oWorkbook, "OptimizationAdjustableCellAddresses")
            If OwdR IsNot Nothing Then
                Dim ParentWS As Microsoft.Office.Interop.Excel.Worksheet = DTXLUtil.XLRange.ParentWorksheet(OwdR)
                For Each OwdrCell As Microsoft.Office.Interop.Excel.Range In OwdR.Cells 'for each cell in range of cells

                    Dim r As Microsoft.Office.Interop.Excel.Range = DTXLUtil.XLRange.FromUSEnglishString(CStr(OwdrCell.Formula), ParentWS) 'the cell holds the address of the variable cells
                    If r IsNot Nothing Then
                        VariableRanges.Add(r) 'Add each decision variable cell address to the list
                    End If
                Next
            End If
        Next

        Return VariableRanges

    End Function

    ''' <summary>
    ''' DetermineRISKOptimizerRanges for a specific workbook
    ''' </summary>
    ''' <param name="p_Workbook">workbook to scan</param>
    ''' <returns>List of the variable ranges for all known optimized variables (Risk Optimizer DecisionVariables) in the workbook.</returns>
    Private Function DetermineRISKOptimizerRanges(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook) As IEnumerable(Of Microsoft.Office.Interop.Excel.Range)

        Dim VariableRanges As New List(Of Microsoft.Office.Interop.Excel.Range)

        'walk through any optimization problems
        Dim OwdR As Microsoft.Office.Interop.Excel.Range = DTXLUtil.XLWorkbook.DefinedNameGetRange(p_Workbook, "OptimizationAdjustableCellAddresses")
        If OwdR IsNot Nothing Then
            Dim ParentWS As Microsoft.Office.Interop.Excel.Worksheet = DTXLUtil.XLRange.ParentWorksheet(OwdR)
            For Each OwdrCell As Microsoft.Office.Interop.Excel.Range In OwdR.Cells 'for each cell in range of cells
                Dim r As Microsoft.Office.Interop.Excel.Range = DTXLUtil.XLRange.FromUSEnglishString(CStr(OwdrCell.Formula), ParentWS) 'the cell holds the address of the variable cells
                VariableRanges.Add(r) 'Add each decision variable cell address to the list
            Next
        End If

        Return VariableRanges

    End Function

    ''' <summary>
    ''' DetermineRISKOptimizerRanges for a specific worksheet
    ''' </summary>
    ''' <param name="p_Worksheet">worksheet to scan</param>
    ''' <returns>List of the variable ranges for all known optimized variables (Risk Optimizer DecisionVariables) on the worksheet.</returns>
    Private Function DetermineRISKOptimizerRanges(ByVal p_Worksheet As Microsoft.Office.Interop.Excel.Worksheet) As IEnumerable(Of Microsoft.Office.Interop.Excel.Range)

        Dim VariableRanges As New List(Of Microsoft.Office.Interop.Excel.Range)

        'walk through any optimization problems
        Dim OwdR As Microsoft.Office.Interop.Excel.Range = DTXLUtil.XLWorkbook.DefinedNameGetRange(DTXLUtil.XLWorksheet.ParentWorkbook(p_Worksheet), "OptimizationAdjustableCellAddresses")
        If OwdR IsNot Nothing Then
            Dim ParentWS As Microsoft.Office.Interop.Excel.Worksheet = DTXLUtil.XLRange.ParentWorksheet(OwdR)
            For Each OwdrCell As Microsoft.Office.Interop.Excel.Range In OwdR.Cells 'for each cell in range of cells
                Dim r As Microsoft.Office.Interop.Excel.Range = DTXLUtil.XLRange.FromUSEnglishString(CStr(OwdrCell.Formula), ParentWS) 'the cell holds the address of the variable cells
                ' Reads the parent workbook's whole list and keeps only the ranges on this
                ' worksheet.
                If DTXLUtil.XLWorksheet.Equivalent(DTXLUtil.XLRange.ParentWorksheet(r), p_Worksheet) Then
                    VariableRanges.Add(r) 'Add each decision variable cell address to the list
                End If
            Next
        End If

        Return VariableRanges

    End Function

    ''' <summary>
    ''' Determine if the specified range intersects with any RiskOptimizer range
    ''' </summary>
    ''' <param name="p_Range">Range to check for intersection</param>
    ''' <returns>True=intersection; False=no intersection</returns>
    Private Function RangeIntersectsRiskOptimizerRange(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As Boolean

        Dim ParentWS As Microsoft.Office.Interop.Excel.Worksheet = DTXLUtil.XLRange.ParentWorksheet(p_Range)
        ' Only decision variables on the same worksheet can overlap the range.
        Dim ProblemRanges As IEnumerable(Of Microsoft.Office.Interop.Excel.Range) = DetermineRISKOptimizerRanges(ParentWS)
        For Each ProblemRange As Microsoft.Office.Interop.Excel.Range In ProblemRanges
            If DTXLUtil.XLRange.Overlap(p_Range, ProblemRange) Then
                Return True
            End If
        Next

        Return False

    End Function

#End Region

#End Region

#End Region

End Class
