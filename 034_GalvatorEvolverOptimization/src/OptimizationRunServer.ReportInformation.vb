Imports Galvator.DT.XLUtil.XLRange
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main
Imports Galvator.DT.CoreUI
Imports Galvator.Evolver.Progress

Partial Public Class OptimizationRunServer
#Region " Private members "


#End Region 'Private variables

#Region " Public interface "

#Region " Events "

    Public Delegate Sub RequestUpdateOfSimulationResultsEventHandler(ByVal p_OptimizationCompleted As Boolean)

#End Region 'Events

#Region " UI communication "

    ' Stores report information in the optimization model results object 
    ' so it can be accessed when generating and reporting results...
    Public Sub StoreReportInformation()
        ' Every column below is appended to and never cleared here, so calling this twice for the
        ' same results duplicates the entries.
        With m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation

            .RandomNumberSeed = m_Context.OptRunInfo.OptimizationSeed
            .RandomNumberSeedIsAuto = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.RandomNumberSeedIsAuto

            .TargetCellNumberFormatter = m_Context.OptRunInfo.TargetCellNumberFormatter
            .TargetCellNumberFormat = m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize.NumberFormat
            .TargetCellValuesTreatedAsDates = m_Context.OptRunInfo.TargetCellValuesTreatedAsDates

            .RuntimeOptimizationEngine = m_Context.OptRunInfo.RuntimeEngine

            ' initialize adjustable cell value columns with original and best values for those 
            ' adjustable cells that have been enabled...
            Dim l_values() As Double = Nothing
            ' If the log read fails, the column stays empty and no longer lines up with the
            ' address and format columns built below.
            If OptUtilsGeneral.Log_GetAdjustableCellValuesForBestOriginalLast(m_Context, _
                    m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, _
                    OptimizerWhichSolution.Original, l_values) = True Then
                .AdjustableCellOriginalValCol.AddRange(l_values)
            End If

            ' Cleared so the second read starts from the same state as the first.
            l_values = Nothing
            If OptUtilsGeneral.Log_GetAdjustableCellValuesForBestOriginalLast(m_Context, _
                    m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, _
                    OptimizerWhichSolution.Best, l_values) = True Then
                .AdjustableCellBestValCol.AddRange(l_values)
            End If

            ' initialize adjustable cell addresses and number formats for reporting...
            Dim loopPositionCounter As Integer
            ' Column order follows group, then range, then cell. Disabled ranges are left out, so
            ' the columns hold only enabled cells.
            For Each acg As OptAdjustableCellGroup In m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups
                For Each acr As OptAdjustableCellRange In acg.AdjustableCellRanges
                    If acr.Enabled = True Then
                        For Each adjCell As Excel.Range In acr.AdjustableCells.Cells
                            loopPositionCounter = loopPositionCounter + 1

                            .AdjustableCellAddressStringsCol.Add(XLRange.GetWorkbookDequalifiedAddress(adjCell, _
                                m_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook, True, False, True))
                            .AdjustableCellNumberFormatCol.Add(adjCell.NumberFormat)
                        Next
                    End If
                Next
            Next

            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptimizerLP Then
                ' This is true only for the LP engine when the objective was not marked as
                ' non-linear. Each constraint's precision below depends on it.
                .OptimizedWithLinearProgramming = Not m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear
            Else
                .OptimizedWithLinearProgramming = False
            End If

            'Get the number of atomic constraints which
            'differ depending on whether the solution is first phase or 
            'the second phase. NOTE: The number of atomic constraints is
            'constant during the first phase of the solve but is an 
            'accumulated count during the second phase whereby any constraints
            'created during first phase of the solve will be accounted for
            '- especially in the case where there are constraints on the
            'optimization setup sheet.
            .AtomicConstraintHardCount = m_Context.OptRunInfo.AtomicConstraintHardCount
            .AtomicConstraintSoftCount = m_Context.OptRunInfo.AtomicConstraintSoftCount

            ' initialize atomic constraint properties...
            For objCtr As Integer = 0 To (m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)
                Dim ac As OptAtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(objCtr)

                ' description and definition...
                .AtomicConstraintDescriptions.Add(ac.AtomicDescription)
                .AtomicConstraintDefinitions.Add(ac.AtomicFormula)

                ' type...
                .AtomicConstraintTypes.Add(ac.ParentConstraint.ConstraintType)

                ' percent trials constraint satisfied...
                If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials > 0 Then
                    ' Reached only when NumTrials > 0. With zero trials nothing is added, so this
                    ' column ends up shorter than the other per-constraint columns. The value is a
                    ' fraction, e.g. 45 met out of 60 trials gives 0.75.
                    If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                        ' The Evolver count is looked up by list position (objCtr), so the order
                        ' of AtomicConstraintObjects decides which count each constraint gets.
                        .AtomicConstraintSatisfiedPercentTrials.Add( _
                            EvLib.EvConstraintGetRecalcsMetCount(m_Context, m_Context.OptRunInfo.PopHandle, objCtr) _
                            / m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials)
                    Else
                        .AtomicConstraintSatisfiedPercentTrials.Add( _
                            ac.NumberOfTrialsMet / m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials)
                    End If
                End If

                ' penalty function...
                If ac.ParentConstraint.ConstraintType = OptimizerConstraintType.Soft Then
                    .AtomicConstraintPenaltyFunctions.Add(ac.ParentConstraint.PenaltyFunctionFormula(True))
                Else
                    ' An entry is added even without a penalty so that index i stays the same
                    ' constraint in every per-constraint column.
                    .AtomicConstraintPenaltyFunctions.Add("") ' ...empty string esp. when constraint is a Pass-Fail type...
                End If

                ' precision...
                If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptimizerLP AndAlso _
                    (ac.TheFunction.OQ_DecidedToNotTreatAsLinear = False And _
                    m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.ThereAreGroupsOtherThanBudgetOrRecipe = False) Then
                    ' Reports the larger of the two ConstraintPrecision values. Only an LP run
                    ' with a linear constraint and only budget or recipe groups gets this; every
                    ' other case stores 0.
                    If ac.ConstraintPrecision(True, .OptimizedWithLinearProgramming) _
                        > ac.ConstraintPrecision(False, .OptimizedWithLinearProgramming) Then
                        .AtomicConstraintPrecision.Add(ac.ConstraintPrecision(True, .OptimizedWithLinearProgramming))
                    Else
                        .AtomicConstraintPrecision.Add(ac.ConstraintPrecision(False, .OptimizedWithLinearProgramming))
                    End If
                Else
                    .AtomicConstraintPrecision.Add(0)
                End If

                ' reported as number flag and number formatter...
                .AtomicConstraintReportedAsNumber.Add(ac.ReportedAsNumber)
                If ac.NumberFormatter Is Nothing Then
                    ' Nothing is stored rather than skipped, to keep this column index-aligned
                    ' with the others.
                    .AtomicConstraintNumberFormatters.Add(Nothing)
                Else
                    .AtomicConstraintNumberFormatters.Add(ac.NumberFormatter.Clone())
                End If
            Next

        End With
    End Sub

#End Region 'UI

#End Region

    Private Sub m_OptQuestServer_RequestUpdateOfSimulationResults(ByVal p_OptimizationCompleted As Boolean) Handles m_OptQuestServer.RequestUpdateOfSimulationResults
        ' Both servers raise the same event, so a subscriber cannot tell which engine asked for
        ' the update.
        RaiseEvent RequestUpdateOfSimulationResults(p_OptimizationCompleted)
    End Sub

    Private Sub m_EFServer_RequestUpdateOfSimulationResults(ByVal p_OptimizationCompleted As Boolean) Handles m_EFServer.RequestUpdateOfSimulationResults
        RaiseEvent RequestUpdateOfSimulationResults(p_OptimizationCompleted)
    End Sub

End Class
