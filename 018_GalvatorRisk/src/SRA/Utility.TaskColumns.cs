/*
 * Provides static column metadata and column classification helpers for schedule tasks.
 * SetupColumnAttributes builds a fixed table of ColumnAttribute descriptors for the "ro_SRA_Model"
 * worksheet in three groups: XLFormula, Input and Output. GetDefaultTaskColumns builds the default
 * ordered task column set for a RiskContext. The remaining predicates classify a ColumnNames value
 * in one of three ways: by an explicit switch list, by an inclusive range of the enum's declared
 * order, or by the member name's "Task" prefix. IsTaskColumnEditableInUI is the one predicate that
 * builds on another, IsTaskColumn. No field or shared state is kept, so the methods can be called
 * in any order.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Galvator.Risk.Schedule;
using Galvator.Risk.Main;
using Galvator.Risk.SRA;

namespace Galvator.Risk.SRA
{
    internal static partial class Utility
    {
        /// <summary>
        /// Returns a new array of 32 descriptors on every call: 11 XLFormula, then 11 Input, then
        /// 10 Output. A column name such as Duration can appear up to three times, once per
        /// calculation type, and GetXLName is passed that type as well as the column. p_TaskCount
        /// is used only as RecordCount on the Output entries; the formula and Input entries leave
        /// RecordCount unset. Every entry sets Source to default(ScheduleSource).
        /// </summary>
        static internal ColumnAttribute[] SetupColumnAttributes(Int32 p_TaskCount)
        {
            // Within the Input group, InputIndex runs 1 to 11 and InputSourceIndex is always one
            // less (0 to 10). Within the Output group, OutputIndex runs 1 to 10 and
            // OutputSourceIndex is likewise one less. For example, Input Cost is 4/3 and Output
            // Cost is 4/3, but Output EarlyFinish is 6/5 while Input EarlyFinish is 8/7, because
            // the Output group has no TaskDelay or TaskAdditionalCost. A new entry must continue
            // these sequences. The Input TaskDelay and TaskAdditionalCost entries set no
            // ReferenceName. TaskAdditionalCost uses the CalculationKey "AdditionalCost", which
            // differs from its column name. Output entries carry no HeaderName.
            return new ColumnAttribute[] {
                new ColumnAttribute() {ColumnName = ColumnNames.Duration, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.Duration, CalculationType.XLFormula), HeaderName = "Duration", CalculationType = CalculationType.XLFormula, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.StartDate,  WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.StartDate, CalculationType.XLFormula), HeaderName = "Start", ColumnNumberFormat = ColumnFormat.ScheduleDateFormat, CalculationType = CalculationType.XLFormula, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.FinishDate, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.FinishDate, CalculationType.XLFormula), HeaderName = "Finish", ColumnNumberFormat = ColumnFormat.ScheduleDateFormat, CalculationType = CalculationType.XLFormula, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.Cost, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.Cost, CalculationType.XLFormula), HeaderName = "Cost", Style = ColumnStyle.Currency, CalculationType = CalculationType.XLFormula, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.CriticalPath, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.CriticalPath, CalculationType.XLFormula), HeaderName = "Critical Path", CalculationType = CalculationType.XLFormula, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.PercentComplete, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.PercentComplete, CalculationType.XLFormula), HeaderName = "Percent Complete", CalculationType = CalculationType.XLFormula, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.ActualDuration, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.ActualDuration, CalculationType.XLFormula), HeaderName = "Actual Duration", CalculationType = CalculationType.XLFormula, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.EarlyFinish, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.EarlyFinish, CalculationType.XLFormula), HeaderName = "Early Finish", CalculationType = CalculationType.XLFormula, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.LateFinish, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.LateFinish, CalculationType.XLFormula), HeaderName = "Late Finish", CalculationType = CalculationType.XLFormula, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.EarlyStart, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.EarlyStart, CalculationType.XLFormula), HeaderName = "Early Start", CalculationType = CalculationType.XLFormula, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.LateStart, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.LateStart, CalculationType.XLFormula), HeaderName = "Late Start", CalculationType = CalculationType.XLFormula, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.Duration, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.Duration, CalculationType.Input), CalculationType = CalculationType.Input, InputIndex = 1, InputSourceIndex = 0, HeaderName = "Duration", ReferenceName=GetReferenceName(ColumnNames.Duration, false), CalculationKey = "Duration", Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.StartDate, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.StartDate, CalculationType.Input), CalculationType = CalculationType.Input, InputIndex = 2, InputSourceIndex = 1,HeaderName = "Start", ReferenceName=GetReferenceName(ColumnNames.StartDate, false), ColumnNumberFormat = ColumnFormat.ScheduleDateFormat, CalculationKey = "StartDate", Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.FinishDate, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.FinishDate, CalculationType.Input), CalculationType = CalculationType.Input, InputIndex = 3, InputSourceIndex = 2, HeaderName = "Finish", ReferenceName=GetReferenceName(ColumnNames.FinishDate, false), ColumnNumberFormat = ColumnFormat.ScheduleDateFormat, CalculationKey = "FinishDate", Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.Cost, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.Cost, CalculationType.Input), CalculationType = CalculationType.Input, InputIndex = 4,InputSourceIndex = 3, HeaderName = "Cost", ReferenceName=GetReferenceName(ColumnNames.Cost, false), CalculationKey = "Cost", Source = default(ScheduleSource), Style = ColumnStyle.Currency},
                new ColumnAttribute() {ColumnName = ColumnNames.CriticalPath, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.CriticalPath, CalculationType.Input), CalculationType = CalculationType.Input, InputIndex = 5, InputSourceIndex = 4, HeaderName = "CriticalPath", ReferenceName=GetReferenceName(ColumnNames.CriticalPath, false), CalculationKey = "CriticalPath", Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.TaskDelay, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.TaskDelay, CalculationType.Input), CalculationType = CalculationType.Input, InputIndex = 6, InputSourceIndex = 5, HeaderName = "Task Delay", CalculationKey = "TaskDelay", Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.TaskAdditionalCost, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.TaskAdditionalCost, CalculationType.Input), CalculationType = CalculationType.Input, InputIndex = 7, InputSourceIndex = 6, HeaderName = "Task Additional Cost", CalculationKey = "AdditionalCost", Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.EarlyFinish, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.EarlyFinish, CalculationType.Input), CalculationType = CalculationType.Input, InputIndex = 8, InputSourceIndex = 7, HeaderName = "EarlyFinish", ReferenceName=GetReferenceName(ColumnNames.EarlyFinish, false), CalculationKey = "EarlyFinish", Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.LateFinish, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.LateFinish, CalculationType.Input), CalculationType = CalculationType.Input, InputIndex = 9, InputSourceIndex = 8, HeaderName = "LateFinish", ReferenceName=GetReferenceName(ColumnNames.LateFinish, false), CalculationKey = "LateFinish", Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.EarlyStart, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.EarlyStart, CalculationType.Input), CalculationType = CalculationType.Input, InputIndex = 10, InputSourceIndex = 9, HeaderName = "EarlyStart", ReferenceName=GetReferenceName(ColumnNames.EarlyStart, false), CalculationKey = "EarlyStart", Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.LateStart, WorksheetName = "ro_SRA_Model",  NamedRange = GetXLName(ColumnNames.LateStart, CalculationType.Input), CalculationType = CalculationType.Input, InputIndex = 11, InputSourceIndex = 10, HeaderName = "LateStart", ReferenceName=GetReferenceName(ColumnNames.LateStart, false), CalculationKey = "LateStart", Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.Duration, WorksheetName = "ro_SRA_Model", NamedRange = GetXLName(ColumnNames.Duration, CalculationType.Output), CalculationType = CalculationType.Output, CalculationKey = "Duration", RecordCount = p_TaskCount, OutputIndex = 1, OutputSourceIndex = 0, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.StartDate, WorksheetName = "ro_SRA_Model", NamedRange = GetXLName(ColumnNames.StartDate, CalculationType.Output), CalculationType = CalculationType.Output, CalculationKey = "StartDate", RecordCount = p_TaskCount, OutputIndex = 2, OutputSourceIndex = 1, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.FinishDate, WorksheetName = "ro_SRA_Model", NamedRange = GetXLName(ColumnNames.FinishDate, CalculationType.Output), CalculationType = CalculationType.Output, CalculationKey = "FinishDate", RecordCount = p_TaskCount, OutputIndex = 3, OutputSourceIndex = 2, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.Cost, WorksheetName = "ro_SRA_Model", NamedRange = GetXLName(ColumnNames.Cost, CalculationType.Output), CalculationType = CalculationType.Output, CalculationKey = "Cost", RecordCount = p_TaskCount, OutputIndex = 4, OutputSourceIndex = 3, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.CriticalPath, WorksheetName = "ro_SRA_Model", NamedRange = GetXLName(ColumnNames.CriticalPath, CalculationType.Output), CalculationType = CalculationType.Output, CalculationKey = "CriticalPath", RecordCount = p_TaskCount, OutputIndex = 5, OutputSourceIndex = 4, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.EarlyFinish, WorksheetName = "ro_SRA_Model", NamedRange = GetXLName(ColumnNames.EarlyFinish, CalculationType.Output), CalculationType = CalculationType.Output, CalculationKey = "EarlyFinish", RecordCount = p_TaskCount, OutputIndex = 6, OutputSourceIndex = 5, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.LateFinish, WorksheetName = "ro_SRA_Model", NamedRange = GetXLName(ColumnNames.LateFinish, CalculationType.Output), CalculationType = CalculationType.Output, CalculationKey = "LateFinish", RecordCount = p_TaskCount, OutputIndex = 7, OutputSourceIndex = 6, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.EarlyStart, WorksheetName = "ro_SRA_Model", NamedRange = GetXLName(ColumnNames.EarlyStart, CalculationType.Output), CalculationType = CalculationType.Output, CalculationKey = "EarlyStart", RecordCount = p_TaskCount, OutputIndex = 8, OutputSourceIndex = 7, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.LateStart, WorksheetName = "ro_SRA_Model", NamedRange = GetXLName(ColumnNames.LateStart, CalculationType.Output), CalculationType = CalculationType.Output, CalculationKey = "LateStart", RecordCount = p_TaskCount, OutputIndex = 9, OutputSourceIndex = 8, Source = default(ScheduleSource)},
                new ColumnAttribute() {ColumnName = ColumnNames.CriticalIndex, WorksheetName = "ro_SRA_Model", NamedRange = GetXLName(ColumnNames.CriticalIndex, CalculationType.Output), CalculationType = CalculationType.Output, CalculationKey = "CriticalIndex", RecordCount = p_TaskCount, OutputIndex = 10, OutputSourceIndex = 9, Source = default(ScheduleSource)},
            };
        }

        /// <summary>
        /// True when the enum member's name begins with "Task", so this depends on naming rather
        /// than on a list. Renaming a member, or adding one with that prefix, changes the result
        /// without any edit here.
        /// </summary>
        static internal Boolean IsTaskColumn(ColumnNames p_ColName)
        {
            // The comparison is case-sensitive. For example, TaskDelay formats as "TaskDelay" and
            // gives true, while Duration gives false. A value that has no named member formats as
            // digits and so gives false.
            return p_ColName.ToString().StartsWith("Task");
        }
        /// <summary>
        /// A column counts as editable only when it is absent from the list below and also passes
        /// IsTaskColumn. For example, TaskBaselineStart has the prefix but is listed, so it gives
        /// false. TaskName is not listed and has the prefix, so it gives true. Name is not listed
        /// but lacks the prefix, so it also gives false.
        /// </summary>
        static internal Boolean IsTaskColumnEditableInUI(ColumnNames p_ColName)
        {
            switch (p_ColName)
            {
                // Every listed column is reported as not editable, whatever its name.
                case ColumnNames.Active:
                case ColumnNames.Sensitivity:
                case ColumnNames.Successors:
                case ColumnNames.CostQuality:
                case ColumnNames.TaskBaselineDuration:
                case ColumnNames.TaskBaselineStart:
                case ColumnNames.TaskBaselineFinish:
                case ColumnNames.TaskDelay:
                case ColumnNames.TaskAdditionalCost:
                case ColumnNames.AlternateDelays:
                    return false;
                default:
                    // For any unlisted column, the result is whatever the "Task" prefix test
                    // returns.
                    return IsTaskColumn(p_ColName);
            }
        }

        /// <summary>
        /// A fixed whitelist of ten values, including Custom. Any other column, including every
        /// XLFormula or Output-only column such as EarlyStart, gives false.
        /// </summary>
        static internal Boolean IsMainColumn(ColumnNames p_ColName)
        {
            switch (p_ColName)
            {
                case ColumnNames.Name:
                case ColumnNames.Duration:
                case ColumnNames.StartDate:
                case ColumnNames.Predecessors:
                case ColumnNames.FinishDate:
                case ColumnNames.Cost:
                case ColumnNames.TaskDelay:
                case ColumnNames.TaskAdditionalCost:
                case ColumnNames.AlternateDelays:
                // The template's distribution columns (CustomTaskColumn), whose headers the template always builds.
                case ColumnNames.Custom:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Only Name and Predecessors give true. These are also the first two entries built by
        /// GetDefaultTaskColumns.
        /// </summary>
        static internal Boolean IsAlwaysFixedColumn(ColumnNames p_ColName)
        {
            if (p_ColName == ColumnNames.Name || p_ColName == ColumnNames.Predecessors)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Builds a new array of 19 columns bound to p_Context on every call, so callers never
        /// share instances between calls. The 5 schedule columns come first, then 11 distribution
        /// columns, then Cost, TaskDelay and TaskAdditionalCost. Every TaskColumn here is Input.
        /// The 11 custom columns and the last two entries get GroupLevel 1. Name, Predecessors,
        /// StartDate, FinishDate, Duration and Cost keep whatever GroupLevel their constructor
        /// leaves.
        /// </summary>
        static internal IEnumerable<TaskColumn> GetDefaultTaskColumns(RiskContext p_Context)
        {
            // The array order is the order a caller sees when it enumerates the result. Because
            // the result is an array, enumerating it more than once yields the same objects each
            // time.
            return new TaskColumn[] {
                new TaskColumn(p_Context, ColumnNames.Name, CalculationType.Input),
                new TaskColumn(p_Context, ColumnNames.Predecessors, CalculationType.Input),
                new TaskColumn(p_Context, ColumnNames.StartDate, CalculationType.Input),
                new TaskColumn(p_Context, ColumnNames.FinishDate, CalculationType.Input),
                new TaskColumn(p_Context, ColumnNames.Duration, CalculationType.Input),
                new CustomTaskColumn(p_Context, CustomTaskColumnNames.Distribution) { GroupLevel = 1 },
                new CustomTaskColumn(p_Context, CustomTaskColumnNames.Optimistic) { GroupLevel = 1 },
                new CustomTaskColumn(p_Context, CustomTaskColumnNames.MostLikely) { GroupLevel = 1 },
                new CustomTaskColumn(p_Context, CustomTaskColumnNames.Pessimistic) { GroupLevel = 1 },
                new CustomTaskColumn(p_Context, CustomTaskColumnNames.Param1) { GroupLevel = 1 },
                new CustomTaskColumn(p_Context, CustomTaskColumnNames.Param2) { GroupLevel = 1 },
                new CustomTaskColumn(p_Context, CustomTaskColumnNames.Param3) { GroupLevel = 1 },
                new CustomTaskColumn(p_Context, CustomTaskColumnNames.Param4) { GroupLevel = 1 },
                new CustomTaskColumn(p_Context, CustomTaskColumnNames.Param5) { GroupLevel = 1 },
                new CustomTaskColumn(p_Context, CustomTaskColumnNames.TruncationMin) { GroupLevel = 1 },
                new CustomTaskColumn(p_Context, CustomTaskColumnNames.TruncationMax) { GroupLevel = 1 },
                new TaskColumn(p_Context, ColumnNames.Cost, CalculationType.Input),
                new TaskColumn(p_Context, ColumnNames.TaskDelay, CalculationType.Input) { GroupLevel = 1 },
                new TaskColumn(p_Context, ColumnNames.TaskAdditionalCost, CalculationType.Input) { GroupLevel = 1 },
            };
        }
        /// <summary>
        /// Only ScheduleType.MicrosoftProject can give true. Any other schedule type gives false
        /// for every column.
        /// </summary>
        static internal Boolean IsColumnUnsupportedByScheduleType(ScheduleType p_ScheduleType, ColumnNames p_ColName)
        {
            // Both ranges are inclusive and rest on the declaration order of ColumnNames. Any
            // member declared between Start1 and Duration10, or between Flag1 and Flag20, counts
            // as unsupported. Reordering the enum or inserting a member inside either range
            // changes this result.
            if (p_ScheduleType == ScheduleType.MicrosoftProject && ((p_ColName >= ColumnNames.Start1 && p_ColName <= ColumnNames.Duration10)
                                               || (p_ColName >= ColumnNames.Flag1 && p_ColName <= ColumnNames.Flag20)
                                               ))

                return true;
            // Reached for every other schedule type, and for MicrosoftProject columns outside both
            // ranges.
            return false;
        }

        /// <summary>
        /// An inclusive range check from Cost1 to Text30 in the enum's declared order. Whether a
        /// member counts depends only on where it is declared. A member added between those two
        /// values becomes "custom" without any change here.
        /// </summary>
        static internal Boolean IsCustomTaskColumn(ColumnNames p_ColName)
        {
            return (p_ColName >= ColumnNames.Cost1 && p_ColName <= ColumnNames.Text30);
        }

        /// <summary>
        /// An explicit list rather than a range, so a new date column must be added here to be
        /// recognised. The numbered Start, Finish and Date families are each listed one by one from
        /// 1 to 10. This list includes the scheduling dates EarlyStart, EarlyFinish, LateStart and
        /// LateFinish that SetupColumnAttributes defines.
        /// </summary>
        static internal Boolean IsDateTaskColumn(ColumnNames p_ColName)
        {
            switch (p_ColName)
            {
                case ColumnNames.StartDate:
                case ColumnNames.TaskBaselineStart:
                case ColumnNames.FinishDate:
                case ColumnNames.TaskBaselineFinish:
                case ColumnNames.EarlyFinish:
                case ColumnNames.LateFinish:
                case ColumnNames.EarlyStart:
                case ColumnNames.LateStart:
                case ColumnNames.ActualStart:
                case ColumnNames.ActualFinish:
                case ColumnNames.ResumeDate:
                case ColumnNames.ConstraintDate:
                case ColumnNames.DeadlineDate:
                case ColumnNames.Start1:
                case ColumnNames.Start2:
                case ColumnNames.Start3:
                case ColumnNames.Start4:
                case ColumnNames.Start5:
                case ColumnNames.Start6:
                case ColumnNames.Start7:
                case ColumnNames.Start8:
                case ColumnNames.Start9:
                case ColumnNames.Start10:
                case ColumnNames.Finish1:
                case ColumnNames.Finish2:
                case ColumnNames.Finish3:
                case ColumnNames.Finish4:
                case ColumnNames.Finish5:
                case ColumnNames.Finish6:
                case ColumnNames.Finish7:
                case ColumnNames.Finish8:
                case ColumnNames.Finish9:
                case ColumnNames.Finish10:
                case ColumnNames.Date1:
                case ColumnNames.Date2:
                case ColumnNames.Date3:
                case ColumnNames.Date4:
                case ColumnNames.Date5:
                case ColumnNames.Date6:
                case ColumnNames.Date7:
                case ColumnNames.Date8:
                case ColumnNames.Date9:
                case ColumnNames.Date10:
                    return true;
                // Any column not listed, including Duration and Cost, is treated as not a date.
                default:
                    return false;
            }
        }
        /// <summary>
        /// An explicit list. Predecessors and Successors count as text here, as do the numbered
        /// Text1 to Text30 columns, which are listed one by one rather than checked as a range.
        /// </summary>
        static internal Boolean IsTextTaskColumn(ColumnNames p_ColName)
        {
            switch (p_ColName)
            {
                case ColumnNames.Predecessors:
                case ColumnNames.TaskName:
                case ColumnNames.TaskType:
                case ColumnNames.WBSElement:
                case ColumnNames.Resource:
                case ColumnNames.Resource2:
                case ColumnNames.Resource3:
                case ColumnNames.OBSElement:
                case ColumnNames.Successors:
                case ColumnNames.Title:
                case ColumnNames.CreatedBy:
                case ColumnNames.Description:
                case ColumnNames.Text1:
                case ColumnNames.Text2:
                case ColumnNames.Text3:
                case ColumnNames.Text4:
                case ColumnNames.Text5:
                case ColumnNames.Text6:
                case ColumnNames.Text7:
                case ColumnNames.Text8:
                case ColumnNames.Text9:
                case ColumnNames.Text10:
                case ColumnNames.Text11:
                case ColumnNames.Text12:
                case ColumnNames.Text13:
                case ColumnNames.Text14:
                case ColumnNames.Text15:
                case ColumnNames.Text16:
                case ColumnNames.Text17:
                case ColumnNames.Text18:
                case ColumnNames.Text19:
                case ColumnNames.Text20:
                case ColumnNames.Text21:
                case ColumnNames.Text22:
                case ColumnNames.Text23:
                case ColumnNames.Text24:
                case ColumnNames.Text25:
                case ColumnNames.Text26:
                case ColumnNames.Text27:
                case ColumnNames.Text28:
                case ColumnNames.Text29:
                case ColumnNames.Text30:
                    return true;
                // Any unlisted column, including Name, is reported as not text.
                default:
                    return false;
            }
        }	
    }
}
