/*
 * Compares single task properties between the old and new copy of a matched task during reimport,
 * and maps integer link-type codes to XtraGantt dependency types. GetChangeLogDetails builds one
 * Update record per task matched by UniqueID and runs its fixed column checks first. It then calls
 * GetChangeLogDetailsForExtraColumns once for each visible column that is not a main column, in
 * the order of Settings.TaskTableSettings.Columns, passing that same record. The switch turns the
 * column enum into an ITask property name, and a local function reads that property from both
 * tasks by reflection and appends the column to the record's UpdatedColumns. ConvertDependencyType
 * stands alone and shares no state with the comparison code.
 */
using DevExpress.XtraEditors;
using DevExpress.XtraGantt;
using Galvator.DT.CoreUI;
using Galvator.Risk.Main;
using Galvator.Risk.Reporting;
using Galvator.Risk.Schedule;
using System;
using System.Linq;
using System.Windows.Forms;



namespace Galvator.Risk.SRA
{
    internal partial class SRASchedule
    {

        #region private methods
        /// <summary>
        /// GetChangeLogDetailsForExtraColumns
        /// </summary>
        private void GetChangeLogDetailsForExtraColumns(ITask p_NewTask, ITask p_OldTask,
            ColumnNames p_ColumnName, ReimportChangeLog p_ChangeLog)
        {
            // Checks one ITask property, named by p_TaskColumnName, and adds p_ColumnName to
            // p_ChangeLog.UpdatedColumns the first time the old and new values differ. Once the
            // column is in the list it is never added again, so UpdatedColumns holds each column
            // at most once however many task pairs are compared.
            void AnalyzeForDifferences(string p_TaskColumnName)
            {
                // The property is looked up by name through reflection on the runtime type of the
                // task, so the name must exist as a public property on that type. If it does not,
                // GetProperty returns null and the GetValue call throws a NullReferenceException.
                // The nameof(ITask.…) arguments below keep the names tied to the interface at
                // compile time, but a renamed property on a class that is not the interface itself
                // would still fail here only at run time.
                object GetTaskProperty(ITask p_Task) => p_Task.GetType().GetProperty(p_TaskColumnName).GetValue(p_Task);

                // The Contains test comes first, so once a column is already marked the two
                // property reads are skipped entirely. The comparison uses static object.Equals,
                // which treats two nulls as equal and a null against a non-null value as a change.
                // For value types the values are boxed, so Equals compares by value: a double 0.5
                // against 0.5 is unchanged, while 0.5 against 0.50000001 counts as a change,
                // because there is no tolerance. Reference types such as a calendar object are
                // compared with their own Equals, which for a class that does not override it
                // means reference identity.
                if (!p_ChangeLog.UpdatedColumns.Contains(p_ColumnName) && !Equals(GetTaskProperty(p_NewTask), GetTaskProperty(p_OldTask)))
                {
                    // This adds to the caller's record in place. GetChangeLogDetails later keeps
                    // the record only if UpdatedColumns is non-empty, so one differing extra
                    // column is enough to log a task that passed every fixed check. The list must
                    // already exist, which the caller ensures by creating it before the loop.
                    p_ChangeLog.UpdatedColumns.Add(p_ColumnName);
                }
            }

            // Each ColumnNames member maps to exactly one ITask property, and the names do not
            // always match. IsCritical reads IsCriticalOriginal, ActualDuration reads
            // DurationActual, Predecessors and Successors read the display strings, TaskID reads
            // Guid, CreatedDate reads Created, CostVariance reads CV, and FreeSlack and TotalSlack
            // read the slack duration properties. A new ColumnNames member needs its own case
            // here, otherwise the default branch throws.
            switch (p_ColumnName)
            {
                // The caller already logs a critical flag change under
                // ColumnNames.IsCriticalOriginal. That is a different enum member from
                // CriticalPath, so the Contains guard does not link the two. When the CriticalPath
                // column is visible and not a main column, one flag change is listed under both
                // names.
                case ColumnNames.CriticalPath:
                    // Change detection for this column uses the original critical flag rather than
                    // any recalculated value.
                    AnalyzeForDifferences(nameof(ITask.IsCriticalOriginal));
                    break;

                // The caller compares PercentComplete and adds this same ColumnNames member when
                // the values differ. In that case the Contains guard skips the reflection reads
                // here.
                case ColumnNames.PercentComplete:
                    AnalyzeForDifferences(nameof(ITask.PercentComplete));
                    break;

                // The caller logs a change of this property under ColumnNames.DurationActual,
                // while this case records ColumnNames.ActualDuration. The guard treats them as
                // separate entries, so a changed actual duration can appear twice in one record
                // when this column is a visible extra column.
                case ColumnNames.ActualDuration:
                    AnalyzeForDifferences(nameof(ITask.DurationActual));
                    break;

                case ColumnNames.Predecessors:
                    // Predecessor changes are detected by comparing the display text, so two link
                    // sets that render to the same string are treated as unchanged.
                    AnalyzeForDifferences(nameof(ITask.PredecessorDisplay));
                    break;

                // Work, FixedCost, IsSummary, IsMilestone, ConstraintType, ConstraintDate,
                // Predecessors, Successors, OutlineLevel, OutlineNumber, TaskType and IsActive use
                // the same ColumnNames members as the caller's fixed checks. For each of them, a
                // difference is listed once per record.
                case ColumnNames.Work:
                    AnalyzeForDifferences(nameof(ITask.Work));
                    break;

                case ColumnNames.FixedCost:
                    AnalyzeForDifferences(nameof(ITask.FixedCost));
                    break;

                // This reads the same ActualStartDate property the caller checks, but under
                // ColumnNames.ActualStart rather than ColumnNames.ActualStartDate. A changed
                // actual start can therefore be listed under both names.
                case ColumnNames.ActualStart:
                    AnalyzeForDifferences(nameof(ITask.ActualStartDate));
                    break;

                case ColumnNames.IsSummary:
                    AnalyzeForDifferences(nameof(ITask.IsSummary));
                    break;

                case ColumnNames.IsMilestone:
                    AnalyzeForDifferences(nameof(ITask.IsMilestone));
                    break;

                case ColumnNames.ConstraintType:
                    AnalyzeForDifferences(nameof(ITask.ConstraintType));
                    break;

                case ColumnNames.ConstraintDate:
                    AnalyzeForDifferences(nameof(ITask.ConstraintDate));
                    break;

                case ColumnNames.Successors:
                    // As with predecessors, successor links are compared through their display
                    // text.
                    AnalyzeForDifferences(nameof(ITask.SuccessorDisplay));
                    break;

                // The caller records a calendar change as ColumnNames.Calendar, while this case
                // uses TaskCalendar. If both checks see a difference, both names end up in
                // UpdatedColumns.
                case ColumnNames.TaskCalendar:
                    // The calendar property is compared with Equals on whatever type it holds, so
                    // whether two calendars count as equal depends on that type's equality.
                    AnalyzeForDifferences(nameof(ITask.Calendar));
                    break;

                case ColumnNames.OutlineLevel:
                    AnalyzeForDifferences(nameof(ITask.OutlineLevel));
                    break;

                case ColumnNames.OutlineNumber:
                    AnalyzeForDifferences(nameof(ITask.OutlineNumber));
                    break;

                case ColumnNames.TaskType:
                    AnalyzeForDifferences(nameof(ITask.TaskType));
                    break;

                // The caller has no fixed check for Mode. A change in it is logged only through
                // this case, and only while its column is visible and not a main column. Hiding
                // the column in the table settings drops such changes from the log.
                case ColumnNames.Mode:
                    AnalyzeForDifferences(nameof(ITask.Mode));
                    break;

                // Every name passed to AnalyzeForDifferences is resolved by a simple-name lookup
                // on the task's runtime class. A property that the class implements only
                // explicitly, as ITask.ResourceNames, is not found under that name, so the lookup
                // yields null.
                case ColumnNames.ResourceNames:
                    AnalyzeForDifferences(nameof(ITask.ResourceNames));
                    break;

                case ColumnNames.Delay:
                    AnalyzeForDifferences(nameof(ITask.Delay));
                    break;

                case ColumnNames.AdditionalCost:
                    AnalyzeForDifferences(nameof(ITask.AdditionalCost));
                    break;

                // Example: a task's EarlyFinish differs between schedules and its column is
                // visible and not main. The record gains EarlyFinish even when every fixed check
                // in the caller passed, and GetChangeLogDetails then keeps the record.
                case ColumnNames.EarlyFinish:
                    AnalyzeForDifferences(nameof(ITask.EarlyFinish));
                    break;

                case ColumnNames.LateFinish:
                    AnalyzeForDifferences(nameof(ITask.LateFinish));
                    break;

                case ColumnNames.EarlyStart:
                    AnalyzeForDifferences(nameof(ITask.EarlyStart));
                    break;

                case ColumnNames.LateStart:
                    AnalyzeForDifferences(nameof(ITask.LateStart));
                    break;

                // The caller's Duration check also compares DurationUnit and IsEstimated, but this
                // case compares only DurationOriginal. Suppose the same DurationOriginal value
                // comes back with a different DurationUnit. The caller adds Duration, while this
                // case finds the values equal and adds no OriginalDuration.
                case ColumnNames.OriginalDuration:
                    AnalyzeForDifferences(nameof(ITask.DurationOriginal));
                    break;

                // This reads StartDateOriginal, the same property behind the caller's
                // ColumnNames.StartDate check. A start date change can therefore be listed as both
                // StartDate and OriginalStartDate.
                case ColumnNames.OriginalStartDate:
                    AnalyzeForDifferences(nameof(ITask.StartDateOriginal));
                    break;

                // This mirrors the start date case: a change of FinishDateOriginal can be listed
                // as both FinishDate and OriginalFinishDate.
                case ColumnNames.OriginalFinishDate:
                    AnalyzeForDifferences(nameof(ITask.FinishDateOriginal));
                    break;

                // The property is looked up separately on each task's own runtime type. The old
                // and new task objects need not be the same class, but both must expose a public
                // property with the given name.
                case ColumnNames.IsActive:
                    AnalyzeForDifferences(nameof(ITask.IsActive));
                    break;

                case ColumnNames.ActualCost:
                    AnalyzeForDifferences(nameof(ITask.ActualCost));
                    break;

                case ColumnNames.ActualFinish:
                    AnalyzeForDifferences(nameof(ITask.ActualFinishDate));
                    break;

                case ColumnNames.ActualWork:
                    AnalyzeForDifferences(nameof(ITask.ActualWork));
                    break;

                case ColumnNames.CreatedDate:
                    AnalyzeForDifferences(nameof(ITask.Created));
                    break;

                case ColumnNames.CostVariance:
                    AnalyzeForDifferences(nameof(ITask.CV));
                    break;

                case ColumnNames.IsExternal:
                    AnalyzeForDifferences(nameof(ITask.IsExternal));
                    break;

                case ColumnNames.IgnoreResourceCalendar:
                    AnalyzeForDifferences(nameof(ITask.IgnoreResourceCalendar));
                    break;

                case ColumnNames.LevelAssignments:
                    AnalyzeForDifferences(nameof(ITask.LevelAssignments));
                    break;

                case ColumnNames.LevelingCanSplit:
                    AnalyzeForDifferences(nameof(ITask.LevelingCanSplit));
                    break;

                case ColumnNames.IsOverallocated:
                    AnalyzeForDifferences(nameof(ITask.IsOverallocated));
                    break;

                case ColumnNames.PercentWorkComplete:
                    AnalyzeForDifferences(nameof(ITask.PercentWorkComplete));
                    break;

                case ColumnNames.PhysicalPercentComplete:
                    AnalyzeForDifferences(nameof(ITask.PhysicalPercentComplete));
                    break;

                case ColumnNames.Priority:
                    AnalyzeForDifferences(nameof(ITask.Priority));
                    break;

                case ColumnNames.IsRecurring:
                    AnalyzeForDifferences(nameof(ITask.IsRecurring));
                    break;

                case ColumnNames.RemainingCost:
                    AnalyzeForDifferences(nameof(ITask.RemainingCost));
                    break;

                // Old and new tasks were already paired by equal UniqueID. A difference here means
                // the same UniqueID now carries a different Guid value.
                case ColumnNames.TaskID:
                    // The TaskID column is compared through the task's Guid property.
                    AnalyzeForDifferences(nameof(ITask.Guid));
                    break;

                case ColumnNames.IsSubprojectReadOnly:
                    AnalyzeForDifferences(nameof(ITask.IsSubprojectReadOnly));
                    break;

                case ColumnNames.IsRollup:
                    AnalyzeForDifferences(nameof(ITask.IsRollup));
                    break;

                case ColumnNames.EarnedValueMethod:
                    AnalyzeForDifferences(nameof(ITask.EarnedValueMethod));
                    break;

                case ColumnNames.FixedCostAccrual:
                    AnalyzeForDifferences(nameof(ITask.FixedCostAccrual));
                    break;

                case ColumnNames.FreeSlack:
                    AnalyzeForDifferences(nameof(ITask.FreeSlackDuration));
                    break;

                case ColumnNames.TotalSlack:
                    AnalyzeForDifferences(nameof(ITask.TotalSlackDuration));
                    break;

                case ColumnNames.RegularWork:
                    AnalyzeForDifferences(nameof(ITask.RegularWork));
                    break;

                case ColumnNames.RemainingDuration:
                    AnalyzeForDifferences(nameof(ITask.RemainingDuration));
                    break;

                case ColumnNames.RemainingWork:
                    AnalyzeForDifferences(nameof(ITask.RemainingWork));
                    break;

                case ColumnNames.Resume:
                    AnalyzeForDifferences(nameof(ITask.Resume));
                    break;

                case ColumnNames.SummaryName:
                    AnalyzeForDifferences(nameof(ITask.SummaryName));
                    break;

                case ColumnNames.ActivityId:
                    AnalyzeForDifferences(nameof(ITask.ActivityId));
                    break;

                case ColumnNames.ProjectId:
                    AnalyzeForDifferences(nameof(ITask.ProjectId));
                    break;

                // Cost1 to Cost10, StartDate1 to StartDate10, Date1 to Date10, Duration1 to
                // Duration10 and FinishDate1 to FinishDate10 each map a numbered column to the
                // property with the same name and number. A wrong number in one case would compare
                // another field but log it under this column's name.
                case ColumnNames.Cost1:
                    AnalyzeForDifferences(nameof(ITask.Cost1));
                    break;

                case ColumnNames.Cost2:
                    AnalyzeForDifferences(nameof(ITask.Cost2));
                    break;

                case ColumnNames.Cost3:
                    AnalyzeForDifferences(nameof(ITask.Cost3));
                    break;

                case ColumnNames.Cost4:
                    AnalyzeForDifferences(nameof(ITask.Cost4));
                    break;

                case ColumnNames.Cost5:
                    AnalyzeForDifferences(nameof(ITask.Cost5));
                    break;

                case ColumnNames.Cost6:
                    AnalyzeForDifferences(nameof(ITask.Cost6));
                    break;

                case ColumnNames.Cost7:
                    AnalyzeForDifferences(nameof(ITask.Cost7));
                    break;

                case ColumnNames.Cost8:
                    AnalyzeForDifferences(nameof(ITask.Cost8));
                    break;

                case ColumnNames.Cost9:
                    AnalyzeForDifferences(nameof(ITask.Cost9));
                    break;

                case ColumnNames.Cost10:
                    AnalyzeForDifferences(nameof(ITask.Cost10));
                    break;

                // These numbered start dates are separate properties from StartDateOriginal. A
                // change in StartDate1 never marks StartDate or OriginalStartDate, and the reverse
                // also holds.
                case ColumnNames.StartDate1:
                    AnalyzeForDifferences(nameof(ITask.StartDate1));
                    break;

                case ColumnNames.StartDate2:
                    AnalyzeForDifferences(nameof(ITask.StartDate2));
                    break;

                case ColumnNames.StartDate3:
                    AnalyzeForDifferences(nameof(ITask.StartDate3));
                    break;

                case ColumnNames.StartDate4:
                    AnalyzeForDifferences(nameof(ITask.StartDate4));
                    break;

                case ColumnNames.StartDate5:
                    AnalyzeForDifferences(nameof(ITask.StartDate5));
                    break;

                case ColumnNames.StartDate6:
                    AnalyzeForDifferences(nameof(ITask.StartDate6));
                    break;

                case ColumnNames.StartDate7:
                    AnalyzeForDifferences(nameof(ITask.StartDate7));
                    break;

                case ColumnNames.StartDate8:
                    AnalyzeForDifferences(nameof(ITask.StartDate8));
                    break;

                case ColumnNames.StartDate9:
                    AnalyzeForDifferences(nameof(ITask.StartDate9));
                    break;

                case ColumnNames.StartDate10:
                    AnalyzeForDifferences(nameof(ITask.StartDate10));
                    break;

                case ColumnNames.Date1:
                    AnalyzeForDifferences(nameof(ITask.Date1));
                    break;

                case ColumnNames.Date2:
                    AnalyzeForDifferences(nameof(ITask.Date2));
                    break;

                case ColumnNames.Date3:
                    AnalyzeForDifferences(nameof(ITask.Date3));
                    break;

                case ColumnNames.Date4:
                    AnalyzeForDifferences(nameof(ITask.Date4));
                    break;

                case ColumnNames.Date5:
                    AnalyzeForDifferences(nameof(ITask.Date5));
                    break;

                case ColumnNames.Date6:
                    AnalyzeForDifferences(nameof(ITask.Date6));
                    break;

                case ColumnNames.Date7:
                    AnalyzeForDifferences(nameof(ITask.Date7));
                    break;

                case ColumnNames.Date8:
                    AnalyzeForDifferences(nameof(ITask.Date8));
                    break;

                case ColumnNames.Date9:
                    AnalyzeForDifferences(nameof(ITask.Date9));
                    break;

                case ColumnNames.Date10:
                    AnalyzeForDifferences(nameof(ITask.Date10));
                    break;

                case ColumnNames.Duration1:
                    AnalyzeForDifferences(nameof(ITask.Duration1));
                    break;

                case ColumnNames.Duration2:
                    AnalyzeForDifferences(nameof(ITask.Duration2));
                    break;

                case ColumnNames.Duration3:
                    AnalyzeForDifferences(nameof(ITask.Duration3));
                    break;

                case ColumnNames.Duration4:
                    AnalyzeForDifferences(nameof(ITask.Duration4));
                    break;

                case ColumnNames.Duration5:
                    AnalyzeForDifferences(nameof(ITask.Duration5));
                    break;

                case ColumnNames.Duration6:
                    AnalyzeForDifferences(nameof(ITask.Duration6));
                    break;

                case ColumnNames.Duration7:
                    AnalyzeForDifferences(nameof(ITask.Duration7));
                    break;

                case ColumnNames.Duration8:
                    AnalyzeForDifferences(nameof(ITask.Duration8));
                    break;

                case ColumnNames.Duration9:
                    AnalyzeForDifferences(nameof(ITask.Duration9));
                    break;

                case ColumnNames.Duration10:
                    AnalyzeForDifferences(nameof(ITask.Duration10));
                    break;

                case ColumnNames.FinishDate1:
                    AnalyzeForDifferences(nameof(ITask.FinishDate1));
                    break;

                case ColumnNames.FinishDate2:
                    AnalyzeForDifferences(nameof(ITask.FinishDate2));
                    break;

                case ColumnNames.FinishDate3:
                    AnalyzeForDifferences(nameof(ITask.FinishDate3));
                    break;

                case ColumnNames.FinishDate4:
                    AnalyzeForDifferences(nameof(ITask.FinishDate4));
                    break;

                case ColumnNames.FinishDate5:
                    AnalyzeForDifferences(nameof(ITask.FinishDate5));
                    break;

                case ColumnNames.FinishDate6:
                    AnalyzeForDifferences(nameof(ITask.FinishDate6));
                    break;

                case ColumnNames.FinishDate7:
                    AnalyzeForDifferences(nameof(ITask.FinishDate7));
                    break;

                case ColumnNames.FinishDate8:
                    AnalyzeForDifferences(nameof(ITask.FinishDate8));
                    break;

                case ColumnNames.FinishDate9:
                    AnalyzeForDifferences(nameof(ITask.FinishDate9));
                    break;

                case ColumnNames.FinishDate10:
                    AnalyzeForDifferences(nameof(ITask.FinishDate10));
                    break;

                // Number1 to Number20 and Flag1 to Flag20 follow the same one-name-per-case
                // pattern as the shorter runs, with twenty cases each. Text1 to Text30 has thirty.
                case ColumnNames.Number1:
                    AnalyzeForDifferences(nameof(ITask.Number1));
                    break;

                case ColumnNames.Number2:
                    AnalyzeForDifferences(nameof(ITask.Number2));
                    break;

                case ColumnNames.Number3:
                    AnalyzeForDifferences(nameof(ITask.Number3));
                    break;

                case ColumnNames.Number4:
                    AnalyzeForDifferences(nameof(ITask.Number4));
                    break;

                case ColumnNames.Number5:
                    AnalyzeForDifferences(nameof(ITask.Number5));
                    break;

                case ColumnNames.Number6:
                    AnalyzeForDifferences(nameof(ITask.Number6));
                    break;

                case ColumnNames.Number7:
                    AnalyzeForDifferences(nameof(ITask.Number7));
                    break;

                case ColumnNames.Number8:
                    AnalyzeForDifferences(nameof(ITask.Number8));
                    break;

                case ColumnNames.Number9:
                    AnalyzeForDifferences(nameof(ITask.Number9));
                    break;

                case ColumnNames.Number10:
                    AnalyzeForDifferences(nameof(ITask.Number10));
                    break;

                case ColumnNames.Number11:
                    AnalyzeForDifferences(nameof(ITask.Number11));
                    break;

                case ColumnNames.Number12:
                    AnalyzeForDifferences(nameof(ITask.Number12));
                    break;

                case ColumnNames.Number13:
                    AnalyzeForDifferences(nameof(ITask.Number13));
                    break;

                case ColumnNames.Number14:
                    AnalyzeForDifferences(nameof(ITask.Number14));
                    break;

                case ColumnNames.Number15:
                    AnalyzeForDifferences(nameof(ITask.Number15));
                    break;

                case ColumnNames.Number16:
                    AnalyzeForDifferences(nameof(ITask.Number16));
                    break;

                case ColumnNames.Number17:
                    AnalyzeForDifferences(nameof(ITask.Number17));
                    break;

                case ColumnNames.Number18:
                    AnalyzeForDifferences(nameof(ITask.Number18));
                    break;

                case ColumnNames.Number19:
                    AnalyzeForDifferences(nameof(ITask.Number19));
                    break;

                case ColumnNames.Number20:
                    AnalyzeForDifferences(nameof(ITask.Number20));
                    break;

                // If the settings list two TaskColumn entries with the same column name, this
                // method runs twice for one task. The second pass either finds the name already
                // listed or compares the same values again, so the record still gains at most one
                // entry.
                case ColumnNames.Flag1:
                    AnalyzeForDifferences(nameof(ITask.Flag1));
                    break;

                case ColumnNames.Flag2:
                    AnalyzeForDifferences(nameof(ITask.Flag2));
                    break;

                case ColumnNames.Flag3:
                    AnalyzeForDifferences(nameof(ITask.Flag3));
                    break;

                case ColumnNames.Flag4:
                    AnalyzeForDifferences(nameof(ITask.Flag4));
                    break;

                case ColumnNames.Flag5:
                    AnalyzeForDifferences(nameof(ITask.Flag5));
                    break;

                case ColumnNames.Flag6:
                    AnalyzeForDifferences(nameof(ITask.Flag6));
                    break;

                case ColumnNames.Flag7:
                    AnalyzeForDifferences(nameof(ITask.Flag7));
                    break;

                case ColumnNames.Flag8:
                    AnalyzeForDifferences(nameof(ITask.Flag8));
                    break;

                case ColumnNames.Flag9:
                    AnalyzeForDifferences(nameof(ITask.Flag9));
                    break;

                case ColumnNames.Flag10:
                    AnalyzeForDifferences(nameof(ITask.Flag10));
                    break;

                case ColumnNames.Flag11:
                    AnalyzeForDifferences(nameof(ITask.Flag11));
                    break;

                case ColumnNames.Flag12:
                    AnalyzeForDifferences(nameof(ITask.Flag12));
                    break;

                case ColumnNames.Flag13:
                    AnalyzeForDifferences(nameof(ITask.Flag13));
                    break;

                case ColumnNames.Flag14:
                    AnalyzeForDifferences(nameof(ITask.Flag14));
                    break;

                case ColumnNames.Flag15:
                    AnalyzeForDifferences(nameof(ITask.Flag15));
                    break;

                case ColumnNames.Flag16:
                    AnalyzeForDifferences(nameof(ITask.Flag16));
                    break;

                case ColumnNames.Flag17:
                    AnalyzeForDifferences(nameof(ITask.Flag17));
                    break;

                case ColumnNames.Flag18:
                    AnalyzeForDifferences(nameof(ITask.Flag18));
                    break;

                case ColumnNames.Flag19:
                    AnalyzeForDifferences(nameof(ITask.Flag19));
                    break;

                case ColumnNames.Flag20:
                    AnalyzeForDifferences(nameof(ITask.Flag20));
                    break;

                // Order example: the caller's fixed checks add, say, Name. If visible extra
                // columns Text5 and Text3 follow in that order in the settings and both differ,
                // UpdatedColumns becomes Name, Text5, Text3. The order follows the settings list,
                // not these cases.
                case ColumnNames.Text1:
                    AnalyzeForDifferences(nameof(ITask.Text1));
                    break;

                case ColumnNames.Text2:
                    AnalyzeForDifferences(nameof(ITask.Text2));
                    break;

                case ColumnNames.Text3:
                    AnalyzeForDifferences(nameof(ITask.Text3));
                    break;

                case ColumnNames.Text4:
                    AnalyzeForDifferences(nameof(ITask.Text4));
                    break;

                case ColumnNames.Text5:
                    AnalyzeForDifferences(nameof(ITask.Text5));
                    break;

                case ColumnNames.Text6:
                    AnalyzeForDifferences(nameof(ITask.Text6));
                    break;

                case ColumnNames.Text7:
                    AnalyzeForDifferences(nameof(ITask.Text7));
                    break;

                case ColumnNames.Text8:
                    AnalyzeForDifferences(nameof(ITask.Text8));
                    break;

                case ColumnNames.Text9:
                    AnalyzeForDifferences(nameof(ITask.Text9));
                    break;

                case ColumnNames.Text10:
                    AnalyzeForDifferences(nameof(ITask.Text10));
                    break;

                case ColumnNames.Text11:
                    AnalyzeForDifferences(nameof(ITask.Text11));
                    break;

                case ColumnNames.Text12:
                    AnalyzeForDifferences(nameof(ITask.Text12));
                    break;

                case ColumnNames.Text13:
                    AnalyzeForDifferences(nameof(ITask.Text13));
                    break;

                case ColumnNames.Text14:
                    AnalyzeForDifferences(nameof(ITask.Text14));
                    break;

                case ColumnNames.Text15:
                    AnalyzeForDifferences(nameof(ITask.Text15));
                    break;

                case ColumnNames.Text16:
                    AnalyzeForDifferences(nameof(ITask.Text16));
                    break;

                case ColumnNames.Text17:
                    AnalyzeForDifferences(nameof(ITask.Text17));
                    break;

                case ColumnNames.Text18:
                    AnalyzeForDifferences(nameof(ITask.Text18));
                    break;

                case ColumnNames.Text19:
                    AnalyzeForDifferences(nameof(ITask.Text19));
                    break;

                case ColumnNames.Text20:
                    AnalyzeForDifferences(nameof(ITask.Text20));
                    break;

                case ColumnNames.Text21:
                    AnalyzeForDifferences(nameof(ITask.Text21));
                    break;

                case ColumnNames.Text22:
                    AnalyzeForDifferences(nameof(ITask.Text22));
                    break;

                case ColumnNames.Text23:
                    AnalyzeForDifferences(nameof(ITask.Text23));
                    break;

                case ColumnNames.Text24:
                    AnalyzeForDifferences(nameof(ITask.Text24));
                    break;

                case ColumnNames.Text25:
                    AnalyzeForDifferences(nameof(ITask.Text25));
                    break;

                case ColumnNames.Text26:
                    AnalyzeForDifferences(nameof(ITask.Text26));
                    break;

                case ColumnNames.Text27:
                    AnalyzeForDifferences(nameof(ITask.Text27));
                    break;

                case ColumnNames.Text28:
                    AnalyzeForDifferences(nameof(ITask.Text28));
                    break;

                case ColumnNames.Text29:
                    AnalyzeForDifferences(nameof(ITask.Text29));
                    break;

                case ColumnNames.Text30:
                    AnalyzeForDifferences(nameof(ITask.Text30));
                    break;

                // These columns are accepted but never analysed, so they never appear in
                // UpdatedColumns from this method. Listing them here keeps them out of the default
                // branch, which would otherwise throw.
                case ColumnNames.Unused:
                // The caller pairs old and new tasks by equal UniqueID, so for a matched pair this
                // value cannot differ and a comparison would add nothing.
                case ColumnNames.UniqueID:
                case ColumnNames.CalendarUID:
                case ColumnNames.WBS:
                    break;

                // Any ColumnNames value without a case, including a newly added enum member or an
                // undefined integer cast to the enum, ends up here and aborts the change-log pass
                // with an exception.
                default:
                    // The single string given to ArgumentOutOfRangeException becomes its
                    // ParamName, not its message. For example, a visible non-main column of
                    // ColumnNames.Default yields the text "p_ColName Default". Members such as
                    // Name, Cost, Calendar or Duration that the caller checks itself have no case
                    // here and would also land here. GetChangeLogDetails has no catch, so no
                    // change log is returned.
                    throw new ArgumentOutOfRangeException($"p_ColName {p_ColumnName}");
            }
        }

        /// <summary>
        /// Maps an integer link-type code to the XtraGantt DependencyType. Only 0 to 3 are
        /// recognised: 0 is FinishToFinish, 1 is FinishToStart, 2 is StartToFinish and 3 is
        /// StartToStart. Every other value, including negatives, returns null, so callers must
        /// handle a null result rather than assume a valid dependency type.
        /// </summary>
        private DependencyType? ConvertDependencyType(int p_AsposeDependencyType)
        {	// convert aspose value to gantt control dependency type
            // The order of these codes is not the declaration order of DependencyType, so a plain
            // cast from the integer would give the wrong type. Each mapping is therefore written
            // out explicitly.
            switch (p_AsposeDependencyType)
            {
                // Example: a code of 1 returns FinishToStart wrapped in the nullable with HasValue
                // true. Codes 4 and above, and any negative code, match no case and fall through
                // to the null return.
                case 0:
                    return DependencyType.FinishToFinish;

                case 1:
                    return DependencyType.FinishToStart;

                case 2:
                    return DependencyType.StartToFinish;

                case 3:
                    return DependencyType.StartToStart;
            }

            // A null result for an unrecognised code, rather than a default enum value, lets the
            // caller tell an unknown link type apart from a genuine FinishToStart.
            return default(DependencyType?);
        }
        #endregion private methods

    }
}
