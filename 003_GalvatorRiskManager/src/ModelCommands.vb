Imports System.Linq
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.ModelUI
Imports Excel = Microsoft.Office.Interop.Excel

Public Class ModelCommands

  ''' <summary>
  '''   Defines the properties of a selected distribution or input, using information provided in
  '''   the Define Distribution dialogue box.
  ''' </summary>
  Public Shared Sub DisplayDefineDistributionDialog()
    DefineDistributionDialogController.Display(g_ExcelApplication.ActiveCell, -1)
  End Sub

  ''' <summary>
  '''   Displays the Distribution Artist editor
  ''' </summary>
  Public Shared Sub DisplayDistributionArtist()
    g_ExcelInterface.StopBrowsingResults(False)
    Dim artistWindow As New ModelUI.DistributionArtistWindow(g_Context)
    Dim artistController As New DistributionArtistWindowController(artistWindow, g_ExcelApplication.ActiveCell)
    artistController.Display(Nothing)
  End Sub

  ''' <summary>
  '''   Removes selected distributions
  ''' </summary>
  ''' <param name="p_Distributions">A Range object representing the distributions in Excel. May be null to use the current selecton.</param>
  ''' <param name="p_QuietMode">Indicates quiet of no-promt modes.</param>
  Public Shared Sub RemoveDistributions(Optional ByVal p_Distributions As Microsoft.Office.Interop.Excel.Range = Nothing,
                                        Optional ByVal p_QuietMode As Boolean = Nothing)
    Dim rngSel As Excel.Range
    If p_Distributions Is Nothing Then
      rngSel = XLApplication.SelectionModified(g_ExcelApplication, True, False, False, False)
    Else
      rngSel = p_Distributions
    End If

    Dim wks As Excel.Worksheet

    wks = rngSel.Worksheet

    ' Only formula cells are passed on. With none, modifiedRange stays Nothing and the command
    ' ends with False, with no prompt and no telemetry.
    Dim modifiedRange As Excel.Range = Nothing ' first get the active (r,c) part of the selection
    For Each rngCell As Excel.Range In rngSel.Cells
      If CBool(rngCell.HasFormula) Then
        modifiedRange = XLRange.Union(modifiedRange, rngCell)
      End If
    Next
    ' The property argument is read only for EditDistributions, so Lock has no effect in this
    ' removal.
    If UpdateFunctionsInCells(modifiedRange, FunctionUpdateType.RemoveDistribution, DistributionProperty.Lock, Nothing, p_QuietMode) Then
      g_Context.Telemetry.RecordEvent_Distribution_Remove()
    End If
  End Sub

  ''' <summary>
  '''   Removes selected time series functions.
  ''' </summary>
  Public Shared Sub RemoveTimeSeries()
    Dim rngBounds As Excel.Range = XLApplication.SelectionModified(g_ExcelApplication, True, False, False, False)

    Dim wks As Excel.Worksheet
    wks = rngBounds.Worksheet
    ' ProtectionMode is True for user-interface-only protection, which still lets code edit cells.
    ' Only full content protection blocks the command.
    If wks.ProtectContents AndAlso Not wks.ProtectionMode Then
      Throw New PalDisplayableException(GetMessageString("OptionUnavailableOnProtectedWorksheet"))
    End If

    ' First get the active (r,c) part of the selection.
    Dim modRange As Excel.Range = Nothing

    ' Only array-formula cells are kept, one representative per array, so each array is edited
    ' once. Example: one array over A1:A3 yields just A1. A selection without arrays gives Nothing
    ' and the command ends with False.
    For Each rngCell As Excel.Range In rngBounds.Cells
      ' Have we previously found a range array that included this cell? If not, 
      ' add this cell as the representative of its array.
      If rngCell.HasArray Then
        If Not XLRange.Overlap(modRange, rngCell.CurrentArray) Then
          modRange = XLRange.Union(modRange, rngCell)
        End If
      End If
    Next
    If UpdateFunctionsInCells(modRange, FunctionUpdateType.RemoveTimeSeries) Then
      g_Context.Telemetry.RecordEvent_TimeSeries_Remove()
    End If
  End Sub

  ''' <summary>
  '''   Locks selected distributions
  ''' </summary>
  ''' <returns>True if the command was successful; false otherwise.</returns>
  Public Shared Function LockDistributions() As Boolean
    ' The whole selection is passed, formula or not. Telemetry is recorded only when
    ' UpdateFunctionsInCells reports a change.
    Dim locked As Boolean = UpdateFunctionsInCells(XLApplication.SelectionModified(g_ExcelApplication, True, False, False, False),
                                           FunctionUpdateType.EditDistributionProperty, DistributionProperty.Lock)
    If locked Then
      g_Context.Telemetry.RecordEvent_Distribution_Lock()
    End If
    Return locked
  End Function

  ''' <summary>
  '''   Toggles the data collection setting of selected distributions.
  ''' </summary>
  ''' <returns>True if the command was successful; false otherwise.</returns>
  Public Shared Function CollectDistributions() As Boolean
    Return UpdateFunctionsInCells(XLApplication.SelectionModified(g_ExcelApplication, True, False, False, False),
                                  FunctionUpdateType.EditDistributionProperty, DistributionProperty.Collect)
  End Function

  ''' <summary>
  '''   Displays a dialogue box that you use to specify an output range; or tells you that you
  '''   cannot define an output on the selected range.
  ''' </summary>
  ''' <param name="p_SelectedRange">The currently selected range.</param>
  Public Shared Sub DisplayAddOutputDialog(ByVal p_SelectedRange As Excel.Range)
    g_ExcelInterface.StopBrowsingResults(False)
    ' The cell limit is checked on the raw selection, before merged cells are processed. With 500
    ' the message shows "500"; 501 cells are rejected.
    If XLRange.ContainsMoreCellsThan(p_SelectedRange, 500) Then
      Throw New PalDisplayableException(GetMessageString("OutputRangeTooLarge", (500).ToString("N0")))
    End If

    p_SelectedRange = XLRange.ProcessMergedCells(g_Context, p_SelectedRange)

    If p_SelectedRange.Count = 1 Then
      ' If there is only one cell selected, we check for the special case: if the cell is currently
      ' part of an output range, we display the Output Range dialogue instead of the Output dialogue.
      Dim riskOutput As RiskOutputDefinition = Nothing

      ' Any failure to read the cell is swallowed here. The single-cell path parses the cell again
      ' and reports the problem itself.
      Try
        riskOutput = FunctionUtilities.GetRiskOutputInCell(g_Context, p_SelectedRange, True)
      Catch ex As Exception
        riskOutput = Nothing
      End Try

      ' A non-blank resolved range name means the cell belongs to a named output range. That sends
      ' a one-cell selection to the range dialog too.
      If Not riskOutput Is Nothing AndAlso Not riskOutput.RangeName Is Nothing AndAlso _
                Not String.IsNullOrWhiteSpace(riskOutput.RangeName.ResolveAsName) Then
        DisplayOutputRangeDialog(p_SelectedRange, riskOutput, Nothing)
      Else
        DisplayAppropriateOutputDialog_SingleCell(p_SelectedRange)
      End If
      Return
    End If

    Dim currentOutput As RiskOutputDefinition = Nothing
    ' NOTE: Multiple cells are selected.
    ' Initialize a dictionary (hash table) to keep track of all the Risk functions in the
    ' selected range that have non-default settings for unit labels and date formatting.
    ' This dictionary will be passed to the dialogue if the user selects an output range.
    ' We create this dictionary before calling DisplayOutputRangeDialog and pass it on, rather
    ' than having DisplayOutputRangeDialog look for the selection range-expanded outputs it 
    ' needs to display itself, in order to minimize how many times we have to parse the Excel range
    ' AND to more cleanly segregate the info gathering tasks from the actual dialog display.
    Dim riskOutputsWithNonDefaultSettings As New Dictionary(Of String, RiskOutputDefinition)
    Dim referenceOutput As RiskOutputDefinition = Nothing
    Dim referenceCell As Excel.Range = Nothing

    ' Stops at the first cell whose output belongs to a named output range. The dictionary
    ' therefore holds only cells read before that point. The Add sits inside the Try, so a
    ' repeated address is caught like a parse failure.
    For Each currentCell As Excel.Range In p_SelectedRange.Cells
      Try
        currentOutput = FunctionUtilities.GetRiskOutputInCell(g_Context, currentCell, True)
        If Not currentOutput Is Nothing Then
          If currentOutput.ContainsNonDefaultSettings(True) Then
            riskOutputsWithNonDefaultSettings.Add(currentCell.Address(External:=True), currentOutput)
          End If
        End If
      Catch ex As Exception
        ' Keeps only the first cell that could not be read, for the error message.
        If referenceCell Is Nothing Then
          referenceCell = currentCell
        End If
        currentOutput = Nothing
      End Try

      If Not currentOutput Is Nothing AndAlso Not currentOutput.RangeName Is Nothing AndAlso _
                Not String.IsNullOrWhiteSpace(currentOutput.RangeName.ResolveAsName) Then
        referenceOutput = currentOutput
        Exit For
      End If
    Next

    ' A read failure is reported only when no named output range was found. Once a named range
    ' turns up, earlier failures are ignored and the range dialog rescans that range itself.
    If referenceOutput Is Nothing AndAlso Not referenceCell Is Nothing Then
      Throw New PalDisplayableException(GetMessageString("UnableToReadOutputInfo", referenceCell.Address(External:=True)))
    Else
      ' When referenceOutput is set, DisplayOutputRangeDialog builds its own non-default settings
      ' from the model scan and ignores this dictionary.
      DisplayOutputRangeDialog(p_SelectedRange, referenceOutput, riskOutputsWithNonDefaultSettings)
    End If
  End Sub

  Private Shared Sub DisplayAppropriateOutputDialog_SingleCell(ByVal p_Cell As Excel.Range)
    Dim restorePrevSheetProtectionOption As Boolean
    Dim errorMessage As String = Nothing
    Dim modelOutputAlreadyExistsInCell As Boolean
    Dim usingAdvancedDialog As Boolean
    Dim sraIsEnabled As Boolean
    Dim interfaceState As InterfaceState
    Dim singleCellResultDialogState As Boolean

    Try

      ' Determine whether SRA is enabled.
      sraIsEnabled = False
      If Not g_SRAMain Is Nothing Then
        sraIsEnabled = g_SRAMain.ValidateOutputRange(p_Cell)
      End If

      ' Check whether we have a protected sheet (or protected formula in
      ' in this cell).  
      If sraIsEnabled _
         AndAlso XLRange.FormulaIsProtected(p_Cell) Then
        restorePrevSheetProtectionOption = g_Context.ProtectedSheetManager.UnprotectSheet(p_Cell.Worksheet)
      End If

      ' This method ensures that the selected cell does not contain a locked array or merged cell range,
      ' and throws a PalDisplayableException if it does.
      XLRange.CheckSingleCellFormulaIsEditable(g_Context, p_Cell, True) ' "True" for checking for protected localized formulas.

      ' Before displaying the dialogue, make sure that the cell does not already contain another
      ' output definition, since otherwise the dialogue would overwrite that definition. Any output
      ' definition in the cell must be removed first.

      Dim existingOutputInCell As RiskOutputDefinition = Nothing

      Try
        existingOutputInCell = FunctionUtilities.GetRiskOutputInCell(g_Context, p_Cell, True) ' If no exception was thrown, we know a valid output was found.
      Catch pdEx As FunctionParsingException
      End Try

      ' Try to find existing output definition - error message will not be null if there was a problem...
      existingOutputInCell = TryParsingCellAsOutput(p_Cell, errorMessage)

      ' If we have an error message, check if parse error happened or formula editing was disabled
      '   If invalid formula (syntax error) ask user if they want to remove it and define a new output
      '   If function is correct but was flagged as not editable then give the user in exception error message to indicate we can't process this situation

      If Not String.IsNullOrEmpty(errorMessage) Then
        'if display alerts is on them throw exception otherwise ask user whether to remove existing output...

        If g_Context.DisplayAlerts Then
          'get message and ask the user if they want to remove and define an output...
          Dim removeAndDefineOutputAgainPrompt As String = errorMessage & " " & _
          GetMessageString("ConfirmRemoveAndDefineOutputAgain")
          ' With alerts on, the parse message is joined to a remove-and-redefine question. Yes
          ' removes the output and carries on with a fresh definition; No leaves the cell
          ' untouched. With alerts off the message is thrown as a PalException.
          If g_Context.DisplayAppYesNoQuery(removeAndDefineOutputAgainPrompt) Then
            FunctionUtilities.RemoveRiskOutputFromCell(g_Context, p_Cell)
          Else
            Return
          End If
        Else
          Throw New PalException(errorMessage)
        End If
      End If

      modelOutputAlreadyExistsInCell = existingOutputInCell IsNot Nothing

      ' If an output already exists in the cell, display the Output Properties dialogue so the
      ' user can edit it. Otherwise, let the user define a new one.
      usingAdvancedDialog = False

      If existingOutputInCell Is Nothing Then
        existingOutputInCell = New RiskOutputDefinition(g_Context, p_Cell, True)
      Else
        ' If we have an output with a non-default setting, use the advanced dialog
        usingAdvancedDialog = (existingOutputInCell.UnitsLabel IsNot Nothing) _
                              Or (existingOutputInCell.DateFormatting <> 0) _
                              Or (existingOutputInCell.DataType <> 0) _
                              Or (existingOutputInCell.ConvergenceSettings.UseConvergenceSettings) _
                              Or (existingOutputInCell.SixSigmaSettings.CalculateCapabilityMetrics)
      End If

      interfaceState = XLApplication.SetInterfaceState(g_ExcelApplication, "", False, True, False, True, Not sraIsEnabled, False)
      Try
        ' Read before the dialog runs. The precedent scan then starts from the cell the dialog was
        ' opened for.
        Dim targetCell As Excel.Range = existingOutputInCell.Cell
        If usingAdvancedDialog Then
          singleCellResultDialogState = (AddOutputAdvancedDialogController.Display(existingOutputInCell, True) = AddOutputAdvancedDialogController.OutputPropertiesDialogResult.OK)
        Else
          singleCellResultDialogState = (AddOutputSimpleDialogController.Display(existingOutputInCell, modelOutputAlreadyExistsInCell, sraIsEnabled) = AddOutputSimpleDialogController.AddSingleOutputDialogResult.OK)
        End If
        ' The precedent scan runs only when the dialog ended with OK and the what-if setting asks
        ' for it. Addresses are external so they carry workbook and sheet.
        If singleCellResultDialogState AndAlso g_Context.WhatIfAnalysisSettings.PerformPrecedentScanAddOutput Then
          Dim inputCellAddress() As String = _
            (From cell As Excel.Range In XLRange.ArrayOfRangesFromRange(g_Context, targetCell)
            Select cell.Address(External:=True)).ToArray()
          WhatIfAnalysisCommands.AddAutoVarys(WhatIfAnalysisCommands.AutoVaryType.AutoVary, g_Context.WhatIfAnalysisSettings.PrecedentScanType, inputCellAddress)
        End If
      Finally
        ' The interface is restored here, before the outer Finally re-protects the sheet.
        interfaceState.Restore(g_ExcelApplication, True)
      End Try

    Catch ex As Exception
      g_Context.DebugLog.WriteText(ex.Message)
      ' Throw without an argument keeps the original stack trace after logging.
      Throw
    Finally
      If restorePrevSheetProtectionOption Then
        g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
      End If
    End Try
  End Sub

  Private Shared Sub DisplayOutputRangeDialog(ByVal p_SelectedRange As Excel.Range,
                                              ByVal p_IdentifiedOutputDefinitionWithRangeName As RiskOutputDefinition,
                                              ByVal p_OutputsWithNonDefaultSettings As Dictionary(Of String, RiskOutputDefinition))

    Dim interfaceState As InterfaceState = Nothing
    Dim modelOutputs As List(Of ModelOutput) = Nothing
    Dim outputRange As Excel.Range = Nothing
    Dim outputsWithNonDefaultSettings As Dictionary(Of String, RiskOutputDefinition) = Nothing
    Dim restorePrevSheetProtectionOption As Boolean = False
    Dim modelScan As ModelScan
    Dim sraIsEnabled As Boolean
    Dim outputRangeNames As IEnumerable(Of String)

    ' Determine whether SRA is enabled. 
    sraIsEnabled = (Not g_SRAMain Is Nothing AndAlso
                   g_SRAMain.ValidateOutputRange(p_SelectedRange))

    ' Clears interfaceState after restoring, so a second call does nothing.
    Dim restoreInterfaceState = Sub()
                                  If Not interfaceState Is Nothing Then
                                    interfaceState.Restore(g_Context.ExcelApplication, False)
                                    interfaceState = Nothing
                                  End If
                                End Sub

    Try
      ' CAUTION: The more expensive the UI calls, the less frequently we want our code to perform them.
      ' Since setting busy state, refreshing the screen, and displaying the wait cursor can
      ' get pretty expensive when in large models, we do so only for code that could take
      ' a relatively long time to execute. (Otherwise, users will experience UI sluggishness, even
      ' though the total time to execute is the same or even slightly less).
      interfaceState = XLApplication.SetInterfaceState(g_Context.ExcelApplication, GetExcelStatusString("ScanningAtRISKInformation"),
                                                False, True, True, True, True, True)
      ' The scan runs under the busy interface state. Its failure is rewrapped as a displayable
      ' message with the original as inner exception.
      Try
        ' NOTE: We force the scan of the model to run regardless of how many results are visible...
        g_Context.PerformModelScan(False, True, False, False)
        modelScan = g_Context.ModelScan
      Catch ex As Exception
        ' Wrap the exception in a user-friendlier message.
        Throw New PalDisplayableException(GetMessageString("ErrorReadingAtRISKInfo"), ex)
      End Try

      ' Unprotect the sheet if needed.
      If sraIsEnabled AndAlso _
         XLRange.FormulaIsProtected(p_SelectedRange) Then
        restorePrevSheetProtectionOption = g_Context.ProtectedSheetManager.UnprotectSheet(p_SelectedRange.Worksheet)
      End If


      ' Existing output range names are collected in both modes and handed to the dialog.
      outputRangeNames = modelScan.GetOutputRangeNames(HeadingType.RangeNameAsString)

      If Not p_IdentifiedOutputDefinitionWithRangeName Is Nothing Then
        ' Initialize a list to keep track of all the cells in the selected range that
        ' include a risk output.
        ' NOTE: The list will consist of all the cells that are in the output ranges implied
        ' by the cells in the passed selected range, NOT just the cells in the selected range.
        ' This is so we can highlight any cells that are INCLUDED in the output range the
        ' user modifies by adding more cells to it. If we only highlighted the cells in the
        ' current selection range, any outputs in the currently output range ABOVE or BELOW
        ' the current selected range would NOT be highlighted in the dialogue and the user
        ' would not see them after dismissing the dialogue (since the workbook selection would
        ' be changed to be the entire new output range).

        XLApplication.SetStatusBar(g_ExcelApplication, GetExcelStatusString("ReadingOutputsInfo"))
        modelOutputs = modelScan.GetOutputsInRange(p_IdentifiedOutputDefinitionWithRangeName.RangeName.ResolveAsName).ToList()

        ' NOTE: About the conditions below indicating outputs are on different sheets:
        ' ----------------------------------------------------------------------------
        ' This test will be triggered if there are cells in an output from the model scan on different sheets. For example,
        ' if the user writes an output that looks like this (which is usually not the case for well-designed models, since interim cells
        ' should be used, however, it is perfectly possible):
        ' =RiskOutput() + F4, where cell F4 is on a different worksheet.
        If modelOutputs.Count > 0 AndAlso Not OutputsAreOnTheSameSheet(modelOutputs) Then
          Throw New PalDisplayableException(GetMessageString("OutputRangeContainsCellsOnDifferentWorksheets", modelOutputs(0).RangeName(HeadingType.RangeNameAsString)))
        End If

        ' Throws on the first output that fails to parse or carries a sourced range index. Such a
        ' range never reaches the dialog.
        outputsWithNonDefaultSettings = GetOutputDefinitionsWithNonDefaultSettings(modelOutputs)

        outputRange = XLRange.CellsToRange(g_Context, (From p As ModelOutput In modelOutputs Select p.Cell).ToArray)

      End If ' Performing scan of outputs.

    Catch
      If restorePrevSheetProtectionOption Then
        g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
      End If
      Throw
    Finally
      ' Restores the busy interface even when the scan or the checks throw, before any dialog is
      ' shown.
      restoreInterfaceState()
    End Try

    Try
      Dim outputRangeDefined As Boolean
      Dim targetCellOrRange As Excel.Range
      ' New range: the name defaults to a label next to the selection, and the caller's dictionary
      ' supplies non-default settings.
      If p_IdentifiedOutputDefinitionWithRangeName Is Nothing Then
        ' The selected range does not define an existing range output. Default the new "Range Name" input 
        ' to the user's current range selection.
        targetCellOrRange = p_SelectedRange

        outputRangeDefined = (AddOutputRangeDialogController.Display(GetAutomaticRangeNameCell(p_SelectedRange), p_SelectedRange, p_OutputsWithNonDefaultSettings, True, outputRangeNames, sraIsEnabled) = AddOutputRangeDialogController.AddOutputRangeDialogResult.OK)
      Else
        ' The selected range already defines an existing output range. Default the "Range Name" input to
        ' that output range.
        targetCellOrRange = outputRange
        outputRangeDefined = (AddOutputRangeDialogController.Display(p_IdentifiedOutputDefinitionWithRangeName.RangeName,
                                                           outputRange,
                                                           outputsWithNonDefaultSettings,
                                                           False, outputRangeNames, sraIsEnabled) = AddOutputRangeDialogController.AddOutputRangeDialogResult.OK)
      End If

      ' The scan starts from every cell of whichever range the dialog was given.
      If outputRangeDefined AndAlso g_Context.WhatIfAnalysisSettings.PerformPrecedentScanAddOutput Then
        Dim inputCellAddress() As String = _
          (From cell As Excel.Range In XLRange.ArrayOfCellsFromRange(targetCellOrRange)
          Select cell.Address(External:=True)).ToArray()
        WhatIfAnalysisCommands.AddAutoVarys(WhatIfAnalysisCommands.AutoVaryType.AutoVary, g_Context.WhatIfAnalysisSettings.PrecedentScanType, inputCellAddress)
      End If
    Catch ex As Exception
      g_Context.DebugLog.WriteText(ex.Message)
      Throw
    Finally
      If restorePrevSheetProtectionOption Then
        g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Requires at least one element. Every output, the first included, is compared with the first
  ''' output's sheet.
  ''' </summary>
  Private Shared Function OutputsAreOnTheSameSheet(ByVal p_ModelOtuputs As List(Of ModelOutput)) As Boolean
    Dim ModelOutputSheet As Excel.Worksheet = DirectCast(p_ModelOtuputs(0).Cell.Parent, Excel.Worksheet)
    For Each output In p_ModelOtuputs
      If Not XLWorksheet.Equivalent(ModelOutputSheet, DirectCast(output.Cell.Parent, Excel.Worksheet)) Then
        Return False
      End If
    Next
    Return True
  End Function

  ''' <summary>
  ''' Returns only outputs with non-default settings, keyed by external address. Any parse error
  ''' aborts the whole collection rather than skipping the cell.
  ''' </summary>
  Private Shared Function GetOutputDefinitionsWithNonDefaultSettings(ByVal p_ModelOtuputs As List(Of ModelOutput)) As Dictionary(Of String, RiskOutputDefinition)
    Dim definitionsWithNondefaultSettings As Dictionary(Of String, RiskOutputDefinition) = New Dictionary(Of String, RiskOutputDefinition)
    Dim definitionOfOutput As RiskOutputDefinition
    Dim errorMessage As String = Nothing

    For Each modelOutput In p_ModelOtuputs
      definitionOfOutput = TryParsingCellAsOutput(modelOutput.Cell, errorMessage)

      ' errorMessage is set only on a parse error, never cleared. This check stays valid only
      ' because the first error throws.
      If String.IsNullOrEmpty(errorMessage) Then
        If Not definitionOfOutput.RangeIndex Is Nothing Then
          If Not definitionOfOutput.RangeIndex.Source = Nothing Then
            Throw New PalDisplayableException(GetMessageString("UnableToHandleOuputsWithRangeIndices"))
          End If
        End If
        If definitionOfOutput.ContainsNonDefaultSettings(True) Then
          definitionsWithNondefaultSettings.Add(definitionOfOutput.Cell.Address(External:=True), definitionOfOutput)
        End If
      Else
        Throw New PalDisplayableException(errorMessage)

      End If
    Next
    Return definitionsWithNondefaultSettings
  End Function

  ''' <summary>
  ''' Encapsulates attempt to get a risk output in the cell and return it as a risk output definition
  ''' </summary>
  ''' <param name="p_Cell">The cell to obtain an output definition from</param>
  ''' <param name="p_ErrorMessage">On return, will be an error message if we find a parse/syntax error or finds EditOutputFormulas setting is off (c.f. "command not available" message with which to display in UI.  IF EditOutputFormulas setting is off , it tells the caller not to display the UI and just display the error message.)</param>
  ''' <returns>A risk output definition if it was parsed from the cell, nothing if there is no risk output in the cell</returns>
  Private Shared Function TryParsingCellAsOutput(ByVal p_Cell As Excel.Range, ByRef p_ErrorMessage As String) As RiskOutputDefinition
    ' Only FunctionParsingException is turned into a message; other exceptions reach the caller.
    ' p_ErrorMessage is left untouched when parsing succeeds, so callers must start it at Nothing.
    Dim parsingErrorCategory As FunctionParsingErrorCategory = FunctionParsingErrorCategory.None
    Dim riskOutput As RiskOutputDefinition = Nothing
    Try
      riskOutput = FunctionUtilities.GetRiskOutputInCell(g_Context, p_Cell, True) 'it it succeeds, there is a risk output.
    Catch pdEx As FunctionParsingException
      parsingErrorCategory = pdEx.Category
    End Try

    Select Case parsingErrorCategory
      Case FunctionParsingErrorCategory.InvalidFormula
        ' AddressLocal shows the address in the user's locale, since the text is displayed.
        p_ErrorMessage = GetMessageString("InvalidFormulaDefiningOutput", p_Cell.AddressLocal(External:=True))
      Case FunctionParsingErrorCategory.UneditableFormula
        p_ErrorMessage = GetMessageString("UneditableFormulaDefiningOutput", p_Cell.AddressLocal(External:=True))
      Case FunctionParsingErrorCategory.InvalidFormulaOrUneditableFormula
        p_ErrorMessage = GetMessageString("InvalidOrUneditableFormulaDefiningOutput", p_Cell.AddressLocal(External:=True))
      Case FunctionParsingErrorCategory.None
      Case Else
        ' Guards against new error categories being mapped to no message.
        Throw New Exception("Unknown output value from ParseCell call.")
    End Select
    ' Nothing both when the cell holds no output and when parsing failed; p_ErrorMessage tells the
    ' two apart.
    Return riskOutput
  End Function

  ''' <summary>
  '''   Try to find label from a range and use it as the automatic range name.
  '''   Look for a label to the left of this range first and failing that, look for a label 
  '''   above the range if there is a contituous bank of cells below the title.
  ''' </summary>
  ''' <param name="p_ExcelRange">The Excel range uses as the range to find a title in.</param>
  ''' <returns>
  '''   An expression for a range name, even if the range name is just a 
  '''   constant string value.  Nothing is returned if we cannot find a label of some sort
  '''   associated with the range.
  ''' </returns>
  Private Shared Function GetAutomaticRangeNameCell(ByVal p_ExcelRange As Excel.Range) As FlexibleValue
    Dim label As String = Nothing
    Dim labelCellAbove As Excel.Range = Nothing
    Dim labelCellLeft As Excel.Range = Nothing

    Try
      ' Only single-row or single-column ranges get a default name; 2-D ranges return Nothing. The
      ' label search starts from the top-left cell.
      If p_ExcelRange.Rows.Count = 1 OrElse p_ExcelRange.Columns.Count = 1 Then
        'for single rows/columns use the label in any case....
        Dtools.RiskFindLabel(p_ExcelRange.Cells(1, 1), label, labelCellLeft, labelCellAbove)
        ' A single cell satisfies both tests, so a label to its left wins over one above.
        If p_ExcelRange.Areas(1).Rows.Count = 1 AndAlso Not labelCellLeft Is Nothing AndAlso _
          Not XLRange.IsEmpty(labelCellLeft) Then
          ' The default name is an absolute reference to the label cell without a sheet, for
          ' example $B$4.
          Return New FlexibleValue(g_Context, labelCellLeft, labelCellLeft.Address(True, True, Excel.XlReferenceStyle.xlA1), labelCellLeft, False)
        ElseIf p_ExcelRange.Areas(1).Columns.Count = 1 AndAlso Not labelCellAbove Is Nothing AndAlso _
          Not XLRange.IsEmpty(labelCellAbove) Then
          Return New FlexibleValue(g_Context, labelCellAbove, labelCellAbove.Address(True, True, Excel.XlReferenceStyle.xlA1), labelCellAbove, False)
        End If
      End If
    Catch ex As Exception
      ' Any failure during the search only means there is no default name.
      Return Nothing
    End Try
    Return Nothing
  End Function

  ''' <summary>
  '''   Removes selected output functions.
  ''' </summary>
  Public Shared Sub RemoveOutput()
    If UpdateFunctionsInCells(XLApplication.SelectionModified(g_ExcelApplication, True, False, False, False), FunctionUpdateType.RemoveOutput) Then
      g_Context.Telemetry.RecordEvent_Output_Remove()
    End If
  End Sub

  ''' <summary>
  '''   Removes all Risk functions from the workbooks in the currently open instance of Excel
  '''   without disturbing Risk results.
  ''' </summary>
  Public Shared Sub RemoveAllFunctions()

    Dim interfaceState As InterfaceState

    If g_Context.DisplayAppYesNoQuery(GetMessageString("ConfirmRemoveAllFunctions")) Then

      ' Every workbook is checked before anything is removed. One protected workbook structure, or
      ' a declined SRA prompt, cancels the command for all workbooks.
      For Each workbook As RiskWorkbook In g_Context.KnownWorkbooks
        If workbook.Workbook.ProtectStructure Then
          g_Context.DisplayAppMessage(GetMessageString("UnableToRemoveAllFunctionsDueToProtectedWorkbook", workbook.Workbook.Name))
          Exit Sub
        ElseIf SRA.SRAMain.IsSRAWorkbook(workbook.Workbook) _
               AndAlso Not g_Context.DisplayAppYesNoQuery(GetMessageString("ConfirmRemoveSRAFromWorkbook", workbook.Workbook.Name)) Then
          Exit Sub
        End If
      Next

      interfaceState = XLApplication.SetInterfaceState _
                        (g_ExcelApplication, GetExcelStatusString("ClearingAtRISKData"), True, True, True, True, True)
      Try
        Dim samplingType As Native.SamplingType
        ' Removed functions are replaced by a static value. The setting picks which sampled value
        ' is used.
        Select Case g_Simulation.Settings.StdRecalcWithoutRiskStatic
          Case StaticValueType.TrueExpectedValue
            samplingType = Native.SamplingType.TrueEv
          Case Main.StaticValueType.Min
            samplingType = Native.SamplingType.Minimum
          Case Main.StaticValueType.Max
            samplingType = Native.SamplingType.Maximum
          Case Main.StaticValueType.Percentile
            samplingType = Native.SamplingType.PToX
          Case Else
            ' Thrown inside the Try before any function is removed, so the interface is still
            ' restored.
            Throw New ArgumentOutOfRangeException("StdRecalcWithoutRiskStatic")
        End Select

        If g_Simulation.Settings.StdRecalcWithoutRiskStatic = StaticValueType.Percentile Then
          ' Percentile mode must pass its percentile to the native library before the removal
          ' runs.
          RskLib.RSK5_SetSamplingPercentile(g_Context.HVars, g_Simulation.Settings.StdRecalcWithoutRiskStaticPercentile) 'Use this after removing distribution functions.
        End If
        'Must move the below two statements together as later execution of Distribution members relies on the collected distributions
        'which needs to be accessed before removing the distributions and therefore before these statements are executed
        DT.Simulation.Excel.RunningExcelSimLibContext.RemoveRiskFunctions(samplingType)
        ' Must come after RemoveRiskFunctions, which still reads the collected distribution
        ' records.
        g_Context.KnownWorkbooks.ClearDistributionRecords()

        ' SRANOTE: must also clean up SRA since SRA uses the DefName column 
        ' in the RiskFunctions table for correlation matrix info
        '
        If Not g_SRAMain Is Nothing Then
          g_SRAMain.CleanupSRAFunctionality()
        End If

      Finally
        interfaceState.Restore(g_ExcelApplication, False)
      End Try

    End If

  End Sub

  ''' <summary>
  ''' Shared engine behind the remove, lock and collect commands. It returns True when at least one
  ''' cell may have changed, so callers record telemetry only then. It returns False for a Nothing
  ''' range, a declined prompt, a single-cell selection with nothing to edit, or a run where every
  ''' cell failed. Cancelling the progress window with no failed cells still returns True.
  ''' </summary>
  Private Shared Function UpdateFunctionsInCells(
      ByVal p_CellRanges As Excel.Range,
      ByVal p_UpdateType As FunctionUpdateType,
      Optional ByVal p_PropertyToEdit As DistributionProperty = Nothing,
      Optional ByVal p_PropertyValue As Object = Nothing,
      Optional ByVal p_QuietMode As Boolean = Nothing) As Boolean

    If p_CellRanges Is Nothing Then
      Return False
    End If

    Dim restorePrevSheetProtectionOption As Boolean
    Dim functionParseError As Boolean
    Dim actionPrompt As String
    Dim numSelectedFunctions As Integer
    Dim progressWin As ISimpleProgressWindow = Nothing
    Dim interfaceState As InterfaceState
    Dim numCellsProcessed As Integer
    Dim numCellsWithError As Integer
    Dim operationStatus As String = Nothing


    Try
      ' Check if is SRA Model and Adjust the Excel sheed protection state.
      Dim sraIsEnabled As Boolean = (Not g_SRAMain Is Nothing AndAlso g_SRAMain.CheckIfRangeIsInSRAModel(p_CellRanges, True))

      ' Unprotect sheet if SRA is enabled and formula is protected.  This includes ranges that are protected,
      ' or ranges that contain protected functions.
      If sraIsEnabled AndAlso XLRange.FormulaIsProtected(p_CellRanges) Then
        restorePrevSheetProtectionOption = g_Context.ProtectedSheetManager.UnprotectSheet(p_CellRanges.Worksheet)
      End If

      Dim transformative As Boolean = False 'flags if will affect any selected results

      ' The first cell's formula decides both the pre-check and the lock or collect direction for
      ' the whole range.
      Dim firstCell As Excel.Range = XLRange.Cell(p_CellRanges, 1)

      ' True when the range holds just one cell. Only then is the formula pre-checked for the
      ' right kind of function. Multi-cell selections skip the check and leave unsuitable cells to
      ' the per-cell calls.
      Dim onlyOneCellContainsMultipleCells As Boolean = Not XLRange.ContainsMultipleCells(p_CellRanges)
      Dim formula As String = XLRange.GetFormulaXLocal(g_Context, firstCell, True)

      Select Case p_UpdateType
        Case FunctionUpdateType.EditDistributionProperty
          operationStatus = GetExcelStatusString("EditingDistributions")

          ' Unlike the remove cases, a single cell with no distribution ends silently with False,
          ' without a prompt or message.
          If onlyOneCellContainsMultipleCells Then
            ' Using disposes the parsed formula even on the early Return. That Return also passes
            ' through the Finally that restores sheet protection.
            Using parsedFormula As New ParsedExcelFormula(g_Context.NativeContext, True, formula)
              If Not parsedFormula.HasDistributionFunction Then
                Return False
              End If
            End Using
          End If

          Select Case p_PropertyToEdit
            Case DistributionProperty.Lock
              If p_PropertyValue Is Nothing Then
                ' With no explicit value, lock works as a toggle decided by the first cell alone.
                ' If its formula already has RISKLOCK( in any letter case, every selected cell is
                ' unlocked; otherwise all are locked.
                p_PropertyValue = Not formula.ToUpperInvariant.Contains("RISKLOCK(")
              End If

              ' A value supplied by the caller must be convertible by CBool.
              If CBool(p_PropertyValue) Then
                actionPrompt = If(onlyOneCellContainsMultipleCells,
                                  GetMessageString("ConfirmLockDistribution"),
                                  GetMessageString("ConfirmLockDistributions"))
              Else
                actionPrompt = If(onlyOneCellContainsMultipleCells,
                                  GetMessageString("ConfirmUnlockDistribution"),
                                  GetMessageString("ConfirmUnlockDistributions"))
              End If
            Case DistributionProperty.Collect
              If p_PropertyValue Is Nothing Then
                ' Same first-cell toggle rule as lock, keyed on RISKCOLLECT(.
                p_PropertyValue = Not formula.ToUpperInvariant.Contains("RISKCOLLECT(")
              End If

              If CBool(p_PropertyValue) Then
                actionPrompt = If(onlyOneCellContainsMultipleCells,
                                                GetMessageString("ConfirmCollectDistribution"),
                                                GetMessageString("ConfirmCollectDistributions"))
              Else
                actionPrompt = If(onlyOneCellContainsMultipleCells,
                                                GetMessageString("ConfirmUncollectDistribution"),
                                                GetMessageString("ConfirmUncollectDistributions"))
              End If
            ' Seed, generator, static value and category have no toggle, so the caller must supply
            ' p_PropertyValue.
            Case DistributionProperty.Seed
              actionPrompt = If(onlyOneCellContainsMultipleCells,
                                              GetMessageString("ConfirmEditSeedOfDistribution"),
                                              GetMessageString("ConfirmEditSeedOfDistributions"))
            Case DistributionProperty.Generator
              actionPrompt = If(onlyOneCellContainsMultipleCells,
                                              GetMessageString("ConfirmEditGeneratorOfDistribution"),
                                              GetMessageString("ConfirmEditGeneratorOfDistributions"))
            Case DistributionProperty.StaticValue
              actionPrompt = If(onlyOneCellContainsMultipleCells,
                                              GetMessageString("ConfirmEditStaticValueOfDistribution"),
                                              GetMessageString("ConfirmEditStaticValueOfDistributions"))
            Case DistributionProperty.Category
              actionPrompt = If(onlyOneCellContainsMultipleCells,
                                              GetMessageString("ConfirmEditCategoryOfDistribution"),
                                              GetMessageString("ConfirmEditCategoryOfDistributions"))
            Case Else
              Throw New ArgumentException("PropertyToEdit is invalid.")
          End Select
        Case FunctionUpdateType.RemoveInput
          If onlyOneCellContainsMultipleCells Then
            Using parsedFormula As New ParsedExcelFormula(g_Context.NativeContext, True, formula)
              If Not parsedFormula.HasDistributionFunction AndAlso Not parsedFormula.HasTimeSeriesFunction Then
                Throw New PalDisplayableException(GetMessageString("ExcelSelectionWithoutInput"))
              End If
            End Using
          End If
          operationStatus = GetExcelStatusString("RemovingInputs")
          actionPrompt = If(onlyOneCellContainsMultipleCells,
                                            GetMessageString("ConfirmRemoveInput"),
                                            GetMessageString("ConfirmRemoveInputs"))
        Case FunctionUpdateType.RemoveDistribution
          If onlyOneCellContainsMultipleCells Then
            Using parsedFormula As New ParsedExcelFormula(g_Context.NativeContext, True, formula)
              If Not parsedFormula.HasDistributionFunction Then
                Throw New PalDisplayableException(GetMessageString("ExcelSelectionWithoutDistribution"))
              End If
            End Using
          End If
          operationStatus = GetExcelStatusString("RemovingDistributions")
          actionPrompt = If(onlyOneCellContainsMultipleCells,
                                        GetMessageString("ConfirmRemoveDistribution"),
                                        GetMessageString("ConfirmRemoveDistributions"))
        Case FunctionUpdateType.RemoveTimeSeries
          If onlyOneCellContainsMultipleCells Then
            Using parsedFormula As New ParsedExcelFormula(g_Context.NativeContext, True, formula)
              If Not parsedFormula.HasTimeSeriesFunction Then
                Throw New PalDisplayableException(GetMessageString("ExcelSelectionWithoutTimeSeriesFunction"))
              End If
            End Using
          End If
          operationStatus = GetExcelStatusString("RemovingTimeSeriesFunctions")
          actionPrompt = If(onlyOneCellContainsMultipleCells,
                                        GetMessageString("ConfirmRemoveTimeSeriesFunction"),
                                        GetMessageString("ConfirmRemoveTimeSeriesFunctions"))
        Case FunctionUpdateType.RemoveOutput
          If onlyOneCellContainsMultipleCells Then
            Using parsedFormula As New ParsedExcelFormula(g_Context.NativeContext, True, formula)
              If Not parsedFormula.HasRiskOutputFunction Then
                Throw New PalDisplayableException(GetMessageString("ExcelSelectionWithoutOutput"))
              End If
            End Using
          End If
          operationStatus = GetExcelStatusString("RemovingOutputs")
          actionPrompt = If(onlyOneCellContainsMultipleCells,
                                          GetMessageString("ConfirmRemoveOutput"),
                                          GetMessageString("ConfirmRemoveOutputs"))
        Case FunctionUpdateType.RemoveStatFunction
          operationStatus = GetExcelStatusString("RemovingStatisticFunctions")
          actionPrompt = If(onlyOneCellContainsMultipleCells,
                                          GetMessageString("ConfirmRemoveStatisticFunction"),
                                          GetMessageString("ConfirmRemoveStatisticFunctions"))
        Case FunctionUpdateType.RemoveCorrelation
          operationStatus = GetExcelStatusString("RemovingCorrelationFunctions")
          actionPrompt = If(onlyOneCellContainsMultipleCells,
                                          GetMessageString("ConfirmRemoveCorrelationFunction"),
                                          GetMessageString("ConfirmRemoveCorrelationFunctions"))
        Case Else
          Throw New ArgumentException("UpdateType is invalid.")
      End Select

      ' Quiet mode skips both this confirmation and the closing error summary.
      If Not p_QuietMode AndAlso
          Not g_Context.DisplayAppYesNoQuery(actionPrompt) Then
        ' transformative is still False here, so a declined prompt reports that nothing changed.
        Return transformative
      End If

      ' This counts cells, not functions, and includes cells that hold no function. It is also the
      ' divisor for the percentage.
      numSelectedFunctions = p_CellRanges.Count

      ' The interface state needs to be set to false when turning 
      ' Simulation off. We need the object returned by this call for Restore.
      interfaceState = XLApplication.SetInterfaceState(
        g_ExcelApplication, operationStatus, True, True, True, True, Not sraIsEnabled, True)

      ' The progress window is not shown in quiet mode.
      progressWin = If(numSelectedFunctions > 25 AndAlso Not p_QuietMode,
                      g_Context.ShowSimpleProgressWindow(operationStatus),
                      Nothing)

      functionParseError = False
      numCellsProcessed = 0
      numCellsWithError = 0
      For Each rngTarget As Excel.Range In p_CellRanges.Cells
        Try
          ' The count goes up before the cancel check, so a cancel stops before the counted cell
          ' is touched.
          numCellsProcessed += 1
          If Not progressWin Is Nothing Then
            If progressWin.Canceled Then
              Exit For
            End If
            ' Example: with 40 cells, processing cell 9 gives 900 / 40 = 22.5. CInt rounds half to
            ' even, so the bar shows 22; cell 40 shows 100.
            progressWin.PercentDone = CInt((100 * numCellsProcessed) / numSelectedFunctions)
          End If

          Select Case p_UpdateType
            Case FunctionUpdateType.EditDistributionProperty
              FunctionUtilities.EditDistributionsInCell(g_Context, rngTarget, p_PropertyToEdit, p_PropertyValue)
            Case FunctionUpdateType.RemoveInput
              FunctionUtilities.RemoveInputsInCell(g_Context, rngTarget, True, True)
            Case FunctionUpdateType.RemoveDistribution
              FunctionUtilities.RemoveInputsInCell(g_Context, rngTarget, False, True)
            Case FunctionUpdateType.RemoveTimeSeries
              FunctionUtilities.RemoveInputsInCell(g_Context, rngTarget, True, False)
            Case FunctionUpdateType.RemoveOutput
              FunctionUtilities.RemoveRiskOutputFromCell(g_Context, rngTarget)
          End Select
        Catch ex As Exception
          ' A failure in one cell is counted and the loop moves on, so the cells before and after
          ' it are still updated.
          numCellsWithError += 1
        End Try
      Next

      If Not progressWin Is Nothing Then
        progressWin.Close()
        progressWin = Nothing
      End If

      If Not interfaceState Is Nothing Then
        interfaceState.Restore(g_ExcelApplication, False)
        interfaceState = Nothing
      End If

      If numCellsWithError > 0 Then
        Dim mainMessage As String
        ' Only a failure on every selected cell counts as no change. A partial failure still
        ' returns True alongside the warning. Example: 3 failures out of 10 cells returns True.
        If numSelectedFunctions = numCellsWithError Then
          mainMessage = GetMessageString("UnableToModifyFormulas")
          transformative = False
        Else
          mainMessage = GetMessageString("UnableToModifyOneOrMoreFormulas")
          transformative = True
        End If
        If Not p_QuietMode Then
          g_Context.DisplayAppMessage(mainMessage)
        End If
      Else
        transformative = True
      End If

      Return transformative
    Catch ex As Exception
      Throw
    Finally
      ' Re-protects only a sheet that this call unprotected, on every path out of the Try,
      ' including the early Returns.
      If restorePrevSheetProtectionOption Then
        g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
      End If
    End Try
  End Function

  Public Shared Function CheckFunctionErrorsInCell(ByVal p_Cell As Excel.Range) As String
    Dim errorMessage As String = Nothing

    Try

      If p_Cell Is Nothing Then
        Throw New ArgumentNullException("Cell")
      End If

      ' Only the top-left cell is examined, and only when its value is an Excel error.
      Dim cell As Excel.Range = DirectCast(p_Cell.Cells(1, 1), Excel.Range)
      Dim cellContentsType As Object = cell.Value
      If XLApplication.IsExcelErrorValue(cellContentsType) Then
        Dim formula As String = XLRange.GetFormulaXLocal(g_Context, cell, True)
        If Not String.IsNullOrEmpty(formula) Then
          Dim parseInCurrentLocal As Boolean = True

          Dim cellAddress As String = cell.AddressLocal(False, False, Excel.XlReferenceStyle.xlA1, True)

          Using parsedFormula As New ParsedExcelFormula(g_Context.NativeContext, parseInCurrentLocal, formula)
            Dim filterByFlags As ParsedExcelFormula.Token.TokenTypes
            ' If the formula has any time-series function, only those tokens are checked, and
            ' distribution functions in it are skipped.
            If parsedFormula.HasTimeSeriesFunction Then
              filterByFlags = ParsedExcelFormula.Token.TokenTypes.RiskTimeSeriesFunction
            Else
              filterByFlags = ParsedExcelFormula.Token.TokenTypes.RiskDistributionFunction
            End If

            Dim filteredTokens() As ParsedExcelFormula.Token = parsedFormula.FilterTokens(filterByFlags)

            For Each parsedToken As ParsedExcelFormula.Token In filteredTokens
              Dim textSegment As New TextSegment(parsedToken.Position.Start, parsedToken.Position.Length)
              Dim functionText As String = textSegment.TextSubstring(formula)
              Dim functionName = functionText.Substring(0, functionText.IndexOf("("c))

              Dim isInArray As Boolean = CBool(cell.HasArray) AndAlso parsedFormula.HasTimeSeriesFunction

              g_Context.DebugLog.WriteText(String.Format("About to call CheckDistributionForErrors passing args:  SourceCell:={0}, Formula:={1}, FormulaIsInLocalLanguage:={2}", cellAddress, functionText, parseInCurrentLocal))
              Dim errInfo As DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo = DT.Simulation.Excel.RunningExcelSimLibContext.CheckDistributionForErrors(cell, functionText, parseInCurrentLocal)

              g_Context.DebugLog.WriteText("CheckDistributionForErrors returned an error: " & CStr(errInfo IsNot Nothing))
              If Not errInfo Is Nothing Then
                If errInfo.ErrType = DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo.ErrorType.BadArgs Then
                  Dim badArgInfo As DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo = errInfo.BadArgsInfo.FirstOrDefault
                  Select Case badArgInfo.ErrType
                    Case DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.missing
                      ' ArgNum counts from zero; the message counts from one. Example: ArgNum 0 is
                      ' shown as argument 1.
                      errorMessage = GetExcelStatusString("InputArgumentXisMissing", (badArgInfo.ArgNum + 1).ToString, _
                                                          badArgInfo.Name, badArgInfo.Description)
                    Case DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.InvalidType
                      errorMessage = GetExcelStatusString("InputArgumentXisInvalidType", _
                                                         (badArgInfo.ArgNum + 1).ToString, badArgInfo.Name, badArgInfo.Description)
                    Case DT.Simulation.Excel.RunningExcelSimLibContext.DistributionErrInfo.BadArgInfo.ArgErrorType.InvalidValue
                      errorMessage = GetExcelStatusString("InputArgumentXisInvalidValue", (badArgInfo.ArgNum + 1).ToString, _
                                                          badArgInfo.Name, badArgInfo.Description)
                    Case Else
                      ' An unrecognised argument error type is skipped and the next function is
                      ' checked.
                      Continue For
                  End Select
                Else
                  errorMessage = errInfo.ErrorMessage
                End If
                ' The edit hint names the time-series command only for an array cell with a
                ' time-series function.
                If isInArray Then
                  errorMessage &= " " & GetExcelStatusString("UseDefineTimeSeriesCommandToEdit")
                Else
                  errorMessage &= " " & GetExcelStatusString("UseDefineDistributionCommandToEdit")
                End If
                ' Only the first function with an error is reported.
                Exit For
              End If
            Next
          End Using
        End If
      End If
      ' Nothing means no error found, a non-error cell, or an empty formula.
      Return errorMessage
    Catch ex As Exception
      Dim cellAddress As String = If(Not p_Cell Is Nothing, p_Cell.AddressLocal(False, False, Excel.XlReferenceStyle.xlA1, True), "Unknown")
      Dim currentExceptionMessage As String = ex.Message
      Dim currentExceptionInnerMessage As String = If(ex.InnerException Is Nothing, "", ex.InnerException.Message)

      g_Context.DebugLog.WriteText("Error checking function errors in cell " & cellAddress & vbNewLine & _
                                   "Message: " & currentExceptionMessage & vbNewLine & _
                                   "Inner message: " & currentExceptionInnerMessage)
      ' Any failure, a Nothing cell included, is logged and also gives Nothing, so callers cannot
      ' tell it from a clean check.
      Return Nothing
    End Try
  End Function

  Private Shared Function GetMessageString(ByVal p_PartialResourceKey As String,
                                           Optional ByVal p_SubstitutionArg0 As String = Nothing,
                                           Optional ByVal p_SubstitutionArg1 As String = Nothing,
                                           Optional ByVal p_SubstitutionArg2 As String = Nothing,
                                           Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
    ' Keys get the ModelCommands_Message_ prefix. Example: OutputRangeTooLarge looks up
    ' ModelCommands_Message_OutputRangeTooLarge; up to four substitution arguments.
    Return g_Context.ResourceString(LocalizedStringCategory.Message, _
                                    "ModelCommands_Message_" & p_PartialResourceKey, _
                                    p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
  End Function

  Private Shared Function GetExcelStatusString(ByVal p_PartialResourceKey As String,
                                           Optional ByVal p_SubstitutionArg0 As String = Nothing,
                                           Optional ByVal p_SubstitutionArg1 As String = Nothing,
                                           Optional ByVal p_SubstitutionArg2 As String = Nothing,
                                           Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
    ' Same lookup in the Messages category with the ModelCommands_ExcelStatus_ prefix. The
    ' argument-error texts above are stored under this prefix too.
    Return g_Context.ResourceString(LocalizedStringCategory.Message, _
                                    "ModelCommands_ExcelStatus_" & p_PartialResourceKey, _
                                    p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
  End Function

End Class
