/*
 * Builds the SRA template worksheet by filling one row per schedule task with formulas, values,
 * cell locks, formats and input links, and refreshes the worksheets when a new schedule replaces
 * the current one. CreateTemplateData reads the template table's local formulas into an array and
 * walks the rows of the given range, or of the whole template. It maps each row to a task by its
 * offset from the table's first row and fills each column according to the task kind (summary,
 * milestone, sub-task), whether the task is active, and the template settings. Locks and formats
 * are set directly only on early rows of each task group; at the end those rows' formats are
 * pasted over each whole group, and the array is written back in a single call. UpdateSchedule
 * swaps in the new schedule and then updates the internal worksheet before the template worksheet.
 */
using Galvator.DT.Core;
using Galvator.DT.XLUtil;
using Galvator.Risk.Schedule;
using System;
using System.Collections.Generic;
using Excel = Microsoft.Office.Interop.Excel;

namespace Galvator.Risk.SRA
{
    internal partial class SRASchedule
    {
        #region Methods

        /// <summary>
        /// Fills the template rows covered by p_Data, or the whole TemplateRange when p_Data is
        /// null. Computed content goes into an in-memory formula array that is written back once at
        /// the end. Locks, formats, input links and comments are applied to live cells as the loop
        /// runs. On cancellation the method returns before the array is written back, so no
        /// computed formulas reach the sheet, while formatting already applied to visited cells
        /// stays.
        /// </summary>
        internal void CreateTemplateData(
            UpdateProgressCountDelegate p_MaxCountDelegate,
            UpdateProgressCountDelegate p_CurrentCountDelegate,
            GetProgressCancelledDelegate p_GetCanceledDelegate,
            Excel.Range p_Data = null)
        {
            this.Context.DebugLog.WriteText($"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} entered.");
            try
            {
                var taskTemplateSettings = this.Settings.TaskTemplateSettings;
                var taskTableSettings = this.Settings.TaskTableSettings;
                var templateWS = this.Settings.TaskTemplateWS.ws;
                var scheduleWS = this.Settings.TaskInternalWS.ws;

                // A partial range (for example a multi-area selection) is still mapped onto the
                // full table, because row positions are measured against TemplateRange's first row
                // further down.
                var templateRange = p_Data ?? this.TemplateRange;
                var taskTableFields = this.TaskTemplateFields;
                // The progress maximum is the row count of the range being processed, not of the
                // whole table.
                int totalRows = XLRange.GetTotalRowCount(templateRange);
                p_MaxCountDelegate?.Invoke(totalRows);
                p_CurrentCountDelegate?.Invoke(1); // Start at 1 because of header

                // The task's name cell, which names each output and distribution (as UpdateTemplateCells does).
                var taskDurationColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, ColumnNames.Name).Column);
                // Each of these column letters is found on the template sheet by header name. They
                // are later combined with a row number to build cell references, such as
                // "{letter}{rowIndex}", inside the generated formulas.
                var taskDurationTypeColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, ColumnNames.Duration).Column);
                var taskDistributionTypeColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, CustomTaskColumnNames.Distribution).Column);
                var taskOptimisticColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, CustomTaskColumnNames.Optimistic).Column);
                var taskMostLikelyColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, CustomTaskColumnNames.MostLikely).Column);
                var taskPessimisticColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, CustomTaskColumnNames.Pessimistic).Column);
                var taskParam1ColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, CustomTaskColumnNames.Param1).Column);
                var taskParam2ColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, CustomTaskColumnNames.Param2).Column);
                var taskParam3ColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, CustomTaskColumnNames.Param3).Column);
                var taskParam4ColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, CustomTaskColumnNames.Param4).Column);
                var taskParam5ColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, CustomTaskColumnNames.Param5).Column);
                var taskTruncationMinColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, CustomTaskColumnNames.TruncationMin).Column);
                var taskTruncationMaxColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, CustomTaskColumnNames.TruncationMax).Column);
                var taskResourceCostColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, ColumnNames.TaskDelay).Column);
                var taskMaterialCostColumnName = Utility.GetExcelColumnName(Utility.GetRangeByColumnName(templateWS, ColumnNames.TaskAdditionalCost).Column);

                // Reference names used inside the generated formulas; they are resolved once here
                // and shared by every row.
                var durationTypeRefName = Utility.GetReferenceName(ColumnNames.Duration, false);
                var actualDurationRefName = Utility.GetReferenceName(ColumnNames.ActualDuration, false);
                var percentCompleteRefName = Utility.GetReferenceName(ColumnNames.PercentComplete, false);

                // These are the input columns on the internal worksheet. Template cells are linked
                // to them through AddInputLink, and they are indexed by taskArrayIndex.
                var durationRNG = Utility.GetRangeByColumnName(scheduleWS, ColumnNames.Duration, CalculationType.Input);
                var resourceCostRNG = Utility.GetRangeByColumnName(scheduleWS, ColumnNames.TaskDelay, CalculationType.Input);
                var materialCostRNG = Utility.GetRangeByColumnName(scheduleWS, ColumnNames.TaskAdditionalCost, CalculationType.Input);

                // When row grouping is enabled, these settings control how SetFormatByRow outlines
                // each row.
                bool showAllRows = this.Schedule.ShowProjectSummaryTask;
                int maxRowOutline = taskTableSettings.MaxRowGroupLevel;
                bool applyRowGrouping = taskTableSettings.EnableRowGrouping;

                // Calculate where to put the counter that tells that mm% of rows are loaded
                var totalRowsDividedIntoMax = totalRows / 100;
                // Status updates fire each time the processed count is a multiple of this divisor.
                // With 250 rows the divisor is 2, so an update comes every 2 rows. With 50 rows,
                // 50 / 100 is 0, so the divisor becomes 50 and only one update fires, after the
                // last row.
                if (totalRowsDividedIntoMax == 0)
                    totalRowsDividedIntoMax = totalRows;
                // End calculation

                int numRowsProcessed = 0;
                // Counts columns from 1 within a row. It is reset for each row and used both as
                // the cell index within the row and as the column index into the formula array.
                int columnIndex = 0;

                var distributionType = taskTemplateSettings.DistributionType;
                // The parameter description is built once, and only when ShowParamInfo is set. It
                // is reused as the comment text on every Distribution cell.
                string postString = taskTemplateSettings.ShowParamInfo ? Utility.GetParametersDescription(this, distributionType, p_SymbolFormat: false) : null;

                // One union range per task group. A group's range stays null until the first row
                // of that group has been fully processed, and that null state is what decides
                // whether a row's cells get locked and formatted directly.
                Excel.Range activeSummaryRNG = null;
                Excel.Range activeMilestoneRNG = null;
                Excel.Range activeSubTaskRNG = null;
                Excel.Range inactiveSummaryRNG = null;
                Excel.Range inactiveTaskRNG = null;

                var tableRange = this.TemplateRange;
                // The array always covers the whole TemplateRange, even when only p_Data is being
                // filled. Rows outside p_Data keep the formulas they already had when the array is
                // written back.
                var formulas = (Array)XLRange.GetFormulaXObjectLocal(this.Context, tableRange);
                // Absolute sheet row of the table's first row. Every processed row is positioned
                // relative to it.
                int firstRowIndex = tableRange.Rows[1].Row;

                this.Context.DebugLog.WriteText($"SRA - About to edit {totalRows} rows and {taskTableFields.Length} columns.");
                // Rows are visited area by area. Each row is identified only by its absolute row
                // number, so the areas need not be contiguous or in order.
                foreach (Excel.Range area in templateRange.Areas)
                {
                    foreach (Excel.Range rangeRow in area.Rows)
                    {
                        int rowIndex = rangeRow.Row;
                        // The template rows are expected to line up one-to-one with
                        // Schedule.Tasks. For example, if the table starts at sheet row 5, then
                        // sheet row 7 gives taskIndex 2 and array row 3, because the formula array
                        // and Excel range indexers count from 1.
                        int taskIndex = rowIndex - firstRowIndex;
                        int taskArrayIndex = taskIndex + 1;
                        var task = this.Schedule.Tasks[taskIndex];
                        bool isSummaryTask = task.IsSummary;
                        bool isMilestoneTask = task.IsMilestone;
                        bool isZeroDurationTask = task.HasNoDuration;
                        // Any task that is neither a summary nor a milestone counts as a sub-task,
                        // including zero-duration tasks. Those are still grouped with milestones
                        // further down.
                        bool isSubTask = !(isSummaryTask || isMilestoneTask);
                        bool isActive = task.IsActive;

                        columnIndex = 0;
                        if (applyRowGrouping)
                        {
                            // The outline or grouping format is applied to every row, not only to
                            // the first row of each group.
                            Utility.SetFormatByRow(rangeRow, task, maxRowOutline, showAllRows);
                        }

                        foreach (var taskColumn in taskTableFields)
                        {
                            columnIndex++;

                            // A null lock leaves the cell's Locked state unchanged. A null value
                            // leaves the array entry, which is the cell's existing formula,
                            // unchanged.
                            bool? locked = null;
                            object value = null;
                            Excel.Range cell = rangeRow.Cells[columnIndex];

                            switch (taskColumn.ColumnName)
                            {
                                case ColumnNames.StartVariance:
                                case ColumnNames.FinishVariance:
                                case ColumnNames.TotalSlack:
                                case ColumnNames.FreeSlack:
                                case ColumnNames.Criticality:
                                case ColumnNames.CruciticalityIndex:
                                case ColumnNames.SensitivityIndex:
                                case ColumnNames.DurationVariance:
                                    // The output formula is used only when the task is active and
                                    // its kind's output switch and per-column switch are both on.
                                    // Otherwise the cell gets a plain "=Simulated<reference>"
                                    // formula. That cell is editable only for active tasks that
                                    // were not selected for output; inactive tasks are always
                                    // locked.
                                    if (isActive)
                                    {
                                        if (
                                            (isSubTask && taskTemplateSettings.OutputSubTasks && taskTemplateSettings.OutputSubTaskColumns[taskColumn.ColumnName]) ||
                                            (isSummaryTask && taskTemplateSettings.OutputSummaryTasks && taskTemplateSettings.OutputSummaryTaskColumns[taskColumn.ColumnName]) ||
                                            (isMilestoneTask && taskTemplateSettings.OutputMilestoneTasks && taskTemplateSettings.OutputMilestoneTaskColumns[taskColumn.ColumnName])
                                            )
                                        {
                                            string colName = Utility.GetExcelColumnName(cell.Column);
                                            // The formula points at this column's header cell in
                                            // row 1 (row fixed, column relative) and at the task's
                                            // name cell (fully absolute on the current row).
                                            value = Utility.GetFormulaOutput(
                                                this.Context,
                                                taskColumn.ReferenceName,
                                                $"{colName}$1",
                                                $"${taskDurationColumnName}{rowIndex}");
                                            locked = true;
                                        }
                                        else
                                        {
                                            value = $"=Simulated{taskColumn.ReferenceName}";
                                            locked = false;
                                        }
                                    }
                                    else
                                    {
                                        value = $"=Simulated{taskColumn.ReferenceName}";
                                        locked = true;
                                    }
                                    break;
                                case ColumnNames.SRATemplatePercentDone:
                                    if (isActive)
                                    {
                                        // For active tasks the percent-done column gets the mean
                                        // formula. Inactive tasks show the simulated reference
                                        // instead. Both cases are locked.
                                        value = Utility.GetFormulaMean(this.Context, taskColumn.ReferenceName);
                                        locked = true;
                                    }
                                    else
                                    {
                                        value = $"=Simulated{taskColumn.ReferenceName}";
                                        locked = true;
                                    }
                                    break;
                                case ColumnNames.Duration:
                                    // The branches are checked in order. Active summaries selected
                                    // for output get an output formula. Other summaries, and all
                                    // inactive tasks, get the simulated reference, left unlocked
                                    // only for active summaries. Milestones and zero-duration
                                    // tasks get a locked simulated reference. Only the remaining
                                    // active sub-tasks get a distribution formula.
                                    if (isActive && isSummaryTask && taskTemplateSettings.OutputSummaryTasks && taskTemplateSettings.OutputSummaryTaskColumns[taskColumn.ColumnName])
                                    {
                                        value = Utility.GetFormulaOutput(this.Context, durationTypeRefName, $"{taskDurationTypeColumnName}$1", $"${taskDurationColumnName}{rowIndex}");
                                        locked = true;
                                    }
                                    else if (isSummaryTask || !isActive)
                                    {
                                        value = $"=Simulated{durationTypeRefName}";
                                        locked = !isActive;
                                    }
                                    else if (isMilestoneTask || isZeroDurationTask)
                                    {
                                        value = $"=Simulated{durationTypeRefName}";
                                        locked = true;
                                    }
                                    else
                                    {
                                        // When truncation is disabled, empty strings are passed in
                                        // place of the truncation cell references.
                                        var truncationMin = taskTemplateSettings.TruncationEnabled ? $"{taskTruncationMinColumnName}{rowIndex}" : string.Empty;
                                        var truncationMax = taskTemplateSettings.TruncationEnabled ? $"{taskTruncationMaxColumnName}{rowIndex}" : string.Empty;
                                        value = Utility.GetFormulaDistribution(
                                            this.Context,
                                            distributionType,
                                            durationTypeRefName,
                                            $"{taskDurationTypeColumnName}$1",
                                            $"${taskDurationColumnName}{rowIndex}",
                                            $"{taskParam1ColumnName}{rowIndex}",
                                            $"{taskParam2ColumnName}{rowIndex}",
                                            $"{taskParam3ColumnName}{rowIndex}",
                                            $"{taskParam4ColumnName}{rowIndex}",
                                            $"{taskParam5ColumnName}{rowIndex}",
                                            truncationMin,
                                            truncationMax,
                                            actualDurationRefName,
                                            percentCompleteRefName);
                                        // The distribution cell stays editable only for the Manual
                                        // distribution type.
                                        locked = distributionType != TaskTemplateDistributionType.Manual;

                                        // The input link to the internal worksheet's duration
                                        // column is added for any distribution type other than the
                                        // enum's zero value.
                                        if (distributionType != 0)
                                        {
                                            Utility.AddInputLink(this.Context, cell, durationRNG[taskArrayIndex]);
                                        }
                                    }
                                    break;
                                case ColumnNames.Custom:
                                    // Distribution parameter columns are locked and left unchanged
                                    // for summaries, milestones, inactive tasks and zero-duration
                                    // tasks. Only active sub-tasks with a duration can receive
                                    // parameter content.
                                    if (!isSubTask || !isActive || isZeroDurationTask)
                                    {
                                        locked = true;
                                    }
                                    else
                                    {
                                        var customTaskColumn = (CustomTaskColumn)taskColumn;
                                        var customTaskColumnName = customTaskColumn.CustomTaskColumnName;
                                        bool isTaskColumnNeeded = Utility.IsTaskColumnNeededByDistributionType(customTaskColumnName, distributionType);
                                        // Editability and need are decided separately: a column
                                        // can be locked and still receive a formula, or be
                                        // unlocked and receive none. In both cases value stays
                                        // null when the column is not needed.
                                        locked = !Utility.IsTaskColumnEditable(customTaskColumnName, distributionType);
                                        if (isTaskColumnNeeded)
                                        {
                                            switch (customTaskColumn.CustomTaskColumnName)
                                            {
                                                case CustomTaskColumnNames.Optimistic:
                                                    value = Utility.GetFormulaOptimistic(taskTemplateSettings, task.Duration);
                                                    break;
                                                case CustomTaskColumnNames.MostLikely:
                                                    value = Utility.GetFormulaMostLikely(taskTemplateSettings, task.Duration);
                                                    break;
                                                case CustomTaskColumnNames.Pessimistic:
                                                    value = Utility.GetFormulaPessimistic(taskTemplateSettings, task.Duration);
                                                    break;
                                                case CustomTaskColumnNames.Param1:
                                                    // Param1, Param2 and Param3 are built from the same
                                                    // row's Optimistic, MostLikely and Pessimistic
                                                    // cells. Param2 also takes a flag that is true only
                                                    // for the Lognorm distribution.
                                                    value = Utility.GetFormulaParam1(taskTemplateSettings, durationTypeRefName, $"{taskOptimisticColumnName}{rowIndex}");
                                                    break;
                                                case CustomTaskColumnNames.Param2:
                                                    value = Utility.GetFormulaParam2(taskTemplateSettings, durationTypeRefName, $"{taskMostLikelyColumnName}{rowIndex}", distributionType == TaskTemplateDistributionType.Lognorm);
                                                    break;
                                                case CustomTaskColumnNames.Param3:
                                                    value = Utility.GetFormulaParam3(taskTemplateSettings, durationTypeRefName, $"{taskPessimisticColumnName}{rowIndex}");
                                                    break;
                                                case CustomTaskColumnNames.Param4:
                                                    value = Utility.GetFormulaParam4(taskTemplateSettings, distributionType, task.Duration);
                                                    break;
                                                case CustomTaskColumnNames.Param5:
                                                    value = Utility.GetFormulaParam5(taskTemplateSettings, distributionType);
                                                    break;
                                                case CustomTaskColumnNames.TruncationMin:
                                                    value = Utility.GetFormulaTruncationMin(taskTemplateSettings, task.DurationType);
                                                    break;
                                                case CustomTaskColumnNames.TruncationMax:
                                                    value = Utility.GetFormulaTruncationMax(taskTemplateSettings, task.DurationType);
                                                    break;
                                                case CustomTaskColumnNames.Distribution:
                                                    // The cell shows the localized name of the
                                                    // distribution type. When ShowParamInfo is set, it
                                                    // also gets a cell comment carrying the parameter
                                                    // description built before the loop.
                                                    value = Utility.LocalizeTaskTemplateDistributionType(this, distributionType);
                                                    if (taskTemplateSettings.ShowParamInfo)
                                                    {
                                                        Utility.SetCommentDistribution(this, cell, postString);
                                                    }
                                                    break;
                                            }
                                        }
                                    }
                                    break;
                                case ColumnNames.TaskDelay:
                                    // Summaries and inactive tasks get a locked cell with its
                                    // content unchanged. Other tasks start at 0 and are linked to
                                    // the matching row of the internal worksheet's TaskDelay input
                                    // column.
                                    if (isSummaryTask || !isActive)
                                    {
                                        locked = true;
                                    }
                                    else
                                    {
                                        value = 0;
                                        Utility.AddInputLink(this.Context, cell, resourceCostRNG[taskArrayIndex]);
                                    }
                                    break;
                                case ColumnNames.TaskAdditionalCost:
                                    // Follows the same rule as TaskDelay, but links to the
                                    // TaskAdditionalCost input column.
                                    if (isSummaryTask || !isActive)
                                    {
                                        locked = true;
                                    }
                                    else
                                    {
                                        value = 0;
                                        Utility.AddInputLink(this.Context, cell, materialCostRNG[taskArrayIndex]);
                                    }
                                    break;
                                default:
                                    // Every other column shows a read-only field value taken from
                                    // the schedule for this task.
                                    value = Utility.GetSRATaskFieldValue(this.Schedule, task, taskColumn.ColumnName);
                                    locked = true;
                                    break;
                            }

                            // Values are written only into the in-memory array at this point; the
                            // sheet is not touched until SetFormulaXObjectLocal runs after the
                            // loop.
                            if (value != null)
                                formulas.SetValue(value, taskArrayIndex, columnIndex);

                            // Locking and cell formatting happen only while some group that this
                            // row matches has no collected row yet. A row can match several tests
                            // here; for example, an inactive summary also meets the summary test.
                            // Once each group has a row, later rows are skipped, and the format
                            // paste after the loop carries the first row's formatting across the
                            // rest of each group.
                            if ((!isActive && isSummaryTask && inactiveSummaryRNG == null) ||
                                (!isActive && !isSummaryTask && inactiveTaskRNG == null) ||
                                (isSummaryTask && activeSummaryRNG == null) ||
                                ((isMilestoneTask || isZeroDurationTask) && activeMilestoneRNG == null) ||
                                (isSubTask && activeSubTaskRNG == null))
                            {
                                if (locked.HasValue)
                                {
                                    cell.Locked = locked;
                                }
                                Utility.SetFormatByCell(this, taskColumn, task, cell);
                            }
                        }

                        // Each row joins exactly one group, tested in this order: inactive
                        // summary, inactive non-summary, active summary, active milestone or
                        // zero-duration task, and active sub-task.
                        if (!isActive && isSummaryTask)
                        {
                            inactiveSummaryRNG = XLRange.Union(inactiveSummaryRNG, rangeRow);
                        }
                        else if (!isActive && !isSummaryTask)
                        {
                            inactiveTaskRNG = XLRange.Union(inactiveTaskRNG, rangeRow);
                        }
                        else if (isSummaryTask)
                        {
                            activeSummaryRNG = XLRange.Union(activeSummaryRNG, rangeRow);
                        }
                        else if (isMilestoneTask || isZeroDurationTask)
                        {
                            activeMilestoneRNG = XLRange.Union(activeMilestoneRNG, rangeRow);
                        }
                        else
                        {
                            activeSubTaskRNG = XLRange.Union(activeSubTaskRNG, rangeRow);
                        }

                        numRowsProcessed++;
                        // Progress, the status bar percentage and cancellation are all handled at
                        // the same interval. The count reported is the sheet row number, not the
                        // processed count.
                        if (numRowsProcessed % totalRowsDividedIntoMax == 0)
                        {
                            var percentDone = (double)numRowsProcessed / totalRows;
                            XLApplication.SetStatusBar(this.Context.ExcelApplication, Utility.LocalizeExcelStatus(this.Context, "UpdatingRowsX", percentDone.ToString("P0")));
                            p_CurrentCountDelegate?.Invoke(rowIndex);

                            if (p_GetCanceledDelegate?.Invoke() == true)
                                return;
                        }
                    }
                }

                // Each group's first row (the first row of its first area) is copied to the
                // clipboard, and only its formats are pasted over every area of the group. Groups
                // that received no rows are skipped.
                var cells = new Excel.Range[] { activeSummaryRNG, activeMilestoneRNG, activeSubTaskRNG, inactiveSummaryRNG, inactiveTaskRNG };
                foreach (var range in cells)
                {
                    if (range != null)
                    {
                        range.Rows[1].Copy();
                        foreach (Excel.Range area in range.Areas)
                        {
                            area.PasteSpecial(Excel.XlPasteType.xlPasteFormats, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone, false, Type.Missing);
                        }
                    }
                }

                // The whole array, including rows outside p_Data, is written back to the table in
                // one call. This happens after the format paste.
                XLRange.SetFormulaXObjectLocal(this.Context, tableRange, formulas);

                // Leaves the selection on the first cell of the template sheet.
                XLRange.SetAsSelection(templateWS.Cells[1]);
            }
            catch (Exception ex)
            {
                // The failure is logged, then rethrown with `throw;`, which keeps the original
                // stack trace for the caller.
                string msg = $"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} failed due to error: {ex.Message}";
                this.Context.DebugLog.WriteText(msg);
                throw;
            }
            finally
            {
                // Runs after success, failure and cancellation alike, followed by the exit log
                // entry.
                GCUtil.CollectAndRunFinalizers();
                this.Context.DebugLog.WriteText($"SRA - {System.Reflection.MethodBase.GetCurrentMethod().Name} finished.");
            }
        }

        /// <summary>
        /// Replaces the current schedule with the one from p_NewSchedule and refreshes both
        /// worksheets, passing the same progress and cancel callbacks to each. Only the template
        /// update receives the change log.
        /// </summary>
        internal void UpdateSchedule(
            SRASchedule p_NewSchedule,
            IEnumerable<ReimportChangeLog> p_ChangeLog,
            UpdateProgressCountDelegate p_MaxCountDelegate,
            UpdateProgressCountDelegate p_CurrentCountDelegate,
            UpdateProgressTextDelegate p_TextDelegate,
            GetProgressCancelledDelegate p_CancelDelegate
            )
        {
            // The workbook is activated before any worksheet is changed.
            this.Workbook.Activate();

            // The schedule is replaced before the worksheets are refreshed. The internal worksheet
            // is updated first, and the template cells link to its input columns through
            // AddInputLink, as in CreateTemplateData.
            this.Schedule = p_NewSchedule.Schedule;
            this.Settings.TaskInternalWS.UpdateInternalWorksheet(p_NewSchedule, p_MaxCountDelegate, p_CurrentCountDelegate, p_TextDelegate, p_CancelDelegate);
            this.Settings.TaskTemplateWS.UpdateTemplateWorksheet(p_NewSchedule, p_MaxCountDelegate, p_CurrentCountDelegate, p_TextDelegate, p_CancelDelegate, p_ChangeLog);
        }

        #endregion
    }
}
