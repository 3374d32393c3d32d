Imports System.Threading
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Partial Friend Class OptWatcherWindow
	Inherits GalvatorForm
	Implements IOptWatcherWindowStopped

#Region "Member variables"
#End Region

#Region "Controls"
	Private WithEvents DXButtonHideWatcher As DevExpress.XtraEditors.SimpleButton
	Private WithEvents DXButtonHelp As DevExpress.XtraEditors.SimpleButton
	Private WithEvents DXPanelSeparatorStartPause As DevExpress.XtraEditors.PanelControl
	Private WithEvents DXPanelSeparatorPauseStop As DevExpress.XtraEditors.PanelControl

	'Constraint Solver Tab
	'Population Tab
	'Log tab 
	'Constraint table 

	'Stopping Options tab
	Private WithEvents DXButtonOK As DevExpress.XtraEditors.SimpleButton
#End Region

#Region "Initialization"
	'Initializes the Watcher execution mode
	Public Sub Initialize(ByVal p_Configuration As OptWatcherConfiguration, ByVal p_StoppingInfo As OptWatcherStoppingInformation)

		DebugLog.WriteText("WATCHER: entering in stop mode to  OptWatcherWindow.Initialize", False)
		DebugLog.WriteText($"p_Configuration Is Nothing: {p_Configuration Is Nothing}", False)
		DebugLog.WriteText($"p_StoppingInfo Is Nothing: {p_StoppingInfo Is Nothing}", False)
		Try
			'Set global variables
			Me.m_Configuration = p_Configuration

			' Events stay disabled while controls are set up, so change handlers do not react to
			' values set in code.
			Me.m_DisableEvents = True

			'Set initial Best Value
			Me.m_LastSeenBestValue = p_StoppingInfo.BestValue

			' The run has already stopped, so the timer is turned off and no live progress refresh
			' happens.
			UpdateTimer.Enabled = False
			m_StopTimer = True

			m_StoppingInformation.InitializeOptimizationFormatters(Me.Context, Me.m_Configuration)

			'Disable all tabs except the Progress tab
			EnableOrDisableTabsExceptProgressAndStopping(True)

			'Audit Trail comes at run-time
			AdjustFormForRuntime()

			'Apply localization
			ApplyFormLocalization(False)

			'Initialize progress tab
			Me.DebugLog.WriteText("WATCHER: about to call ProgressTab_Initialize", False)
			ProgressTab_Initialize()
			DebugLog.WriteText("WATCHER: ProgressTab_Initialize returned", False)

			'Initialize grids
			DXGridAdjustableCellValues_Initialize()
			DebugLog.WriteText("WATCHER: GridInitialize Me.SGGridSummary, False returned", False)
			' The population and diversity tabs, and their grid and color graph, exist only for
			' the GalvatorGA engine.
			Dim namePopulationMode As Boolean = (Me.m_Configuration.OptimizationEngine = OptimizerEngine.GeneticAlgorithm)
			If namePopulationMode Then
				DXGridPopulation_Initialize()
				DebugLog.WriteText($"WATCHER: GridInitialize {DXGridPopulation.Name}, True returned", False)

				'Initialize Graph Color Map
				ColorGraph_Initialize()
				DebugLog.WriteText("WATCHER: ColorGraph_Initialize returned", False)
			End If

			'Initialize log
			LoggingTab_Initialize()

			DebugLog.WriteText("WATCHER: LoggingTab_Initialize returned", False)
			If (Me.m_Configuration.ConstraintSolverMode) Then
				'Initialize Constraint Solver tab
				Me.ConstraintSolverTab_Initialize()
			End If
			'Show the constraint solver tab only in constraint solver mode
			Me.DXTabPageConstraintSolver.PageVisible = Me.m_Configuration.ConstraintSolverMode
			If (Me.m_Configuration.ConstraintSolverMode) Then
				Me.DXTabControlWatcher.SelectedTabPage = Me.DXTabPageConstraintSolver
			Else
				Me.DXTabControlWatcher.SelectedTabPage = Me.DXTabPageProgress
			End If

			DXTabPagePopulation.PageVisible = namePopulationMode
			DXTabPageDiversity.PageVisible = namePopulationMode

			'Update Current help context
			Me.UpdateHelpContextID()

			Me.m_DisableEvents = False

			'Hide the control box while the window is shown
			Me.ControlBox = False

			' This runs after the tab selection above and ends by selecting the Stopping Options
			' tab, so that tab is the one shown.
			ConfigureForOptimizationStopped()

			PalEnumReportsGenerateIn.ConfigureEnumItems(Function(p_Value As Integer)
															Return EnumText.ReportExcelWorkbookType(Me.Context, p_Value)
														End Function,
														ReportExcelWorkbookType.ActiveWorkbook, ReportExcelWorkbookType.NewWorkbook)

			PalTLPLabelRandomNumberConstraintSolver.Visible = m_Configuration.ConstraintSolverMode
			PalTLPCheckEditConstraintSolverSeed.Visible = m_Configuration.ConstraintSolverMode
			If m_Configuration.ConstraintSolverMode Then
				PalTLPLabelHardConstraints.Enabled = Not m_Configuration.ConstraintSolver_FixedSeed
				PalTLPCheckEditConstraintSolverSeed.Enabled = Not m_Configuration.ConstraintSolver_FixedSeed
			End If

			' These handlers are added on every call, so Initialize must run only once per window.
			' A second call would show the Copy item twice in each menu.
			AddHandler DXGridViewSummary.PopupMenuShowing, AddressOf DXGridView_PopupMenuShowing
			AddHandler DXGridViewLog.PopupMenuShowing, AddressOf DXGridView_PopupMenuShowing
			AddHandler DXGridViewPopulation.PopupMenuShowing, AddressOf DXGridView_PopupMenuShowing
			AddHandler DXGridViewConstraintSolver.PopupMenuShowing, AddressOf DXGridView_PopupMenuShowing
		Catch ex As Exception

			' Events are re-enabled here too, so a failure during setup does not leave the window
			' ignoring user input.
			m_DisableEvents = False
			If Err.Number <> 0 Then
				Me.DebugLog.WriteText($"Error in Watcher Initialize method: {Err.Description} ({Err.Number})", False)
				ProductContext.DisplayAppException(New PalException($"Error in Watcher Initialize method: {Err.Description} ({Err.Number})"), Err.Description, False)
			End If
		End Try

	End Sub

	'Configures the Window for OPTIMIZATION_STOPPED state
	Private Sub ConfigureForOptimizationStopped()

		ConfigureProgressTab_OptimizationStopped()

		' Shows either all trials done or only the trials of the last progress step, depending on
		' the log combo.
		LoggingTab_Update(If(Me.PalEnumComboLogTrials.SelectedEnum = WatcherLogTrials.AllTrials, Me.m_StoppingInformation.NumTrialsDone, Me.m_StoppingInformation.LastProgressStep))

		'Fill population records table
		If Me.m_Configuration.OptimizationEngine = OptimizerEngine.GeneticAlgorithm Then
			'Update population grid
			Dim maxRecords As Integer = Math.Min(Me.m_Configuration.PopulationSize, 1024)
			PopulationTable_Update(maxRecords)

			'Populate color graph
			ColorGraph_Update(False)
		End If

		'Constraint solver tab might only have the target formatter
		If (Me.m_Configuration.ConstraintSolverMode) Then
			ConstraintSolverTab_Update()
		End If

		'Set Footer Bar Text
		PalTLPLabelOptimizationStatus.Text = Me.m_StoppingInformation.StatusBarText

		'Hide controls for Start, Pause and Stop
		DXCheckButtonStart.Visible = False
		DXCheckButtonPause.Visible = False
		DXCheckButtonStop.Visible = False
		DXPanelSeparatorStartPause.Visible = False
		DXPanelSeparatorPauseStop.Visible = False
		'Show OK button and disable cancel button
		DXButtonOK.Visible = True
		' With the hide button disabled and the control box hidden, OK is the only way to close
		' the window.
		DXButtonHideWatcher.Enabled = False

		'Update images in help and cancel buttons
		Call ApplySVGButtonImage(DXButtonHelp.ImageOptions, SVGButtonImage.Help, 16)
		Call ApplySVGButtonImage(DXButtonHideWatcher.ImageOptions, SVGButtonImage.CloseWatcher, 16)
		'Variable needed to avoid first trial to reinitialize progress graphs, but on successive runs without close the window
		m_GotInitializedAfterFirstTrial = (m_StoppingInformation.NumTrialsDone > 0)

		StoppingOptionsTab_Configure()

	End Sub
	'Configures the progress tab for an optimization stopped
	Private Sub ConfigureProgressTab_OptimizationStopped()

		'Initizalize grids	
		ProgressTab_Initialize()
		'Inialize graphs
		ProgressTab_InitializeAfterFirstTrial(OptSharedXLWatcherUtils.WatcherXLChannel_GraphAllTrialsInitialNumTrialsShown, OptSharedXLWatcherUtils.WatcherXLChannel_NumLastTrialsToShow)

		'Show graphs
		ProgressTab_ShowGraphs()

		'Populate graphs
		UpdateGraphsForStoppedOptimization()

		'Show stopping options tab
		DXTabControlWatcher.SelectedTabPage = DXTabPageStoppingOptions

	End Sub
	'Handles the click on the OK button
	Private Sub DXButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DXButtonOK.Click
		' OK closes the window only in stop mode. m_PreventClosing is cleared before DialogResult
		' is set, and setting DialogResult is what closes a modal form.
		If Me.m_OptimizationStopMode Then
			m_PreventClosing = False
			Me.DialogResult = System.Windows.Forms.DialogResult.OK
		End If
	End Sub


#End Region


#Region "Graph redrawing"


	Private Sub UpdateGraphsForStoppedOptimization()

		'<PERF_WATCHER_STOP_TT>

		'Call the corresponding method depending on whether or not to add constraints to watcher graph (namely this is when we are going to show EF)
		If m_OptimizationStopMode Then
			' Standard analysis draws the progress curves. Every other analysis type draws the
			' efficient frontier curves.
			If Me.m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then
				Call UpdateGraphsForStoppedOptimization_Standard()
			Else
				Call UpdateGraphsForStoppedOptimization_EF()
			End If
		Else
			Exit Sub
		End If

		'</PERF_WATCHER_STOP_TT>

	End Sub


	Private Sub UpdateGraphsForStoppedOptimization_Standard()

		Dim numberFormatYAxis As String
		Dim lastTrialsDataSource As LineDataSource
		Dim trialsDone As Integer

		'Check that stopping information has the necessary collections before updating either graph
		If (Me.m_StoppingInformation.AllTrialsGraphData IsNot Nothing) AndAlso (Me.m_StoppingInformation.LastTrialsGraphData IsNot Nothing) Then

			Me.DebugLog.WriteText($"WATCHER, UpdateGraphsForStoppedOptimization, about to set number format of Y axes", False)

			'Set the number formats of the Y Axes

			If Not Me.m_Configuration.ConstraintSolverMode Then
				'Check stopping mode
				If Me.m_OptimizationStopMode Then		'Means we have stopped optimization with Stop button
					numberFormatYAxis = Me.m_StoppingInformation.TargetFormatter.ExcelNumberFormatEquivalent(Me.m_StoppingInformation.BestValue)
				Else
					numberFormatYAxis = Me.m_ProgressInfo.TargetFormatter.ExcelNumberFormatEquivalent(Me.m_ProgressInfo.BestValueWithPenalties)
				End If
			Else
				'Constraint solver always show pure penalty distance value
				numberFormatYAxis = "#,##0"
			End If

			' Both graphs share the same Y axis number format.
			Me.PalGraphLastTrials_ProgressConstrainingValues.Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = numberFormatYAxis
			Me.PalGraphAllTrials_EfficientFrontier.Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = numberFormatYAxis
			Me.DebugLog.WriteText($"WATCHER, UpdateGraphsForStoppedOptimization, done setting number format of Y axes", False)

			'Populate AllTrials graph
			'Add Optimization progress curve
			Dim allTrialsDataSource As New LineDataSource(Me.m_StoppingInformation.AllTrialsGraphData)
			Call Me.PalGraphAllTrials_EfficientFrontier.Graph.Curves.Add(CurveType.LineCurve, allTrialsDataSource, String.Empty, -1)

			'Update xAxis range for the All Trials graph
			If Me.m_Configuration.Runtime_TrialCount > 0 And Not Me.m_Configuration.ConstraintSolverMode Then
				Call Me.PalGraphAllTrials_EfficientFrontier.Graph.XAxis.DefineCustomAutoscaling(0, (Me.m_StoppingInformation.NumTrialsShown), -1, ScaleFactor.None)
			Else
				trialsDone = Me.m_StoppingInformation.NumTrialsDone
				' Rounds the axis end up at the first significant digit. For example, 3,456 trials
				' gives factor 10 ^ (Ceiling(3.54) - 1) = 1,000 and an axis end of 4,000, while
				' exactly 1,000 trials gives factor 100 and an end of 1,000.
				Dim factor As Double = 10 ^ (Math.Ceiling(Math.Log(Me.m_StoppingInformation.NumTrialsDone, 10) - 1))
				Dim roundedMaxTrial As Integer
				roundedMaxTrial = Math.Ceiling(trialsDone / factor) * factor
				Call Me.PalGraphAllTrials_EfficientFrontier.Graph.XAxis.DefineCustomAutoscaling(0, roundedMaxTrial, -1, ScaleFactor.None)
			End If

			'<DISABLED PERF_WATCHER_STOP_TT>
			'Add Progress Last Steps curve
			lastTrialsDataSource = New LineDataSource(Me.m_StoppingInformation.LastTrialsGraphData)

			Call Me.PalGraphLastTrials_ProgressConstrainingValues.Graph.Curves.Add(CurveType.LineCurve, lastTrialsDataSource, String.Empty, -1)

			'</DISABLED PERF_WATCHER_STOP_TT>

			Me.PalGraphAllTrials_EfficientFrontier.Redraw = True
			Me.PalGraphLastTrials_ProgressConstrainingValues.Redraw = True
		End If

	End Sub

	Private Sub UpdateGraphsForStoppedOptimization_EF()

		Dim numberFormatYAxis As String
		Dim curveDescription As String

		If (Me.m_StoppingInformation.EFAllTrialsGraphDataArrays IsNot Nothing) AndAlso (Me.m_StoppingInformation.EFGraphData IsNot Nothing) Then


			Me.DebugLog.WriteText($"WATCHER, UpdateGraphsForStoppedOptimization, about to set number format of Y axes", False)

			'Set the number formats of the Y Axes
			'Progress Constraining Values graph for EF uses only Value formatters, the error constraining values (if any) uses the value of 0
			'Effecient Frontier graph always use the Value formatter

			If Not Me.m_Configuration.ConstraintSolverMode Then

				If Me.m_Configuration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then

					'NOTE: EF never uses penalties

					If m_OptimizationStopMode Then		'Means we have stopped optimization with Stop button
						numberFormatYAxis = Me.m_StoppingInformation.TargetFormatter.ExcelNumberFormatEquivalent(Me.m_StoppingInformation.BestValue)
					Else
						numberFormatYAxis = Me.m_ProgressInfo.TargetFormatter.ExcelNumberFormatEquivalent(Me.m_ProgressInfo.BestValueWithPenalties)
					End If

				Else

					If m_OptimizationStopMode Then
						' For analysis types other than efficient frontier, the axis format comes
						' from the formatter for the value 0, not from the best value.
						numberFormatYAxis = Me.m_StoppingInformation.TargetFormatter.ExcelNumberFormatEquivalent(0)
					Else
						numberFormatYAxis = Me.m_ProgressInfo.TargetFormatter.ExcelNumberFormatEquivalent(0)
					End If

				End If

			Else
				numberFormatYAxis = "#,##0"
			End If

			Me.PalGraphLastTrials_ProgressConstrainingValues.Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = numberFormatYAxis		'Applies to value constraint curves
			Me.PalGraphAllTrials_EfficientFrontier.Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = numberFormatYAxis		'Applies to value constraint curves and error

			Me.DebugLog.WriteText($"WATCHER, UpdateGraphsForStoppedOptimization, done setting number format of Y axes", False)

			'Last 10 steps tab
			'<DISABLED PERF_WATCHER_STOP_TT>

			'Add Progress Last Steps curve
			Dim PartialEfTrialsMatrices As List(Of Double(,)) = Me.m_StoppingInformation.EFAllTrialsGraphDataArrays
			' Up to MAX_CURVES_TO_SHOW matrices are all drawn. Above that, the set is thinned to
			' the first, the last and 8 evenly spaced in between.
			If PartialEfTrialsMatrices.Count <= MAX_CURVES_TO_SHOW Then
				' counterMatrix starts at the last index and counts down while the list is walked
				' in reverse, so each legend is taken from the constraining value of the same
				' matrix.
				Dim counterMatrix = PartialEfTrialsMatrices.Count - 1
				PartialEfTrialsMatrices.Reverse()
				For Each matrix As Double(,) In PartialEfTrialsMatrices
					' Curves already on the graph count toward the limit.
					If Me.PalGraphLastTrials_ProgressConstrainingValues.Graph.Curves.Count >= MAX_CURVES_TO_SHOW Then
						Exit For
					End If
					Dim AugmentedMatrix As Double(,) = AddDummyPointsEFSerie(matrix)
					Dim efAllTrialsDatasource = New LineDataSource(AugmentedMatrix)
					curveDescription = Me.m_Configuration.EFConstrainedCellNumberFormatter(Me.Context).FormatValue(Me.m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Item(counterMatrix), True, False)
					Me.PalGraphLastTrials_ProgressConstrainingValues.Graph.Curves.Add(CurveType.LineCurve, efAllTrialsDatasource, "", -1).Description = curveDescription
					counterMatrix -= 1

				Next
			Else
				Dim indexListmatricesToRetireve As New List(Of Integer)
				Dim indexToBeRetrieved As Integer

				'Draw also the last matrix
				indexListmatricesToRetireve.Add(0)
				For i As Long = 1 To MAX_CURVES_TO_SHOW - 2
					' Picks 8 evenly spaced indices from 1 to 8 as Floor(i * (Count - 1) / 9),
					' where Count is the number of constraining values. For example, Count = 28
					' gives 3, 6, 9, ... 24. Together with 0 and the last index, exactly 10 curves
					' are drawn.
					indexToBeRetrieved = CInt(Math.Floor((i) * ((Me.m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1) / (MAX_CURVES_TO_SHOW - 1))))
					indexListmatricesToRetireve.Add(indexToBeRetrieved)
				Next
				indexListmatricesToRetireve.Add(PartialEfTrialsMatrices.Count - 1)

				' Reversed so the curves are added from last to first, the same order as the other
				' branch. The same index picks both the matrix and its legend value.
				indexListmatricesToRetireve.Reverse()
				For Each index As Integer In indexListmatricesToRetireve
					Dim AugmentedMatrix As Double(,) = AddDummyPointsEFSerie(PartialEfTrialsMatrices.Item(index))
					Dim efAllTrialsDatasource = New LineDataSource(AugmentedMatrix)
					curveDescription = Me.m_Configuration.EFConstrainedCellNumberFormatter(Me.Context).FormatValue(Me.m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Item(index), True, False)
					Me.PalGraphLastTrials_ProgressConstrainingValues.Graph.Curves.Add(CurveType.LineCurve, efAllTrialsDatasource, "", -1).Description = curveDescription
				Next
			End If
			' Ends at NumTrialsDone, the same X as the end point added by AddDummyPointsEFSerie,
			' so each curve reaches the right edge of the graph.
			Me.PalGraphLastTrials_ProgressConstrainingValues.Graph.XAxis.DefineCustomAutoscaling(0, (Me.m_StoppingInformation.NumTrialsDone), -1, ScaleFactor.None)
			'</DISABLED PERF_WATCHER_STOP_TT>

			'EF tab
			'<DISABLED PERF_WATCHER_STOP_TT>

			'Add Efficient Frontier curve
			Dim efDataSource As LineDataSource

			efDataSource = New LineDataSource(Me.m_StoppingInformation.EFGraphData)

			Call Me.PalGraphAllTrials_EfficientFrontier.Graph.Curves.Add(CurveType.LineCurve, efDataSource, String.Empty, -1)

			'</DISABLED PERF_WATCHER_STOP_TT>

			Me.PalGraphAllTrials_EfficientFrontier.Redraw = True
		End If

	End Sub


	''' <summary>
	''' Returns a copy of a two-row series (row 0 is the trial number, row 1 the value) with one
	''' point added at each end, so every curve spans the whole X axis. For example, X {5, 20} and Y
	''' {3, 7} with NumTrialsDone = 50 become X {1, 5, 20, 50} and Y {3, 3, 7, 7}. Only rows 0 and 1
	''' are read, whatever else the input holds.
	''' </summary>
	Private Function AddDummyPointsEFSerie(ByVal p_SerieData As Double(,)) As Double(,)
		'Add dummy points at the start of serie and at the end if opportune
		Dim augmentedSerie As Double(,) = p_SerieData

		' An empty series has no first value to copy, so it is returned as is, with no added
		' points.
		If p_SerieData.Length = 0 Then
			Return p_SerieData
		End If

		'Add point at the start
		augmentedSerie = New Double(1, UBound(augmentedSerie, 2) + 1) {}
		For i = 0 To UBound(augmentedSerie, 2)
			If i = 0 Then
				augmentedSerie(0, i) = 1
				augmentedSerie(1, i) = p_SerieData(1, 0)
			Else
				augmentedSerie(0, i) = p_SerieData(0, i - 1)
				augmentedSerie(1, i) = p_SerieData(1, i - 1)
			End If
		Next i
		'Add point at the end
		ReDim Preserve augmentedSerie(1, UBound(augmentedSerie, 2) + 1)
		augmentedSerie(0, UBound(augmentedSerie, 2)) = m_StoppingInformation.NumTrialsDone
		augmentedSerie(1, UBound(augmentedSerie, 2)) = augmentedSerie(1, UBound(augmentedSerie, 2) - 1)
		Return augmentedSerie

	End Function

#End Region


#Region "Help & exception handling"

	Private ReadOnly Property ProductContext As WinFormsProductContext
		Get
			Return Me.Context
		End Get
	End Property

	'Provide simplified access to the debug log object.
	Public ReadOnly Property DebugLog As DebugLog
		Get
			Return Me.ProductContext.DebugLog
		End Get
	End Property

	'Invoke help
	Private Sub HelpButton_Click() Handles DXButtonHelp.Click

		DisplayHelp(m_HelpContextID)

	End Sub

	'Use F1 for displaying help
	Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

		' F1 is marked handled so the base handler does not also process it. Every other key goes
		' to the base class.
		If e.KeyCode = Keys.F1 Then
			'F1 pressed. Display help
			e.Handled = True
			DisplayHelp(m_HelpContextID)
		Else

			MyBase.OnKeyDown(e)
		End If

	End Sub

	'Displays the online help for the given context
	Private Sub DisplayHelp(ByVal p_HelpContext As HelpContext)
		Call HelpUtil.DisplayHelp_Online(p_HelpContext, Me.m_Configuration.HelpPath)
	End Sub

	Private Sub DXGridView_PopupMenuShowing(ByVal sender As Object, e As PopupMenuShowingEventArgs)
		'Add the ability to Copy rows to the clipboard
		If e.MenuType = GridMenuType.Column Or e.MenuType = GridMenuType.Row Then
			' The lambda captures the grid view that raised the menu, so one handler shared by the
			' four grids copies from the right grid.
			e.Menu.Items.Add(New DevExpress.Utils.Menu.DXMenuItem(Me.Localizer.MiscText("DXGrid_MenuItem_CopyClipboard", Nothing, Nothing, Nothing), Sub(menuSender As Object, menuArgs As EventArgs) CopyGridToClipboard(sender, e)))
		End If
	End Sub
	Private Sub CopyGridToClipboard(ByVal sender As Object, ByVal e As EventArgs)

		Dim dxgrid As GridView = CType(sender, GridView)

		' The user's selection is saved here and restored after the copy, so copying all rows
		' leaves the visible selection unchanged.
		Dim selectedRows = dxgrid.GetSelectedRows()
		'Select all rows so that CopyToClipboard copies all the rows
		dxgrid.SelectAll()
		'CopyToClipboard will copy the "selected" rows
		dxgrid.CopyToClipboard()
		dxgrid.ClearSelection()
		' These are row handles from GetSelectedRows, reselected one at a time after
		' ClearSelection.
		For Each rowIndex As Integer In selectedRows
			dxgrid.SelectRow(rowIndex)
		Next
	End Sub
#End Region

	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub


End Class
