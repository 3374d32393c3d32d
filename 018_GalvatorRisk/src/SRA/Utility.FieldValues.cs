/*
 * Reads the value of one schedule column, either raw from a task or as display text for the
 * project. GetSRATaskFieldValue maps each ColumnNames value to one task property through a single
 * switch. Most values come back unchanged; a few are converted, and a few need the concrete
 * TaskNode type. GetSRAProjectFieldValueFormatted first gets the raw project value from
 * GetSRAProjectFieldValue, using the wrapped Schedule. It then turns that value into text by
 * column, and takes the null, Yes and No wording from the SRASchedule's Context. Neither method
 * stores state, so calls can come in any order.
 */
using Galvator.DT.Core;
using Galvator.Risk.Schedule;
using System;

namespace Galvator.Risk.SRA
{
    internal static partial class Utility
    {
        /// <summary>
        /// Returns the raw value of one task field for the given column, boxed as object.
        /// Percentages come back as fractions and yes/no fields as 0 or 1, so callers get plain
        /// numbers they can format. Any column not listed here throws ArgumentOutOfRangeException.
        /// Some columns cast p_Task to TaskNode, so those throw InvalidCastException for any other
        /// ITask implementation.
        /// </summary>
        internal static object GetSRATaskFieldValue(ISchedule p_sraSchedule, ITask p_Task, ColumnNames p_ColumnName)
        {
            // Each case returns at once, so no case falls through into the next. Only stacked
            // labels share a body. With a null p_Task, every case that reads a property throws
            // NullReferenceException, and so do the TaskNode casts, because casting null gives
            // null. Contact and Hyperlink still return 0, and an unknown column still throws
            // ArgumentOutOfRangeException.
            switch(p_ColumnName)
            {
                case ColumnNames.ID:
                    // Most cases return the property exactly as ITask exposes it, with no scaling
                    // or formatting. The boxed object keeps that property's own type, and a
                    // value-type property is boxed into a new object on each call.
                    return p_Task.ID;

                case ColumnNames.OutlineLevel:
                    return p_Task.OutlineLevel;

                case ColumnNames.Priority:
                    return p_Task.Priority;

                case ColumnNames.UniqueID:
                    return p_Task.UniqueID;

                case ColumnNames.Calendar:
                    return p_Task.Calendar;

                case ColumnNames.GUID:
                    return p_Task.Guid;

                case ColumnNames.Name:
                    return p_Task.Name;

                case ColumnNames.OutlineNumber:
                    return p_Task.OutlineNumber;

                case ColumnNames.Predecessors:
                    // Predecessors reads PredecessorDisplay and PredecessorUIDs reads
                    // PredecessorUids. The two columns come from two different properties, so a
                    // change to one mapping leaves the other column as it is.
                    return p_Task.PredecessorDisplay;

                case ColumnNames.PredecessorUIDs:
                    return p_Task.PredecessorUids;

                case ColumnNames.Resources:
                    // The resource names are read through the concrete TaskNode type, so this case
                    // needs p_Task to be a TaskNode.
                    return ((TaskNode)p_Task).ResourceNames;

                case ColumnNames.Successors:
                    // Successors and SuccessorUIDs follow the same split as the predecessor
                    // columns, with SuccessorDisplay for one and SuccessorUids for the other.
                    return p_Task.SuccessorDisplay;

                case ColumnNames.SuccessorUIDs:
                    return p_Task.SuccessorUids;

                case ColumnNames.SummaryName:
                    return p_Task.SummaryName;

                case ColumnNames.ActivityID:
                    // ActivityID reads the property ActivityId, and ProjectID below reads
                    // ProjectId. The column names and property names differ only in letter case.
                    return p_Task.ActivityId;

                case ColumnNames.ProjectID:
                    return p_Task.ProjectId;

                case ColumnNames.Text1:
                    // Text1 to Text30 each map to the property with the same number, read straight
                    // from ITask. A new numbered text column needs its own case here; without one
                    // it reaches the default and throws.
                    return p_Task.Text1;

                case ColumnNames.Text2:
                    return p_Task.Text2;

                case ColumnNames.Text3:
                    return p_Task.Text3;

                case ColumnNames.Text4:
                    return p_Task.Text4;

                case ColumnNames.Text5:
                    return p_Task.Text5;

                case ColumnNames.Text6:
                    return p_Task.Text6;

                case ColumnNames.Text7:
                    return p_Task.Text7;

                case ColumnNames.Text8:
                    return p_Task.Text8;

                case ColumnNames.Text9:
                    return p_Task.Text9;

                case ColumnNames.Text10:
                    return p_Task.Text10;

                case ColumnNames.Text11:
                    return p_Task.Text11;

                case ColumnNames.Text12:
                    return p_Task.Text12;

                case ColumnNames.Text13:
                    return p_Task.Text13;

                case ColumnNames.Text14:
                    return p_Task.Text14;

                case ColumnNames.Text15:
                    return p_Task.Text15;

                case ColumnNames.Text16:
                    return p_Task.Text16;

                case ColumnNames.Text17:
                    return p_Task.Text17;

                case ColumnNames.Text18:
                    return p_Task.Text18;

                case ColumnNames.Text19:
                    return p_Task.Text19;

                case ColumnNames.Text20:
                    return p_Task.Text20;

                case ColumnNames.Text21:
                    return p_Task.Text21;

                case ColumnNames.Text22:
                    return p_Task.Text22;

                case ColumnNames.Text23:
                    return p_Task.Text23;

                case ColumnNames.Text24:
                    return p_Task.Text24;

                case ColumnNames.Text25:
                    return p_Task.Text25;

                case ColumnNames.Text26:
                    return p_Task.Text26;

                case ColumnNames.Text27:
                    return p_Task.Text27;

                case ColumnNames.Text28:
                    return p_Task.Text28;

                case ColumnNames.Text29:
                    return p_Task.Text29;

                case ColumnNames.Text30:
                    return p_Task.Text30;

                case ColumnNames.ActualStart:
                    // ActualStart and ActualFinish read ActualStartDate and ActualFinishDate. This
                    // and the other date columns below are passed through as they are, with no
                    // null handling or conversion here.
                    return p_Task.ActualStartDate;

                case ColumnNames.ActualFinish:
                    return p_Task.ActualFinishDate;

                case ColumnNames.StartDate:
                    return p_Task.StartDate;

                case ColumnNames.FinishDate:
                    return p_Task.FinishDate;

                case ColumnNames.EarlyStart:
                    return p_Task.EarlyStart;

                case ColumnNames.EarlyFinish:
                    return p_Task.EarlyFinish;

                case ColumnNames.LateStart:
                    return p_Task.LateStart;

                case ColumnNames.LateFinish:
                    return p_Task.LateFinish;

                case ColumnNames.StartDateOriginal:
                    // These columns read the StartDateOriginal and FinishDateOriginal properties,
                    // which are separate from the StartDate and FinishDate read above.
                    return p_Task.StartDateOriginal;

                case ColumnNames.FinishDateOriginal:
                    return p_Task.FinishDateOriginal;

                case ColumnNames.ConstraintDate:
                    return p_Task.ConstraintDate;

                case ColumnNames.Created:
                    return p_Task.Created;

                case ColumnNames.Resume:
                    return p_Task.Resume;

                case ColumnNames.Date1:
                    // Date1 to Date10, StartDate1 to StartDate10 and FinishDate1 to FinishDate10
                    // each map by number to the property with the same number on ITask.
                    return p_Task.Date1;

                case ColumnNames.Date2:
                    return p_Task.Date2;

                case ColumnNames.Date3:
                    return p_Task.Date3;

                case ColumnNames.Date4:
                    return p_Task.Date4;

                case ColumnNames.Date5:
                    return p_Task.Date5;

                case ColumnNames.Date6:
                    return p_Task.Date6;

                case ColumnNames.Date7:
                    return p_Task.Date7;

                case ColumnNames.Date8:
                    return p_Task.Date8;

                case ColumnNames.Date9:
                    return p_Task.Date9;

                case ColumnNames.Date10:
                    return p_Task.Date10;

                case ColumnNames.StartDate1:
                    return p_Task.StartDate1;

                case ColumnNames.StartDate2:
                    return p_Task.StartDate2;

                case ColumnNames.StartDate3:
                    return p_Task.StartDate3;

                case ColumnNames.StartDate4:
                    return p_Task.StartDate4;

                case ColumnNames.StartDate5:
                    return p_Task.StartDate5;

                case ColumnNames.StartDate6:
                    return p_Task.StartDate6;

                case ColumnNames.StartDate7:
                    return p_Task.StartDate7;

                case ColumnNames.StartDate8:
                    return p_Task.StartDate8;

                case ColumnNames.StartDate9:
                    return p_Task.StartDate9;

                case ColumnNames.StartDate10:
                    return p_Task.StartDate10;

                case ColumnNames.FinishDate1:
                    return p_Task.FinishDate1;

                case ColumnNames.FinishDate2:
                    return p_Task.FinishDate2;

                case ColumnNames.FinishDate3:
                    return p_Task.FinishDate3;

                case ColumnNames.FinishDate4:
                    return p_Task.FinishDate4;

                case ColumnNames.FinishDate5:
                    return p_Task.FinishDate5;

                case ColumnNames.FinishDate6:
                    return p_Task.FinishDate6;

                case ColumnNames.FinishDate7:
                    return p_Task.FinishDate7;

                case ColumnNames.FinishDate8:
                    return p_Task.FinishDate8;

                case ColumnNames.FinishDate9:
                    return p_Task.FinishDate9;

                case ColumnNames.FinishDate10:
                    return p_Task.FinishDate10;

                case ColumnNames.Number1:
                    // Number1 to Number20 are read through TaskNode in the same way, so each of
                    // these cases has the same TaskNode requirement.
                    return ((TaskNode)p_Task).Number1;

                case ColumnNames.Number2:
                    return ((TaskNode)p_Task).Number2;

                case ColumnNames.Number3:
                    return ((TaskNode)p_Task).Number3;

                case ColumnNames.Number4:
                    return ((TaskNode)p_Task).Number4;

                case ColumnNames.Number5:
                    return ((TaskNode)p_Task).Number5;

                case ColumnNames.Number6:
                    return ((TaskNode)p_Task).Number6;

                case ColumnNames.Number7:
                    return ((TaskNode)p_Task).Number7;

                case ColumnNames.Number8:
                    return ((TaskNode)p_Task).Number8;

                case ColumnNames.Number9:
                    return ((TaskNode)p_Task).Number9;

                case ColumnNames.Number10:
                    return ((TaskNode)p_Task).Number10;

                case ColumnNames.Number11:
                    return ((TaskNode)p_Task).Number11;

                case ColumnNames.Number12:
                    return ((TaskNode)p_Task).Number12;

                case ColumnNames.Number13:
                    return ((TaskNode)p_Task).Number13;

                case ColumnNames.Number14:
                    return ((TaskNode)p_Task).Number14;

                case ColumnNames.Number15:
                    return ((TaskNode)p_Task).Number15;

                case ColumnNames.Number16:
                    return ((TaskNode)p_Task).Number16;

                case ColumnNames.Number17:
                    return ((TaskNode)p_Task).Number17;

                case ColumnNames.Number18:
                    return ((TaskNode)p_Task).Number18;

                case ColumnNames.Number19:
                    return ((TaskNode)p_Task).Number19;

                case ColumnNames.Number20:
                    return ((TaskNode)p_Task).Number20;

                case ColumnNames.Duration:
                    // Durations are passed through unchanged. Unlike the percentage columns
                    // further down, they are not divided or scaled.
                    return p_Task.Duration;

                case ColumnNames.DurationOriginal:
                    return p_Task.DurationOriginal;

                case ColumnNames.ActualDuration:
                case ColumnNames.DurationActual:
                    // Both column names land on this one body. For example, asking for
                    // ActualDuration or for DurationActual returns the same DurationActual value.
                    return p_Task.DurationActual;

                case ColumnNames.RemainingDuration:
                    return p_Task.RemainingDuration;

                case ColumnNames.Work:
                    // Work, RegularWork, ActualWork and RemainingWork are returned as stored, each
                    // from the property of the same name.
                    return p_Task.Work;

                case ColumnNames.RegularWork:
                    return p_Task.RegularWork;

                case ColumnNames.ActualWork:
                    return p_Task.ActualWork;

                case ColumnNames.RemainingWork:
                    return p_Task.RemainingWork;

                case ColumnNames.FreeSlackDuration:
                    // The two slack columns read FreeSlackDuration and TotalSlackDuration
                    // unchanged.
                    return p_Task.FreeSlackDuration;

                case ColumnNames.TotalSlackDuration:
                    return p_Task.TotalSlackDuration;

                case ColumnNames.Duration1:
                    // Duration1 to Duration10 are read through ITask and need no TaskNode cast,
                    // unlike Number1 to Number20 above.
                    return p_Task.Duration1;

                case ColumnNames.Duration2:
                    return p_Task.Duration2;

                case ColumnNames.Duration3:
                    return p_Task.Duration3;

                case ColumnNames.Duration4:
                    return p_Task.Duration4;

                case ColumnNames.Duration5:
                    return p_Task.Duration5;

                case ColumnNames.Duration6:
                    return p_Task.Duration6;

                case ColumnNames.Duration7:
                    return p_Task.Duration7;

                case ColumnNames.Duration8:
                    return p_Task.Duration8;

                case ColumnNames.Duration9:
                    return p_Task.Duration9;

                case ColumnNames.Duration10:
                    return p_Task.Duration10;

                case ColumnNames.Cost:
                    // The cost columns return ITask values unchanged. Some column names differ
                    // from the property they read, as the next cases show.
                    return p_Task.Cost;

                case ColumnNames.ACWP:
                    // The ACWP column reads ActualCost.
                    return p_Task.ActualCost;

                case ColumnNames.CostVariance:
                    // The CostVariance column reads the property CV.
                    return p_Task.CV;

                case ColumnNames.RemainingCost:
                    return p_Task.RemainingCost;

                case ColumnNames.FixedCost:
                    // FixedCost and Cost1 to Cost10 each map straight to the property of the same
                    // name.
                    return p_Task.FixedCost;

                case ColumnNames.Cost1:
                    return p_Task.Cost1;

                case ColumnNames.Cost2:
                    return p_Task.Cost2;

                case ColumnNames.Cost3:
                    return p_Task.Cost3;

                case ColumnNames.Cost4:
                    return p_Task.Cost4;

                case ColumnNames.Cost5:
                    return p_Task.Cost5;

                case ColumnNames.Cost6:
                    return p_Task.Cost6;

                case ColumnNames.Cost7:
                    return p_Task.Cost7;

                case ColumnNames.Cost8:
                    return p_Task.Cost8;

                case ColumnNames.Cost9:
                    return p_Task.Cost9;

                case ColumnNames.Cost10:
                    return p_Task.Cost10;

                case ColumnNames.PercentComplete:
                    // Stored as a whole percentage and returned as a fraction. For example, 45
                    // becomes 0.45 and 100 becomes 1.0. The 100d divisor forces floating-point
                    // division, so 45 does not become 0 as it would with integer division.
                    return p_Task.PercentComplete / 100d;

                case ColumnNames.PhysicalPercentComplete:
                    // Scaled by 100 in the same way as PercentComplete, giving 0 to 1 for 0 to
                    // 100.
                    return p_Task.PhysicalPercentComplete / 100d;

                case ColumnNames.WorkComplete:
                    // Scaled by 100 in the same way as PercentComplete, giving 0 to 1 for 0 to
                    // 100.
                    return p_Task.PercentWorkComplete / 100d;

                case ColumnNames.CriticalIndex:
                case ColumnNames.CriticalityIndex:
                    // Returned as double so this column has a numeric type like the other
                    // fractional values.
                    return p_Task.CriticalIndex;

                case ColumnNames.CriticalPath:
                    // Boolean fields are returned as integers through Convert.ToInt32, with true
                    // as 1 and false as 0. The same holds for every flag case below.
                    return Convert.ToInt32(p_Task.IsCriticalOriginal);

                case ColumnNames.IgnoreResourceCalendar:
                    return Convert.ToInt32(p_Task.IgnoreResourceCalendar);

                case ColumnNames.IsActive:
                    return Convert.ToInt32(p_Task.IsActive);

                case ColumnNames.IsRollup:
                    return Convert.ToInt32(p_Task.IsRollup);

                case ColumnNames.IsMilestone:
                    return Convert.ToInt32(p_Task.IsMilestone);

                case ColumnNames.IsExternal:
                    return Convert.ToInt32(p_Task.IsExternal);

                case ColumnNames.IsOverAllocated:
                    // The IsOverAllocated column reads IsOverallocated. The two names differ only
                    // in the case of one letter.
                    return Convert.ToInt32(p_Task.IsOverallocated);

                case ColumnNames.IsRecurring:
                    return Convert.ToInt32(p_Task.IsRecurring);

                case ColumnNames.IsSummary:
                    return Convert.ToInt32(p_Task.IsSummary);

                case ColumnNames.LevelingEnabled:
                    // This column reads LevelAssignments. It does not read a property of the same
                    // name.
                    return Convert.ToInt32(p_Task.LevelAssignments);

                case ColumnNames.LevelingCanSplit:
                    return Convert.ToInt32(p_Task.LevelingCanSplit);

                case ColumnNames.Flag1:
                    // Flag1 to Flag20 are read through ITask and each is converted to 0 or 1. For
                    // example, a true Flag3 returns 1.
                    return Convert.ToInt32(p_Task.Flag1);

                case ColumnNames.Flag2:
                    return Convert.ToInt32(p_Task.Flag2);

                case ColumnNames.Flag3:
                    return Convert.ToInt32(p_Task.Flag3);

                case ColumnNames.Flag4:
                    return Convert.ToInt32(p_Task.Flag4);

                case ColumnNames.Flag5:
                    return Convert.ToInt32(p_Task.Flag5);

                case ColumnNames.Flag6:
                    return Convert.ToInt32(p_Task.Flag6);

                case ColumnNames.Flag7:
                    return Convert.ToInt32(p_Task.Flag7);

                case ColumnNames.Flag8:
                    return Convert.ToInt32(p_Task.Flag8);

                case ColumnNames.Flag9:
                    return Convert.ToInt32(p_Task.Flag9);

                case ColumnNames.Flag10:
                    return Convert.ToInt32(p_Task.Flag10);

                case ColumnNames.Flag11:
                    return Convert.ToInt32(p_Task.Flag11);

                case ColumnNames.Flag12:
                    return Convert.ToInt32(p_Task.Flag12);

                case ColumnNames.Flag13:
                    return Convert.ToInt32(p_Task.Flag13);

                case ColumnNames.Flag14:
                    return Convert.ToInt32(p_Task.Flag14);

                case ColumnNames.Flag15:
                    return Convert.ToInt32(p_Task.Flag15);

                case ColumnNames.Flag16:
                    return Convert.ToInt32(p_Task.Flag16);

                case ColumnNames.Flag17:
                    return Convert.ToInt32(p_Task.Flag17);

                case ColumnNames.Flag18:
                    return Convert.ToInt32(p_Task.Flag18);

                case ColumnNames.Flag19:
                    return Convert.ToInt32(p_Task.Flag19);

                case ColumnNames.Flag20:
                    return Convert.ToInt32(p_Task.Flag20);

                case ColumnNames.ConstraintType:
                    // ConstraintType is returned without Convert.ToInt32, so it keeps its own type
                    // and is not turned into 0 or 1 like the flags above.
                    return p_Task.ConstraintType;

                // The model's delay and additional cost (the sampled inputs' base values).
                case ColumnNames.TaskDelay:
                    return p_Task.Delay;

                case ColumnNames.TaskAdditionalCost:
                    // TaskAdditionalCost reads AdditionalCost unchanged, in the same way that
                    // TaskDelay reads Delay.
                    return p_Task.AdditionalCost;

                case ColumnNames.EVMethod:
                    // EVMethod reads EarnedValueMethod, and FixedCostAccrual reads the property of
                    // the same name. Neither value is converted.
                    return p_Task.EarnedValueMethod;

                case ColumnNames.FixedCostAccrual:
                    return p_Task.FixedCostAccrual;

                case ColumnNames.TaskMode:
                    // TaskMode and TaskType are also read through TaskNode, so these cases need
                    // p_Task to be a TaskNode.
                    return ((TaskNode)p_Task).TaskMode;

                case ColumnNames.TaskType:
                    // TaskType needs the TaskNode cast in the same way as TaskMode above, so any
                    // other ITask implementation throws InvalidCastException here.
                    return ((TaskNode)p_Task).TaskType;

                // Both columns always return 0 here and read nothing from the task.
                case ColumnNames.Contact:
                case ColumnNames.Hyperlink:
                    // The result is a boxed int 0 for both columns, whatever the task holds, and
                    // it does not depend on whether p_Task is a TaskNode.
                    return 0;

                default:
                    // Any column that has no case above ends here.
                    throw new ArgumentOutOfRangeException("ColumnName");
            }
        }

        /// <summary>
        /// Formats one project-level field as display text. A null value yields the context's "no
        /// value" text and a yes/no field yields the localized Yes or No. Only UniqueID,
        /// ProjectName, CreatedBy and CritOnCurrentPath are formatted; any other column throws.
        /// </summary>
        internal static string GetSRAProjectFieldValueFormatted(SRASchedule p_sraSchedule, ColumnNames p_ColumnName)
        {
            // The raw value comes from p_sraSchedule.Schedule, while the text for null, Yes and No
            // comes from p_sraSchedule.Context. So the SRASchedule must supply both a schedule and
            // a context.
            object oValue = GetSRAProjectFieldValue(p_sraSchedule.Schedule, p_ColumnName);
            // The null check runs before the switch. So an unsupported column whose value is null
            // returns the "no value" text instead of throwing.
            if (oValue == null)
            {
                // The "no value" text is looked up from the context on each call. The column is
                // never checked in this case, so the result is the same for every column.
                return p_sraSchedule.Context.CommonString(CommonString.FieldAttributeNull);
            }
            // Only non-null values reach this switch. Each case turns the value into text in its
            // own way.
            switch (p_ColumnName)
            {
                case ColumnNames.UniqueID:
                    // F0 gives fixed-point text with no decimals. For example, 1234 formats as
                    // "1234", and a fractional value would be rounded.
                    return string.Format("{0:F0}", oValue);
                case ColumnNames.ProjectName:
                case ColumnNames.CreatedBy:
                    // This is a direct cast, not a conversion, so it throws if the value is not a
                    // string.
                    return (string)oValue;
                case ColumnNames.CritOnCurrentPath:
                    // Convert.ToBoolean accepts a bool or a number (nonzero counts as true). A
                    // value it cannot convert throws.
                    return Convert.ToBoolean(oValue) ? p_sraSchedule.Context.CommonString(CommonString.Yes) : p_sraSchedule.Context.CommonString(CommonString.No);
                default:
                    // Any column other than the four above, whose value is not null, throws here.
                    // The switch names the formatted columns, so a new one needs its own case
                    // here.
                    throw new ArgumentOutOfRangeException("ColumnName");
            }
        }
    }
}
