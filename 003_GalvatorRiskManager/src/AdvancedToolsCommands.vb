' Launches three spreadsheet analyses (goal seek, stress and advanced sensitivity), each through
' an interactive wrapper that loads saved settings, shows a setup dialog in a loop, and calls a
' non-interactive runner that can also be called directly. Each runner refuses to start while its
' own shared field is set, builds the analysis object, runs ValidateAndPrepare and then
' PerformAnalysis, and always clears the field and restores sheet protection in its Finally. While
' an analysis runs, it raises events that are handled here to add outputs, start or stop
' simulations and refresh the Excel interface. StartSimulation keeps the between-simulations
' action in a shared field for BetweenSimulationCallback to invoke, and clears it when the
' simulation returns. Calculation mode, recalc behavior and interface state are saved before a run
' and put back afterwards.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main


''' <summary>
''' All members are Shared, so the class is used without instances and its state lives in the shared
''' fields below.
''' </summary>
Public Class AdvancedToolsCommands

#Region "Singleton instances of long-running analyses"

    ' Why singletons?  (1) Progress windows that are running in parallel with the analysis need to
    ' report status to the currently-running analysis.  (2) Only one analysis may be run at a time.

    Private Shared WithEvents s_GoalSeekAnalysis As GoalSeekAnalysis = Nothing
    ''' <summary>
    ''' Each field is set only from construction of its analysis until the Finally of its runner.
    ''' Because the fields are WithEvents, assigning an instance connects the Handles clauses below
    ''' to it, and assigning Nothing disconnects them.
    ''' </summary>
    Private Shared WithEvents s_AdvSensAnalysis As AdvSensitivityAnalysis = Nothing
    Private Shared WithEvents s_StressAnalysis As StressAnalysis = Nothing

#End Region

#Region "Goal-seek analysis"

    ''' <summary>
    ''' Unlike the stress and sensitivity wrappers, this one switches to manual calculation around
    ''' saving as well as running. It ends after one pass unless saving or validation fails.
    ''' </summary>
    Public Shared Sub RunGoalSeekAnalysisInteractively()
        ' Initialize settings using last-used values
        Dim l_NeedsRerun As Boolean
        ' l_NeedsRerun is read only by the date default below; when it is True, the stored goal
        ' value is kept.
        Dim l_Settings As New GoalSeekAnalysisSetup(g_Context, g_ExcelApplication.ActiveWorkbook, l_NeedsRerun)

        ' Set default values for a new analysis
        If l_Settings.GoalCell Is Nothing Then
            Try
                ' Any exception from reading ActiveCell is swallowed, which leaves GoalCell as
                ' Nothing.
                l_Settings.GoalCell = g_ExcelApplication.ActiveCell
            Catch l_Exception As Exception
                ' Ignore problems setting the default range
            End Try
        End If
        ' For a date-typed goal cell and one of the listed statistics, the goal defaults to
        ' today's serial with the time of day floored away, so 45000.75 becomes 45000. Other
        ' statistics keep their existing goal value.
        If Not l_NeedsRerun AndAlso (l_Settings.GoalCell IsNot Nothing) AndAlso XLRange.IsDateType(l_Settings.GoalCell) Then
            Select Case l_Settings.GoalStatistic
                Case DistributionStatistic.Mean, DistributionStatistic.Minimum, DistributionStatistic.Maximum, DistributionStatistic.SimError, DistributionStatistic.Median, _
                    DistributionStatistic.Mode
                    Dim l_CurrentDateSerial As Double
                    ' The goal value is changed only if both the conversion and the validity check
                    ' succeed.
                    If DateUtil.TryConvertToOADate(DateTime.Now, l_CurrentDateSerial) AndAlso DateUtil.IsValidDateSerial(l_CurrentDateSerial) Then
                        l_Settings.GoalValue = Math.Floor(l_CurrentDateSerial)
                    End If
            End Select
        End If

        ' Display the setup dialog
        Dim l_SaveSettings As Boolean = False
        Dim l_RunAnalysis As Boolean = False
        ' The dialog is shown again only through Continue Do. That happens when a save fails and
        ' no run was requested, or when the run did not pass validation. Cancelling (neither flag
        ' set) exits, and so does reaching Exit Do after one pass.
        Do
            GoalSeekDialogController.Display(l_Settings, l_SaveSettings, l_RunAnalysis)
            If (Not l_SaveSettings) AndAlso (Not l_RunAnalysis) Then Exit Do

            ' Set to manual calculation while we run the analysis
            Dim l_CalculationMode As Excel.XlCalculation = g_ExcelApplication.Calculation
            ' Manual mode is set, and later restored, only when the mode was not already manual,
            ' so a workbook that was already manual stays manual.
            If l_CalculationMode <> Excel.XlCalculation.xlCalculationManual Then g_ExcelApplication.Calculation = Excel.XlCalculation.xlCalculationManual
            Try
                ' Save settings if requested
                If l_SaveSettings Then
                    Try
                        l_Settings.SaveSettings(g_ExcelApplication.ActiveWorkbook)
                    Catch l_PalEx As PalDisplayableException
                        g_Context.DisplayAppMessage(l_PalEx.Message)
                        ' If saving fails but a run was also requested, execution falls through
                        ' and the run still happens.
                        If Not l_RunAnalysis Then Continue Do
                    End Try
                End If

                ' Run analysis if requested
                If l_RunAnalysis Then
                    Dim l_ValidationsPassed As Boolean = False
                    Try
                        ' RunGoalSeekAnalysis sees manual mode as the current mode, so its own
                        ' Finally leaves the mode alone. The original mode is restored by the
                        ' Finally here.
                        RunGoalSeekAnalysis(l_Settings, False, l_ValidationsPassed)
                    Catch l_PalEx As PalDisplayableException
                        g_Context.DisplayAppMessage(l_PalEx.Message)
                    Catch l_Ex As Exception
                        g_Context.DisplayAppException(l_Ex, g_Context.ResourceString(LocalizedStringCategory.GoalSeekAnalysis, _
                            "GoalSeekAnalysis_Message_UnableToRunGoalSeekAnalysis"))
                    End Try
                    ' An exception thrown before validation passes leaves l_ValidationsPassed
                    ' False and reopens the dialog. An exception thrown during PerformAnalysis
                    ' leaves it True, so the loop ends.
                    If Not l_ValidationsPassed Then Continue Do
                End If
            Finally
                If l_CalculationMode <> Excel.XlCalculation.xlCalculationManual Then g_ExcelApplication.Calculation = l_CalculationMode
            End Try

            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Both ByRef results are reset first, so they read False after any early exit or exception.
    ''' </summary>
    Public Shared Sub RunGoalSeekAnalysis(p_Settings As GoalSeekAnalysisSetup, p_CalledFromXDK As Boolean, Optional ByRef p_ValidationsPassed As Boolean = False, Optional ByRef p_GoalReached As Boolean = False)
        p_ValidationsPassed = False
        p_GoalReached = False

        ' The guard is checked before the Try, so its exception never reaches the Finally that
        ' would clear the field of the analysis already running.
        If s_GoalSeekAnalysis IsNot Nothing Then Throw New Exception(g_Context.ResourceString(LocalizedStringCategory.GoalSeekAnalysis, _
                                                                                          "GoalSeekAnalysis_Message_GoalSeekAnalysisIsAlreadyRunning"))

        ' Set to manual calculation while we run the analysis
        Dim l_CalculationMode As Excel.XlCalculation = g_ExcelApplication.Calculation
        If l_CalculationMode <> Excel.XlCalculation.xlCalculationManual Then g_ExcelApplication.Calculation = Excel.XlCalculation.xlCalculationManual
        Try
            ' Perform validation and set up the analysis
            s_GoalSeekAnalysis = New GoalSeekAnalysis(g_Context, p_Settings, p_CalledFromXDK)
            ' When validation fails, Exit Try jumps to the Finally with both results still False.
            If Not s_GoalSeekAnalysis.ValidateAndPrepare() Then Exit Try

            ' Record if successful
            p_ValidationsPassed = True
            If Not p_CalledFromXDK Then
                g_Context.Telemetry.RecordEvent_GoalSeek_Run()
            End If

            ' Run the analysis
            p_GoalReached = s_GoalSeekAnalysis.PerformAnalysis()
        Finally
            ' The Finally runs on success, on failed validation and on exceptions, so the
            ' single-run guard is always released.
            s_GoalSeekAnalysis = Nothing

            ' Restore protection, if necessary, in case this analysis unprotected a sheet
            g_Context.ProtectedSheetManager.RestoreSheetProtection(False)

            ' Restore back the current calculation mode that was saved at the beginning of this function
            If l_CalculationMode <> Excel.XlCalculation.xlCalculationManual Then g_ExcelApplication.Calculation = l_CalculationMode
        End Try
    End Sub

#End Region

#Region "Advanced sensitivity analysis (full-on)"

    ''' <summary>
    ''' This wrapper does not change the calculation mode. Instead it sets the recalc behavior to
    ''' DoNotInterfere and applies an interface state, and it keeps showing the dialog until the
    ''' loop exits.
    ''' </summary>
    Public Shared Sub RunStressAnalysisInteractively()
        ' Initialize settings using last-used values
        Dim l_NeedsRerun As Boolean
        Dim l_Settings As New StressAnalysisSetup(g_Context, g_ExcelApplication.ActiveWorkbook, l_NeedsRerun)

        Dim l_SavedInterfaceState As InterfaceState = Nothing
        Dim l_OldStdRecalcBehavior As StandardRecalcBehavior = g_Context.SimulationSettings.StdRecalcBehavior
        Try
            ' The same condition guards the restore in the Finally, so a setting that was already
            ' DoNotInterfere is never touched.
            If l_OldStdRecalcBehavior <> StandardRecalcBehavior.DoNotInterfere Then
                g_Context.SimulationSettings.StdRecalcBehavior = StandardRecalcBehavior.DoNotInterfere
                g_ExcelInterface.Update(False)
            End If
            ' The saved state is assigned inside the Try, so the Nothing check in the Finally
            ' covers exceptions raised before this line.
            l_SavedInterfaceState = XLApplication.SetInterfaceState(g_Context.ExcelApplication, String.Empty, False, False, True, True, False, False)

            ' Ensure settings don't contain any invalid input definitions
            Dim l_InvalidInputs As Boolean = False
            ' Invalid saved inputs are only reported; the dialog is still shown.
            l_Settings.UpdateListOfInputsInCells(l_InvalidInputs)
            If l_InvalidInputs Then
                g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.StressAnalysis, "StressAnalysis_Message_InvalidInputsInSavedSettings"))
            End If

            ' Set defaults for a new analysis
            If l_Settings.CellToMonitor Is Nothing Then
                Try
                    l_Settings.CellToMonitor = g_ExcelApplication.ActiveCell
                Catch l_Ex As Exception
                    ' Ignore problems setting the default range
                End Try
            End If

            ' Display the setup dialog
            Dim l_SaveSettings As Boolean = False
            Dim l_RunAnalysis As Boolean = False
            Do
                StressAnalysisDialogController.Display(l_Settings, l_SaveSettings, l_RunAnalysis)

                ' Save settings if requested
                If l_SaveSettings Then
                    Try
                        l_Settings.SaveSettings(g_ExcelApplication.ActiveWorkbook)
                    Catch l_PalEx As PalDisplayableException
                        g_Context.DisplayAppMessage(l_PalEx.Message)
                        If Not l_RunAnalysis Then Continue Do
                    End Try
                End If

                ' Run analysis if requested
                If Not l_RunAnalysis Then Exit Do
                Dim l_CancelInParentDialog As Boolean = False
                Try
                    ' The third parameter of RunStressAnalysis is p_ValidationsPassed. As a
                    ' result, l_CancelInParentDialog becomes True once validation succeeds and the
                    ' loop exits; a failed validation, or an exception before it passes, returns
                    ' to the dialog.
                    RunStressAnalysis(l_Settings, False, l_CancelInParentDialog)
                Catch l_PalEx As PalDisplayableException
                    g_Context.DisplayAppMessage(l_PalEx.Message)
                Catch l_Ex As Exception
                    g_Context.DisplayAppException(l_Ex, g_Context.ResourceString(LocalizedStringCategory.StressAnalysis, _
                       "StressAnalysis_Message_UnableToRunAdvSensitivityAnalysis"))
                End Try
                If l_CancelInParentDialog Then Exit Do
            Loop
        Finally
            If l_OldStdRecalcBehavior <> StandardRecalcBehavior.DoNotInterfere Then
                g_Context.SimulationSettings.StdRecalcBehavior = l_OldStdRecalcBehavior
                g_ExcelInterface.Update(False)
            End If
            ' The interface state is restored last, after the recalc behavior has been reset.
            If Not (l_SavedInterfaceState Is Nothing) Then l_SavedInterfaceState.Restore(g_Context.ExcelApplication)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike RunGoalSeekAnalysis, this runner leaves the calculation mode unchanged. It tells
    ''' ValidateAndPrepare whether it is being run interactively through Not p_CalledFromXDK, and it
    ''' calls CleanUp on the analysis.
    ''' </summary>
    Public Shared Sub RunStressAnalysis(p_Settings As StressAnalysisSetup, p_CalledFromXDK As Boolean, Optional ByRef p_ValidationsPassed As Boolean = False)
        p_ValidationsPassed = False

        ' The guard is checked before the Try, so a rejected call cannot clear or clean up the
        ' running instance.
        If s_StressAnalysis IsNot Nothing Then Throw New Exception("Stress Analysis is already running.")
        Try
            s_StressAnalysis = New StressAnalysis(g_Context, p_Settings, p_CalledFromXDK)
            If Not s_StressAnalysis.ValidateAndPrepare(Not p_CalledFromXDK) Then Exit Try

            ' Record if successful
            p_ValidationsPassed = True
            If Not p_CalledFromXDK Then
                g_Context.Telemetry.RecordEvent_AdvancedSensitivity_Run()
            End If

            ' Run the analysis
            s_StressAnalysis.PerformAnalysis()
        Finally
            ' CleanUp runs whenever the constructor succeeded, including after failed validation.
            ' If the constructor threw, the field is still Nothing and CleanUp is skipped.
            If s_StressAnalysis IsNot Nothing Then s_StressAnalysis.CleanUp()
            s_StressAnalysis = Nothing
            g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
        End Try
    End Sub
#End Region

#Region "Advanced sensitivity analysis (basic)"

    ''' <summary>
    ''' This wrapper mirrors RunStressAnalysisInteractively, but it also clears the alternate names
    ''' of the inputs before the dialog opens.
    ''' </summary>
    Public Shared Sub RunAdvSensitivityAnalysisInteractively()
        ' Initialize settings using last-used values
        Dim l_NeedsRerun As Boolean
        Dim l_Settings As New AdvSensitivityAnalysisSetup(g_Context, g_ExcelApplication.ActiveWorkbook, l_NeedsRerun)

        Dim l_SavedInterfaceState As InterfaceState = Nothing
        Dim l_OldStdRecalcBehavior As StandardRecalcBehavior = g_Context.SimulationSettings.StdRecalcBehavior
        Try
            If l_OldStdRecalcBehavior <> StandardRecalcBehavior.DoNotInterfere Then
                g_Context.SimulationSettings.StdRecalcBehavior = StandardRecalcBehavior.DoNotInterfere
                g_ExcelInterface.Update(False)
            End If
            l_SavedInterfaceState = XLApplication.SetInterfaceState(g_Context.ExcelApplication, String.Empty, False, False, True, True, False, False)

            ' Ensure settings don't contain any invalid input definitions
            Dim l_InvalidInputs As Boolean = False
            l_Settings.UpdateListOfInputsInCells(l_InvalidInputs)
            If l_InvalidInputs Then
                g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.AdvSensitivityAnalysis, "AdvSensitivityAnalysis_Message_InvalidInputsInSavedSettings"))
            End If

            ' Set defaults for a new analysis
            If l_Settings.CellToMonitor Is Nothing Then
                Try
                    l_Settings.CellToMonitor = g_ExcelApplication.ActiveCell
                Catch l_Ex As Exception
                    ' Ignore problems setting the default range
                End Try
            End If
            ' Every single input in every group starts the dialog with AlternateName set to
            ' Nothing, whatever was loaded from the saved settings.
            For Each l_InputGroup As AdvSensitivityAnalysisSetup.InputGroup In l_Settings.Inputs
                For Each l_Input As AdvSensitivityAnalysisSetup.AnalysisInput In l_InputGroup.SingleInputs
                    l_Input.AlternateName = Nothing
                Next
            Next

            ' Display the setup dialog
            Dim l_SaveSettings As Boolean = False
            Dim l_RunAnalysis As Boolean = False
            Do
                AdvancedSensitivityAnalysisDialogController.Display(l_Settings, l_SaveSettings, l_RunAnalysis)

                ' Save settings if requested
                If l_SaveSettings Then
                    Try
                        l_Settings.SaveSettings(g_ExcelApplication.ActiveWorkbook)
                    Catch l_PalEx As PalDisplayableException
                        g_Context.DisplayAppMessage(l_PalEx.Message)
                        If Not l_RunAnalysis Then Continue Do
                    End Try
                End If

                ' Run analysis if requested
                If Not l_RunAnalysis Then Exit Do

                Dim l_CancelInParentDialog As Boolean = False
                Try
                    ' As in the stress loop, the third argument binds to p_ValidationsPassed, so
                    ' passing validation ends the loop.
                    RunAdvSensitivityAnalysis(l_Settings, False, l_CancelInParentDialog)
                Catch l_PalEx As PalDisplayableException
                    g_Context.DisplayAppMessage(l_PalEx.Message)
                Catch l_Ex As Exception
                    g_Context.DisplayAppException(l_Ex, g_Context.ResourceString(LocalizedStringCategory.AdvSensitivityAnalysis, _
                        "AdvSensitivityAnalysis_Message_UnableToRunAdvSensitivityAnalysis"))
                End Try
                If l_CancelInParentDialog Then Exit Do
            Loop
        Finally
            If l_OldStdRecalcBehavior <> StandardRecalcBehavior.DoNotInterfere Then
                g_Context.SimulationSettings.StdRecalcBehavior = l_OldStdRecalcBehavior
                g_ExcelInterface.Update(False)
            End If
            If Not (l_SavedInterfaceState Is Nothing) Then l_SavedInterfaceState.Restore(g_Context.ExcelApplication)
        End Try
    End Sub

    ''' <summary>
    ''' This runner mirrors RunStressAnalysis, including recording the same AdvancedSensitivity_Run
    ''' telemetry event.
    ''' </summary>
    Public Shared Sub RunAdvSensitivityAnalysis(p_Settings As AdvSensitivityAnalysisSetup, p_CalledFromXDK As Boolean, Optional ByRef p_ValidationsPassed As Boolean = False)
        p_ValidationsPassed = False

        If s_AdvSensAnalysis IsNot Nothing Then Throw New Exception("Advanced Sensitivity Analysis is already running.")
        Try
            s_AdvSensAnalysis = New AdvSensitivityAnalysis(g_Context, p_Settings, p_CalledFromXDK)
            If Not s_AdvSensAnalysis.ValidateAndPrepare(Not p_CalledFromXDK) Then Exit Try

            ' Record if successful
            p_ValidationsPassed = True
            If Not p_CalledFromXDK Then
                g_Context.Telemetry.RecordEvent_AdvancedSensitivity_Run()
            End If

            ' Run the analysis
            s_AdvSensAnalysis.PerformAnalysis()
        Finally
            If s_AdvSensAnalysis IsNot Nothing Then s_AdvSensAnalysis.CleanUp()
            s_AdvSensAnalysis = Nothing
            g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
        End Try
    End Sub

#End Region

#Region "Running advanced-tools analyses"

    ''' <summary>
    ''' One handler serves all three analyses. Any failure is rethrown as a PalDisplayableException
    ''' whose key is built from the source type but always looked up in the GoalSeekAnalysis
    ''' category; for a StressAnalysis source, for example, the key is
    ''' "StressAnalysis_Message_CouldntAddOutput".
    ''' </summary>
    Private Shared Sub AddOutput(p_Source As Object, p_Cell As Excel.Range) Handles s_AdvSensAnalysis.AddOutput, s_GoalSeekAnalysis.AddOutput, s_StressAnalysis.AddOutput
        Try
            ' Add a new output for this cell
            Dim l_RiskOutputDefinition As New RiskOutputDefinition(g_Context, p_Cell, False)
            ' The color-cells update runs after the output has been added to the cell.
            FunctionUtilities.AddRiskOutputToCell(g_Context, l_RiskOutputDefinition)

            ' Add the output to the Color Cells cells set if color cells is enabled
            g_ExcelInterface.ColorCellsManager.HandleWorksheetChange(p_Cell)
        Catch l_Ex As Exception
            ' ResourcePrefix is evaluated inside the Catch, so an unknown source type raises its
            ' ArgumentOutOfRangeException instead of the displayable one.
            Throw New PalDisplayableException(g_Context.ResourceString(LocalizedStringCategory.GoalSeekAnalysis, ResourcePrefix(p_Source) & "_Message_CouldntAddOutput"))
        End Try
    End Sub

    ''' <summary>
    ''' Handles the StartSimulation event of all three analyses. It maps the caller's type to a
    ''' name, passes the names and sample collector to StartAdvancedToolsSimulation, and returns the
    ''' completion status through the ByRef parameter.
    ''' </summary>
    Private Shared Sub StartSimulation(p_EventCaller As Object, p_NumSimulations As Integer, p_SimulationNames() As String, _
                                       p_CollectSamples As CollectDistributionSamples, p_ActionBetweenSimulations As Action, _
                                       Optional ByRef p_CompletionStatus As SimulationCompletionStatus = Nothing) _
        Handles s_GoalSeekAnalysis.StartSimulation, s_AdvSensAnalysis.StartSimulation, s_StressAnalysis.StartSimulation
        ' Don't allow nesting of calls to this function
        If s_ActionBetweenSimulations IsNot Nothing Then Throw New PalDisplayableException("Advanced simulation already running")
        ' A non-Nothing action marks a simulation in progress. The check sits before the Try, so a
        ' rejected nested call does not clear the outer call's action.
        s_ActionBetweenSimulations = p_ActionBetweenSimulations
        Try
            Dim l_EventCallerName As String = Nothing
            If Not (p_EventCaller Is Nothing) Then
                ' A caller of Nothing leaves the name as Nothing. Any other unlisted type throws,
                ' and because that happens inside the Try, the stored action is still cleared.
                Select Case p_EventCaller.GetType
                    Case GetType(GoalSeekAnalysis)
                        l_EventCallerName = "GoalSeek"
                    Case GetType(AdvSensitivityAnalysis)
                        l_EventCallerName = "AdvSensitivity"
                    Case GetType(StressAnalysis)
                        l_EventCallerName = "Stress"
                    Case Else
                        Throw New ArgumentException("Invalid event caller type", "p_EventCaller")
                End Select
            End If
            ' The callback macro name is passed only when an action was supplied; otherwise an
            ' empty string is passed.
            p_CompletionStatus = g_Simulation.StartAdvancedToolsSimulation(p_SimulationNames, p_CollectSamples, _
                                                                           If(s_ActionBetweenSimulations Is Nothing, String.Empty, "Risk.xlam!RiskCallback_AdvToolsBetweenSimulations"), _
                                                                           l_EventCallerName)
        Finally
            ' Once the action is cleared, BetweenSimulationCallback returns False until the next
            ' StartSimulation call.
            s_ActionBetweenSimulations = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Holds the action supplied to the current StartSimulation call, and Nothing at all other
    ''' times.
    ''' </summary>
    Private Shared s_ActionBetweenSimulations As Action

    ''' <summary>
    ''' Returns False when no action is stored; otherwise it runs the action synchronously and
    ''' returns True.
    ''' </summary>
    Friend Shared Function BetweenSimulationCallback() As Boolean
        If s_ActionBetweenSimulations Is Nothing Then Return False
        s_ActionBetweenSimulations()
        Return True
    End Function

    ''' <summary>
    ''' Only the goal-seek analysis has its BreakSimulation event handled. The arguments are passed
    ''' to RskLib exactly as written.
    ''' </summary>
    Private Shared Sub BreakSimulation() Handles s_GoalSeekAnalysis.BreakSimulation
        RskLib.RSK4_StopSimulation(g_Context.HVars, 1, 1)
    End Sub

    ''' <summary>
    ''' Maps the analysis type to its resource-key prefix; any other type, including Nothing,
    ''' throws.
    ''' </summary>
    Private Shared Function ResourcePrefix(p_Source As Object) As String
        If TypeOf p_Source Is GoalSeekAnalysis Then
            Return "GoalSeekAnalysis"
        ElseIf TypeOf p_Source Is AdvSensitivityAnalysis Then
            Return "AdvSensitivityAnalysis"
        ElseIf TypeOf p_Source Is StressAnalysis Then
            Return "StressAnalysis"
        Else
            Throw New ArgumentOutOfRangeException("p_Source")
        End If
    End Function

#End Region

#Region "Excel updates"

    ''' <summary>
    ''' Handles this event only for the sensitivity and stress analyses. The call is skipped when
    ''' g_ExcelInterface is Nothing.
    ''' </summary>
    Private Shared Sub UpdateExcelInterface(Optional p_UpdateOpenWindows As Boolean = True, Optional p_IncludeAsyncRibbonRefresh As Boolean = True, Optional p_DoNotRecalculateExcel As Boolean = False) _
        Handles s_AdvSensAnalysis.UpdateExcelInterface, s_StressAnalysis.UpdateExcelInterface

        If Not (g_ExcelInterface Is Nothing) Then g_ExcelInterface.Update(p_UpdateOpenWindows, p_IncludeAsyncRibbonRefresh, p_DoNotRecalculateExcel)
    End Sub

#End Region

    ''' <summary>
    ''' Clears workbook-level information for advanced tools settings-save with the specified workbook.
    ''' </summary>
    Public Shared Sub ClearWorkbookInformation(p_Workbook As Excel.Workbook)
        ' Clears the saved settings of all three analyses for the workbook, in a fixed order.
        GoalSeekAnalysisSetup.ClearWorkbookInformation(p_Workbook)
        AdvSensitivityAnalysisSetup.ClearWorkbookInformation(p_Workbook)
        StressAnalysisSetup.ClearWorkbookInformation(p_Workbook)
    End Sub

End Class
