' Drives the What-If analysis commands in Excel: it shows the settings, status and data dialogs,
' adds and removes AutoVary functions, and pushes the user's range settings into the native vary
' engine. The public entry points log entry and exit, and some of them wrap their work in a saved
' Excel interface state that is restored in Finally. The settings flow through SetVaryDefaults
' into RskLib before any Dtools call that rewrites vary functions, so the engine always sees the
' current range. Permanent AutoVary functions come from the user command, and temporary ones are
' added for a run and later removed by the status dialog or after the run.
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports System.Windows.Forms

''' <summary>
''' Every member is Shared and works on the global context, simulation and Excel interface, so calls
''' from different commands share one model state.
''' </summary>
Public Class WhatIfAnalysisCommands

    ''' <summary>
    ''' Total count of formula cells across all known workbooks above which CheckForLengthyScan asks
    ''' the user before a scan.
    ''' </summary>
    Private Const FORMULA_COUNT_SCAN_TIME_FLAG As Integer = 2500

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Chooses which vary functions UpdateVaryArgs rewrites: all of them, or only the AutoVary
    ''' ones.
    ''' </summary>
    Public Enum VaryArgsUpdate
        AllVarys = 0
        AutoVarysOnly = 1
    End Enum

    ''' <summary>
    ''' The numeric values are passed with CInt to RiskSubstituteRiskAutoVarys2 to mark the inserted
    ''' functions as permanent or temporary.
    ''' </summary>
    Public Enum AutoVaryType
        AutoVary = 1
        AutoVaryTemp = 2
    End Enum

    ''' <summary>
    ''' Says who is removing AutoVary functions; RemoveAutoVarys maps each value to a Dtools channel
    ''' and removal flag.
    ''' </summary>
    Public Enum AutoVaryRemoval
        ByUser = 0
        StatusDialog = 1
        AfterRun = 2
    End Enum

    ''' <summary>
    ''' Tells AnalyzeStatusDlg_PutValues which steps to run and which counts to fill; levels that
    ''' skip a step leave its counts at zero.
    ''' </summary>
    Public Enum RefreshLevel
        TextOnly = 1
        TextAndRecalcs = 2
        AllWithNewAutoVarys = 3
        RemoveAutoVarys = 4
        NewAutoVaryArgs = 5
    End Enum

    Public Shared Sub Start()
        g_Simulation.PerformWhatIfAnalysisSimulation()
    End Sub

    Public Shared Sub DisplayStatusDialog(ByRef p_Settings As WhatIfAnalysisSettings,
                                          ByRef p_ModelData As WhatIfAnalysisModelData)
        g_Context.DebugLog.WriteText("DisplayStatusDialog - Entered", True)
        Try
            ' A False result from the dialog is turned into OperationCanceledException so the
            ' caller's run stops; the Catch below then undoes the temporary AutoVarys before
            ' rethrowing it.
            If Not WhatIfAnalysisStatusDialogController.Display(p_Settings, p_ModelData, Nothing) Then
                Throw New System.OperationCanceledException
            End If
        Catch ex As Exception
            g_Context.DebugLog.WriteText("DisplayStatusDialog - Exception: " + ex.Message, False)
            ' Temporary AutoVarys exist only when the precedent scan ran at start, so the cleanup
            ' is limited to that case.
            If p_Settings.PerformPrecedentScanAtStart Then RemoveAutoVarys(AutoVaryRemoval.StatusDialog)
            Throw
        Finally
            g_Context.DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Public Shared Function DisplaySettingsDialog(Optional ByRef p_Settings As WhatIfAnalysisSettings = Nothing,
                                                 Optional ByVal p_SkipModelScan As Boolean = False) As Boolean
        g_Context.DebugLog.WriteText("DisplaySettingsDialog - Entered", True)
        Try
            ' Because p_Settings is ByRef, a caller that passed Nothing gets back the global
            ' settings object that the dialog edited.
            p_Settings = If(p_Settings, g_Context.WhatIfAnalysisSettings)
            ' The clone keeps the pre-dialog values so UpdateVaryDefaultsAndFuncs can tell whether
            ' min or max change was edited.
            Dim oldSettings As WhatIfAnalysisSettings = p_Settings.Clone
            If WhatIfAnalysisSettingsDialogController.Display(p_Settings, Nothing) Then
                ' Resets a global flag after a confirmed edit, so that the query it suppresses can
                ' be shown again.
                g_SuppressLoadWhatIfAnalysisSettingsQuery = False
                UpdateVaryDefaultsAndFuncs(oldSettings, p_Settings, p_SkipModelScan)
                g_Context.Telemetry?.RecordEvent_WhatIFSettingsEdit()
                Return True
            End If
            Return False
        Catch ex As Exception
            g_Context.DebugLog.WriteText("DisplaySettingsDialog - Exception: " + ex.Message, False)
            Throw
        Finally
            g_Context.DebugLog.WriteCloseIndent()
        End Try
    End Function

    Public Shared Sub DisplayDataWindow()
        g_Context.DebugLog.WriteText("DisplayDataWindow - Entered", True)
        Try
            ' The window opens only if a run saved input samples or collected outputs; otherwise
            ' the user gets a message.
            If (g_Simulation.Results.NumInputsWithSavedSamples > 0) Or (g_Simulation.Results.NumOutputs > 0) Then
                Dim window As WhatIfAnalysisDataWindowController
                ' An open window of this type is brought forward instead of opening a second one,
                ' and the telemetry event is recorded only for a new window.
                window = g_ExcelInterface.WindowControllers.FindWindowOfType(Of WhatIfAnalysisDataWindowController)()
                If window IsNot Nothing Then
                    window.ActivateWindow()
                Else
                    window = New WhatIfAnalysisDataWindowController
                    window.Display(Nothing)
                    g_Context.Telemetry?.RecordEvent_WhatIfDataView()
                End If
            Else
                g_Context.DisplayAppMessage(GetMessageString("NoInputsOrOutputsCollectedNoResults"), False, Nothing)
            End If
        Catch ex As Exception
            g_Context.DebugLog.WriteText("DisplayDataWindow - Exception: " + ex.Message, False)
            Throw
        Finally
            g_Context.DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Public Shared Sub DisplayDataMultiWindow()
        g_Context.DebugLog.WriteText("DisplayDataMultiWindow - Entered", True)
        Try
            If (g_Simulation.Results.NumInputsWithSavedSamples > 0) Or (g_Simulation.Results.NumOutputs > 0) Then
                Dim window As WhatIfAnalysisDataMultiWindowController
                window = g_ExcelInterface.WindowControllers.FindWindowOfType(Of WhatIfAnalysisDataMultiWindowController)()
                If window IsNot Nothing Then
                    window.ActivateWindow()
                Else
                    window = New WhatIfAnalysisDataMultiWindowController
                    window.Display(Nothing)
                    g_Context.Telemetry?.RecordEvent_WhatIFMultiDataView()
                End If
            Else
                g_Context.DisplayAppMessage(GetMessageString("NoInputsOrOutputsCollectedNoResults"), False, Nothing)
            End If
        Catch ex As Exception
            g_Context.DebugLog.WriteText("DisplayDataWindow - Exception: " + ex.Message, False)
            Throw
        Finally
            g_Context.DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Public Shared Sub AddAutoVaryFunctions()
        g_Context.DebugLog.WriteText("AddAutoVaryFunctions - Entered", True)
        Dim savedState As InterfaceState = Nothing
        Try
            ' The interface state is captured before the change and restored in Finally even when
            ' adding fails; the null check covers a failure inside SetInterfaceState itself.
            savedState = XLApplication.SetInterfaceState(g_ExcelApplication, "", True, True, True, True, True, False)
            AddAutoVarys(g_Context.WhatIfAnalysisSettings)
            ' Refreshes cell colouring so the newly inserted AutoVary cells show up.
            g_ExcelInterface.ColorCellsManager.UpdateInterfaceForPreferenceChanges(True, False)
        Catch ex As Exception
            g_Context.DebugLog.WriteText("AddAutoVaryFunctions - Exception: " + ex.Message, False)
            Throw
        Finally
            savedState?.Restore(g_ExcelApplication, False)
            g_Context.DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Public Shared Sub RemoveAutoVaryFunctions()
        g_Context.DebugLog.WriteText("RemoveAutoVaryFunctions - Entered", True)
        Dim savedState As InterfaceState = Nothing
        Try
            savedState = XLApplication.SetInterfaceState(g_ExcelApplication, "", True, True, True, True, True, False)
            ' ByUser removes the permanent AutoVary functions after a fresh model scan.
            RemoveAutoVarys(AutoVaryRemoval.ByUser)
            g_Context.Telemetry?.RecordEvent_WhatIfRemoveAutoInputs()
            g_ExcelInterface.ColorCellsManager.UpdateInterfaceForPreferenceChanges(True, False)
        Catch ex As Exception
            g_Context.DebugLog.WriteText("RemoveAutoVaryFunctions - Exception: " + ex.Message, False)
            Throw
        Finally
            savedState?.Restore(g_ExcelApplication, False)
            g_Context.DebugLog.WriteCloseIndent()
        End Try
    End Sub

    Public Shared Sub SetVaryDefaults()
        g_Context.DebugLog.WriteText("SetVaryDefaults - Entered", True)
        Try
            SetVaryDefaults(g_Context.WhatIfAnalysisSettings)
        Catch ex As Exception
            g_Context.DebugLog.WriteText("SetVaryDefaults - Exception: " + ex.Message, False)
            Throw
        Finally
            g_Context.DebugLog.WriteCloseIndent()
        End Try
    End Sub

#Region "Private Member Functions"
    Private Shared Sub AddAutoVarys(p_Settings As WhatIfAnalysisSettings)
        Dim Query As String = Nothing
        ' Matches the exact flag combination, so each of the seven non-empty combinations of the
        ' three scan flags picks its own wording; for example ScanSingleCellValues Or
        ' ScanValuesInFormulas selects "ReplaceSingleValuesAndFormulaValues".
        Select Case p_Settings.PrecedentScanType
            Case PrecedentScanType.ScanSingleCellValues
                Query = GetMessageString("ReplaceSingleValues")
            Case PrecedentScanType.ScanSingleCellValues Or PrecedentScanType.ScanValuesInFormulas
                Query = GetMessageString("ReplaceSingleValuesAndFormulaValues")
            Case PrecedentScanType.ScanSingleCellValues Or PrecedentScanType.ScanFunctionArguments
                Query = GetMessageString("ReplaceSingleValuesAndFuncArgs")
            Case PrecedentScanType.ScanSingleCellValues Or PrecedentScanType.ScanValuesInFormulas Or PrecedentScanType.ScanFunctionArguments
                Query = GetMessageString("ReplaceSingleValuesAndFormulaValuesAndFuncArgs")
            Case PrecedentScanType.ScanValuesInFormulas
                Query = GetMessageString("ReplaceFormulaValues")
            Case PrecedentScanType.ScanValuesInFormulas Or PrecedentScanType.ScanFunctionArguments
                Query = GetMessageString("ReplaceFormulaValuesAndFuncArgs")
            Case PrecedentScanType.ScanFunctionArguments
                Query = GetMessageString("ReplaceFuncArgs")
            Case Else
                'do nothing
        End Select
        ' The chosen wording is substituted into the confirmation text; with no matching
        ' combination Query is still Nothing at this point.
        Query = GetMessageString("ConfirmAddAutoVaryFuncs", Query)
        ' All three colon-joined statements belong to the single-line If, so defaults are set and
        ' functions inserted only when the user clicks OK.
        If g_Context.DisplayAppOKCancelQuery(Query, DisplayAlertsOffQueryAction.UseDefault, Nothing) Then _
            SetVaryDefaults(p_Settings) : _
            AddAutoVarys(AutoVaryType.AutoVary, p_Settings.PrecedentScanType) : _
            g_Context.Telemetry?.RecordEvent_WhatIfAddAutoInputs()
    End Sub

    ''' <summary>
    ''' ByUser and StatusDialog act on all channels, and AfterRun acts only on the raw channel. Only
    ''' ByUser removes permanent AutoVary functions; the other two remove the temporary ones.
    ''' </summary>
    Friend Shared Sub RemoveAutoVarys(p_WhenRemoved As AutoVaryRemoval)
        ' Only the user-initiated removal rescans the model first; the status dialog and
        ' end-of-run paths rely on a scan done earlier in their flow.
        If p_WhenRemoved = AutoVaryRemoval.ByUser Then _
            g_Context.PerformModelScan(False, True, False, False)
        Dim channel As Dtools.Channel
        Dim flags As Dtools.FunctionFlag
        Select Case p_WhenRemoved
            Case AutoVaryRemoval.ByUser
                channel = Dtools.Channel.All
                flags = Dtools.FunctionFlag.RemoveRiskAutoVary
            Case AutoVaryRemoval.StatusDialog
                channel = Dtools.Channel.All
                flags = Dtools.FunctionFlag.RemoveRiskAutoVaryTemp
            Case AutoVaryRemoval.AfterRun
                channel = Dtools.Channel.Raw
                flags = Dtools.FunctionFlag.RemoveRiskAutoVaryTemp
        End Select
        Dtools.RiskProcessVaryFuncs2(channel, flags)
    End Sub

    ''' <summary>
    ''' Returns True when the Dtools call returns 0. retVal starts at 0, so an update value outside
    ''' the two cases also yields True.
    ''' </summary>
    Private Shared Function UpdateVaryArgs(p_Settings As WhatIfAnalysisSettings, p_Update As VaryArgsUpdate,
                                     Optional ByVal p_SkipModelScan As Boolean = False, Optional p_SkipSetVaryDefaults As Boolean = False) As Boolean
        If Not p_SkipModelScan Then g_Context.PerformModelScan(False, True, False, False)
        ' Callers that have just called SetVaryDefaults pass True here so the engine defaults are
        ' not set twice.
        If Not p_SkipSetVaryDefaults Then SetVaryDefaults(p_Settings)
        Dim retVal As Integer
        Select Case p_Update
            Case VaryArgsUpdate.AllVarys
                retVal = Dtools.RiskProcessVaryFuncs2(Dtools.Channel.All, Dtools.FunctionFlag.All)
            Case VaryArgsUpdate.AutoVarysOnly
                retVal = Dtools.RiskProcessVaryFuncs2(Dtools.Channel.All, Dtools.FunctionFlag.UpdateRiskAutoVary)
        End Select
        Return (retVal = 0)
    End Function

    ''' <summary>
    ''' Returns True when the count is at or below the threshold or when the user confirms. For
    ''' example, two workbooks with 2000 and 600 formula cells give 2600, which is more than 2500,
    ''' so the query is shown.
    ''' </summary>
    Friend Shared Function CheckForLengthyScan() As Boolean
        Dim ok As Boolean = True
        Dim countFormulas As Integer = 0
        For Each book As RiskWorkbook In g_Context.KnownWorkbooks
            For Each sheet As Excel.Worksheet In book.Workbook.Sheets
                ' The check for Nothing covers sheets that have no formula cells.
                Dim rng As Excel.Range = XLRange.SpecialCells(sheet.Cells, Excel.XlCellType.xlCellTypeFormulas, Nothing)
                If rng IsNot Nothing Then countFormulas += rng.Count
            Next
        Next
        If countFormulas > FORMULA_COUNT_SCAN_TIME_FLAG Then ok = _
            g_Context.DisplayAppOKCancelQuery(GetMessageString("ConfirmScanOpenWorkbooks"), DisplayAlertsOffQueryAction.UseDefault, Nothing)
        Return ok
    End Function
    ''' <summary>
    ''' Rebuilds the counts shown in the status dialog, running only the steps that the refresh
    ''' level asks for. TextOnly only resets the defaults and returns all zeros, and NewAutoVaryArgs
    ''' rewrites the vary functions but also returns zero counts.
    ''' </summary>
    Friend Shared Function AnalyzeStatusDlg_PutValues(p_Settings As WhatIfAnalysisSettings, p_RefreshLevel As RefreshLevel) As WhatIfAnalysisModelData
        SetVaryDefaults(p_Settings)
        ' Old temporary AutoVarys are removed first, so ReadOutputsAndAddAutoVarys can insert a
        ' fresh set without stacking duplicates.
        If (p_RefreshLevel = RefreshLevel.AllWithNewAutoVarys) Or (p_RefreshLevel = RefreshLevel.RemoveAutoVarys) Then _
            RemoveAutoVarys(AutoVaryRemoval.StatusDialog)
        If (p_RefreshLevel = RefreshLevel.NewAutoVaryArgs) Then _
            Dtools.RiskProcessVaryFuncs2(Dtools.Channel.All, Dtools.FunctionFlag.All)
        Dim outputs As Integer, inputs As Integer, autoVaries As Integer
        If (p_RefreshLevel = RefreshLevel.AllWithNewAutoVarys) Or (p_RefreshLevel = RefreshLevel.RemoveAutoVarys) Then _
            ReadOutputsAndAddAutoVarys(p_Settings, outputs, inputs, autoVaries)
        Dim totalRecalcs, totalMultiRecalcs As Integer
        ' TotalRecalcs includes the multi-recalcs; with 40 single and 10 multi recalcs,
        ' TotalRecalcs is 50 and TotalMultiRecalcs is 10.
        If (p_RefreshLevel = RefreshLevel.AllWithNewAutoVarys) Or
           (p_RefreshLevel = RefreshLevel.TextAndRecalcs) Or
           (p_RefreshLevel = RefreshLevel.RemoveAutoVarys) Then _
            Dtools.RiskVaryCount(Dtools.Channel.All, totalRecalcs, totalMultiRecalcs) : _
            totalRecalcs = totalRecalcs + totalMultiRecalcs
        Dim modelData As WhatIfAnalysisModelData
        modelData.TotalOutputs = outputs
        modelData.TotalInputsToVary = inputs
        modelData.TotalInputsWithAutoVary = autoVaries
        modelData.TotalRecalcs = totalRecalcs
        modelData.TotalMultiRecalcs = totalMultiRecalcs
        Return modelData
    End Function

    ''' <summary>
    ''' Converts the settings into the arguments of the native defaults call, sending each value as
    ''' a number and as its display string.
    ''' </summary>
    Private Shared Sub SetVaryDefaults(p_Settings As WhatIfAnalysisSettings)
        Try
            With p_Settings
                Dim hVars As Integer = g_Context.HVars
                Dim useStd As Boolean = (.RangeType = RiskVaryRangeType.Std)
                Dim minVal As FlexibleValue = .MinChange.Resolve(True)
                Dim maxVal As FlexibleValue = .MaxChange.Resolve(True)
                Dim step_ As FlexibleValue = .StepsPerInput.Resolve(True)
                ' In Std range mode a literal value is scaled by 100 while a value from another
                ' source is passed as resolved; for example, a literal 0.1 becomes 10.
                Dim minChgActual As Double = minVal.ValueAsDouble * If(useStd AndAlso .MinChange.Source = FlexibleValueSource.Value, 100, 1)
                Dim maxChgActual As Double = maxVal.ValueAsDouble * If(useStd AndAlso .MaxChange.Source = FlexibleValueSource.Value, 100, 1)
                Dim stepInput As Integer = step_.ValueAsInteger
                Dim minChgString As String = .FlexibleValueToString(.MinChange, useStd)
                Dim maxChgString As String = .FlexibleValueToString(.MaxChange, useStd)
                Dim stepString As String = .FlexibleValueToString(.StepsPerInput, False)
                Dim distribType As String = .DistributionType.ToString

                RskLib.RSK4_SetVaryDefaults2(hVars,
                                             minChgActual,
                                             minChgString,
                                             maxChgActual,
                                             maxChgString,
                                             CInt(.RangeType),
                                             stepInput,
                                             stepString,
                                             .MultiStepsPerInput,
                                             distribType)

                ' The multi-group size is set in a separate call after the main defaults.
                RskLib.RSK4_VaryMultiGroupSize(hVars, .MultiGroupSize)
            End With
        Catch ex As Exception
            g_Context.DebugLog.WriteText("SetVaryDefaults - Exception: " + ex.Message, False)
            'don't rethrow
        End Try
    End Sub

    Private Shared Sub ReadOutputsAndAddAutoVarys(p_Settings As Main.WhatIfAnalysisSettings, ByRef p_NumOutputs As Integer,
                                                  ByRef p_NumInputs As Integer,
                                                  ByRef p_NumInputsWithAutoVary As Integer)
        ' Temporary AutoVarys are inserted before the scan so that the scan counts them as inputs.
        If p_Settings.PerformPrecedentScanAtStart Then _
                    AddAutoVarys(AutoVaryType.AutoVaryTemp, p_Settings.PrecedentScanType)
        g_Context.PerformModelScan(False, True, False, False)
        ' A model with no outputs cannot be analysed, so a displayable error stops the caller
        ' here.
        If Not (g_Context.ModelScan.NumOutputs > 0) Then Throw New PalDisplayableException(GetMessageString("NoOutputsFound"))
        Dim numInputs As Integer, numAutoVary As Integer
        For i As Integer = 0 To g_Context.ModelScan.NumInputs - 1
            Dim modelInput As ModelInput = g_Context.ModelScan.GetModelInput(i)
            ' An allowed Compound input nets zero here, and a Compound input that is not allowed
            ' is not counted below either. With three allowed inputs, one of them Compound, the
            ' count is 2.
            If modelInput.IsWhatIfAnalysisAllowed AndAlso modelInput.FunctionName.Equals("Compound", StringComparison.InvariantCultureIgnoreCase) Then _
                numInputs = numInputs - 1
            ' Only allowed inputs are counted, and of those, the ones named AutoVary are also
            ' counted as AutoVary inputs.
            If modelInput.IsWhatIfAnalysisAllowed Then _
                numInputs = numInputs + 1 : _
                If modelInput.FunctionName.Equals("AutoVary", StringComparison.InvariantCultureIgnoreCase) Then _
                    numAutoVary = numAutoVary + 1
        Next
        p_NumOutputs = g_Context.ModelScan.NumOutputs
        p_NumInputs = numInputs
        p_NumInputsWithAutoVary = numAutoVary
    End Sub

    ''' <summary>
    ''' When no output cells are given, it scans the model and uses every output's external address,
    ''' such as "[Book1.xlsx]Sheet1!$C$5", so the precedent search starts from all outputs.
    ''' </summary>
    Friend Shared Sub AddAutoVarys(p_AutoVaryType As AutoVaryType, p_PrecedentScanType As PrecedentScanType, Optional p_OutputCells() As String = Nothing)
        If p_OutputCells Is Nothing OrElse p_OutputCells.Length = 0 Then
            g_Context.PerformModelScan(False, True, False, False)
            If Not (g_Context.ModelScan.NumOutputs > 0) Then Throw New PalDisplayableException(GetMessageString("NoOutputsFound"))
            Dim outputs As New System.Collections.Generic.List(Of String)
            For i As Integer = 0 To g_Context.ModelScan.NumOutputs - 1
                Dim model As ModelOutput = g_Context.ModelScan.GetModelOutput(i)
                outputs.Add(model.Cell.Address(External:=True))
            Next
            p_OutputCells = outputs.ToArray()
        End If
        Try
            ' Failures in the substitution are logged and not raised, so the caller goes on with
            ' whatever functions were inserted.
            Dtools.RiskSubstituteRiskAutoVarys2(g_Context.Product, p_OutputCells, CInt(p_PrecedentScanType), CInt(p_AutoVaryType))
        Catch ex As Exception
            g_Context.DebugLog.WriteText("Dtools.RiskSubstituteRiskAutoVarys2 exception:" & ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' The new defaults are always sent to the engine; existing vary functions are rewritten only
    ''' if min or max change differs as text between the old and new settings.
    ''' </summary>
    Private Shared Sub UpdateVaryDefaultsAndFuncs(p_OldSettings As WhatIfAnalysisSettings, p_NewSettings As WhatIfAnalysisSettings, p_SkipModelScan As Boolean)
        Dim reset As InterfaceState = Nothing
        Try
            reset = XLApplication.SetInterfaceState(g_ExcelApplication, "", True, True, True, True, True, False)
            SetVaryDefaults(p_NewSettings)
            With p_OldSettings
                ' The two settings are compared through their string forms; edits to steps or
                ' distribution type do not trigger the query.
                Dim minChanged As Boolean = (.FlexibleValueToString(.MinChange, False) <> .FlexibleValueToString(p_NewSettings.MinChange, False))
                Dim maxChanged As Boolean = (.FlexibleValueToString(.MaxChange, False) <> .FlexibleValueToString(p_NewSettings.MaxChange, False))
                If minChanged Or maxChanged Then
                    Dim needToUpdate As Boolean
                    ' Yes rewrites only the AutoVary functions, No rewrites every vary function,
                    ' and Cancel leaves the functions as they are, so needToUpdate stays False.
                    Select Case g_Context.DisplayAppYesNoCancelQuery(GetMessageString("ConfirmUpdateVaryFuncs"), DisplayAlertsOffQueryAction.UseDefault, Nothing)
                        Case DialogResult.Yes
                            needToUpdate = UpdateVaryArgs(p_NewSettings, VaryArgsUpdate.AutoVarysOnly,
                                                       p_SkipModelScan,
                                                       p_SkipSetVaryDefaults:=True)
                        Case DialogResult.No
                            needToUpdate = UpdateVaryArgs(p_NewSettings, VaryArgsUpdate.AllVarys, p_SkipModelScan,
                                                       p_SkipSetVaryDefaults:=True)
                    End Select
                    ' Cell colours are refreshed only when the Dtools update returned 0.
                    If needToUpdate Then _
                        g_ExcelInterface.ColorCellsManager.UpdateInterfaceForPreferenceChanges(True, False)
                End If
            End With
        Catch ex As Exception
            Throw
        Finally
            reset?.Restore(g_ExcelApplication, False)
        End Try
    End Sub

    'Helper function to get localized message boxes, alert, and confirms
    Private Shared Function GetMessageString _
        (p_PartialResourceKey As String, Optional p_SubstitutionArg0 As String = Nothing,
         Optional p_SubstitutionArg1 As String = Nothing,
         Optional p_SubstitutionArg2 As String = Nothing, Optional p_SubstitutionArg3 As String = Nothing) As String
        ' The key gets a class prefix; for example "NoOutputsFound" looks up
        ' "WhatIfAnalysisCommands_Message_NoOutputsFound" in the message category, with up to four
        ' substitution arguments.
        Return g_Context.ResourceString(LocalizedStringCategory.Message,
                                        "WhatIfAnalysisCommands_Message_" & p_PartialResourceKey, p_SubstitutionArg0,
                                        p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

#End Region

End Class
