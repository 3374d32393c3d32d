Imports System
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Excel
Imports Galvator.Evolver.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native


Partial Public Class OptimizationRunServer

#Region " Pre-optimization"

    ''' <summary>
    ''' Returns False at the first enabled formula constraint whose formula lost a reference.
    ''' The two ByRef messages are set only on failure and are left untouched on success.
    ''' Disabled constraints are not checked.
    ''' </summary>
    Private Function PreOptimizationValidation_CheckFormulaConstraints(ByRef userErrMsg As String, ByRef exceptionTxt As String) As Boolean

        For Each optconstraint As OptConstraintInWorkbook In m_Context.OptRunInfo.ModelInWorkbook.Constraints
            If optconstraint.Enabled AndAlso optconstraint.EntryMode = OptimizerConstraintEntryMode.Formula Then
                If optconstraint.FormulaHasMissingReference Then
                    userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2423_ValidationError_ConstraintWithDeletedRange")
                    exceptionTxt = "Model contains constraint with range that has been deleted."
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Validates the extra ranges used by project, schedule and group-permutation groups in
    ''' enabled groups. Returns False at the first problem found, with both messages set.
    ''' </summary>
    Private Function PreOptimizationValidation_CheckGroupConstraints(ByRef userErrMsg As String, ByRef exceptionTxt As String) As Boolean
        Dim rng As Range
        Dim groupNameIDs As New Dictionary(Of String, Double)

        For Each adjCellGroup As OptAdjustableCellGroupInWorkbook In m_Context.OptRunInfo.ModelInWorkbook.AdjustableCellGroups
            If adjCellGroup.Enabled Then
                If adjCellGroup.SolvingMethod = OptimizerSolvingMethod.Project Then
                    ' A group with no constraint range has nothing to validate and passes.
                    If adjCellGroup.ConstraintRange IsNot Nothing Then
                        ' A multi-area range is rejected before its columns are counted.
                        ' Range.Columns on a multi-area range reports only the first area, so
                        ' the column test below holds only after this check.
                        If adjCellGroup.ConstraintRange.Areas.Count > 1 Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2412_ValidationError_DisjointProjectConstraintRange")
                            exceptionTxt = "Range containing project constraints must not be disjoint."
                            Return False
                        End If
                        If adjCellGroup.ConstraintRange.Columns.Count < 2 Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2413_ValidationError_ProjectConstraintRangeMustHave2Columns")
                            exceptionTxt = "Range containing project constraints must have at least 2 columns."
                            Return False
                        End If
                        For Each rng In adjCellGroup.ConstraintRange
                            ' Project constraint cells may be empty or numeric; a cell holding
                            ' anything else fails. Or evaluates both calls for every cell.
                            If Not (XLRange.CellIsConvertibleToDouble(rng) Or XLRange.IsEmpty(rng)) Then
                                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2414_ValidationError_NonNumericValuesInProjectConstraintRange")
                                exceptionTxt = "Range with project constraints must not contain non-numeric values."
                                Return False
                            End If
                        Next
                    End If
                End If

                If adjCellGroup.SolvingMethod = OptimizerSolvingMethod.Schedule Then
                    If adjCellGroup.ConstraintRange IsNot Nothing Then
                        If adjCellGroup.ConstraintRange.Areas.Count > 1 Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2415_ValidationError_DisjointScheduleConstraintRange")
                            exceptionTxt = "Range containing schedule constraints must not be disjoint."
                            Return False
                        End If
                        ' Schedule ranges need exactly three columns, whereas project ranges
                        ' only need at least two. Only the first and third columns are checked
                        ' for values below; the second column is not inspected.
                        If adjCellGroup.ConstraintRange.Columns.Count <> 3 Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2416_ValidationError_ScheduleConstraintRangeMustHave3Columns")
                            exceptionTxt = "Range containing project constraints must have three columns."
                            Return False
                        End If
                        For Each rng In adjCellGroup.ConstraintRange.Columns(1).Cells
                            ' Unlike project constraints, schedule cells in the checked
                            ' columns may not be empty.
                            If XLRange.IsEmpty(rng) Or Not XLRange.CellIsConvertibleToDouble(rng) Then
                                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2417_ValidationError_ScheduleConstraintsFirstColumn")
                                exceptionTxt = "First column in schedule constraint range must contain numeric values."
                                Return False
                            End If
                        Next
                        For Each rng In adjCellGroup.ConstraintRange.Columns(3).Cells
                            If XLRange.IsEmpty(rng) Or Not XLRange.CellIsConvertibleToDouble(rng) Then
                                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2418_ValidationError_ScheduleConstraintsThirdColumn")
                                exceptionTxt = "Third column in schedule constraint range must contain numeric values."
                                Return False
                            End If
                        Next
                    End If
                End If

                If adjCellGroup.SolvingMethod = OptimizerSolvingMethod.Grouping Then
                    If adjCellGroup.GroupNameRange IsNot Nothing Then
                        If adjCellGroup.GroupNameRange.Areas.Count > 1 Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2419_ValidationError_GroupNameRangeNonDisjoint")
                            exceptionTxt = "Range containing grouping constraints must not be disjoint."
                            Return False
                        End If
                        For Each rng In adjCellGroup.GroupNameRange.Cells
                            ' Group name cells must all be non-empty and numeric before
                            ' duplicates are looked for and IDs are read.
                            If XLRange.IsEmpty(rng) Or (Not XLRange.CellIsConvertibleToDouble(rng)) Then
                                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2420_ValidationError_GroupNameRangeBadValues")
                                exceptionTxt = "Missing or non-numeric values in range with group names."
                                Return False
                            End If
                        Next
                        If XLRange.ContainsDuplicateValues(adjCellGroup.GroupNameRange) Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2421_ValidationError_GroupNameRangeHasDuplicates")
                            exceptionTxt = "The range with group names should not contain duplicates."
                            Return False
                        End If

                        ' Check that elements of adjustable cell are found in range with group names.
                        Dim groupNameIDsInCells As List(Of Double) = OptUtilsGeneral.GetGroupIDsFromAdjustableCells(adjCellGroup)
                        ' One dictionary is reused for every permutation group. Clearing it
                        ' here keeps IDs from an earlier group from satisfying the lookup for
                        ' this one.
                        groupNameIDs.Clear()
                        For Each rng In adjCellGroup.GroupNameRange.Cells
                            Dim groupID As Double = XLRange.CellToDouble(rng, Double.NaN)
                            ' Dictionary.Add throws on a repeated key. This loop runs only
                            ' after the duplicate check above has passed, and every cell is
                            ' already known to be non-empty and numeric, so the NaN fallback
                            ' is not expected here.
                            groupNameIDs.Add(groupID, groupID)
                        Next
                        For Each nameID As Double In groupNameIDsInCells
                            ' Every group ID found in the adjustable cells must appear in the
                            ' group name range. Extra names in the range that no cell uses are
                            ' allowed.
                            If Not groupNameIDs.ContainsKey(nameID) Then
                                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2422_ValidationError_GroupNamesFoundInAdjustableCellsMust")
                                exceptionTxt = "Group names found in adjustable cells must also be found in the range with group names (empty cells are considered to have zero value)."
                                Return False
                            End If
                        Next
                    End If
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns False with both messages set when fewer than two discrete values fit, or when
    ''' the step count is too large.
    ''' </summary>
    Private Function PreOptimizationValidation_CheckMinMaxWithDiscreteRange(p_AdjRange As OptAdjustableCellRange,
                                                                            p_Min As Double,
                                                                            p_Max As Double,
                                                                            ByRef userErrMsg As String,
                                                                            ByRef exceptionTxt As String) As Boolean
        ' Check that at least two values are allowed by the minimum, the step size and the maximum -- accounting
        '     for the possibility that the maximum is excluded -- and,
        '     if so, that there are not too many possible steps.

        Dim valid As Boolean
        ' The step is added to the minimum, and the result must still be an allowed value.
        ' With min 0, step 5 and max 5, the values 0 and 5 pass when the maximum is included
        ' (0 + 5 <= 5). When the maximum is excluded, 5 < 5 fails and only 0 remains.
        If p_AdjRange.ExcludeMaxValue Then
            valid = (p_Min + p_AdjRange.DiscreteStepSize < p_Max)
        Else
            valid = (p_Min + p_AdjRange.DiscreteStepSize <= p_Max)
        End If

        If Not valid Then
            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S1486_ValidationError_DiscreteCellsAtLeastTwoValues")
            exceptionTxt = "With discrete adjustable cells (cells defined with the step parameter), at least two possible values must be allowed by the definition of the minimum, maximum, and step size."
        Else
            ' The too-many-steps test runs only once at least two values are known to exist,
            ' so a single failure message is produced.
            If OptUtilsGeneral.DiscreteVariable_ThereAreTooManySteps(p_Min, p_Max, p_AdjRange.DiscreteStepSize) Then
                valid = False
                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2471_ValidationError_DiscreteVariable_TooManySteps")
                exceptionTxt = "Too many steps in a discrete variable."
            End If
        End If

        Return valid
    End Function

    ''' <summary>
    ''' Used for OptQuest only; the message points the user to the Genetic engine, which accepts
    ''' these bounds.
    ''' </summary>
    Private Function PreOptimizationValidation_CheckMinMaxWithIntegerRange_OptQuest(p_AdjRange As OptAdjustableCellRange,
                                                                                    p_Min As Double,
                                                                                    p_Max As Double,
                                                                                    ByRef userErrMsg As String,
                                                                                    ByRef exceptionTxt As String) As Boolean
        ' OptQuest -- check that there are at least two integers allowed by the minimum, maximum, and whether or not these are excluded

        Dim valid As Boolean
        Dim minimumInteger As Double
        ' The bounds are widened to the first permitted integer, and then one more integer
        ' must fit. If the smallest permitted integer is 3 and the max is 4, the check passes
        ' when 4 is included (3 + 1 <= 4) and fails when it is excluded. A False return from
        ' the helper fails the check outright.
        If DoubleUtil.GetMinimumIntegerInRange(p_Min, p_Max, p_AdjRange.ExcludeMinValue, p_AdjRange.ExcludeMaxValue, minimumInteger) Then
            If p_AdjRange.ExcludeMaxValue Then
                valid = (minimumInteger + 1.0 < p_Max)
            Else
                valid = (minimumInteger + 1.0 <= p_Max)
            End If
        Else
            valid = False
        End If

        If Not valid Then
            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2472_ValidationError_IntegerVariable_AtLeastTwoValues")
            exceptionTxt = "With integer adjustable cells, the OptQuest optimization engine requires at least two integer variables in the range of permitted values.  It may be possible to use the Genetic optimization engine with the current adjustable cell definitions."
        End If

        Return valid
    End Function

    ''' <summary>
    ''' Checks enabled simple-entry constraints in order: deleted ranges, then disjoint ranges,
    ''' then the left limits, then the right limits. It stops at the first failure.
    ''' </summary>
    Private Function PreOptimizationValidation_CheckSimpleFormatConstraints(ByRef userErrMsg As String, ByRef exceptionTxt As String) As Boolean
        Dim leftHandSideLimitIsDefinedInTermsOfAnotherRange As Boolean
        Dim rightHandSideLimitIsDefinedInTermsOfAnotherRange As Boolean
        Dim definedInTermsOfAnotherRange As Boolean
        Dim rng As Range

        For Each optconstraint As OptConstraintInWorkbook In m_Context.OptRunInfo.ModelInWorkbook.Constraints
            If optconstraint.Enabled AndAlso optconstraint.EntryMode = OptimizerConstraintEntryMode.Simple Then

                leftHandSideLimitIsDefinedInTermsOfAnotherRange = False
                rightHandSideLimitIsDefinedInTermsOfAnotherRange = False
                Dim leftHandSideConstraintIsSpecified As Boolean = optconstraint.SimpleEntry_RightOperator = OptimizerConstraintOperator.None
                Dim rightHandSideConstraintIsSpecified As Boolean = optconstraint.SimpleEntry_LeftOperator = OptimizerConstraintOperator.None
                ' A limit counts as range-based only when its operator is constrained and a
                ' range is set. A range left behind with a NotConstrained operator is ignored
                ' by all checks below.
                If Not (optconstraint.SimpleEntry_LeftOperator = OptimizerConstraintOperator.None) And (optconstraint.SimpleEntry_LeftRange IsNot Nothing) Then
                    leftHandSideLimitIsDefinedInTermsOfAnotherRange = True
                End If
                If Not (optconstraint.SimpleEntry_RightOperator = OptimizerConstraintOperator.None) And (optconstraint.SimpleEntry_RightRange IsNot Nothing) Then
                    rightHandSideLimitIsDefinedInTermsOfAnotherRange = True
                End If

                ' A deleted left or right range fails the constraint even when its operator is
                ' NotConstrained. The Or operators evaluate every operand, but none of them
                ' dereferences the constrained range.
                If ((optconstraint.SimpleEntry_ConstrainedRange Is Nothing Or _
                     (optconstraint.SimpleEntry_LeftRange_GotDeleted) Or _
                     (optconstraint.SimpleEntry_RightRange_GotDeleted))) Then

                    ' Condition 40 - S2423 - Model contains a constraint whose range has been deleted.
                    userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2423_ValidationError_ConstraintWithDeletedRange")
                    exceptionTxt = "Model contains constraint with range that has been deleted."
                    Return False

                ElseIf leftHandSideLimitIsDefinedInTermsOfAnotherRange Or rightHandSideLimitIsDefinedInTermsOfAnotherRange Then
                    If (optconstraint.SimpleEntry_ConstrainedRange.Areas.Count > 1) Then
                        ' Condition 42 - S2425 - Model contains a constraint defined using simple format, in which the constrained range and either of the ranges specifying the left- or right-hand sides are disjoint.
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2425_ValidationError_DisjointRangesNotOKInConstraintsIf")
                        exceptionTxt = "Disjoint ranges not allowed in constraints in which left or right limits are defined in terms of ranges."
                        Return False
                    End If
                End If

                'Check if min limit values are defined using a range.   Make sure min limit values are numeric.
                If leftHandSideLimitIsDefinedInTermsOfAnotherRange Then
                    If (optconstraint.SimpleEntry_LeftRange.Areas.Count > 1) Then
                        ' Condition 43 - S2426 - Model contains a constraint in which greater-than-or-equal-to or between-or-equal constraint limits are defined as a range in which there are disjoint rectangular sub-ranges.
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2426_ValidationError_LeftConstraintLimitsDisjoint")
                        exceptionTxt = "Disjoint ranges not allowed in specification of constraint limits."
                        Return False
                    End If
                    ' The limit range is paired with the constrained range by cell count only,
                    ' not by shape. A 1x3 limit range matches a 3x1 constrained range.
                    ' CountLarge is used because Count can overflow on very large ranges.
                    If optconstraint.SimpleEntry_LeftRange.Cells.CountLarge <> optconstraint.SimpleEntry_ConstrainedRange.Cells.CountLarge Then
                        ' Condition 44 - S2427 - Model contains a constraint in which the greater-than-or-equal-to constraint limits are defined as a range, and the number of cells the range specifying the constraint limits contains is different than that in the constrained range.
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2427_ValidationError_LeftConstraintLimitsCellCount")
                        exceptionTxt = "Different cell counts in constrained range and range specifying constraint limits."
                        Return False
                    End If

                    For Each rng In optconstraint.SimpleEntry_LeftRange.Cells
                        If Not XLRange.CellIsConvertibleToDouble(rng) Then
                            ' Condition 45 - S2428 - Model contains a constraint in which either the greater-or-equal-to or between-or-equal constraint limits are defined as a range, and any cell in the range defining the constraint limit contains a non-numeric value.
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2428_ValidationError_LeftConstraintLimitCellNonNumeric")
                            exceptionTxt = "Cell containing left constraint limit value is not numeric."
                            Return False
                        End If
                        ' Values at or beyond the VB6 infinity sentinels are rejected as out
                        ' of range. Any comparison with NaN is false, so a NaN result would
                        ' not trip this test; the convertibility test above is what rejects
                        ' non-numeric cells.
                        If (XLRange.CellToDouble(rng, Double.NaN) <= DoubleUtil.VB6NegativeInfinity Or XLRange.CellToDouble(rng, Double.NaN) >= DoubleUtil.VB6PositiveInfinity) Then
                            ' Condition 46 - S2429 - Model contains a constraint in which either the greater-or-equal-to or between-or-equal constraint limits are defined as a range, and any cell in the range defining the constraint limit contains a valid numerical value that is out of range.
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2429_ValidationError_LeftConstraintLimitCellValueInvalid")
                            exceptionTxt = "Left constraint limit value is not valid."
                            Return False
                        End If
                    Next
                End If

                'Check if max constraint limits have been defined in terms of a range.  Make sure max limit values are numeric.
                If rightHandSideLimitIsDefinedInTermsOfAnotherRange Then
                    ' Mirrors the left-limit checks for the right-hand limit range.
                    If optconstraint.SimpleEntry_RightRange.Areas.Count > 1 Then
                        ' Condition 47 - S2430 - Model contains a constraint in which lesser-than-or-equal-to or between-or-equal constraint limits are defined as a range in which there are disjoint rectangular sub-ranges.
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2430_ValidationError_RightConstraintLimitsDisjoint")
                        exceptionTxt = "Disjoint ranges not allowed in specification of constraint limits."
                        Return False
                    End If
                    If optconstraint.SimpleEntry_RightRange.Cells.CountLarge <> optconstraint.SimpleEntry_ConstrainedRange.Cells.CountLarge Then
                        ' Condition 48 - S2431 - Model contains a constraint in which the lesser-than-or-equal-to constraint limits are defined as a range, and the number of cells the range specifying the constraint limits contains is different than that in the constrained range.
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2431_ValidationError_RightConstraintLimitsCellCount")
                        exceptionTxt = "Different cell counts in constrained range and range specifying constraint limits."
                        Return False
                    End If
                    For Each rng In optconstraint.SimpleEntry_RightRange.Cells
                        If Not XLRange.CellIsConvertibleToDouble(rng) Then
                            ' Condition 49 - S2432 - Model contains a constraint in which either the lesser-or-equal-to or between-or-equal constraint limits are defined as a range, and any cell in the range defining the constraint limit contains a non-numeric value.
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2432_ValidationError_RightConstraintLimitCellNonNumeric")
                            exceptionTxt = "Cell containing right constraint limit value is not numeric."
                            Return False
                        End If
                        If (XLRange.CellToDouble(rng, Double.NaN) <= DoubleUtil.VB6NegativeInfinity Or XLRange.CellToDouble(rng, Double.NaN) >= DoubleUtil.VB6PositiveInfinity) Then
                            ' Condition 50 - S2433 - Model contains a constraint in which either the lesser-or-equal-to or between-or-equal constraint limits are defined as a range, and any cell in the range defining the constraint limit contains a valid numerical value that is out of range.
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage, "EvolverApplication_S2433_ValidationError_RightConstraintLimitCellValueInvalid")
                            exceptionTxt = "Right constraint limit value is not valid."
                            Return False
                        End If
                    Next
                End If

            End If
        Next

        Return True
    End Function

    ''' Called at start of a run to raise questions or warnings.
    Public Sub PreOptimizationWarnings()
        Dim modelInWorkbook As OptModelInWorkbook = m_Context.OptRunInfo.ModelInWorkbook
        If modelInWorkbook Is Nothing Then
            ' Without a model there is nothing to scan, so this is treated as an internal
            ' error rather than a user message.
            Throw New Galvator.DT.Core.PalException("PreOptimizationWarnings, RunInfo.ModelInWorkbook Is Nothing")
        End If

        Dim adjCellRange As OptAdjustableCellRange
        Dim cell As Range

        ' Only each range's Enabled flag is tested here; the group's own Enabled flag is not.
        For Each adjCellGroup As OptAdjustableCellGroup In modelInWorkbook.AdjustableCellGroups
            For Each adjCellRange In adjCellGroup.AdjustableCellRanges
                If adjCellRange.Enabled Then

                    For Each cell In adjCellRange.AdjustableCells
                        ' Answering Yes at the first hidden cell ends the whole method, so no
                        ' later hidden cell is asked about. Answering No throws
                        ' OperationCanceledException, which the caller must let through to
                        ' cancel the run. The row is tested before the column, so a cell
                        ' hidden both ways gets one prompt.
                        If CBool(cell.EntireRow.Hidden) Then
                            If m_Context.DisplayAppYesNoQuery(
                                m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage,
                                                         "EvolverApplication_S2477_WarningMessage_AdjustableCellHidden",
                                                         cell.AddressLocal(System.Reflection.Missing.Value, System.Reflection.Missing.Value, XlReferenceStyle.xlA1, True, Type.Missing)),
                                DisplayAlertsOffQueryAction.ReturnTrue) Then
                                ' The user chose "Yes": go on with the run.
                                Return
                            Else
                                ' The user chose "No": cancel the run.
                                Throw New OperationCanceledException()
                            End If
                        End If
                        If CBool(cell.EntireColumn.Hidden) Then
                            If m_Context.DisplayAppYesNoQuery(
                                m_Context.ResourceString(LocalizedStringCategory.UserErrorMessage,
                                                         "EvolverApplication_S2477_WarningMessage_AdjustableCellHidden",
                                                         cell.AddressLocal(System.Reflection.Missing.Value, System.Reflection.Missing.Value, XlReferenceStyle.xlA1, True, Type.Missing)),
                                DisplayAlertsOffQueryAction.ReturnTrue) Then
                                ' The user chose "Yes": go on with the run.
                                Return
                            Else
                                ' The user chose "No": cancel the run.
                                Throw New OperationCanceledException()
                            End If
                        End If
                    Next

                End If
            Next
        Next

    End Sub

#End Region

End Class
