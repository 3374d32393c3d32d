' Registers one adjustable cell group of an optimization model with the chosen engine, either the
' genetic algorithm library or OptQuest. AddOneAdjustableGroup first walks the group's enabled
' ranges cell by cell, collecting current values, dequalified addresses and date-format flags, and
' appends them to run state shared through m_Context.OptRunInfo, where NumGenes is a running gene
' count across groups. It then records the group's solving method, cell count and starting gene
' index and defines the chromosome or OptQuest budget group. Last, per solving method, it hands
' the engine bounds, permutation variables, project or schedule constraints, or grouping IDs.
' Groups take a 1-based number and must be added in ascending order, because each one starts at
' the current NumGenes and ChromosomeInfo is resized to the current group's index.
Imports Galvator.DT.Core
Imports Galvator.DT.Core.EvLib
Imports Galvator.DT.XLUtil
Imports Galvator.DT.XLUtil.Dtools
Imports Galvator.DT.XLUtil.XLRange
Imports Galvator.Evolver.Main
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class OptimizationRunServer

#Region "SS_Def"

#Region "Member vars"

    'The context object for this runtime.  Set using Initialize() during construction.

#End Region

#End Region

#Region "AdjustableCellGroups"

    'Cells must not include  ALL CELLS PER GROUP MUST BE CONTIGUOUSLY ARRANGED IN PARENT CELLS. 
    Private Sub AddOneAdjustableGroup(ByVal p_AdjustableGroupNum As Integer, _
           ByVal p_AdjustableGroup As OptAdjustableCellGroup, ByVal p_CellAddressDequalificationWorksheet As Excel.Worksheet)
        'This routine adds the number of cells for an adjustable cell group to the total
        'number of genes and assigns the properties to those cells. We know the # of cells
        'with final routine.

        '--------
        'Recall: Must deal with improper columns/rows in adjustable cell range address
        'Internal representation of multi-dimensional array CellValue(r,c)
        'Internal representation of multi-dimensional array MinValue(r,c)
        'Internal representation of multi-dimensional array MaxValue(r,c)
        'MinValue and MaxValue can be single numbers (not arrays)
        '--------

        'The number of cells in the cell range. 
        Dim TotalCellsInGroup As Integer
        Dim AdjustableCellRangeNum As Integer
        ' CellNumInRange is the 1-based position of a cell within its own range. It is reset for
        ' each range and passed to GetRangeEffectiveMinMax.
        Dim CellNumInRange As Integer
        Dim RowNum As Integer  'running total of rows scanned in parent cells for group 
        ' ColNum is never reset in this method, so it starts at zero. In whichever Select Case
        ' branch runs, it counts cells across all enabled ranges, which keeps it in step with the
        ' order used to fill AllRanges and AdjustableCellAddresses in the first pass.
        Dim ColNum As Integer  'running total of columns scanned 

        'Working storage for setting range min and max
        Dim CurrentRoundedMin As Double
        Dim CurrentRoundedMax As Double

        ' Reassigned to each enabled range in turn, once in the first pass and again in each
        ' per-method pass below.
        Dim CellRange As Excel.Range


        'Variables used for ALL CELLS PER GROUP MUST BE CONTIGUOUSLY PLACED IN PARENT CELLS 
        Dim AllCellValues() As Double = Nothing
        ' Reused as the output buffer for project and schedule constraint tables and for group IDs
        ' read from GroupNameRange.
        Dim RangeValues() As Double = Nothing
        'Arrays of implicity adjustable cell names for each adjustable group.
        Dim AdjustableCellAddresses() As String = Nothing
        ' Holds the return code of each engine call; any nonzero code is turned into an exception
        ' straight away.
        Dim status As Short
        Dim OneRange As Excel.Range

        Dim currentMutationRate As Double
        Dim currentMutationMode As Short
        Dim groupName As String = ""
        Dim MinMaxCellAddress As String = ""

        ' Per-cell ranges stored in gene order, so the Recipe/Budget pass can fetch a cell by
        ' position through ColNum instead of enumerating the range again.
        Dim AllRanges() As Excel.Range = Nothing
        Dim CurrentGroupSum As Double = 0
        Dim IsSumSolving As Boolean
        Dim OneCellRange As Excel.Range
        ' CellRangeRange and AllCellRangeRange are passed to GetRangeEffectiveMinMax and read
        ' afterwards; when one is not Nothing, its address, number format and bound are added to
        ' the report information.
        Dim CellRangeRange As Excel.Range = Nothing
        Dim AllCellRangeRange As Excel.Range = Nothing

        ' Only the Budget method is treated as sum solving. For that method the starting cell
        ' values are totalled, and with OptQuest the cells are also tied to a budget group.
        IsSumSolving = (p_AdjustableGroup.SolvingMethod = OptimizerSolvingMethod.Budget)

        TotalCellsInGroup = 0

        'Reset total resource sum for group.
        CurrentGroupSum = 0

        With p_AdjustableGroup
            ' First pass: gathers per-cell data for every enabled range before anything is sent to
            ' an engine, because the chromosome must be defined with the full cell count and the
            ' starting values.
            For AdjustableCellRangeNum = 0 To .AdjustableCellRanges.Count - 1
                ' Every pass skips disabled ranges with this same test, so positions counted by
                ' ColNum later line up with the entries stored here.
                If Not .AdjustableCellRanges(AdjustableCellRangeNum).Enabled Then
                    Continue For
                End If

                CellRange = .AdjustableCellRanges(AdjustableCellRangeNum).AdjustableCells

                'The # of cells in the cell range.  
                ReDim Preserve AllCellValues(TotalCellsInGroup + CInt(CellRange.CountLarge) - 1)
                ' All per-cell arrays grow together to the running group total. For example, after
                ' a 3-cell range, a 4-cell range makes each one hold 7 entries, indexed 0 to 6.
                ReDim Preserve AdjustableCellAddresses(TotalCellsInGroup + CInt(CellRange.CountLarge) - 1)
                ReDim Preserve AllRanges(TotalCellsInGroup + CInt(CellRange.CountLarge) - 1)
                ' Unlike the group-local arrays, the date-format flags are indexed by global gene
                ' position, so the size is offset by the genes of earlier groups (NumGenes).
                ReDim Preserve m_Context.OptRunInfo.AllAdjustableCells_FormatAsDate(m_Context.OptRunInfo.NumGenes + TotalCellsInGroup + CInt(CellRange.CountLarge) - 1)
                ' The order in which For Each yields cells fixes the gene order within the group.
                ' The later passes step through positions by count and rely on this same order.
                For Each OneRange In CellRange
                    TotalCellsInGroup = TotalCellsInGroup + 1

                    '************************************************************************
                    'This code writes the adjustable range values to a variable if it is currently a number (and caches off the address of the range to generate the variable.
                    '************************************************************************
                    If IsEmpty(OneRange) Then
                        'IsEmpty did not detect Empty on an OleObject inserted into SpreadSheet
                        'in one case. We have a bug out for now which should almost certainly
                        'cause a subsequent bug, but better here than in OptQuest.
                        AllCellValues(TotalCellsInGroup - 1) = 0
                    Else
                        'if the value of the cell is a number
                        If CellIsConvertibleToDouble(OneRange) Then
                            AllCellValues(TotalCellsInGroup - 1) = CellToDouble(OneRange, Double.NaN)
                            'If sum solve, sum them now while looping.
                            If IsSumSolving Then
                                ' Only cells that convert to a number add to the budget total;
                                ' empty or non-numeric cells are stored as 0 and add nothing.
                                CurrentGroupSum += AllCellValues(TotalCellsInGroup - 1)
                            End If
                        Else
                            AllCellValues(TotalCellsInGroup - 1) = 0
                        End If
                    End If 'if IsEmpty...

                    'If we're solving this range with sum, hold on to the range to remember it so it can be used to write back to OptQuest.
                    AdjustableCellAddresses(TotalCellsInGroup - 1) = DequalifiedAddress_SupportExcelNames(OneRange, p_CellAddressDequalificationWorksheet, True, False)
                    ' Kept so the Recipe/Budget pass can look up this cell again for its effective
                    ' min and max.
                    AllRanges(TotalCellsInGroup - 1) = OneRange
                    ' Appended across all groups, so the list position of each cell matches its
                    ' global gene index.
                    m_Context.OptRunInfo.AllAdjustableCellsList.Add(OneRange)
                    ' Global index, for example: with 10 genes from earlier groups, the group's
                    ' 3rd cell is stored at 10 + 3 - 1 = 12.
                    m_Context.OptRunInfo.AllAdjustableCells_FormatAsDate(m_Context.OptRunInfo.NumGenes + TotalCellsInGroup - 1) = RiskCellIsFormattedAsDate(OneRange)

                Next OneRange
            Next AdjustableCellRangeNum

            ' The group number is 1-based while these slots are 0-based. These arrays are indexed
            ' but not resized here, so they must already hold an entry for this group.
            m_Context.OptRunInfo.GroupSolvingMethods(p_AdjustableGroupNum - 1) = .SolvingMethod

            m_Context.OptRunInfo.GroupCellCounts(p_AdjustableGroupNum - 1) = TotalCellsInGroup
            ' The group starts where the previous groups ended. For example, NumGenes = 5 and a
            ' 3-cell group give a starting index of 5, and NumGenes then becomes 8.
            m_Context.OptRunInfo.GroupStartingIndices(p_AdjustableGroupNum - 1) = m_Context.OptRunInfo.NumGenes
            m_Context.OptRunInfo.NumGenes = m_Context.OptRunInfo.NumGenes + TotalCellsInGroup

            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                If IsSumSolving Then
                    ' The group index and its starting-value sum are appended as a pair, so both
                    ' lists stay aligned by position.
                    OptQuestSettings.BudgetGroups_AdjustableGroupNumbers.Add(p_AdjustableGroupNum - 1)
                    OptQuestSettings.BudgetGroups_CellSums.Add(CurrentGroupSum)
                End If
            End If

            'Remember the original values from the parent cells for the entered group.
            ReDim Preserve m_Context.OptRunInfo.AllAdjustableCells_OriginalValues(m_Context.OptRunInfo.NumGenes - 1)

            ' RowNum is reused here only as a 1-based counter over the group's cells.
            For RowNum = 1 To TotalCellsInGroup
                m_Context.OptRunInfo.AllAdjustableCellNames.Add(AdjustableCellAddresses(RowNum - 1))
                ' NumGenes - TotalCellsInGroup is the group's starting index. With start 5, RowNum
                ' 2 writes slot 6.
                m_Context.OptRunInfo.AllAdjustableCells_OriginalValues(m_Context.OptRunInfo.NumGenes - TotalCellsInGroup + RowNum - 1) = AllCellValues(RowNum - 1)
            Next RowNum


            ' The name built here is stored with the chromosome information for this group.
            groupName = OptimizationUtils.ConstructAdjustableGroupName(m_Context, p_AdjustableGroup)

            ' ReDim Preserve to this group's index keeps earlier groups and would drop any slot
            ' above it, which is why groups must be added in ascending order.
            ReDim Preserve m_Context.OptRunInfo.ChromosomeInfo(p_AdjustableGroupNum - 1)
            With m_Context.OptRunInfo.ChromosomeInfo(p_AdjustableGroupNum - 1)
                .Name = groupName
                ' GeneNames gets one entry per cell of the group, copied from the dequalified
                ' addresses in gene order.
                ReDim .GeneNames(UBound(AdjustableCellAddresses))
                AdjustableCellAddresses.CopyTo(.GeneNames, 0)
            End With

            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                If m_Context.DebugLog.Enabled Then
                    ' The log shows the 1-based group number, while the call below passes the
                    ' 0-based index.
                    m_Context.DebugLog.WriteText( _
                         "EvPopDefineChromosome(" & CStr(m_Context.OptRunInfo.PopHandle) & ", " & CStr(p_AdjustableGroupNum) & _
                         ", """ & OptUtilsGeneral.SolvingMethodToEnglishString(.SolvingMethod) & """, " & _
                         CStr(TotalCellsInGroup) & ", originalValues(1))", False)
                End If
                ' Defining the chromosome, with its cell count and starting values, comes before
                ' the operator, mutation, crossover and gene-range calls, which all refer to the
                ' same 0-based chromosome index.
                status = EvPopDefineChromosome(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, OptUtilsGeneral.SolvingMethodToEnglishString(.SolvingMethod), TotalCellsInGroup, AllCellValues)
                If status <> 0 Then
                    ThrowUserFriendlyEvLibException(m_Context.ResourceString(LocalizedStringCategory.UIMessagesExceptionString, _
                                                                             "EvolverApplication_S2440_ErrorMessage_SettingUpAdjustableCellGroup", Nothing, Nothing, Nothing, Nothing), status)
                End If

                OptimizationUtils.SelectAllGeneticOperators(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroup, p_AdjustableGroupNum)

                'Set mutation rate, cross over rate for this group.
                If m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.GAMutationRateIsAuto Then
                    ' In automatic mode the library is given mode 1 with a rate of 100. Otherwise
                    ' mode 0 uses the rate from the engine settings.
                    currentMutationMode = 1
                    currentMutationRate = 100
                Else
                    currentMutationMode = 0
                    currentMutationRate = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.GAMutationRate
                End If

                If m_Context.DebugLog.Enabled Then
                    m_Context.DebugLog.WriteText("EvChrSetMutationMode(" & CStr(m_Context.OptRunInfo.PopHandle) & ", " & CStr(p_AdjustableGroupNum) & ", " & CStr(currentMutationMode) & ", " & currentMutationRate & ")", False)
                End If
                status = EvChrSetMutationMode(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, currentMutationMode, currentMutationRate)
                If status <> 0 Then
                    ThrowUserFriendlyEvLibException(m_Context.ResourceString(LocalizedStringCategory.UIMessagesExceptionString, _
                                                                             "EvolverApplication_S2441_ErrorMessage_SettingMutationParameters", Nothing, Nothing, Nothing, Nothing), status)
                End If

                If m_Context.DebugLog.Enabled Then
                    m_Context.DebugLog.WriteText("EvChrSetCrossoverRate(" & CStr(m_Context.OptRunInfo.PopHandle) & ", " & CStr(p_AdjustableGroupNum) & ", " & CStr(m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.GACrossoverRate) & ")", False)
                End If
                status = EvChrSetCrossoverRate(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.GACrossoverRate)
                If status <> 0 Then
                    ' A crossover failure goes through ThrowEvLibException with the method and
                    ' call names, not through a localized user message as the other setup failures
                    ' do.
                    ThrowEvLibException(m_Context,
                     "AddOneAdjustableGroup", "EvChrSetCrossoverRate", status, False)
                End If
            End If
            ' Second stage, which depends on the solving method. Each branch steps through the
            ' enabled ranges in the same order as the first pass so that ColNum indexes the arrays
            ' built there.
            Select Case .SolvingMethod
                ' Recipe and Budget (Sum) groups both set per-cell bounds. With OptQuest, Sum groups
                ' also tie each cell to its budget group.
                Case OptimizerSolvingMethod.Recipe, OptimizerSolvingMethod.Budget
                    For AdjustableCellRangeNum = 0 To .AdjustableCellRanges.Count - 1
                        If Not .AdjustableCellRanges(AdjustableCellRangeNum).Enabled Then
                            Continue For
                        End If
                        ' Reset for each range so GetRangeEffectiveMinMax receives the cell's
                        ' position within its own range, while ColNum keeps counting across the
                        ' whole group.
                        CellNumInRange = 0

                        CellRange = .AdjustableCellRanges(AdjustableCellRangeNum).AdjustableCells

                        'Set up the storage for this cell range group.
                        For RowNum = 0 To CInt(CellRange.Cells.CountLarge) - 1
                            ' ColNum is 1-based here, so position ColNum - 1 in AllRanges and
                            ' AdjustableCellAddresses is the current cell.
                            ColNum = ColNum + 1
                            CellNumInRange = CellNumInRange + 1
                            OneCellRange = AllRanges(ColNum - 1)
                            'passing in offset cell number
                            GetRangeEffectiveMinMax(.AdjustableCellRanges(AdjustableCellRangeNum), CellNumInRange, OneCellRange, CurrentRoundedMin, CurrentRoundedMax, CellRangeRange, AllCellRangeRange)
                            ' With OptQuest, every Recipe and Budget cell is also recorded in the
                            ' OQRecipeBudget arrays, along with its effective limits and type.
                            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                                'Register in budget optimization cells (non-cell range min/max values, cannot be formulas, etc.).
                                m_Context.OptRunInfo.OQRecipeBudgetCellCount += 1
                                ' The six OQRecipeBudget arrays grow by one entry per cell and
                                ' share the index OQRecipeBudgetCellCount - 1, so they must always
                                ' be resized together.
                                ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetCellAddresses(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetIsInteger(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                ReDim Preserve m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1)
                                ' The address is built in A1 style with the external flag set, so
                                ' it includes the workbook and sheet.
                                m_Context.OptRunInfo.OQRecipeBudgetCellAddresses(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = OneCellRange.Address(, , Excel.XlReferenceStyle.xlA1, True)
                                m_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = CurrentRoundedMin
                                m_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = CurrentRoundedMax
                                m_Context.OptRunInfo.OQRecipeBudgetIsInteger(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = .AdjustableCellRanges(AdjustableCellRangeNum).IsInteger
                                m_Context.OptRunInfo.OQRecipeBudgetDiscreteStepSize(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = .AdjustableCellRanges(AdjustableCellRangeNum).DiscreteStepSize
                                ' Global gene index of the cell. For example, with group start 5
                                ' and ColNum 2, it is 5 + 2 - 1 = 6.
                                m_Context.OptRunInfo.OQRecipeBudgetAdjustableCellIndices(m_Context.OptRunInfo.OQRecipeBudgetCellCount - 1) = m_Context.OptRunInfo.NumGenes - TotalCellsInGroup + ColNum - 1
                            End If
                            With m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation
                                ' The min bound is reported only when it came from a cell. Its
                                ' address, number format and rounded value are appended at the
                                ' same position in three parallel lists.
                                If Not CellRangeRange Is Nothing Then
                                    MinMaxCellAddress = GetWorkbookDequalifiedAddress(CellRangeRange, m_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook, True, False, True)
                                    .AdjustableCellMinMaxCells.Add(MinMaxCellAddress)
                                    .AdjustableCellMinMaxCellNumFormatStringsLocal.Add(CStr(CellRangeRange.NumberFormat))
                                    .AdjustableCellMinMaxValues.Add(CStr(CurrentRoundedMin))
                                End If

                                ' The max bound is handled the same way, using the rounded max
                                ' value.
                                If Not AllCellRangeRange Is Nothing Then
                                    MinMaxCellAddress = GetWorkbookDequalifiedAddress(AllCellRangeRange, m_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook, True, False, True)
                                    .AdjustableCellMinMaxCells.Add(MinMaxCellAddress)
                                    .AdjustableCellMinMaxCellNumFormatStringsLocal.Add(CStr(AllCellRangeRange.NumberFormat))
                                    .AdjustableCellMinMaxValues.Add(CStr(CurrentRoundedMax))
                                End If
                            End With


                            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                                If m_Context.DebugLog.Enabled Then
                                    m_Context.DebugLog.WriteText( _
                                         "EvGeneSetRange(" & CStr(m_Context.OptRunInfo.PopHandle) & ", " & CStr(p_AdjustableGroupNum) & ", " & CStr(ColNum) & ", " & CStr(CurrentRoundedMin) & ", " & CStr(CurrentRoundedMax) & _
                                         ", " & CStr(CShort(If(.AdjustableCellRanges(AdjustableCellRangeNum).IsInteger, 1, 0))) & ")", False)
                                End If

                                ' The gene index is 0-based within the chromosome, and the integer
                                ' flag is passed as 1 or 0.
                                status = EvGeneSetRange(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, ColNum - 1, CurrentRoundedMin, CurrentRoundedMax, CShort(If(.AdjustableCellRanges(AdjustableCellRangeNum).IsInteger, 1, 0)))
                                If status <> 0 Then
                                    ThrowEvLibException(m_Context,
                                     "AddOneAdjustableGroup", "EvGeneSetRange", status, False)
                                End If
                            Else 'RuntimeEngine.OptQuest
                                ' A positive discrete step size takes precedence over the integer
                                ' flag. Cells with neither become continuous variables.
                                If .AdjustableCellRanges(AdjustableCellRangeNum).DiscreteStepSize > 0 Then
                                    OptQuestSettings.Variable_AddDiscrete(AdjustableCellAddresses(ColNum - 1), CurrentRoundedMin, CurrentRoundedMax, .AdjustableCellRanges(AdjustableCellRangeNum).DiscreteStepSize)
                                ElseIf .AdjustableCellRanges(AdjustableCellRangeNum).IsInteger Then
                                    OptQuestSettings.Variable_AddInteger(AdjustableCellAddresses(ColNum - 1), CurrentRoundedMin, CurrentRoundedMax)
                                Else
                                    OptQuestSettings.Variable_AddContinuous(AdjustableCellAddresses(ColNum - 1), CurrentRoundedMin, CurrentRoundedMax)
                                End If
                                If IsSumSolving Then
                                    ' Budget variables are registered by their global gene index,
                                    ' which matches the positions used for AllAdjustableCellsList.
                                    OptQuestSettings.BudgetGroups_VariablePositions.Add(m_Context.OptRunInfo.NumGenes - TotalCellsInGroup + ColNum - 1)
                                End If
                            End If
                        Next RowNum
                    Next AdjustableCellRangeNum

                ' For the genetic algorithm, Order groups need no more setup beyond the chromosome
                ' defined above. OptQuest gets one permutation variable per cell.
                Case OptimizerSolvingMethod.Order
                    If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest Then
                        For AdjustableCellRangeNum = 0 To .AdjustableCellRanges.Count - 1
                            If Not .AdjustableCellRanges(AdjustableCellRangeNum).Enabled Then
                                Continue For
                            End If
                            CellRange = .AdjustableCellRanges(AdjustableCellRangeNum).AdjustableCells
                            For RowNum = 0 To CellRange.Cells.CountLarge - 1
                                ColNum = ColNum + 1
                                ' Permutation variables are named by the dequalified cell address
                                ' stored in the first pass.
                                OptQuestSettings.Variable_AddPermutation(AdjustableCellAddresses(ColNum - 1))
                            Next

                        Next AdjustableCellRangeNum
                    End If
                Case OptimizerSolvingMethod.Project
                    If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                        ' Project and Schedule constraints are only passed to the genetic
                        ' algorithm library. With OptQuest these methods throw.
                        Dim projectSpecification As ProjectConstraintsType
                        If .ConstraintRange Is Nothing Then
                            projectSpecification.numRows = 0
                            projectSpecification.numCols = 0
                            ' Without a constraint range, a 0 by 0 specification with no values is
                            ' passed.
                            status = EvChrSetConstraints_Project(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, projectSpecification, Nothing)
                        Else
                            'Construct a matrix of cell contents from the constraint range.
                            ConstructConstraintTable(.ConstraintRange, RangeValues, False)
                            ' The dimensions come from the constraint range itself, so they
                            ' describe the table that ConstructConstraintTable built into
                            ' RangeValues.
                            projectSpecification.numRows = .ConstraintRange.Rows.Count
                            projectSpecification.numCols = .ConstraintRange.Columns.Count
                            status = EvChrSetConstraints_Project(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, projectSpecification, RangeValues)

                        End If

                        If status <> 0 Then
                            ThrowUserFriendlyEvLibException(m_Context.ResourceString(LocalizedStringCategory.UIMessagesExceptionString, _
                                                                                     "EvolverApplication_S2442_ErrorMessage_SettingUpProjectConstraints", Nothing, Nothing, Nothing, Nothing), status)
                        End If
                    Else
                        Throw New PalException("The project solving method is not supported with OptQuest")
                    End If

                Case OptimizerSolvingMethod.Schedule
                    If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                        Dim theSchedule As ScheduleConstraintsType
                        ' The number of time blocks is always set, whether or not a constraint
                        ' range is present.
                        theSchedule.NumTimeBlocks = .NumTimeBlocks
                        If .ConstraintRange Is Nothing Then
                            theSchedule.numRows = 0
                            status = EvChrSetConstraints_Schedule(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, theSchedule, Nothing)
                        Else
                            'Construct a matrix of cell contents from the constraint range.
                            ConstructConstraintTable(.ConstraintRange, RangeValues, True)
                            ' Only the row count is set for schedules; the table is built with the
                            ' third argument set to True, unlike the project case.
                            theSchedule.numRows = .ConstraintRange.Rows.Count
                            status = EvChrSetConstraints_Schedule(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, theSchedule, RangeValues)

                        End If
                        If status <> 0 Then
                            ThrowUserFriendlyEvLibException(m_Context.ResourceString(LocalizedStringCategory.UIMessagesExceptionString, _
                                                                                     "EvolverApplication_S2443_ErrorMessage_SettingUpScheduleConstraints", Nothing, Nothing, Nothing, Nothing), status)
                        End If
                    Else
                        Throw New PalException("The schedule solving method is not supported with OptQuest")
                    End If

                Case OptimizerSolvingMethod.Grouping
                    ' The group IDs come from the adjustable cells when no GroupNameRange is set,
                    ' and from that range's values otherwise.
                    Dim iIDtoAdd As List(Of Double) = Nothing
                    If .GroupNameRange Is Nothing Then
                        iIDtoAdd = OptUtilsGeneral.GetGroupIDsFromAdjustableCells(p_AdjustableGroup)
                    Else
                        RangeValues = Read1DimensionalDoubleArrayFromRange(.GroupNameRange)
                        ' NaN values from blank cells are dropped wherever they appear.
                        iIDtoAdd = (From x In RangeValues Where Not Double.IsNaN(x)).ToList
                    End If

                    If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                        Dim groupingSpecification As GroupingConstraintsType
                        ' The number of groups equals the number of IDs passed.
                        groupingSpecification.NumGroups = iIDtoAdd.Count
                        ' The AllGroupsMustBeUsed option is passed to the library as 1 or 0.
                        groupingSpecification.AllGroupsMustBePresentInChromosome = If(p_AdjustableGroup.AllGroupsMustBeUsed, 1, 0)

                        status = EvChrSetConstraints_Grouping(m_Context, m_Context.OptRunInfo.PopHandle, p_AdjustableGroupNum - 1, groupingSpecification, iIDtoAdd.ToArray)

                        If status <> 0 Then
                            ThrowUserFriendlyEvLibException(m_Context.ResourceString(LocalizedStringCategory.UIMessagesExceptionString, _
                                                                                     "EvolverApplication_S2444_ErrorMessage_SettingUpGroupNames", Nothing, Nothing, Nothing, Nothing), status)
                        End If
                    Else 'V6.1: This means OptQuest:
                        ' OptQuest has no equivalent of this option, so it is rejected before any
                        ' variable is added.
                        If .AllGroupsMustBeUsed Then
                            Throw New PalException("OptQuest does not support the AllGroupsMustBeUsed option.")
                        End If

                        For AdjustableCellRangeNum = 0 To .AdjustableCellRanges.Count - 1
                            If Not .AdjustableCellRanges(AdjustableCellRangeNum).Enabled Then
                                Continue For
                            End If
                            CellRange = .AdjustableCellRanges(AdjustableCellRangeNum).AdjustableCells
                            For RowNum = 1 To CInt(CellRange.Cells.CountLarge)
                                ColNum = ColNum + 1

                                ' Each cell becomes a design variable over a block of interface
                                ' IDs that follows the ones already registered, read before this
                                ' group's IDs are added below. For example, a count of 4 with 3
                                ' IDs gives the values 5 to 7 in steps of 1.
                                OptQuestSettings.Variable_AddDesign(AdjustableCellAddresses(ColNum - 1), m_Context.OptRunInfo.GroupingManager.GroupInterfaceIDCount + 1, m_Context.OptRunInfo.GroupingManager.GroupInterfaceIDCount + iIDtoAdd.Count, 1)
                            Next RowNum
                        Next AdjustableCellRangeNum
                        For Each iID As Double In iIDtoAdd
                            ' Each ID is registered against the 1-based group number, after all of
                            ' this group's design variables have been added.
                            m_Context.OptRunInfo.GroupingManager.AddInterfaceID(iID, p_AdjustableGroupNum)
                        Next iID
                    End If
            End Select
        End With
    End Sub

#End Region

End Class
