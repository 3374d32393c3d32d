' Validates an optimization model stored in an Excel workbook before a run starts, and stops the
' run by throwing if the model is unusable. The main routine checks things in a fixed order:
' constraint-solver requirements, the goal cell, edition limits, analysis/engine compatibility,
' and then each enabled adjustable range and its minimum/maximum limits. After those it runs a
' chain of helper checks, the first being the overlap test defined here. Each failing check fills
' a localized user message and a plain exception text, then jumps to a single throw point. That
' point raises a displayable exception when the run came from the GUI, and a plain one otherwise.
Imports Galvator.DT.Core
Imports Galvator.Evolver.OptExcelUI
Imports Galvator.Evolver.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Native
Imports Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices.Marshal
Imports Galvator.Evolver.Progress
Imports System.Text.RegularExpressions
Imports Galvator.Evolver.Resources

Partial Public Class OptimizationRunServer


    ''' <summary>
    ''' Every check writes its result into userErrMsg and exceptionTxt, and nearly all of them then
    ''' jump to the label at the end. A non-Nothing userErrMsg at that label means validation
    ''' failed. A failed sheet unprotect sets operationCanceled instead and ends in a cancellation
    ''' rather than a validation error.
    ''' </summary>
    Private Sub PreOptimizationValidationWithOptModelInWorkbook()

        Dim operationCanceled As Boolean
        Dim userErrMsg As String = Nothing
        Dim exceptionTxt As String = Nothing
        ' Holds the shared message for every min/max limit failure of the range being checked. It
        ' is reset for each range before any limit test runs.
        Dim ExcelErrMsg As String = ""
        Dim ExcelExceptionTxt As String = ""

        Dim adjustableGroup As OptAdjustableCellGroupInWorkbook
        Dim adjustableRange As OptAdjustableCellRangeInWorkbook

        Dim rng As Microsoft.Office.Interop.Excel.Range
        Dim k As Integer

        ' The model is read through m_Context once here, and is cast to OptModel wherever groups,
        ' goal, settings or constraints are needed.
        Dim modelInWorkbook As OptModelInWorkbook = m_Context.OptRunInfo.ModelInWorkbook

        ' This check throws immediately instead of jumping to the label. The exception is
        ' displayable whether or not the run came from the GUI.
        If m_Context.OptRunInfo.ConstraintSolverMode Then
            Dim constraints As OptConstraints = DirectCast(modelInWorkbook, OptModel).Constraints
            ' Constraint solver mode needs at least one enabled hard constraint (the default type).
            If constraints.Where(Function(x) x.Enabled AndAlso x.ConstraintType = OptimizerConstraintType.Hard).Count = 0 Then
                Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                "EvolverApplication_S4502_Message_NoConstraints", Nothing, Nothing, Nothing, Nothing))
            End If
        End If

        ' Runs in both modes, so even a constraint-solver run must name a goal cell.
        If DirectCast(modelInWorkbook, OptModel).Goal.CellToOptimize Is Nothing Then
            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                    "EvolverApplication_S2400_ValidationError_CellToOptimizeNotSpecified", Nothing, Nothing, Nothing, Nothing)
            exceptionTxt = "Cell to optimize not specified."
            GoTo GOTO_ThrowPreOptimizationValidationException
        End If

        ' The edition limits below apply only to the StandardAcademic edition value.
        If m_Context.License.Edition = ProductEdition.StandardAcademic Then 'Professional Edition

            ' Tests the engine chosen in the saved settings. The integer checks further down use
            ' RuntimeEngine instead.
            If DirectCast(modelInWorkbook, OptModel).OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.OptQuest Then
                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                    "EvolverApplication_S3412_LicenseDoesNotIncludeOptQuest", Nothing, Nothing, Nothing, Nothing)
                exceptionTxt = "This Evolver license does not include the OptQuest optimization algorithm.  To perform the optimization " &
                        "change the Optimization Mode to Automatic in the Engine tab in the Optimization Settings dialog."
                GoTo GOTO_ThrowPreOptimizationValidationException
            End If

            ' A count of 250 passes and 251 fails.
            If DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups.CountAdjustableCells(False) > 250 Then
                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                    "EvolverApplication_S3409_ErrorMessage_ProfessionalLimitations", Nothing, Nothing, Nothing, Nothing)
                exceptionTxt = "The optimization cannot be performed, because limitations of the Professional Edition of " &
                    "Evolver are exceeded: there are more than 250 adjustable cells."
                GoTo GOTO_ThrowPreOptimizationValidationException
            End If

            ' This check records its message but does not jump. Later checks still run, and any
            ' later failure overwrites the message. If no later check fails, this message is the
            ' one thrown at the label.
            If modelInWorkbook.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                    "EvolverApplication_ErrorMessage_EfficientFrontierNotIncludedInProEdition", Nothing, Nothing, Nothing, Nothing)
                exceptionTxt = "The Efficient Frontier analysis cannot be performed, because this feature is not included " &
                    "in the Professional Edition of Evolver."
            End If

        End If

        ' Efficient Frontier with the genetic algorithm, or a model with no enabled adjustable
        ' groups, skips all the range validation in the Else branch. The run goes straight to the
        ' throw point with that message.
        If modelInWorkbook.AnalysisType = OptimizerAnalysisType.EfficientFrontier AndAlso
                DirectCast(modelInWorkbook, OptModel).OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.GeneticAlgorithm Then
            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                    "EvolverApplication_CannotRunEfficientFrontierWithGeneticAlgorithm", Nothing, Nothing, Nothing, Nothing)
            exceptionTxt = "The Efficient Frontier analysis cannot be performed with the Genetic Algorithm selected as the optimization " &
                "engine."

        ElseIf DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups.CountEnabled = 0 Then
            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                    "EvolverApplication_S2403_ValidationError_NoAdjustableCellsSpecified", Nothing, Nothing, Nothing, Nothing)
            exceptionTxt = "No adjustable cells have been specified."

        Else
            ' Empty groups are checked for every group before any range content is examined, so an
            ' empty group is reported ahead of cell-level problems.
            For Each adjustableGroup In DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups
                If adjustableGroup.AdjustableCellRanges.Count = 0 Then 'Check for empty groups
                    userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                        "EvolverApplication_S2404_ValidationError_AdjustableCellGroupWithNoCells", Nothing, Nothing, Nothing, Nothing)
                    exceptionTxt = "Model contains adjustable cell group without any cells in it."
                    GoTo GOTO_ThrowPreOptimizationValidationException
                End If
            Next

            ' Protected formulas are handled for every range, enabled or not, before any cell is
            ' read. If the sheet cannot be unprotected, the run is treated as canceled by the user
            ' and no message is set.
            For Each adjustableGroup In DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups
                For Each adjustableRange In adjustableGroup.AdjustableCellRanges
                    If XLRange.FormulaIsProtected(adjustableRange.AdjustableCells) Then
                        If Not m_Context.ProtectedSheetManager.UnprotectSheet(adjustableRange.AdjustableCells.Worksheet, Nothing) Then
                            operationCanceled = True
                            GoTo GOTO_ThrowPreOptimizationValidationException
                        End If
                    End If
                Next
            Next
            For Each adjustableGroup In DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups
                For Each adjustableRange In adjustableGroup.AdjustableCellRanges
                    ' Disabled ranges are skipped for all remaining per-range checks.
                    If Not adjustableRange.Enabled Then Continue For

                    ' With the Project or Schedule solving method, a discrete step (step size
                    ' above zero) cannot be combined with an excluded minimum.
                    If adjustableGroup.SolvingMethod = OptimizerSolvingMethod.Project Or adjustableGroup.SolvingMethod = OptimizerSolvingMethod.Schedule Then
                        If adjustableRange.DiscreteStepSize > 0 AndAlso adjustableRange.ExcludeMinValue Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                                "EvolverApplication_S2468_ValidationError_DiscreteCellsAndSharpOperators", Nothing, Nothing, Nothing, Nothing)
                            exceptionTxt = "With discrete adjustable cells (cells defined with the step parameter), minimum value cannot be excluded (< operator is not permitted)."
                            GoTo GOTO_ThrowPreOptimizationValidationException
                        End If
                    End If

                    ' A range whose cells were deleted from the sheet comes back as Nothing. That
                    ' is rejected here before its cells are enumerated.
                    If adjustableRange.AdjustableCells Is Nothing Then
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                                "EvolverApplication_S2405_ValidationError_AdjustableCellsDeletedAfterAdded", Nothing, Nothing, Nothing, Nothing)
                        exceptionTxt = "Adjustable cells have been deleted after being added to the model."
                        GoTo GOTO_ThrowPreOptimizationValidationException
                    End If


                    ' Every adjustable cell must hold a numeric value that converts to Double, and
                    ' must not contain a formula. The first cell that fails either test stops
                    ' validation.
                    For Each rng In adjustableRange.AdjustableCells
                        If Not XLRange.CellIsConvertibleToDouble(rng) Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                                        "EvolverApplication_S2406_ValidationError_NonNumericAdjustableCells", Nothing, Nothing, Nothing, Nothing)
                            exceptionTxt = "Model contains non-numeric adjustable cell or cells."
                            GoTo GOTO_ThrowPreOptimizationValidationException
                        End If

                        If rng.HasFormula Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                                    "EvolverApplication_S2407_ValidationError_AdjustableCellsWithFormulas", Nothing, Nothing, Nothing, Nothing)
                            exceptionTxt = "One or more of the adjustable cells in the model contain formulas."
                            GoTo GOTO_ThrowPreOptimizationValidationException
                        End If
                    Next

                    ' If either limit is given as a worksheet range, the limits are later paired
                    ' with adjustable cells by position. The adjustable range must therefore be a
                    ' single contiguous area.
                    If adjustableRange.MinRange Is Nothing And adjustableRange.MaxRange Is Nothing Then
                        'do nothing
                    Else
                        If adjustableRange.AdjustableCells.Areas.Count > 1 Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                            "EvolverApplication_S2408_ValidationError_AdjustableRanngeCannotBeDisjointIf", Nothing, Nothing, Nothing, Nothing)
                            exceptionTxt = "Adjustable range cannot be disjoint if minimum or maximum is defined as range."
                            GoTo GOTO_ThrowPreOptimizationValidationException
                        End If
                    End If

                    ' The minimum and maximum ranges must each have exactly as many cells as the
                    ' adjustable range. This guarantees that index k used in the loops below
                    ' exists in all three ranges.
                    If adjustableRange.MinRange IsNot Nothing AndAlso adjustableRange.MinRange.Cells.CountLarge <> adjustableRange.AdjustableCells.Cells.CountLarge Then
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                        "EvolverApplication_S2409_ValidationError_AdjustableRangeAndMinimumRangeCountMismatch", Nothing, Nothing, Nothing, Nothing)
                        exceptionTxt = "Number of cells in adjustable range does not equal the number of cells in range specifying minimum values."
                        GoTo GOTO_ThrowPreOptimizationValidationException
                    End If
                    If adjustableRange.MaxRange IsNot Nothing AndAlso adjustableRange.MaxRange.Cells.CountLarge <> adjustableRange.AdjustableCells.Cells.CountLarge Then
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                        "EvolverApplication_S2410_ValidationError_AdjustableRangeAndMaximumRangeCountMismatch", Nothing, Nothing, Nothing, Nothing)
                        exceptionTxt = "Number of cells in adjustable range does not equal the number of cells in range specifying maximum values."
                        GoTo GOTO_ThrowPreOptimizationValidationException
                    End If

                    ' All limit failures below report this same message.
                    ExcelErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                         "EvolverApplication_S2411_ValidationError_InvalidMinMaxAdjustableCellLimits", Nothing, Nothing, Nothing, Nothing)
                    ExcelExceptionTxt = "Invalid minimum/maximum limits for adjustable cell values."

                    ' A limit range that was deleted from the sheet is reported with the limit
                    ' message, not the deleted-cells message.
                    If adjustableRange.MinRangeGotDeleted Then
                        userErrMsg = ExcelErrMsg
                        exceptionTxt = ExcelExceptionTxt
                        GoTo GOTO_ThrowPreOptimizationValidationException
                    End If

                    If adjustableRange.MaxRangeGotDeleted Then
                        userErrMsg = ExcelErrMsg
                        exceptionTxt = ExcelExceptionTxt
                        GoTo GOTO_ThrowPreOptimizationValidationException
                    End If

                    ' Every cell of a minimum or maximum limit range must convert to Double.
                    ' Without this, CellToDouble below would return its NaN fallback, and a
                    ' comparison against NaN is always False, so the min-above-max test could not
                    ' fire.
                    If adjustableRange.MinRange IsNot Nothing Then
                        For k = 1 To adjustableRange.MinRange.Cells.CountLarge
                            If Not XLRange.CellIsConvertibleToDouble(adjustableRange.MinRange.Cells(k)) Then
                                userErrMsg = ExcelErrMsg
                                exceptionTxt = ExcelExceptionTxt
                                GoTo GOTO_ThrowPreOptimizationValidationException
                            End If
                        Next
                    End If

                    If adjustableRange.MaxRange IsNot Nothing Then
                        For k = 1 To adjustableRange.MaxRange.Cells.CountLarge
                            If Not XLRange.CellIsConvertibleToDouble(adjustableRange.MaxRange.Cells(k)) Then
                                userErrMsg = ExcelErrMsg
                                exceptionTxt = ExcelExceptionTxt
                                GoTo GOTO_ThrowPreOptimizationValidationException
                            End If
                        Next
                    End If

                    ' Exactly one of the next four blocks runs, one per combination of range-based
                    ' and constant limits. Each block rejects a minimum above its maximum. It then
                    ' calls the discrete-step helper when the step size is positive, and the
                    ' integer helper when the range is integer and the runtime engine is OptQuest.
                    ' Each helper fills the ByRef messages on failure and returns False, which
                    ' jumps to the throw point.
                    If adjustableRange.MinRange IsNot Nothing And adjustableRange.MaxRange IsNot Nothing Then
                        For k = 1 To adjustableRange.AdjustableCells.Cells.CountLarge
                            ' Cells are paired by position. For example, with adjustable A1:A3,
                            ' minimum B1:B3 and maximum C1:C3, k = 2 compares B2 with C2 and fails
                            ' if B2 holds 5 while C2 holds 3.
                            If XLRange.CellToDouble(adjustableRange.MinRange.Cells(k), Double.NaN) > XLRange.CellToDouble(adjustableRange.MaxRange.Cells(k), Double.NaN) Then
                                userErrMsg = ExcelErrMsg
                                exceptionTxt = ExcelExceptionTxt
                                GoTo GOTO_ThrowPreOptimizationValidationException
                            End If
                            If adjustableRange.DiscreteStepSize > 0 Then
                                If Not PreOptimizationValidation_CheckMinMaxWithDiscreteRange(adjustableRange, XLRange.CellToDouble(adjustableRange.MinRange.Cells(k), Double.NaN), XLRange.CellToDouble(adjustableRange.MaxRange.Cells(k), Double.NaN), userErrMsg, exceptionTxt) Then GoTo GOTO_ThrowPreOptimizationValidationException
                            End If

                            If adjustableRange.IsInteger And m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                                If Not PreOptimizationValidation_CheckMinMaxWithIntegerRange_OptQuest(adjustableRange, XLRange.CellToDouble(adjustableRange.MinRange.Cells(k), Double.NaN), XLRange.CellToDouble(adjustableRange.MaxRange.Cells(k), Double.NaN), userErrMsg, exceptionTxt) Then GoTo GOTO_ThrowPreOptimizationValidationException
                            End If

                        Next
                    End If

                    ' Here the constant MinValue applies to every cell and is compared with each
                    ' cell of the maximum range in turn.
                    If adjustableRange.MinRange Is Nothing And adjustableRange.MaxRange IsNot Nothing Then
                        For k = 1 To adjustableRange.AdjustableCells.Cells.CountLarge
                            If adjustableRange.MinValue > XLRange.CellToDouble(adjustableRange.MaxRange.Cells(k), Double.NaN) Then
                                userErrMsg = ExcelErrMsg
                                exceptionTxt = ExcelExceptionTxt
                                GoTo GOTO_ThrowPreOptimizationValidationException
                            End If
                            If adjustableRange.DiscreteStepSize > 0 Then
                                If Not PreOptimizationValidation_CheckMinMaxWithDiscreteRange(adjustableRange, adjustableRange.MinValue, XLRange.CellToDouble(adjustableRange.MaxRange.Cells(k), Double.NaN), userErrMsg, exceptionTxt) Then GoTo GOTO_ThrowPreOptimizationValidationException
                            End If

                            If adjustableRange.IsInteger And m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                                If Not PreOptimizationValidation_CheckMinMaxWithIntegerRange_OptQuest(adjustableRange, adjustableRange.MinValue, XLRange.CellToDouble(adjustableRange.MaxRange.Cells(k), Double.NaN), userErrMsg, exceptionTxt) Then GoTo GOTO_ThrowPreOptimizationValidationException
                            End If
                        Next
                    End If

                    ' Mirror of the previous block: each cell of the minimum range is compared
                    ' with the constant MaxValue.
                    If adjustableRange.MaxRange Is Nothing And adjustableRange.MinRange IsNot Nothing Then
                        For k = 1 To adjustableRange.AdjustableCells.Cells.CountLarge
                            If XLRange.CellToDouble(adjustableRange.MinRange.Cells(k), Double.NaN) > adjustableRange.MaxValue Then
                                userErrMsg = ExcelErrMsg
                                exceptionTxt = ExcelExceptionTxt
                                GoTo GOTO_ThrowPreOptimizationValidationException
                            End If
                            If adjustableRange.DiscreteStepSize > 0 Then
                                If Not PreOptimizationValidation_CheckMinMaxWithDiscreteRange(adjustableRange, XLRange.CellToDouble(adjustableRange.MinRange.Cells(k), Double.NaN), adjustableRange.MaxValue, userErrMsg, exceptionTxt) Then GoTo GOTO_ThrowPreOptimizationValidationException
                            End If

                            If adjustableRange.IsInteger And m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                                If Not PreOptimizationValidation_CheckMinMaxWithIntegerRange_OptQuest(adjustableRange, XLRange.CellToDouble(adjustableRange.MinRange.Cells(k), Double.NaN), adjustableRange.MaxValue, userErrMsg, exceptionTxt) Then GoTo GOTO_ThrowPreOptimizationValidationException
                            End If
                        Next
                    End If

                    ' With both limits constant, there is one comparison for the whole range, so
                    ' no per-cell loop is needed.
                    If adjustableRange.MaxRange Is Nothing And adjustableRange.MinRange Is Nothing Then
                        If adjustableRange.MinValue > adjustableRange.MaxValue Then
                            userErrMsg = ExcelErrMsg
                            exceptionTxt = ExcelExceptionTxt
                            GoTo GOTO_ThrowPreOptimizationValidationException
                        End If
                        If adjustableRange.DiscreteStepSize > 0 Then
                            If Not PreOptimizationValidation_CheckMinMaxWithDiscreteRange(adjustableRange, adjustableRange.MinValue, adjustableRange.MaxValue, userErrMsg, exceptionTxt) Then GoTo GOTO_ThrowPreOptimizationValidationException
                        End If

                        If adjustableRange.IsInteger And m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                            If Not PreOptimizationValidation_CheckMinMaxWithIntegerRange_OptQuest(adjustableRange, adjustableRange.MinValue, adjustableRange.MaxValue, userErrMsg, exceptionTxt) Then GoTo GOTO_ThrowPreOptimizationValidationException
                        End If
                    End If

                Next
            Next

            ' The trial limit is checked only when the progress stopping condition is on. A count
            ' of 10,000,000 passes and 10,000,001 fails. The limit is also passed into the
            ' localized message.
            If DirectCast(m_Context.OptRunInfo.ModelInWorkbook, OptModel).OptimizationSettings.Runtime.ProgressStoppingCondition Then
                If DirectCast(m_Context.OptRunInfo.ModelInWorkbook, OptModel).OptimizationSettings.Runtime.ProgressTrialCount > 10000000 Then
                    userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                        "EvolverApplication_S2470_ValidationError_TrialCountWithProgress", 10000000, Nothing, Nothing, Nothing)
                    exceptionTxt = "Too many trials specified in the progress stopping condition.  The maximum permitted value is " & 10000000 & "."
                    GoTo GOTO_ThrowPreOptimizationValidationException
                End If
            End If

            ' The helper checks run in sequence, and each one runs only if the previous returned
            ' True. The first one to return False stops the chain. The messages it left in the
            ' ByRef arguments are then thrown at the label.
            If PreOptimizationValidation_AdjustableRangesDoNotOverlapWithThemselvesOrMinimumOrMaximum(userErrMsg, exceptionTxt) Then
                If PreOptimizationValidation_CheckSimpleFormatConstraints(userErrMsg, exceptionTxt) Then
                    If PreOptimizationValidation_CheckFormulaConstraints(userErrMsg, exceptionTxt) Then
                        If PreOptimizationValidation_CheckGroupConstraints(userErrMsg, exceptionTxt) Then

                            ' Efficient Frontier needs exactly one constraint carrying Efficient
                            ' Frontier settings. For example, 0 such constraints gives S2473 and 2
                            ' gives S2474. With exactly 1, that constraint must list at least two
                            ' constraining values.
                            If m_Context.OptRunInfo.ModelInWorkbook.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then

                                If DirectCast(m_Context.OptRunInfo.ModelInWorkbook, OptModel).Constraints.CountEfficientFrontierConstraints < 1 Then
                                    userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                                        "EvolverApplication_S2473_ValidationError_NeedOneConstraintForEF", Nothing, Nothing, Nothing, Nothing)
                                    exceptionTxt = "For Efficient Frontier analysis, at least one constraint must contain Efficient Frontier settings.  " &
                                        "No constraint contains such settings."
                                    GoTo GOTO_ThrowPreOptimizationValidationException
                                End If

                                If DirectCast(m_Context.OptRunInfo.ModelInWorkbook, OptModel).Constraints.CountEfficientFrontierConstraints > 1 Then
                                    userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                                        "EvolverApplication_S2474_ValidationError_CannotHaveTwoConstraintsForEF", Nothing, Nothing, Nothing, Nothing)
                                    exceptionTxt = "For Efficient Frontier analysis, exactly one constraint must contain Efficient Frontier settings.  There is more than " &
                                        "one such constraint."
                                    GoTo GOTO_ThrowPreOptimizationValidationException
                                End If

                                ' Only reached when exactly one constraint qualifies, so
                                ' GetEfficientFrontierConstraint is called after its count is
                                ' known to be 1.
                                If DirectCast(DirectCast(m_Context.OptRunInfo.ModelInWorkbook, OptModel).Constraints.GetEfficientFrontierConstraint, OptConstraintInWorkbook).EF_ConstrainingValues.Count < 2 Then
                                    userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                                        "EvolverApplication_S2475_ValidationError_NeedTwoConstrainingValuesForEF", Nothing, Nothing, Nothing, Nothing)
                                    exceptionTxt = "For Efficient Frontier analysis, at least two different constraining values must be specified."
                                    GoTo GOTO_ThrowPreOptimizationValidationException
                                End If

                            End If

                            ' The user message appends the generated list of situations in which
                            ' OptQuest cannot be used. The plain exception text spells out the
                            ' same four situations.
                            If m_Context.OptRunInfo.ModelInWorkbook.AnalysisType = OptimizerAnalysisType.EfficientFrontier And
                                    Not DirectCast(m_Context.OptRunInfo.ModelInWorkbook, OptModel).AdjustableCellGroups.OptimizationSettingsAreCompatibleWithOptQuest Then
                                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                                    "EvolverApplication_S2476_TheEfficientFrontierAnalysisIsNotAvailableInTheFollowingSituations", Nothing, Nothing, Nothing, Nothing) & " " &
                                        OptUtilsGeneral.ListingOfSituationsInWhichOptQuestCannotBeUsed(m_Context)
                                exceptionTxt = "The Efficient Frontier analysis is not available in the following situations: (1) Project solving method is used, " &
                                            "(2) Schedule solving method is used, (3) Order solving method is used for multiple adjustable cell groups, (4) Grouping solving method is used " &
                                            "with the All Groups Must be Used setting."
                            Else
                                ' This clears only the local variable. The model held by
                                ' m_Context.OptRunInfo is unaffected. This branch also runs for
                                ' every analysis type other than Efficient Frontier.
                                modelInWorkbook = Nothing
                            End If
                        End If
                    End If
                End If
            End If
        End If

' Single exit point for all failures. Reaching it with userErrMsg still Nothing and no
' cancellation means validation passed, and the Sub returns normally.
GOTO_ThrowPreOptimizationValidationException:

        ' Cancellation is tested first, so it wins over any message recorded by an earlier
        ' non-jumping check.
        If operationCanceled Then
            Throw New OperationCanceledException
        End If

        If Not userErrMsg Is Nothing Then
            ' GUI runs get the localized message. Other runs get the fixed exception text.
            If m_OptimizationStartedFromGUI Then
                Throw New PalDisplayableException(userErrMsg)
            Else
                Throw New PalException(exceptionTxt)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False as soon as two enabled adjustable ranges overlap, or an enabled adjustable
    ''' range overlaps any enabled range's minimum or maximum limit range. It fills the matching
    ''' ByRef messages before returning. Returns True when no overlap is found.
    ''' </summary>
    Private Function PreOptimizationValidation_AdjustableRangesDoNotOverlapWithThemselvesOrMinimumOrMaximum(ByRef userErrMsg As String, ByRef exceptionTxt As String) As Boolean

        ' i and j select the range being tested (rng). k and n walk over every range to compare it
        ' with.
        Dim i, j, k, n As Integer
        Dim rng As Microsoft.Office.Interop.Excel.Range
        Dim rng2 As Microsoft.Office.Interop.Excel.Range
        Dim modelInWorkbook As OptModelInWorkbook = m_Context.OptRunInfo.ModelInWorkbook

        For i = 0 To DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups.Count - 1
            For j = 0 To DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups(i).AdjustableCellRanges.Count - 1
                ' Disabled ranges are skipped both as the tested range and as the comparison
                ' range.
                If Not DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups(i).AdjustableCellRanges(j).Enabled Then Continue For
                rng = DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups(i).AdjustableCellRanges(j).AdjustableCells
                For k = 0 To DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups.Count - 1
                    For n = 0 To DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups(k).AdjustableCellRanges.Count - 1
                        If Not DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups(k).AdjustableCellRanges(n).Enabled Then Continue For
                        ' Each pair of adjustable ranges is compared once, and a range is never
                        ' compared with itself. For example, with ranges A and B in group 0 and C
                        ' in group 1, A is compared with B and C, B with C, and C with nothing.
                        If k > i Or (k = i And n > j) Then
                            rng2 = DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups(k).AdjustableCellRanges(n).AdjustableCells
                            If XLRange.Overlap(rng, rng2) Then
                                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                                    "EvolverApplication_S2434_ValidationError_AdjustableRangesMustNotOverlap", Nothing, Nothing, Nothing, Nothing)
                                exceptionTxt = "Adjustable ranges must not overlap."
                                Return False
                            End If
                        End If

                        ' The limit checks below have no ordering guard. They compare rng with the
                        ' limit ranges of every enabled range, including rng's own, so a range
                        ' whose own minimum or maximum cell lies inside it also fails.
                        rng2 = DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups(k).AdjustableCellRanges(n).MinRange
                        If rng2 IsNot Nothing AndAlso XLRange.Overlap(rng, rng2) Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                                "EvolverApplication_S2435_ValidationError_CellSpecifyingMinValMustNotBeAdjustable", Nothing, Nothing, Nothing, Nothing)
                            exceptionTxt = "Cell specifying minimum value must not be an adjustable cell."
                            Return False
                        End If
                        rng2 = DirectCast(modelInWorkbook, OptModel).AdjustableCellGroups(k).AdjustableCellRanges(n).MaxRange
                        If rng2 IsNot Nothing AndAlso XLRange.Overlap(rng, rng2) Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.EvolverApplication,
                                "EvolverApplication_S2436_ValidationError_CellSpecifyingMaxValMustNotBeAdjustable", Nothing, Nothing, Nothing, Nothing)
                            exceptionTxt = "Cell specifying maximum value must not be an adjustable cell."
                            Return False
                        End If
                    Next
                Next
            Next
        Next

        ' Clears only the local reference before reporting success.
        modelInWorkbook = Nothing
        Return True

    End Function

End Class
