/*
 * Picks Excel number formats for the task columns of an SRA task template worksheet, writes task
 * field values into those columns, and removes a worksheet-level defined name by rewriting the
 * formulas that use it. GetDefaultNumberFormat maps a column, and for some columns the row's task,
 * to an Excel format code built from fixed codes, localized strings, the schedule's accounting
 * format and per-task units. SetFormatByCells and SetValueByCells walk a column's cells,
 * optionally clipped to a caller's range, and map each cell's row to a task by its offset from the
 * column's first data row. They then pass each cell to SetFormatByCell or GetSRATaskFieldValue.
 * RemoveReferenceName finds every formula containing the name, passes each matching cell to
 * ReplaceReferenceNameForValue along with the name's evaluated value, and deletes the name
 * afterwards unless that rewriting failed.
 */
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.Reporting;
using Galvator.DT.Simulation;
using Galvator.DT.XLUtil;
using System;
using System.CodeDom;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;

namespace Galvator.Risk.SRA
{
    internal static partial class Utility
    {
        /// <summary>
        /// Returns the Excel NumberFormat code for one column. Most columns get a fixed code, but
        /// durations, enums and custom three-point columns also read the task or the schedule
        /// settings, so the result can differ from row to row within one column. Any column name
        /// not listed falls through to "General". A custom column whose name matches no inner case
        /// returns null. An unsupported task template type throws.
        /// </summary>
        internal static String GetDefaultNumberFormat(SRASchedule p_sraSchedule, TaskColumn p_Column, Galvator.Risk.Schedule.ITask p_Task)
        {
            // Stays null only on the CustomTaskColumn path when the inner switch has no matching
            // case, because that switch has no default.
            string numberFormat = null;

            switch (p_Column.ColumnName)
            {
                //Default numberFormat
                case Galvator.Risk.Schedule.ColumnNames.Unique_ID:
                case Galvator.Risk.Schedule.ColumnNames.IsUserGeneratedUID:
                case Galvator.Risk.Schedule.ColumnNames.ID:
                case Galvator.Risk.Schedule.ColumnNames.WBSLevel:
                    // "0" shows a whole number with no decimals, so a stored 12 shows as 12 and a
                    // stored 12.6 shows as 13.
                    numberFormat = "0";
                    break;

                //Text
                case Galvator.Risk.Schedule.ColumnNames.Name:
                case Galvator.Risk.Schedule.ColumnNames.WBS:
                case Galvator.Risk.Schedule.ColumnNames.Hyperlink:
                case Galvator.Risk.Schedule.ColumnNames.OutlineNumber:
                    // "@" is Excel's text format, so these values are shown as text rather than
                    // read as numbers.
                    numberFormat = "@";
                    break;

                //DateTime
                case Galvator.Risk.Schedule.ColumnNames.EarlyStart:
                case Galvator.Risk.Schedule.ColumnNames.TaskBaselineStart:
                case Galvator.Risk.Schedule.ColumnNames.EarlyFinish:
                case Galvator.Risk.Schedule.ColumnNames.TaskBaselineFinish:
                case Galvator.Risk.Schedule.ColumnNames.Milestone:
                case Galvator.Risk.Schedule.ColumnNames.Start:
                case Galvator.Risk.Schedule.ColumnNames.Finish:
                case Galvator.Risk.Schedule.ColumnNames.BaselineEarlyStart:
                case Galvator.Risk.Schedule.ColumnNames.BaselineEarlyFinish:
                case Galvator.Risk.Schedule.ColumnNames.AnchorDate:
                case Galvator.Risk.Schedule.ColumnNames.ActualStart:
                case Galvator.Risk.Schedule.ColumnNames.ActualFinish:
                case Galvator.Risk.Schedule.ColumnNames.ActualEarlyStart:
                case Galvator.Risk.Schedule.ColumnNames.ActualEarlyFinish:
                case Galvator.Risk.Schedule.ColumnNames.RemainingEarlyStart:
                case Galvator.Risk.Schedule.ColumnNames.RemainingEarlyFinish:
                case Galvator.Risk.Schedule.ColumnNames.LftStart:
                case Galvator.Risk.Schedule.ColumnNames.LateFinish:
                case Galvator.Risk.Schedule.ColumnNames.Deadline:
                case Galvator.Risk.Schedule.ColumnNames.Custom_End_Date1:
                case Galvator.Risk.Schedule.ColumnNames.Custom_End_Date2:
                case Galvator.Risk.Schedule.ColumnNames.Custom_End_Date3:
                case Galvator.Risk.Schedule.ColumnNames.Custom_End_Date4:
                case Galvator.Risk.Schedule.ColumnNames.Custom_End_Date5:
                case Galvator.Risk.Schedule.ColumnNames.Custom_End_Date6:
                case Galvator.Risk.Schedule.ColumnNames.Custom_End_Date7:
                case Galvator.Risk.Schedule.ColumnNames.Custom_End_Date8:
                case Galvator.Risk.Schedule.ColumnNames.Custom_End_Date9:
                case Galvator.Risk.Schedule.ColumnNames.Custom_End_Date10:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Date1:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Date2:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Date3:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Date4:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Date5:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Date6:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Date7:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Date8:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Date9:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Date10:
                    // Two-section format. The first section, "[>0]m/d/yyyy", shows any positive
                    // serial value as a date. The second section covers every other value, zero or
                    // negative, and shows the localized NA text in quotes. For example, 0 shows
                    // the NA text instead of a date. The NA text is looked up in the language of
                    // the schedule's import settings.
                    numberFormat = String.Format("[>0]m/d/yyyy;\"{0}\"", p_sraSchedule.Context.CommonStringEx(p_sraSchedule.ImportSettings.Language, CommonString.NA, null, null, null));
                    break;

                //Numeric
                case Galvator.Risk.Schedule.ColumnNames.Cost:
                case Galvator.Risk.Schedule.ColumnNames.BaselineCost:
                case Galvator.Risk.Schedule.ColumnNames.VarianceAtCompletion:
                case Galvator.Risk.Schedule.ColumnNames.BudgetedCostOfWorkScheduled:
                case Galvator.Risk.Schedule.ColumnNames.BudgetedCostOfWorkPerformed:
                case Galvator.Risk.Schedule.ColumnNames.ActualCost:
                case Galvator.Risk.Schedule.ColumnNames.RemainingCost:
                case Galvator.Risk.Schedule.ColumnNames.AcutalOvertimeCost:
                case Galvator.Risk.Schedule.ColumnNames.RegularCost:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Number1:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Number2:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Number3:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Number4:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Number5:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Number6:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Number7:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Number8:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Number9:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Number10:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Finish1:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Finish2:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Finish3:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Finish4:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Finish5:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Finish6:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Finish7:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Finish8:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Finish9:
                case Galvator.Risk.Schedule.ColumnNames.Custom_Start_Finish10:
                    // Every cost and custom number column shares the one format
                    // GetFormatAccounting derives from the schedule, so changing that method
                    // changes all of them together.
                    numberFormat = GetFormatAccounting(p_sraSchedule.Schedule);
                    break;

                //Percentage
                case Galvator.Risk.Schedule.ColumnNames.PercentageComplete:
                case Galvator.Risk.Schedule.ColumnNames.PercentageWorkComplete:
                case Galvator.Risk.Schedule.ColumnNames.Cost1:
                    // "0%" multiplies by 100 and rounds to a whole percent, so 0.25 shows as 25%
                    // and 0.256 shows as 26%.
                    numberFormat = "0%";
                    break;

                //Second
                case Galvator.Risk.Schedule.ColumnNames.Earned_Value_Method:
                case Galvator.Risk.Schedule.ColumnNames.Fixed_Cost_Accrual:
                    // Two fixed decimals, so 3 shows as 3.00 and 2.345 shows as 2.35.
                    numberFormat = "0.00";
                    break;

                //Days
                case Galvator.Risk.Schedule.ColumnNames.Duration:
                case Galvator.Risk.Schedule.ColumnNames.Estimated_Duration:
                case Galvator.Risk.Schedule.ColumnNames.ActualDuration:
                    // The duration format depends on the task's IsElapsed and IsEstimated flags
                    // and on a unit property chosen per column. Each duration, work and slack case
                    // below passes its own unit property, while every case shares the same two
                    // flags.
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated,p_Task.DurationUnit);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.RemainingDuration:
                    // Remaining duration uses RemainingDurationUnit rather than DurationUnit, so
                    // it can show a different unit from Duration on the same task.
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.RemainingDurationUnit);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.Work:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.WorkUnit);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.RegularWork:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.RegularWorkUnit);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.ActualWork:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.ActualWorkUnit);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.RemainingWork:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.RemainingWorkUnit);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.FreeSlack:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.FreeSlackDurationUnit);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.TotalSlack:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.TotalSlackDurationUnit);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.Duration1:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit1);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.Duration2:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit2);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.Duration3:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit3);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.Duration4:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit4);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.Duration5:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit5);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.Duration6:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit6);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.Duration7:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit7);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.Duration8:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit8);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.Duration9:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit9);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.Duration10:
                    numberFormat = Galvator.Risk.Schedule.Utility.GetDurationFormat(p_Task.IsElapsed, p_Task.IsEstimated, p_Task.DurationUnit10);
                    break;
                //Enum
                case Galvator.Risk.Schedule.ColumnNames.Constraint_Type:
                    // Enum columns pass both the enum type and the task's current value to
                    // GetFormatByEnumType, so the format is built per task.
                    numberFormat = GetFormatByEnumType<Galvator.Risk.Schedule.ConstraintType>(p_sraSchedule, p_Task.ConstraintType);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.EarnedValueMethod:
                    numberFormat = GetFormatByEnumType<Galvator.Risk.Schedule.EarnedValueMethodType>(p_sraSchedule, p_Task.EarnedValueMethod);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.FixedCostAccrual:
                    numberFormat = GetFormatByEnumType<Galvator.Risk.Schedule.FixedCostAccrualType>(p_sraSchedule, p_Task.FixedCostAccrual);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.TaskMode:
                    // TaskMode and TaskType are read through a cast to TaskNode, so a task that
                    // implements ITask but is not a TaskNode throws InvalidCastException here.
                    numberFormat = GetFormatByEnumType<Galvator.Risk.Schedule.TaskCalcMode>(p_sraSchedule, ((Galvator.Risk.Schedule.TaskNode)p_Task).TaskMode);
                    break;
                case Galvator.Risk.Schedule.ColumnNames.TaskType:
                    numberFormat = GetFormatByEnumType<Galvator.Risk.Schedule.TaskType>(p_sraSchedule, ((Galvator.Risk.Schedule.TaskNode)p_Task).TaskType);
                    break;

                //Bool
                case Galvator.Risk.Schedule.ColumnNames.Active:
                case Galvator.Risk.Schedule.ColumnNames.CriticalityIndex:
                case Galvator.Risk.Schedule.ColumnNames.Critical:
                case Galvator.Risk.Schedule.ColumnNames.Estimated:
                case Galvator.Risk.Schedule.ColumnNames.Contour:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Delete:
                case Galvator.Risk.Schedule.ColumnNames.External:
                case Galvator.Risk.Schedule.ColumnNames.Fixed:
                case Galvator.Risk.Schedule.ColumnNames.Active1:
                case Galvator.Risk.Schedule.ColumnNames.IgnoreResourceCalendar:
                case Galvator.Risk.Schedule.ColumnNames.CA_Enabled:
                case Galvator.Risk.Schedule.ColumnNames.iSep:
                case Galvator.Risk.Schedule.ColumnNames.Leveling_Can_split:
                case Galvator.Risk.Schedule.ColumnNames.Manual:
                case Galvator.Risk.Schedule.ColumnNames.Marked:
                case Galvator.Risk.Schedule.ColumnNames.Overallocated:
                case Galvator.Risk.Schedule.ColumnNames.RecalcOutlineCodes:
                case Galvator.Risk.Schedule.ColumnNames.Ext_EditSummary:
                case Galvator.Risk.Schedule.ColumnNames.Summary:
                case Galvator.Risk.Schedule.ColumnNames.Ext_ShowInMenu:
                case Galvator.Risk.Schedule.ColumnNames.Suspended:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Visible:
                case Galvator.Risk.Schedule.ColumnNames.Late:
                case Galvator.Risk.Schedule.ColumnNames.LifeControlled:
                case Galvator.Risk.Schedule.ColumnNames.Lock:
                case Galvator.Risk.Schedule.ColumnNames.Complete:
                case Galvator.Risk.Schedule.ColumnNames.IsReprioritizable:
                case Galvator.Risk.Schedule.ColumnNames.IsRollup:
                case Galvator.Risk.Schedule.ColumnNames.Ignore_Resource_Calendar:
                case Galvator.Risk.Schedule.ColumnNames.Leveling_Delay_Calculation:
                case Galvator.Risk.Schedule.ColumnNames.Leveling_Predecessors:
                case Galvator.Risk.Schedule.ColumnNames.Leveling_Who_Adjusts:
                case Galvator.Risk.Schedule.ColumnNames.Overtime_Work:
                case Galvator.Risk.Schedule.ColumnNames.Ext_ShowChildren:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Image_Size:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Auto_Value:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Language_dependent:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Style_dependent:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Resource_Group_dependent:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Resource_Code_dependent:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Project_Phase:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Edit_Mask:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Edit_Lines_Up:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Edit_Array_Button:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Max_Length:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Alt_Font_Name:
                case Galvator.Risk.Schedule.ColumnNames.Ext_Word_Wrap:
                    // The two labels are localized through LocalizeEnumType with the CommonString
                    // true and false keys.
                    string TrueString = LocalizeEnumType(p_sraSchedule, CommonString.TextTrue);
                    string FalseString = LocalizeEnumType(p_sraSchedule, CommonString.TextFalse);
                    // Builds a format such as [=0]"False";[=1]"True" from the localized labels, so
                    // a stored 0 shows the false label and a stored 1 shows the true label.
                    numberFormat = String.Format("[=0]\"{0}\";[=1]\"{1}\"", FalseString, TrueString);
                    break;

                //CustomTaskColumn
                case Galvator.Risk.Schedule.ColumnNames.CustomTaskColumn:
                    // Relies on the CustomTaskColumn name being carried only by CustomTaskColumn
                    // instances; any other column type throws InvalidCastException on this cast.
                    CustomTaskColumnNames enumCustomTaskColumnName = ((CustomTaskColumn)p_Column).CustomTaskColumnName;
                    switch (enumCustomTaskColumnName)
                    {
                        case CustomTaskColumnNames.Optimistic:
                        case CustomTaskColumnNames.MostLikely:
                        case CustomTaskColumnNames.Pessimistic:
                            // For the three-point estimate columns, the format depends on the
                            // schedule-wide task template type. A template type with no case below
                            // throws IndexOutOfRangeException, so a new template type needs its
                            // own case here.
                            TaskTemplateType enumTaskTemplateType = p_sraSchedule.Settings.TaskTemplateSettings.TemplateType;
                            switch (enumTaskTemplateType)
                            {
                                case TaskTemplateType.Beta:
                                case TaskTemplateType.TruncGammaProb:
                                    numberFormat = "0.00";
                                    break;
                                case TaskTemplateType.StepLowHigh:
                                case TaskTemplateType.StepLowHighProb:
                                    numberFormat = "0.00";
                                    break;
                                default:
                                    throw new IndexOutOfRangeException("TemplateType");
                            }
                            break;
                        // The distribution is shown as text with the "@" format.
                        case CustomTaskColumnNames.Distribution:
                            numberFormat = "@";
                            break;
                        // The distribution parameters and truncation bounds use two fixed
                        // decimals, whatever the template type.
                        case CustomTaskColumnNames.Param1:
                        case CustomTaskColumnNames.Param2:
                        case CustomTaskColumnNames.Param3:
                        case CustomTaskColumnNames.Param4:
                        case CustomTaskColumnNames.Param5:
                        case CustomTaskColumnNames.TruncationMin:
                        case CustomTaskColumnNames.TruncationMax:
                            numberFormat = "0.00";
                            break;
                    }
                    break;

                // Every column not listed above falls back to Excel's "General" format.
                default:
                    numberFormat = "General";
                    break;
            }

            return numberFormat;
        }

        /// <summary>
        /// Applies the per-task format to each cell of one task column on the task template sheet.
        /// When p_Range is given, only the cells where that range overlaps the column are
        /// formatted. A null schedule or column throws ArgumentNullException.
        /// </summary>
        internal static void SetFormatByCells(SRASchedule p_sraSchedule, TaskColumn p_TaskField, Range p_Range = null)
        {
            if (p_sraSchedule == null)
                throw new ArgumentNullException("p_sraSchedule");

            if (p_TaskField == null)
                throw new ArgumentNullException("p_TaskField");

            var dataRange = p_TaskField.GetXLRange(p_sraSchedule.Settings.TaskTemplateWS.ws);
            // The first data row is read before any intersection, so row offsets still count from
            // the top of the column. Example: if the column's data starts at row 5 and p_Range
            // covers rows 8–9, those rows map to Tasks[3] and Tasks[4].
            int minRow = dataRange.Rows[1].Row;

            if (p_Range != null)
            {
                // Application.Intersect returns null when the ranges do not overlap, and in that
                // case nothing is formatted.
                dataRange = p_sraSchedule.Context.ExcelApplication.Intersect(dataRange, p_Range);
                if (dataRange == null)
                    return;
            }

            foreach (Microsoft.Office.Interop.Excel.Range cell in dataRange.Cells)
            {
                // The n-th data row below minRow is taken to be Tasks[n], so the sheet rows and
                // the task list must keep the same order and count.
                int taskIndex = cell.Row - minRow;
                var task = p_sraSchedule.Schedule.Tasks[taskIndex];
                SetFormatByCell(p_sraSchedule, p_TaskField, task, cell);
            }
        }

        /// <summary>
        /// Writes each task's field value into the column's cells, limited to the overlap with
        /// p_Range when one is given. With p_Format set, each cell is also formatted right after
        /// its value is written. The argument checks, the row-to-task mapping and the early return
        /// on no overlap work the same as in SetFormatByCells.
        /// </summary>
        internal static void SetValueByCells(SRASchedule p_sraSchedule, TaskColumn p_TaskField, Range p_Range = null, Boolean p_Format = false)
        {
            if (p_sraSchedule == null)
                throw new ArgumentNullException("p_sraSchedule");

            if (p_TaskField == null)
                throw new ArgumentNullException("p_TaskField");

            var dataRange = p_TaskField.GetXLRange(p_sraSchedule.Settings.TaskTemplateWS.ws);
            int minRow = dataRange.Rows[1].Row;

            if (p_Range != null)
            {
                dataRange = p_sraSchedule.Context.ExcelApplication.Intersect(dataRange, p_Range);
                if (dataRange == null)
                    return;
            }

            foreach (Microsoft.Office.Interop.Excel.Range cell in dataRange.Cells)
            {
                int taskIndex = cell.Row - minRow;
                // The task is cast to TaskNode for GetSRATaskFieldValue, so a task of any other
                // ITask type throws InvalidCastException.
                var task = (Galvator.Risk.Schedule.TaskNode)p_sraSchedule.Schedule.Tasks[taskIndex];
                // The value is written through Value2 and formatting is a separate step, so
                // without p_Format each cell keeps whatever number format it already had.
                cell.Value2 = GetSRATaskFieldValue(p_sraSchedule.Schedule, task, p_TaskField.ColumnName);

                if (p_Format)
                {
                    SetFormatByCell(p_sraSchedule, p_TaskField, task, cell);
                }
            }
        }

        /// <summary>
        /// Replaces uses of a defined name in the task template sheet's formulas and then deletes
        /// the name. A null schedule throws. A blank name, or one not defined on that sheet,
        /// returns with nothing changed. Errors after that point are logged and not rethrown, so
        /// callers cannot tell whether the replacement succeeded.
        /// </summary>
        internal static void RemoveReferenceName(SRASchedule p_sraSchedule, String p_ReferenceName)
        {
            if (p_sraSchedule == null)
                throw new ArgumentNullException("p_sraSchedule");

            var taskTemplateWS = p_sraSchedule.Settings.TaskTemplateWS.ws;

            if (String.IsNullOrWhiteSpace(p_ReferenceName) || !XLWorksheet.DefinedNameExists(taskTemplateWS, p_ReferenceName))
                return;

            // The name object is fetched before the search so the finally block can still delete
            // it however the try block ends.
            var nameToReplace = taskTemplateWS.Names.Item(p_ReferenceName);
            bool deleteName = true;
            try
            {
                // The search is limited to formula cells. Excel raises an error when the sheet has
                // no formulas, and that error goes to the catch below with deleteName still true.
                var usedRange = taskTemplateWS.Cells.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeFormulas);
                // xlFormulas searches the formula text rather than displayed values, and xlPart
                // matches the name anywhere inside a formula, so "=A1*Rate" matches the name Rate.
                var firstFindMatch = usedRange.Find(p_ReferenceName, LookIn: XlFindLookIn.xlFormulas, LookAt: XlLookAt.xlPart, SearchDirection: XlSearchDirection.xlNext);

                if (firstFindMatch == null)
                    return;

                // Lowering the flag before evaluating and rewriting means an exception in those
                // steps skips the reset below, and the name survives for the formulas that still
                // use it.
                deleteName = false;
                XLRange.SetAsSelection(firstFindMatch, false);

                // The name is evaluated once, before any cell is rewritten, and that same value is
                // passed for every match. Example: if the name refers to a cell holding 0.05,
                // every matching formula is rewritten using 0.05.
                var oldEvaluatedValue = taskTemplateWS.Evaluate("=" + p_ReferenceName);

                var firstFindMatchAddress = firstFindMatch.get_Address(ReferenceStyle: XlReferenceStyle.xlA1);
                // The first match's address is placed in the set up front, so coming back to it
                // ends the loop.
                var visitedAddresses = new System.Collections.Generic.HashSet<string> { firstFindMatchAddress };

                // Find wraps around the searched range, so the loop stops when the search comes
                // back to the address of a match already seen or when nothing more is found. A
                // rewritten cell no longer matches, so the first address alone may never come back.
                do
                {
                    // The cell is rewritten before FindNext runs, and FindNext continues the
                    // search after that same cell.
                    ReplaceReferenceNameForValue(p_sraSchedule.Context, firstFindMatch, p_ReferenceName, oldEvaluatedValue);
                    firstFindMatch = usedRange.FindNext(firstFindMatch); ;
                } while (firstFindMatch != null && visitedAddresses.Add(firstFindMatch.get_Address(ReferenceStyle: XlReferenceStyle.xlA1)));
                // Reached only when every match was rewritten without an exception.
                deleteName = true;
            }
            catch (Exception ex)
            {
                // The message carries the method name, found through reflection, and the exception
                // text. It is written to the debug log and the exception is swallowed.
                String errorMessage = String.Format("SRA - {0} failed due to error: {1}", System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                p_sraSchedule.Context.DebugLog.WriteText(errorMessage, false);
            }
            finally
            {
                // Runs on every exit after the name is found: no formula cells, no match, an
                // error, or a full replacement. The name is kept only when evaluating it or
                // rewriting the matching formulas failed.
                if (deleteName)
                    nameToReplace.Delete();
            }
        }
    }
}
