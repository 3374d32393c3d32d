' Drives the sensitivity analysis results window. It sizes a grid of inputs against the simulated
' outputs, keeps the selected output and simulation index in step with the current simulation
' results, and passes toolbar requests on to graph, report and dialog commands. The constructor
' sets the first configuration. Form load, UpdateWindow, simulation state changes and most view
' events then go through UpdateWindowInternal, which recomputes grid limits, notes and licensed
' features. Settings and the scatter plot matrix flag live in shared fields across window
' instances: OnFormClosed writes them back and ResetSessionSettings clears them. Dragging a graph
' creates a scatter graph window controller, which is shown where the drag ends.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.Risk.ResultsUI
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

Class SensitivityAnalysisWindowController
	Inherits SimResultWindowController

#Region "Constructors"


	''' <summary>
	''' Shared across every instance of this window; Nothing means the next window opens with a
	''' freshly built default SensitivitySettings.
	''' </summary>
	Private Shared s_SensitivitySettings As SensitivitySettings
	Private Shared s_ShowScatterPlotMatrix As Boolean

	''' <summary>
	''' WithEvents binds the Handles clauses below to this view's events; OnFormClosed sets it to
	''' Nothing.
	''' </summary>
	Private WithEvents m_View As ISensitivityAnalysisWindow

	''' <summary>
	''' Drops the remembered state, so the next window starts with default settings and the scatter
	''' plot matrix hidden.
	''' </summary>
	Public Shared Sub ResetSessionSettings()
		s_SensitivitySettings = Nothing
		s_ShowScatterPlotMatrix = False
	End Sub

	Public Sub New()
		MyBase.New(New Risk.ResultsUI.SensitivityAnalysisWindow(g_Context), True)

		m_View = Form
		With m_View
			With .WindowConfiguration
				.MultipleSimsEnabled = g_Context.SimulationResults.NumCompletedSimulations > 1
				' With more than one completed simulation, -1 leaves no single simulation selected
				' (the All option enabled below); with one simulation, index 0 is fixed.
				.MultipleSimsSelectedIndex = If(.MultipleSimsEnabled, -1, 0)
				.MultipleSimsAllOptionAvailable = True

				.FilterActive = False
				.FilterEnabled = True

				' These four columns are the predefined ones; UpdateWindowInternal counts them as
				' NumPredefinedGridColumns, and the per-output columns follow them.
				.Fields = New RiskFieldInfoCollection("Sensitivities", Localizer.MiscText("TableNameInReport"))
				With .Fields
					.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.InputRowIndex))
					' Only the input row index column stays sortable; rank, description and value
					' have sorting turned off.
					.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Rank) With {.AllowSort = False})
					.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Description) With {.AllowSort = False})
					.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Value) With {.AllowSort = False})
				End With
			End With

			' Starts on the first output of the first simulation; SimulationUpdate and the event
			' handlers replace it later.
			.SelectedOutput = g_Context.SimulationResults.SimulatedOutputResult(0, 0)

			' Uses the settings remembered from the last closed window, or builds defaults when
			' none were stored.
			.SensitivitySettings = If(s_SensitivitySettings, New SensitivitySettings(g_Context))
			.ShowScatterPlotMatrix = s_ShowScatterPlotMatrix

		End With

	End Sub

#End Region

#Region "Form-level Event Overrides"

	Protected Overrides Sub OnFormLoad()
		MyBase.OnFormLoad()
		UpdateWindowInternal()
	End Sub

	Protected Overrides Sub OnFormClosed()
		MyBase.OnFormClosed()

		' Settings are kept only when they differ from a fresh default, so a window closed on
		' defaults leaves the shared field Nothing.
		Dim defaultSensitivitySettings As New SensitivitySettings(g_Context)
		If Not m_View.SensitivitySettings.Equals(defaultSensitivitySettings) Then
			s_SensitivitySettings = m_View.SensitivitySettings
		Else
			s_SensitivitySettings = Nothing
		End If

		s_ShowScatterPlotMatrix = m_View.ShowScatterPlotMatrix

		' Releasing the view also detaches the WithEvents handlers from it.
		m_View = Nothing
	End Sub

#End Region


#Region "Window Update Methods"

	Public Overrides Sub UpdateWindow()
		MyBase.UpdateWindow()
		UpdateWindowInternal()
	End Sub

	''' <summary>
	''' Rebuilds the window configuration from the current results; p_IsLiveUpdateRequest only adds
	''' a forced Form.Refresh at the end.
	''' </summary>
	Private Sub UpdateWindowInternal(Optional p_IsLiveUpdateRequest As Boolean = False)
		Dim numSims = g_Context.SimulationResults.NumCompletedSimulations

		With m_View

			With .WindowConfiguration
				.FilterActive = g_Context.SimulationResults.HasActiveFilter
				.MultipleSimsEnabled = numSims > 1
				' With a single simulation, the index is forced to 0, so an earlier -1 (all
				' simulations) choice cannot persist.
				If Not .MultipleSimsEnabled Then
					.MultipleSimsSelectedIndex = 0
				End If
				' Selected output index might have changed in the window configuration
				If .MultipleSimsSelectedIndex >= 0 Then
					' Keeps the same output item but moves it to the selected simulation; when the
					' index is -1 the current output is left unchanged.
					m_View.SelectedOutput = g_Context.SimulationResults.SimulatedOutputResult(m_View.SelectedOutput.ItemIndex, .MultipleSimsSelectedIndex)
				End If

				Const maxGridRows As Integer = 1000000
				Const maxGridCol As Integer = 16000

				Dim numRows As Integer = g_Context.SimulationResults.NumInputsWithSavedSamples
				' There is one column per output per simulation; for example, 20 outputs over 3
				' simulations gives 60 columns.
				Dim numCols As Integer = g_Context.SimulationResults.NumOutputs * numSims

				.NumPredefinedGridColumns = .Fields.Count
				' Both dimensions are capped; for example, 1,200,000 inputs shows 1,000,000 rows
				' and adds the row note.
				.NumGridRows = Math.Min(numRows, maxGridRows)
				.NumGridColumns = Math.Min(numCols, maxGridCol)

				' The row note ends with a newline, so a column note that follows starts on its
				' own line; if neither limit is exceeded, the note is empty.
				Dim GridRowsNote As String = If(numRows > maxGridRows, PalTable.Message(g_Context, PalTableMessage.tblLongOpNotComplete, maxGridRows.ToString("N0")) & Environment.NewLine, "")
				Dim GridColsNote As String = If(numCols > maxGridCol, PalTable.Message(g_Context, PalTableMessage.tblGeneralLongOpNotComplete, maxGridCol.ToString("N0")), "")

				.Fields.Note = GridRowsNote & GridColsNote

			End With

			' The rank caption names the selected output's cell address, because ranks are
			' relative to that output.
			.WindowConfiguration.Fields("Rank").Caption = Localizer.MiscText("RankFor", .SelectedOutput.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell))
			' Handlers clear the focused output on output, simulation or method changes; here it
			' falls back to the selected output.
			If .FocusedOutput.IsEmpty Then
				.FocusedOutput = New SimulatedResultReference(.SelectedOutput)
			End If

            ' Each optional graph or calculation is offered only when its pack feature is
            ' licensed.
            .WindowConfiguration.SupportsScatterPlots = g_Context.PackFeatureIsLicensed(PackFeature.PackScatterPlots)
            .WindowConfiguration.SupportsSpiderGraphs = g_Context.PackFeatureIsLicensed(PackFeature.PackTornadoSpiderGraphs)
            .WindowConfiguration.SupportsRegressionMappedValues = g_Context.PackFeatureIsLicensed(PackFeature.TornadoGraphType)
            .WindowConfiguration.SupportsContributionToVariance = g_Context.PackFeatureIsLicensed(PackFeature.ContributionToVarianceCalculation)
            .WindowConfiguration.SupportsScenarioGraphs = g_Context.PackFeatureIsLicensed(PackFeature.RankCorrelation)

			' Pushes the assembled configuration to the view once every property above is set.
			.UpdateWindowState()

		End With

		If p_IsLiveUpdateRequest Then
			Form.Refresh()
		End If
	End Sub

	Public Overrides Function SimulationUpdate(p_State As SimulationStateChange) As Boolean

		' Static locals keep their values between calls on this controller. OldResultsDying stores
		' the selection here, and the SimulationStarted and SimulatedCompleted cases read it back
		' after the results are replaced.
		Static dynamicRef As DynamicModelReference = Nothing
		Static s_LastSelectedSimulationIndex As Integer = 0
		Select Case p_State
			Case SimulationStateChange.OldResultsDying
				s_LastSelectedSimulationIndex = m_View.WindowConfiguration.MultipleSimsSelectedIndex
				dynamicRef = DynamicModelReference.CreateFromSimResult(m_View.SelectedOutput)
				' Returns True only when a reference to the selected output could be built.
				Return (dynamicRef IsNot Nothing)
			Case SimulationStateChange.SimulationStarted
				If dynamicRef IsNot Nothing Then
					With dynamicRef.CreateSimResultReference(g_Context.SimulationResults)
						If .HasValue Then
							' Reselects the same model output in the new results when the stored
							' reference resolves.
							m_View.SelectedOutput = g_Context.SimulationResults.SimulatedOutputResult(.Value.ItemIndex, .Value.SimIndex)
							Return True
						End If
					End With
				End If

				' Falls back to the first output of the first simulation and returns False.
				m_View.SelectedOutput = g_Context.SimulationResults.SimulatedOutputResult(0, 0)
				Return False
			Case SimulationStateChange.LiveUpdateRequest
				' Live updates follow the newest completed simulation; for example, 3 completed
				' gives index 2.
				Dim lastSimIndex As Integer = g_Context.SimulationResults.NumCompletedSimulations - 1
				m_View.WindowConfiguration.MultipleSimsSelectedIndex = lastSimIndex
				m_View.SelectedOutput = g_Context.SimulationResults.SimulatedOutputResult(m_View.SelectedOutput.ItemIndex, lastSimIndex)
				UpdateWindowInternal(p_IsLiveUpdateRequest:=True)
				Return True
			Case SimulationStateChange.SimulatedCompleted
				Dim numCompletedSims As Integer = g_Context.SimulationResults.NumCompletedSimulations
				' Restores the earlier simulation choice if it is still in range, otherwise -1;
				' for example, a stored index of 4 with 3 completed gives -1.
				Dim selectedSimIndex As Integer = If(s_LastSelectedSimulationIndex < numCompletedSims, s_LastSelectedSimulationIndex, -1)
				' The output's simulation is the stored reference's one if it is still in range,
				' else the last completed one; a stored 4 with 3 completed gives 2.
				Dim sensResultsIndex As Integer = If(dynamicRef IsNot Nothing AndAlso dynamicRef.SimIndex < numCompletedSims, dynamicRef.SimIndex, numCompletedSims - 1)

				m_View.WindowConfiguration.MultipleSimsSelectedIndex = selectedSimIndex
				m_View.SelectedOutput = g_Context.SimulationResults.SimulatedOutputResult(m_View.SelectedOutput.ItemIndex, sensResultsIndex)

				UpdateWindowInternal()
				Return True
			Case Else
				Return False
		End Select

	End Function

#End Region

#Region "Results Toolbar Handlers"

	Private Sub ActiveSimulationChanged(p_SimIndex As Integer) Handles m_View.ActiveSimulationChanged


		' Clearing the focused output makes UpdateWindowInternal reset it to the newly selected
		' output.
		If m_View.WindowConfiguration.MultipleSimsSelectedIndex <> p_SimIndex Then
			m_View.WindowConfiguration.MultipleSimsSelectedIndex = p_SimIndex
			m_View.FocusedOutput = Nothing
			UpdateWindowInternal()
		End If

	End Sub

	Private Sub SelectedOutputChanged(p_SimResult As SimulatedResult) Handles m_View.SelectedOutputChanged
		' Compares both item and simulation index, so a repeat notification for the same output
		' causes no refresh.
		If m_View.SelectedOutput.ItemIndex <> p_SimResult.ItemIndex Or m_View.SelectedOutput.SimulationIndex <> p_SimResult.SimulationIndex Then
			m_View.SelectedOutput = p_SimResult
			m_View.FocusedOutput = Nothing
			UpdateWindowInternal()
		End If
	End Sub

	Private Sub SelectedCalculationMethodChanged(p_CalculationMethod As SensitivityTornadoFormat) Handles m_View.SelectedCalculationMethodChanged
		If m_View.SensitivitySettings.CalculationMethod <> p_CalculationMethod Then
			m_View.SensitivitySettings.CalculationMethod = p_CalculationMethod
			' An empty reference resets the focus, which UpdateWindowInternal then sets to the
			' selected output.
			m_View.FocusedOutput = New SimulatedResultReference
			UpdateWindowInternal()
		End If
	End Sub

	Private Sub ShowScatterPlotMatrixChecked(p_Checked As Boolean) Handles m_View.ShowScatterPlotMatrixChecked
		If m_View.ShowScatterPlotMatrix <> p_Checked Then
			m_View.ShowScatterPlotMatrix = p_Checked
			UpdateWindowInternal()
		End If
	End Sub

	Private Sub DisplayFilterDialog(p_SimResult As SimulatedResult) Handles m_View.DisplayFilterDialog
		SingleFilterDialogController.Display(p_SimResult, Form)
	End Sub
#End Region

#Region "View Creation Dialog Handlers"

	Public Sub DisplaySensitivitySettingsDialog() Handles m_View.DisplaySensitivitySettingsDialog
		With m_view
			Dim currentSensitivitySettings = .SensitivitySettings
			' The settings are written back to the view whatever the dialog returns; only a
			' reported change triggers a refresh.
			Dim isUpdated = SensitivitySettingsDialogController.Display(currentSensitivitySettings, ISensitivitySettingsDialog.DisplayMode.SensitivityAnalysis, Form)
			.SensitivitySettings = currentSensitivitySettings
			If isUpdated Then
				UpdateWindowInternal()
			End If
		End With
	End Sub

#End Region

#Region "Results Report Handlers"

	Public Sub DisplayDistributionGraph(p_DistributionDisplayFormat As DistDisplayFormat, p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, p_IsOverlay As Boolean) Handles m_View.DisplayDistributionGraph
		' Each graph command acts only on the selected output, wrapped in a one-element reference
		' array.
		ResultCommands.DisplayDistributionGraph(p_DistributionDisplayFormat, p_DistributionSecondaryOverlay, New SimulatedResultReference() {New SimulatedResultReference(m_View.SelectedOutput)}, p_IsOverlay)
	End Sub

	Public Sub DisplaySensitivityGraph(p_SensitivityGraphType As SensitivityGraphType, p_IsOverlay As Boolean) Handles m_View.DisplaySensitivityGraph
		ResultCommands.DisplaySensitivityGraph(p_SensitivityGraphType, {New SimulatedResultReference(m_View.SelectedOutput)}, Nothing, p_IsOverlay)
	End Sub

	Public Sub DisplayScenarioGraph(p_ScenarioIndex As Integer) Handles m_View.DisplayScenarioGraph
		ResultCommands.DisplayScenarioGraph(p_ScenarioIndex, {New SimulatedResultReference(m_View.SelectedOutput)}, Nothing)
	End Sub

	Public Sub GenerateReportRequested(p_ReportType As ReportDestinationType) Handles m_View.GenerateReportRequested
		' The report takes the window title as its name and exports values rather than formulas.
		Dim report As New Report(New DXReportObject)
		With report
			.DevExReport.ReportOutput = p_ReportType
			.DevExReport.ReportName = Form.Text
			.DevExReport.ExportAsValue = True
			If .DevExReport.ReportOutput = ReportDestinationType.Excel Then
				' For Excel output the user picks the workbook and color scheme; cancelling ends
				' the request before any report is built.
				If Not ExcelReportDestinationQueryDialog.QueryUser(g_Context, Form, .DevExReport.ColorScheme, .DevExReport.ReportWhichExcelWorkbook, True) Then
					Return
				End If
				g_ExcelInterface.StopBrowsingResults()
			End If
		End With
		m_View.GenerateReport(report)
	End Sub
#End Region

#Region "Scatter Graph Window Launching"

	Private Sub FocusedInputChanged(p_SimResultRef As SimulatedResultReference) Handles m_View.FocusedInputChanged
		If Not m_View.FocusedInput.Equals(p_SimResultRef) Then
			m_View.FocusedInput = p_SimResultRef
		End If
	End Sub

	Private Sub FocusedOutputChanged(p_SimResultRef As SimulatedResultReference) Handles m_View.FocusedOutputChanged
		If Not m_View.FocusedOutput.Equals(p_SimResultRef) Then
			m_View.FocusedOutput = p_SimResultRef

			' Scatter graphs need to be of the same sim
			If m_View.FocusedInput.SimIndex <> p_SimResultRef.SimIndex Then
				' Rebuilds the input reference with the output's simulation index, so both axes of
				' a scatter graph come from one simulation.
				m_View.FocusedInput = New SimulatedResultReference(m_View.FocusedInput, p_SimResultRef.SimIndex)
			End If
		End If
	End Sub

	Public Sub GraphDragStart() Handles m_View.GraphDragStart

		' The window becomes a drop target only for this drag, so a drop back onto it also opens
		' the scatter window. The Finally block always undoes this, even on the early Return.
		Form.AllowDrop = True
		AddHandler Form.DragDrop, AddressOf OnFormDragDrop
		AddHandler Form.GiveFeedback, AddressOf OnFormGiveFeedback
		AddHandler Form.DragEnter, AddressOf OnFormDragEnter

		Try

			Dim simResultRefOutput = m_View.FocusedOutput
			Dim simResultRefInput = m_View.FocusedInput
			' A scatter graph needs both a focused input and a focused output; if either is empty,
			' nothing is dragged.
			If simResultRefOutput.IsEmpty Or simResultRefInput.IsEmpty Then
				Return
			End If

			Dim scatterSimResults As New TwoDSimulatedResultReference(g_Context, simResultRefInput, simResultRefOutput)
			Dim highlightOptions As ScatterGraphHighlightOptions = Nothing
            ' Highlight options are built only for the contribution-to-variance method; otherwise
            ' they stay Nothing.
            If m_view.SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.ContributionToVariance Then
				highlightOptions = New ScatterGraphHighlightOptions(m_view.SensitivitySettings)
			End If

			Dim scatterWindowController As New ScatterGraphWindowController(scatterSimResults, highlightOptions)
			Dim scatterDragObject As New DataObject
			scatterDragObject.SetData("ScatterWindowDrag", scatterWindowController)
			' DoDragDrop blocks until the drag ends; the controller travels under the
			' "ScatterWindowDrag" key that OnFormDragDrop reads.
			Dim dropResult As DragDropEffects = Form.DoDragDrop(scatterDragObject, DragDropEffects.Copy)

			' Process the window on the main UI thread
			If dropResult = DragDropEffects.None Then
				' None means no target accepted the drop, and the scatter window still opens at
				' the cursor.
				scatterWindowController.Display(New FormPosition(Cursor.Position, True, InflationFactorFromCurrentUserPreference))
			End If

		Catch ex As Exception
			g_Context.DisplayFormError(Form, ex.Message)
		Finally
			RemoveHandler Form.DragDrop, AddressOf OnFormDragDrop
			RemoveHandler Form.GiveFeedback, AddressOf OnFormGiveFeedback
			RemoveHandler Form.DragEnter, AddressOf OnFormDragEnter
			Form.AllowDrop = False
		End Try

	End Sub

	Private Sub OnFormDragDrop(sender As Object, e As DragEventArgs)
		' GetData returns Nothing when the key is absent, so other dropped data is ignored.
		Dim scatterDragData As Object = e.Data.GetData("ScatterWindowDrag")
		If scatterDragData IsNot Nothing Then
			DirectCast(scatterDragData, ScatterGraphWindowController).Display(New FormPosition(Cursor.Position, True, InflationFactorFromCurrentUserPreference))
		End If
	End Sub

	Private Sub OnFormDragEnter(sender As Object, e As DragEventArgs)
		' Every drag entering this window is offered as a copy, which lets the scatter window drop
		' onto it.
		e.Effect = DragDropEffects.Copy
	End Sub

	Private Sub OnFormGiveFeedback(sender As Object, e As GiveFeedbackEventArgs)
		Dim isCursorOverWindow As Boolean = Form.DesktopBounds.Contains(Cursor.Position)
		' Default cursors are switched off so the custom cursors below show; during a copy, which
		' one is used depends on whether the cursor is inside this window's bounds.
		e.UseDefaultCursors = False
		If e.Effect = DragDropEffects.Copy Then
			Cursor.Current = If(isCursorOverWindow, CustomCursors.GetCustomCursor(CustomCursor.Distribution), CustomCursors.GetCustomCursor(CustomCursor.GraphDropRemoveDataPoint))
		ElseIf e.Effect = DragDropEffects.None Then
			Cursor.Current = CustomCursors.GetCustomCursor(CustomCursor.Distribution)
		End If
	End Sub

#End Region

End Class
