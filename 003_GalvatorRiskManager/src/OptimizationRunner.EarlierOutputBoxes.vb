Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Simulation.Excel
Imports Galvator.Risk.Main

''' <summary> The minimum level of simulation required by Risk.Main </summary>
Friend Class OptimizationRunner
    Inherits SimRunner

    Public Sub New(ByVal p_SimulationSettings As SimulationSettings)
        MyBase.New(p_SimulationSettings)
    End Sub


#Region "Prepare for run"

    Protected Overrides Sub PrepareForRun()

        ' Set Excel's calc mode to manual in order to prevent any recalcs.
        m_OriginalExcelCalcMode = g_ExcelApplication.Calculation
        ' The calculation mode saved here is restored in CleanupRun2.
        g_ExcelApplication.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual

        'There could be output boxes which were added to the workbook prior 
        'to these optimization runs.  They need to be removed.
        g_RISKOptimizer.RemoveOutputBoxesFromPreviousOptimization()
        ' Open results windows are closed before the run.
        CloseAllSimulationResultsWindows()

    End Sub
#End Region

#Region "Perform the sim"
    Protected Overrides Sub PerformRun()

        Dim OptModeSignal As Integer

        ' The flag is set before setup starts, so cleanup still runs if either setup phase
        ' throws.
        m_NeedToCallRiskOptimizerCleanup = True
        g_RISKOptimizer.SetupOptimizationPhase1(m_MainOutputCell, OptModeSignal)
        ' Phase 1 returns the mode through the ByRef integer, which is then read as an
        ' OptimizationMode.
        m_OptimizationMode = CType(OptModeSignal, OptimizationMode)

        g_RISKOptimizer.SetupOptimizationPhase2()

        'Switch on/off screen updating
        Dim optRunScreenUpdating As Boolean = g_ExcelApplication.ScreenUpdating
        ' Screen updating is turned back on below only if it was on before. CleanupRun2 also
        ' turns it on whenever it is off, including after an exception.
        If g_ExcelApplication.ScreenUpdating = True Then g_ExcelApplication.ScreenUpdating = False

        g_Context.Telemetry.RecordEvent_Optimize_Run()

        Dim retVal As Integer = g_RISKOptimizer.RunOptimization(m_OptimizationReportsRequested,
                                                                m_UserSelectedToKeepBestSolution)

        'Switch back...
        If optRunScreenUpdating Then g_ExcelApplication.ScreenUpdating = True

        'If we are using the Esoasis solver and return value is zero it means that the user has chosen to cancel the solver.
        If (retVal = 0) Then
            'If user has requested that optimization reports should be generated at the end of a cancelled optimization
            'We'll still generate the reports
            If m_OptimizationReportsRequested Then
                ' Reports requested for a cancelled run are still produced.
                g_RISKOptimizer.GenerateReportsAfterOptimization = True
            End If
            ' Cancellation is signalled as an exception so it follows the base runner's
            ' exception and cleanup path.
            Throw New OperationCanceledException
        End If
    End Sub
#End Region

#Region "Display Results Results And Reports"

    Protected Overrides Sub DisplayResultsAndReports()

        ' Final results and automatic windows are created only in FindSolution mode. The
        ' report flag below is set in every mode.
        If m_OptimizationMode = OptimizationMode.FindSolution Then
            'Now that the optimization is finished, if the user chose to keep the best solution, select the main optimization
            '   Output cell
            If m_UserSelectedToKeepBestSolution = True Then
                'Select the main output of the optimization.  This is done so that, when the data at risk window is updated during
                ' UpdateResults, it displays the data for this cell.
                If (Not m_MainOutputCell Is Nothing) AndAlso (Not m_MainOutputCellSelected) Then
                    ' This is skipped when a live update already selected the cell.
                    XLRange.SetAsSelection(m_MainOutputCell)
                End If
            End If

            UpdateResults(True)
            CreateAutomaticResultWindows(False, m_OptimizationReportsRequested, False)
        End If

        If m_OptimizationReportsRequested Then
            g_RISKOptimizer.GenerateReportsAfterOptimization = True
        End If

    End Sub

#End Region

#Region "Exception handling"

    Protected Overrides Sub HandleRunException(ex As Exception)
        ' RISKOptimizerCleanup receives the exception message as its reason. Clearing the flag
        ' stops CleanupRun from calling it a second time.
        MyBase.HandleRunException(ex)
        'now call cleanup in RiskOpt to unhook watch cells before data is recalculated
        Dim sReason As String = ex.Message
        If m_NeedToCallRiskOptimizerCleanup Then
            g_RISKOptimizer.RISKOptimizerCleanup(sReason)
            m_NeedToCallRiskOptimizerCleanup = False
        End If
    End Sub

#End Region

#Region "Cleanup"
    Protected Overrides Sub CleanupRun()
        If m_NeedToCallRiskOptimizerCleanup Then
            ' On the normal path cleanup runs with an empty reason, once at most because of
            ' the flag.
            g_RISKOptimizer.RISKOptimizerCleanup("")
            m_NeedToCallRiskOptimizerCleanup = False
        End If
    End Sub

    Protected Overrides Sub CleanupRun2()
        ' This restores the mode captured in PrepareForRun.
        If (g_ExcelApplication.Calculation <> m_OriginalExcelCalcMode) Then
            g_ExcelApplication.Calculation = m_OriginalExcelCalcMode
        End If
        If (Not g_ExcelApplication.ScreenUpdating) Then
            g_ExcelApplication.ScreenUpdating = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Live windows are refreshed only when Excel is not minimized, live update is on, some
    ''' automatic display is chosen, the mode is FindSolution, and a main output cell exists.
    ''' </summary>
    Public Overrides Sub UpdateLiveWindows()
        'Work around for results not appearing when runtime limit is exceeded.
        'makes the results window available for viewing.
        If Not SimulationSettings.MinimizeExcel AndAlso SimulationSettings.LiveUpdate AndAlso SimulationSettings.AutomaticResultsDisplay <> AutomaticResultsDisplay.None AndAlso
                                             m_OptimizationMode = OptimizationMode.FindSolution AndAlso m_MainOutputCell IsNot Nothing Then
            ' A Static local in an instance method keeps one value per runner. Only its first
            ' qualifying tick selects the cell and opens windows.
            Static firstInTic As Boolean = True
            UpdateResults(False)
            If (firstInTic) Then
                firstInTic = False
                'Select the main output of the optimization.  This is done so that, when the data at risk window and summary is updated 
                'during UpdateResults, it displays the data for this cell.
                XLRange.SetAsSelection(m_MainOutputCell)
                m_MainOutputCellSelected = True
                CreateAutomaticResultWindows(True, False, True) 'add distibutions
            Else
                ' Later ticks only refresh the interface.
                g_ExcelInterface.Update()
            End If
        End If
    End Sub

#Region "Private And Protected methods"

    Protected Overrides ReadOnly Property GenericFailureMessage As String
        Get
            Return g_Context.ResourceString(LocalizedStringCategory.SimRunner, "SimRunner_Message_TheOptimizationFailed")
        End Get
    End Property

    Protected Overrides ReadOnly Property DontReprotectSheetsOnCleanup As Boolean
        Get
            Return False
        End Get
    End Property

#Region "UpdateResults"
    ' We have to refresh the simulation results
    Private Sub UpdateResults(p_OptimizationCompleted As Boolean)

        Dim runStatus As ResultsRunStatus
        If p_OptimizationCompleted Then
            runStatus = ResultsRunStatus.Complete
        Else
            runStatus = ResultsRunStatus.Partial
        End If

        ' The first call builds the results and records which item is the optimizer's main
        ' output. Later calls refresh the existing results for the next simulation.
        If (g_Context.SimulationResults Is Nothing) Then
            Dim XLRunResults As New RunResults(g_Context.NativeContext)
            g_Context.ChangeSimulationResults(New SimulationResults(g_Context, XLRunResults, runStatus, Nothing))
            If m_MainOutputCell IsNot Nothing Then
                Dim ref As Nullable(Of SimulatedResultReference) = g_Context.SimulationResults.SimulatedResultReferenceFromCell(m_MainOutputCell)
                If ref.HasValue Then
                    g_Context.SimulationResults.RISKOptimizerOutputIndex = ref.Value.ItemIndex
                End If
            End If
        Else
            g_Context.SimulationResults.RefreshForNewSimulationDuringOptimization()
        End If

        ' An index of -1 means no optimizer output is known. The snapshot is taken once and
        ' kept.
        If (g_Context.SimulationResults.RISKOptimizerOutputIndex <> -1) AndAlso (g_Context.SimulationResults.RISKOptimizerFirstSimulationDataSnapshot Is Nothing) Then
            Dim simResult As SimulatedResult = g_Context.SimulationResults.SimulatedResult(True, g_Context.SimulationResults.RISKOptimizerOutputIndex)

            Try
                ' A failure here is ignored so the run continues. The snapshot stays Nothing,
                ' so the next call tries again.
                g_Context.SimulationResults.RISKOptimizerFirstSimulationDataSnapshot = DT.Simulation.Excel.RiskOptimizer.MakeDataSnapshot(1, simResult.ExcelCell)
            Catch Ex As Exception
                'Currently, on old machines if you do not have enough space in your Temp folder MakeDataSnapshot could throw an exeption.
                'In this scenario we should not let the program print the message in the Results menu and let the simulation to continue as normal
                'Ideally, we should try/catch on the specific exception and not on inclusive as right now, but I haven't been able to find 
                'what exception is thrown when there isn't enough space , so for now this will be enough.
            End Try
        End If

        'If all the simulations completed, rather than user cancelling to find solution
        If (g_Context.SimulationResults.RunStatus = ResultsRunStatus.Partial) And p_OptimizationCompleted Then
            ' This is only marked complete when called with p_OptimizationCompleted and the
            ' results are still Partial, so it is not repeated.
            g_Context.SimulationResults.RunComplete(False)
        End If

    End Sub
#End Region

#End Region

End Class
