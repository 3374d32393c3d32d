Option Explicit On

Imports Microsoft.VisualBasic.CompilerServices
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Progress
Imports Galvator.DT.Graphing
Imports XL = Microsoft.Office.Interop.Excel

Partial Public Class OptimizationRunServer
#Region "Private variables"
#End Region 'Private variables

#Region "Public Methods"

#Region "SimulationReport Support"

    ''' <summary>
    ''' Copies run settings, adjustable cell values and per-constraint statistics into the current
    ''' model's report information, then saves target output graphs.
    ''' </summary>
    Public Sub StoreReportInformation()
        '---------------------------------------------------------------------------
        ' Store all the run parameters and solution values we'll need in the report.
        '---------------------------------------------------------------------------
        Dim Rpt As OptReportInformation
        Dim AtomicConstraint As OptAtomicConstraint
        Dim i As Integer
        Dim NumberSatisfied As Double

        ' Rpt refers to the current model's report information, so everything below is written
        ' into the model's results.
        Rpt = m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation

        '------------
        ' Simulation 
        '------------
        Rpt.Simulation_NumIterations = m_Context.SimulationSettings.NumIterations
        Rpt.Simulation_SamplingType = m_Context.SimulationSettings.SamplingType
        Rpt.Simulation_RandomNumberGenerator = m_Context.SimulationSettings.RandomNumberGenerator
        Rpt.Simulation_RandomSeedChangesForMultipleSimulations = m_Context.SimulationSettings.RandomSeedChangesForMultipleSimulations

        Rpt.Simulation_MacroBeforeSimulationEnabled = m_Context.SimulationSettings.MacroBeforeSimulationEnabled
        Rpt.Simulation_MacroBeforeSimulation = m_Context.SimulationSettings.MacroBeforeSimulation

        Rpt.Simulation_MacroBeforeRecalculationEnabled = m_Context.SimulationSettings.MacroBeforeRecalculationEnabled
        Rpt.Simulation_MacroBeforeRecalculation = m_Context.SimulationSettings.MacroBeforeRecalculation

        Rpt.Simulation_MacroAfterRecalculationEnabled = m_Context.SimulationSettings.MacroAfterRecalculationEnabled
        Rpt.Simulation_MacroAfterRecalculation = m_Context.SimulationSettings.MacroAfterRecalculation

        Rpt.Simulation_MacroAfterSimulationEnabled = m_Context.SimulationSettings.MacroAfterSimulationEnabled
        Rpt.Simulation_MacroAfterSimulation = m_Context.SimulationSettings.MacroAfterSimulation

        Rpt.RandomNumberSeed = m_Context.OptRunInfo.OptimizationSeed
        ' A SimulationSettings.RandomSeed of -1 marks the seed as automatic, while
        ' RandomNumberSeed records the seed this optimization actually used.
        Rpt.RandomNumberSeedIsAuto = (m_Context.SimulationSettings.RandomSeed = -1)
        '---------------------------
        ' Target cell number format
        '---------------------------
        Rpt.TargetCellNumberFormatter = m_Context.OptRunInfo.TargetCellNumberFormatter
        Rpt.TargetCellNumberFormat = CStr(CType(m_Context.OptRunInfo.CurrentOptModel, OptModel).Goal.CellToOptimize.NumberFormat)


        '----------------------------------------------------
        ' target values could have been auto-detected as date
        '----------------------------------------------------
        Rpt.TargetCellValuesTreatedAsDates = m_Context.OptRunInfo.TargetCellValuesTreatedAsDates

        '--------------------
        ' Engine that was used
        '--------------------
        Rpt.RuntimeOptimizationEngine = m_Context.OptRunInfo.RuntimeEngine


        Dim originalValues As Double()
        originalValues = Nothing
        ' Original values are added only when the log read succeeds; otherwise the collection is
        ' left unchanged.
        If OptUtilsGeneral.Log_GetAdjustableCellValuesForBestOriginalLast(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, OptimizerWhichSolution.Original, originalValues) Then
            Rpt.AdjustableCellOriginalValCol.AddRange(originalValues)
        End If
        Dim bestValues As Double()
        bestValues = Nothing
        If OptUtilsGeneral.Log_GetAdjustableCellValuesForBestOriginalLast(m_Context, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, OptimizerWhichSolution.Best, bestValues) Then
            Rpt.AdjustableCellBestValCol.AddRange(bestValues)
        End If

        Dim TotalNumCells As Integer
        TotalNumCells = 0
        For Each vGroup As OptAdjustableCellGroup In CType(m_Context.OptRunInfo.CurrentOptModel, OptModel).AdjustableCellGroups
            For Each vRange As OptAdjustableCellRange In vGroup.AdjustableCellRanges
                ' Disabled ranges are skipped, so addresses and formats cover only enabled cells,
                ' in group, range, then cell order.
                If Not vRange.Enabled Then Continue For
                Dim xlCell As XL.Range
                For Each xlCell In vRange.AdjustableCells.Cells
                    TotalNumCells += 1
                    Rpt.AdjustableCellAddressStringsCol.Add(XLRange.GetWorkbookDequalifiedAddress(xlCell, CType(m_Context.OptRunInfo.ModelInWorkbook, OptModel).ExcelWorkbook, True, False, True))
                    Rpt.AdjustableCellNumberFormatCol.Add(CStr(xlCell.NumberFormat))
                Next xlCell
            Next vRange
        Next vGroup

        Rpt.AtomicConstraintHardCount = m_Context.OptRunInfo.AtomicConstraintHardCount
        Rpt.AtomicConstraintSoftCount = m_Context.OptRunInfo.AtomicConstraintSoftCount

        'Instead of looping through the constraint collection, we loop through the OptRunInfo flattened collection
        '  because it is sorted into Hard, then Soft, then precedence order, which makes sense for a report
        For i = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            AtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(i)

            Rpt.AtomicConstraintDescriptions.Add(AtomicConstraint.AtomicDescription)
            Rpt.AtomicConstraintDefinitions.Add(AtomicConstraint.AtomicFormula)
            Rpt.AtomicConstraintTypes.Add(AtomicConstraint.ParentConstraint.ConstraintType)
            Rpt.AtomicConstraintEvalTimes.Add(AtomicConstraint.RuntimeEvaluationTime)

            ' Satisfied fractions are only added when trials ran, which avoids dividing by zero;
            ' with no trials this list stays empty and shorter than the other per-constraint
            ' lists.
            If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials > 0 Then
                If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                    'Engine populated it
                    NumberSatisfied = Galvator.DT.Core.EvLib.EvConstraintGetRecalcsMetCount(m_Context, m_Context.OptRunInfo.PopHandle, i)
                    ' This stores a fraction, not a percent: 37 met out of 50 trials gives 0.74.
                    Rpt.AtomicConstraintSatisfiedPercentTrials.Add(NumberSatisfied / m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials)
                Else 'ES *or* OptQuest
                    Rpt.AtomicConstraintSatisfiedPercentTrials.Add(AtomicConstraint.NumberOfTrialsMet / m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials)
                End If
            End If

            If AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Soft Then
                Rpt.AtomicConstraintPenaltyFunctions.Add(AtomicConstraint.ParentConstraint.PenaltyFunctionFormula(True))
            Else
                ' An empty string keeps this list index-aligned with the other per-constraint
                ' lists.
                Rpt.AtomicConstraintPenaltyFunctions.Add("")
            End If

            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then 'OptQuestCC or AdvOQ
                'This really only applies to OQ-based engine:
                ' Because ES does finite difference it always calcs a constraint both at x and x+ (for the case where the func evals at x+ first)
                ' OQ, however, skips func evals at x+ if it detects the func evaluates to 0 for adjustables let equal to 0.  If it evals to 0 at x, then it marks
                ' the constraint as met with 100% certainty and never treats it like it evals to anything other than 0.
                If Not AtomicConstraint.TheFunction.OQ_DecidedToNotTreatAsLinear And Not CType(m_Context.OptRunInfo.CurrentOptModel, OptModel).AdjustableCellGroups.ThereAreGroupsOtherThanBudgetOrRecipe() Then
                    'original version- AtomicConstraint.ConstraintPrecision is set in the injector
                    If AtomicConstraint.ConstraintPrecision(True, False) > AtomicConstraint.ConstraintPrecision(False, False) Then
                        Rpt.AtomicConstraintPrecision.Add(AtomicConstraint.ConstraintPrecision(True, False))
                    Else
                        Rpt.AtomicConstraintPrecision.Add(AtomicConstraint.ConstraintPrecision(False, False))
                    End If
                Else
                    'If there's a nonlinear group other than budget or recipe we're treating ALL ATOMICS as nonlinear, doesn't have anything 
                    ' to do with if this specific atomic is linear or non linear
                    Rpt.AtomicConstraintPrecision.Add(0)
                End If

            Else 'ES/OL
                ' Engines other than OptQuest always report a precision of 0.
                Rpt.AtomicConstraintPrecision.Add(0)
            End If

            Rpt.AtomicConstraintReportedAsNumber.Add(AtomicConstraint.ReportedAsNumber)

            If AtomicConstraint.NumberFormatter Is Nothing Then
                'make it easier on code using the report info to use (don't have to check if return null
                Rpt.AtomicConstraintNumberFormatters.Add(Nothing)
            Else
                ' This stores a clone, not the constraint's own formatter object.
                Rpt.AtomicConstraintNumberFormatters.Add(CType(AtomicConstraint.NumberFormatter.Clone, DT.XLUtil.OptimizationNumberFormatter))
            End If
        Next i

        ' Graphs are only saved for single-objective runs; other analysis types get no target
        ' output graph files.
        If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.Standard Then
            'don't know how to make a graph for Advanced optimization without target out yet
            TargetOutputGraphs_SaveToTempFiles()
        End If

    End Sub

    ''' <summary>
    ''' Draws the best solution's target output distribution at 650 by 400 pixels into the report's
    ''' graph paths.
    ''' </summary>
    Friend Sub TargetOutputGraphs_SaveToTempFiles()
        'Save the Target Output distribution (these classes expect a model workbook to be open)

        '----------------------------
        ' Best Solution Distribution
        '----------------------------

        Dim WidthPX As Integer = 650
        Dim HeightPX As Integer = 400

        ' Any failure while drawing graphs is swallowed, so the rest of the stored report
        ' information is kept.
        Try
            ' The same graph is written twice, once for each BestGraphPath variant (False, then
            ' True), with the flag passed through to the graph maker.
            OptimizationUtils.MakeGraphForOptimizationTargetOutput(m_Context, WidthPX, HeightPX, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.BestGraphPath(False), False)
            OptimizationUtils.MakeGraphForOptimizationTargetOutput(m_Context, WidthPX, HeightPX, m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.BestGraphPath(True), True)
        Catch ex As Exception
        End Try
    End Sub

    Public Delegate Sub RequestUpdateOfSimulationResultsEventHandler(ByVal p_OptimizationCompleted As Boolean)

    ''' <summary>
    ''' Requests from the OptQuest server are passed on unchanged to listeners of this class.
    ''' </summary>
    Private Sub m_OptQuestServer_RequestUpdateOfSimulationResults(ByVal p_OptimizationCompleted As Boolean) Handles m_OptQuestServer.RequestUpdateOfSimulationResults
        RaiseEvent RequestUpdateOfSimulationResults(p_OptimizationCompleted)
    End Sub

    ''' <summary>
    ''' Requests from the EF server are passed on the same way, so listeners handle one event
    ''' whichever server raised it.
    ''' </summary>
    Private Sub m_EFServer_RequestUpdateOfSimulationResults(ByVal p_OptimizationCompleted As Boolean) Handles m_EFServer.RequestUpdateOfSimulationResults
        RaiseEvent RequestUpdateOfSimulationResults(p_OptimizationCompleted)
    End Sub

#End Region 'SimulationReport Support

#End Region 'Public Methods

End Class 'OptimizationRunServer
