' Maps flat grid indexes onto simulated inputs, outputs and stat functions, and sets up the
' DevExpress grids and look-up editors that show simulation results. The index helpers share one
' scheme: a flat "data item" number encodes a result index times the number of completed
' simulations plus a simulation number, and outputs or simulation-result stat functions come
' before inputs or six-sigma functions. UpdateGridColumns grows or shrinks a grid's unbound "Col"
' columns in batches behind optional progress. ApplyCustomizationsToGridColumns hands each column
' to the owning window. The formatter classes plug into .NET composite formatting so that values
' with no format string use the product's distribution and percentage formatting.
#Region "Imports"

Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Popup
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Drawing
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Base.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Simulation
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

#End Region

''' <summary>
''' Shared helpers for the results windows; holds no state of its own, so every member works only on
''' the arguments it is given.
''' </summary>
Friend Module Utilities
	''' <summary>
	''' Where the export menu's report items start a new group (the BeginGroupIndex of
	''' MainUI.Utilities.ApplyDefaultsToExportMenu); the ribbon menus group from the print item on.
	''' </summary>
	Friend Enum MenuOptions
		RibbonMenu = 2
	End Enum

	''' <summary>
	''' Returns the Galvator.Risk.Main.SimulatedResult object that corresponds to the index of the simulation.
	''' </summary>
	''' <param name="p_Results">The SimulationResults object for which the simulation result will be returned</param>
	''' <param name="p_FullIndex">The index of the simulated result</param>
	''' <param name="p_SelectedSimulation">The simulation number</param>
	''' <remarks>If selectedSimulation is passed, then fullIndex refers to the data item #; otherwise fullIndex refers to the simulated value index</remarks>
	Friend Function GetSimulationResultByFullIndex(ByRef p_Results As SimulationResults, ByVal p_FullIndex As Integer, Optional ByVal p_SelectedSimulation As Integer = -1) As SimulatedResult
		Dim simresult As SimulatedResult
		Try
			' Clamping to at least 1 keeps the Mod and the division below from failing when no
			' simulation has completed; in that case subIndex is always 0.
			Dim numSims As Integer = Math.Max(p_Results.NumCompletedSimulations, 1)
			' With a selected simulation the result index is first packed into a data item:
			' numSims 5, index 3, simulation 2 gives 3*5+2 = 17, which is the same number a caller
			' would pass alone as p_FullIndex.
			Dim dataItem As Integer = If(p_SelectedSimulation < 0, p_FullIndex, CInt(p_FullIndex * numSims + p_SelectedSimulation))
			Dim subIndex As Integer = dataItem Mod numSims
			' Unpacks the data item: 17 with numSims 5 gives subIndex 2 and fullIndex (17-2)/5 =
			' 3; the subtraction makes the division exact before CInt.
			Dim fullIndex As Integer = CInt((dataItem - subIndex) / numSims)
			Dim numOutputs As Integer = p_Results.NumOutputs
			' Outputs occupy the low indexes and inputs follow them, so with 2 outputs a fullIndex
			' of 3 selects input 1.
			Dim isOutput As Boolean = fullIndex < numOutputs

			If isOutput Then
				simresult = p_Results.SimulatedOutputResult(fullIndex, subIndex)
			Else
				simresult = p_Results.SimulatedInputResult(fullIndex - numOutputs, subIndex)
			End If
		Catch ex As Exception
			' Any failure in the lookup, such as an index outside the result set, yields Nothing
			' instead of an exception, so callers must check for Nothing.
			simresult = Nothing
		End Try

		Return simresult
	End Function

	''' <summary>
	''' Returns a SimulatedResultReference that corresponds to the index of the simulation. This function assumes WOSFlag is set to False.
	''' </summary>
	''' <param name="p_Results">The SimulationResults object for which the simulation result reference be returned</param>
	''' <param name="p_FullIndex">The index of the simulated result</param>
	''' <param name="p_SelectedSimulation">The simulation number</param>
	''' <remarks>If selectedSimulation is passed, then fullIndex refers to the data item #; otherwise fullIndex refers to the simulated value index</remarks>
	Friend Function GetSimulationResultReferenceByFullIndex(ByRef p_Results As SimulationResults, ByVal p_FullIndex As Integer, Optional ByVal p_SelectedSimulation As Integer = -1) As SimulatedResultReference
		Dim simresultRef As SimulatedResultReference

		Try
			Dim numSims As Integer = Math.Max(p_Results.NumCompletedSimulations, 1)
			' Uses the same packing and unpacking as GetSimulationResultByFullIndex, so both
			' functions agree on which result a grid index denotes.
			Dim dataItem As Integer = If(p_SelectedSimulation < 0, p_FullIndex, CInt(p_FullIndex * numSims + p_SelectedSimulation))
			Dim subIndex As Integer = dataItem Mod numSims
			Dim fullIndex As Integer = CInt((dataItem - subIndex) / numSims)
			Dim numOutputs As Integer = p_Results.NumOutputs
			Dim isOutput As Boolean = fullIndex < numOutputs

			simresultRef = New SimulatedResultReference()
			If isOutput Then
				simresultRef = New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, fullIndex, subIndex)
			Else
				' The reference stores the input index relative to the inputs, so the output count
				' is removed here as in the direct lookup.
				simresultRef = New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, fullIndex - numOutputs, subIndex)
			End If
		Catch ex As Exception
			simresultRef = Nothing
		End Try

		Return simresultRef
	End Function

	''' <summary>
	''' Returns a SimulatedResultReference that corresponds to the index of the simulation. This function assumes WOSFlag is set to True.
	''' </summary>
	''' <param name="p_Results">The SimulationResults object for which the simulation result reference be returned</param>
	''' <param name="p_FullIndex">The index of the simulated result</param>
	''' <param name="p_SelectedSimulation">The simulation number</param>
	''' <remarks>If selectedSimulation is passed, then fullIndex refers to the data item #; otherwise fullIndex refers to the simulated value index</remarks>
	Friend Function GetSimulationResultReferenceByFullIndex2(ByRef p_Results As SimulationResults, ByVal p_FullIndex As Integer, Optional ByVal p_SelectedSimulation As Integer = -1) As SimulatedResultReference
		Dim simresultRef As SimulatedResultReference

		Try
			Dim numSims As Integer = Math.Max(p_Results.NumCompletedSimulations, 1)
			Dim dataItem As Integer = If(p_SelectedSimulation < 0, p_FullIndex, CInt(p_FullIndex * numSims + p_SelectedSimulation))
			Dim subIndex As Integer = dataItem Mod numSims
			Dim fullIndex As Integer = CInt((dataItem - subIndex) / numSims)
			Dim numSixSigmaStatFunctions As Integer = p_Results.NumSimResultStatFunctions
			' In this variant the low indexes are simulation-result stat functions and the
			' six-sigma functions follow, replacing the output/input split.
			Dim isStatFunction As Boolean = (fullIndex < numSixSigmaStatFunctions)

			simresultRef = New SimulatedResultReference()
			If isStatFunction Then
				simresultRef = New SimulatedResultReference(SimulatedResultReferenceType.SimResultFunction, fullIndex, subIndex)
			Else
				' Six-sigma indexes are made relative by subtracting the stat function count, e.g.
				' 4 stat functions and fullIndex 6 give six-sigma function 2.
				simresultRef = New SimulatedResultReference(SimulatedResultReferenceType.SixSigmaFunction, fullIndex - numSixSigmaStatFunctions, subIndex)
			End If
		Catch
			' Any exception, including one from reading the stat function count, returns Nothing.
			simresultRef = Nothing
		End Try

		Return simresultRef
	End Function

	''' <summary>
	''' Returns the Galvator.Risk.Main.SimulatedResult object that corresponds to the filter object.
	''' </summary>
	Friend Function GetSimulationResultByFilter(ByRef p_Results As SimulationResults, ByRef p_Filter As Filter) As SimulatedResult
		' Only input and output filters can be resolved here; any other data type raises
		' ArgumentOutOfRangeException naming DataType.
		Select Case p_Filter.DataType
			Case SampleDataType.Input
				Return p_Results.SimulatedInputResult(p_Filter.DataIndex, p_Filter.SimNum)
			Case SampleDataType.Output
				Return p_Results.SimulatedOutputResult(p_Filter.DataIndex, p_Filter.SimNum)
			Case Else
				Throw New ArgumentOutOfRangeException("DataType")
		End Select
	End Function

	''' <summary>
	''' Returns the Galvator.Risk.Main.SimulatedStatFunction object that corresponds to the index of the simulation.
	''' </summary>
	''' <param name="p_Results">The SimulationResults object for which the simulated stat function will be returned</param>
	''' <param name="p_FullIndex">The index of the simulated stat function</param>
	''' <param name="p_SelectedSimulation">The simulation number</param>
	''' <remarks>If selectedSimulation is passed, then fullIndex refers to the data item #; otherwise fullIndex refers to the simulated stat function index</remarks>
	Friend Function GetSimulatedStatFunctionByFullIndex(ByRef p_Results As SimulationResults, ByVal p_FullIndex As Integer, Optional ByVal p_SelectedSimulation As Integer = -1) As SimulatedStatFunction
		Dim simStatFunction As SimulatedStatFunction

		Try
			Dim numSims As Integer = Math.Max(p_Results.NumCompletedSimulations, 1)
			Dim dataItem As Integer = If(p_SelectedSimulation < 0, p_FullIndex, CInt(p_FullIndex * numSims + p_SelectedSimulation))
			Dim subIndex As Integer = dataItem Mod numSims
			Dim fullIndex As Integer = CInt((dataItem - subIndex) / numSims)
			Dim numSimResultStatFunctions As Integer = p_Results.NumSimResultStatFunctions
			' Same index layout as GetSimulationResultReferenceByFullIndex2, so a reference built
			' there and an object fetched here point to the same stat function.
			Dim isRiskyCellStatFunction As Boolean = fullIndex < numSimResultStatFunctions

			If isRiskyCellStatFunction Then
				simStatFunction = p_Results.SimResultStatFunction(fullIndex, subIndex)
			Else
				simStatFunction = p_Results.SixSigmaStatFunction(fullIndex - numSimResultStatFunctions, subIndex)
			End If
		Catch ex As Exception
			' Out-of-range indexes or other failures give Nothing.
			simStatFunction = Nothing
		End Try

		Return simStatFunction
	End Function

	''' <summary>
	''' Applies visual defaults to a GridColumnHeader when owner draw is used
	''' </summary>
	Friend Sub ApplyDefaultsToGridColumnHeader(ByRef p_SimResult As SimulatedResult, ByRef p_InfoArgs As GridColumnInfoArgs)
		With p_InfoArgs
			' Resets the drawn caption to the column's own caption before the inner elements are
			' adjusted.
			.Caption = .Column.Caption
			For Each element As DrawElementInfo In .InnerElements
				' Compares the exact runtime type, so only a plain GridFilterButtonInfoArgs is
				' restyled; derived element types are skipped.
				If (element.ElementInfo.GetType() Is GetType(GridFilterButtonInfoArgs)) Then
					Dim filterArgs As GridFilterButtonInfoArgs = TryCast(element.ElementInfo, GridFilterButtonInfoArgs)

					With filterArgs
						' The filter button shows as filtered whenever the result has any filter;
						' its state then shows the filter kind: pressed for standard or iteration
						' filters, selected for a filter that is off, normal for none.
						.Filtered = (p_SimResult.Filter(True) IsNot Nothing)
						If .Filtered Then
							Select Case p_SimResult.Filter(True).FilterType
								Case FilterType.Standard, FilterType.Iteration
									.State = ObjectState.Pressed
								Case FilterType.Off
									.State = ObjectState.Selected
								Case FilterType.None
									.State = ObjectState.Normal
							End Select
						End If
					End With

					' Place the sort arrow at the filter button's position and narrow the caption accordingly
					Dim shapeInfo As DrawElementInfo = p_InfoArgs.InnerElements.OfType(Of DrawElementInfo).FirstOrDefault(Function(x) TypeOf x.ElementInfo Is SortedShapeObjectInfoArgs)
					If shapeInfo IsNot Nothing Then
						Dim sortInfoArgs As SortedShapeObjectInfoArgs = TryCast(shapeInfo.ElementInfo, SortedShapeObjectInfoArgs)
						' The sort arrow takes the filter button's X position and size but keeps
						' its own Y, so both glyphs stay on the header's row.
						sortInfoArgs.Bounds = New Rectangle(filterArgs.Bounds.X, sortInfoArgs.Bounds.Y, filterArgs.Bounds.Width, filterArgs.Bounds.Height)
						' The caption is narrowed to the header width minus two button widths,
						' leaving room for the filter button and the moved sort arrow.
						p_InfoArgs.CaptionRect = New Rectangle(p_InfoArgs.CaptionRect.X, p_InfoArgs.CaptionRect.Y, p_InfoArgs.Bounds.Width - (filterArgs.Bounds.Width * 2), p_InfoArgs.CaptionRect.Height)
					End If
				End If
			Next
		End With
	End Sub

	Friend Sub ApplyDefaultsToLookUpEdit(ByRef p_LookUpEdit As LookUpEdit, Optional ByVal p_AddDefaultColumns As Boolean = True)
		With p_LookUpEdit
			' The context comes from the form hosting the editor, so the editor must be on a form
			' before this is called for the localized column captions to resolve.
			Dim context As WinFormsProductContext = GalvatorForm.FormToContext(p_LookUpEdit.FindForm)
			Dim unboundSource As New UnboundSource()
			' An empty unbound source is bound here; callers fill rows later under the field names
			' Index, Name, Simulation and Cell.
			.Properties.DataSource = unboundSource

			.Properties.DropDownRows = 10
			.Properties.BestFitMode = BestFitMode.BestFitResizePopup
			' Best-fit sizing measures as many rows as the popup shows, 10, so the popup width
			' fits the visible entries.
			.Properties.BestFitRowCount = .Properties.DropDownRows
			.Properties.SearchMode = SearchMode.AutoFilter
			.Properties.PopupFilterMode = PopupFilterMode.StartsWith
			' Edit value changes are buffered and raised only after 1000 ms without further
			' change, so typing in auto-filter mode does not fire a change per keystroke.
			.Properties.EditValueChangedDelay = 1000
			.Properties.EditValueChangedFiringMode = EditValueChangedFiringMode.Buffered

			If (p_AddDefaultColumns) Then
				' Each pair is a field name and its localized caption; the caption keys are built
				' by GetLocalizedMiscText.
				Dim columnInfos As Tuple(Of String, String)() = New Tuple(Of String, String)() {Tuple.Create(Of String, String)("Index", GetLocalizedMiscText(context, "TupleIndex")), Tuple.Create(Of String, String)("Name", GetLocalizedMiscText(context, "TupleName")),
																								 Tuple.Create(Of String, String)("Simulation", GetLocalizedMiscText(context, "TupleSimulation")), Tuple.Create(Of String, String)("Cell", GetLocalizedMiscText(context, "TupleCell"))}
				For Each columnInfo As Tuple(Of String, String) In columnInfos
					Dim col As New LookUpColumnInfo(columnInfo.Item1, columnInfo.Item2)
					With col
						If col.FieldName = "Index" Then
							' hide the index column in the control
							.Visible = False
							' The hidden Index column is numeric so it sorts and compares as a
							' number, not as text.
							.FormatType = FormatType.Numeric
						Else
							.Visible = True
						End If
					End With
					.Properties.Columns.Add(col)
				Next

				.Properties.DisplayMember = "Name"
				' Auto search uses column 1, which is Name when these four columns are the only
				' ones added, matching the display member.
				.Properties.AutoSearchColumnIndex = 1

				AddHandler .CustomDisplayText, Sub(s As Object, e As CustomDisplayTextEventArgs)
												   If (e.Value Is Nothing) Then
													   ' An empty edit value shows as blank text instead of
													   ' a default rendering.
													   e.DisplayText = ""
													   Exit Sub
												   End If

												   Dim senderCntrl As LookUpEdit = CType(s, LookUpEdit)
												   Dim name As Object = senderCntrl.GetColumnValue("Name")
												   Dim simulation As Object = senderCntrl.GetColumnValue("Simulation")

												   If (name IsNot Nothing AndAlso simulation IsNot Nothing) Then
													   ' Shows the name followed by the simulation in
													   ' parentheses when the Simulation column is visible,
													   ' e.g. Profit and 2 give "Profit (2)"; if either
													   ' value is missing the default text is left
													   ' unchanged.
													   e.DisplayText = String.Format("{0}{1}", name, If(senderCntrl.Properties.Columns("Simulation").Visible, " (" + simulation.ToString + ")", String.Empty))
												   End If
											   End Sub
			End If

			AddHandler .Popup, Sub(s As Object, e As EventArgs)
								   Dim lookup As LookUpEdit = CType(s, LookUpEdit)
								   If (Not lookup Is Nothing) Then
									   ' The close button is removed inside BeginUpdate/EndUpdate
									   ' so the popup redraws once with the new style.
									   Dim popupForm As PopupLookUpEditForm = lookup.GetPopupEditForm()
									   popupForm.BeginUpdate()
									   popupForm.CloseButtonStyle = BlobCloseButtonStyle.None
									   popupForm.EndUpdate()
								   End If
							   End Sub

			' The editor handles mouse wheel scrolling only while its popup is open.
			.Properties.AllowMouseWheel = True
			AddHandler .MouseWheel, Sub(s As Object, e As MouseEventArgs)
										Dim dateHandleMouseWheelScroll As Boolean = .IsPopupOpen
										' Marking the event handled while the popup is closed
										' stops the wheel from changing the selected value.
										DXMouseEventArgs.GetMouseArgs(e).Handled = Not dateHandleMouseWheelScroll
									End Sub
		End With
	End Sub

	Private Function GetLocalizedMiscText(ByVal p_Context As ProductContext, ByVal p_Value As String) As String
		' Keys are formed from a fixed prefix and the given suffix, e.g. "TupleName" becomes
		' "ResultsUI_MiscText_TupleName", looked up in the results UI category.
		Return p_Context.ResourceString(LocalizedStringCategory.ResultsUI, "ResultsUI_MiscText_" & p_Value, Nothing, Nothing, Nothing, Nothing)
	End Function

	Friend Sub ApplyCustomizationsToGridColumns(ByRef p_GridView As GridView, Optional ByVal p_VisibleColumnsOnly As Boolean = True)
		' The hosting form decides which window's customization logic applies to the columns.
		Dim frm As Form = p_GridView.GridControl.FindForm

		With p_GridView
			' BeginUpdate and EndUpdate batch all column changes into one layout pass.
			.BeginUpdate()

			' The columns are copied into an array first, so changes the windows make to
			' visibility or order do not disturb the loop.
			Dim columns As GridColumn() = If(p_VisibleColumnsOnly, .VisibleColumns.ToArray(), .Columns.ToArray())

			' Each known window type gets its own ApplyCustomizationsToGridColumn call; on any
			' other form the columns are left as they are.
			If (GetType(SensitivityAnalysisWindow).IsInstanceOfType(frm)) Then
				' insert call to the form specific column customization here
				Dim window As SensitivityAnalysisWindow = CType(frm, SensitivityAnalysisWindow)
				For Each column In columns
					window.ApplyCustomizationsToGridColumn(column, Nothing)
				Next
			ElseIf (GetType(ScenarioAnalysisWindow).IsInstanceOfType(frm)) Then
				Dim window As ScenarioAnalysisWindow = CType(frm, ScenarioAnalysisWindow)
				For Each column In columns
					window.ApplyCustomizationsToGridColumn(column, Nothing)
				Next
			ElseIf (GetType(DataWindow).IsInstanceOfType(frm)) Then
				Dim window As DataWindow = CType(frm, DataWindow)
				For Each column In columns
					window.ApplyCustomizationsToGridColumn(column, Nothing)
				Next
			ElseIf (GetType(DetailedStatisticsWindow).IsInstanceOfType(frm)) Then
				Dim window As DetailedStatisticsWindow = CType(frm, DetailedStatisticsWindow)
				For Each column In columns
					window.ApplyCustomizationsToGridColumn(column, Nothing)
				Next
			End If

			.EndUpdate()

		End With
	End Sub

	Friend Sub UpdateGridColumns(ByRef p_GridView As GridView, ByVal p_PredefinedFields As RiskFieldInfoCollection, ByVal p_NumGridColumns As Integer, ByVal p_NumGridRows As Integer,
		ByVal p_NumCaptionLines As Integer)

		' A view with no grid control is left untouched, since the form, context and progress
		' window all come from the control.
		If p_GridView.GridControl IsNot Nothing Then
			Dim context As WinFormsProductContext = GalvatorForm.FormToContext(p_GridView.GridControl.FindForm)

			Dim cmdProgressWindow As ISimpleProgressWindow = Nothing

			Try
				' Predefined fields come first in the grid and the unbound "Col" columns follow,
				' so the target count is the predefined count plus p_NumGridColumns.
				Dim numPredefinedFields As Integer = p_PredefinedFields.Count
				Dim currentNumberColumns As Integer = p_GridView.Columns.Count
				Dim newNumberColumns As Integer = numPredefinedFields + p_NumGridColumns

				If currentNumberColumns > numPredefinedFields Then
					' When data columns already exist the unbound source is reattached with the
					' new row count before columns are added or removed.
					DXGridUtil.AttachUnboundSource(p_GridView, p_NumGridRows)
				End If

				' Columns are added in batches of this size, and a progress window appears only
				' when more than this many columns must be added.
				Dim incrementValue As Integer = 1000

				If (newNumberColumns - currentNumberColumns) > incrementValue Then
					cmdProgressWindow = context.ShowSimpleProgressWindow(context.ResourceString(LocalizedStringCategory.ResultsUI, "ResultsUI_MiscText_LoadingTable", Nothing, Nothing, Nothing, Nothing),
																		   Nothing, p_GridView.GridControl.FindForm(), Nothing, True)
				End If

				If currentNumberColumns < newNumberColumns Then
					Dim currentIndex As Integer = currentNumberColumns

					While currentIndex < newNumberColumns
						' Adding 2500 columns to a grid with 2 predefined fields makes batches of
						' 1000, 1000 and 500.
						Dim incrementCount As Integer = Math.Min(newNumberColumns - currentIndex, incrementValue)
						Dim curColumns As GridColumn() = New GridColumn(incrementCount - 1) {}
						' Field numbering is relative to the first data column, so the first added
						' column is "Col0" even when predefined fields precede it.
						Dim startIndex As Integer = currentIndex - numPredefinedFields

						For x = 0 To incrementCount - 1
							Dim dataItem As Integer = startIndex + x
							Dim fieldName As String = "Col" & dataItem
							' Joining p_NumCaptionLines empty strings gives that many blank lines,
							' e.g. 3 gives two line breaks, so the header reserves space for
							' captions set later.
							Dim caption As String = String.Join(Environment.NewLine, Enumerable.Repeat("", p_NumCaptionLines))
							Dim column As GridColumn = DXGridUtil.CreateUnboundGridColumn(fieldName, caption, UnboundColumnType.Object, 100, False, False, False, True, True, True, True, False, HorzAlignment.Default, HorzAlignment.Near, False, False, False)
							' Visible indexes place each data column after the predefined fields.
							column.VisibleIndex = dataItem + numPredefinedFields
							' Custom sort mode lets the view's custom sort handler order these
							' object-typed unbound columns.
							column.SortMode = ColumnSortMode.Custom
							curColumns(x) = column
						Next

						' AddRange inserts a whole batch in one call instead of one column at a
						' time.
						p_GridView.Columns.AddRange(curColumns)
						currentIndex += incrementCount
						If cmdProgressWindow IsNot Nothing Then
							' Progress is the share of the target already present, e.g. after the
							' first batch of the 2502-column case 1002*100\2502 = 40, then 80,
							' then 100.
							cmdProgressWindow.PercentDone = (currentIndex * 100) \ newNumberColumns
							If cmdProgressWindow.Canceled Then
								' On cancel every column, predefined ones included, is cleared
								' before OperationCanceledException is thrown, so callers must
								' rebuild the grid afterwards.
								p_GridView.Columns.Clear()
								Throw New OperationCanceledException
							End If
						End If
					End While

					For Each field As RiskFieldInfo In p_PredefinedFields
						Dim gridColumn As GridColumn = p_GridView.Columns.ColumnByFieldName(field.Name)
						If gridColumn IsNot Nothing Then
							' Each predefined field column that exists is given the last absolute
							' index, in the order of p_PredefinedFields.
							gridColumn.AbsoluteIndex = currentIndex - 1
						End If
					Next
				ElseIf currentNumberColumns > newNumberColumns Then
					Dim currentIndex As Integer = currentNumberColumns

					' Columns are removed one at a time until the count equals the target; the
					' inner loop caps each pass at the batch size and the Exit While stops exactly
					' on the target.
					While currentIndex > newNumberColumns
						For x = 0 To (incrementValue - 1)
							p_GridView.Columns.RemoveAt(currentIndex - numPredefinedFields - 1)
							currentIndex -= 1
							If ((cmdProgressWindow IsNot Nothing) AndAlso (currentIndex Mod incrementValue = 0)) Then
								cmdProgressWindow.PercentDone = (currentIndex * 100) \ newNumberColumns
								If cmdProgressWindow.Canceled Then
									p_GridView.Columns.Clear()
									Throw New OperationCanceledException
								End If
							End If

							If currentIndex = newNumberColumns Then
								Exit While
							End If
						Next
					End While
				End If
			Catch ex As Exception
				' Any exception, including a cancel, is passed on to the caller after the Finally
				' block runs.
				Throw ex
			Finally
				If cmdProgressWindow IsNot Nothing Then
					' The progress window is closed on success, cancel and failure alike.
					cmdProgressWindow.Close()
					cmdProgressWindow = Nothing
				End If
				' A full collection runs after each resize, since adding or removing many columns
				' can leave large amounts of garbage.
				GCUtil.CollectAndRunFinalizers()
			End Try
		End If
	End Sub

	Friend Sub DisplayWarningTooltipInGridColumn(ByVal p_GridView As GridView, ByVal p_HitInfo As GridHitInfo, ByVal p_TooltipText As String)
		' Does nothing when there is no warning text or the pointer is not over the column header
		' panel.
		If (Not String.IsNullOrEmpty(p_TooltipText) AndAlso p_HitInfo.InColumnPanel) Then
			Dim args As GridColumnInfoArgs = DirectCast(p_GridView.GetViewInfo(), GridViewInfo).ColumnsInfo(p_HitInfo.Column)
			If args IsNot Nothing Then
				Dim glyphElement As DrawElementInfo = args.InnerElements.Find(GetType(GlyphElementInfoArgs))
				If glyphElement IsNot Nothing Then
					Dim glyphArgs As GlyphElementInfoArgs = TryCast(glyphElement.ElementInfo, GlyphElementInfoArgs)
					If glyphArgs IsNot Nothing Then
						' The hint is shown only when the pointer is over the header's glyph, at
						' the current screen position of the mouse.
						If glyphArgs.Bounds.Contains(p_HitInfo.HitPoint) Then
							ToolTipController.DefaultController.ShowHint(p_TooltipText, "", Control.MousePosition)
						End If
					End If
				End If
			Else
				' When no header info is found for the hit column any open hint is hidden.
				ToolTipController.DefaultController.HideHint()
			End If
		End If
	End Sub

	Friend Sub DisplayWarningIconInGridColumn(ByRef p_GridColumn As GridColumn, ByVal p_TooltipText As String)
		' Warning text present means the icon should be shown; empty or Nothing means it should be
		' removed.
		Dim hasContent As Boolean = Not String.IsNullOrEmpty(p_TooltipText)

		With p_GridColumn
			.ImageOptions.BeginUpdate()
			' Icon size in logical pixels; the width change is scaled by the grid's DPI factor,
			' e.g. 1.5 gives 24 pixels.
			Const imageSize As Integer = 16

			.ImageOptions.Alignment = StringAlignment.Far
			If (hasContent) Then
				' The HasSvgImage checks make repeated calls idempotent: the column is widened
				' only when the icon is added and narrowed only when it is removed.
				If Not .ImageOptions.HasSvgImage Then
					Dim newWidth As Integer = .VisibleWidth + CInt(p_GridColumn.View.GridControl.ScaleFactor.Width * imageSize)
					.Resize(newWidth)
					SVGImages.ApplySVGColumnImage(.ImageOptions, SVGButtonImage.WarnColumn, imageSize)
				End If
			ElseIf .ImageOptions.HasSvgImage Then
				Dim newWidth As Integer = .VisibleWidth - CInt(p_GridColumn.View.GridControl.ScaleFactor.Width * imageSize)
				.Resize(newWidth)
				SVGImages.ApplySVGColumnImage(.ImageOptions, SVGButtonImage.None, imageSize)
			End If
			.ImageOptions.EndUpdate()
		End With
	End Sub

	Public Class DistributedValueFormatter
		Implements IFormatProvider, ICustomFormatter

		''' <summary>
		''' Supplies the distribution number formatting used when no explicit format string is
		''' given.
		''' </summary>
		Private m_NumberFormatter As DistributionNumberFormatter

		Public Sub New(ByVal p_NumberFormatter As DistributionNumberFormatter)
			m_NumberFormatter = p_NumberFormatter
		End Sub

		Public Function GetFormat(ByVal p_Format As Type) As Object Implements IFormatProvider.GetFormat
			' Types are compared by name, and only a request for ICustomFormatter returns this
			' object; other requests get Nothing, so .NET falls back to its default formatting.
			If p_Format.ToString() = GetType(ICustomFormatter).ToString() Then
				Return Me
			Else
				Return Nothing
			End If
		End Function

		Public Function Format(ByVal p_FormatString As String, ByVal p_ValueToFormat As Object, ByVal p_Provider As IFormatProvider) As String Implements ICustomFormatter.Format
			' Only a boxed Double is formatted specially; other numeric types such as Single or
			' Decimal use their ToString, and a Nothing value throws because GetType is called on
			' it.
			If p_ValueToFormat.[GetType]() Is GetType(Double) Then
				Dim doubleValue As Double = DirectCast(p_ValueToFormat, Double)
				If String.IsNullOrWhiteSpace(p_FormatString) Then
					' An empty or blank format item, as in "{0}", routes to the distribution
					' formatter; an explicit one such as "{0:N2}" uses standard Double formatting.
					Return m_NumberFormatter.FormatDistributedValue(doubleValue, False, True)
				Else
					Return doubleValue.ToString(p_FormatString)
				End If
			End If

			Return p_ValueToFormat.ToString()
		End Function
	End Class

	Public Class StatisticFormatter
		Implements IFormatProvider, ICustomFormatter

		Private m_NumberFormatter As DistributionNumberFormatter
		''' <summary>
		''' The statistic being shown decides how FormatStatistic renders the value.
		''' </summary>
		Private m_Statistic As DistributionStatistic

		Public Sub New(ByVal p_NumberFormatter As DistributionNumberFormatter, ByVal p_Statistic As DistributionStatistic)
			m_NumberFormatter = p_NumberFormatter
			m_Statistic = p_Statistic
		End Sub

		Public Function GetFormat(ByVal p_Format As Type) As Object Implements IFormatProvider.GetFormat
			If p_Format.ToString() = GetType(ICustomFormatter).ToString() Then
				Return Me
			Else
				Return Nothing
			End If
		End Function

		Public Function Format(ByVal p_FormatString As String, ByVal p_ValueToFormat As Object, ByVal p_Provider As IFormatProvider) As String Implements ICustomFormatter.Format
			If p_ValueToFormat.[GetType]() Is GetType(Double) Then
				Dim doubleValue As Double = DirectCast(p_ValueToFormat, Double)
				If String.IsNullOrWhiteSpace(p_FormatString) Then
					' Blank format strings use the statistic-specific formatting; explicit format
					' strings override it.
					Return m_NumberFormatter.FormatStatistic(doubleValue, m_Statistic, True)
				Else
					Return doubleValue.ToString(p_FormatString)
				End If
			End If

			Return p_ValueToFormat.ToString()
		End Function
	End Class

	Public Class PercentageFormatter
		Implements IFormatProvider, ICustomFormatter

		''' <summary>
		''' Language passed to FormatUtil so percentages follow its number conventions.
		''' </summary>
		Private m_Language As Language

		Public Sub New(ByVal p_Language As Language)
			m_Language = p_Language
		End Sub

		Public Function GetFormat(ByVal p_Format As Type) As Object Implements IFormatProvider.GetFormat
			If p_Format.ToString() = GetType(ICustomFormatter).ToString() Then
				Return Me
			Else
				Return Nothing
			End If
		End Function

		Public Function Format(ByVal p_FormatString As String, ByVal p_ValueToFormat As Object, ByVal p_Provider As IFormatProvider) As String Implements ICustomFormatter.Format
			If p_ValueToFormat.[GetType]() Is GetType(Double) Then
				Dim doubleValue As Double = DirectCast(p_ValueToFormat, Double)
				If String.IsNullOrWhiteSpace(p_FormatString) Then
					' Blank format strings use FormatUtil's percentage category for the stored
					' language.
					Return FormatUtil.FormatDistributedValue(doubleValue, 0, NumberFormatCategory.Percentage, m_Language, True, "$", False)
				Else
					Return doubleValue.ToString(p_FormatString)
				End If
			End If

			Return p_ValueToFormat.ToString()
		End Function
	End Class

	Public Class CoefficientFormatter
		Implements IFormatProvider, ICustomFormatter

		''' <summary>
		''' Language passed to FormatUtil for variance value formatting.
		''' </summary>
		Private m_Language As Language

		Public Sub New(ByVal p_Language As Language)
			m_Language = p_Language
		End Sub

		Public Function GetFormat(ByVal p_Format As Type) As Object Implements IFormatProvider.GetFormat
			If p_Format.ToString() = GetType(ICustomFormatter).ToString() Then
				Return Me
			Else
				Return Nothing
			End If
		End Function

		Public Function Format(ByVal p_FormatString As String, ByVal p_ValueToFormat As Object, ByVal p_Provider As IFormatProvider) As String Implements ICustomFormatter.Format
			If p_ValueToFormat.[GetType]() Is GetType(Double) Then
				Dim doubleValue As Double = DirectCast(p_ValueToFormat, Double)
				If String.IsNullOrWhiteSpace(p_FormatString) Then
					' Blank format strings use FormatUtil's variance formatting for the stored
					' language; explicit ones use standard Double formatting.
					Return FormatUtil.FormatVarianceValue(doubleValue, m_Language)
				Else
					Return doubleValue.ToString(p_FormatString)
				End If
			End If

			Return p_ValueToFormat.ToString()
		End Function
	End Class

End Module
