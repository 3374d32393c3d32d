' Registers one group of adjustable worksheet cells with the optimization run, for either the
' genetic-algorithm engine or the OptQuest engine. A first pass over the group's enabled cell
' ranges collects each cell's value, address and date formatting. Those are appended to run-wide
' lists and arrays in m_Context.OptRunInfo, where each group's cells take a contiguous block of
' gene indices. A second pass, chosen by the group's solving method, sends bounds or constraints
' for the same cells to the active engine, or to OptQuestSettings. Both passes must visit the
' enabled ranges and cells in the same order, because the second pass finds cells by a running
' index built in the first.
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.Core.EvLib
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Progress
Imports System.Math

Partial Public Class OptimizationRunServer

#Region "Configuration"

    ''' <summary>
    ''' p_AdjustableGroupNum is 1-based; every array slot and engine call below uses
    ''' p_AdjustableGroupNum - 1. The method reads m_Context.OptRunInfo.NumGenes as this group's
    ''' first gene index and then advances it, so groups must be added one after another.
    ''' </summary>
    Private Sub AddOneAdjustableGroup(p_AdjustableGroupNum As Integer, p_AdjustableGroup As OptAdjustableCellGroup, p_CellAddressDequalificationWorksheet As Worksheet)

        'build single array of adjustable cell values and
        'addresses from multiple adjustable cell ranges?
        '--------------------------------------------------------------
        Dim iRange As Integer
        Dim iCell As Integer
        Dim iCellOverall As Integer
        Dim oneAdjustableCellRange As Range
        Dim adjustableCellValues As Double()
        Dim groupConstraintValues As Double()
        Dim adjustableCellAddresses As String()
        Dim effectiveLowerLimit#
        Dim effectiveUpperLimit#
        Dim evlibReturnCode As Short = 0
        Dim oneAdjustableGroupName$ = vbNullString
        Dim oneAdjustableGroupName_Dequalified$ = vbNullString
        Dim adjustableCellsInOneRangeArray As Range()

        ' Only the budget method accumulates adjustableGroupCellSum below; for every other method
        ' the sum stays zero and is never used.
        Dim budgetSolving As Boolean = (p_AdjustableGroup.SolvingMethod = OptimizerSolvingMethod.Budget)

        Dim adjustableGroupCellSum As Double

        ' These are handed to GetRangeEffectiveMinMax in the constraint pass, and only non-Nothing
        ' limit cells are written to the report.
        Dim lowerLimitCell, upperLimitCell As Range
        lowerLimitCell = Nothing
        upperLimitCell = Nothing

        With p_AdjustableGroup

            ' Disabled ranges are skipped here and in every constraint loop below, so the cell
            ' positions of the two passes stay aligned.
            For iRange = 0 To .AdjustableCellRanges.Count - 1
                If .AdjustableCellRanges(iRange).Enabled Then

                    oneAdjustableCellRange = .AdjustableCellRanges(iRange).AdjustableCells

                    ' Each ReDim Preserve grows the arrays by this range's cell count. For
                    ' example, after a 3-cell range iCellOverall is 3, and a following 2-cell
                    ' range grows them to upper bound 4.
                    ReDim Preserve adjustableCellValues(iCellOverall + CInt(oneAdjustableCellRange.CountLarge) - 1)
                    ReDim Preserve adjustableCellAddresses(iCellOverall + CInt(oneAdjustableCellRange.CountLarge) - 1)
                    ReDim Preserve adjustableCellsInOneRangeArray(iCellOverall + CInt(oneAdjustableCellRange.CountLarge) - 1)
                    ' This run-wide array is indexed from the old NumGenes, which is not advanced
                    ' until after the loop. With NumGenes 10 and a first range of 3 cells, it
                    ' grows to upper bound 12.
                    ReDim Preserve m_Context.OptRunInfo.AllAdjustableCells_FormatAsDate(m_Context.OptRunInfo.NumGenes + iCellOverall + CInt(oneAdjustableCellRange.CountLarge) - 1)
                    For Each oneCell As Range In oneAdjustableCellRange
                        iCellOverall += 1
                        ' Empty cells count as 0.0 and add nothing to the budget sum.
                        If XLRange.IsEmpty(oneCell) Then
                            adjustableCellValues(iCellOverall - 1) = 0.0
                        Else
                            If XLRange.CellIsConvertibleToDouble(oneCell) Then
                                ' Only numeric cells add to the budget sum; that sum is later
                                ' given to OptQuest as the group's total.
                                adjustableCellValues(iCellOverall - 1) = XLRange.CellToDouble(oneCell, Double.NaN)
                                If (budgetSolving) Then
                                    adjustableGroupCellSum = adjustableGroupCellSum + adjustableCellValues(iCellOverall - 1)
                                End If
                            Else
                                ' Cells that cannot be read as a number also start at 0.0 and are
                                ' left out of the budget sum.
                                adjustableCellValues(iCellOverall - 1) = 0.0
                            End If
                        End If
                        ' The address is made relative to p_CellAddressDequalificationWorksheet.
                        ' It becomes the gene name and the OptQuest variable name used below.
                        adjustableCellAddresses(iCellOverall - 1) = XLRange.DequalifiedAddress_SupportExcelNames(oneCell, p_CellAddressDequalificationWorksheet, True, False)
                        ' Keeps the cell object at its overall position, so the constraint pass
                        ' can fetch it by the running index iConstrainedCellIndex.
                        adjustableCellsInOneRangeArray(iCellOverall - 1) = oneCell
                        m_Context.OptRunInfo.AllAdjustableCellsList.Add(oneCell)
                        m_Context.OptRunInfo.AllAdjustableCells_FormatAsDate(m_Context.OptRunInfo.NumGenes + iCellOverall - 1) = Dtools.RiskCellIsFormattedAsDate(oneCell)

                    Next
                End If
            Next

            '-- update group arrays after adding new adjustable outputs
            m_Context.OptRunInfo.GroupSolvingMethods(p_AdjustableGroupNum - 1) = .SolvingMethod
            ' The starting index is read before NumGenes is advanced. With 10 genes from earlier
            ' groups and 4 cells here, the start is 10 and NumGenes becomes 14.
            m_Context.OptRunInfo.GroupCellCounts(p_AdjustableGroupNum - 1) = iCellOverall
            m_Context.OptRunInfo.GroupStartingIndices(p_AdjustableGroupNum - 1) = m_Context.OptRunInfo.NumGenes 'starting index is the old number of genes in the run, which this group's genes will start at.
            m_Context.OptRunInfo.NumGenes += iCellOverall

            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                If budgetSolving Then
                    ' Budget group numbers are stored 0-based, in the same list position as their
                    ' cell sum on the next line.
                    OptQuestSettings.BudgetGroups_AdjustableGroupNumbers.Add(p_AdjustableGroupNum - 1)
                    OptQuestSettings.BudgetGroups_CellSums.Add(adjustableGroupCellSum)
                End If
            End If

            ' NumGenes is already advanced, so NumGenes - iCellOverall is this group's start
            ' index. With a start of 10 and 4 cells, slots 10 to 13 get the values.
            ReDim Preserve m_Context.OptRunInfo.AllAdjustableCells_OriginalValues(m_Context.OptRunInfo.NumGenes - 1)
            For iCell = 1 To iCellOverall
                m_Context.OptRunInfo.AllAdjustableCellNames.Add(adjustableCellAddresses(iCell - 1))
                m_Context.OptRunInfo.AllAdjustableCells_OriginalValues(m_Context.OptRunInfo.NumGenes - iCellOverall + iCell - 1) = adjustableCellValues(iCell - 1)
            Next

            '-- set up the chromosome name and the gene names
            oneAdjustableGroupName = OptimizationUtils.ConstructAdjustableGroupName(m_Context, p_AdjustableGroup)

            ' The chromosome array is sized so that this group's 0-based slot is its last slot.
            ReDim Preserve m_Context.OptRunInfo.ChromosomeInfo(p_AdjustableGroupNum - 1)
            With m_Context.OptRunInfo.ChromosomeInfo(p_AdjustableGroupNum - 1)
                .Name = oneAdjustableGroupName
                ' GeneNames gets one entry per collected cell, in the same order as the gene
                ' indices.
                ReDim .GeneNames(UBound(adjustableCellAddresses))
                adjustableCellAddresses.CopyTo(.GeneNames, 0)
            End With

            ' Only the genetic-algorithm engine gets a chromosome here; OptQuest variables are
            ' added in the constraint pass.
            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                '-- create new chromosome of real-valued genes (unless this is a dummy run)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EvPopDefineChromosome(" & m_Context.OptRunInfo.PopHandle & ", " & p_AdjustableGroupNum & ", """ & OptUtilsGeneral.SolvingMethodToEnglishString(p_AdjustableGroup.SolvingMethod) & """, " & iCellOverall & ", originalValues(1))", False)
                ' The collected cell values are passed as the chromosome's starting genes. The
                ' debug log line above shows the 1-based group number, while the call gets the
                ' 0-based one.
                evlibReturnCode = EvLib.EvPopDefineChromosome(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, OptUtilsGeneral.SolvingMethodToEnglishString(p_AdjustableGroup.SolvingMethod), iCellOverall, adjustableCellValues)
                If evlibReturnCode <> 0 Then
                    ' Setup failures are raised with a localized message that carries the
                    ' library's return code.
                    EvLib.ThrowUserFriendlyEvLibException(m_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RISKOptimizer_S2440_ErrorMessage_SettingUpAdjustableCellGroup", Nothing, Nothing, Nothing, Nothing), CInt(evlibReturnCode))
                End If

                OptimizationUtils.SelectAllGeneticOperators(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroup, p_AdjustableGroupNum)

                '-- set the mutation mode
                '   by default.  mutation mode = percent; rate = 5%
                Dim mutMode As Short
                Dim mutRate As Double
                If m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.GAMutationRateIsAuto = True Then
                    mutMode = 1
                    mutRate = 100.0
                Else
                    mutMode = 0
                    mutRate = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.GAMutationRate
                End If
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EvChrSetMutationMode(" & m_Context.OptRunInfo.PopHandle & ", " & p_AdjustableGroupNum & ", " & mutMode & ", " & mutRate & ")", False)
                evlibReturnCode = EvLib.EvChrSetMutationMode(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, mutMode, mutRate)
                If evlibReturnCode <> 0 Then
                    EvLib.ThrowUserFriendlyEvLibException(m_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RISKOptimizer_S2441_ErrorMessage_SettingMutationParameters", Nothing, Nothing, Nothing, Nothing), CInt(evlibReturnCode))
                End If

                '-- set the crossover rate
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EvChrSetCrossoverRate(" & m_Context.OptRunInfo.PopHandle & ", " & p_AdjustableGroupNum & ", " & m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.GACrossoverRate & ")", False)
                evlibReturnCode = EvLib.EvChrSetCrossoverRate(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.GACrossoverRate)
                If evlibReturnCode <> 0 Then
                    ' Unlike the other failures, a crossover failure is raised with the method and
                    ' call names rather than a localized message.
                    EvLib.ThrowEvLibException(m_Context, "AddOneAdjustableGroup", "EvChrSetCrossoverRate", CInt(evlibReturnCode), False)
                End If

            End If

            '-- set constraint conditions
            Dim iConstrainedCellIndex As Integer
            ' Each solving method hands its limits or constraints to the engine differently.
            ' iConstrainedCellIndex starts at zero and counts across all enabled ranges, matching
            ' the first pass.
            Select Case .SolvingMethod
                ' These two methods give each cell its own lower and upper limit, worked out per
                ' range.
                Case OptimizerSolvingMethod.AllCombinationsOfDiscreteValuesShareSameConstraints, OptimizerSolvingMethod.Budget
                    For iRange = 0 To .AdjustableCellRanges.Count - 1
                        If .AdjustableCellRanges(iRange).Enabled Then
                            ' iCell restarts for each range and gives the 1-based position within
                            ' that range. With ranges of 3 and 2 cells, the fourth cell overall
                            ' has iCell 1 and iConstrainedCellIndex 4.
                            iCell = 0
                            oneAdjustableCellRange = .AdjustableCellRanges(iRange).AdjustableCells
                            For iCellInOneDiscreteCellsRange As Integer = 0 To CInt(oneAdjustableCellRange.Cells.CountLarge) - 1
                                iConstrainedCellIndex = iConstrainedCellIndex + 1
                                iCell = iCell + 1
                                Dim adjustableCellsInOneAdjCellRangeID As Range = adjustableCellsInOneRangeArray(iConstrainedCellIndex - 1)
                                ' The limits and limit cells used below for this cell go through
                                ' this call, together with the range's settings and the cell's
                                ' position in it.
                                GetRangeEffectiveMinMax(.AdjustableCellRanges(iRange), iCell, adjustableCellsInOneAdjCellRangeID, effectiveLowerLimit, effectiveUpperLimit, lowerLimitCell, upperLimitCell)
                                If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                                    ' The OQRecipeBudget arrays are parallel, grow by one slot per
                                    ' cell, and are not reset here, so they build up across all
                                    ' groups in the run.
                                    m_Context.OptRunInfo.OQRecipeBudgetCellCount += 1
                                    ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetCellAddresses(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                    ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                    ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                    ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                    ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetIsInteger(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                    ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                    ' External:=True gives an A1 address that includes the
                                    ' workbook and sheet, unlike the dequalified gene name.
                                    m_Context.OptRunInfo.OQRecipeBudgetCellAddresses(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = adjustableCellsInOneAdjCellRangeID.Address(ReferenceStyle:=XlReferenceStyle.xlA1, External:=True)
                                    m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = effectiveLowerLimit
                                    m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = effectiveUpperLimit
                                    m_Context.OptRunInfo.OQRecipeBudgetIsInteger(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = .AdjustableCellRanges(iRange).IsInteger
                                    m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = .AdjustableCellRanges(iRange).DiscreteStepSize
                                    ' This is the cell's gene index, the same formula used below
                                    ' for budget variable positions. With start 10, the third cell
                                    ' gives 14 - 4 + 3 - 1 = 12.
                                    m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = m_Context.OptRunInfo.NumGenes - iCellOverall + iConstrainedCellIndex - 1
                                End If

                                With m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation
                                    ' Each limit that comes from a cell adds one entry to each of
                                    ' the three report lists, so the lists stay the same length.
                                    If Not lowerLimitCell Is Nothing Then 'something in the report.
                                        oneAdjustableGroupName_Dequalified = XLRange.GetWorkbookDequalifiedAddress(lowerLimitCell, m_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook, True, False, True)
                                        .AdjustableCellMinMaxCells.Add(oneAdjustableGroupName_Dequalified)
                                        .AdjustableCellMinMaxCellNumFormatStringsLocal.Add(lowerLimitCell.NumberFormat)
                                        ' CStr formats the limit with the current culture's number
                                        ' format.
                                        .AdjustableCellMinMaxValues.Add(CStr(effectiveLowerLimit))
                                    End If
                                    If Not upperLimitCell Is Nothing Then 'something in the report.
                                        oneAdjustableGroupName_Dequalified = XLRange.GetWorkbookDequalifiedAddress(upperLimitCell, m_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook, True, False, True)
                                        .AdjustableCellMinMaxCells.Add(oneAdjustableGroupName_Dequalified)
                                        .AdjustableCellMinMaxCellNumFormatStringsLocal.Add(upperLimitCell.NumberFormat)
                                        .AdjustableCellMinMaxValues.Add(CStr(effectiveUpperLimit))
                                    End If
                                End With
                                If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EvGeneSetRange(" & m_Context.OptRunInfo.PopHandle & ", " & p_AdjustableGroupNum & ", " & iConstrainedCellIndex & ", " & effectiveLowerLimit & ", " & effectiveUpperLimit & ", " & CShort(If(.AdjustableCellRanges(iRange).IsInteger, 1, 0)) & ")", False)
                                    ' Gene ranges are set by the 0-based position within this
                                    ' chromosome, with the integer flag passed as 1 or 0.
                                    evlibReturnCode = EvLib.EvGeneSetRange(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, iConstrainedCellIndex - 1, effectiveLowerLimit, effectiveUpperLimit, CShort(If(.AdjustableCellRanges(iRange).IsInteger, 1, 0)))
                                    If evlibReturnCode <> 0 Then
                                        EvLib.ThrowEvLibException(m_Context, "AddOneAdjustableGroup", "EvGeneSetRange", CInt(evlibReturnCode), False)
                                    End If

                                Else ' oq recipe
                                    ' A positive step size wins over the integer flag: such a cell
                                    ' becomes a discrete variable even when IsInteger is set.
                                    If .AdjustableCellRanges(iRange).DiscreteStepSize > 0.0 Then
                                        OptQuestSettings.Variable_AddDiscrete(adjustableCellAddresses(iConstrainedCellIndex - 1), effectiveLowerLimit, effectiveUpperLimit, .AdjustableCellRanges(iRange).DiscreteStepSize)
                                    Else
                                        If .AdjustableCellRanges(iRange).IsInteger Then
                                            OptQuestSettings.Variable_AddInteger(adjustableCellAddresses(iConstrainedCellIndex - 1), effectiveLowerLimit, effectiveUpperLimit)
                                        Else
                                            OptQuestSettings.Variable_AddContinuous(adjustableCellAddresses(iConstrainedCellIndex - 1), effectiveLowerLimit, effectiveUpperLimit)
                                        End If
                                    End If

                                    If budgetSolving Then
                                        ' collect OptQuest variable positions for cells adjustable in sum constrained, but still independent groups:
                                        OptQuestSettings.BudgetGroups_VariablePositions.Add((m_Context.OptRunInfo.NumGenes - iCellOverall) + iConstrainedCellIndex - 1)
                                    End If

                                End If
                            Next
                        End If
                    Next

                ' Permutation variables are added only for OptQuest; with the genetic algorithm
                ' this method sets no bounds for this method.
                Case OptimizerSolvingMethod.AllCombinationsOfDiscreteValuesShareNewConstraints
                    If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                        For iRange = 0 To .AdjustableCellRanges.Count - 1
                            If .AdjustableCellRanges(iRange).Enabled Then
                                oneAdjustableCellRange = .AdjustableCellRanges(iRange).AdjustableCells
                                For iCellInOneDiscreteCellsRange As Integer = 0 To oneAdjustableCellRange.Cells.CountLarge - 1
                                    iConstrainedCellIndex = iConstrainedCellIndex + 1
                                    ' Each cell becomes a permutation variable named by its
                                    ' dequalified address, which holds no limits.
                                    OptQuestSettings.Variable_AddPermutation(adjustableCellAddresses(iConstrainedCellIndex - 1))
                                Next
                            End If
                        Next
                    End If

                ' Project constraints apply only to the genetic algorithm; OptQuest stops the
                ' setup with an exception.
                Case OptimizerSolvingMethod.Project
                    If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                        Dim projectConstraints As EvLib.ProjectConstraintsType
                        Dim tmpPrjConstraintArray As Double()
                        ' With no constraint range, an empty 0-by-0 table and no data array are
                        ' passed.
                        If .ConstraintRange Is Nothing Then
                            projectConstraints.numRows = 0
                            projectConstraints.numCols = 0
                            evlibReturnCode = EvLib.EvChrSetConstraints_Project(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, projectConstraints, Nothing)
                        Else
                            ' ConstructConstraintTable fills the data array from the range; the
                            ' table's size is taken from the range's row and column counts.
                            ConstructConstraintTable(.ConstraintRange, tmpPrjConstraintArray, False)
                            projectConstraints.numRows = .ConstraintRange.Rows.Count
                            projectConstraints.numCols = .ConstraintRange.Columns.Count
                            evlibReturnCode = EvLib.EvChrSetConstraints_Project(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, projectConstraints, tmpPrjConstraintArray)
                        End If
                        If evlibReturnCode <> 0 Then
                            EvLib.ThrowUserFriendlyEvLibException(m_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RISKOptimizer_S2442_ErrorMessage_SettingUpProjectConstraints", Nothing, Nothing, Nothing, Nothing), CInt(evlibReturnCode))
                        End If
                    Else
                        Throw New PalException("The project solving method is not supported with OptQuest")
                    End If

                Case OptimizerSolvingMethod.Schedule
                    If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                        Dim scheduleConstraints As EvLib.ScheduleConstraintsType
                        Dim tmpSchConstraintArray As Double()
                        ' The time-block count is set whether or not a constraint range exists;
                        ' only the row count is given for the table.
                        scheduleConstraints.NumTimeBlocks = .NumTimeBlocks
                        If .ConstraintRange Is Nothing Then
                            scheduleConstraints.numRows = 0
                            evlibReturnCode = EvLib.EvChrSetConstraints_Schedule(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, scheduleConstraints, Nothing)
                        Else
                            ' Same table build as for projects, but with the third argument True.
                            ConstructConstraintTable(.ConstraintRange, tmpSchConstraintArray, True)
                            scheduleConstraints.numRows = .ConstraintRange.Rows.Count
                            evlibReturnCode = EvLib.EvChrSetConstraints_Schedule(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, scheduleConstraints, tmpSchConstraintArray)
                        End If
                        If evlibReturnCode <> 0 Then
                            EvLib.ThrowUserFriendlyEvLibException(m_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RISKOptimizer_S2443_ErrorMessage_SettingUpScheduleConstraints", Nothing, Nothing, Nothing, Nothing), CInt(evlibReturnCode))
                        End If
                    Else
                        ' Schedule constraints, like project constraints, are rejected under
                        ' OptQuest.
                        Throw New PalException("The schedule solving method is not supported with OptQuest")
                    End If

                Case OptimizerSolvingMethod.Grouping
                    Dim groupIDs As List(Of Double) = Nothing
                    If .GroupNameRange Is Nothing Then
                        ' Without a group-name range, the group IDs come from the adjustable cells
                        ' themselves.
                        groupIDs = OptUtilsGeneral.GetGroupIDsFromAdjustableCells(p_AdjustableGroup)
                    Else
                        groupConstraintValues = XLRange.Read1DimensionalDoubleArrayFromRange(.GroupNameRange)
                        ' Where drops every NaN value. Example: {NaN, NaN, 3, NaN,
                        ' 5} gives {3, 5}, so NumGroups would be 2.
                        groupIDs = (groupConstraintValues.Where(Function(x) Not Double.IsNaN(x))).ToList
                    End If

                    If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                        Dim groupConstraints As EvLib.GroupingConstraintsType
                        ' The ID array passed below has exactly NumGroups entries, because both
                        ' come from the same filtered list.
                        groupConstraints.NumGroups = groupIDs.Count 'assume that groupConstraints Is alway single column of IDs for now, In future determine from the size of group constraint array.
                        ' The all-groups flag is passed as 1 or 0.
                        groupConstraints.AllGroupsMustBePresentInChromosome = If(p_AdjustableGroup.AllGroupsMustBeUsed, 1, 0)
                        evlibReturnCode = EvLib.EvChrSetConstraints_Grouping(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, groupConstraints, groupIDs.ToArray())
                        If evlibReturnCode <> 0 Then
                            EvLib.ThrowUserFriendlyEvLibException(m_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RISKOptimizer_S2444_ErrorMessage_SettingUpGroupNames", Nothing, Nothing, Nothing, Nothing), CInt(evlibReturnCode))
                        End If
                    Else
                        ' This option is checked before any OptQuest variable is added, so a
                        ' rejected group leaves no partial variables.
                        If p_AdjustableGroup.AllGroupsMustBeUsed Then
                            Throw New PalException("OptQuest does not support the AllGroupsMustBeUsed option.")
                        End If

                        For iRange = 0 To .AdjustableCellRanges.Count - 1
                            If .AdjustableCellRanges(iRange).Enabled Then

                                oneAdjustableCellRange = .AdjustableCellRanges(iRange).AdjustableCells
                                For iCell = 1 To oneAdjustableCellRange.Cells.CountLarge
                                    iConstrainedCellIndex += 1
                                    '(FIX 3-7401) `n -> `n+1 because `1` is a valid group ID.
                                    ' this is OptQuest syntax
                                    OptQuestSettings.Variable_AddDesign(adjustableCellAddresses(iConstrainedCellIndex - 1), m_Context.OptRunInfo.GroupingManager.GroupInterfaceIDCount + 1, m_Context.OptRunInfo.GroupingManager.GroupInterfaceIDCount + groupIDs.Count, 1)
                                Next
                            End If
                        Next

                        ' This group's IDs are added only after its variables are built, so the
                        ' count read above covers earlier groups alone.
                        For Each groupID As Double In groupIDs
                            ' Each group ID is stored together with the 1-based group number it
                            ' belongs to.
                            m_Context.OptRunInfo.GroupingManager.AddInterfaceID(groupID, p_AdjustableGroupNum)
                        Next
                    End If
            End Select

        End With
    End Sub

#End Region ' Configuration of Optimization

End Class
