Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.ResultsUI
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native

Partial Friend Class BrowseResultsWindowController
	Inherits SimResultWindowController

	Private WithEvents m_View As IBrowseResultWindow
	Private WithEvents m_GraphControl As GraphControl

	Private m_DistributionManager As SimulatedDistributionGraphManager = Nothing
	Private m_SensitivityTornadoManager As SensitivityTornadoGraphManager = Nothing
	Private m_SensitivitySpiderManager As SensitivitySpiderGraphManager = Nothing
	Private m_ScenarioTornadoManager As ScenarioTornadoGraphManager = Nothing
	Private m_IgnoreGraphChangeEvent As Boolean = False
	Private m_RISKOptimizerSupressCheckingInfoPanelWidth As Boolean = False

#Region "Ctors & Extra Initialization"

	''' <summary>
	''' Create the controller for browsing sim results from within Excel.
	''' </summary>
	''' <param name="p_PrimarySimResult">The simulation result being displayed.</param>
	''' <param name="p_BrowseModeController">True if this controller is also handling results browsing.</param>
	Public Sub New(ByVal p_PrimarySimResult As SimulatedResult, _
	 ByVal p_BrowseModeController As Boolean)

		Me.New(p_PrimarySimResult)
		m_BrowseModeController = p_BrowseModeController

	End Sub

	''' <summary>
	''' Create the controller for a single-use Browse Results Window for use by the UI editor.
	''' </summary>
	''' <param name="p_PrimarySimResult">The simulation result being displayed.</param>
	''' <param name="p_InitialSensitivityGraphType">Type of sensitivity graph to display.</param>
	''' <param name="m_SensitivitySettings">Settings to use to generate conditional sensitivity graphs.</param>
	Public Sub New(ByVal p_PrimarySimResult As SimulatedResult, _
	 ByVal p_InitialSensitivityGraphType As SensitivityGraphType, _
	 Optional ByVal m_SensitivitySettings As SensitivitySettings = Nothing)

		' The private constructor deserializes saved state first. The values set below override it
		' for this single-use window.
		Me.New(p_PrimarySimResult)
		m_DisplayMode = BrowseWindowDisplayMode.Sensitivity
		m_SensitivityGraphType = p_InitialSensitivityGraphType
		' A clone is kept rather than the caller's instance, so edits made in this window do not
		' reach the caller's settings object.
		Me.m_SensitivitySettings = If(m_SensitivitySettings Is Nothing, New SensitivitySettings(g_Context, False), m_SensitivitySettings.Clone())

		If p_InitialSensitivityGraphType = SensitivityGraphType.SpiderChangeInOutputStatistic Then

			UpdateSensitivitySpiderManager()

		Else

			UpdateSensitivityTornadoManager()

		End If

	End Sub

	''' <summary>
	''' Create the controller for a single-use Browse Results Window for use by the UI editor.
	''' </summary>
	''' <param name="p_PrimarySimResult">The simulation result being displayed.</param>
	''' <param name="p_InitialScenario">Zero-based index value of the scenario to display.</param>
	''' <param name="p_ScenarioAnalysisSettings">Settings to use when generating scenario charts.</param>
	Public Sub New(ByVal p_PrimarySimResult As SimulatedResult, _
	 ByVal p_InitialScenario As Integer, _
	 Optional ByVal p_ScenarioAnalysisSettings As ScenarioSettings = Nothing)

		Me.New(p_PrimarySimResult)
		m_DisplayMode = BrowseWindowDisplayMode.Scenarios
		' A clone is kept rather than the caller's instance, so edits made in this window do not
		' reach the caller's settings object.
		m_ScenarioSettings = If(p_ScenarioAnalysisSettings Is Nothing, New ScenarioSettings(g_Context, False), p_ScenarioAnalysisSettings.Clone())
		' This must be a valid index into the scenario list, because UpdatedScenariosManager
		' indexes it directly.
		m_SelectedScenario = p_InitialScenario

		UpdatedScenariosManager()

	End Sub

	''' <summary>
	''' Main constructor. Performs key initialization functions. Private so that
	''' only objects of this class may call it (see the public constructors above).
	''' </summary>
	Private Sub New(ByVal p_PrimarySimResult As SimulatedResult)

		' The base class creates the form, so Form is available for the cast on the next line.
		MyBase.New(New Galvator.Risk.ResultsUI.BrowseResultWindow(g_Context), False)

		m_View = DirectCast(Form, IBrowseResultWindow)
		m_GraphControl = m_View.GraphControl

		' The public constructors assign the real value after this constructor returns.
		m_BrowseModeController = False 'Will be set by an external call soon enough.

		m_PrimarySimIndex = p_PrimarySimResult.SimulationIndex
		m_PrimarySimResult = p_PrimarySimResult

		m_ExcelCell = m_PrimarySimResult.ExcelCell

		m_DisplayMode = BrowseWindowDisplayMode.Distribution
		m_SensitivityGraphType = g_Context.Preferences.SensitivityPreferredMethod
		m_SensitivitySettings = New SensitivitySettings(g_Context, False)
		m_ScenarioSettings = New ScenarioSettings(g_Context, False)
		m_SelectedScenario = 0

		DeserializeWindowState()

		g_Context.Telemetry.RecordEvent_BrowseWindow_Display()

	End Sub

	Protected Overrides Sub OnFormLoad()

		MyBase.OnFormLoad()
		UpdateWindowInternal(UpdateWindowMode.FirstUpdate, True)

	End Sub

	''' <summary>
	''' Handle all the required deinitialization whenever the form is closed.
	''' </summary>
	Protected Overrides Sub OnFormClosed()

		MyBase.OnFormClosed()

		'We stop other times, but do it here as well just to make sure
		If m_BrowseModeController Then

			g_ExcelInterface.StopBrowsingResults(True)

		End If

		' Serializing must come before DisposeAllGraphManagers, because each manager's
		' SerializeGraph is read into the browse record.
		SerializeWindowState()
		DisposeAllGraphManagers()
		RemoveCallout()

		m_View = Nothing
		m_GraphControl = Nothing

	End Sub

	''' <summary>
	''' Each manager is set to Nothing so the matching Update method builds a new one bound to the
	''' current result.
	''' </summary>
	Private Sub DisposeAllGraphManagers()

		'Disposing the graph manager while the GraphControl is still attached to it (and the
		'underlying Graph object) leads to an unhandled TypeError in the GraphControl's internal
		'Timer indicating that a disposed object is being used.
		m_GraphControl.Graph = Nothing

		If m_DistributionManager IsNot Nothing Then
			m_DistributionManager.Dispose()
			m_DistributionManager = Nothing
		End If
		If m_SensitivityTornadoManager IsNot Nothing Then
			m_SensitivityTornadoManager.Dispose()
			m_SensitivityTornadoManager = Nothing
		End If
		If m_SensitivitySpiderManager IsNot Nothing Then
			m_SensitivitySpiderManager.Dispose()
			m_SensitivitySpiderManager = Nothing
		End If
		If m_ScenarioTornadoManager IsNot Nothing Then
			m_ScenarioTornadoManager.Dispose()
			m_ScenarioTornadoManager = Nothing
		End If

	End Sub

	''' <summary>
	''' Managers that do not exist yet are skipped. They are created clean by their Update method.
	''' </summary>
	Private Sub MarkAllGraphsDirty()

		If m_DistributionManager IsNot Nothing Then
			m_DistributionManager.MarkGraphDirty()
		End If
		If m_SensitivityTornadoManager IsNot Nothing Then
			m_SensitivityTornadoManager.MarkGraphDirty()
		End If
		If m_SensitivitySpiderManager IsNot Nothing Then
			m_SensitivitySpiderManager.MarkGraphDirty()
		End If
		If m_ScenarioTornadoManager IsNot Nothing Then
			m_ScenarioTornadoManager.MarkGraphDirty()
		End If

	End Sub

#End Region 'Ctors & Extra Initialization

#Region "Public interface and associated properties"

	''' <summary>
	''' Get the primary simulation result currently being used to populate the display.
	''' </summary>
	Public ReadOnly Property PrimarySimResult As SimulatedResult
		Get
			Return m_PrimarySimResult
		End Get
	End Property

	''' <summary>
	''' Get the Browse Window's current operational display mode.
	''' </summary>
	Public ReadOnly Property DisplayMode As BrowseWindowDisplayMode
		Get
			Return m_DisplayMode
		End Get
	End Property

	''' <summary>
	''' Used by owner object to force this instance to change its primary simulation result to a
	''' different underlying SimulatedResult object.
	''' </summary>
	''' <param name="p_SimResult">The new primary SimulatedResult.</param>
	Public Sub ChangePrimarySimResult(ByVal p_SimResult As SimulatedResult)
		If p_SimResult IsNot m_PrimarySimResult Then

			'Effectively treat it as if it is a totally new and unique instance of the controller.
			If (m_PrimarySimResult IsNot Nothing) Then

				' The managers and callout are bound to the old result and cell, so they are torn
				' down before the swap. The Update methods then rebuild them on demand.
				DisposeAllGraphManagers()
				RemoveCallout()

			End If

			m_PrimarySimResult = p_SimResult
			m_ExcelCell = m_PrimarySimResult.ExcelCell

			' The index is corrected before deserializing, so the browse record is looked up for
			' the result that will actually be displayed.
			UpdatePrimarySimResultForSimNumberChange()
			DeserializeWindowState()
			UpdateWindowInternal(UpdateWindowMode.Full, True)

		End If
	End Sub

	''' <summary>
	''' Get or set whether this instance is actually being used to drive the automatic
	''' activation of an Excel cell during results browsing. This will call StopBrowsingResults
	''' on the Excel interface from the OnFormClosed() call stack, so it will tear down automatic
	''' results browsing mode if the instance is used for this. Presenting or otherwise using instances
	''' as full-fledged Browse Results Windows will be configured so that it is false so that these
	''' calls aren't executed.
	''' </summary>
	Public Property BrowseModeController As Boolean
		Get
			Return m_BrowseModeController
		End Get
		Set(value As Boolean)
			If (value <> m_BrowseModeController) Then

				m_BrowseModeController = value
				If (value) Then

					' The cell is selected before the form is positioned, so the form is placed
					' beside the cell now shown in Excel.
					If (Not XLRange.Equivalent(g_ExcelApplication.ActiveCell, m_ExcelCell)) Then

						XLRange.SetAsSelection(m_ExcelCell, False)

					End If

					If (m_ExcelCell IsNot Nothing) Then

						Dim l_Position = XLRange.AutoFormPosition(CType(m_ExcelCell, Microsoft.Office.Interop.Excel.Range), _
						 CType(Me.Form, System.Windows.Forms.Form), True, 100, 25, Nothing)

						If (l_Position IsNot Nothing) Then

							l_Position.ApplyToForm(Me.Form)

						End If

					End If

				End If

				' Turning browse mode off also passes through here, which lets UpdateCallout
				' remove the callout.
				UpdateWindowInternal(UpdateWindowMode.Full, False)

			End If
		End Set
	End Property

	''' <summary>
	''' Used by the Excel interface when a selected cell changes.
	''' </summary>
	''' <param name="p_Cell">The Excel cell that was selected.</param>
	Public Sub BrowseModeSelectedCellChanged(ByVal p_Cell As Microsoft.Office.Interop.Excel.Range)
		If m_BrowseModeController Then

			Dim l_Cell As Microsoft.Office.Interop.Excel.Range = XLRange.Cell(p_Cell, 1)

			If ((m_ExcelCell Is Nothing) OrElse _
			 (Not XLRange.Equivalent(m_ExcelCell, l_Cell))) Then

				' Selecting a cell on a different worksheet ends browsing rather than switching
				' results.
				If (m_ExcelCell IsNot Nothing AndAlso m_ExcelCell.Worksheet IsNot Nothing AndAlso _
				 (Not XLWorksheet.Equivalent(l_Cell.Worksheet, m_ExcelCell.Worksheet))) Then

					g_ExcelInterface.StopBrowsingResults(False)

				Else

					'Try to change the sim result selection.
					Dim l_SimRefMatch = g_Context.SimulationResults.SimulatedResultReferenceFromCell(l_Cell, _
					 SimulatedResultReferenceType.INVALID, 0, 0, False)
					' A cell with no simulated result leaves the window showing its last result.
					If (l_SimRefMatch.HasValue = True) Then

						' An index of -1 is passed here to fetch the result for the new cell.
						Dim l_NewSimResult = g_Context.SimulationResults.SimulatedResult(l_SimRefMatch.Value, -1)
						If (l_NewSimResult IsNot Nothing) Then

							ChangePrimarySimResult(l_NewSimResult)
							ActivateWindow()

						End If

					End If

				End If

			End If

		End If
	End Sub

	''' <summary>
	''' Called by outside code to indicate that the underlying DataSnapshot might have changed.
	''' </summary>
	Public Sub ResetDistributionView()

		'Ensure that distribution updates are based on the most recent DataSnapshot.
		g_Context.KnownWorkbooks.ClearMatchingBrowseRecords(m_PrimarySimResult, False)

		'This will eliminate all other distributions and will cause the Browse Window to clear itself
		'of the distribution overlays in an orderly fashion.
		If m_DistributionManager IsNot Nothing Then

			m_DistributionManager.Dispose()
			m_DistributionManager = Nothing

		End If

		UpdateWindowInternal(UpdateWindowMode.Full, False)

	End Sub

	''' <summary>
	''' Handle updates to the simulation state.
	''' </summary>
	Public Overrides Function SimulationUpdate(ByVal p_State As SimulationStateChange) As Boolean

		'The Browse Window has a more complicated set of behaviors than most other windows with
		'respect to Simulation state, so explicit tracking in this method is necessary.
		'Order matters here.
		Static l_PreservedDynamicModel As DynamicModelReference = Nothing
		' Static locals in an instance method are kept per instance, so these carry the model and
		' index from OldResultsDying to SimulationStarted and SimulatedCompleted for this window
		' only.
		Static l_PreservedPrimarySimIndex As Integer = 0

		Select Case p_State

			Case SimulationStateChange.OldResultsDying

				'Create a copy of the model info for use in recreating all the sim results, 
				'then fully dispose all of our graphs. Be sure to remember our index
				'so we don't display an inappropriate index when we regenerate the new sim results!
				l_PreservedDynamicModel = DynamicModelReference.CreateFromSimResult(m_PrimarySimResult)
				' Without a model reference the results cannot be rebuilt, so the window keeps its
				' current state and reports the change as unhandled.
				If l_PreservedDynamicModel Is Nothing Then

					Return False

				End If

				'May exceed the number of cached sims, but will be fixed if/when we recreate
				'the simulated results.
				l_PreservedPrimarySimIndex = m_PrimarySimIndex

				' Serializing must come before DisposeAllGraphManagers, because SerializeGraph
				' needs the live managers.
				SerializeWindowState()
				DisposeAllGraphManagers()
				' Clearing the result makes any SerializeWindowState call before SimulationStarted
				' do nothing, so the state saved just above is not overwritten by an empty record.
				m_PrimarySimResult = Nothing
				RemoveCallout()

				Return True

			Case SimulationStateChange.SimulationStarted

				'Re-synthesize the sim results for the new round of simulations
				If l_PreservedDynamicModel Is Nothing Then

					Return False

				End If

				Dim l_SimResultRef = l_PreservedDynamicModel.CreateSimResultReference(g_Context.SimulationResults)
				' The preserved model is cleared here, so a second SimulationStarted without a new
				' OldResultsDying returns False.
				l_PreservedDynamicModel = Nothing

				If l_SimResultRef Is Nothing Then

					Return False

				End If

				m_PrimarySimResult = g_Simulation.Results.SimulatedResult(l_SimResultRef.Value, 0)
				If m_PrimarySimResult Is Nothing Then

					Return False

				End If

				' A new run starts at index 0. The preserved index is restored only in
				' SimulatedCompleted, once the number of completed simulations is known.
				m_PrimarySimIndex = 0

				DeserializeWindowState()
				UpdateWindowInternal(UpdateWindowMode.Full, False)

				If m_BrowseModeController Then

					Form.Activate()
					If m_Callout IsNot Nothing Then
						m_Callout.UpdateCallout()
					End If

				End If

				Return True

			Case SimulationStateChange.LiveUpdateRequest

				MarkAllGraphsDirty()
				' This shows the latest completed simulation, for example index 2 when three have
				' completed. With none completed it gives -1, the value the rest of the class
				' treats as the summary index.
				m_PrimarySimIndex = g_Context.SimulationResults.NumCompletedSimulations - 1
				UpdateWindowInternal(UpdateWindowMode.Full, False)

				Return True

			Case SimulationStateChange.SimulatedCompleted

				MarkAllGraphsDirty()

				' The preserved index is used only if it still exists. For example, preserved 4
				' with 3 completed gives 0, and preserved 2 with 3 completed gives 2.
				m_PrimarySimIndex = If((l_PreservedPrimarySimIndex < g_Context.SimulationResults.NumCompletedSimulations), _
				 l_PreservedPrimarySimIndex, 0)
				UpdateWindowInternal(UpdateWindowMode.Full, False)

				Return True

			Case Else

				Return False

		End Select

	End Function

	''' <summary>
	''' Remove the auto-updating callout if the current instance is configured for AutoBrowse capability.
	''' </summary>
	Private Sub RemoveCallout()

		If m_Callout IsNot Nothing Then

			'This may call StopBrowsingResults, but if that happens, it will automatically clean up
			'our instance and clear it from the Excel interface's list of instances to call it again.
			CType(m_Callout, System.Windows.Forms.Form).Close()
			m_Callout = Nothing

		End If

	End Sub

	''' <summary>
	''' Update and/or instantiate the callout forms for this window.
	''' </summary>
	Private Sub UpdateCallout()

		'First: get rid of the callout if it might be wrong.
		If m_Callout IsNot Nothing Then

			' The callout is removed if browse mode is off or if it points at a cell other than
			' the one now shown.
			If (m_BrowseModeController = False) OrElse _
			 (Not XLRange.Equivalent(m_Callout.AnchorCell, m_ExcelCell)) Then

				RemoveCallout()

			End If

		End If

		'Then, if we're supposed to have one (or maybe now we do) make sure it exists.
		'Justification for the "And" with no short-circuit evaluation is that all operands are of
		'data types with arguably no behaviors (booleans and a COM interop object reference) so there's
		'absolutely no chance of causing havoc if they're evaluated one after the other.
		If ((m_Callout Is Nothing) And (m_BrowseModeController) And (m_ExcelCell Is Nothing = False)) Then

			m_Callout = New CellCallout(g_Context, CType(m_ExcelCell, Microsoft.Office.Interop.Excel.Range), Form)
			' The callout is owned by the Excel main window, not by this form.
			m_Callout.Show(New HwndWrapper(CType(g_ExcelApplication.Hwnd, IntPtr)))

		End If

	End Sub

	''' <summary>
	''' Updates the display with the latest information.
	''' </summary>
	Public Overrides Sub UpdateWindow()

		MyBase.UpdateWindow()

		' Graphs are marked dirty first, so the update recomputes them rather than reusing cached
		' graphs.
		MarkAllGraphsDirty()
		UpdateWindowInternal(UpdateWindowMode.Full, False)

	End Sub

#End Region 'Public interface and associated properties

#Region "UI builders"

	''' <summary>
	''' Ensures that the primary SimulatedResult and iteration index are in agreement upon initialization
	''' and whenever it is asked to change.
	''' </summary>
	Private Sub UpdatePrimarySimResultForSimNumberChange()

		' The summary index -1 has no SimulatedResult of its own, so it falls back to the first
		' simulation. For example, index -1 gives 0 and index 3 gives 3.
		Dim l_CorrectedIndex = If((m_PrimarySimIndex < 0), 0, m_PrimarySimIndex)
		If l_CorrectedIndex <> m_PrimarySimResult.SimulationIndex Then

			' The same item of the same kind is fetched from the parent at the corrected index.
			m_PrimarySimResult = m_PrimarySimResult.Parent.SimulatedResult(m_PrimarySimResult.IsOutput, _
			 m_PrimarySimResult.ItemIndex, l_CorrectedIndex)

		End If

	End Sub

	''' <summary>
	''' Updates the primary distribution display and overlays.
	''' </summary>
	''' <returns>The updated distribution manager.</returns>
	Private Function UpdateDistributionManager() As SimulatedDistributionGraphManager

		'Create the distribution manager if it is currently null. Sufficient to
		'recreate the distribution manager on deserialization.
		If (m_DistributionManager Is Nothing) Then

			Dim l_BrowseRecord = g_Context.KnownWorkbooks.BrowseRecord(m_PrimarySimResult)
			Dim l_SerializationData = If((l_BrowseRecord Is Nothing), Nothing, l_BrowseRecord.DistributionGraph())
			m_DistributionManager = New SimulatedDistributionGraphManager(m_PrimarySimResult, True, l_SerializationData, False, True)

		End If

		If g_Context.SimulationResults.IsOptimization Then

			RISKOptimizerWidenInfoPanelIfAppropriate()

		End If

		m_DistributionManager.PrimarySimIndex = m_PrimarySimIndex

		'Update the current manager and ensure that the baseline is appropriately set
		m_DistributionManager.Update()
		' This runs after Update so the baseline reflects the graph as first shown.
		' SetSerializationBaseline ignores later calls.
		SetSerializationBaseline(m_DistributionManager)

		Return m_DistributionManager

	End Function

	Private Sub RISKOptimizerWidenInfoPanelIfAppropriate()

		Try

			' The flag is set only once a RISKOptimizer snapshot exists, so the panel is widened
			' at most once and a width the user changes later is kept.
			If m_RISKOptimizerSupressCheckingInfoPanelWidth Then

				Exit Sub

			End If

			'Don't want to widen the Info Panel unless we're showing an output.
			If Not m_DistributionManager.CurveSources(0).IsOutputOfMostRecentRISKOptimizerRun(g_Context) Then

				Exit Sub

			End If

			'.. and can't be displaying two + simulations on the graph.
			If m_DistributionManager.CurveSources.Count = 2 Then

				If m_DistributionManager.CurveSources(1).Type <> SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation Then

					Exit Sub

				End If

			ElseIf m_DistributionManager.CurveSources.Count > 2 Then

				Exit Sub

			End If

			'Also don't widen if we can't get a RISKOptimizerFirstSimulationDataSnapshot.
			If g_Context.SimulationResults.RISKOptimizerFirstSimulationDataSnapshot IsNot Nothing Then

				' 230 is a lower bound: a wider panel is left as it is.
				If (m_GraphControl.InfoPanelEnabled) AndAlso (m_GraphControl.SplitterWidth(True) < 230) Then

					m_GraphControl.SplitterWidth(True) = 230

				End If

				m_RISKOptimizerSupressCheckingInfoPanelWidth = True

			End If

		Catch ex As Exception
		End Try

	End Sub

	''' <summary>
	''' Updates the primary sensitivity display's tornado chart.
	''' </summary>
	''' <returns>The updated tornado manager.</returns>
	Private Function UpdateSensitivityTornadoManager() As SensitivityTornadoGraphManager

		' The graph type enum is converted implicitly to the tornado calculation format.
		Dim l_SensMethod As SensitivityTornadoFormat = m_SensitivityGraphType

		If m_SensitivityTornadoManager Is Nothing Then

			Dim l_BrowseRecord = g_Context.KnownWorkbooks.BrowseRecord(m_PrimarySimResult)
			Dim l_SerializationData = If((l_BrowseRecord Is Nothing), Nothing, l_BrowseRecord.SensitivityTornadoGraph)
			m_SensitivityTornadoManager = New SensitivityTornadoGraphManager(m_PrimarySimResult, True, l_SerializationData, False)

		End If

		'Set the appropriate sensitivity calculation method into the settings context
		'if necessary, then update the sensitivity graph settings.
		If m_SensitivitySettings.CalculationMethod <> l_SensMethod Then

			m_SensitivitySettings.CalculationMethod = l_SensMethod
			m_SensitivityTornadoManager.MarkGraphDirty()

		End If

		m_SensitivityTornadoManager.SensitivitySettings = m_SensitivitySettings

		'Update the current manager and ensure that the baseline is appropriately set
		m_SensitivityTornadoManager.PrimarySimIndex = m_PrimarySimIndex
		m_SensitivityTornadoManager.Update()
		SetSerializationBaseline(m_SensitivityTornadoManager)

		Return m_SensitivityTornadoManager

	End Function

	''' <summary>
	''' Updates the primary sensitivity display's spider chart.
	''' </summary>
	''' <returns>The updated spider manager.</returns>
	Private Function UpdateSensitivitySpiderManager() As SensitivitySpiderGraphManager

		If m_SensitivitySpiderManager Is Nothing Then

			Dim l_BrowseRecord = g_Context.KnownWorkbooks.BrowseRecord(m_PrimarySimResult)
			Dim l_SerializationData = If((l_BrowseRecord Is Nothing), Nothing, l_BrowseRecord.SensitivitySpiderGraph)
			m_SensitivitySpiderManager = New SensitivitySpiderGraphManager(m_PrimarySimResult, True, l_SerializationData, False)

		End If

		'Update the current manager and ensure that the baseline is appropriately set
		m_SensitivitySpiderManager.SensitivitySettings = m_SensitivitySettings
		m_SensitivitySpiderManager.PrimarySimIndex = m_PrimarySimIndex
		m_SensitivitySpiderManager.Update()
		SetSerializationBaseline(m_SensitivitySpiderManager)

		Return m_SensitivitySpiderManager

	End Function

	''' <summary>
	''' Updates the primary scenarios display: tornado chart built on the scenario definitions.
	''' </summary>
	''' <returns>The updated scenario tornado manager.</returns>
	Private Function UpdatedScenariosManager() As ScenarioTornadoGraphManager

		If m_ScenarioTornadoManager Is Nothing Then

			Dim l_BrowseRecord = g_Context.KnownWorkbooks.BrowseRecord(m_PrimarySimResult)
			Dim l_SerializationData = If((l_BrowseRecord Is Nothing), Nothing, l_BrowseRecord.ScenarioTornadoGraph)
			m_ScenarioTornadoManager = New ScenarioTornadoGraphManager(m_PrimarySimResult, True, l_SerializationData, False)

		End If

		'Choose the selected scenario and ensure that the baseline is appropriately set
		m_ScenarioTornadoManager.DisplayMode = m_ScenarioSettings.DisplayMode
		' This indexes Scenarios directly, so m_SelectedScenario must be in range or this throws.
		m_ScenarioTornadoManager.ScenarioDefinition = m_ScenarioSettings.Scenarios(m_SelectedScenario)
		m_ScenarioTornadoManager.PrimarySimIndex = m_PrimarySimIndex

		m_ScenarioTornadoManager.Update()
		SetSerializationBaseline(m_ScenarioTornadoManager)

		Return m_ScenarioTornadoManager

	End Function

	''' <summary>
	''' Updates the toolbar and/or main menu for the Overlays menus.
	''' </summary>
	Private Sub ConfigureOverlaysMenu()

		Dim l_View As BrowseResultWindowConfiguration = m_View.WindowConfiguration
		l_View.OverlayButtonVisible = True

		'Overlays are not applicable to the spider and scatter sensitivity graphs
		'and make no sense when the primary iteration index is "average", "min", or "max."
		If (m_PrimarySimIndex = -1 OrElse _
		  (m_DisplayMode = BrowseWindowDisplayMode.Sensitivity AndAlso _
		  (m_SensitivityGraphType = SensitivityGraphType.Scatter OrElse _
		  m_SensitivityGraphType = SensitivityGraphType.SpiderChangeInOutputStatistic))) Then

			l_View.OverlayButtonEnabled = False

		Else

			Dim lGraphMgr = ActiveGraphManager
			' ActiveGraphManager is cast without a null check, so the active manager must already
			' exist when menus are configured.
			Dim l_OverlayCount = CType(lGraphMgr, IOneDimensionalCurveGraph).CurveSources.Count

			l_View.OverlayButtonEnabled = True
			' The first curve source is the primary result, so Clear is offered only when there is
			' at least one overlay beyond it.
			l_View.AddOverlayEnabled = (l_OverlayCount < lGraphMgr.Graph.Curves.MaximumAllowed)
			l_View.ClearOverlaysEnabled = (l_OverlayCount > 1)
			l_View.OverlayManagerEnabled = True

		End If

	End Sub

	''' <summary>
	''' Updates the toolbar and/or main menu for the various settings dialogs.
	''' </summary>
	Private Sub ConfigureSettingsMenu()

		Dim l_View As BrowseResultWindowConfiguration = m_View.WindowConfiguration
		l_View.SensitivitySettingsVisible = (m_DisplayMode = BrowseWindowDisplayMode.Sensitivity)
		l_View.ScenarioSettingsVisible = (m_DisplayMode = BrowseWindowDisplayMode.Scenarios)
		l_View.ScenarioDisplayMode = m_ScenarioSettings.DisplayMode

	End Sub

	''' <summary>
	''' Updates things like the state of all the selector widgets with the right values.
	''' </summary>
	Public Sub ConfigureGraphSelectors()

		Dim l_View As BrowseResultWindowConfiguration = m_View.WindowConfiguration

		l_View.DisplayMode = m_DisplayMode

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'The sensitivities and scenarios should only be present if the simulated result
		'is in fact an output.
		l_View.SensitivitiesAndScenariosAllowed = m_PrimarySimResult.IsOutput

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'The appropriate distribution settings.
		If (m_DistributionManager Is Nothing OrElse m_DistributionManager.DistributionGraph Is Nothing) Then

			'No distribution - go with the default this new graph will have in the future.
			l_View.DistributionDisplayFormat = DistDisplayFormat.Automatic
			l_View.DistributionResolvedDisplayFormat = g_Context.Preferences.Graphing.DistPreferredFormat
			l_View.DistributionSecondaryAxisOverlay = DistSecondaryAxisOverlay.None

		Else

			Dim l_Graph As DistributionGraph = m_DistributionManager.DistributionGraph
			l_View.DistributionDisplayFormat = l_Graph.DistributionDisplayFormat
			l_View.DistributionResolvedDisplayFormat = l_Graph.DistributionDisplayFormat_Resolved
			l_View.DistributionSecondaryAxisOverlay = l_Graph.SecondaryAxisDisplay

		End If

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'Sensitivities - only if the primary simulated result represents an output.
		If (m_PrimarySimResult.IsOutput) Then

			' Conditional sensitivity graphs need a single simulation, so they are disabled for
			' the summary index -1.
			l_View.ConditionalSensitivityGraphsAllowed = (m_PrimarySimIndex <> -1)
			l_View.SelectedSensitivityType = m_SensitivityGraphType
			'Also the currently selected scenario
			Dim l_ScenarioNames As New List(Of String)

			For l_ScenarioIndex As Integer = 0 To m_ScenarioSettings.Scenarios.Count - 1

				Dim l_ScenarioDef = m_ScenarioSettings.Scenarios(l_ScenarioIndex)
				' Scenario descriptions are numbered from 1. For example, index 0 is described as
				' scenario 1.
				Dim l_BriefText = l_ScenarioDef.Description(g_Context, l_ScenarioIndex + 1, True)
				l_ScenarioNames.Add(l_BriefText)

			Next l_ScenarioIndex

			l_View.ScenarioDescriptions = l_ScenarioNames
			l_View.SelectedScenario = m_SelectedScenario

		End If

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'CONTROL LOGIC is applied afterward.
		'UNCOVERED CONTROL LOGIC: changing between distributions, sensitivities, scenarios should
		'force the distribution style to Auto.
		If (m_DisplayMode <> BrowseWindowDisplayMode.Distribution) Then

			' Secondary axis overlays are cleared for bubble histogram and bar formats before the
			' format is reset to Auto and Histogram.
			If (l_View.DistributionResolvedDisplayFormat = DistDisplayFormat.BubbleHistogram OrElse _
			 l_View.DistributionResolvedDisplayFormat = DistDisplayFormat.Bar) Then

				l_View.DistributionSecondaryAxisOverlay = DistSecondaryAxisOverlay.None

			End If
			l_View.DistributionDisplayFormat = DistDisplayFormat.Automatic
			l_View.DistributionResolvedDisplayFormat = DistDisplayFormat.RelativeFrequency

		End If
		'UNCOVERED CONTROL LOGIC: anything other than sensitivities resets the selected sensitivity type.
		If (m_DisplayMode <> BrowseWindowDisplayMode.Sensitivity) Then

			l_View.SelectedSensitivityType = SensitivityGraphType.Scatter

		End If

	End Sub

#End Region 'UI builders

#Region "Serialization and Deserialization"

	''' <summary>
	''' Serialize the window state so it can pop back up when restoring an Excel workbook
	''' or recreating in a new add-in instance.
	''' </summary>
	Public Sub SerializeWindowState()

		If m_PrimarySimResult IsNot Nothing Then

			Dim l_ExistingRecord = g_Context.KnownWorkbooks.BrowseRecord(m_PrimarySimResult)
			If l_ExistingRecord Is Nothing Then

				l_ExistingRecord = New BrowseSerializationRecord()

			End If

			With l_ExistingRecord

				.DisplayMode = m_DisplayMode
				.SensitivityGraphType = m_SensitivityGraphType
				'Store nothing in the for-serialization Settings object if the user hasn't
				'configured sensitivity with changed settings - that way we don't also
				'save the default and hog storage space in the XML.
				.ConditionalSensitivitySettings = If((m_SensitivitySettings.Equals(New SensitivitySettings(g_Context, False))), Nothing, m_SensitivitySettings)
				'Also store nothing in the settings object if there are no non-default scenario definitions.
				.ScenarioAnalysisSettings = If((m_ScenarioSettings.Equals(New ScenarioSettings(g_Context, False))), Nothing, m_ScenarioSettings)
				.SelectedScenario = m_SelectedScenario

				' A graph field is replaced only when its manager exists, so state saved earlier
				' for modes not opened this time is kept.
				If m_DistributionManager IsNot Nothing Then

					.DistributionGraph = m_DistributionManager.SerializeGraph()

				End If
				If m_SensitivityTornadoManager IsNot Nothing Then

					.SensitivityTornadoGraph = m_SensitivityTornadoManager.SerializeGraph()

				End If
				If m_SensitivitySpiderManager IsNot Nothing Then

					.SensitivitySpiderGraph = m_SensitivitySpiderManager.SerializeGraph()

				End If
				If m_ScenarioTornadoManager IsNot Nothing Then

					.ScenarioTornadoGraph = m_ScenarioTornadoManager.SerializeGraph()

				End If

			End With

			' The record is written back even when it already existed, so a newly created record
			' is registered under this result.
			g_Context.KnownWorkbooks.BrowseRecord(m_PrimarySimResult) = l_ExistingRecord

		End If

	End Sub

	Private Sub SetSerializationBaseline(ByVal p_GraphManager As GraphManager)

		'No need to set the baseline if we just deserialized.
		'No need to set the baseline if we already did.
		If p_GraphManager IsNot Nothing AndAlso _
		 (p_GraphManager.HasSerializationBaseline OrElse p_GraphManager.GraphWasDeserialized) Then

			'The MarkSerializationBaseline call will overwrite the baseline even if there's
			'an established baseline in place, so we must explicitly prevent it from being called
			'multiple times.
			Return

		End If
		If p_GraphManager IsNot Nothing Then

			p_GraphManager.MarkSerializationBaseline()

		End If

	End Sub

	''' <summary>
	''' Deserialize the state of the Browse Window so it can pop back up when
	''' restoring an Excel workbook.
	''' </summary>
	Public Sub DeserializeWindowState()

		' This is keyed by m_PrimarySimResult, which must not be Nothing when this is called.
		Dim l_SerializationData As BrowseSerializationRecord = g_Context.KnownWorkbooks.BrowseRecord(m_PrimarySimResult)

		If l_SerializationData Is Nothing Then

			m_DisplayMode = BrowseWindowDisplayMode.Distribution
			m_SensitivityGraphType = g_Context.Preferences.SensitivityPreferredMethod
			m_SensitivitySettings = New SensitivitySettings(g_Context, False)
			m_ScenarioSettings = New ScenarioSettings(g_Context, False)
			m_SelectedScenario = 0

		Else

			With l_SerializationData

				m_DisplayMode = .DisplayMode
				m_SensitivityGraphType = .SensitivityGraphType
				' Nothing here means the default settings were in use when saved. It is replaced
				' with a fresh default just below.
				m_SensitivitySettings = .ConditionalSensitivitySettings

				If m_SensitivitySettings Is Nothing Then

					m_SensitivitySettings = New SensitivitySettings(g_Context, False)

				End If

				m_ScenarioSettings = .ScenarioAnalysisSettings

				If m_ScenarioSettings Is Nothing Then

					m_ScenarioSettings = New ScenarioSettings(g_Context, False)

				End If

				m_SelectedScenario = .SelectedScenario

			End With

		End If

	End Sub

#End Region 'Serialization and Deserialization

#Region "Graph interactivity event handlers"

	''' <summary>
	''' Handler for when the graph changes.
	''' </summary>
	Private Sub Graph_GraphChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GraphControl.GraphChange

		' Graph changes are skipped while m_IgnoreGraphChangeEvent is set. Any failure during the
		' resulting update is swallowed so the graph control's event is never interrupted.
		If (Not m_IgnoreGraphChangeEvent) Then

			Try

				UpdateWindowInternal(UpdateWindowMode.GraphChangeEvent, False)

			Catch

			End Try

		End If

	End Sub

	''' <summary>
	''' Determine whether a drag is being requested.
	''' </summary>
	''' <param name="p_Sender">The graph initializing the drag.</param>
	''' <param name="e">Drag operation information.</param>
	Private Sub GraphDragStart(ByVal p_Sender As Object, ByVal e As GraphStartDragEventArgs) Handles m_GraphControl.StartDrag

		If m_DisplayMode = BrowseWindowDisplayMode.Distribution Then

			' Spider graphs have no drag source, so they fall through to the final branch.
			e.DragOccurred = DistributionDragStart(e.Location)

		ElseIf m_DisplayMode = BrowseWindowDisplayMode.Sensitivity And Not (m_SensitivityGraphType = SensitivityGraphType.SpiderChangeInOutputStatistic) Then

			'Spider graphs are not supported here.
			e.DragOccurred = SensitivityTornadoDragStart(e.Location)

		ElseIf m_DisplayMode = BrowseWindowDisplayMode.Scenarios Then

			e.DragOccurred = ScenarioTornadoDragStart(e.Location)

		Else
			'No drag support by default.
			e.DragOccurred = False

		End If

	End Sub

	''' <summary>
	''' The "Simulated Result" flavor of the drag-start operation used when dragging
	''' from the primary distribution view and the overlays.
	''' </summary>
	''' <param name="p_Location">Coordinates of the mouse pointer on the graph.</param>
	''' <returns>True if the drag was initiated; false otherwise.</returns>
	Private Function DistributionDragStart(ByVal p_Location As Point) As Boolean

		Dim l_DataObject As New DataObject()

		'Only allow dragging if the primary index isn't a summary index.
		If m_PrimarySimIndex = -1 Then

			Return False

		End If

		' The controller itself is the payload. GetBrowseWindowDragSource in the receiving window
		' reads it back under this same key.
		l_DataObject.SetData("BrowseWindowDrag", Me)
		' DoDragDrop returns only when the drag ends, so True means a drag took place, not that
		' anything was dropped.
		m_GraphControl.DoDragDrop(l_DataObject, DragDropEffects.Copy)
		Return True

	End Function

	''' <summary>
	''' The "2D Simulated Result" flavor of the drag-start operation used when
	''' dragging from the tornado display.
	''' </summary>
	''' <param name="p_Location">Coordinates of the mouse pointer on the graph.</param>
	''' <returns>True if the drag was initiated; false otherwise.</returns>
	Private Function SensitivityTornadoDragStart(ByVal p_Location As Point) As Boolean

		Try

			Dim l_Entry As TwoDSimulatedResultReference = IdentifyTornadoDragSource(m_SensitivityTornadoManager.SensitivityGraph, p_Location)
			If l_Entry Is Nothing Then

				Return False

			End If

			Dim l_DataObject As New DataObject()
			l_DataObject.SetData("DummyDragData", m_GraphControl)
			' The dummy drag is used only so the user can point at a destination. Once it returns
			' on release, the scatter window opens at the cursor position.
			m_GraphControl.DoDragDrop(l_DataObject, DragDropEffects.Copy)

			If (Not m_View.WindowConfiguration.SupportsScatterPlots) Then

				g_Context.DisplayFormMessage(Form, g_Context.CommonString(CommonString.M_ParentWindowRequestsScatter, Nothing, Nothing, Nothing), Nothing)
				Return False

			End If

			Dim l_WinCont As ScatterGraphWindowController
			Select Case m_SensitivityGraphType

				Case SensitivityGraphType.Scatter
					' Only the scatter calculation passes the sensitivity settings as highlight
					' options. Other tornado methods open the scatter window without highlighting.
					l_WinCont = New ScatterGraphWindowController(l_Entry, New ScatterGraphHighlightOptions(m_SensitivitySettings))
				Case Else
					l_WinCont = New ScatterGraphWindowController(l_Entry, Nothing)

			End Select
			l_WinCont.Display(New FormPosition(Cursor.Position, True, 1.0))

			Return True

		Catch

			Return False

		End Try

	End Function

	''' <summary>
	''' The "2D Simulated Result" flavor of the drag-start operation used when
	''' dragging from the scenario tornado display.
	''' </summary>
	''' <param name="p_Location">Coordinates of the mouse pointer on the graph.</param>
	''' <returns>True if the drag was initiated; false otherwise.</returns>
	Private Function ScenarioTornadoDragStart(ByVal p_Location As Point) As Boolean

		Try

			Dim l_Entry As TwoDSimulatedResultReference = IdentifyTornadoDragSource(m_ScenarioTornadoManager.ScenarioGraph, p_Location)
			If l_Entry Is Nothing Then

				Return False

			End If

			Dim l_DataObject As New DataObject()
			l_DataObject.SetData("DummyDragData", m_GraphControl)
			m_GraphControl.DoDragDrop(l_DataObject, DragDropEffects.Copy)

			If (Not m_View.WindowConfiguration.SupportsScatterPlots) Then

				g_Context.DisplayFormMessage(Form, g_Context.CommonString(CommonString.M_ParentWindowRequestsScatter, Nothing, Nothing, Nothing), Nothing)
				Return False

			End If

			' Highlighting follows the selected scenario, so m_SelectedScenario must be a valid
			' index into Scenarios.
			Dim l_WinCont As New ScatterGraphWindowController(l_Entry, New ScatterGraphHighlightOptions(m_ScenarioSettings.Scenarios(m_SelectedScenario)))
			l_WinCont.Display(New FormPosition(Cursor.Position, True, 1.0))

			Return True

		Catch

			Return False

		End Try

	End Function

	''' <summary>
	''' Used for both sensitivity and scenario analysis: determine what entry is the source of a tornado drag.
	''' </summary>
	''' <param name="p_Graph">The TornadoMultiGraph on display, either the sensitivity or the scenario version.</param>
	''' <param name="p_Location">Mouse pointer coordinates.</param>
	''' <returns>The entry under the mouse pointer or nothing if there is none.</returns>
	Private Function IdentifyTornadoDragSource(ByVal p_Graph As TornadoMultiGraph, _
	 ByVal p_Location As Point) As TwoDSimulatedResultReference

		Dim l_HitCurve As Object = Nothing
		Dim l_HitDatum As Object = Nothing

		' Only a hit on a datum yields a drag source. Hits on axes, labels or empty space return
		' Nothing.
		If p_Graph.HitTest(p_Location.X, p_Location.Y, l_HitCurve, l_HitDatum) <> HitTestType.TornadoBar Then _
		 Return Nothing

		Dim l_Curve = DirectCast(l_HitCurve, TornadoMultiCurve)

		Return DirectCast(l_HitDatum, TwoDSimulatedResultReference)

	End Function

	''' <summary>
	''' Handles presentation of drag feedback.
	''' </summary>
	Private Sub GraphControl_GiveFeedback(ByVal sender As Object, ByVal e As GiveFeedbackEventArgs) Handles m_GraphControl.GiveFeedback

		If m_DisplayMode = BrowseWindowDisplayMode.Distribution Then

			'Display custom cursor when dragging a simulated result
			e.UseDefaultCursors = False
			' The Copy effect is granted only by GraphControl_DragEnter over another distribution
			' window. Anywhere else the not-draggable pointer is shown.
			Cursor.Current = If((e.Effect = DragDropEffects.Copy), CustomCursors.GetCustomCursor(CustomCursor.DistributionOverlay), CustomCursors.GetCustomCursor(CustomCursor.NoDrop))

		ElseIf m_DisplayMode = BrowseWindowDisplayMode.Sensitivity Or m_DisplayMode = BrowseWindowDisplayMode.Scenarios Then

			e.UseDefaultCursors = False
			Cursor.Current = CustomCursors.GetCustomCursor(CustomCursor.Scatter)

		Else

			'Use default cursor; display "NoDrop" whenever not over drop target
			e.UseDefaultCursors = True
			Cursor.Current = Cursors.No

		End If

	End Sub

	''' <summary>
	''' Allow the graph control to accept a drag-and-drop.
	''' </summary>
	''' <param name="sender">The other GraphControl.</param>
	''' <param name="e">Information about the drop.</param>
	Private Sub GraphControl_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles m_GraphControl.DragEnter

		Dim l_Source = GetBrowseWindowDragSource(e.Data)

		'Get the source controller object
		If ((l_Source IsNot Nothing) AndAlso _
		 (l_Source IsNot Me) AndAlso _
		 (m_DisplayMode = BrowseWindowDisplayMode.Distribution) AndAlso _
		 (l_Source.m_DisplayMode = BrowseWindowDisplayMode.Distribution) AndAlso _
		 (m_PrimarySimIndex <> -1)) Then

			e.Effect = DragDropEffects.Copy

		End If

	End Sub

	''' <summary>
	''' Add the dragged overlay to the list of overlays.
	''' </summary>
	''' <param name="sender">The other browse window control.</param>
	''' <param name="e">Information about the drop.</param>
	Private Sub GraphControl_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles m_GraphControl.DragDrop

		Dim l_Source = GetBrowseWindowDragSource(e.Data)

		'Get the source controller object
		If ((l_Source IsNot Nothing) AndAlso _
		 (l_Source IsNot Me) AndAlso _
		 (m_DisplayMode = BrowseWindowDisplayMode.Distribution) AndAlso _
		 (l_Source.m_DisplayMode = BrowseWindowDisplayMode.Distribution)) Then

			Dim l_ExistOverlays = m_DistributionManager.CurveSources
			' Dropping onto a graph that already has the maximum number of curves changes nothing.
			Dim l_RemainingSpaceAvailable = m_DistributionManager.Graph.Curves.MaximumAllowed - l_ExistOverlays.Count
			If l_RemainingSpaceAvailable <= 0 Then

				Exit Sub

			End If

			' The source window's own curve list is read directly, and its entries are appended to
			' this window's list.
			Dim l_IncomingSources = l_Source.m_DistributionManager.CurveSources
			Dim l_AddList As New List(Of SimulatedResultReference)

			''''''
			'Check to see if the drop source is the whole Overlays list from the source sim
			Dim l_SingleTestSource As SimulatedResultReference
			' A pair made of a simulated input followed by the input distribution of the same item
			' is treated as one unit. Only the simulated input is added, and the per-source loop
			' below is skipped.
			If (l_IncomingSources.Count = 2) Then

				l_SingleTestSource = l_IncomingSources(0)
				If (l_SingleTestSource.Type = SimulatedResultReferenceType.SimulatedInput) Then

					l_SingleTestSource = l_IncomingSources(1)
					If (l_SingleTestSource.Type = SimulatedResultReferenceType.SimulatedInput) Then

						'This should guarantee that the two sources are in the correct relative position
						l_SingleTestSource = l_IncomingSources(0)
						If l_SingleTestSource.ItemIndex = l_IncomingSources(1).ItemIndex Then

							l_AddList.Add(l_IncomingSources(0))
							GoTo AddPhase

						End If

					End If

				End If

			End If

			'Add the sources that aren't already present
			For Each l_IncomingSource In l_IncomingSources

				' The number added is capped by the free curve slots. For example, a maximum of 10
				' with 8 present adds at most 2.
				If l_AddList.Count >= l_RemainingSpaceAvailable Then

					Exit For

				End If

				' Duplicates are judged with Equivalent at this window's primary index, so a
				' source already shown is not added twice.
				l_SingleTestSource = l_ExistOverlays.Find(New Predicate(Of SimulatedResultReference)( _
				 Function(p) SimulatedResultReference.Equivalent(p, l_IncomingSource, m_PrimarySimIndex)))

				' The RISKOptimizer overlay is never copied from another window.
				If (Not l_SingleTestSource.IsEmpty) OrElse (l_IncomingSource.Type = SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation) Then

					'Data source is already in overlay list, do nothing.

				Else

					'Data source is not in the list and should be added.
					l_AddList.Add(l_IncomingSource)

				End If

			Next l_IncomingSource

			'Do the addition of overlays and update the display.
AddPhase:
			If l_AddList.Count > 0 Then

				l_ExistOverlays.AddRange(l_AddList)
				m_DistributionManager.CurveSources = l_ExistOverlays
				UpdateWindowInternal(UpdateWindowMode.Full, False)

			End If

		End If

	End Sub

	''' <summary>
	''' Common code to retrieve a Browse Window object pointer from the incoming DragEventArgs data blob.
	''' </summary>
	''' <param name="p_DragData">Drag event information.</param>
	''' <returns>Source pointer or nothing if the source is invalid.</returns>
	Private Function GetBrowseWindowDragSource(ByVal p_DragData As IDataObject) As BrowseResultsWindowController

		Dim l_Relay = p_DragData.GetData("BrowseWindowDrag")
		If l_Relay Is Nothing Then

			Return Nothing

		End If

		' Any payload that is not a browse controller, such as the tornado dummy data, yields
		' Nothing, and the drop is ignored.
		Return TryCast(l_Relay, BrowseResultsWindowController)

	End Function

	''' <summary>
	''' Respond to an incoming request to display the current graph data in
	''' Excel using Chart In Excel.
	''' </summary>
	Private Sub GraphControl_ChartInExcelRequest(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GraphControl.ChartInExcelRequest

		Try
			If m_GraphControl.Graph.ChartInExcelInteractive(Form) Is Nothing Then

				'Do nothing - windows that support multiple charts will return a valid
				'reference even when the data range was not selected.
				Exit Sub

			End If

			' After charting, the user may be on another sheet. There the callout would point at a
			' cell that is not visible, so it is removed.
			If Not XLWorksheet.Equivalent(XLRange.ParentWorksheet(m_ExcelCell), _
			 g_ExcelApplication.ActiveSheet) Then

				'Not on the right sheet, throw away our cell update callout.
				RemoveCallout()

			Else

				'On the right sheet, force our origination cell to be selected.
				XLRange.SetAsSelection(m_ExcelCell, False)

			End If

		Catch ex As Exception

			g_Context.DisplayAppException(ex, "Chart in Excel failed.", False)

		End Try

	End Sub

#End Region 'Graph interactivity event handlers

#Region "Event handlers from the UI window instance"

	''' <summary>
	''' Handle a change in the active Simulation number.
	''' </summary>
	''' <param name="p_SimIndex">The newly selected simulation index.</param>
	Private Sub ActiveSimulationChanged(ByVal p_SimIndex As Integer) Handles m_View.ActiveSimulationChanged

		m_PrimarySimIndex = p_SimIndex
		UpdateWindowInternal(UpdateWindowMode.Full, False)

	End Sub

	''' <summary>
	''' Handle a request to display the filter dialog.
	''' </summary>
	Private Sub DisplayFilterDialog() Handles m_View.DisplayFilterDialog

		SingleFilterDialogController.Display(m_PrimarySimResult, Form)
		' Filter changes alter every graph's data, so all graphs are marked dirty, not only the
		' active one.
		MarkAllGraphsDirty()
		UpdateWindowInternal(UpdateWindowMode.Full, False)

	End Sub

	''' <summary>
	''' Handle request to change the display mode.
	''' </summary>
	''' <param name="p_NewDisplayMode">New display mode.</param>
	Private Sub DisplayModeChanged(ByVal p_NewDisplayMode As BrowseWindowDisplayMode) Handles m_View.DisplayModeChanged

		m_DisplayMode = p_NewDisplayMode
		UpdateWindowInternal(UpdateWindowMode.Full, False)

	End Sub

	''' <summary>
	''' Handle a request to change the sensitivity graph type.
	''' </summary>
	''' <param name="p_SensitivityGraphType">New sensitivity graph type.</param>
	Private Sub SensitivityGraphTypeSelected(ByVal p_SensitivityGraphType As SensitivityGraphType) Handles m_View.SensitivityGraphTypeSelected

		m_DisplayMode = BrowseWindowDisplayMode.Sensitivity
		m_SensitivityGraphType = p_SensitivityGraphType
		UpdateWindowInternal(UpdateWindowMode.Full, False)

	End Sub

	''' <summary>
	''' Change the currently selected scenario.
	''' </summary>
	''' <param name="p_ScenarioIndex">Zero-based index for the scenario to set to display.</param>
	Private Sub ScenarioSelected(ByVal p_ScenarioIndex As Integer) Handles m_View.SelectedScenarioChanged

		m_DisplayMode = BrowseWindowDisplayMode.Scenarios
		m_SelectedScenario = p_ScenarioIndex
		UpdateWindowInternal(UpdateWindowMode.Full, False)

	End Sub

	''' <summary>
	''' Act upon a request to change the scenario analysis display mode.
	''' </summary>
	Private Sub ScenarioDisplayModeChanged(ByVal selectedDisplayMode As ScenarioDisplayMode) Handles m_View.ScenarioDisplayModeChanged

		m_ScenarioSettings.DisplayMode = selectedDisplayMode
		UpdateWindowInternal(UpdateWindowMode.Full, False)

	End Sub

	''' <summary>
	''' Handle the display of the formatting options dialog.
	''' </summary>
	Private Sub DisplayGraphFormattingOptions() Handles m_View.DisplayGraphFormattingOptions

		Try

			'Have the Graph object code handle all of it.
			ActiveGraphManager.Graph.ShowOptionsDialog()

		Catch ex As Exception

			g_Context.DisplayAppException(ex, "Unable to change graph formatting options", False)

		End Try

	End Sub

	''' <summary>
	''' Handle the display of sensitivity settings.
	''' </summary>
	Private Sub DisplaySensitivitySettings() Handles m_View.DisplaySensitivitySettings

		Dim l_Mode As ISensitivitySettingsDialog.DisplayMode
		l_Mode = If((m_SensitivityGraphType = SensitivityGraphType.SpiderChangeInOutputStatistic), ISensitivitySettingsDialog.DisplayMode.SpiderGraph, ISensitivitySettingsDialog.DisplayMode.TornadoGraph)

		If SensitivitySettingsDialogController.Display(m_SensitivitySettings, l_Mode, Form) Then

			' In tornado and scatter mode the dialog can change the calculation method, and the
			' selected graph type follows it. Spider keeps its type.
			If (l_Mode = ISensitivitySettingsDialog.DisplayMode.TornadoGraph) Then

				m_SensitivityGraphType = m_SensitivitySettings.CalculationMethod

			End If

			' Both sensitivity managers share m_SensitivitySettings, so both are marked dirty
			' after an accepted change.
			If m_SensitivityTornadoManager IsNot Nothing Then

				m_SensitivityTornadoManager.MarkGraphDirty()

			End If

			If m_SensitivitySpiderManager IsNot Nothing Then

				m_SensitivitySpiderManager.MarkGraphDirty()

			End If

			UpdateWindowInternal(UpdateWindowMode.Full, False)

		End If

	End Sub


	''' <summary>
	''' Handle the display of scenario settings.
	''' </summary>
	Private Sub DisplayScenarioSettings() Handles m_View.DisplayScenarioSettings

		If ScenarioSettingsDialogController.Display(m_ScenarioSettings, Form, _
		 IScenarioSettingsDialog.DisplayMode.Standard) Then

			UpdateWindowInternal(UpdateWindowMode.Full, False)

		End If

	End Sub

	''' <summary>
	''' Handle display of the summary statistics percentile defaults dialog.
	''' </summary>
	Private Sub DisplayPercentileDefaultsDialog() Handles m_View.DisplayPercentileDefaultsDialog

		If (PercentileDefaultsDialogController.Display(Form)) Then

			' Percentile defaults feed every graph's statistics, so all graphs are recomputed.
			MarkAllGraphsDirty()
			UpdateWindowInternal(UpdateWindowMode.Full, False)

		End If

	End Sub

	''' <summary>
	''' Add an overlay to the current graph.
	''' </summary>
	''' <param name="p_SelectedOverlays">Overlays to add or nothing to have them chosen by the user.</param>
	Public Sub AddOverlay(Optional ByVal p_SelectedOverlays As IEnumerable(Of SimulatedResultReference) = Nothing) Handles m_View.AddOverlay

		Dim l_GraphMgr As GraphManager = ActiveGraphManager
		Dim l_OverlayMgr As IOneDimensionalCurveGraph = CType(l_GraphMgr, IOneDimensionalCurveGraph)
		Dim l_ExistOverlays As List(Of SimulatedResultReference) = l_OverlayMgr.CurveSources
		' No free curve slots means nothing can be added, so the picker is not even shown.
		Dim l_RemainingSpaceAvailable As Integer = l_GraphMgr.Graph.Curves.MaximumAllowed - l_ExistOverlays.Count
		If l_RemainingSpaceAvailable <= 0 Then

			Exit Sub

		End If

		Dim l_Selected = p_SelectedOverlays

		If l_Selected Is Nothing Then

			' The user picks between 1 and 100 references. Cancelling returns Nothing and leaves
			' the overlays unchanged.
			l_Selected = ModelSelection.QueryUserForModelReferences(SimulatedResultReferenceType.INVALID, Nothing, "", 1, 100, -1, False)
			If l_Selected Is Nothing Then

				Exit Sub

			End If

		End If

		Dim l_AddList As New List(Of SimulatedResultReference)

		For Each l_SrcRef In l_Selected

			If l_AddList.Count >= l_RemainingSpaceAvailable Then

				Exit For

			End If

			' Matching is by type and item only, ignoring the simulation index, so the same item
			' is not overlaid twice.
			Dim l_ExistOverlay = l_ExistOverlays.Find(New _
			 Predicate(Of SimulatedResultReference)(Function(p) p.Type = l_SrcRef.Type AndAlso p.ItemIndex = l_SrcRef.ItemIndex))
			If l_ExistOverlay.IsEmpty Then

				l_AddList.Add(l_SrcRef)

			End If

		Next

		'Do the addition of overlays and update the display.
		If l_AddList.Count > 0 Then

			l_ExistOverlays.AddRange(l_AddList)
			l_OverlayMgr.CurveSources = l_ExistOverlays
			UpdateWindowInternal(UpdateWindowMode.Full, False)

		End If

	End Sub

	''' <summary>
	''' Clear all overlays from the graph.
	''' </summary>
	Private Sub ClearOverlays() Handles m_View.ClearOverlays

		Dim l_OverlayMgr As IOneDimensionalCurveGraph = CType(ActiveGraphManager, IOneDimensionalCurveGraph)
		Dim l_Curves As List(Of SimulatedResultReference) = l_OverlayMgr.CurveSources

		If l_Curves.Count <= 1 Then

			Exit Sub

		End If

		' The first curve is the primary result and is always kept. For example, 4 curves leave 1
		' and 3 are removed.
		l_Curves.RemoveRange(1, l_Curves.Count - 1)

		'First check for any contextual special case that affects the removal of the special overlay,
		'and if need be, change that context so the special overlay won't be inappropriately re-added.
		If (m_DisplayMode = BrowseWindowDisplayMode.Distribution) Then

			' The manager's current sources are compared with the trimmed list before the trimmed
			' list is assigned, so the manager can tell that the RISKOptimizer overlay was
			' removed.
			RISKOptimizerCheckIfSpecialOverlayRemoved(l_OverlayMgr.CurveSources, l_Curves)

		End If

		l_OverlayMgr.CurveSources = l_Curves
		UpdateWindowInternal(UpdateWindowMode.Full, False)

	End Sub

	Private Sub RISKOptimizerCheckIfSpecialOverlayRemoved(ByVal p_OriginalList As List(Of SimulatedResultReference), _
	 ByVal p_NewList As List(Of SimulatedResultReference))

		Try

			If (ListIncludesRISKOptimizerOverlay(p_OriginalList) = True _
			 AndAlso ListIncludesRISKOptimizerOverlay(p_NewList) = False) Then

				' Once the user removes the RISKOptimizer overlay, this flag stops it from being
				' added back automatically.
				m_DistributionManager.RiskOptAutomaticOverlayPermitted = False

			End If

		Catch ex As Exception


		End Try

	End Sub

	Private Function ListIncludesRISKOptimizerOverlay(ByVal p_List As List(Of SimulatedResultReference)) As Boolean

		If p_List Is Nothing Then

			Return False

		Else

			' Find returns an empty reference when nothing matches, so a non-empty result means
			' the overlay is present.
			Return Not p_List.Find(New Predicate(Of SimulatedResultReference _
			 )(Function(p) p.Type = SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation)).IsEmpty

		End If

	End Function

	''' <summary>
	''' Display the overlay manager.
	''' </summary>
	Private Sub DisplayOverlayManager() Handles m_View.DisplayOverlayManager

		Dim l_GraphMgr As GraphManager = ActiveGraphManager
		Dim l_OverlayMgr As IOneDimensionalCurveGraph = CType(l_GraphMgr, IOneDimensionalCurveGraph)
		Dim l_Curves As List(Of SimulatedResultReference) = l_OverlayMgr.CurveSources

		' The curve list is edited in place by the dialog. It is assigned back only when the
		' dialog returns True.
		If (BrowseResultsOverlayDialogController.Display(Form, l_Curves, l_GraphMgr.Graph.Curves.MaximumAllowed, _
		 (m_DisplayMode = BrowseWindowDisplayMode.Distribution), True)) Then

			If (m_DisplayMode = BrowseWindowDisplayMode.Distribution) Then

				RISKOptimizerCheckIfSpecialOverlayRemoved(l_OverlayMgr.CurveSources, l_Curves)

			End If

			l_OverlayMgr.CurveSources = l_Curves
			' The primary index follows whatever curve the dialog left first, because the dialog
			' may reorder or replace curves.
			m_PrimarySimIndex = l_Curves(0).SimIndex
			UpdateWindowInternal(UpdateWindowMode.Full, False)

		End If

	End Sub

	''' <summary>
	''' Restore all settings to their defaults.
	''' </summary>
	Private Sub ResetSettingsToDefaults() Handles m_View.ResetSettingsToDefaults
		Try

			' Saved records are cleared so the manager rebuilt below starts from defaults rather
			' than from the state just discarded.
			g_Context.KnownWorkbooks.ClearMatchingBrowseRecords(m_PrimarySimResult, False)
			Select Case m_DisplayMode

				Case BrowseWindowDisplayMode.Distribution

					If m_DistributionManager IsNot Nothing Then

						m_DistributionManager.Dispose()
						m_DistributionManager = Nothing

					End If

				Case BrowseWindowDisplayMode.Sensitivity

					' Only the manager for the active view is disposed. The managers for other
					' views keep their state.
					If m_SensitivityGraphType = SensitivityGraphType.SpiderChangeInOutputStatistic Then

						If m_SensitivitySpiderManager IsNot Nothing Then

							m_SensitivitySpiderManager.Dispose()
							m_SensitivitySpiderManager = Nothing

						End If

					ElseIf m_SensitivityTornadoManager IsNot Nothing Then

						m_SensitivityTornadoManager.Dispose()
						m_SensitivityTornadoManager = Nothing

					End If

					m_SensitivitySettings = New SensitivitySettings(g_Context, False)
					If m_SensitivityGraphType <> SensitivityGraphType.SpiderChangeInOutputStatistic Then

						' For tornado and scatter views the graph type follows the default
						' calculation method, keeping the two in step after the reset.
						m_SensitivityGraphType = m_SensitivitySettings.CalculationMethod

					End If
					If m_SensitivitySpiderManager IsNot Nothing Then

						m_SensitivitySpiderManager.SensitivitySettings = m_SensitivitySettings

					End If
					If m_SensitivityTornadoManager IsNot Nothing Then

						m_SensitivityTornadoManager.SensitivitySettings = m_SensitivitySettings

					End If
				Case BrowseWindowDisplayMode.Scenarios

					'Get rid of them
					m_ScenarioSettings = New ScenarioSettings(g_Context, False)
					If m_ScenarioTornadoManager IsNot Nothing Then

						m_ScenarioTornadoManager.Dispose()
						m_ScenarioTornadoManager = Nothing

					End If

			End Select

			UpdateWindowInternal(UpdateWindowMode.Full, False)

		Catch ex As Exception

			g_Context.DisplayAppException(ex, g_Context.CommonString(CommonString.ErrorResettingDefaults), False)

		End Try

	End Sub

	''' <summary>
	''' Handle a changed switch to enable or disable the Browse Results Window as a browse controller.
	''' </summary>
	Private Sub UseAsBrowseWindowChanged(ByVal p_IsBrowseWindow As Boolean) Handles m_View.UseAsBrowseWindowChanged

		' Passing Nothing hands control away from this window. Passing Me makes this window the
		' browse controller.
		g_ExcelInterface.ChangeBrowseController(If((p_IsBrowseWindow), Me, Nothing))

	End Sub

	''' <summary>
	''' Handle an incoming request to fit the distribution of the current simulated result.
	''' </summary>
	Private Sub FitDistribution() Handles m_View.FitDistribution

		Try

			Dim l_DataSnapshot As DataSnapshot = m_PrimarySimResult.DataSnapshot
			If l_DataSnapshot Is Nothing Then

				' The displayable exception is caught below and shown to the user, so a missing
				' snapshot ends the fit without further work.
				Throw New PalDisplayableException(Localizer.Message("NoDataFit", Nothing, Nothing, Nothing))

			End If

			Dim l_FitDefinition As New FitDefinition(g_Context, l_DataSnapshot, m_PrimarySimResult.DescriptionForGraph(True))
			DistributionFitting.PerformFitInteractively(l_FitDefinition, False, Form)

		Catch ex As Exception

			g_Context.DisplayAppException(ex, "Unable to fit results.", False)

		End Try

	End Sub

	''' <summary>
	''' Used to send a timer event to perform state validation.
	''' </summary>
	Private Sub TimerTick() Handles m_View.TimerUpdate

		Try

			' Browsing stops while Excel's Backstage view is open. Errors from querying Excel are
			' ignored so the timer keeps running.
			If g_ExcelInterface.UIMode = InterfaceMode.BrowsingResults AndAlso XLWindow.BackstageViewIsOpen(g_ExcelApplication.ActiveWindow) Then

				g_ExcelInterface.StopBrowsingResults(False)

			End If

		Catch ex As Exception

		End Try

	End Sub

	''' <summary>
	''' Respond to a request to copy graph data to the clipboard.
	''' </summary>
	Private Sub CopyDataToClipboard() Handles m_View.CopyDataToClipboard

		Dim l_GraphValues = GetSimResultReferenceList()
		If ResultCommands.CopyDataToClipboard(Me.Form, l_GraphValues, False, False, False) Then

			g_Context.Telemetry.RecordEvent_BrowseWindow_CopyData()

		End If

	End Sub

	''' <summary>
	''' Respond to a request to send graph data to Excel.
	''' </summary>
	Public Sub ExportDataToExcel() Handles m_View.ExportDataToExcel

		Dim l_Report As Report = Nothing
		Dim l_GraphValues = GetSimResultReferenceList()
		If ResultCommands.ExportDataToExcel(Me.Form, l_GraphValues, False, l_Report) Then

			' This relies on ExportDataToExcel setting l_Report whenever it returns True.
			g_Context.Telemetry.RecordEvent_BrowseWindow_ExportData(l_Report.DevExReport.ReportWhichExcelWorkbook.ToString())

		End If

	End Sub

	''' <summary>
	''' Handle a navigation keypress on the form.
	''' </summary>
	Private Sub NavigationKeyPressedInForm(ByVal p_Backwards As Boolean, ByRef p_Handled As Boolean) Handles m_View.NavigationKeyPressed

		' The key is reported as handled only in browse mode. Otherwise the form's default
		' handling of the key goes ahead.
		p_Handled = m_BrowseModeController
		If (m_BrowseModeController) Then

			NavigationKeyPressed(p_Backwards)

		End If

	End Sub

	''' <summary>
	''' Handle navigation keystrokes in Excel.
	''' </summary>
	''' <param name="p_Backwards">True if navigating backwards through the sim results.</param>
	Private Sub NavigationKeyPressedInExcel(ByVal p_Backwards As Boolean)

		NavigationKeyPressed(p_Backwards)

	End Sub

#End Region 'Event handlers from the UI window instance

#Region "Helpers"

	''' <summary>
	''' Get the graph manager for the current display mode.
	''' </summary>
	Private ReadOnly Property ActiveGraphManager As GraphManager
		Get
			' A manager may still be Nothing if its view has not been built yet. Callers that cast
			' the result need the view already updated.
			Select Case m_DisplayMode

				Case BrowseWindowDisplayMode.Distribution

					Return m_DistributionManager

				Case BrowseWindowDisplayMode.Sensitivity

					If m_SensitivityGraphType = SensitivityGraphType.SpiderChangeInOutputStatistic Then

						Return m_SensitivitySpiderManager

					Else

						Return m_SensitivityTornadoManager

					End If

				Case BrowseWindowDisplayMode.Scenarios

					Return m_ScenarioTornadoManager

				Case Else

					Return Nothing

			End Select
		End Get
	End Property

	''' <summary>
	''' Build the list of simulated result references whose data is shown on the active graph.
	''' </summary>
	Private Function GetSimResultReferenceList() As IEnumerable(Of SimulatedResultReference)

		Dim l_CurveSources As List(Of SimulatedResultReference) = CType(ActiveGraphManager, IOneDimensionalCurveGraph).CurveSources
		Dim l_Result As New List(Of SimulatedResultReference)

		If m_PrimarySimIndex >= 0 Then

			For Each l_CurveSource In l_CurveSources

				' Only simulated data is exported. Other source kinds, such as InputDistribution,
				' are skipped.
				If l_CurveSource.Type = SimulatedResultReferenceType.SimulatedInput Or _
				 l_CurveSource.Type = SimulatedResultReferenceType.SimulatedOutput Or _
				 l_CurveSource.Type = SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation Then

					If l_CurveSource.Type = SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation Then

						' The RISKOptimizer overlay is exported only when its first-simulation
						' snapshot exists.
						If g_Context.SimulationResults.RISKOptimizerFirstSimulationDataSnapshot IsNot Nothing Then

							l_Result.Add(New SimulatedResultReference(l_CurveSource, m_PrimarySimIndex))

						End If

					Else

						l_Result.Add(New SimulatedResultReference(l_CurveSource, m_PrimarySimIndex))

					End If

				End If

			Next

		Else

			' A summary index has no single simulation to export, so the primary source is
			' exported for the first simulations only, up to 10. For example, 25 completed gives
			' indices 0 to 9 and 3 completed gives 0 to 2.
			For l_SimIndex As Integer = 0 To Math.Min(g_Context.SimulationResults.NumCompletedSimulations, 10) - 1

				l_Result.Add(New SimulatedResultReference(l_CurveSources(0), l_SimIndex))

			Next l_SimIndex

		End If

		Return l_Result

	End Function

#End Region 'Helpers

End Class
