Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.DT.Simulation
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.SRA
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.Core.RskLib
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.XLUtil.Dtools
Imports Exc = Galvator.DT.Native.ExcelNative
Imports Galvator.DT.XLUtil.XLApplication
Imports Galvator.DT.XLUtil.XLRange
Imports Galvator.DT.XLUtil.XLWorkbook
Imports DT = Galvator.DT.Simulation.Excel

Public Class ExcelInterface
	Private m_UIMode As InterfaceMode
	Private m_Ribbon As RiskRibbon			' Create a new Ribbon
	Private m_Notifications As RiskNotificationCollection
	Private m_ContextMenu As RiskContextMenu
	Private m_EventHandler As ExcelEventHandler
	Private m_ColorCellsManager As ColorCellsManager
	Private m_DisableEvents As Boolean
	Private m_BrowseWindowController As BrowseResultsWindowController
	Private m_Windows As AddinWindowManager
	Private m_Hidden As Boolean
	Private m_PreventRecursion As Boolean
	Private m_ExcelStatusChanged As Boolean
	Private m_AllowCheckingFuntionErrorsInCell As Boolean


	Friend Sub New()
		g_DebugLog.WriteText("Initializing Excel Interface", True)
		' Starts Disabled so Update ignores calls until a mode is set.
		m_UIMode = InterfaceMode.Disabled
		g_Context.UIMode = m_UIMode

		m_Ribbon = New RiskRibbon
		m_Notifications = New RiskNotificationCollection(g_Context)
		m_ContextMenu = New RiskContextMenu
		m_EventHandler = New ExcelEventHandler
		m_DisableEvents = False
		m_BrowseWindowController = Nothing
		m_Windows = New AddinWindowManager
		m_Hidden = False
		g_DebugLog.WriteText("Created AddinWindowManager", False)
		DeletePreviousVersionToolbars()
		g_DebugLog.IndentSubtract()
	End Sub

	Friend Sub InitializeColorCellsManager()
		g_DebugLog.WriteText("Initializing Color Cells Manager", False)
		XLApplication.SetStatusBar(g_ExcelApplication, GetResourceString("ExcelStatus_InitializingColorCellsManager"))
		m_ColorCellsManager = New ColorCellsManager
	End Sub

	Private Sub DeletePreviousVersionToolbars()
		'--- Delete previous version toolbars.

		On Error Resume Next
		With g_ExcelApplication
			.CommandBars("@RISK").Delete()
			.CommandBars("@RISK 4.5").Delete()
			.CommandBars("@RISK 4.5 - Expanded").Delete()
			.CommandBars("@RISK International 4.5").Delete()
			.CommandBars("@RISK International 4.5 - Expanded").Delete()
			.CommandBars("@RISK 5.0").Delete()
			.CommandBars("@RISK 5.0").Delete()
			.CommandBars("@RISK 5.0 Simulation Settings").Delete()
			.CommandBars("@RISK 5.5").Delete()
			.CommandBars("@RISK 5.5 Simulation Settings").Delete()
			.CommandBars("@RISK 5.7").Delete()
			.CommandBars("@RISK 5.7 Simulation Settings").Delete()
			.CommandBars("@RISK 6.0").Delete()
			.CommandBars("@RISK 6.0 Simulation Settings").Delete()
			.CommandBars("@RISK 6.1").Delete()
			.CommandBars("@RISK 6.1 Simulation Settings").Delete()
		End With
		g_DebugLog.WriteText("Deleted previous version toolbars.", False)
		' Restores normal error handling for the rest of the method.
		On Error GoTo 0
	End Sub

	Friend Sub Shutdown()
		' Closed is set first so any Update triggered during teardown returns immediately.
		m_UIMode = InterfaceMode.ApplicationTerminating
		g_Context.UIMode = m_UIMode
		If m_EventHandler IsNot Nothing Then
			m_EventHandler.Dispose()
			m_EventHandler = Nothing
		End If
		If m_Ribbon IsNot Nothing Then
			m_Ribbon.Close()
			m_Ribbon = Nothing
		End If
		' Clears any status bar text this class set and stops further checks.
		g_ExcelInterface.StopCheckingFunctionErrorsInCell()
	End Sub

#Region " Subobject Properties "
	Friend ReadOnly Property Ribbon() As RiskRibbon
		Get
			Return m_Ribbon
		End Get
	End Property

	Friend ReadOnly Property Notifications() As RiskNotificationCollection
		Get
			Return m_Notifications
		End Get
	End Property

	Friend ReadOnly Property ContextMenu() As DT.XLUtil.ContextMenuController
		Get
			Return m_ContextMenu
		End Get
	End Property

	Friend ReadOnly Property EventHandler() As ExcelEventHandler
		Get
			Return m_EventHandler
		End Get
	End Property

	Friend ReadOnly Property ColorCellsManager() As ColorCellsManager
		Get
			Return m_ColorCellsManager
		End Get
	End Property

	''' <summary>
	''' Set to TRUE to prevent any Excel event from being processed.
	''' </summary>
	Public Property DisableEvents() As Boolean
		Get
			Return m_DisableEvents
		End Get
		Set(ByVal value As Boolean)
			' Event handling is recomputed only on an actual change.
			If value <> m_DisableEvents Then
				m_DisableEvents = value
				UpdateEventHandling()
			End If
		End Set
	End Property

#End Region

	Friend ReadOnly Property WindowControllers() As AddinWindowManager
		Get
			Return m_Windows
		End Get
	End Property

	Public Property Hidden() As Boolean
		Get
			Return m_Hidden
		End Get
		Set(ByVal value As Boolean)
			If m_Hidden <> value Then
				m_Hidden = value
				' While hidden, Update also skips the notification and ribbon refreshes.
				m_Ribbon.Hidden = value
				Update(True, True)
			End If
		End Set
	End Property

	Public ReadOnly Property UIMode() As InterfaceMode
		Get
			Return m_UIMode
		End Get
	End Property

	Public ReadOnly Property IterationStepMode() As Boolean
		Get
			' True only when results exist and carry an iteration step selection.
			Return (g_Context.SimulationResults Is Nothing = False AndAlso g_Context.SimulationResults.IterationStepSelection Is Nothing = False)
		End Get
	End Property

	Friend Sub SetUIMode(ByVal p_NewMode As InterfaceMode,
	   Optional ByVal p_DoNotRecalculateExcel As Boolean = False)
		g_Context.DebugLog.WriteText("ExcelUI.SetInterfaceMode = " + p_NewMode.ToString())
		' Requesting the current mode is a no-op and does not trigger Update.
		If p_NewMode <> m_UIMode Then
			Dim oldMode As InterfaceMode = m_UIMode
			m_UIMode = p_NewMode
			g_Context.UIMode = p_NewMode
			' Leaving BrowseResults closes the browse window, except when moving to
			' MutedPostSimulationPreResponse, which keeps the controller alive.
			If oldMode = InterfaceMode.BrowsingResults And m_BrowseWindowController IsNot Nothing And p_NewMode <> InterfaceMode.MutedPostSimulationPreResponse Then
				StopBrowsingResultsInternal()
			End If
			Update(False, True, p_DoNotRecalculateExcel)
		End If
	End Sub

	''' <summary>
	''' An opportunity to do some post-simulation activities that are independent of
	''' the Excel event handling and more convenient to do when the system is otherwise idle.
	''' Execution is a bit slower and must be more conservative, but must also be more reactive.
	''' For example, a just-in-time update is okay if it may be slower computationally, but must
	''' be immediate for pie-in-the-sky clicks (e.g. tabs, dialog controls) so that they seems
	''' snappy and natural.
	''' </summary>
	Friend Sub AsynchronousTimerUpdate()
		'--- Check menus
		Select Case m_UIMode
			Case InterfaceMode.Disabled, _
			InterfaceMode.MutedPostSimulationPreResponse, _
			InterfaceMode.ApplicationTerminating
				'--- Do nothing
			Case Else

				' The static is initialized once, on the first call, so the first timed
				' refresh comes at least 2 seconds after that call.
				Static s_LastUpdateTicks As Long = Environment.TickCount
				Dim timeTicks As Long = Environment.TickCount
				Dim ribbonPendingUpdate As Boolean
				' Environment.TickCount wraps to a negative value after about 24.9 days of
				' uptime. If the stored tick is still positive, the difference would stay far
				' below 2000 and updates would stall, so the baseline restarts from the
				' wrapped value.
				If s_LastUpdateTicks > 0 And timeTicks < 0 Then
					s_LastUpdateTicks = timeTicks
				End If
				' Throttles this refresh to at most once every 2000 ms, e.g. calls at ticks
				' 1000, 2500 and 3100 refresh only at 3100.
				If timeTicks - s_LastUpdateTicks >= 2000 Then
					s_LastUpdateTicks = timeTicks
					' Notifications and ribbon are refreshed only while Excel's main window is
					' in the foreground.
					If WindowAPI.GetForegroundWindow() = XLApplication.Hwnd(g_ExcelApplication) Then
						ribbonPendingUpdate = m_Notifications.Update(NotificationCollection.UpdateSource.AsynchronousTimer)
						m_Ribbon.Update(ribbonPendingUpdate)
					End If
				End If
		End Select
	End Sub

	''' <summary>
	''' This function will update menus, handle standard recalculation, update Browse results
	''' windows, and do other updating.
	''' </summary>
	''' <param name="p_UpdateOpenWindows"></param>
	''' <param name="p_IncludeAsyncRibbonRefresh"></param>
	''' <param name="p_DoNotRecalculateExcel"></param>
	''' <remarks></remarks>
	Public Sub Update(Optional ByVal p_UpdateOpenWindows As Boolean = True, Optional p_IncludeAsyncRibbonRefresh As Boolean = True, _
	   Optional ByVal p_DoNotRecalculateExcel As Boolean = False)
		' Update does nothing while Disabled or Closed, which covers construction before
		' SetUIMode and everything after Shutdown.
		If m_UIMode = InterfaceMode.Disabled Or m_UIMode = InterfaceMode.ApplicationTerminating Then
			Return
		End If

		Try
			g_DebugLog.WriteText("ExcelUI.Update: UIMode = " + m_UIMode.ToString(), True)

			UpdateEventHandling()
			Dim needsRecalculate As Boolean = UpdateStandardRecalc()

			'--- Update Conditional Formatting/Color Coding Cells
			If m_ColorCellsManager IsNot Nothing Then
				' The manager stays Nothing until InitializeColorCellsManager runs.
				m_ColorCellsManager.UpdateInterfaceForPreferenceChanges(False, False)
			End If

			'--- Update all open windows in the system, except for the Model Check results selection window
			If p_UpdateOpenWindows Then
				m_Windows.UpdateAll()
			End If

			If m_Hidden = False Then
				' Update notifications
				m_Notifications.Update(NotificationCollection.UpdateSource.ProductUIUpdate)
			End If

			'--- Update all menus / ribbon
			If (m_UIMode <> InterfaceMode.MutedPostSimulationPreResponse) AndAlso (m_Hidden = False) Then
				m_Ribbon.Update(p_IncludeAsyncRibbonRefresh)
			End If

			'note: the step-mode code is handled in UpdateStandardRecalc but the recalcCalcIfNeeded
			'flag in this statement is still necessary.
			If needsRecalculate And p_DoNotRecalculateExcel = False Then
				g_DebugLog.WriteText("About to calculate Excel")
				If IterationStepMode Then
					Application.DoEvents()
					g_ExcelApplication.Calculate()
					Application.DoEvents()
				Else
					g_ExcelApplication.Calculate()
				End If
				g_DebugLog.WriteText("Excel calculation done")
			End If

			' Runs after any calculation so the status bar reflects the recalculated active
			' cell.
			CheckFunctionErrorsInCell(g_ExcelApplication.ActiveCell)

			g_DebugLog.WriteText("Update completed")
		Finally
			g_DebugLog.WriteCloseIndent()
		End Try
	End Sub

	''' <summary>
	''' Update the Standard Recalc behavior. This will reset the configured behavior by making
	''' the appropriate call to Native RISK. It will also indicate if standard Excel recalculation
	''' is needed to bring spreadsheet completely up to date.
	''' </summary>
	''' <returns></returns>
	Private Function UpdateStandardRecalc() As Boolean
		g_DebugLog.WriteText("UpdateStandardRecalc")
		'--- Clear all results if necessary
		Select Case m_UIMode
			Case InterfaceMode.StandardOperation, InterfaceMode.BrowsingResults
				' Only Standard and BrowseResults touch the native recalc settings. Every
				' other mode reports that no recalculation is needed.
				Return If(IterationStepMode, UpdateStandardRecalc_StepMode(), UpdateStandardRecalc_NonStepMode())
			Case Else
				Return False
		End Select
	End Function

	Private Function UpdateStandardRecalc_NonStepMode() As Boolean
		Dim recalcCalcIfNeeded As Boolean = False

		Dim cur As RSK5_NORMAL_EXCEL_RECALC_SETTINGS = RSK5_GetNormalExcelRecalcSettings(g_Context.HVars)
		Dim req As RSK5_NORMAL_EXCEL_RECALC_SETTINGS
		req.UseRandomSamples = CInt(IIf(g_Simulation.Settings.StdRecalcBehavior = StandardRecalcBehavior.RandomValues, 1, 0))
		Select Case g_Simulation.Settings.StdRecalcWithoutRiskStatic
			Case StaticValueType.CurrentValue : req.StaticValuesSamplingType = SamplingTypes.CurrentValue
			Case StaticValueType.DefinedValue : req.StaticValuesSamplingType = SamplingTypes.DefinedValue
			Case StaticValueType.TrueExpectedValue : req.StaticValuesSamplingType = SamplingTypes.TrueExpectedValue
			Case StaticValueType.Percentile : req.StaticValuesSamplingType = SamplingTypes.PDF_P_TO_X
			' An unmapped value throws out of Update. The Finally block there still closes the
			' log indent.
			Case Else : Throw New InvalidOperationException("Unexpected Standard Recalc Mode")
		End Select
		req.Percentile = g_Simulation.Settings.StdRecalcWithoutRiskStaticPercentile

		' Settings are written only when a field differs, so repeated Update calls do not
		' force a recalculation each time.
		If (req.UseRandomSamples <> cur.UseRandomSamples) Or
		   (req.StaticValuesSamplingType <> cur.StaticValuesSamplingType) Or
		   (req.Percentile <> cur.Percentile) Then
			RSK5_SetNormalExcelRecalcSettings(g_Context.HVars, req)
			recalcCalcIfNeeded = True
		End If


		'--- Set Simulation File / iteration
		Dim RealSimNum As Integer = g_Simulation.Settings.StdRecalcActiveSimulationNumber - 1
		Dim EffectiveSimNum As Integer = RiskSetEffectiveSimNum(RealSimNum)
		' A recalculation is flagged only when the returned effective number differs from the
		' requested one.
		If EffectiveSimNum <> RealSimNum Then
			recalcCalcIfNeeded = True
		End If

		Return recalcCalcIfNeeded
	End Function

	Private Function UpdateStandardRecalc_StepMode() As Boolean
		'--- Here we take over the normal excel recalc settings and set them up for
		'--- 1CR/sim mode and use the engines sampling/iteration settings.

		Dim recalcCalcIfNeeded As Boolean = False

		Dim cur As RSK5_NORMAL_EXCEL_RECALC_SETTINGS = RSK5_GetNormalExcelRecalcSettings(g_Context.HVars)
		Dim req As RSK5_NORMAL_EXCEL_RECALC_SETTINGS
		' These are fixed values, so after the first write the comparison below finds no
		' difference and no repeated recalculation is flagged.
		req.UseRandomSamples = 0
		req.StaticValuesSamplingType = SamplingTypes.Noop
		req.Percentile = 0.5

		If (req.UseRandomSamples <> cur.UseRandomSamples) Or
		   (req.StaticValuesSamplingType <> cur.StaticValuesSamplingType) Or
		   (req.Percentile <> cur.Percentile) Then
			RSK5_SetNormalExcelRecalcSettings(g_Context.HVars, req)
			recalcCalcIfNeeded = True
		End If


		'--- Set Simulation File / iteration
		Dim iterSelected As IterationStepSelection
		' Defaults used if the native call does not fill them.
		Dim simSelected As Integer = -1
		Dim iterSelected0 As Integer = -1
		RSK5_GetSamplingIteration(g_Context.HVars, simSelected, iterSelected0)
		iterSelected = g_Simulation.Results.IterationStepSelection

		' The native sampling iteration is reset only when it differs from the selected
		' simulation or iteration.
		If simSelected <> iterSelected.Simulation Or iterSelected0 <> iterSelected.Iteration Then
			RSK5_SetSamplingIteration(g_Context.HVars, iterSelected.Simulation, iterSelected.Iteration)
			recalcCalcIfNeeded = True
		End If

		Return recalcCalcIfNeeded
	End Function

	Private Sub UpdateEventHandling()
		Dim doEnable As Boolean = False

		g_Context.DebugLog.WriteText("UpdateEventHandling", False)
		' DisableEvents forces event handling off regardless of mode.
		If (doEnable Or m_DisableEvents) Then
			doEnable = False
		Else
			Select Case m_UIMode
				Case InterfaceMode.Simulating, InterfaceMode.StandardOperation, InterfaceMode.BrowsingResults, InterfaceMode.TableView
					'--- Responds to SimulationStateChanged = Running or not-running
					doEnable = True
				Case InterfaceMode.MutedPreSimulationPreResponse, InterfaceMode.MutedPostSimulationPreResponse
					'--- Responds to SimulationStateChanged = Running or not-running
					doEnable = False
			End Select
		End If
		' Modes not listed, such as Disabled and Closed, leave events disabled.
		m_EventHandler.Enabled = doEnable
	End Sub

#Region " Browse Results Mode Support "
	''' <summary>
	''' If we are in browse results mode, this returns the controlling object. In normal
	''' mode it contains a value of nothing.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	Friend ReadOnly Property BrowseModeController() As BrowseResultsWindowController
		Get
			Return m_BrowseWindowController
		End Get
	End Property

	Public Sub StartBrowsingResults()
		' Browsing starts only once, and only when results exist.
		If m_BrowseWindowController IsNot Nothing OrElse g_Simulation.Results Is Nothing Then
			Return
		End If
		' At least one output or one input with saved samples is required, otherwise there is
		' nothing to browse.
		If (g_Simulation.Results.NumInputsWithSavedSamples + g_Simulation.Results.NumOutputs) = 0 Then
			Return
		End If

		'--- Select an initial output that is close to the current
		Dim initialResult As SimulatedResult = PreferredInitialBrowseResult(g_ExcelApplication.ActiveCell)
		If initialResult Is Nothing Then
			'--- No close-by result was found
			initialResult = g_Simulation.Results.SimulatedResult(g_Simulation.Results.NumOutputs > 0, 0, 0)
		End If

		'--- Select the initial output cell. Note; this will limit it to waking up the original window
		'--- if it changes. We must disable the change or the activation will happen when it does not need
		'--- to (e.g. we're just calculating)
		Dim rng As Excel.Range = initialResult.ExcelCell
		If rng IsNot Nothing Then
			Dim check As AppEnabledState = g_Context.AppEnabledState

			' Switch to the correct Excel window if necessary
			Dim changedAppEnabledState As Boolean = False
			' The enabled state is temporarily set to Enabled so the selection can switch to
			' another workbook while an add-in window or wizard is open. It is restored right
			' after the selection.
			If Not XLWorkbook.Equivalent(XLRange.ParentWorkbook(rng), g_ExcelApplication.ActiveWorkbook) AndAlso
			   (check = AppEnabledState.WindowOpen Or check = AppEnabledState.WizardOpen) Then
				changedAppEnabledState = True
				g_Context.AppEnabledState = AppEnabledState.FullyEnabled
			End If

			XLRange.SetAsSelection(rng, False)

			If changedAppEnabledState Then g_Context.AppEnabledState = check
		End If

		'--- Create new Browse window
		m_BrowseWindowController = New BrowseResultsWindowController(initialResult, True)
		m_BrowseWindowController.Display(Nothing)
		' In MutedPostSimulationPreResponse the window is shown but the mode is left
		' unchanged.
		If Me.m_UIMode <> InterfaceMode.MutedPostSimulationPreResponse Then
			SetUIMode(InterfaceMode.BrowsingResults)
		End If
	End Sub


	''' <summary>
	''' Typically the output to display is the one closest to the last cell selected.
	''' </summary>
	''' <param name="p_Cell"></param>
	''' <returns></returns>
	Private Function PreferredInitialBrowseResult(ByVal p_Cell As Excel.Range) As SimulatedResult
		Try
			' A result referenced directly by the cell takes precedence over the sheet search.
			Dim resultRef As SimulatedResultReference? = g_Context.SimulationResults.SimulatedResultReferenceFromCell(p_Cell, SimulatedResultReferenceType.Auto, -1, 0, False)
			If resultRef.HasValue Then
				Return g_Context.SimulationResults.SimulatedResult(resultRef.Value, -1)
			End If

			'--- Create an initial browse mode result in the vicinity of the selected cell
			'--- If there is more than one output on the sheet we cannot know which is best
			'--- choose the first.
			Dim allResults As DT.Simulation.Excel.RunResults = g_Context.SimulationResults.NativeResults
			Dim book As DT.Simulation.Excel.Workbook = allResults.Workbooks(XLRange.ParentWorkbook(p_Cell).Name)
			Dim curBookIdx As Integer = book.Index
			Dim curSheetIdx As Integer = book.Worksheets(XLRange.ParentWorksheet(p_Cell).Name).Index
			Dim bestGuessOutputIdx As Integer = -1
			' Returns the first output on the same sheet. Otherwise the last output in the
			' same workbook is kept, e.g. outputs 0 and 2 in this workbook, neither on this
			' sheet, yield output 2.
			For outputIdx As Integer = 0 To g_Context.SimulationResults.NumOutputs - 1
				Dim nativeOutput As DT.Simulation.Excel.OutputWithRunResults = allResults.Outputs(outputIdx)
				If DirectCast(nativeOutput, DT.Simulation.Excel.Output).WorkbookIndex = curBookIdx Then
					bestGuessOutputIdx = outputIdx
					If nativeOutput.WorksheetIndex = curSheetIdx Then
						'--- A better estimate
						Return g_Context.SimulationResults.SimulatedOutputResult(outputIdx, 0)
					End If
				End If
			Next outputIdx

			'--- No output was found on the active sheet - return the last output found in this workbook
			If bestGuessOutputIdx >= 0 Then
				Return g_Context.SimulationResults.SimulatedOutputResult(bestGuessOutputIdx, 0)
			End If

			'--- No initial result
			Return Nothing

		Catch ex As Exception
			'--- Failing to find a close initial result is OK
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Switch back to normal 'Standard mode' window (the normal mode).
	''' ONLY USE THIS FUNCTION FROM OUTSIDE THE UI.ASSEMBLY!
	''' </summary>
	Public Sub StopBrowsingResults(Optional ByVal p_FromWindowCloseEvent As Boolean = False)
		' The controller is cleared first, so SetUIMode below finds no controller and does not
		' try to close the window again.
		StopBrowsingResultsInternal(p_FromWindowCloseEvent)
		If m_UIMode = InterfaceMode.BrowsingResults Then
			g_ExcelInterface.SetUIMode(InterfaceMode.StandardOperation)
		End If
	End Sub

	''' <summary>
	''' Set up the system to support the UIMode, but not changing the ExcelUI.UIMode
	''' itself (use ExcelUI.SetNewMode if you want to do that.)
	''' </summary>
	Private Sub StopBrowsingResultsInternal(Optional ByVal p_FromWindowCloseEvent As Boolean = False)
		If m_BrowseWindowController IsNot Nothing Then
			' When called from the window's own close event, the window is already closing, so
			' CloseWindow is skipped.
			If p_FromWindowCloseEvent = False Then
				m_BrowseWindowController.CloseWindow()
			End If
			m_BrowseWindowController = Nothing
		End If
		' ... no changes required for other modes
	End Sub

	Friend Sub ChangeBrowseController(ByVal p_NewBrowseWindowController As BrowseResultsWindowController)
		' Passing the current controller is a no-op.
		If p_NewBrowseWindowController Is m_BrowseWindowController Then Return
		If p_NewBrowseWindowController Is Nothing Then
			If m_BrowseWindowController IsNot Nothing Then
				' The old controller's flag is cleared before replacement, so at most one
				' controller is marked as the browse mode controller.
				m_BrowseWindowController.BrowseModeController = False
				m_BrowseWindowController = Nothing
				g_ExcelInterface.SetUIMode(InterfaceMode.StandardOperation)
			End If
		Else
			If m_BrowseWindowController IsNot Nothing Then
				m_BrowseWindowController.BrowseModeController = False
			End If
			p_NewBrowseWindowController.BrowseModeController = True
			m_BrowseWindowController = p_NewBrowseWindowController
			g_ExcelInterface.SetUIMode(InterfaceMode.BrowsingResults)
		End If
	End Sub

#End Region ' Browse Results Mode Support

#Region " Handling Global Excel Events "

	Friend Sub ProcessSelectionChange(ByVal p_Cell As Excel.Range)
		Select Case UIMode
			Case InterfaceMode.StandardOperation

				'--- Update window windows
				If g_SRAMain IsNot Nothing Then g_SRAMain.ExcelSelectionChanged(p_Cell)
				CheckFunctionErrorsInCell(p_Cell)

			Case InterfaceMode.BrowsingResults
				'--- Update browse results window
				If m_BrowseWindowController IsNot Nothing Then m_BrowseWindowController.BrowseModeSelectedCellChanged(p_Cell)

				'--- Update window windows
				If g_SRAMain IsNot Nothing Then g_SRAMain.ExcelSelectionChanged(p_Cell)
				CheckFunctionErrorsInCell(p_Cell)

		End Select
	End Sub

	Friend Sub ProcessCellChange(ByVal p_Cell As Excel.Range)
		Select Case UIMode
			Case InterfaceMode.StandardOperation
				CheckFunctionErrorsInCell(p_Cell)
				UpdateSRATemplateCells(p_Cell)
			Case InterfaceMode.BrowsingResults
				CheckFunctionErrorsInCell(p_Cell)
				UpdateSRATemplateCells(p_Cell)
		End Select
	End Sub
#End Region

#Region " Function Errors in Cell "

	Public ReadOnly Property AllowCheckingFuntionErrorsInCell() As Boolean
		Get
			Return m_AllowCheckingFuntionErrorsInCell
		End Get
	End Property

	Public Sub StartCheckingFunctionErrorsInCell()
		'Get the registry key value 
		Dim PreferencesRegKey As String = ((g_Context.SettingDefaults.RegistryPersistencePath(False)))
		' The setting is read from the registry each time checking is started.
		m_AllowCheckingFuntionErrorsInCell = RegistryUtil.ReadValue(PreferencesRegKey, "AllowCheckingFunctionErrorsInCell", True)
		If m_AllowCheckingFuntionErrorsInCell Then
			CheckFunctionErrorsInCell(g_ExcelApplication.ActiveCell)
		End If

	End Sub
	Public Sub StopCheckingFunctionErrorsInCell()
		' The status bar is cleared only if this class wrote to it, so text set elsewhere is
		' kept.
		If m_ExcelStatusChanged Then
			ClearStatusBar(g_ExcelApplication)
		End If
		m_ExcelStatusChanged = False
		m_AllowCheckingFuntionErrorsInCell = False
	End Sub

	Private Sub CheckFunctionErrorsInCell(ByVal p_Cell As Excel.Range)
		' m_PreventRecursion is shared with UpdateSRATemplateCells. While either one is
		' running, the other returns immediately.
		If m_PreventRecursion Or Not AllowCheckingFuntionErrorsInCell Then
			Return
		End If

		'--- Only proceed if the active cell matches the passed in cell.
		'--- This is a safety feature to avoid trying to overwrite status bar text while Excel is recalculating
		'--- Offsetting references may look into this cell during recalculation and we reject them when we get far
		'--- enough to detect it.
		If Not XLRange.Equivalent(p_Cell, g_ExcelApplication.ActiveCell) Then
			Return
		End If

		m_PreventRecursion = True
		Try

		'--- Determine and set the status bar message (if any)  
		Dim statusBarText As String = ModelCommands.CheckFunctionErrorsInCell(p_Cell)
		If Not String.IsNullOrEmpty(statusBarText) Then
			g_Context.DebugLog.WriteText("About to set Status Bar with text: " + statusBarText)
			XLApplication.SetStatusBar(g_ExcelApplication, statusBarText)
			m_ExcelStatusChanged = True
		Else
			If m_ExcelStatusChanged Then
				ClearStatusBar(g_ExcelApplication)
			End If
			m_ExcelStatusChanged = False
		End If

		Finally
			m_PreventRecursion = False
		End Try
	End Sub
#End Region

#Region " SRA Helper Functions "
	Private Sub UpdateSRATemplateCells(ByVal p_Cell As Excel.Range) ' Global function
		' Skipped while a function error check is running, and blocks that check during the
		' template update.
		If g_SRAMain IsNot Nothing AndAlso Not m_PreventRecursion Then
			m_PreventRecursion = True
			g_SRAMain.UpdateTemplateCells(p_Cell, New UpdateColorCellsRange(AddressOf g_ExcelInterface.ColorCellsManager.HandleWorksheetChange))
			m_PreventRecursion = False
		End If
	End Sub

	Private Function GetResourceString(ByVal p_PartialResourceKey As String,
			   Optional ByVal p_SubstitutionArg0 As String = Nothing, _
			   Optional ByVal p_SubstitutionArg1 As String = Nothing, _
			   Optional ByVal p_SubstitutionArg2 As String = Nothing, _
			   Optional ByVal p_SubstitutionArg3 As String = Nothing) _
			   As String
		' Keys are prefixed, e.g. "ExcelStatus_InitializingColorCellsManager" is looked up as
		' "ExcelInterface_ExcelStatus_InitializingColorCellsManager".
		Return g_Context.ResourceString(LocalizedStringCategory.Excel, "ExcelInterface_" + p_PartialResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
	End Function

#End Region

End Class
