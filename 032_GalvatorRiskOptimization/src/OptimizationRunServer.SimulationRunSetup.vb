' Prepares an optimization run by gathering simulation and optimization settings from the shared
' context and passing them to a native setup routine in `Dtools`. A multicore run also gets arrays
' of worksheet ranges: the adjustable cells, the outputs to report and the constraint cells to
' hold. A single-process run gets goal and gene settings instead. If the setup call sets the stop
' flag, the run is cancelled with an exception; otherwise the run info is marked as set up. A
' separate check runs before optimizing when no model is loaded in the workbook, and it rejects
' runs that use macros or a shared workbook.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Progress
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Office
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports System.IO

Partial Public Class OptimizationRunServer

    'Fields

    Private Sub Dtools_RiskOptRunSetup_Prepare_Parameters_And_Call()

        ' These three arrays are filled and passed only on the multicore path; the single-process
        ' call never sees them, so there they stay Nothing.
        Dim adjustableCellRanges() As Range = Nothing
        Dim outputCellRanges() As Range = Nothing
        Dim holdConstraintCellRanges() As Range = Nothing

        'Examine settings for running optimization.
        '(used by server MCD and slaves)
        '-------------------------------------------
        Dim dllOptRunBuf As Range = m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().CellOrFormulaToOptimize_Internal
        ' Constraint-solver mode is on if either the run flag is set or the engine is
        ' ConstraintsOnly.
        Dim ConstraintSolverMode As Boolean = m_Context.OptRunInfo.ConstraintSolverMode _
            Or m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.ConstraintsOnly
        ' A setting of -1 iterations means automatic iteration count, so this is 1 for -1
        ' (automatic) and 0 for any fixed count such as 500.
        Dim NumIterAuto As Integer = CInt(If(m_Context.SimulationSettings.NumIterations = -1, 1, 0))
        Dim GoalType As Integer = CInt(m_Context.OptRunInfo.RuntimeGoalType)
        Dim GoalValue As Double = m_Context.OptRunInfo.RuntimeTargetValue
        Dim NumGenes As Integer = m_Context.OptRunInfo.NumGenes
        ' The same fixed value goes to both setup calls.
        Dim NumDigits As Integer = 1000

        m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.ToString & ": Entering", False)

        ' In automatic mode the iteration count comes from the automatic maximum; for example,
        ' NumIterations = -1 with MaxAutoIterations = 10000 gives 10000, while NumIterations = 500
        ' gives 500.
        Dim numIterations As Integer
        If m_Context.SimulationSettings.NumIterations = -1 Then
            numIterations = m_Context.SimulationSettings.MaxAutoIterations
        Else
            numIterations = m_Context.SimulationSettings.NumIterations
        End If

        ' The command string is laid out by position: before-recalc macro name, CR, after-recalc
        ' macro name, CR, then two more CRs. With no macros enabled it is just four CRs. The
        ' matching bit flags are 1 for before and 2 for after, so both enabled gives 3.
        Dim tempCalcString As String = ""
        Dim userRecalcMacroFlags As Integer = 0
        If m_Context.SimulationSettings.MacroBeforeRecalculationEnabled Then
            userRecalcMacroFlags = userRecalcMacroFlags Or 1 'BeforeRecalc FLAG
            tempCalcString &= XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, m_Context.SimulationSettings.MacroBeforeRecalculation)
        End If
        ' The separator is appended even when the before macro is off, so the after macro's name
        ' always sits in the second field.
        tempCalcString &= vbCr
        If m_Context.SimulationSettings.MacroAfterRecalculationEnabled Then
            userRecalcMacroFlags = userRecalcMacroFlags Or 2 'AfterRecalc FLAG
            tempCalcString &= XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, m_Context.SimulationSettings.MacroAfterRecalculation)
        End If
        tempCalcString &= vbCr
        'preload with the command to the DLL.  The extra
        'carriage returns tell the DLL to parse and
        'initialize to the Optimization model parameters,
        'excluding the set of iterations (seeds ad infinitum)
        tempCalcString &= vbCr & vbCr

        ' Passed only to the single-process setup call and fixed at False here.
        Dim keepFirstSeed As Boolean = False
        Dim randomNumberGenerator As Integer = CInt(m_Context.SimulationSettings.RandomNumberGenerator)
        Dim optimizationSeed As Integer = m_Context.OptRunInfo.OptimizationSeed 'from 0-N
        ' Holds the inverse of RandomSeedChangesForMultipleSimulations, so it is True when that
        ' setting is False.
        Dim randomSeedChanges As Boolean = Not m_Context.SimulationSettings.RandomSeedChangesForMultipleSimulations
        Dim samplingType As Integer = CInt(m_Context.SimulationSettings.SamplingType)
        Dim collectDistributionSamples As Integer = CInt(m_Context.SimulationSettings.CollectDistributionSamples)
        Dim convergenceTestingEnabled As Boolean = m_Context.SimulationSettings.ConvergenceTestingEnabled
        Dim convergenceTestingPeriod As Integer = m_Context.SimulationSettings.ConvergenceTestingPeriod
        Dim convergenceTestAllOutputs As Boolean = m_Context.SimulationSettings.ConvergenceTestAllOutputs
        Dim convergenceTolerance As Double = m_Context.SimulationSettings.ConvergenceTolerance
        Dim convergenceConfidenceLevel As Double = m_Context.SimulationSettings.ConvergenceConfidenceLevel
        Dim bConvergencePerformMeanTest As Boolean = m_Context.SimulationSettings.ConvergencePerformMeanTest
        Dim bConvergencePerformStdDeviationTest As Boolean = m_Context.SimulationSettings.ConvergencePerformStdDeviationTest
        Dim bConvergencePerformPercentileTest As Boolean = m_Context.SimulationSettings.ConvergencePerformPercentileTest
        Dim dConvergencePercentileToTest As Double = m_Context.SimulationSettings.ConvergencePercentileToTest
        Dim smartSensitivityAnalysisEnabled As Boolean = m_Context.SimulationSettings.SmartSensitivityAnalysisEnabled
        ' The license check overrides the user setting: without the SmartSensitivityAnalysis pack
        ' feature the analysis is off, whatever the settings say.
        If Not m_Context.PackFeatureIsLicensed(PackFeature.SmartSensitivityAnalysis) Then
            smartSensitivityAnalysisEnabled = False
        End If
        Dim dStatisticsUpdateFrequency As Integer = CInt(m_Context.SimulationSettings.StatisticFunctionUpdating)
        Dim iMacroRecalculationBehavior As Integer = CInt(m_Context.SimulationSettings.MacroRecalculationBehavior)
        Dim iCorrelationEnabledState As Integer = CInt(m_Context.SimulationSettings.CorrelationEnabledState)

        Dim iRC As Integer
        Dim retStopFlagID As Boolean

        ' The multicore branch builds the range arrays that the workers use. The optimized cell is
        ' placed first in both the output and hold arrays in every case.
        If m_Context.OptRunInfo.MCoreOptimization Then
            '   multicore.
            ReDim adjustableCellRanges(m_Context.OptRunInfo.AllAdjustableCellsList.Count - 1)
            ' Each list element is cast to Range with DirectCast, so an element that is not a
            ' Range throws InvalidCastException here.
            For ii As Integer = 0 To m_Context.OptRunInfo.AllAdjustableCellsList.Count - 1 Step 1
                adjustableCellRanges(ii) = DirectCast(m_Context.OptRunInfo.AllAdjustableCellsList(ii), Range)
            Next ii

            ' Four layouts are possible. Excel-function models give 4 outputs and 3 held ranges
            ' with constraints, or 3 and 2 without. Simulation models give 3 and 2 with
            ' constraints, or 2 and 1 without.
            If (m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.ExcelFunctions) Then

                'Case 1: EXCEL function optimization with constraints.
                '	(the medium)
                If (m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0) Then
                    ReDim outputCellRanges(3)
                    outputCellRanges(0) = m_Context.OptRunInfo.OptimizeCell ' This is the cell/range you are optimizing
                    outputCellRanges(1) = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellOrFormula_Cached 'multiple results
                    ' The four statistic cells on the hidden sheet are merged with Union into one
                    ' range, so they fill a single output slot. All four come from the same sheet,
                    ' which Excel's Union requires.
                    outputCellRanges(2) = m_Context.ExcelApplication.Union(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Mean, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_StdDev, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Min, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Max)
                    outputCellRanges(3) = m_Context.OptRunInfo.OQTempConstraintRange 'This is the cell reference range for the constraint.
                    ReDim holdConstraintCellRanges(2)
                    holdConstraintCellRanges(0) = m_Context.OptRunInfo.OptimizeCell
                    holdConstraintCellRanges(1) = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellOrFormula_Cached
                    holdConstraintCellRanges(2) = m_Context.OptRunInfo.OQTempConstraintRange 'This is the cell reference range for the constraint.
                Else
                    'constraints turned OFF...no OQ temp range.
                    ReDim outputCellRanges(2)
                    outputCellRanges(0) = m_Context.OptRunInfo.OptimizeCell
                    outputCellRanges(1) = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellOrFormula_Cached 'multiple results
                    outputCellRanges(2) = m_Context.ExcelApplication.Union(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Mean, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_StdDev, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Min, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Max)
                    ReDim holdConstraintCellRanges(1)
                    holdConstraintCellRanges(0) = m_Context.OptRunInfo.OptimizeCell
                    holdConstraintCellRanges(1) = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellOrFormula_Cached 'multiple results
                End If

            Else
                ' Unlike the Excel-function case, the cached constrained cell is not included
                ' here; only the optimized cell, the statistics and the constraint range are.
                If (m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0) Then
                    '   Case 2: Simulation model with constraints.
                    '	(the medium)
                    ReDim outputCellRanges(2)
                    outputCellRanges(0) = m_Context.OptRunInfo.OptimizeCell ' This is the cell/range you are optimizing
                    ' These debug dumps run only when the debug log is enabled, so they do not
                    ' change what is passed to the setup call.
                    If (m_Context.DebugLog.Enabled) Then Call XLRange.WriteToDebugLog(m_Context, outputCellRanges(0), "Cell to Optimize", 100)
                    outputCellRanges(1) = m_Context.ExcelApplication.Union(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Mean, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_StdDev, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Min, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Max)
                    If (m_Context.DebugLog.Enabled) Then Call XLRange.WriteToDebugLog(m_Context, outputCellRanges(1), "Cells with Statistics", 100)
                    outputCellRanges(2) = m_Context.OptRunInfo.OQTempConstraintRange 'This is the cell reference range for the constraint.
                    If (m_Context.DebugLog.Enabled) Then Call XLRange.WriteToDebugLog(m_Context, outputCellRanges(2), "OQTempConstraintRange", 100)
                    ReDim holdConstraintCellRanges(1)
                    holdConstraintCellRanges(0) = m_Context.OptRunInfo.OptimizeCell
                    holdConstraintCellRanges(1) = m_Context.OptRunInfo.OQTempConstraintRange 'This is the cell reference range for the constraint.
                Else
                    '   Case 3: Simulation model without constraints.
                    '	(easy)
                    ReDim outputCellRanges(1) ' This is how many ranges you are going to return to Optimizer
                    outputCellRanges(0) = m_Context.OptRunInfo.OptimizeCell
                    outputCellRanges(1) = m_Context.ExcelApplication.Union(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Mean, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_StdDev, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Min, m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet().ROStatisticCell_Max)
                    ReDim holdConstraintCellRanges(0)
                    holdConstraintCellRanges(0) = m_Context.OptRunInfo.OptimizeCell

                End If
            End If

            ' The stopping-condition cell is appended as the last output slot. For example, the
            ' simulation case without constraints grows from 2 to 3 elements, and the stop cell
            ' lands at index 2.
            If (CType(m_Context.OptRunInfo.CurrentOptModel, OptModel).OptimizationSettings.Runtime.FormulaStoppingCondition) Then
                ReDim Preserve outputCellRanges(UBound(outputCellRanges) + 1)
                outputCellRanges(UBound(outputCellRanges)) = m_Context.OptRunInfo.StopFormulaCell 'This is the cell reference range for the stopping condition.
            End If

            ' Only the multicore call receives the worker-process count, the XML saving option and
            ' the three range arrays. It does not receive GoalType, GoalValue, NumGenes or
            ' keepFirstSeed. The stop flag comes back through retStopFlagID.
            iRC = Dtools.RiskOptMultiCoreRunSetupVB(m_Context, dllOptRunBuf, ConstraintSolverMode, NumIterAuto, NumDigits, _
                numIterations, userRecalcMacroFlags, tempCalcString, randomNumberGenerator, optimizationSeed, _
                randomSeedChanges, samplingType, collectDistributionSamples, convergenceTestingEnabled, _
                convergenceTestingPeriod, convergenceTestAllOutputs, convergenceTolerance, _
                convergenceConfidenceLevel, bConvergencePerformMeanTest, _
                bConvergencePerformStdDeviationTest, bConvergencePerformPercentileTest, _
                dConvergencePercentileToTest, smartSensitivityAnalysisEnabled, dStatisticsUpdateFrequency, _
                iMacroRecalculationBehavior, m_MCoreManager.NumWorkerProcesses, CInt(enSavingOption.XML), _
                adjustableCellRanges, outputCellRanges, holdConstraintCellRanges, iCorrelationEnabledState, retStopFlagID)
        Else
            '   not multicore.

            If (m_Context.DebugLog.Enabled) Then m_Context.DebugLog.WriteText("About to call Dtools_RiskOptRunSetup", False)
            ' The single-process call receives both the raw ConstraintSolverMode flag and the
            ' combined value computed above. It also gets the goal type, target value and gene
            ' count that the multicore call omits.
            iRC = Dtools.RiskOptRunSetupVB(m_Context, dllOptRunBuf, m_Context.OptRunInfo.ConstraintSolverMode, ConstraintSolverMode, NumIterAuto, GoalType, GoalValue, NumGenes, NumDigits, _
                numIterations, userRecalcMacroFlags, tempCalcString, keepFirstSeed, randomNumberGenerator, optimizationSeed, _
                randomSeedChanges, samplingType, collectDistributionSamples, convergenceTestingEnabled, _
                convergenceTestingPeriod, convergenceTestAllOutputs, convergenceTolerance, _
                convergenceConfidenceLevel, bConvergencePerformMeanTest, _
                bConvergencePerformStdDeviationTest, bConvergencePerformPercentileTest, _
                dConvergencePercentileToTest, smartSensitivityAnalysisEnabled, dStatisticsUpdateFrequency, _
                iMacroRecalculationBehavior, iCorrelationEnabledState, retStopFlagID)
            ' The return code is formatted into the debug text only when logging is enabled.
            If (m_Context.DebugLog.Enabled) Then m_Context.DebugLog.WriteText("Called RiskOptRunSetup, dllRC: " & CType(iRC, String), False)
        End If

        ' A set stop flag from either setup call ends the method with OperationCanceledException,
        ' so RiskOptRunSetupSuccess is not set on that path.
        If retStopFlagID = True Then
            Call m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.ToString & ": about to throw OperationCanceledException", False)
            'The user must have canceled the sim/opt on startup.
            ' Throw an exception with a message...
            Throw New System.OperationCanceledException
        End If

        Call m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod.ToString & ": success, exiting", False)

        ' Reached only after the setup call returns without the stop flag.
        m_Context.OptRunInfo.RiskOptRunSetupSuccess = True

    End Sub


    ''' <summary>
    ''' If the workbook has been unloaded (launch excel in a macro (off-hidden) and run the project,
    '''  not the IPC mechanism, then the currentOptModel is nothing and the code FAILS.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PreOptimizationValidationWithoutOptModelInWorkbook()
        ' Both messages are set together. A non-Nothing error message at the end is what triggers
        ' the throw.
        Dim strErrorMsg As String = Nothing
        Dim strDebugMsg As String = Nothing

        ' Any macro mode other than DoNotUseMacros is rejected outright. The shared-workbook check
        ' runs only when macros are not used.
        If m_Context.SimulationSettings.MacroMode <> Galvator.Risk.Main.MacroMode.DoNotUseMacros Then
            strErrorMsg = m_Context.ResourceString(LocalizedStringCategory.AllOther, "RISKOptimizer_S3418_MessageText_UnableToRunMacroToolDuringOptimization")
            strDebugMsg = "Unable to run macro tool during optimization."
        Else
            'Do not insert a dialog box "Cancel or Proceed"
            'This is only done now in preoptimization.  There is no risk of files being altered
            'but not saved, since you just closed them.
            'Now, check to see if the model file(s) are opened as a shared workbooks.

            If (m_Context.ExcelApplication.ActiveWorkbook.MultiUserEditing) Then
                ' Disable running optimization now
                strErrorMsg = m_Context.ResourceString(LocalizedStringCategory.AllOther, "RISKOptimizer_S2600_ValidationError_SharedWorkbook", m_Context.ExcelApplication.ActiveWorkbook.Name)
                ' Plain English text used for the exception when the optimization was not started
                ' from the GUI.
                strDebugMsg = "This action cannot be performed because workbook """ & m_Context.ExcelApplication.ActiveWorkbook.Name & """ is opened as a shared workbook."
            End If
        End If

        If (strErrorMsg IsNot Nothing) Then
            ' GUI-started runs get the localized message as a displayable exception; other runs
            ' get a PalException carrying the English debug text.
            If (m_OptimizationStartedFromGUI) Then
                Throw New PalDisplayableException(strErrorMsg)
            Else
                Throw New PalException(strDebugMsg)
            End If
        End If
    End Sub


End Class
