' Lays out the hidden settings worksheet so its contents can be read by eye. It gives every column
' one width and left-aligns every cell, then writes two rows of heading text. It then colors each
' setting cell and writes a caption next to it. The single private method works on the worksheet
' held in m_ExcelWorksheet, so that field must refer to a live sheet before the call. Every
' setting address comes from a constant, and captions are placed relative to the cell fetched for
' that constant, so they follow it if the address changes. Any error ends the method early and
' reports nothing.
Imports XLUtil = Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class OptHiddenSheet
    ''' <summary>
    ''' Only writes headings, captions, borders, alignment and colors; it never reads a value back.
    ''' Each setting cell is fetched once as a Range and then reused for both its color and its
    ''' caption offset, so the caption always sits beside whatever address the constant names. The
    ''' steps do not depend on each other, so their order matters only because an error stops all
    ''' later steps.
    ''' </summary>
    Private Sub ApplyFormattingToSheet()
        ' With On Error GoTo and no Resume, the first failing call jumps straight to the exit
        ' label. That could be an unreachable address in a constant or a worksheet field that is
        ' Nothing. Every cell after that point keeps its default look, and the caller gets no
        ' exception or result to detect it.
        On Error GoTo ErrorHandlerExit

        ' Every leading-dot Columns, Cells, Rows and Range call in this block resolves against
        ' m_ExcelWorksheet, except inside the two nested With blocks further down, where the dot
        ' binds to a single cell instead.
        With m_ExcelWorksheet
            'Set column widths
            .Columns.ColumnWidth = ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW          'Start with a reasonable column width

            'set alignment of cells (where it matters)
            .Cells.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

            ' A8 and B8 are the only cells in this method written through literal addresses;
            ' everything else goes through constants or offsets from them. Moving these two means
            ' editing the literals here.
            .Range("A8").Value = "UNUSED"
            .Range("B8").Value = "UNUSED"

            ' The row index goes through CShort. A row number above 32767 would therefore
            ' overflow, and the error handler would end the method at this line. The thick top
            ' edge spans the whole row width.
            CType(.Rows(CShort(ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW)), Excel.Range).Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlThick
            ' An upper bound of 12 gives thirteen elements, indices 0 to 12. Assigning the array
            ' to Range.Value writes them all in one call. Excel lays a one-dimensional array along
            ' a row, so CHROMOSOME_HEADER_RANGE needs exactly thirteen cells. With fewer cells,
            ' trailing headings are dropped; with more, the extra cells show #N/A.
            Dim LeftHandHeadings(12) As String
            LeftHandHeadings(0) = "Method + #Operators(Legacy)"
            LeftHandHeadings(1) = "Mutation Rate (Legacy)"
            LeftHandHeadings(2) = "Crossover Rate (Legacy)"
            LeftHandHeadings(3) = "Description"
            LeftHandHeadings(4) = "# Time Blocks/All Groups Must Be Present"
            LeftHandHeadings(5) = "Constraint Range"
            LeftHandHeadings(6) = "#Ranges"
            LeftHandHeadings(7) = "Adj. Range"
            LeftHandHeadings(8) = "Min Val or Range"
            LeftHandHeadings(9) = "Max Val Or Range"
            LeftHandHeadings(10) = "Flags"
            LeftHandHeadings(11) = "Discrete Step Size (added 6.0.0)"
            LeftHandHeadings(12) = "Is Disabled (added 7.0.0)"
            ' Assigning Value replaces whatever the header cells held, so running the method again
            ' rewrites the headings rather than adding to them.
            .Range(CHROMOSOME_HEADER_RANGE).Value = LeftHandHeadings

            ' Twenty-four elements, indices 0 to 23. Adding a heading means raising this bound and
            ' widening CONSTRAINT_HEADER_RANGE together; otherwise the last entries are cut off or
            ' extra cells show #N/A.
            Dim ConstraintLeftHandHeadings(23) As String
            ConstraintLeftHandHeadings(0) = "Type (Hard/Soft)"
            ConstraintLeftHandHeadings(1) = "Entry Mode"
            ConstraintLeftHandHeadings(2) = "Formula"
            ConstraintLeftHandHeadings(3) = "Description"
            ConstraintLeftHandHeadings(4) = "Left Val Or Range"
            ConstraintLeftHandHeadings(5) = "Left Operator"
            ConstraintLeftHandHeadings(6) = "Constrained Cells"
            ConstraintLeftHandHeadings(7) = "Right Operator"
            ConstraintLeftHandHeadings(8) = "Right Val Or Range"
            ConstraintLeftHandHeadings(9) = "Penalty Function"
            ConstraintLeftHandHeadings(10) = "RO Eval Time (Iter/Sim)"
            ConstraintLeftHandHeadings(11) = "RO Statistic to Constrain"
            ConstraintLeftHandHeadings(12) = "RO Statistic Parameter"
            ConstraintLeftHandHeadings(13) = "Precision (added 6.0)"
            ConstraintLeftHandHeadings(14) = "RO Auto Eval Time (added 6.0)"
            ConstraintLeftHandHeadings(15) = "Is Disabled"
            ConstraintLeftHandHeadings(16) = "Use for EF"
            ConstraintLeftHandHeadings(17) = "EF Settings Have Been Defined"
            ConstraintLeftHandHeadings(18) = "EF Location of Constraining Values"
            ConstraintLeftHandHeadings(19) = "EF Min Constraining Value"
            ConstraintLeftHandHeadings(20) = "EF Max Constraining Value"
            ConstraintLeftHandHeadings(21) = "EF # of Constraining Values Between Min and Max"
            ConstraintLeftHandHeadings(22) = "EF Range with Constraining Values"
            ConstraintLeftHandHeadings(23) = "EF # of Constraining Values Listed"
            .Range(CONSTRAINT_HEADER_RANGE).Value = ConstraintLeftHandHeadings

            'Color the utility cell for the RISKOptimizer formula
            .Range(UTILITY_RO_FORMULA_TO_OPTIMIZE_CELL).Interior.Color = UTILITY_CELLS_COLOR_INDEX

            'Format pre-defined Utility Cells
            Dim formulaConversionCell As Excel.Range = .Range(UTILITY_FORMULA_COVERSION_CELL)
            formulaConversionCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            ' Each caption is written through the helper at offset 0 rows, -1 columns from the
            ' setting cell. Every captioned setting below follows this same pattern, so changing a
            ' constant's address moves its color and caption together.
            XLUtil.XLRange.Offset(formulaConversionCell, 0, -1).Value = "Formula Conversion Cell (not used in v5)"
            Dim numberFormattingCell As Excel.Range = .Range(UTILITY_NUMBER_FORMATTING_CELL)
            numberFormattingCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(numberFormattingCell, 0, -1).Value = "Number Formatting Cell (introduced in v5)"

            Dim outStatsMeanCell As Excel.Range = .Range(UTILITY_OUT_STATS_MEAN_CELL)
            outStatsMeanCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            ' A section title uses offset -1, -1, which places it directly over the setting's
            ' caption. For example, if UTILITY_OUT_STATS_MEAN_CELL named C20, Mean would land in
            ' B20 and Out Stats in B19. Std. Dev., Min and Max each get their own caption in
            ' column B of their rows.
            XLUtil.XLRange.Offset(outStatsMeanCell, -1, -1).Value = "Out Stats"
            XLUtil.XLRange.Offset(outStatsMeanCell, 0, -1).Value = "Mean"
            Dim outStatsStdDevCell As Excel.Range = .Range(UTILITY_OUT_STATS_STD_DEV_CELL)
            outStatsStdDevCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(outStatsStdDevCell, 0, -1).Value = "Std. Dev."
            Dim outStatsMinCell As Excel.Range = .Range(UTILITY_OUT_STATS_MIN_CELL)
            outStatsMinCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(outStatsMinCell, 0, -1).Value = "Min"
            Dim outStatsMaxCell As Excel.Range = .Range(UTILITY_OUT_STATS_MAX_CELL)
            outStatsMaxCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(outStatsMaxCell, 0, -1).Value = "Max"
            Dim riskOptTagCell As Excel.Range = .Range(UTILITY_RISKOPT_TAG_CELL)
            riskOptTagCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(riskOptTagCell, 0, -1).Value = "RISKOpt Tag"
            Dim numChromosomesCell As Excel.Range = .Range(UTILITY_NUM_CHROMOSOMES_CELL)
            numChromosomesCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(numChromosomesCell, 0, -1).Value = "# Chromosomes"
            Dim numConstraintsCell As Excel.Range = .Range(UTILITY_NUM_CONSTRAINTS_CELL)
            numConstraintsCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(numConstraintsCell, 0, -1).Value = "# Constraints"
            Dim oldVersionsCompatibilityCell As Excel.Range = .Range(UTILITY_OLD_APP_VERSIONS_COMPATIBILITY_CELL)
            oldVersionsCompatibilityCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(oldVersionsCompatibilityCell, 0, -1).Value = "Compatibility with Old Versions (4 trips pre-v5 versions)"
            Dim creationVersionCell As Excel.Range = .Range(UTILITY_CREATION_VERSION_CELL)
            creationVersionCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(creationVersionCell, 0, -1).Value = "Creation Version"
            Dim requiredVersionCell As Excel.Range = .Range(UTILITY_REQUIRED_VERSION_CELL)
            requiredVersionCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(requiredVersionCell, 0, -1).Value = "Required Version"
            Dim recommendedVersionCell As Excel.Range = .Range(UTILITY_RECOMMENDED_VERSION_CELL)
            recommendedVersionCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(recommendedVersionCell, 0, -1).Value = "Recommended Version"
            Dim lastModifiedByVersionCell As Excel.Range = .Range(UTILITY_LAST_MODIFIED_BY_VERSION_CELL)
            lastModifiedByVersionCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(lastModifiedByVersionCell, 0, -1).Value = "Last Modified by Version"
            Dim discreteVariableWarningCell As Excel.Range = .Range(UTILITY_GENETIC_ALGORITHM_DISCRETE_VARIABLE_WARNING_SHOWN)
            discreteVariableWarningCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(discreteVariableWarningCell, 0, -1).Value = "Genetic Algorithm - Discrete Variable Warning Shown"
            Dim colorOptimizationCellsCalledCell As Excel.Range = .Range(UTILITY_COLOR_OPTIMIZATION_CELLS_CALLED)
            colorOptimizationCellsCalledCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(colorOptimizationCellsCalledCell, 0, -1).Value = "ColorOptimizationCells Called"
            Dim solverNumStratificationsCell As Excel.Range = .Range(UTILITY_SOLVER_NUM_LH_STRATIFICATIONS)
            solverNumStratificationsCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(solverNumStratificationsCell, 0, -1).Value = "Constraint Solver, number of Latin Hypercube stratifications, for reproducing results with Actual Convergence"

            Dim solverAdjustableCellTotalCell As Excel.Range = .Range(UTILITY_SOLVER_ADJUSTABLE_CELL_TOTAL)
            solverAdjustableCellTotalCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(solverAdjustableCellTotalCell, 0, -1).Value = "Constraint Solver, total of adjustable cell values, to only pass number of stratifications if model hasn't changed"

            ' The goal row holds several values side by side. Only the first cell gets a caption,
            ' and that caption lists the cells that follow it in order: cell, statistic,
            ' parameter.
            Dim goalCellToOptimizeCell As Excel.Range = .Range(MODEL_GOAL_CELL_TO_OPTIMIZE_CELL)
            goalCellToOptimizeCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(goalCellToOptimizeCell, 0, -1).Value = "Goal (Cell, Statistic, Parameter), E1: RO Formula to Optimize"
            ' The statistic and parameter cells are only colored, and they take the second
            ' settings color while the goal cell itself takes the first, so one row can mix both
            ' settings colors.
            .Range(MODEL_GOAL_STATISTIC_TO_OPTIMIZE_CELL).Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            .Range(MODEL_GOAL_STATISTIC_PARAMETER_CELL).Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            ' Same pattern for the goal type row: the type cell carries the caption and the target
            ' value cell after it is only colored.
            Dim goalTypeCell As Excel.Range = .Range(MODEL_GOAL_GOAL_TYPE_CELL)
            goalTypeCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(goalTypeCell, 0, -1).Value = "Goal (Type, Target Value)"
            .Range(MODEL_GOAL_TARGET_VALUE_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX

            'GA****************************************************************************************
            Dim optimizationEngineCell As Excel.Range = .Range(MODEL_ENGINE_OPTIMIZATION_ENGINE)
            ' This is the only section title placed at offset -1, 0, directly above the setting
            ' cell itself. Every other section title uses -1, -1 and sits above the caption column
            ' instead.
            XLUtil.XLRange.Offset(optimizationEngineCell, -1, 0).Value = "VERSION 6.0 SETTINGS"
            optimizationEngineCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(optimizationEngineCell, 0, -1).Value = "Optimization Engine"
            Dim mutationRateCell As Excel.Range = .Range(MODEL_ENGINE_GA_MUTATION_RATE)
            mutationRateCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(mutationRateCell, 0, -1).Value = "Mutation Rate (becoming a single settings for all adjustable cell groups)"
            Dim crossoverRateCell As Excel.Range = .Range(MODEL_ENGINE_GA_CROSSOVER_RATE)
            crossoverRateCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(crossoverRateCell, 0, -1).Value = "Crossover Rate (becoming a single settings for all adjustable cell groups)"
            Dim geneticOperatorsCell As Excel.Range = .Range(MODEL_ENGINE_GA_OPERATORS)
            geneticOperatorsCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(geneticOperatorsCell, 0, -1).Value = "Genetic Operators (becoming a single settings for all adjustable cell groups)"
            Dim projectedConvergenceCell As Excel.Range = .Range(MODEL_RUNTIME_SIM_PROJECTED_CONVERGENCE_V6)
            ' This cell takes the second settings color while the GA-marked cells around it take
            ' the first, so the color tells which settings group a cell belongs to, not where it
            ' sits on the sheet.
            projectedConvergenceCell.Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(projectedConvergenceCell, 0, -1).Value = "Stopping on Projected Convergence (added in version 6; other simulation runtime settings got moved to @RISK)"
            'GA****************************************************************************************
            Dim popSizeCell As Excel.Range = .Range(MODEL_SETTINGS_POP_SIZE_CELL)
            popSizeCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(popSizeCell, 0, -1).Value = "Population Size"
            'GA****************************************************************************************
            Dim randomAutoCell As Excel.Range = .Range(MODEL_SETTINGS_RANDOM_AUTO_CELL)
            randomAutoCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            ' The caption names two values, the auto flag and the seed; only the flag cell is
            ' captioned, and the seed cell colored next is identified by this caption alone.
            XLUtil.XLRange.Offset(randomAutoCell, 0, -1).Value = "Seed (Is Auto, Value)"
            .Range(MODEL_SETTINGS_RANDOM_SEED_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            'GA****************************************************************************************
            Dim randomSameCell As Excel.Range = .Range(MODEL_SETTINGS_RANDOM_SAME_CELL)
            randomSameCell.Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(randomSameCell, 0, -1).Value = "Same Seed Each Simulation (this was used in RISKOptimizer version 5 and earlier)"
            Dim samplingTypeCell As Excel.Range = .Range(MODEL_SETTINGS_SAMPLING_TYPE_CELL)
            samplingTypeCell.Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(samplingTypeCell, 0, -1).Value = "Sampling Type (this was used in RISKOptimizer version 5 and earlier)"
            Dim stopOnErrorsCell As Excel.Range = .Range(MODEL_RUNTIME_STOP_ON_ERRORS_CELL)
            stopOnErrorsCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(stopOnErrorsCell, 0, -1).Value = "Stop on Errors (before v5: Pause on Errors)"
            Dim trialEnabledCell As Excel.Range = .Range(MODEL_RUNTIME_TRIAL_ENABLED_CELL)
            trialEnabledCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            ' The trial row pairs an enabled flag with a count; the count cell colored next has no
            ' caption of its own.
            XLUtil.XLRange.Offset(trialEnabledCell, 0, -1).Value = "Trial Count Stopping (enabled, trial count)"
            .Range(MODEL_RUNTIME_TRIAL_COUNT_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX

            Dim formulaEnabledCell As Excel.Range = .Range(MODEL_RUNTIME_FORMULA_ENABLED_CELL)
            formulaEnabledCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(formulaEnabledCell, 0, -1).Value = "Formula Stopping (enabled, formula)"
            .Range(MODEL_RUNTIME_FORMULA_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            Dim timespanEnabledCell As Excel.Range = .Range(MODEL_RUNTIME_TIMESPAN_ENABLED_CELL)
            timespanEnabledCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(timespanEnabledCell, 0, -1).Value = "Timespan Stopping (enabled, trial count)"
            .Range(MODEL_RUNTIME_TIMESPAN_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            .Range(MODEL_RUNTIME_TIMESPAN_UNIT_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            Dim progressEnabledCell As Excel.Range = .Range(MODEL_RUNTIME_PROGRESS_ENABLED_CELL)
            progressEnabledCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            ' The progress row spans four cells: the captioned enabled flag, then trial count,
            ' maximum change and the percent flag. Those three are only colored, in the order the
            ' caption lists them.
            XLUtil.XLRange.Offset(progressEnabledCell, 0, -1).Value = "Progress Stopping (enabled, trial count, max % change, change is percent)"
            .Range(MODEL_RUNTIME_PROGRESS_TRIAL_COUNT_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            .Range(MODEL_RUNTIME_PROGRESS_MAX_CHANGE_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            .Range(MODEL_RUNTIME_PROGRESS_CHANGE_IS_PERCENT_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            Dim multiCpuModeCell As Excel.Range = .Range(MODEL_RUNTIME_MULTI_CPU_MODE)
            ' Inside this nested With, a leading dot refers to multiCpuModeCell, not the
            ' worksheet, which is why .Interior colors this cell. The Offset calls pass the cell
            ' explicitly and would behave the same outside the block.
            With multiCpuModeCell
                ' The Version 8 Settings title lands one row up and one column left, above the
                ' Multi-CPU caption, the same placement as the Out Stats title.
                XLUtil.XLRange.Offset(multiCpuModeCell, -1, -1).Value = "Version 8 Settings"
                .Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
                XLUtil.XLRange.Offset(multiCpuModeCell, 0, -1).Value = "Optimization Multi-CPU Mode"
            End With
            Dim multiCpuCountCell As Excel.Range = .Range(MODEL_RUNTIME_MULTI_CPU_COUNT)
            multiCpuCountCell.Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(multiCpuCountCell, 0, -1).Value = "CPU Count"
            ' EF Stopping Conditions
            Dim efTrialEnabledCell As Excel.Range = .Range(MODEL_EFRUNTIME_TRIAL_ENABLED_CELL)
            ' Same nested-With pattern as the multi-CPU cell: the dot binds to efTrialEnabledCell,
            ' and the EF Stopping Conditions title goes above-left of its caption.
            With efTrialEnabledCell
                XLUtil.XLRange.Offset(efTrialEnabledCell, -1, -1).Value = "EF Stopping Conditions"
                .Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
                XLUtil.XLRange.Offset(efTrialEnabledCell, 0, -1).Value = "EF Stop on Trials"
            End With
            ' Unlike the main stopping rows, where value cells after the flag are only colored,
            ' every EF stopping cell here gets its own caption. The EF trial, time and progress
            ' values are each labelled separately.
            Dim efTrialCountCell As Excel.Range = .Range(MODEL_EFRUNTIME_TRIAL_COUNT_CELL)
            efTrialCountCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(efTrialCountCell, 0, -1).Value = "EF Trial Count"
            Dim efTimespanEnabledCell As Excel.Range = .Range(MODEL_EFRUNTIME_TIMESPAN_ENABLED_CELL)
            efTimespanEnabledCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(efTimespanEnabledCell, 0, -1).Value = "EF Stop on Time"
            Dim efTimespanCell As Excel.Range = .Range(MODEL_EFRUNTIME_TIMESPAN_CELL)
            efTimespanCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(efTimespanCell, 0, -1).Value = "EF Time Duration"
            Dim efTimespanUnitCell As Excel.Range = .Range(MODEL_EFRUNTIME_TIMESPAN_UNIT_CELL)
            efTimespanUnitCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(efTimespanUnitCell, 0, -1).Value = "EF Time Unit"
            Dim efProgressEnabledCell As Excel.Range = .Range(MODEL_EFRUNTIME_PROGRESS_ENABLED_CELL)
            efProgressEnabledCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(efProgressEnabledCell, 0, -1).Value = "EF Stop on Progress"
            Dim efProgressTrialCountCell As Excel.Range = .Range(MODEL_EFRUNTIME_PROGRESS_TRIAL_COUNT_CELL)
            efProgressTrialCountCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(efProgressTrialCountCell, 0, -1).Value = "EF Trials (Progress)"
            Dim efProgressMaxChangeCell As Excel.Range = .Range(MODEL_EFRUNTIME_PROGRESS_MAX_CHANGE_CELL)
            efProgressMaxChangeCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(efProgressMaxChangeCell, 0, -1).Value = "EF Max. Change (Progress)"
            Dim efProgressChangeIsPercentCell As Excel.Range = .Range(MODEL_EFRUNTIME_PROGRESS_CHANGE_IS_PERCENT_CELL)
            efProgressChangeIsPercentCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(efProgressChangeIsPercentCell, 0, -1).Value = "EF Max. Change is Percent (Progress)"
            Dim simModeCell As Excel.Range = .Range(MODEL_RUNTIME_SIM_MODE_CELL)
            simModeCell.Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            ' This caption covers two values, mode and tolerance; the tolerance cell colored a few
            ' lines below carries no caption of its own.
            XLUtil.XLRange.Offset(simModeCell, 0, -1).Value = "Sim. Stopping Mode, Tolerance (legacy settings used in v5 and earlier)"
            Dim simNumIterationsCell As Excel.Range = .Range(MODEL_RUNTIME_SIM_NUM_ITERATIONS_CELL)
            simNumIterationsCell.Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(simNumIterationsCell, 0, -1).Value = "#Iterations - Sim Stopping (legacy setting used in v5 and earlier))"
            .Range(MODEL_RUNTIME_SIM_TOLERANCE_CELL).Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            'GA****************************************************************************************
            Dim keepLogCell As Excel.Range = .Range(MODEL_VIEW_KEEP_LOG_CELL)
            keepLogCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            ' The caption states a reading rule for this cell, but this method only writes the
            ' text. The rule has to be applied wherever the cell's value is read.
            XLUtil.XLRange.Offset(keepLogCell, 0, -1).Value = "Keep Trial-by-Trial Log (if cell has anything other than False consider True, since Evolver 4 didn't have this setting); this setting no longer used staring with version 6"
            Dim minimizeExcelCell As Excel.Range = .Range(MODEL_VIEW_MINIMIZE_EXCEL_CELL)
            minimizeExcelCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(minimizeExcelCell, 0, -1).Value = "Minimize Excel on Startup"
            Dim showRecalcsCell As Excel.Range = .Range(MODEL_VIEW_SHOW_RECALCS_CELL)
            showRecalcsCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(showRecalcsCell, 0, -1).Value = "Show Excel Recalcs (replaces ""Update Display"" used before v5)"
            'So that post writer can update these settings
            Dim graphProgressCell As Excel.Range = .Range(GRAPH_PROGRESS_EV4_RO1_CELL)
            graphProgressCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            ' These two legacy display cells take the first settings color and get captions like
            ' any other setting, so they appear in the same layout as current settings.
            XLUtil.XLRange.Offset(graphProgressCell, 0, -1).Value = "Ev4/RO1: Graph Progress"
            Dim updateDisplayCell As Excel.Range = .Range(UPDATE_DISPLAY_EV4_RO1_CELL)
            updateDisplayCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(updateDisplayCell, 0, -1).Value = "Ev4/RO1: Update Display (replaced by Show Excel Recalcs in v5)"
            Dim macroStartEnabledCell As Excel.Range = .Range(MODEL_MACRO_START_ENABLED_CELL)
            macroStartEnabledCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            ' The MACROS title sits above-left of the first macro caption. Each macro row below is
            ' a captioned enabled flag followed by a macro-name cell that is only colored.
            XLUtil.XLRange.Offset(macroStartEnabledCell, -1, -1).Value = "MACROS"
            XLUtil.XLRange.Offset(macroStartEnabledCell, 0, -1).Value = "Start (enabled, macro)"
            .Range(MODEL_MACRO_START_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            Dim macroBeforeRecalcEnabledCell As Excel.Range = .Range(MODEL_MACRO_BEFORE_RECALC_ENABLED_CELL)
            macroBeforeRecalcEnabledCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(macroBeforeRecalcEnabledCell, 0, -1).Value = "Before Recalc (enabled, macro), starting with v6 RISKOptimizer uses corresponding @RISK macro"
            .Range(MODEL_MACRO_BEFORE_RECALC_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            Dim macroAfterRecalcEnabledCell As Excel.Range = .Range(MODEL_MACRO_AFTER_RECALC_ENABLED_CELL)
            macroAfterRecalcEnabledCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(macroAfterRecalcEnabledCell, 0, -1).Value = "After Recalc (enabled, macro), starting with v6 RISKOptimizer uses corresponding @RISK macro"
            .Range(MODEL_MACRO_AFTER_RECALC_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            Dim macroAfterStorageEnabledCell As Excel.Range = .Range(MODEL_MACRO_AFTER_STORAGE_ENABLED_CELL)
            macroAfterStorageEnabledCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(macroAfterStorageEnabledCell, 0, -1).Value = "After Storage (enabled, macro)"
            .Range(MODEL_MACRO_AFTER_STORAGE_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            Dim macroFinishEnabledCell As Excel.Range = .Range(MODEL_MACRO_FINISH_ENABLED_CELL)
            macroFinishEnabledCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(macroFinishEnabledCell, 0, -1).Value = "Finish (enabled, macro)"
            .Range(MODEL_MACRO_FINISH_CELL).Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            Dim macroBeforeSimEnabledCell As Excel.Range = .Range(MODEL_MACRO_BEFORE_SIM_ENABLED_CELL)
            ' The two simulation macro rows switch to the second settings color, while the five
            ' macro rows above all use the first.
            macroBeforeSimEnabledCell.Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(macroBeforeSimEnabledCell, 0, -1).Value = "Macro Before Simulation (enabled, macro), starting with v6, this is legacy setting"
            .Range(MODEL_MACRO_BEFORE_SIM_CELL).Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            Dim macroAfterSimEnabledCell As Excel.Range = .Range(MODEL_MACRO_AFTER_SIM_ENABLED_CELL)
            macroAfterSimEnabledCell.Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            XLUtil.XLRange.Offset(macroAfterSimEnabledCell, 0, -1).Value = "Macro After Simulation (enabled, macro), starting with v6, this is legacy setting"
            .Range(MODEL_MACRO_AFTER_SIM_CELL).Interior.Color = RISKOPT_SETTINGS_COLOR_INDEX
            'Create a few cells for cutting and pasting by RISK Optimizer Engine:
            'EFFICIENT FRONTIER
            'Is Efficient Frontier?(TRUE/FALSE)
            'FTOC Formula
            'REM Constraining Value Min
            'REM Constraining Value Max
            Dim analysisTypeCell As Excel.Range = .Range(MODEL_ANALYSIS_TYPE)
            analysisTypeCell.Interior.Color = EVOLVER_SETTINGS_COLOR_INDEX
            ' The EFFICIENT FRONTIER title goes above-left of the analysis type caption. The
            ' analysis type cell takes the first settings color, while the four EF cells after it
            ' return to the utility color.
            XLUtil.XLRange.Offset(analysisTypeCell, -1, -1).Value = "EFFICIENT FRONTIER"
            XLUtil.XLRange.Offset(analysisTypeCell, 0, -1).Value = "Analysis Type (Standard vs. Efficient Frontier)"
            Dim efFormulaToConstrainCell As Excel.Range = .Range(UTILITY_EF_CELL_WITH_FORMULA_TO_CONSTRAIN)
            efFormulaToConstrainCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(efFormulaToConstrainCell, 0, -1).Value = "EF Item to Constrain"
            Dim efConstraintMinimumCell As Excel.Range = .Range(UTILITY_EF_CONSTRAINT_MINIMUM)
            efConstraintMinimumCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(efConstraintMinimumCell, 0, -1).Value = "EF Constraint Minimum"
            Dim efConstraintMaximumCell As Excel.Range = .Range(UTILITY_EF_CONSTRAINT_MAXIMUM)
            efConstraintMaximumCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(efConstraintMaximumCell, 0, -1).Value = "EF Constraint Maximum"
            ' This is the last formatting step; once it runs without error, every cell listed in
            ' this method has been colored and captioned.
            Dim efFormulaForDtoolsCell As Excel.Range = .Range(UTILITY_EF_FORMULA_FOR_DTOOLS)
            efFormulaForDtoolsCell.Interior.Color = UTILITY_CELLS_COLOR_INDEX
            XLUtil.XLRange.Offset(efFormulaForDtoolsCell, 0, -1).Value = "EF Formula for Dtools"
        End With
' Reached both by falling through after the last step and by the error jump, so nothing past this
' label can tell whether formatting finished.
ErrorHandlerExit:
    End Sub
End Class
