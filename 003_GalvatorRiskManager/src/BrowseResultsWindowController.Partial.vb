Imports Galvator.Risk.MainUI
Imports Galvator.DT.Core
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Graphing

''' <summary>
''' Browse window state and the common update path that every handler of the main part calls.
''' </summary>
Partial Friend Class BrowseResultsWindowController

	''' <summary>
	''' How much of the window an update rebuilds.
	''' </summary>
	Private Enum UpdateWindowMode
		FirstUpdate      'Form load: graph built and attached, Excel navigation keys hooked up
		Full             'Graph rebuilt (if dirty) and attached, selectors and menus refreshed
		GraphChangeEvent 'The user changed the graph itself: selectors and menus only
	End Enum

	Private m_PrimarySimResult As SimulatedResult
	Private m_PrimarySimIndex As Integer
	Private m_ExcelCell As Microsoft.Office.Interop.Excel.Range
	Private m_BrowseModeController As Boolean
	Private m_Callout As CellCallout = Nothing
	Private m_NavigationKeysHooked As Boolean = False

	Private m_DisplayMode As BrowseWindowDisplayMode
	Private m_SensitivityGraphType As SensitivityGraphType
	Private m_SensitivitySettings As SensitivitySettings
	Private m_ScenarioSettings As ScenarioSettings
	Private m_SelectedScenario As Integer

	''' <summary>
	''' Create the controller for a single-use Browse Results Window showing the distribution of a
	''' result (the drag source of the results windows: its distribution manager is built at once,
	''' so a drop target can read its curves).
	''' </summary>
	''' <param name="p_PrimarySimResult">The simulation result being displayed.</param>
	''' <param name="p_DisplayFormat">Format of the distribution graph.</param>
	''' <param name="p_SecondaryAxisOverlay">Cumulative overlay on the secondary axis.</param>
	Public Sub New(ByVal p_PrimarySimResult As SimulatedResult, _
	 Optional ByVal p_DisplayFormat As DistDisplayFormat = DistDisplayFormat.Automatic, _
	 Optional ByVal p_SecondaryAxisOverlay As DistSecondaryAxisOverlay = DistSecondaryAxisOverlay.None)

		Me.New(p_PrimarySimResult)
		m_DisplayMode = BrowseWindowDisplayMode.Distribution
		UpdateDistributionManager()
		If m_DistributionManager.DistributionGraph IsNot Nothing Then
			m_DistributionManager.DistributionGraph.DistributionDisplayFormat = p_DisplayFormat
			m_DistributionManager.DistributionGraph.SecondaryAxisDisplay = p_SecondaryAxisOverlay
		End If

	End Sub

	''' <summary>
	''' Bring the window in line with the controller's state.
	''' </summary>
	''' <param name="p_Mode">How much is rebuilt.</param>
	''' <param name="p_NewPrimarySimResult">True when the primary result was just set, so the
	''' RISKOptimizer info panel check runs again for it.</param>
	Private Sub UpdateWindowInternal(ByVal p_Mode As UpdateWindowMode, ByVal p_NewPrimarySimResult As Boolean)

		' Between OldResultsDying and SimulationStarted there is no result to show.
		If m_PrimarySimResult Is Nothing OrElse m_View Is Nothing Then Return

		If p_NewPrimarySimResult Then m_RISKOptimizerSupressCheckingInfoPanelWidth = False

		' Sensitivities and scenarios exist only for outputs.
		If Not m_PrimarySimResult.IsOutput Then m_DisplayMode = BrowseWindowDisplayMode.Distribution
		' A scenario index left over from longer settings falls back to the first scenario.
		If m_SelectedScenario < 0 OrElse m_SelectedScenario >= m_ScenarioSettings.Scenarios.Count Then m_SelectedScenario = 0

		If p_Mode <> UpdateWindowMode.GraphChangeEvent Then

			UpdatePrimarySimResultForSimNumberChange()

			Dim l_Manager As GraphManager
			Select Case m_DisplayMode
				Case BrowseWindowDisplayMode.Sensitivity
					If m_SensitivityGraphType = SensitivityGraphType.SpiderChangeInOutputStatistic Then
						l_Manager = UpdateSensitivitySpiderManager()
					Else
						l_Manager = UpdateSensitivityTornadoManager()
					End If
				Case BrowseWindowDisplayMode.Scenarios
					l_Manager = UpdatedScenariosManager()
				Case Else
					l_Manager = UpdateDistributionManager()
			End Select

			' Attaching the graph raises GraphChange, which must not start a second update.
			m_IgnoreGraphChangeEvent = True
			Try
				If m_GraphControl.Graph IsNot l_Manager.Graph Then m_GraphControl.Graph = l_Manager.Graph
				m_GraphControl.ChartInExcelEnabled = True
			Finally
				m_IgnoreGraphChangeEvent = False
			End Try

		End If

		Form.Text = m_PrimarySimResult.Description(SimResultDescriptionStyle.GraphTitle, True)

		Dim l_Config As BrowseResultWindowConfiguration = m_View.WindowConfiguration
		With l_Config
			.PrimaryCurveIsOutput = m_PrimarySimResult.IsOutput
			.BrowseModeWindow = m_BrowseModeController
			.MultipleSimsEnabled = g_Context.SimulationResults.NumCompletedSimulations > 1
			.MultipleSimsAllOptionAvailable = True
			.MultipleSimsSelectedIndex = m_PrimarySimIndex
			.FilterEnabled = True
			.FilterActive = g_Context.SimulationResults.HasActiveFilter
			.SupportsDistributionFitting = g_Context.PackFeatureIsLicensed(PackFeature.DistributionFitting)
			.SupportsScatterPlots = g_Context.PackFeatureIsLicensed(PackFeature.ScatterPlots)
			.SupportsSpiderGraphs = g_Context.PackFeatureIsLicensed(PackFeature.SpiderGraphs)
			.SupportsRegressionMappedValues = g_Context.PackFeatureIsLicensed(PackFeature.RegressionMappedValues)
			.SupportsContributionToVariance = g_Context.PackFeatureIsLicensed(PackFeature.ContributionToVariance)
			.SupportsScenarioGraphs = g_Context.PackFeatureIsLicensed(PackFeature.ScenarioAnalysis)
			.SupportsMultipleSimulations = g_Context.PackFeatureIsLicensed(PackFeature.MultipleSimulations)
		End With

		ConfigureGraphSelectors()
		ConfigureOverlaysMenu()
		ConfigureSettingsMenu()
		m_View.UpdateWindowState()

		' Alt+Left/Right in Excel step through the results while this window drives browsing.
		If m_BrowseModeController <> m_NavigationKeysHooked Then
			g_ExcelInterface.EventHandler.NavigationKeyPressedHandler = If(m_BrowseModeController, New ExcelEventHandler.NavigationKeyEventHandler(AddressOf NavigationKeyPressedInExcel), Nothing)
			m_NavigationKeysHooked = m_BrowseModeController
		End If

		UpdateCallout()

	End Sub

	''' <summary>
	''' Step to the next (or previous) simulated result in the order outputs, then inputs with
	''' collected samples, wrapping round at the ends, and select its cell in Excel.
	''' </summary>
	Private Sub NavigationKeyPressed(ByVal p_Backwards As Boolean)

		' A handler left in Excel by a closed window does nothing.
		If m_PrimarySimResult Is Nothing OrElse m_View Is Nothing Then Return
		Dim l_Results As SimulationResults = m_PrimarySimResult.Parent
		Dim l_NumOutputs As Integer = l_Results.NumOutputs
		Dim l_Count As Integer = l_NumOutputs + l_Results.NumInputs
		If l_Count <= 1 Then Return

		Dim l_SimIndex As Integer = If(m_PrimarySimIndex < 0, 0, m_PrimarySimIndex)
		Dim l_Position As Integer = If(m_PrimarySimResult.IsOutput, 0, l_NumOutputs) + m_PrimarySimResult.ItemIndex
		For l_Step As Integer = 1 To l_Count - 1
			l_Position = (l_Position + If(p_Backwards, l_Count - 1, 1)) Mod l_Count
			Dim l_IsOutput As Boolean = l_Position < l_NumOutputs
			Dim l_Candidate As SimulatedResult = l_Results.SimulatedResult(l_IsOutput, If(l_IsOutput, l_Position, l_Position - l_NumOutputs), l_SimIndex)
			If l_Candidate IsNot Nothing AndAlso (l_IsOutput OrElse l_Candidate.SamplesWereCollected) Then
				' The result is changed before the cell is selected, so the selection event finds
				' the window already on that cell.
				ChangePrimarySimResult(l_Candidate)
				If m_ExcelCell IsNot Nothing Then XLRange.SetAsSelection(m_ExcelCell, False)
				Exit For
			End If
		Next l_Step

	End Sub

	''' <summary>
	''' The display format chosen in the window is set on the distribution graph.
	''' </summary>
	Private Sub DistributionGraphDisplayFormatSelected(ByVal p_Format As DistDisplayFormat) Handles m_View.DistributionGraphDisplayFormatSelected

		If m_DistributionManager Is Nothing OrElse m_DistributionManager.DistributionGraph Is Nothing Then Return
		m_DistributionManager.DistributionGraph.DistributionDisplayFormat = p_Format
		UpdateWindowInternal(UpdateWindowMode.Full, False)

	End Sub

	''' <summary>
	''' The cumulative overlay chosen in the window is set on the distribution graph.
	''' </summary>
	Private Sub DistributionGraphCumulativeOverlaySelected(ByVal p_Overlay As DistSecondaryAxisOverlay) Handles m_View.DistributionGraphCumulativeOverlaySelected

		If m_DistributionManager Is Nothing OrElse m_DistributionManager.DistributionGraph Is Nothing Then Return
		m_DistributionManager.DistributionGraph.SecondaryAxisDisplay = p_Overlay
		UpdateWindowInternal(UpdateWindowMode.Full, False)

	End Sub

End Class
