Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Main.OptUtilsGeneral
Imports Galvator.DT.XLUtil.XLRange

Partial Public Class OptimizationRunServer

#Region "Validation checks before optimization begins"

    ''' <summary>
    ''' Checks enforced constraints for each adjustable cell group.
    ''' </summary>
    ''' <param name="userErrMsg">User-friendly description of the error.</param>
    ''' <param name="exceptionTxt">Friendly description for an exception (unused during optimization).</param> 
    ''' <remarks>Returns true if group constraint data are consistent.</remarks> 
    Private Function PreOptimizationValidation_CheckGroupConstraints(
     ByRef userErrMsg As String, ByRef exceptionTxt As String) As Boolean


        ' groupIDinModel serves as the loop variable of the For Each over groupIDsList below.
        Dim excelGroupNamesRangeValue, groupIDinModel As Double

        ' it is used to check if all adj groups' names are there


        Dim GroupNamesInExcelGroupRange As New Dictionary(Of String, Double)

        ' Disabled groups are skipped. The first failure stops the scan, and the ByRef
        ' messages are assigned only on failure.
        For Each AdjustableCellGroup As OptAdjustableCellGroupInWorkbook In m_Context.OptRunInfo.ModelInWorkbook.AdjustableCellGroups
            'check only if the group is Enabled
            If AdjustableCellGroup.Enabled Then

                ' A group without a constraint range is skipped, so these checks apply only
                ' when a range was given.
                If (AdjustableCellGroup.SolvingMethod = OptimizerSolvingMethod.Project) AndAlso
         (AdjustableCellGroup.ConstraintRange IsNot Nothing) Then
                    If AdjustableCellGroup.ConstraintRange.Areas.Count > 1 Then
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
             "RISKOptimizer_S2412_ValidationError_DisjointProjectConstraintRange")
                        ' userErrMsg is the localized text for the user, while exceptionTxt is
                        ' fixed English text.
                        exceptionTxt = "Range containing project constraints must not be disjoint."
                        Return False
                    End If

                    ' Areas.Count was already limited to 1 above, so Columns.Count here
                    ' describes the single block.
                    If AdjustableCellGroup.ConstraintRange.Columns.Count < 2 Then
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
            "RISKOptimizer_S2413_ValidationError_ProjectConstraintRangeMustHave2Columns")
                        exceptionTxt = "Range containing project constraints must have at least 2 columns."
                        Return False
                    End If

                    For Each cell As Microsoft.Office.Interop.Excel.Range In AdjustableCellGroup.ConstraintRange
                        ' Cells in a project constraint range may be empty or numeric, and any
                        ' other content fails. Both tests run because Or does not
                        ' short-circuit.
                        If Not (CellIsConvertibleToDouble(cell) Or IsEmpty(cell)) Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
            "RISKOptimizer_S2414_ValidationError_NonNumericValuesInProjectConstraintRange")
                            exceptionTxt = "Range with project constraints must not contain non-numeric values."
                            Return False
                        End If
                    Next
                End If

                If (AdjustableCellGroup.SolvingMethod = OptimizerSolvingMethod.Schedule) AndAlso
         (AdjustableCellGroup.ConstraintRange IsNot Nothing) Then
                    If AdjustableCellGroup.ConstraintRange.Areas.Count > 1 Then
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
             "RISKOptimizer_S2415_ValidationError_DisjointScheduleConstraintRange")
                        exceptionTxt = "Range containing schedule constraints must not be disjoint."
                        Return False
                    End If

                    ' A schedule range needs exactly three columns, whereas a project range
                    ' needs at least two.
                    If AdjustableCellGroup.ConstraintRange.Columns.Count <> 3 Then
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
            "RISKOptimizer_S2416_ValidationError_ScheduleConstraintRangeMustHave3Columns")
                        exceptionTxt = "Range containing project constraints must have three columns."
                        Return False
                    End If

                    ' Check the schedule 1st column
                    For Each cell As Microsoft.Office.Interop.Excel.Range In AdjustableCellGroup.ConstraintRange.Columns(1).Cells
                        ' In a schedule range, columns 1 and 3 must hold a number in every
                        ' cell. Column 2 is not checked here.
                        If IsEmpty(cell) Or Not CellIsConvertibleToDouble(cell) Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
             "RISKOptimizer_S2417_ValidationError_ScheduleConstraintsFirstColumn")
                            exceptionTxt = "First column in schedule constraint range must contain numeric values."
                            Return False
                        End If
                    Next

                    ' Check the schedule 3rd column
                    For Each cell As Microsoft.Office.Interop.Excel.Range In AdjustableCellGroup.ConstraintRange.Columns(3).Cells
                        If IsEmpty(cell) Or Not CellIsConvertibleToDouble(cell) Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
             "RISKOptimizer_S2418_ValidationError_ScheduleConstraintsThirdColumn")
                            exceptionTxt = "Third column in schedule constraint range must contain numeric values."
                            Return False
                        End If
                    Next
                End If

                ' Grouping checks run only when a group name range is set.
                If (AdjustableCellGroup.SolvingMethod = OptimizerSolvingMethod.Grouping) AndAlso
         (AdjustableCellGroup.GroupNameRange IsNot Nothing) Then
                    If AdjustableCellGroup.GroupNameRange.Areas.Count > 1 Then
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
             "RISKOptimizer_S2419_ValidationError_GroupNameRangeNonDisjoint")
                        exceptionTxt = "Range containing grouping constraints must not be disjoint."
                        Return False
                    End If

                    'all the adjustable cells in the group should have group id in their rows 
                    '(This was checked  and ensured during the creation the groups.)
                    '--------------next step is to check 
                    '1) each cell in the group name range should be convertible to num (non-empty)
                    '2) the values in the group name range should not be duplicated. 
                    For Each cell As Microsoft.Office.Interop.Excel.Range In AdjustableCellGroup.GroupNameRange.Cells
                        If IsEmpty(cell) Or Not CellIsConvertibleToDouble(cell) Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
           "RISKOptimizer_S2420_ValidationError_GroupNameRangeBadValues")
                            exceptionTxt = "Missing or non-numeric values in range with group names."
                            Return False
                        End If
                    Next

                    ' This duplicate check must stay ahead of the dictionary fill below,
                    ' because Dictionary.Add throws on a key that is already present.
                    If ContainsDuplicateValues(AdjustableCellGroup.GroupNameRange) Then
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
            "RISKOptimizer_S2421_ValidationError_GroupNameRangeHasDuplicates")
                        exceptionTxt = "The range with group names should not contain duplicates."
                        Return False
                    End If

                    'for each name in the group name range--create a dictionary  to check if the group name in Excel is  also in the model
                    'Fill in the dictionary with the GroupID from the ADJ range and the GroupID from the Excel range. These values should be equal.
                    Dim groupIDsList As List(Of Double) =
            GetGroupIDsFromAdjustableCells(CType(AdjustableCellGroup, OptAdjustableCellGroup))

                    ' The dictionary is shared by all groups, so it is emptied here to keep
                    ' names from an earlier group from satisfying this group's lookup.
                    GroupNamesInExcelGroupRange.Clear()

                    '2) check if all the group names in the excel are  in the model
                    For Each cell As Microsoft.Office.Interop.Excel.Range In AdjustableCellGroup.GroupNameRange.Cells
                        ' The NaN default is not expected to apply, because every cell was
                        ' already checked as non-empty and numeric above.
                        excelGroupNamesRangeValue = CellToDouble(cell, Double.NaN)
                        'this is the value in Excel
                        GroupNamesInExcelGroupRange.Add(CStr(excelGroupNamesRangeValue), excelGroupNamesRangeValue)
                    Next

                    'Check if the names of all the groups exist in the Excel or not
                    'and at the same time Check if the name of all the groups is the same as the Excel value
                    For Each groupIDinModel In groupIDsList
                        ' Keys are compared as CStr of the Double on both sides, so a value of
                        ' 3 in a cell and a model ID of 3.0 both give the key "3" and match.
                        If Not GroupNamesInExcelGroupRange.ContainsKey(CStr(groupIDinModel)) Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
             "RISKOptimizer_S2422_ValidationError_GroupNamesFoundInAdjustableCellsMust")
                            exceptionTxt =
             "Group names found in adjustable cells must also be found in the range with group names (empty cells are considered to have zero value)."
                            Return False
                        End If
                    Next
                End If
            End If
        Next

        ' This also returns True when there are no groups or none of them is enabled.
        Return True
    End Function

    ''' <summary>
    ''' Check if discrete values are possible in the range defined by p_min and p_Max
    ''' </summary>
    ''' <param name="p_AdjRange"></param>
    ''' <param name="p_Min"></param>
    ''' <param name="p_Max"></param>
    ''' <param name="userErrMsg">User-friendly description of the error.</param>
    ''' <param name="exceptionTxt">Friendly description for an exception (unused during optimization).</param>
    Private Function PreOptimizationValidation_CheckMinMaxWithDiscreteRange(
     p_AdjRange As OptAdjustableCellRange,
     p_Min As Double,
     p_Max As Double,
     ByRef userErrMsg As String,
     ByRef exceptionTxt As String) As Boolean

        Dim result As Boolean
        If p_AdjRange.ExcludeMaxValue Then
            ' At least two values are needed, namely p_Min and p_Min + step. For example, with
            ' min 0, step 10 and max 10 this passes when the maximum is included (0 and 10)
            ' and fails when it is excluded.
            result = (p_Min + p_AdjRange.DiscreteStepSize < p_Max)
        Else
            result = (p_Min + p_AdjRange.DiscreteStepSize <= p_Max)
        End If
        If Not result Then
            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
             "RISKOptimizer_S1486_ValidationError_DiscreteCellsAtLeastTwoValues")
            exceptionTxt =
     "With discrete adjustable cells (cells defined with the step parameter), at least two possible values " &
     "must be allowed by the definition of the minimum, maximum, and step size."
        ElseIf DiscreteVariable_ThereAreTooManySteps(
     p_Min, p_Max, p_AdjRange.DiscreteStepSize) Then
            result = False
            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
             "RISKOptimizer_S2471_ValidationError_DiscreteVariable_TooManySteps")
            exceptionTxt = "Too many steps in a discrete variable."
        End If
        ' On failure, result is False and both messages come from the same branch.
        Return result
    End Function

    ''' <summary>
    ''' OptQuest-specific check if there are at least two distinct integer values
    ''' possible within a variable's range, given integer variable or range
    ''' in-workbook definition.
    ''' </summary>
    ''' <param name="p_AdjRange">Variable range defined hypothetically in workbook.</param>
    ''' <param name="p_Min"> 
    ''' Actual variable minimum in a scenario (or definition), possibly after processing in
    ''' <see cref="ModelManagement.CombineInWorkbookVarDefInCustomScenarioWithVarRangeBaseDefinitions"/>
    ''' </param>
    ''' <param name="p_Max">Maximum constraint for a representative optimization variable.</param>
    ''' <param name="userErrMsg">User-friendly description of the error.</param>
    ''' <param name="exceptionTxt">Friendly description for an exception (unused during optimization).</param> 
    Private Function PreOptimizationValidation_CheckMinMaxWithIntegerRange_OptQuest(
     p_AdjRange As OptAdjustableCellRange,
     p_Min As Double,
     p_Max As Double,
     ByRef userErrMsg As String,
     ByRef exceptionTxt As String) As Boolean

        Dim result As Boolean
        Dim minimumIntegerInRange As Double
        ' When no integer lies in the range, the check fails. Otherwise the next integer must
        ' also fit: for example, if the smallest permitted integer is 1, a max of 2 passes
        ' when included and fails when excluded.
        If DoubleUtil.GetMinimumIntegerInRange(p_Min, p_Max, p_AdjRange.ExcludeMinValue, p_AdjRange.ExcludeMaxValue,
     minimumIntegerInRange) Then
            If p_AdjRange.ExcludeMaxValue Then
                result = (minimumIntegerInRange + 1) < p_Max
            Else
                result = (minimumIntegerInRange + 1) <= p_Max
            End If
        Else
            result = False
        End If

        If Not result Then
            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
             "RISKOptimizer_S2472_ValidationError_IntegerVariable_AtLeastTwoValues")
            exceptionTxt =
     "With integer adjustable cells, the OptQuest optimization engine requires at least two integer variables " &
     "in the range of permitted values.  It may be possible to use the Genetic optimization engine with the " &
     "current adjustable cell definitions."
        End If
        Return result
    End Function


    ''' <summary>
    ''' Checks integrity of definitions of constraints that use the simple format.
    ''' </summary>
    Private Function PreOptimizationValidation_CheckSimpleFormatConstraints(
     ByRef userErrMsg As String, ByRef exceptionTxt As String) As Boolean

        With m_Context.OptRunInfo.ModelInWorkbook

            ' Only enabled constraints in simple format are checked, and all others are
            ' skipped.
            For Each constraint As OptConstraintInWorkbook In .Constraints
                If constraint.Enabled AndAlso
                       constraint.EntryMode = OptimizerConstraintEntryMode.Simple Then

                    ' Checks for the Simple format of Constraints entry mode

                    Dim rightOperatorIsInfinity As Boolean = (constraint.SimpleEntry_RightOperator =
             OptimizerConstraintOperator.None)
                    Dim leftOperatorIsInfinity As Boolean = (constraint.SimpleEntry_LeftOperator =
             OptimizerConstraintOperator.None)
                    ' A limit range counts only when its operator is not Infinity, so a range
                    ' left over from an earlier entry is ignored once the operator is set to
                    ' Infinity.
                    Dim hasLeftRange As Boolean =
             (constraint.SimpleEntry_LeftOperator <> OptimizerConstraintOperator.None) And
             (constraint.SimpleEntry_LeftRange IsNot Nothing)
                    Dim hasRightRange As Boolean =
             (constraint.SimpleEntry_RightOperator <> OptimizerConstraintOperator.None) And
             (constraint.SimpleEntry_RightRange IsNot Nothing)

                    ' The Or does not short-circuit, so all three conditions are evaluated.
                    ' Neither deletion flag reads the ranges, so a Nothing constrained range
                    ' is still caught here.
                    If (constraint.SimpleEntry_ConstrainedRange Is Nothing) Or
             constraint.SimpleEntry_LeftRange_GotDeleted Or
             constraint.SimpleEntry_RightRange_GotDeleted Then
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
              "RISKOptimizer_S2423_ValidationError_ConstraintWithDeletedRange")
                        exceptionTxt = "Model contains constraint with range that has been deleted."
                        ' possibly in addition to deleted cell(s) within the range
                        Return False
                    End If

                    ' A disjoint constrained range is accepted only when both limits are
                    ' constants or infinity, because limit ranges are matched to the
                    ' constrained cells one by one. This line reads ConstrainedRange.Areas, so
                    ' the Nothing check above must run first.
                    If (hasLeftRange Or hasRightRange) AndAlso
                 (constraint.SimpleEntry_ConstrainedRange.Areas.Count > 1) Then
                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
             "RISKOptimizer_S2425_ValidationError_DisjointRangesNotOKInConstraintsIf")
                        exceptionTxt =
                 "Disjoint ranges not allowed in constraints in which left or right limits are defined in terms of ranges."
                        Return False
                    End If

                    If hasLeftRange Then
                        If constraint.SimpleEntry_LeftRange.Areas.Count > 1 Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                  "RISKOptimizer_S2426_ValidationError_LeftConstraintLimitsDisjoint")
                            exceptionTxt = "Disjoint ranges not allowed in specification of constraint limits."
                            Return False
                        Else
                            ' CountLarge is a 64-bit count, so very large ranges are compared
                            ' without the overflow that Range.Count can raise.
                            If constraint.SimpleEntry_LeftRange.Cells.CountLarge <>
                     constraint.SimpleEntry_ConstrainedRange.Cells.CountLarge Then
                                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                        "RISKOptimizer_S2427_ValidationError_LeftConstraintLimitsCellCount")
                                exceptionTxt =
                     "Different cell counts in constrained range and range specifying constraint limits."
                                Return False
                            Else

                                For Each cell As Microsoft.Office.Interop.Excel.Range In
                         constraint.SimpleEntry_LeftRange.Cells
                                    If Not CellIsConvertibleToDouble(cell) Then
                                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                              "RISKOptimizer_S2428_ValidationError_LeftConstraintLimitCellNonNumeric")
                                        exceptionTxt = "Cell containing left constraint limit value is not numeric."
                                        Return False
                                    ElseIf (CellToDouble(cell, Double.NaN) <= DoubleUtil.VB6NegativeInfinity) _
                                   Or (CellToDouble(cell, Double.NaN) >= DoubleUtil.VB6PositiveInfinity) Then
                                        userErrMsg =
                             m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                              "RISKOptimizer_S2429_ValidationError_LeftConstraintLimitCellValueInvalid")
                                        exceptionTxt = "Left constraint limit value is not valid."
                                        Return False
                                    End If
                                Next
                            End If
                        End If
                    End If

                    If hasRightRange Then
                        If constraint.SimpleEntry_RightRange.Areas.Count > 1 Then
                            userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                  "RISKOptimizer_S2430_ValidationError_RightConstraintLimitsDisjoint")
                            exceptionTxt = "Disjoint ranges not allowed in specification of constraint limits."
                            Return False
                        Else

                            ' Check cell counts of the constrained and the right ranges
                            If constraint.SimpleEntry_RightRange.Cells.CountLarge <>
                     constraint.SimpleEntry_ConstrainedRange.Cells.CountLarge Then
                                userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                        "RISKOptimizer_S2431_ValidationError_RightConstraintLimitsCellCount")
                                exceptionTxt =
                     "Different cell counts in constrained range and range specifying constraint limits."
                                Return False
                            Else

                                For Each cell As Microsoft.Office.Interop.Excel.Range In
                         constraint.SimpleEntry_RightRange.Cells
                                    If Not CellIsConvertibleToDouble(cell) Then
                                        userErrMsg = m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                              "RISKOptimizer_S2432_ValidationError_RightConstraintLimitCellNonNumeric")
                                        exceptionTxt =
                              "Cell containing right constraint limit value is not numeric."
                                        Return False
                                    ElseIf (CellToDouble(cell, Double.NaN) <= DoubleUtil.VB6NegativeInfinity) _
                                   Or (CellToDouble(cell, Double.NaN) >= DoubleUtil.VB6PositiveInfinity) Then
                                        userErrMsg =
                             m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
                              "RISKOptimizer_S2433_ValidationError_RightConstraintLimitCellValueInvalid")
                                        exceptionTxt = "Right constraint limit value is not valid."
                                        Return False
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            Next
        End With
        ' This returns True when no enabled simple-format constraint fails, including when
        ' there are none.
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Wrapper to call other pre-optimization warnings test showing warnings that
    ''' allow us to continue or cancel optimization process.
    ''' </summary>
    Public Sub PreOptimizationWarnings()
        'Optimization warnings are set here before running and the warning is added to
        'runinfo for later display and this does not throw an exception and stop execution

        If m_Context.OptRunInfo.ModelInWorkbook Is Nothing Then
            ' A missing model is treated as a caller error and throws, instead of being
            ' reported as a user warning.
            Throw New PalException("PreOptimizationWarnings, RunInfo.ModelInWorkbook Is Nothing")
        End If

        With m_Context.OptRunInfo.ModelInWorkbook
            For Each adjGroup As OptAdjustableCellGroup In .AdjustableCellGroups
                ' Warnings are raised only for enabled ranges, and the group's own enabled
                ' state is not tested here.
                For Each adjCellRange As OptAdjustableCellRange In adjGroup.AdjustableCellRanges
                    'If the ranges are enabled, add the warnings for optimization
                    If adjCellRange.Enabled Then
                        For Each adjCell As Microsoft.Office.Interop.Excel.Range In adjCellRange.AdjustableCells
                            ' The interop Hidden property comes back as Object, so CBool is
                            ' needed to test it.
                            If CBool(adjCell.EntireRow.Hidden) Then
                                ' A Yes answer leaves the whole method, so the remaining cells
                                ' are not checked and at most one warning is shown per run. A
                                ' No answer throws OperationCanceledException so the caller
                                ' can cancel the run.
                                If m_Context.DisplayAppYesNoQuery(m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
       "RISKOptimizer_S2477_WarningMessage_AdjustableCellHidden", adjCell.AddressLocal(, , , True)), DisplayAlertsOffQueryAction.ReturnTrue) Then
                                    Exit Sub
                                Else
                                    Throw New OperationCanceledException
                                End If
                            End If
                            ' A cell whose row and column are both hidden gets asked about
                            ' only once, because the row branch always exits or throws.
                            If CBool(adjCell.EntireColumn.Hidden) Then
                                If m_Context.DisplayAppYesNoQuery(m_Context.ResourceString(LocalizedStringCategory.RISKOptimizer,
     "RISKOptimizer_S2477_WarningMessage_AdjustableCellHidden", adjCell.AddressLocal(, , , True)), DisplayAlertsOffQueryAction.ReturnTrue) Then
                                    Exit Sub
                                Else
                                    Throw New OperationCanceledException
                                End If
                            End If
                        Next

                    End If
                Next
            Next
        End With
    End Sub
End Class
