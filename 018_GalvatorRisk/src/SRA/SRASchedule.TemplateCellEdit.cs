/*
 * Refreshes the task template rows of a worksheet after an edit or a full refresh, rewriting
 * formulas, values, lock states and formats cell by cell. UpdateTemplateCells first maps every
 * template column to its Excel range. It then picks the columns that overlap the edited range, or
 * all of them, and widens that set so the Duration formula and its distribution parameter columns
 * are refreshed together. For each affected row it reads the task's flags and distribution type,
 * then visits each chosen column; the Duration case can change the distribution type and mismatch
 * flag that later Custom columns of the same row use. Protection, Excel interface state and the
 * status bar are changed during the run and put back in the finally block.
 */
using Excel = Microsoft.Office.Interop.Excel;
using Galvator.DT.XLUtil;
using Galvator.Risk.Schedule;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Galvator.Risk.SRA
{
    internal partial class SRASchedule
    {
        #region UpdateTemplateCells

        /// <summary>
        /// p_Cell is the edited range. p_ValidateAllColumns processes every template column instead
        /// of only the overlapping ones. p_FormatAll reapplies cell formats and distribution
        /// comments to every visited cell. p_ColorCellsHandler, when given, is called for each
        /// Duration cell handled by the named-distribution branch. Exceptions thrown inside the try
        /// block are logged and not passed on, so a missing column or range ends the run without an
        /// error reaching the caller.
        /// </summary>
        internal void UpdateTemplateCells(Excel.Range p_Cell, bool p_ValidateAllColumns = false, bool p_FormatAll = false, UpdateColorCellsRange p_ColorCellsHandler = null)
        {
            Context.DebugLog.WriteText(string.Format("SRA - {0} entered.", MethodBase.GetCurrentMethod().Name));

            // input cell was NULL so just return and do nothing
            if (p_Cell == null)
            {
                // A null range returns before the try block, so protection, interface state and
                // the finished log entry are not touched.
                return;
            }

            Excel.Worksheet xlWS = p_Cell.Worksheet;

            // The internal task sheet is used only to resolve xlFormatProbabilityRange, whose
            // cells the input links below connect to.
            Excel.Worksheet xlTaskInternalWS = Settings.TaskInternalWS.ws;

            InterfaceState previousExcelState = null;
            // The run continues when the sheet is marked as protected against changes via code, or
            // when ProtectedSheetManager reports it unprotected. Otherwise it returns before the
            // try block, so the re-protection in finally does not run either. The captured flag is
            // compared with ProtectContents at the end to decide whether to protect the sheet
            // again.
            bool protectedFromChanges = XLWorksheet.IsProtectedFromChangesViaCode(xlWS);
            if (!protectedFromChanges && !Context.ProtectedSheetManager.IsWorksheetUnprotected(xlWS))
            {
                return;
            }

            try
            {
                // allTemplateFields holds every template column so later lookups by name find
                // their ranges, while templateFields holds only the columns this call rewrites.
                // Both are keyed by column name, so two columns with the same name make Add throw,
                // and the catch block logs that and ends the run.
                Dictionary<string, ColumnAttributeEx> allTemplateFields = new Dictionary<string, ColumnAttributeEx>();
                Dictionary<string, ColumnAttributeEx> templateFields = new Dictionary<string, ColumnAttributeEx>();

                foreach (TaskColumn xlTaskColumn in TaskTemplateFields)
                {
                    // A column with no range on this sheet aborts the whole update through the
                    // exception below, before any cell is changed.
                    Excel.Range xlTaskRange = xlTaskColumn.GetXLRange(xlWS);
                    if (xlTaskRange == null)
                    {
                        throw new Exception("Missing Excel range for: " + xlTaskColumn.Name());
                    }

                    // A column is selected when its range intersects the edited range; editing one
                    // Optimistic cell, for example, selects only the Optimistic column at this
                    // point, and the block below may add more.
                    if (p_ValidateAllColumns || XLRange.Overlap(xlTaskRange, p_Cell))
                    {
                        templateFields.Add(xlTaskColumn.Name(), new ColumnAttributeEx(xlTaskColumn, xlTaskRange));
                    }

                    allTemplateFields.Add(xlTaskColumn.Name(), new ColumnAttributeEx(xlTaskColumn, xlTaskRange));
                }

                // Force an update of the distribution, parameters, and truncation columns if we are editing any of those columns, set the probability and impact columns,
                // or are doing a full refresh.
                bool hasDistribution = templateFields.ContainsKey(CustomTaskColumnNames.Distribution.ToString());
                // hasProbabilityOrImpact is true when the Duration column itself was selected. All
                // three flags are taken before the widening below, so they describe what the
                // caller touched, and they later steer which branch of the Duration case runs.
                bool hasProbabilityOrImpact = templateFields.ContainsKey(ColumnNames.Duration.ToString());
                bool hasTruncation = templateFields.ContainsKey(CustomTaskColumnNames.TruncationMin.ToString())
                    || templateFields.ContainsKey(CustomTaskColumnNames.TruncationMax.ToString());
                // Editing the Distribution or Duration column pulls in Duration and all
                // distribution input columns: three-point values, Param1 to Param5 and both
                // truncation bounds. The formula and its parameters are then rewritten from one
                // consistent type. Each key is added only when missing, which avoids the
                // duplicate-key exception of Dictionary.Add. A column absent from
                // allTemplateFields throws KeyNotFoundException, which the catch block logs.
                if (hasDistribution || hasProbabilityOrImpact)
                {
                    if (!templateFields.ContainsKey(ColumnNames.Duration.ToString())) templateFields.Add(ColumnNames.Duration.ToString(), allTemplateFields[ColumnNames.Duration.ToString()]);

                    if (!templateFields.ContainsKey(CustomTaskColumnNames.Distribution.ToString())) templateFields.Add(CustomTaskColumnNames.Distribution.ToString(), allTemplateFields[CustomTaskColumnNames.Distribution.ToString()]);
                    if (!templateFields.ContainsKey(CustomTaskColumnNames.Optimistic.ToString())) templateFields.Add(CustomTaskColumnNames.Optimistic.ToString(), allTemplateFields[CustomTaskColumnNames.Optimistic.ToString()]);
                    if (!templateFields.ContainsKey(CustomTaskColumnNames.MostLikely.ToString())) templateFields.Add(CustomTaskColumnNames.MostLikely.ToString(), allTemplateFields[CustomTaskColumnNames.MostLikely.ToString()]);
                    if (!templateFields.ContainsKey(CustomTaskColumnNames.Pessimistic.ToString())) templateFields.Add(CustomTaskColumnNames.Pessimistic.ToString(), allTemplateFields[CustomTaskColumnNames.Pessimistic.ToString()]);
                    if (!templateFields.ContainsKey(CustomTaskColumnNames.Param1.ToString())) templateFields.Add(CustomTaskColumnNames.Param1.ToString(), allTemplateFields[CustomTaskColumnNames.Param1.ToString()]);
                    if (!templateFields.ContainsKey(CustomTaskColumnNames.Param2.ToString())) templateFields.Add(CustomTaskColumnNames.Param2.ToString(), allTemplateFields[CustomTaskColumnNames.Param2.ToString()]);
                    if (!templateFields.ContainsKey(CustomTaskColumnNames.Param3.ToString())) templateFields.Add(CustomTaskColumnNames.Param3.ToString(), allTemplateFields[CustomTaskColumnNames.Param3.ToString()]);
                    if (!templateFields.ContainsKey(CustomTaskColumnNames.Param4.ToString())) templateFields.Add(CustomTaskColumnNames.Param4.ToString(), allTemplateFields[CustomTaskColumnNames.Param4.ToString()]);
                    if (!templateFields.ContainsKey(CustomTaskColumnNames.Param5.ToString())) templateFields.Add(CustomTaskColumnNames.Param5.ToString(), allTemplateFields[CustomTaskColumnNames.Param5.ToString()]);
                    if (!templateFields.ContainsKey(CustomTaskColumnNames.TruncationMin.ToString())) templateFields.Add(CustomTaskColumnNames.TruncationMin.ToString(), allTemplateFields[CustomTaskColumnNames.TruncationMin.ToString()]);
                    if (!templateFields.ContainsKey(CustomTaskColumnNames.TruncationMax.ToString())) templateFields.Add(CustomTaskColumnNames.TruncationMax.ToString(), allTemplateFields[CustomTaskColumnNames.TruncationMax.ToString()]);
                }
                else if (hasTruncation)
                {
                    // Editing only a truncation bound adds just Duration, because the bounds are
                    // arguments of the Duration formula and the parameter columns need no change.
                    if (!templateFields.ContainsKey(ColumnNames.Duration.ToString())) templateFields.Add(ColumnNames.Duration.ToString(), allTemplateFields[ColumnNames.Duration.ToString()]);
                }

                // no new columns to update - just return
                if (templateFields.Count == 0)
                {
                    // Returning inside try still runs the finally block. previousExcelState is
                    // still null there, so only the protection check, the garbage collection and
                    // the final log happen.
                    return;
                }

                // Duration input range on the internal task sheet. Its cell at the same task
                // offset is passed to AddInputLink and RemoveInputLink together with the
                // template's Duration cell.
                Excel.Range xlFormatProbabilityRange = Utility.GetRangeByColumnName(xlTaskInternalWS, ColumnNames.Duration, CalculationType.Input);
                // These ranges come from allTemplateFields, not templateFields, because they are
                // read for every row even when their column is not rewritten, for example the
                // Distribution value and the truncation cells.
                Excel.Range xlProbabilityRange = allTemplateFields[ColumnNames.Duration.ToString()].ColRange;
                Excel.Range xlDistributionRange = allTemplateFields[CustomTaskColumnNames.Distribution.ToString()].ColRange;
                Excel.Range xlTruncationMinRange = allTemplateFields[CustomTaskColumnNames.TruncationMin.ToString()].ColRange;
                Excel.Range xlTruncationMaxRange = allTemplateFields[CustomTaskColumnNames.TruncationMax.ToString()].ColRange;

                // The column labels below are joined with a row number into cell references inside
                // generated formulas. If GetExcelColumnName returned "K" for the TruncationMin
                // column and riIndex were 7, the truncation argument would be "K7". "$" + label +
                // row fixes only the column, and label + "$1" fixes row 1.
                string probabilityColumnName = Utility.GetExcelColumnName(allTemplateFields[ColumnNames.Name.ToString()].ColRange.Column);
                string probabilitiesColumnName = Utility.GetExcelColumnName(xlProbabilityRange.Column);
                string optimisticColumnName = Utility.GetExcelColumnName(allTemplateFields[CustomTaskColumnNames.Optimistic.ToString()].ColRange.Column);
                string mostLikelyColumnName = Utility.GetExcelColumnName(allTemplateFields[CustomTaskColumnNames.MostLikely.ToString()].ColRange.Column);
                string pessimisticColumnName = Utility.GetExcelColumnName(allTemplateFields[CustomTaskColumnNames.Pessimistic.ToString()].ColRange.Column);
                string param1ColumnName = Utility.GetExcelColumnName(allTemplateFields[CustomTaskColumnNames.Param1.ToString()].ColRange.Column);
                string param2ColumnName = Utility.GetExcelColumnName(allTemplateFields[CustomTaskColumnNames.Param2.ToString()].ColRange.Column);
                string param3ColumnName = Utility.GetExcelColumnName(allTemplateFields[CustomTaskColumnNames.Param3.ToString()].ColRange.Column);
                string param4ColumnName = Utility.GetExcelColumnName(allTemplateFields[CustomTaskColumnNames.Param4.ToString()].ColRange.Column);
                string param5ColumnName = Utility.GetExcelColumnName(allTemplateFields[CustomTaskColumnNames.Param5.ToString()].ColRange.Column);
                string truncationMinColumnName = Utility.GetExcelColumnName(xlTruncationMinRange.Column);
                string truncationMaxColumnName = Utility.GetExcelColumnName(xlTruncationMaxRange.Column);

                // Reference names built from column enums and used as formula text:
                // modelColumnName appears in "=" + modelColumnName and "=Simulated" +
                // modelColumnName, and the others are passed to GetFormulaDistribution and
                // GetFormulaMean.
                string modelColumnName = Utility.GetReferenceName(ColumnNames.Duration, false);
                string probabilityColumnName2 = Utility.GetReferenceName(ColumnNames.ActualDuration, false);
                string impactColumnName = Utility.GetReferenceName(ColumnNames.PercentComplete, false);
                string criticalityColumnName = Utility.GetReferenceName(ColumnNames.TaskCriticality, false);

                // Interface state is changed only after all lookups have succeeded. The returned
                // state is restored in finally and stays null when an earlier step threw.
                previousExcelState = XLApplication.SetInterfaceState(Context.ExcelApplication, Utility.LocalizeExcelStatus(Context, "UpdatingModel"), true);

                // Rows come from the edited range even when p_ValidateAllColumns is set, so only
                // the rows the caller passed are refreshed.
                IEnumerable<Int32> rowIndices = XLRange.GetRowIndicesFromRange(p_Cell);

                // rowStart and rowEnd are the sheet row numbers of the first and last cells of the
                // Duration column, which bound the task table.
                Int32 rowStart = (Int32)xlProbabilityRange.Rows[1].Row;
                Int32 rowEnd = (Int32)xlProbabilityRange.Rows[xlProbabilityRange.Rows.Count].Row;
                int itemCount = rowIndices.Count();
                int itemCurrent = 0;
                // The status bar is updated every itemCount / 100 rows: with 250 rows that is
                // every 2 rows, about 100 updates. With fewer than 100 rows the quotient is 0, so
                // it becomes itemCount and the bar updates at most once, when itemCurrent reaches
                // itemCount. The fallback also keeps the modulo below from dividing by zero.
                int itemCurrentCheckPoint = itemCount / 100;
                if (itemCurrentCheckPoint == 0) itemCurrentCheckPoint = itemCount;
                int colCount = templateFields.Count;

                // Settings and schedule flags are read once here and reused for every row instead
                // of being queried per cell.
                TaskTemplateSettings templateSettings = Settings.TaskTemplateSettings;
                TaskTableSettings tableSettings = Settings.TaskTableSettings;
                bool showProjectSummaryTask = Schedule.ShowProjectSummaryTask;
                int maxRowGroupLevel = tableSettings.MaxRowGroupLevel;
                bool enableRowGrouping = tableSettings.EnableRowGrouping;

                Context.DebugLog.WriteText(string.Format("SRA - About to edit {0} rows and {1} columns.", itemCount, colCount));

                // for each row in the region of the template to edit
                foreach (Int32 riIndex in rowIndices)
                {
                    // Rows above the table are skipped, and the first row past rowEnd ends the
                    // loop, so later rows in the sequence are visited only if the indices arrive
                    // in ascending order.
                    if (riIndex < rowStart) continue;
                    if (riIndex > rowEnd) break;

                    // taskIndexAbs is the zero-based offset into the table and taskIndex the
                    // one-based position used with Range.Cells. With rowStart 5 and riIndex 7,
                    // Schedule.Tasks.Item receives 2 and each column's Cells[3] is the cell on
                    // sheet row 7.
                    Int32 taskIndexAbs = riIndex - rowStart;
                    Int32 taskIndex = taskIndexAbs + 1;

                    ITask taskCurrent = Schedule.Tasks.Item(taskIndexAbs);

                    bool isRowSummary = taskCurrent.IsSummary;
                    bool isRowMilestone = taskCurrent.IsMilestone;
                    bool isRowNoDuration = taskCurrent.HasNoDuration;
                    bool isRowActive = taskCurrent.IsActive;
                    // A row is protected when it is a summary, a milestone, inactive or has no
                    // duration. Protected rows get their Custom cells locked and cleared, and
                    // their distribution function is taken as None without reading the formula.
                    bool isRowProtected = isRowSummary || isRowMilestone || !isRowActive || isRowNoDuration;

                    Excel.Range xlDistributionRangeRow = xlDistributionRange.Cells[taskIndex];
                    // Value2 of an empty cell is null, so the distribution name passed on may be
                    // null.
                    string xlDistributionRangeRowValue = xlDistributionRangeRow.Value2?.ToString();

                    // determine row reference criteria
                    TaskTemplateDistributionType taskDistribution = Utility.GetDistributionTypeByName(this, xlDistributionRangeRowValue);
                    // taskDistribution is the type named in the Distribution cell;
                    // taskDistributionFunction is the type recognized from the formula in the
                    // Duration cell. hasManualDistributionFunction is true when they disagree, for
                    // example when the cell names Lognorm but the formula holds another function.
                    // That flag later forces parameter formulas and the distribution comment to be
                    // rewritten.
                    dynamic taskDistributionFunction = isRowProtected ? TaskTemplateDistributionType.None : (TaskTemplateDistributionType)Utility.GetDistributionTypeByFunction(this, xlProbabilityRange.Cells[taskIndex]);
                    bool hasManualDistributionFunction = (taskDistributionFunction != taskDistribution);

                    // set the row format
                    if (enableRowGrouping)
                        Utility.SetFormatByRow(xlWS.Rows[riIndex], taskCurrent, maxRowGroupLevel, showProjectSummaryTask);

                    // loop through columns
                    foreach (ColumnAttributeEx xlTemplateField in templateFields.Values)
                    {
                        TaskColumn xlTaskColumn = xlTemplateField.ColAttribute;
                        Excel.Range xlTemplateRangeCol = xlTemplateField.ColRange;

                        // Cells[taskIndex] is one-based relative to the column range, so it lands
                        // on sheet row riIndex.
                        Excel.Range xlCell = xlTemplateRangeCol.Cells[taskIndex];

                        // initialize the return value as if the cell is not locked.
                        bool previousLockState = false;
                        // previousLockState receives what UpdateLockState returns and, when
                        // p_FormatAll is false, decides after the switch whether SetFormatByCell
                        // runs. currentLockState is the lock wanted for cells whose lock depends
                        // on their content or on the distribution.
                        bool currentLockState = false;

                        // The default case sits before ColumnNames.Custom, which C# allows because
                        // case order does not affect matching.
                        switch (xlTaskColumn.ColumnName)
                        {
                            case ColumnNames.Summary:

                                // Summary cells are always locked. Active rows get a mean formula
                                // over the criticality reference name, and inactive rows get a
                                // "=Simulated" formula for the column's own reference name.
                                previousLockState = Utility.UpdateLockState(xlCell, true, UniqueKey);

                                if (isRowActive)
                                {
                                    XLRange.SetFormulaXLocal(Context, xlCell, Utility.GetFormulaMean(Context, criticalityColumnName));
                                }
                                else
                                {
                                    XLRange.SetFormulaXLocal(Context, xlCell, "=Simulated" + xlTaskColumn.ReferenceName);
                                }

                                break;

                            case ColumnNames.Probability:
                            case ColumnNames.Impact:
                            case ColumnNames.ProbabilityImpact:
                            case ColumnNames.TaskCriticality:
                            case ColumnNames.RiskCriticality:
                            case ColumnNames.TaskCriticalityWeighted:
                            case ColumnNames.RiskCriticalityWeighted:
                            case ColumnNames.Schedule:
                                // Output columns of inactive rows are locked and point at the
                                // Simulated name. For active rows the lock follows whether the
                                // cell already holds a risk output, and ValidateOutputCell checks
                                // the cell against the column's reference name.
                                if (!isRowActive)
                                {
                                    previousLockState = Utility.UpdateLockState(xlCell, true, UniqueKey);
                                    XLRange.SetFormulaXLocal(Context, xlCell, "=Simulated" + xlTaskColumn.ReferenceName);
                                }
                                else
                                {
                                    currentLockState = Galvator.Risk.Main.FunctionUtilities.CellContainsRiskOutput(Context, xlCell);
                                    previousLockState = Utility.UpdateLockState(xlCell, currentLockState, UniqueKey);

                                    Utility.ValidateOutputCell(Context, xlCell, xlTaskColumn.ReferenceName);
                                }
                                break;

                            case ColumnNames.Duration:

                                // Duration carries the distribution. Inactive, milestone and
                                // no-duration rows get a locked "=Simulated" formula, and summary
                                // rows are handled like outputs. All other rows fall through to
                                // the input logic below, where the lock is released only for
                                // Manual distributions.
                                if (!isRowActive || isRowMilestone || isRowNoDuration)
                                {
                                    previousLockState = Utility.UpdateLockState(xlCell, true, UniqueKey);
                                    XLRange.SetFormulaXLocal(Context, xlCell, "=Simulated" + modelColumnName);
                                }
                                else if (isRowSummary)
                                {
                                    currentLockState = Galvator.Risk.Main.FunctionUtilities.CellContainsRiskOutput(Context, xlCell);
                                    previousLockState = Utility.UpdateLockState(xlCell, currentLockState, UniqueKey);
                                    
                                    Utility.ValidateOutputCell(Context, xlCell, modelColumnName);
                                }
                                else
                                {
                                    Excel.Range xlOptimisticCell = xlTruncationMinRange.Cells[taskIndex];
                                    Excel.Range xlPessimisticCell = xlTruncationMaxRange.Cells[taskIndex];

                                    // Truncation references are built only when a bound cell holds
                                    // a valid value; otherwise that argument is empty text. If
                                    // only TruncationMin is valid on row 7, truncationMin becomes
                                    // its label followed by 7 and truncationMax stays empty.
                                    bool taskTruncationMin = Utility.IsValidValue(xlOptimisticCell.Value2);
                                    bool taskTruncationMax = Utility.IsValidValue(xlPessimisticCell.Value2);
                                    string truncationMin = taskTruncationMin ? truncationMinColumnName + riIndex.ToString() : "";
                                    string truncationMax = taskTruncationMax ? truncationMaxColumnName + riIndex.ToString() : "";

                                    currentLockState = taskDistribution != TaskTemplateDistributionType.Manual;
                                    previousLockState = Utility.UpdateLockState(xlCell, currentLockState, UniqueKey);

                                    // Three exclusive branches follow, chosen by which columns the
                                    // caller touched. The Distribution column wins over Duration,
                                    // and truncation counts only when neither was touched, because
                                    // the flags were taken before the widening.
                                    if (hasDistribution)
                                    {
                                        switch (taskDistribution)
                                        {
                                            case TaskTemplateDistributionType.None:
                                                {
                                                    // With type None the formula is rebuilt only when it
                                                    // does not already match. The input link for the
                                                    // model name is removed in either case.
                                                    if (hasManualDistributionFunction)
                                                    {
                                                        // update the formula
                                                        string taskFormula = Utility.GetFormulaDistribution(
                                                            Context,
                                                            taskDistribution,
                                                            modelColumnName,
                                                            probabilitiesColumnName + "$1",
                                                            "$" + probabilityColumnName + riIndex.ToString(),
                                                            param1ColumnName + riIndex.ToString(),
                                                            param2ColumnName + riIndex.ToString(),
                                                            param3ColumnName + riIndex.ToString(),
                                                            param4ColumnName + riIndex.ToString(),
                                                            param5ColumnName + riIndex.ToString(),
                                                            taskTruncationMin ? truncationMin : "",
                                                            taskTruncationMax ? truncationMax : "",
                                                            probabilityColumnName2,
                                                            impactColumnName);

                                                        XLRange.SetFormulaXLocal(Context, xlCell, taskFormula);
                                                    }

                                                    Utility.RemoveInputLink(Context, xlFormatProbabilityRange.Cells[taskIndex], modelColumnName);
                                                }
                                                break;

                                            case TaskTemplateDistributionType.Manual:
                                                {
                                                    // risk map "NONE" and PT manual 
                                                    if (taskDistributionFunction == TaskTemplateDistributionType.None)
                                                    {
                                                        // A Manual type over a formula recognized as None is
                                                        // replaced with a plain reference to the model name.
                                                        // Any other recognized formula is left as it is, and
                                                        // the input link is added in both cases.
                                                        XLRange.SetFormulaXLocal(Context, xlCell, "=" + modelColumnName);
                                                    }

                                                    Utility.AddInputLink(Context, xlCell, xlFormatProbabilityRange.Cells[taskIndex]);
                                                }
                                                break;

                                            default:
                                                {
                                                    // For named distribution types the formula is
                                                    // rebuilt only when the recognized function differs,
                                                    // so a formula that already matches keeps its
                                                    // current text. The input link is always added, and
                                                    // the optional color handler runs for the cell.
                                                    if (hasManualDistributionFunction)
                                                    {
                                                        string taskFormula = Utility.GetFormulaDistribution(
                                                            Context,
                                                            taskDistribution,
                                                            modelColumnName,
                                                            probabilitiesColumnName + "$1",
                                                            "$" + probabilityColumnName + riIndex.ToString(),
                                                            param1ColumnName + riIndex.ToString(),
                                                            param2ColumnName + riIndex.ToString(),
                                                            param3ColumnName + riIndex.ToString(),
                                                            param4ColumnName + riIndex.ToString(),
                                                            param5ColumnName + riIndex.ToString(),
                                                            taskTruncationMin ? truncationMin : "",
                                                            taskTruncationMax ? truncationMax : "",
                                                            probabilityColumnName2,
                                                            impactColumnName);
                                                        XLRange.SetFormulaXLocal(Context, xlCell, taskFormula);
                                                    }

                                                    Utility.AddInputLink(Context, xlCell, xlFormatProbabilityRange.Cells[taskIndex]);

                                                    if (p_ColorCellsHandler != null)
                                                    {
                                                        p_ColorCellsHandler(xlCell);
                                                    }
                                                }
                                                break;
                                        }
                                    }
                                    else if (hasProbabilityOrImpact)
                                    {
                                        // Duration was edited directly. When its formula holds no
                                        // recognized distribution, a Manual row keeps its value,
                                        // or gets "=" + model name when it has no valid value, and
                                        // is linked. Any other row is reset to the Simulated
                                        // formula and unlinked, and taskDistribution becomes None
                                        // for the Custom columns that follow.
                                        if (taskDistributionFunction == TaskTemplateDistributionType.None)
                                        {
                                            if (taskDistribution == TaskTemplateDistributionType.Manual)
                                            {
                                                if (!Utility.IsValidValue(xlCell.Value2))
                                                {
                                                    XLRange.SetFormulaXLocal(Context, xlCell, "=" + modelColumnName);
                                                }

                                                Utility.AddInputLink(Context, xlCell, xlFormatProbabilityRange.Cells[taskIndex]);
                                            }
                                            else
                                            {
                                                XLRange.SetFormulaXLocal(Context, xlCell, "=Simulated" + modelColumnName);
                                                Utility.RemoveInputLink(Context, xlFormatProbabilityRange.Cells[taskIndex], modelColumnName);

                                                // The mismatch flag is recomputed before
                                                // taskDistribution is overwritten, so it records
                                                // whether the Distribution cell disagreed with the
                                                // formula. A cell naming Lognorm over a None formula
                                                // gives true, which later makes the Distribution
                                                // column refresh its comment.
                                                hasManualDistributionFunction = taskDistributionFunction != taskDistribution;
                                                taskDistribution = (TaskTemplateDistributionType)taskDistributionFunction;
                                            }
                                        }
                                        else
                                        {
                                            // For a non-Manual row with a recognized formula, the
                                            // current formula text is compared with the one built
                                            // from the named type. Any difference, or an earlier
                                            // mismatch, turns the function into Manual, so the
                                            // formula text is left as it is and the row is then
                                            // treated as Manual.
                                            if (taskDistribution != TaskTemplateDistributionType.Manual)
                                            {
                                                // retrieve the formula
                                                string currentFormula = XLRange.GetFormulaXLocal(Context, xlCell);
                                                string builtFormula = Utility.GetFormulaDistribution(
                                                    Context,
                                                    taskDistribution,
                                                    modelColumnName,
                                                    probabilitiesColumnName + "$1",
                                                    "$" + probabilityColumnName + riIndex.ToString(),
                                                    param1ColumnName + riIndex.ToString(),
                                                    param2ColumnName + riIndex.ToString(),
                                                    param3ColumnName + riIndex.ToString(),
                                                    param4ColumnName + riIndex.ToString(),
                                                    param5ColumnName + riIndex.ToString(),
                                                    taskTruncationMin ? truncationMin : "",
                                                    taskTruncationMax ? truncationMax : "",
                                                    probabilityColumnName2,
                                                    impactColumnName);

                                                taskDistributionFunction = !hasManualDistributionFunction && Utility.CompareDistributionFunctions(Context, currentFormula, builtFormula)
                                                    ? taskDistributionFunction : TaskTemplateDistributionType.Manual;
                                            }

                                            // After linking, taskDistribution takes the function's
                                            // type. An unchanged Lognorm formula keeps Lognorm
                                            // with no mismatch, while a differing one sets
                                            // taskDistribution to Manual and the mismatch flag to
                                            // true for the rest of this row.
                                            Utility.AddInputLink(Context, xlCell, xlFormatProbabilityRange.Cells[taskIndex]);

                                            hasManualDistributionFunction = taskDistributionFunction != taskDistribution;
                                            taskDistribution = (TaskTemplateDistributionType)taskDistributionFunction;
                                        }
                                    }
                                    else if (hasTruncation && taskDistribution != TaskTemplateDistributionType.None && taskDistribution != TaskTemplateDistributionType.Manual)
                                    {
                                        // Only truncation was touched, so a named distribution has
                                        // just its truncation arguments replaced in the existing
                                        // formula, with empty text for a bound whose cell is not
                                        // valid.
                                        Utility.UpdateInputTruncation(Context, xlCell, truncationMin, truncationMax);
                                    }
                                }
                                break;

                            case ColumnNames.CriticalIndex:
                            case ColumnNames.RiskCriticalIndex:
                                {
                                    // Critical index cells are locked and cleared for inactive and
                                    // summary rows. Otherwise they are unlocked, and a value that
                                    // is not valid is replaced with 0 while a valid entry is kept.
                                    if (!isRowActive || isRowSummary)
                                    {
                                        previousLockState = Utility.UpdateLockState(xlCell, true, UniqueKey);
                                        xlCell.Value2 = null;
                                    }
                                    else
                                    {
                                        previousLockState = Utility.UpdateLockState(xlCell, false, UniqueKey);
                                        if (!Utility.IsValidValue(xlCell.Value2))
                                        {
                                            xlCell.Value2 = 0;
                                        }
                                    }
                                }
                                break;

                            default:
                                {
                                    // Any other column is read-only task data: the cell is locked
                                    // and overwritten with the value GetSRATaskFieldValue returns
                                    // for the task and column.
                                    previousLockState = Utility.UpdateLockState(xlCell, true, UniqueKey);
                                    xlCell.Value2 = Utility.GetSRATaskFieldValue(Schedule, taskCurrent, xlTaskColumn.ColumnName);
                                }
                                break;
                            case ColumnNames.Custom:

                                // The cast requires every column with ColumnNames.Custom to be a
                                // CustomTaskColumn. Any other type throws InvalidCastException,
                                // which the catch block logs.
                                CustomTaskColumnNames taskParamName = ((CustomTaskColumn)xlTaskColumn).CustomTaskColumnName;
                                if (isRowProtected)
                                {
                                    // Protected rows lock and clear every custom cell, and the
                                    // Distribution cell also gets the parameter description of
                                    // type None as its comment.
                                    previousLockState = Utility.UpdateLockState(xlCell, true, UniqueKey);
                                    if (taskParamName == CustomTaskColumnNames.Distribution)
                                    {
                                        Utility.SetCommentDistribution(this, xlCell, 
														Utility.GetParametersDescription(this, TaskTemplateDistributionType.None, false));
                                    }
                                    xlCell.Value2 = null;
                                }
                                else
                                {
                                    // Clear existing manual function parameters if the task row requires this parameter.
                                    // We do not want to clear the actual function only the parameter columns
                                    // The existing function already exists and is applied accordingly.
                                    bool requiredTaskColumnParam = Utility.IsTaskColumnNeededByDistributionType(taskParamName, taskDistribution);
                                    // required decides whether a value is written, and editable
                                    // decides the lock. A required but non-editable parameter is
                                    // locked and always recomputed; an editable one is recomputed
                                    // only when its cell holds no valid value, or on a mismatch
                                    // for Param1 to Param3.
                                    bool editableTaskColumnParam = Utility.IsTaskColumnEditable(taskParamName, taskDistribution);
                                    currentLockState = !editableTaskColumnParam;
                                    previousLockState = Utility.UpdateLockState(xlCell, currentLockState, UniqueKey);
                                    if (requiredTaskColumnParam)
                                    {
                                        dynamic taskParamValue = null;
                                        switch (taskParamName)
                                        {
                                            case CustomTaskColumnNames.Optimistic:
                                                // The three-point values are derived from the task's
                                                // scheduled duration through templateSettings. They
                                                // overwrite user entries only when the cell is
                                                // locked or holds no valid value.
                                                if (!editableTaskColumnParam || !Utility.IsValidValue(xlCell.Value2))
                                                {
                                                    taskParamValue = Utility.GetFormulaOptimistic(templateSettings, taskCurrent.Duration);
                                                }
                                                break;

                                            case CustomTaskColumnNames.MostLikely:

                                                if (!editableTaskColumnParam || !Utility.IsValidValue(xlCell.Value2))
                                                {
                                                    taskParamValue = Utility.GetFormulaMostLikely(templateSettings, taskCurrent.Duration);
                                                }
                                                break;

                                            case CustomTaskColumnNames.Pessimistic:

                                                if (!editableTaskColumnParam || !Utility.IsValidValue(xlCell.Value2))
                                                {
                                                    taskParamValue = Utility.GetFormulaPessimistic(templateSettings, taskCurrent.Duration);
                                                }
                                                break;

                                            case CustomTaskColumnNames.Param1:

                                                // Param1 to Param3 reference the Optimistic,
                                                // MostLikely and Pessimistic cells of the same row.
                                                // They are also rebuilt on a distribution mismatch,
                                                // so a row whose type changed above gets parameter
                                                // formulas for the new type.
                                                if (!editableTaskColumnParam || !Utility.IsValidValue(xlCell.Value2) || hasManualDistributionFunction)
                                                {
                                                    taskParamValue = Utility.GetFormulaParam1(templateSettings, modelColumnName, optimisticColumnName + riIndex.ToString());
                                                }
                                                break;

                                            case CustomTaskColumnNames.Param2:

                                                if (!editableTaskColumnParam || !Utility.IsValidValue(xlCell.Value2) || hasManualDistributionFunction)
                                                {
                                                    // Param2 is built with a flag that is true only for
                                                    // Lognorm, so its formula depends on the type as
                                                    // well as the MostLikely cell.
                                                    taskParamValue = Utility.GetFormulaParam2(templateSettings,
                                                        modelColumnName,
                                                        mostLikelyColumnName + riIndex.ToString(),
                                                        taskDistribution == TaskTemplateDistributionType.Lognorm);
                                                }
                                                break;

                                            case CustomTaskColumnNames.Param3:

                                                if (!editableTaskColumnParam || !Utility.IsValidValue(xlCell.Value2) || hasManualDistributionFunction)
                                                {
                                                    taskParamValue = Utility.GetFormulaParam3(templateSettings, modelColumnName, pessimisticColumnName + riIndex.ToString());
                                                }
                                                break;

                                            case CustomTaskColumnNames.Param4:

                                                if (!editableTaskColumnParam || !Utility.IsValidValue(xlCell.Value2))
                                                {
                                                    // Param4 depends on the distribution type and the
                                                    // task duration, and Param5 on the type alone.
                                                    // Neither looks at the mismatch flag; both change
                                                    // only when locked or holding no valid value.
                                                    taskParamValue = Utility.GetFormulaParam4(templateSettings, taskDistribution, taskCurrent.Duration);
                                                }
                                                break;

                                            case CustomTaskColumnNames.Param5:

                                                if (!editableTaskColumnParam || !Utility.IsValidValue(xlCell.Value2))
                                                {
                                                    taskParamValue = Utility.GetFormulaParam5(templateSettings, taskDistribution);
                                                }
                                                break;

                                            case CustomTaskColumnNames.Distribution:

                                                // show the distribution type if need be
                                                taskParamValue = Utility.LocalizeTaskTemplateDistributionType(this, taskDistribution);
                                                // show the distribution type and parameter info if need be.
                                                if (p_FormatAll || hasManualDistributionFunction)
                                                {
                                                    // The Distribution cell above is always rewritten
                                                    // with the localized name of taskDistribution, which
                                                    // the Duration case may have changed for this row.
                                                    // Its comment is refreshed only on a full format or
                                                    // a mismatch, and receives null instead of a
                                                    // description when ShowParamInfo is off.
                                                    Utility.SetCommentDistribution(this, xlCell, templateSettings.ShowParamInfo ? 
														Utility.GetParametersDescription(this, taskDistribution, false) : null);
                                                }
                                                break;
                                        }

                                        // Computed values beginning with "=" are written as
                                        // local-language formulas, and anything else as a plain
                                        // value. A null value leaves the cell unchanged.
                                        if (taskParamValue != null)
                                        {
                                            string taskParamValueFormula = taskParamValue.ToString();
                                            if (taskParamValueFormula.StartsWith("="))
                                            {
                                                XLRange.SetFormulaXLocal(Context, xlCell, taskParamValueFormula);
                                            }
                                            else
                                            {
                                                xlCell.Value2 = taskParamValue;
                                            }
                                        }
                                    }
                                    else if (taskDistribution != TaskTemplateDistributionType.Manual)
                                    {
                                        //  Make sure we clear empty params to avoid the simulation run error "Not enough values defined for parameters."
                                        // It occurs because the .Set in the full refresh of getting distribution changed the distribution to none, so it
                                        // when tried to run, there were no parameters.
                                        // DO NOT CLEAR OUT DISTRIBUTION TYPE COLUMN
                                        switch (taskParamName)
                                        {
                                            // Parameters and truncation bounds not needed by a
                                            // non-Manual type are emptied. Optimistic, MostLikely,
                                            // Pessimistic and the Distribution cell have no case
                                            // here and keep their values. Manual rows skip this
                                            // step, so their entered parameters stay.
                                            case CustomTaskColumnNames.Param1:
                                            case CustomTaskColumnNames.Param2:
                                            case CustomTaskColumnNames.Param3:
                                                xlCell.Value2 = null;
                                                break;
                                            case CustomTaskColumnNames.Param4:
                                                xlCell.Value2 = null;
                                                break;
                                            case CustomTaskColumnNames.Param5:
                                                xlCell.Value2 = null;
                                                break;
                                            case CustomTaskColumnNames.TruncationMin:
                                            case CustomTaskColumnNames.TruncationMax:
                                                xlCell.Value2 = null;
                                                break;
                                        }
                                    }
                                }

                                break;
                        }

                        // Apply format
                        if (p_FormatAll || previousLockState)
                            Utility.SetFormatByCell(this, xlTaskColumn, taskCurrent, xlCell);
                    }

                    // The progress counter advances only for rows inside the table, while
                    // itemCount counts every row of the edited range.
                    itemCurrent++;
                    if (itemCurrent % itemCurrentCheckPoint == 0)
                    {
                        // itemCurrent 50 of itemCount 200 gives 0.25, which the P0 format prints
                        // as a whole percentage.
                        double perc = (double)itemCurrent / (double)itemCount;
                        XLApplication.SetStatusBar(Context.ExcelApplication, Utility.LocalizeExcelStatus(Context, "UpdatingRowsX", perc.ToString("P0")));
                    }
                }
            }
            catch (Exception ex)
            {
                // Failures are logged with their message and not rethrown. Cells edited before the
                // error keep their new content, and the caller sees a normal return.
                string message = string.Format("SRA - {0} failed due to error: {1}", MethodBase.GetCurrentMethod().Name, ex.Message);
                Context.DebugLog.WriteText(message);
            }
            finally
            {
                // The sheet is protected again with UniqueKey when its ProtectContents state
                // differs from the flag captured at the start.
                if (protectedFromChanges != xlWS.ProtectContents)
                {
                    Utility.ProtectWorksheet(xlWS, UniqueKey);
                }
                // Restores the interface state saved before the loop, if it was saved.
                previousExcelState?.Restore(Context.ExcelApplication);
                // A forced garbage collection with finalizers runs after the many Interop range
                // objects created in the loop, before the finished entry is logged.
                Galvator.DT.Core.GCUtil.CollectAndRunFinalizers();
                Context.DebugLog.WriteText(string.Format("SRA - {0} finished.", MethodBase.GetCurrentMethod().Name));
            }
        }

        #endregion
    }
}
