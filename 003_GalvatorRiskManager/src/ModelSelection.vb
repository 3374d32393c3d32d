Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Static class centralizing functionality for selecting model results in the workbook via the UI.
''' </summary>
Friend Class ModelSelection


	' Default max number of input or output results to register from the selection
	Private Const DEFAULT_MAX_REFERENCE_COUNT As Integer = 100

	' Default max number of cells to scan when processing the selection into references
	' This is smaller than the excel limit for performance reasons.
	Private Const DEFAULT_MAX_CELL_SCAN_COUNT As Integer = 1000


	''' <summary>
	''' Retrieve a single Input or Output results location from the workbook, in the context of the
	''' current model.
	''' If a result location is legally selected in Excel, and p_UseExistingSelectionWithoutQueryIfLegal is true,
	''' the result will be retrieved without asking the user.  Otherwise, the user will be prompted to make
	''' a selection, which will occur in as few steps as possible (as few modeless dialogs and selection steps
	''' as possible).
	''' As far as possible, the user interface is chosen to require a minimum number of transitions between
	''' Excel and the add-in's modeless dialog.
	''' </summary>
	''' <param name="p_ReferenceType">Type of simulated result to locate</param>
	''' <returns>Selected range, and the description to associate with it, or Nothing if selection was interrupted or cancelled.</returns>
	Public Shared Function QueryUserForSimulatedResultReference(ByVal p_ReferenceType As SimulatedResultReferenceType,
	                                                            Optional ByVal p_UseExistingSelectionWithoutQueryIfLegal As Boolean = False) As SimulatedResultReference?
		' Passing the same minimum and maximum of 1 caps the scan at one cell. The simulation
		' index of 0 means any simulation with results is considered.
		Dim references As List(Of SimulatedResultReference) = QueryUserForModelReferences(p_ReferenceType, Nothing, Nothing, 1, 1, 0, p_UseExistingSelectionWithoutQueryIfLegal)
		If references Is Nothing Then
			Return Nothing
		Else
			' A non-Nothing list always holds exactly one item. Zero references throws, and a
			' range of more than one cell is rejected before scanning.
			Return references(0)
		End If
	End Function


	''' <summary>
	''' Retrieve Input or Output results locations from the workbook, in the context of the
	''' current model.
	''' If legally selected in Excel, the cells will be
	''' retrieved without asking the user.  Otherwise, the user will be prompted to make
	''' a selection, which will occur in as few steps as possible (as few modeless dialogs and selection steps
	''' as possible).
	''' As far as possible, the user interface is chosen to require a minimum number of transitions between
	''' Excel and the add-in's modeless dialog.
	''' </summary>
	''' <param name="p_Type">Reference type: input, output, or input/output</param>
	''' <param name="p_Prompt">Custom prompt to display.  If Nothing, a generic prompt will be used.</param>
	''' <param name="p_DefaultText">Text to initialize the selection UI, if different than the current selection.
	''' If Nothing, the current selection will be used.</param>
	''' <param name="p_MinCount">Minimum number of results to accept.  Note that a minimum of 1 is enforced.</param>
	''' <param name="p_MaxCount">Maximum number of results to accept</param>
	''' <param name="p_SimIndex">Index of simulation in the model that should be considered in the
	''' context of the search for outputs and results.  If 0 or invalid, any simulation with defined
	''' results in the model will be considered.</param>
	''' <param name="p_UseExistingSelectionWithoutQueryIfLegal">If true, use the active range as returned by
	''' Excel without asking the user for selection</param>
	''' <returns>List of selected results references, or Nothing if action was interrupted or cancelled</returns>
	Public Shared Function QueryUserForModelReferences(ByVal p_Type As SimulatedResultReferenceType,
	                                                   Optional ByVal p_Prompt As String = Nothing, Optional ByVal p_DefaultText As String = Nothing,
	                                                   Optional ByVal p_MinCount As Integer = 1, Optional ByVal p_MaxCount As Integer = DEFAULT_MAX_REFERENCE_COUNT,
	                                                   Optional ByVal p_SimIndex As Integer = 0,
	                                                   Optional ByVal p_UseExistingSelectionWithoutQueryIfLegal As Boolean = False) As List(Of SimulatedResultReference)
		' Any exception, including an invalid selection, falls through to the interactive
		' prompt below, so the user gets no message about why the existing selection was
		' rejected.
		If p_UseExistingSelectionWithoutQueryIfLegal Then
			' Use the existing selection.
			' Currently there is no user feedback if the existing selection is illegal.  we simply default to the query UI to get a valid selection.

			Try
				Return GetSimulatedResultReferencesFromRange(XLApplication.SelectionRange(g_ExcelApplication), p_Type, p_MinCount, p_MaxCount, p_SimIndex)
			Catch ex As Exception
			End Try
		End If

		If String.IsNullOrEmpty(p_Prompt) Then
			' Default prompt
			Select Case p_Type
				Case SimulatedResultReferenceType.SimulatedOutput
					If p_MaxCount = 1 Then
						p_Prompt = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_SelectOutputCell")
					Else
						p_Prompt = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_SelectOutputCells")
					End If
				Case SimulatedResultReferenceType.SimulatedInput, SimulatedResultReferenceType.InputCorrelation
					If p_MaxCount = 1 Then
						p_Prompt = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_SelectInputCell")
					Else
						p_Prompt = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_SelectInputCells")
					End If
				Case SimulatedResultReferenceType.Auto
					If p_MaxCount = 1 Then
						p_Prompt = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_SelectInputOutputCell")
					Else
						p_Prompt = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_SelectInputOutputCells")
					End If
				Case Else
					' An unknown reference type fails here, before any dialog is shown.
					Throw New ArgumentOutOfRangeException("ReferenceType")
			End Select
		End If
		If p_DefaultText Is Nothing Then
			' When only one result is accepted, the dialog is seeded with the active cell
			' rather than the whole selection. A multi-cell default would be rejected by the
			' one-cell limit.
			If p_MaxCount <= 1 Then
				p_DefaultText = g_ExcelApplication.ActiveCell.Address(True, True)
			Else
				p_DefaultText = XLApplication.SelectionRange(g_ExcelApplication).Address(True, True)
			End If
		End If


		' Use existing selection if it exists, otherwise just use the active cell reference when starting the dialog
		' If valid selection is active in application
		Do
			' The loop only ends on a valid selection or on cancel, which returns Nothing.
			Dim selectedRange As Excel.Range = XLRange.QueryUser(g_ExcelApplication, p_Prompt, g_Context.ProductName, p_DefaultText, True, Nothing)
			If selectedRange Is Nothing Then Return Nothing

			Try
				' Only displayable validation errors are caught and re-prompted. Any other
				' exception propagates to the caller.
				Return GetSimulatedResultReferencesFromRange(selectedRange, p_Type, p_MinCount, p_MaxCount, p_SimIndex)
			Catch rx As PalDisplayableException
				' The validation message is embedded in a generic invalid-selection message.
				Dim outputMsg As String = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_InvalidSelection", rx.Message)
				g_Context.DisplayAppMessage(outputMsg)
			End Try
		Loop
	End Function


	''' <summary>
	''' Given a valid selection in Excel, get SimulatedResultReferences from that range, faulting if the range contains
	''' no references or too many references.
	''' </summary>
	''' <param name="p_Range">Range to process</param>
	''' <param name="p_Type">Type of reference sought</param>
	''' <param name="p_MinCount">Fewest references accepted (1 by default)</param>
	''' <param name="p_MaxCount">Most references accepted (1 by default: a single result)</param>
	Public Shared Function GetSimulatedResultReferencesFromRange(ByVal p_Range As Excel.Range, Optional ByVal p_Type As SimulatedResultReferenceType = SimulatedResultReferenceType.Auto, Optional ByVal p_MinCount As Integer = 1, Optional ByVal p_MaxCount As Integer = 1, Optional ByVal p_SimIndex As Integer = 0) As List(Of SimulatedResultReference)
		If p_Range Is Nothing Then Throw New ArgumentNullException("Range")

		' Merged cells are processed before the size check and the scan, so both work on the
		' processed range.
		p_Range = XLRange.ProcessMergedCells(g_Context, p_Range)

		' Fail fast if contains too many cells in any event
		' We will only scan a fixed number of cells for performance reasons
		Dim rangeTooBigCount As Integer = Math.Min(DEFAULT_MAX_CELL_SCAN_COUNT, p_MaxCount)
		' The large-range test comes first so Count is not read on huge ranges, where
		' Range.Count can overflow an Integer.
		If XLRange.IsLarge(p_Range) OrElse p_Range.Count > rangeTooBigCount Then
			Throw New PalDisplayableException(If(rangeTooBigCount = 1, g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_SelectACell"), g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_SelectSomeCells", rangeTooBigCount.ToString())))
		End If

		Dim references As New List(Of SimulatedResultReference)()

		For Each cell As Excel.Range In p_Range
			' Cells with no result of the requested type are skipped without error.
			Dim simulatedResultReference As SimulatedResultReference? = g_Simulation.Results.SimulatedResultReferenceFromCell(cell, p_Type, p_SimIndex)
			If simulatedResultReference.HasValue Then references.Add(simulatedResultReference.Value)
		Next cell

		Dim errMessage As String = Nothing
		' No results at all gives its own message, so a minimum of 0 still rejects an empty
		' result.
		If references.Count = 0 Then
			Select Case p_Type
				Case SimulatedResultReferenceType.SimulatedOutput
					errMessage = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_NoOutputResults")
				Case SimulatedResultReferenceType.SimulatedInput, SimulatedResultReferenceType.InputCorrelation
					errMessage = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_NoInputResults")
				Case SimulatedResultReferenceType.Auto
					errMessage = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_NoInputOutputResults")
				Case Else
					Throw New ArgumentOutOfRangeException("ReferenceType")
			End Select
		ElseIf references.Count < p_MinCount Then
			Select Case p_Type
				Case SimulatedResultReferenceType.SimulatedOutput
					errMessage = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_TooFewOutputs")
				Case SimulatedResultReferenceType.SimulatedInput, SimulatedResultReferenceType.InputCorrelation
					errMessage = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_TooFewInputs")
				Case SimulatedResultReferenceType.Auto
					errMessage = g_Context.ResourceString(LocalizedStringCategory.RiskManager, "ModelSelection_Message_TooFewResults")
				Case Else
					Throw New ArgumentOutOfRangeException("ReferenceType")
			End Select
		End If

		' Validation errors are displayable exceptions, so the query loop shows them and asks
		' again.
		If errMessage IsNot Nothing Then Throw New PalDisplayableException(errMessage)

		' The count here is at least max(1, p_MinCount) and never more than the cell limit.
		Return references
	End Function

End Class
