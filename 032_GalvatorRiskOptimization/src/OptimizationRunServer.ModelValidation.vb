' Checks an optimization model held in an Excel workbook before a run starts, and stops at the
' first problem it finds. The main routine tests the goal, the analysis type and engine, then each
' adjustable cell group, range and cell in a fixed order. Each failing test records a localized
' title and an English message and jumps to one exit label, which turns them into an exception.
' Helper functions report back through two ByRef strings and a Boolean result, so the caller only
' needs to chain them. All state is read from m_Context.OptRunInfo.ModelInWorkbook, and
' m_OptimizationStartedFromGUI decides which exception type a failure raises.
Imports DevExpress.XtraEditors
Imports OptQuestNET11
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Progress
Imports Galvator.DT.CoreUI

Partial Public Class OptimizationRunServer

    ''' <summary>
    ''' Runs every model check and returns normally only when all pass. The first failure wins:
    ''' later checks are skipped by the If/ElseIf chain or by GoTo end_of_sub, so only one problem
    ''' is reported per call. A declined sheet unprotect ends in OperationCanceledException; other
    ''' failures end in PalDisplayableException or PalException.
    ''' </summary>
    Private Sub PreOptimizationValidationWithOptModelInWorkbook()
        ' validationTitle stays Nothing unless a check fails, and the exit block tests only this
        ' variable, so any failure path must set it together with exceptionMsg.
        Dim validationTitle As String = Nothing
        Dim exceptionMsg As String = Nothing
        ' userErrMsg and exceptionTxt hold the shared message pair that the min/max limit checks
        ' copy into validationTitle and exceptionMsg.
        Dim userErrMsg As String = ""
        Dim exceptionTxt As String = ""
        ' Set only when a protected sheet could not be unprotected; at the exit it takes priority
        ' over any validation message.
        Dim cancelWasClicked As Boolean

        With m_Context.OptRunInfo.ModelInWorkbook
            ' This check throws at once instead of going through end_of_sub, so a missing hard
            ' constraint raises PalDisplayableException even when the run was not started from the
            ' GUI.
            If m_Context.OptRunInfo.ConstraintSolverMode Then
                ' In constraint solver mode, at least one enabled constraint of the Hard
                ' type must exist. Disabled constraints and constraints of other types do not
                ' count.
                If (From x As OptConstraint In .Constraints Where x.Enabled AndAlso x.ConstraintType = Global.Galvator.Risk.Main.OptimizerConstraintType.Hard).Count = 0 Then
                    Throw New PalDisplayableException(m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S4502_Message_NoConstraints"))
                End If
            End If

            ' Only the first matching branch of this chain runs; every per-range check lives in
            ' the final Else, so none of them runs when the goal, engine or group count is already
            ' invalid.
            If .Goal.CellToOptimize Is Nothing Then
                validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2400_ValidationError_CellToOptimizeNotSpecified")
                exceptionMsg = "Cell to optimize not specified."
            ' A percentile parameter must be a fraction from 0 to 1 inclusive; for example 0.95
            ' passes while 95 or -0.1 fails.
            ElseIf .Goal.StatisticToOptimize = Global.Galvator.DT.Core.OptimizerStatistic.Percentile _
                AndAlso (.Goal.StatisticParameter < 0.0# Or .Goal.StatisticParameter > 1.0#) Then
                validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2401_ValidationError_InvalidPercentileValue")
                exceptionMsg = "Invalid percentile value."
            ' A target parameter is rejected only when it lies outside the bounds
            ' DoubleUtil.VB6NegativeInfinity and DoubleUtil.VB6PositiveInfinity.
            ElseIf .Goal.StatisticToOptimize = Global.Galvator.DT.Core.OptimizerStatistic.Target _
                AndAlso (.Goal.StatisticParameter < DoubleUtil.VB6NegativeInfinity Or .Goal.StatisticParameter > DoubleUtil.VB6PositiveInfinity) Then
                validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2402_ValidationError_InvalidTargetValue")
                exceptionMsg = "Invalid target value."
            ' The engine tested here comes from the saved optimization settings, while the integer
            ' checks further down test OptRunInfo.RuntimeEngine.
            ElseIf .AnalysisType = Global.Galvator.Risk.Main.OptimizerAnalysisType.EfficientFrontier AndAlso .OptimizationSettings.Engine.OptimizationEngine = Global.Galvator.Risk.Main.OptimizerEngine.GeneticAlgorithm Then
                ' 8.0.32 [10686] Disable EF with GA, as unsupported (added by EF) [Q11R2X]
                validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_CannotRunEfficientFrontierWithGeneticAlgorithm")
                exceptionMsg = "The Efficient Frontier analysis cannot be performed with the Genetic Algorithm selected as the optimization engine."
            ' CountEnabled counts enabled groups, so a model whose groups are all disabled fails
            ' here.
            ElseIf .AdjustableCellGroups.CountEnabled() = 0 Then
                validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2403_ValidationError_NoAdjustableCellsSpecified")
                exceptionMsg = "No adjustable cells have been specified." '8.0.10 [9890] Interim Fix V and Engineering [Q11EWB] - added
            Else
                ' This loop covers every group, enabled or not, so a disabled group with no ranges
                ' still fails validation.
                For Each aCG As OptAdjustableCellGroupInWorkbook In .AdjustableCellGroups
                    If aCG.AdjustableCellRanges.Count = 0 Then
                        validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2404_ValidationError_AdjustableCellGroupWithNoCells")
                        exceptionMsg = "Model contains adjustable cell group without any cells in it." '8.0.10 [9891] Interim Fix V and Engineering [Q11EXL] - added [Q11K1P]
                        GoTo end_of_sub
                    End If
                Next
                ' 8.0.30 [10577] Do not allow adjustable cells to contain arrays/protected cells [Q11N2L]
                For Each aCG As OptAdjustableCellGroupInWorkbook In .AdjustableCellGroups
                    For Each aCR As OptAdjustableCellRangeInWorkbook In aCG.AdjustableCellRanges
                        ' When a range's formulas are protected, the sheet must be unprotected; a
                        ' False result from UnprotectSheet is treated as the user cancelling, not
                        ' as a validation error.
                        If (XLRange.FormulaIsProtected(aCR.AdjustableCells) AndAlso
                            Not m_Context.ProtectedSheetManager.UnprotectSheet(aCR.AdjustableCells.Worksheet)) Then
                            cancelWasClicked = True
                            GoTo end_of_sub
                        End If
                    Next
                Next
                ' Main per-range pass: only enabled ranges are checked, and within each one the
                ' order is step rule, existence, cell contents, shape, then limits.
                For Each aCG As OptAdjustableCellGroupInWorkbook In .AdjustableCellGroups
                    For Each aCR As OptAdjustableCellRangeInWorkbook In aCG.AdjustableCellRanges
                        If aCR.Enabled Then
                            ' 8.0.18 [10012] Validate that the Step option is used appropriately with discrete adjustable cells [Q11KC3]
                            If (aCG.SolvingMethod = Global.Galvator.Risk.Main.OptimizerSolvingMethod.Project _
                                Or aCG.SolvingMethod = Global.Galvator.Risk.Main.OptimizerSolvingMethod.Schedule) AndAlso aCR.DiscreteStepSize > 0.0# Then
                                If aCR.ExcludeMinValue Then
                                    ' if the Step is used, so that discrete adjustable cells with integer values are defined,
                                    ' then the minimum value cannot be excluded (< operator cannot be used).
                                    validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2468_ValidationError_DiscreteCellsAndSharpOperators")
                                    ' 8.0.25 [10179] Incorrect exception message: applies to MIN, not MAX [Q11L18]
                                    exceptionMsg = "With discrete adjustable cells (cells defined with the step parameter), minimum value cannot be excluded (< operator is not permitted)."
                                    GoTo end_of_sub
                                End If
                            End If
                            ' 8.0.13 [9979] Verify whether cell ranges defined as RiskSim functions, but then deleted.[q11ts6] - updated
                            If aCR.AdjustableCells Is Nothing Then
                                validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2405_ValidationError_AdjustableCellsDeletedAfterAdded")
                                exceptionMsg = "Adjustable cells have been deleted after being added to the model."
                                GoTo end_of_sub
                            End If
                            ' 8.0.4 [10012] Check whether model contains nonnumeric values or formulas in adjustable cells [Q11I4L]
                            For Each aCell As Microsoft.Office.Interop.Excel.Range In aCR.AdjustableCells
                                If Not XLRange.CellIsConvertibleToDouble(aCell) Then
                                    validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2406_ValidationError_NonNumericAdjustableCells")
                                    exceptionMsg = "Model contains non-numeric adjustable cell or cells."
                                    GoTo end_of_sub
                                Else
                                    If aCell.HasFormula Then
                                        validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2407_ValidationError_AdjustableCellsWithFormulas")
                                        exceptionMsg = "One or more of the adjustable cells in the model contain formulas."
                                        GoTo end_of_sub
                                    End If
                                End If
                            Next
                            ' True when at least one limit is given as a range and the adjustable
                            ' range has more than one area; for example A1:A3,C1:C3 with a minimum
                            ' range fails. The limit loops below pair cells by 1-based position,
                            ' which this shape rule and the count checks keep consistent.
                            If (Not (aCR.MinRange Is Nothing And aCR.MaxRange Is Nothing)) AndAlso aCR.AdjustableCells.Areas.Count > 1 Then
                                ' 8.0.4 If adjustable range is disjoint, then neither minimum nor maximum ranges can be defined
                                validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2408_ValidationError_AdjustableRanngeCannotBeDisjointIf")
                                exceptionMsg = "Adjustable range cannot be disjoint if minimum or maximum is defined as range."
                                GoTo end_of_sub
                            End If
                            ' Position pairing needs equal sizes; for example 5 adjustable cells
                            ' with a 4-cell minimum range fails here.
                            If (Not aCR.MinRange Is Nothing) AndAlso
                                aCR.MinRange.Cells.CountLarge <> aCR.AdjustableCells.Cells.CountLarge Then
                                validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2409_ValidationError_AdjustableRangeAndMinimumRangeCountMismatch")
                                exceptionMsg = "Number of cells in adjustable range does not equal the number of cells in range specifying minimum values."
                                GoTo end_of_sub
                            End If
                            If (Not aCR.MaxRange Is Nothing) AndAlso
                                aCR.MaxRange.Cells.CountLarge <> aCR.AdjustableCells.Cells.CountLarge Then
                                validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2410_ValidationError_AdjustableRangeAndMaximumRangeCountMismatch")
                                exceptionMsg = "Number of cells in adjustable range does not equal the number of cells in range specifying maximum values."
                                GoTo end_of_sub
                            End If
                            ' 8.0.7 [9897] Do not allow user to define invalid min range or max range [Q11I4Z]
                            ' (invalid ranges can be defined by deleting a part of the range definition or storing an invalid value in a cell in the range)
                            ' 8.0.20 [10011] Fix vulnerability problem with storing invalid values in min/max cells [Q11KN6]
                            userErrMsg = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2411_ValidationError_InvalidMinMaxAdjustableCellLimits")
                            exceptionTxt = "Invalid minimum/maximum limits for adjustable cell values."
                            ' A limit range that was deleted from the workbook fails before its
                            ' cells are read.
                            If aCR.MinRangeGotDeleted _
                                OrElse aCR.MaxRangeGotDeleted Then
                                validationTitle = userErrMsg
                                exceptionMsg = exceptionTxt
                                GoTo end_of_sub
                            End If
                            ' Each cell of the minimum range, addressed by 1-based index, must
                            ' convert to a number before any comparison.
                            For lCount As Integer = 1 To CInt(aCR.MinRange?.Cells.CountLarge)
                                If Not XLRange.CellIsConvertibleToDouble(aCR.MinRange.Cells(lCount)) Then
                                    validationTitle = userErrMsg
                                    exceptionMsg = exceptionTxt
                                    GoTo end_of_sub
                                End If
                            Next
                            ' Same numeric test for each cell of the maximum range.
                            For lCount As Integer = 1 To CInt(aCR.MaxRange?.Cells.CountLarge)
                                If Not XLRange.CellIsConvertibleToDouble(aCR.MaxRange.Cells(lCount)) Then
                                    validationTitle = userErrMsg
                                    exceptionMsg = exceptionTxt
                                    GoTo end_of_sub
                                End If
                            Next
                            ' Both limits are ranges, so each adjustable position i compares
                            ' minimum cell i with maximum cell i; for example minimum 10 with
                            ' maximum 5 fails. NaN is only the fallback value, and any comparison
                            ' involving NaN is False.
                            If Not aCR.MinRange Is Nothing And Not aCR.MaxRange Is Nothing Then
                                For lCount As Integer = 1 To CInt(aCR.AdjustableCells.Cells.CountLarge)
                                    If (XLRange.CellToDouble(aCR.MinRange.Cells(lCount), Double.NaN) > XLRange.CellToDouble(aCR.MaxRange.Cells(lCount), Double.NaN)) Then
                                        ' 8.0.4 [9897]
                                        validationTitle = userErrMsg
                                        exceptionMsg = exceptionTxt
                                        GoTo end_of_sub
                                    End If
                                    ' With a positive step, the helper checks the pair of limits
                                    ' and sets validationTitle and exceptionMsg itself through
                                    ' ByRef, so the caller only jumps to the exit.
                                    If aCR.DiscreteStepSize > 0.0 AndAlso Not PreOptimizationValidation_CheckMinMaxWithDiscreteRange(aCR,
                                          XLRange.CellToDouble(aCR.MinRange.Cells(lCount), Double.NaN),
                                          XLRange.CellToDouble(aCR.MaxRange.Cells(lCount), Double.NaN), validationTitle, exceptionMsg) Then
                                        GoTo end_of_sub
                                    End If
                                    ' 8.0.49 [11660] Validation when adjustable cell is integer and optimization engine is OptQuest [Q1416B]
                                    If aCR.IsInteger And m_Context.OptRunInfo.RuntimeEngine = Global.Galvator.Risk.Main.OptimizerEngine.OptQuest Then
                                        If Not PreOptimizationValidation_CheckMinMaxWithIntegerRange_OptQuest(aCR, XLRange.CellToDouble(aCR.MinRange.Cells(lCount), Double.NaN),
                                                  XLRange.CellToDouble(aCR.MaxRange.Cells(lCount), Double.NaN), validationTitle, exceptionMsg) Then
                                            GoTo end_of_sub
                                        End If
                                    End If
                                Next lCount
                            End If
                            ' Only the maximum is a range: the scalar MinValue is compared with
                            ' each maximum cell in turn, and the same step and integer helpers run
                            ' for each position.
                            If aCR.MinRange Is Nothing And Not aCR.MaxRange Is Nothing Then
                                For lCount As Integer = 1 To CInt(aCR.AdjustableCells.Cells.CountLarge)
                                    If aCR.MinValue > XLRange.CellToDouble(aCR.MaxRange.Cells(lCount), Double.NaN) Then
                                        validationTitle = userErrMsg
                                        exceptionMsg = exceptionTxt
                                        GoTo end_of_sub
                                    End If
                                    If aCR.DiscreteStepSize > 0.0 AndAlso Not PreOptimizationValidation_CheckMinMaxWithDiscreteRange(aCR,
                                            aCR.MinValue,
                                            XLRange.CellToDouble(aCR.MaxRange.Cells(lCount), Double.NaN), validationTitle, exceptionMsg) Then
                                        GoTo end_of_sub
                                    End If
                                    ' 8.0.49 [11660] Validation when adjustable cell is integer and optimization engine is OptQuest [Q1416B]
                                    If aCR.IsInteger And m_Context.OptRunInfo.RuntimeEngine = Global.Galvator.Risk.Main.OptimizerEngine.OptQuest Then
                                        If Not PreOptimizationValidation_CheckMinMaxWithIntegerRange_OptQuest(aCR, aCR.MinValue,
                                                XLRange.CellToDouble(aCR.MaxRange.Cells(lCount), Double.NaN), validationTitle, exceptionMsg) Then
                                            GoTo end_of_sub
                                        End If
                                    End If
                                Next lCount
                            End If
                            ' Mirror case: each minimum cell is compared with the scalar MaxValue.
                            If aCR.MaxRange Is Nothing And Not aCR.MinRange Is Nothing Then
                                For lCount As Integer = 1 To CInt(aCR.AdjustableCells.Cells.CountLarge)
                                    If (XLRange.CellToDouble(aCR.MinRange.Cells(lCount), Double.NaN) > aCR.MaxValue) Then
                                        validationTitle = userErrMsg
                                        exceptionMsg = exceptionTxt
                                        GoTo end_of_sub
                                    End If
                                    If aCR.DiscreteStepSize > 0.0 AndAlso Not PreOptimizationValidation_CheckMinMaxWithDiscreteRange(aCR,
                                            XLRange.CellToDouble(aCR.MinRange.Cells(lCount), Double.NaN),
                                            aCR.MaxValue, validationTitle, exceptionMsg) Then
                                        GoTo end_of_sub
                                    End If
                                    ' 8.0.49 [11660] Validation when adjustable cell is integer and optimization engine is OptQuest [Q1416B]
                                    If aCR.IsInteger And m_Context.OptRunInfo.RuntimeEngine = Global.Galvator.Risk.Main.OptimizerEngine.OptQuest Then
                                        If Not PreOptimizationValidation_CheckMinMaxWithIntegerRange_OptQuest(aCR, XLRange.CellToDouble(aCR.MinRange.Cells(lCount), Double.NaN),
                                                  aCR.MaxValue, validationTitle, exceptionMsg) Then
                                            GoTo end_of_sub
                                        End If
                                    End If
                                Next lCount
                            End If
                            ' Both limits are scalars, so the comparison and the helper checks run
                            ' once for the whole range rather than once per cell.
                            If aCR.MaxRange Is Nothing And aCR.MinRange Is Nothing Then
                                If aCR.MinValue > aCR.MaxValue Then
                                    validationTitle = userErrMsg
                                    exceptionMsg = exceptionTxt
                                    GoTo end_of_sub
                                End If
                                If aCR.DiscreteStepSize > 0.0 AndAlso Not PreOptimizationValidation_CheckMinMaxWithDiscreteRange(aCR,
                                       aCR.MinValue,
                                       aCR.MaxValue, validationTitle, exceptionMsg) Then
                                    GoTo end_of_sub
                                End If
                                ' 8.0.49 [11660] Validation when adjustable cell is integer and optimization engine is OptQuest [Q1416B]
                                If aCR.IsInteger And m_Context.OptRunInfo.RuntimeEngine = Global.Galvator.Risk.Main.OptimizerEngine.OptQuest Then
                                    If Not PreOptimizationValidation_CheckMinMaxWithIntegerRange_OptQuest(aCR, aCR.MinValue, aCR.MaxValue,
                                              validationTitle, exceptionMsg) Then
                                        GoTo end_of_sub
                                    End If
                                End If
                            End If
                        End If
                    Next aCR
                Next aCG
                ' Reached only when no per-range check jumped to the exit. With the progress
                ' stopping condition on, the trial count may be at most 10,000,000; for example
                ' 20,000,000 fails and the limit is passed into the localized message.
                If m_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.Runtime.ProgressStoppingCondition AndAlso
                    m_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.Runtime.ProgressTrialCount > 10000000 Then
                    validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2470_ValidationError_TrialCountWithProgress", 10000000)
                    exceptionMsg = "Too many trials specified in the progress stopping condition.  The maximum permitted value is " & 10000000 & "."
                ElseIf Not PreOptimizationValidation_AdjustableRangesDoNotOverlapWithThemselvesOrMinimumOrMaximum(validationTitle, exceptionMsg) Then
                    ' overlapping ranges, or overlapping with min/max ranges, are not permitted in any model
                ElseIf (Not PreOptimizationValidation_CheckSimpleFormatConstraints(validationTitle, exceptionMsg)) Then
                ElseIf (Not PreOptimizationValidation_CheckFormulaConstraints(validationTitle, exceptionMsg)) Then
                ElseIf (Not PreOptimizationValidation_CheckGroupConstraints(validationTitle, exceptionMsg)) Then
                Else
                    ' Efficient Frontier needs exactly one constraint with frontier settings, and
                    ' that constraint needs at least two constraining values; for example 0 such
                    ' constraints gives S2473, 2 gives S2474, and 1 with a single value gives
                    ' S2475.
                    If m_Context.OptRunInfo.ModelInWorkbook.AnalysisType = Global.Galvator.Risk.Main.OptimizerAnalysisType.EfficientFrontier Then
                        If m_Context.OptRunInfo.ModelInWorkbook.Constraints.CountEfficientFrontierConstraints < 1 Then
                            validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2473_ValidationError_NeedOneConstraintForEF")
                            exceptionMsg = "For Efficient Frontier analysis, at least one constraint must contain Efficient Frontier settings.  No constraint contains such settings."
                            GoTo end_of_sub
                        ElseIf m_Context.OptRunInfo.ModelInWorkbook.Constraints.CountEfficientFrontierConstraints > 1 Then
                            validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2474_ValidationError_CannotHaveTwoConstraintsForEF")
                            exceptionMsg = "For Efficient Frontier analysis, exactly one constraint must contain Efficient Frontier settings.  There is more than one such constraint."
                            GoTo end_of_sub
                        ElseIf CType(m_Context.OptRunInfo.ModelInWorkbook.Constraints.GetEfficientFrontierConstraint, OptConstraintInWorkbook).EF_ConstrainingValues.Count < 2 Then
                            validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2475_ValidationError_NeedTwoConstrainingValuesForEF")
                            exceptionMsg = "For Efficient Frontier analysis, at least two different constraining values must be specified."
                            GoTo end_of_sub
                        End If
                    End If
                    ' And does not short-circuit, so the OptQuest compatibility property is
                    ' evaluated even when the analysis is not Efficient Frontier. No GoTo follows,
                    ' because this is the last check before the exit.
                    If m_Context.OptRunInfo.ModelInWorkbook.AnalysisType = Global.Galvator.Risk.Main.OptimizerAnalysisType.EfficientFrontier And Not m_Context.OptRunInfo.ModelInWorkbook.AdjustableCellGroups.OptimizationSettingsAreCompatibleWithOptQuest Then
                        ' The localized title is followed by the text listing situations in which
                        ' OptQuest cannot be used.
                        validationTitle = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2476_TheEfficientFrontierAnalysisIsNotAvailableInTheFollowingSituations") & " " & OptUtilsGeneral.ListingOfSituationsInWhichOptQuestCannotBeUsed(m_Context)
                        exceptionMsg = "The Efficient Frontier analysis is not available in the following situations: (1) Project solving method is used, (2) Schedule solving method is used, (3) Order solving method is used for multiple adjustable cell groups, (4) Grouping solving method is used with the All Groups Must be Used setting."
                    End If
                End If
            End If
        End With

' Every check reaches this exit either by falling through or by GoTo. Cancellation is checked
' first, then a non-Nothing title means failure: GUI runs get the localized title, and other runs
' get the English message.
end_of_sub:
        If cancelWasClicked Then
            Throw New OperationCanceledException
        End If
        If validationTitle IsNot Nothing Then
            If m_OptimizationStartedFromGUI Then
                Throw New PalDisplayableException(validationTitle)
            Else
                Throw New PalException(exceptionMsg)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns False on the first conflict and fills the two ByRef strings. Each enabled range is
    ''' tested against every later enabled range, ordered by group index and then range index, so
    ''' each pair is compared once for mutual overlap and no range is compared with itself. The
    ''' minimum/maximum tests have no such ordering, so they also catch a range whose own limit
    ''' cells overlap its adjustable cells.
    ''' </summary>
    Private Function PreOptimizationValidation_AdjustableRangesDoNotOverlapWithThemselvesOrMinimumOrMaximum(ByRef userErrMsg As String, ByRef exceptionTxt As String) As Boolean
        ' 8.0.4 [9888]
        With m_Context.OptRunInfo.ModelInWorkbook
            Dim adjCellVal As Microsoft.Office.Interop.Excel.Range
            ' Groups and ranges are read by 0-based index here because the pair ordering needs
            ' positions.
            For iAdjCellGrp1 As Integer = 0 To .AdjustableCellGroups.Count - 1
                For iAdjCellRng1 As Integer = 0 To .AdjustableCellGroups.Item(iAdjCellGrp1).AdjustableCellRanges.Count - 1
                    If .AdjustableCellGroups.Item(iAdjCellGrp1).AdjustableCellRanges(iAdjCellRng1).Enabled Then
                        adjCellVal = .AdjustableCellGroups.Item(iAdjCellGrp1).AdjustableCellRanges(iAdjCellRng1).AdjustableCells
                        Dim adjCellV2 As Microsoft.Office.Interop.Excel.Range
                        For iAdjCellGrp2 As Integer = 0 To .AdjustableCellGroups.Count - 1
                            For iAdjCellRng2 As Integer = 0 To .AdjustableCellGroups.Item(iAdjCellGrp2).AdjustableCellRanges.Count - 1
                                If .AdjustableCellGroups.Item(iAdjCellGrp2).AdjustableCellRanges(iAdjCellRng2).Enabled Then
                                    ' For example, with group 0 holding ranges 0 and 1, only the
                                    ' pair (0,0) against (0,1) is tested for overlap; (0,1)
                                    ' against (0,0) is skipped.
                                    If iAdjCellGrp2 > iAdjCellGrp1 Or (iAdjCellGrp2 = iAdjCellGrp1 And iAdjCellRng2 > iAdjCellRng1) Then
                                        adjCellV2 = .AdjustableCellGroups.Item(iAdjCellGrp2).AdjustableCellRanges(iAdjCellRng2).AdjustableCells
                                        If XLRange.Overlap(adjCellVal, adjCellV2) Then
                                            userErrMsg = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2434_ValidationError_AdjustableRangesMustNotOverlap")
                                            exceptionTxt = "Adjustable ranges must not overlap."
                                            Return False
                                        End If
                                    End If
                                    ' Runs for every enabled second range, including the first
                                    ' range itself and earlier ones. The limit ranges of disabled
                                    ' ranges are never examined.
                                    adjCellV2 = .AdjustableCellGroups.Item(iAdjCellGrp2).AdjustableCellRanges(iAdjCellRng2).MinRange
                                    If Not adjCellV2 Is Nothing Then
                                        If XLRange.Overlap(adjCellVal, adjCellV2) Then
                                            userErrMsg = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2435_ValidationError_CellSpecifyingMinValMustNotBeAdjustable")
                                            exceptionTxt = "Cell specifying minimum value must not be an adjustable cell."
                                            Return False
                                        End If
                                    End If
                                    adjCellV2 = .AdjustableCellGroups.Item(iAdjCellGrp2).AdjustableCellRanges(iAdjCellRng2).MaxRange
                                    If Not adjCellV2 Is Nothing Then
                                        If XLRange.Overlap(adjCellVal, adjCellV2) Then
                                            userErrMsg = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2436_ValidationError_CellSpecifyingMaxValMustNotBeAdjustable")
                                            exceptionTxt = "Cell specifying maximum value must not be an adjustable cell."
                                            Return False
                                        End If
                                    End If
                                End If
                            Next iAdjCellRng2
                        Next iAdjCellGrp2
                    End If
                Next iAdjCellRng1
            Next iAdjCellGrp1
        End With
        ' No enabled adjustable range overlaps another enabled range or any enabled range's limit
        ' cells.
        Return True
    End Function
    ''' <summary>
    ''' Only enabled constraints entered as formulas are examined; a formula that refers to a
    ''' deleted range fails. The function returns True when no constraint matches, including when
    ''' there are no constraints.
    ''' </summary>
    Private Function PreOptimizationValidation_CheckFormulaConstraints(ByRef userErrMsg As String, ByRef exceptionTxt As String) As Boolean
        ' 8.0.13 [10009] Verify whether formula constraints contain deleted ranges. [q11uty] - updated
        With m_Context.OptRunInfo.ModelInWorkbook
            For Each aConstraint As OptConstraintInWorkbook In .Constraints
                If aConstraint.Enabled AndAlso aConstraint.EntryMode = Global.Galvator.Risk.Main.OptimizerConstraintEntryMode.Formula AndAlso
                    aConstraint.FormulaHasMissingReference Then
                    userErrMsg = m_Context.ResourceString(Global.Galvator.DT.Core.LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2423_ValidationError_ConstraintWithDeletedRange")
                    exceptionTxt = "Model contains constraint with range that has been deleted."
                    Return False
                End If
            Next aConstraint
        End With
        Return True
    End Function
End Class
