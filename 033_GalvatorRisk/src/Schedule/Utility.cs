/*
 * Static helpers that sit between Aspose.Tasks project objects and this schedule model. Enum
 * converters translate Aspose scheduling values into the model's own enums, and time units in both
 * directions. List builders pull ids, resources, hours, units and costs out of task and assignment
 * collections. Display builders turn task links into text, running from GetTaskPredDisplayList or
 * GetTaskSuccDisplayList through GetTaskPredDisplay or GetTaskSuccDisplay, InterpretLink and
 * FormatLagDisplay down to ConvertTimeUnitTypeToString. That last method also labels the custom
 * duration fields that RetrieveCustomFieldData copies into an existing TaskNodeList entry. No
 * static state is kept, and localisation goes through caller-supplied delegates that receive an
 * opaque context object unchanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Aspose.Tasks;

namespace Galvator.Risk.Schedule
{
    /// <summary>
    /// Has no fields, so each member works only from its arguments; RetrieveCustomFieldData is the
    /// only one that writes anything, into the node list it is handed.
    /// </summary>
    public static class Utility
    {
        /// <summary>
        /// Turns the manual flag into a calculation mode: true gives TaskCalcMode.Manual and false
        /// gives TaskCalcMode.Automatic, so no third mode can come out of this method.
        /// </summary>
        public static TaskCalcMode ConvertIsManual(bool p_IsManual)
        {
            TaskCalcMode l_TaskCalcMode = TaskCalcMode.Manual;
            if (p_IsManual)
            {
                l_TaskCalcMode = TaskCalcMode.Manual;
            }
            else
            {
                l_TaskCalcMode = TaskCalcMode.Automatic;
            }
            return l_TaskCalcMode;
        }

        /// <summary>
        /// Maps each of the nine listed Aspose constraint values onto the same-named member of the
        /// returned enum. Undefined is passed through as Undefined, but any value outside the list
        /// takes the default branch instead, so the two cases are not the same.
        /// </summary>
        public static ConstraintType ConvertConstraintType(Aspose.Tasks.ConstraintType p_ConstraintType)
        {
            ConstraintType l_ConstraintType = ConstraintType.Undefined;
            switch (p_ConstraintType)
            {
                case Aspose.Tasks.ConstraintType.Undefined:
                    l_ConstraintType = ConstraintType.Undefined;
                    break;
                case Aspose.Tasks.ConstraintType.AsSoonAsPossible:
                    l_ConstraintType = ConstraintType.AsSoonAsPossible;
                    break;
                case Aspose.Tasks.ConstraintType.AsLateAsPossible:
                    l_ConstraintType = ConstraintType.AsLateAsPossible;
                    break;
                case Aspose.Tasks.ConstraintType.MustStartOn:
                    l_ConstraintType = ConstraintType.MustStartOn;
                    break;
                case Aspose.Tasks.ConstraintType.MustFinishOn:
                    l_ConstraintType = ConstraintType.MustFinishOn;
                    break;
                case Aspose.Tasks.ConstraintType.StartNoEarlierThan:
                    l_ConstraintType = ConstraintType.StartNoEarlierThan;
                    break;
                case Aspose.Tasks.ConstraintType.StartNoLaterThan:
                    l_ConstraintType = ConstraintType.StartNoLaterThan;
                    break;
                case Aspose.Tasks.ConstraintType.FinishNoEarlierThan:
                    l_ConstraintType = ConstraintType.FinishNoEarlierThan;
                    break;
                case Aspose.Tasks.ConstraintType.FinishNoLaterThan:
                    l_ConstraintType = ConstraintType.FinishNoLaterThan;
                    break;
                // Any Aspose value not named above lands here and is reported as AsSoonAsPossible
                // rather than Undefined.
                default:
                    l_ConstraintType = ConstraintType.AsSoonAsPossible;
                    break;
            }
            return l_ConstraintType;
        }
        /// <summary>
        /// Only FixedUnits, FixedDuration and FixedWork are recognised by name; every other input,
        /// whatever it is, comes back as FixedUnits, so a caller cannot tell an unknown type from a
        /// real FixedUnits task.
        /// </summary>
        public static TaskType ConvertTaskTypeFromAspose(Aspose.Tasks.TaskType p_TaskType)
        {
            switch (p_TaskType)
            {
                case Aspose.Tasks.TaskType.FixedUnits:
                    return TaskType.FixedUnits;
                case Aspose.Tasks.TaskType.FixedDuration:
                    return TaskType.FixedDuration;
                case Aspose.Tasks.TaskType.FixedWork:
                    return TaskType.FixedWork;
                default:
                    return TaskType.FixedUnits;
            }
        }

        /// <summary>
        /// Recognises only the two percent-complete methods; any other input leaves the switch and
        /// returns Undefined, unlike the neighbouring converters, which fall back to a concrete
        /// value.
        /// </summary>
        public static EarnedValueMethodType ConvertEarnedValueMethodFromAspose(Aspose.Tasks.EarnedValueMethodType p_EarnedValueMethodType)
        {
            switch (p_EarnedValueMethodType)
            {
                case Aspose.Tasks.EarnedValueMethodType.PercentComplete:
                    return EarnedValueMethodType.PercentComplete;
                case Aspose.Tasks.EarnedValueMethodType.PhysicalPercentComplete:
                    return EarnedValueMethodType.PhysicalPercentComplete;
            }
            return EarnedValueMethodType.Undefined;
        }
        /// <summary>
        /// The names differ on the two sides: StartToDate becomes Start, EvenyPeriod (spelled as
        /// the Aspose enum declares it) becomes Prorated, and EndToDate becomes End. Invalid is
        /// kept as Invalid, and anything else leaves the switch and returns Undefined.
        /// </summary>
        public static FixedCostAccrualType ConvertFixedCostAccrualFromAspose(Aspose.Tasks.CostAccrualType p_FixedCostAccrual)
        {
            switch (p_FixedCostAccrual)
            {
                case Aspose.Tasks.CostAccrualType.StartToDate:
                    return FixedCostAccrualType.Start;
                case Aspose.Tasks.CostAccrualType.EvenyPeriod:
                    return FixedCostAccrualType.Prorated;
                case Aspose.Tasks.CostAccrualType.EndToDate:
                    return FixedCostAccrualType.End;
                case Aspose.Tasks.CostAccrualType.Invalid:
                    return FixedCostAccrualType.Invalid;
            }
            return FixedCostAccrualType.Undefined;
        }
        /// <summary>
        /// Passes the ten named contours through by name, keeping Undefined as Undefined; a value
        /// outside the list comes back as Flat, so the default branch and the Undefined branch give
        /// different results.
        /// </summary>
        public static WorkContourType ConvertWorkContourTypeFromAspose(Aspose.Tasks.WorkContourType p_WorkContourType)
        {
            switch (p_WorkContourType)
            {
                case Aspose.Tasks.WorkContourType.Undefined:
                    return WorkContourType.Undefined;
                case Aspose.Tasks.WorkContourType.Flat:
                    return WorkContourType.Flat;
                case Aspose.Tasks.WorkContourType.BackLoaded:
                    return WorkContourType.BackLoaded;
                case Aspose.Tasks.WorkContourType.FrontLoaded:
                    return WorkContourType.FrontLoaded;
                case Aspose.Tasks.WorkContourType.DoublePeak:
                    return WorkContourType.DoublePeak;
                case Aspose.Tasks.WorkContourType.EarlyPeak:
                    return WorkContourType.EarlyPeak;
                case Aspose.Tasks.WorkContourType.LatePeak:
                    return WorkContourType.LatePeak;
                case Aspose.Tasks.WorkContourType.Bell:
                    return WorkContourType.Bell;
                case Aspose.Tasks.WorkContourType.Turtle:
                    return WorkContourType.Turtle;
                case Aspose.Tasks.WorkContourType.Contoured:
                    return WorkContourType.Contoured;
                default:
                    return WorkContourType.Flat;
            }
        }

        /// <summary>
        /// Only the six plain units (minute to year) have a counterpart; any other TaskTimeUnitType
        /// breaks out of the switch and is sent to Aspose as Hour.
        /// </summary>
        public static Aspose.Tasks.TimeUnitType ConvertTimeUnitTypeToAspose(TaskTimeUnitType p_TaskTimeUnitType)
        {
            switch (p_TaskTimeUnitType)
            {
                case TaskTimeUnitType.Minute:
                    return Aspose.Tasks.TimeUnitType.Minute;
                case TaskTimeUnitType.Hour:
                    return Aspose.Tasks.TimeUnitType.Hour;
                case TaskTimeUnitType.Day:
                    return Aspose.Tasks.TimeUnitType.Day;
                case TaskTimeUnitType.Week:
                    return Aspose.Tasks.TimeUnitType.Week;
                case TaskTimeUnitType.Month:
                    return Aspose.Tasks.TimeUnitType.Month;
                case TaskTimeUnitType.Year:
                    return Aspose.Tasks.TimeUnitType.Year;
                default:
                    break;
            }
            return Aspose.Tasks.TimeUnitType.Hour;
        }

        /// <summary>
        /// Only the six plain Aspose units are matched. Elapsed, estimated and percent forms, and
        /// Null or Undefined, all become Hour; for example ElapsedDay yields Hour, not Day. A round
        /// trip through this method and ConvertTimeUnitTypeToAspose therefore keeps only plain
        /// units intact.
        /// </summary>
        public static TaskTimeUnitType ConvertAsposeToTaskTimeUnitType(Aspose.Tasks.TimeUnitType p_TaskTimeUnitType)
        {
            switch (p_TaskTimeUnitType)
            {
                case Aspose.Tasks.TimeUnitType.Minute:
                    return TaskTimeUnitType.Minute;
                case Aspose.Tasks.TimeUnitType.Hour:
                    return TaskTimeUnitType.Hour;
                case Aspose.Tasks.TimeUnitType.Day:
                    return TaskTimeUnitType.Day;
                case Aspose.Tasks.TimeUnitType.Week:
                    return TaskTimeUnitType.Week;
                case Aspose.Tasks.TimeUnitType.Month:
                    return TaskTimeUnitType.Month;
                case Aspose.Tasks.TimeUnitType.Year:
                    return TaskTimeUnitType.Year;
                default:
                    break;
            }
            return TaskTimeUnitType.Hour;
        }

        /// <summary>
        /// Builds the unit label for a duration from three inputs: the unit family picks the word,
        /// the project's DisplayOptions pick its length, and a Primavera P6 schedule forces the
        /// shortest form. The localisation delegate turns each TimeUnitText value into the final
        /// string and receives p_Context untouched.
        /// </summary>
        public static string ConvertTimeUnitTypeToString(object p_Context, Aspose.Tasks.Project p_ParentProject, Aspose.Tasks.TimeUnitType durationFormat, TimeUnitLocalizationDelegate p_TimeUnitLocalizerDelegate, ScheduleType p_ScheduleType)
        {
            // A Null or Undefined format falls back to the project-wide DurationFormat. If that is
            // also Null or Undefined, no case below matches and the result is the empty string.
            // p_ParentProject must not be null, since it is read here and again in every unit
            // branch.
            if (durationFormat == TimeUnitType.Null || durationFormat == TimeUnitType.Undefined)
            {
                durationFormat = p_ParentProject.Get(Prj.DurationFormat);
            }

            // Each family groups the plain, elapsed, estimated and elapsed-estimated forms under
            // one label, so the text returned never shows elapsed or estimated status;
            // GetDurationFormat is where those markers are added from its own flags.
            switch (durationFormat)
            {
                case Aspose.Tasks.TimeUnitType.Minute:
                case Aspose.Tasks.TimeUnitType.ElapsedMinute:
                case Aspose.Tasks.TimeUnitType.MinuteEstimated:
                case Aspose.Tasks.TimeUnitType.ElapsedMinuteEstimated:

                    // ShortString always yields M. MediumString yields M for P6 and Min for any
                    // other schedule type. Every other setting yields M for P6 and Minute
                    // otherwise. For example, a non-P6 schedule with MediumString calls the
                    // delegate with TimeUnitText.Min.
                    switch (p_ParentProject.DisplayOptions.MinuteLabel)
                    {
                        case Aspose.Tasks.MinuteLabelDisplay.ShortString:
                            return p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.M);
                        case Aspose.Tasks.MinuteLabelDisplay.MediumString:
                            return p_ScheduleType == ScheduleType.PrimaveraP6 ? p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.M) : p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Min);
                        default:
                            return p_ScheduleType == ScheduleType.PrimaveraP6 ? p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.M) : p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Minute);
                    }
                case Aspose.Tasks.TimeUnitType.Hour:
                case Aspose.Tasks.TimeUnitType.ElapsedHour:
                case Aspose.Tasks.TimeUnitType.HourEstimated:
                case Aspose.Tasks.TimeUnitType.ElapsedHourEstimated:

                    // Same three-way pattern as minutes: ShortString gives H, MediumString gives H
                    // for P6 or Hr otherwise, and any other setting gives H for P6 or Hour
                    // otherwise.
                    switch (p_ParentProject.DisplayOptions.HourLabel)
                    {
                        case Aspose.Tasks.HourLabelDisplay.ShortString:
                            return p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.H);
                        case Aspose.Tasks.HourLabelDisplay.MediumString:
                            return p_ScheduleType == ScheduleType.PrimaveraP6 ? p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.H) : p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Hr);
                        default:
                            return p_ScheduleType == ScheduleType.PrimaveraP6 ? p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.H) : p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Hour);
                    }
                // Days follow the same pattern, keyed on DayLabel instead of MinuteLabel or
                // HourLabel.
                case TimeUnitType.Day:
                case TimeUnitType.ElapsedDay:
                case TimeUnitType.DayEstimated:
                case TimeUnitType.ElapsedDayEstimated:
                    // ShortString gives D. MediumString gives D for P6 or Dy otherwise, and any
                    // other setting gives D for P6 or Day otherwise.
                    switch (p_ParentProject.DisplayOptions.DayLabel)
                    {
                        case DayLabelDisplay.ShortString:
                            return p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.D);
                        case DayLabelDisplay.MediumString:
                            return p_ScheduleType == ScheduleType.PrimaveraP6 ? p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.D) : p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Dy);
                        default:
                            return p_ScheduleType == ScheduleType.PrimaveraP6 ? p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.D) : p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Day);
                    }
                // Weeks follow the same pattern, keyed on WeekLabel.
                case TimeUnitType.Week:
                case TimeUnitType.ElapsedWeek:
                case TimeUnitType.WeekEstimated:
                case TimeUnitType.ElapsedWeekEstimated:
                    // ShortString gives W. MediumString gives W for P6 or Wk otherwise, and any
                    // other setting gives W for P6 or Week otherwise.
                    switch (p_ParentProject.DisplayOptions.WeekLabel)
                    {
                        case WeekLabelDisplay.ShortString:
                            return p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.W);
                        case WeekLabelDisplay.MediumString:
                            return p_ScheduleType == ScheduleType.PrimaveraP6 ? p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.W) : p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Wk);
                        default:
                            return p_ScheduleType == ScheduleType.PrimaveraP6 ? p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.W) : p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Week);
                    }
                // Months follow the same pattern, keyed on MonthLabel.
                case TimeUnitType.Month:
                case TimeUnitType.ElapsedMonth:
                case TimeUnitType.MonthEstimated:
                case TimeUnitType.ElapsedMonthEstimated:
                    // ShortString gives Mo. MediumString gives Mo for P6 or Mon otherwise, and any
                    // other setting gives Mo for P6 or Month otherwise.
                    switch (p_ParentProject.DisplayOptions.MonthLabel)
                    {
                        case MonthLabelDisplay.ShortString:
                            return p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Mo);
                        case MonthLabelDisplay.MediumString:
                            return p_ScheduleType == ScheduleType.PrimaveraP6 ? p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Mo) : p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Mon);
                        default:
                            return p_ScheduleType == ScheduleType.PrimaveraP6 ? p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Mo) : p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Month);
                    }
                // Only the plain Year value is matched here, and no display option is read, so the
                // label is Y for P6 and Year for every other schedule type.
                case TimeUnitType.Year:
                    return p_ScheduleType == ScheduleType.PrimaveraP6 ? p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Y) : p_TimeUnitLocalizerDelegate(p_Context, TimeUnitText.Year);
                // Percent units return a literal "%" without calling the delegate, so this label
                // is the same for every culture and every schedule type.
                case TimeUnitType.Percent:
                case TimeUnitType.ElapsedPercent:
                case TimeUnitType.PercentEstimated:
                case TimeUnitType.ElapsedPercentEstimated:
                    return "%";
            }
            // Reached by any unit not listed above, or when both the given format and the project
            // default are Null or Undefined.
            return "";
        }

        /// <summary>
        /// Check to see if the duration format is flagged as elapsed or estimated or not.
        /// </summary>
        /// <param name="p_IsElapsed">Is the string for elapsed</param>
        /// <param name="p_IsEstimated">Is the string for estimated</param>
        /// <param name="p_DurationUnit">The duration unit, should be non abbreviated</param>
        /// <param name="p_Duration">The duration if not provided will use #,##0.00</param>
        /// <returns>The string containing the duration format</returns>
        public static string GetDurationFormat(bool p_IsElapsed, bool p_IsEstimated, string p_DurationUnit, double? p_Duration = null)
        {
            // Elapsed status becomes an "e" placed before the unit, and estimated status becomes a
            // "?" placed after it.
            string l_ElapsedStr = (p_IsElapsed) ? "e" : "";
            string l_EstimatedStr = (p_IsEstimated) ? "?" : "";

            // Without a duration, the result is a numeric format pattern with the unit as a quoted
            // literal. For example, elapsed and estimated with unit "days" give #,##0.00 "edays?".
            // This is a pattern for formatting numbers elsewhere, not text that shows a value.
            if (!p_Duration.HasValue)
            {
                return string.Format("#,##0.00 \"{0}{1}{2}\"", l_ElapsedStr, p_DurationUnit, l_EstimatedStr);
            }
            else
            {
                // With a duration, the value is formatted with "n2" in the current culture and the
                // unit is appended unquoted. For example, 1234.5, not elapsed, estimated, unit
                // "hr" gives "1,234.50 hr?" under an en-US culture.
                return p_Duration.Value.ToString("n2") + " " + l_ElapsedStr + p_DurationUnit + l_EstimatedStr;
            }
        }

        /// <summary>
        /// Returns the Id of each task in the order the collection enumerates them. Duplicates are
        /// kept, and an empty collection gives an empty list.
        /// </summary>
        internal static List<int> GetTaskIDList(TaskCollection taskCollection)
        {
            var l_TaskIDList = new List<int>();
            l_TaskIDList.AddRange(taskCollection.Cast<Aspose.Tasks.Task>().Select(task => task.Get(Aspose.Tasks.Tsk.Id)));
            return l_TaskIDList;
        }

        /// <summary>
        /// Returns the UIDs of the tasks in taskCollection, or, with p_ActiveOnly, only those of
        /// active tasks. When none are active, it searches further along the relation named by
        /// p_CollectionType. p_Tasks is the lookup used to find each UID's task and its active
        /// flag.
        /// </summary>
        internal static List<int> GetTaskUidList(CollectionType p_CollectionType, List<Aspose.Tasks.Task> p_Tasks, Aspose.Tasks.TaskCollection taskCollection, bool p_ActiveOnly = false)
        {
            List<int> l_ExpectedTaskUIDList = new List<int>();
            List<int> l_ActiveTaskUIDList = new List<int>();
            // An empty collection skips all work and returns an empty list in either mode; this is
            // also what ends the recursion below.
            if (taskCollection.Count > 0)
            {
                l_ExpectedTaskUIDList.AddRange(taskCollection.Cast<Aspose.Tasks.Task>().Select(task => task.Get(Aspose.Tasks.Tsk.Uid)));
                // The full UID list is always built first, and in active mode it is only used as
                // the source for filtering.
                if (p_ActiveOnly)
                {
                    foreach (var uid in l_ExpectedTaskUIDList)
                    {
                        // Each UID must have a matching task in p_Tasks whose IsActive has a
                        // value. A missing task makes FirstOrDefault return null, and an unset
                        // flag makes .Value throw InvalidOperationException. Order follows the
                        // collection.
                        if (p_Tasks.FirstOrDefault(x => x.Get(Aspose.Tasks.Tsk.Uid) == uid).IsActive.Value)
                            l_ActiveTaskUIDList.Add(uid);
                    }
                    // When no task at this level is active, every task's next collection of the
                    // same kind is searched with the same flag, so inactive tasks are replaced by
                    // the nearest active ones beyond them. Example: T's only predecessor B is
                    // inactive and B's predecessor A is active, so asking for T's predecessors
                    // returns A's UID. If even one task at a level is active, its inactive
                    // siblings are dropped, not expanded.
                    if (l_ActiveTaskUIDList.Count == 0)
                    {
                        foreach (Aspose.Tasks.Task l_ExpectedTask in taskCollection)
                        {
                            // CollectionType picks which relation to follow; a value other than
                            // the three listed adds nothing for that task.
                            switch (p_CollectionType)
                            {
                                case CollectionType.Predecessor:
                                    l_ActiveTaskUIDList.AddRange(GetTaskUidList(p_CollectionType, p_Tasks, l_ExpectedTask.Predecessors, p_ActiveOnly));
                                    break;
                                case CollectionType.Successor:
                                    l_ActiveTaskUIDList.AddRange(GetTaskUidList(p_CollectionType, p_Tasks, l_ExpectedTask.Successors, p_ActiveOnly));
                                    break;
                                case CollectionType.Child:
                                    l_ActiveTaskUIDList.AddRange(GetTaskUidList(p_CollectionType, p_Tasks, l_ExpectedTask.Children, p_ActiveOnly));
                                    break;
                            }
                        }
                    }
                }
            }
            // Active mode returns the filtered or recursively found list, which may still be
            // empty; otherwise every UID found at this level is returned.
            return p_ActiveOnly ? l_ActiveTaskUIDList : l_ExpectedTaskUIDList;

        }

        /// <summary>
        /// Snaps dt to the nearest multiple of interval counted from tick zero, with exact halves
        /// going up. A zero interval makes the modulo throw DivideByZeroException, and a result
        /// beyond DateTime.MaxValue makes AddTicks throw ArgumentOutOfRangeException.
        /// </summary>
        internal static DateTime DateTimeRoundUp(DateTime dt, TimeSpan interval)
        {
            // Half the interval, rounded up: 10 ticks give 5, and 9 ticks also give 5.
            var bigOffset = (interval.Ticks + 1) >> 1;
            // Shifting by half an interval and then removing the remainder of the shifted value
            // lands on the nearest multiple. With a 10-tick interval: 23 gives 23+5-(28%10)=20, 25
            // gives 25+5-0=30, and 27 gives 27+5-2=30.
            return dt.AddTicks(bigOffset - (dt.Ticks + bigOffset) % interval.Ticks);
        }

        /// <summary>
        /// Adds one entry per assignment in collection order, including repeats and any null
        /// resource. Its indexes therefore line up with the hour, units and cost lists below, but
        /// not always with GetResourceUidList, which skips nulls.
        /// </summary>
        internal static List<Aspose.Tasks.Resource> GetResources(ResourceAssignmentCollection resourceAssignmentCollection)
        {
            List<Aspose.Tasks.Resource> l_ResourceList = new List<Aspose.Tasks.Resource>();
            foreach (Aspose.Tasks.ResourceAssignment l_ResourceAssignment in resourceAssignmentCollection)
            {
                l_ResourceList.Add(l_ResourceAssignment.Get(Asn.Resource));
            }
            return l_ResourceList;
        }
        /// <summary>
        /// Each assignment's overtime work duration becomes fractional hours through
        /// TimeSpan.TotalHours; for example, 90 minutes give 1.5. There is one entry per
        /// assignment, aligned with GetResources.
        /// </summary>
        internal static List<double> GetResourceOvertimeWorkHoursList(ResourceAssignmentCollection resourceAssignmentCollection)
        {
            List<double> l_ResourceOvertimeWorkHoursList = new List<double>();
            foreach (Aspose.Tasks.ResourceAssignment l_ResourceAssignment in resourceAssignmentCollection)
            {
                // The TimeSpan is read from the Duration the assignment returns, so that Duration
                // must be present for every assignment.
                l_ResourceOvertimeWorkHoursList.Add(l_ResourceAssignment.Get(Asn.OvertimeWork).TimeSpan.TotalHours);
            }
            return l_ResourceOvertimeWorkHoursList;
        }
        /// <summary>
        /// Same shape as the overtime list, but it reads the assignment's total Work, so 2 days and
        /// 4 hours of work give 52.
        /// </summary>
        internal static List<double> GetResourceWorkHoursList(ResourceAssignmentCollection resourceAssignmentCollection)
        {
            List<double> l_ResourceWorkHoursList = new List<double>();
            foreach (Aspose.Tasks.ResourceAssignment l_ResourceAssignment in resourceAssignmentCollection)
            {
                l_ResourceWorkHoursList.Add(l_ResourceAssignment.Get(Asn.Work).TimeSpan.TotalHours);
            }
            return l_ResourceWorkHoursList;
        }

        /// <summary>
        /// Units are copied as the assignment stores them, one per assignment in collection order,
        /// with no scaling.
        /// </summary>
        internal static List<double> GetResourceUnitsList(ResourceAssignmentCollection resourceAssignmentCollection)
        {
            List<double> l_ResourceUnitsList = new List<double>();
            foreach (Aspose.Tasks.ResourceAssignment l_ResourceAssignment in resourceAssignmentCollection)
            {
                l_ResourceUnitsList.Add(l_ResourceAssignment.Get(Asn.Units));
            }
            return l_ResourceUnitsList;
        }
        /// <summary>
        /// Cost is read and converted through Convert.ToDecimal, one entry per assignment, keeping
        /// the same index order as the other per-assignment lists.
        /// </summary>
        internal static List<decimal> GetResourceCostList(ResourceAssignmentCollection resourceAssignmentCollection)
        {
            List<decimal> l_ResourceCostList = new List<decimal>();
            foreach (Aspose.Tasks.ResourceAssignment l_ResourceAssignment in resourceAssignmentCollection)
            {
                l_ResourceCostList.Add(Convert.ToDecimal(l_ResourceAssignment.Get(Asn.Cost)));
            }
            return l_ResourceCostList;
        }
        /// <summary>
        /// Unlike the other per-assignment lists, this one omits assignments without a resource, so
        /// it can be shorter and its indexes may not match theirs.
        /// </summary>
        internal static List<int> GetResourceUidList(ResourceAssignmentCollection resourceAssignmentCollection)
        {
            List<int> l_ResourceUniqueIdList = new List<int>();
            foreach (Aspose.Tasks.ResourceAssignment l_ResourceAssignment in resourceAssignmentCollection)
            {
                Aspose.Tasks.Resource l_Resource = l_ResourceAssignment.Get(Asn.Resource);
                // Assignments whose resource is null, such as unassigned placeholders, add nothing
                // here.
                if (l_Resource != null)
                {
                    l_ResourceUniqueIdList.Add(l_Resource.Get(Rsc.Uid));
                }
            }
            return l_ResourceUniqueIdList;
        }
        /// <summary>
        /// For each successor of the task, finds the first link in p_TaskLinkCollection whose
        /// predecessor UID is this task and whose successor UID is that successor, and keeps its
        /// LinkType. Successors with no such link are skipped. Matching is by UID, not by object
        /// identity, and each successor scans the whole link collection.
        /// </summary>
        internal static List<TaskLinkType> GetTaskSuccTypeList(Aspose.Tasks.Task p_CurrentTask, TaskLinkCollection p_TaskLinkCollection)
        {
            var l_CombinedSuccessors = new List<TaskLinkType>();
            l_CombinedSuccessors.AddRange(p_CurrentTask.Successors.Cast<Aspose.Tasks.Task>().Select(succTask => new
            {
                succTask,
                tasklink = p_TaskLinkCollection.FirstOrDefault(
                    x => x.PredTask.Get(Aspose.Tasks.Tsk.Uid) == p_CurrentTask.Get(Aspose.Tasks.Tsk.Uid) &&
                             x.SuccTask.Get(Aspose.Tasks.Tsk.Uid) == succTask.Get(Aspose.Tasks.Tsk.Uid))
            }).Where(e => e.tasklink != null).Select(e => e.tasklink.LinkType));
            return l_CombinedSuccessors;
        }

        /// <summary>
        /// Builds the lag suffix for one link: an optional sign, the lag converted into the link's
        /// own LagFormat, a space, and the localised unit label. It is only called by the display
        /// builders when the lag is nonzero.
        /// </summary>
        internal static string FormatLagDisplay(object p_Context, Aspose.Tasks.Project p_Project, TaskLink p_TaskLink, TimeUnitLocalizationDelegate p_TimeUnitDelegate, ScheduleType p_ScheduleType)
        {
            var l_LinkLag = "";
            // Only positive lags get an explicit "+". A negative lag gets its minus from the
            // number's own text below.
            l_LinkLag += p_TaskLink.LinkLag > 0 ? "+" : "";
            // LinkLag is treated as tenths of a minute: it is divided by 10 and the result is
            // built as a minute-based project duration.
            Aspose.Tasks.Duration l_Duration = p_Project.GetDuration(p_TaskLink.LinkLag / 10, Aspose.Tasks.TimeUnitType.Minute);
            // Converting into LagFormat makes the number match the unit that the label below
            // names.
            l_Duration = l_Duration.Convert(p_TaskLink.LagFormat);
            // The double is appended with its default culture-dependent text, so it has no fixed
            // number of decimals, unlike the "n2" used by GetDurationFormat.
            l_LinkLag += l_Duration.ToDouble();
            // If LagFormat is Null or Undefined, the label is taken from the project's
            // DurationFormat by ConvertTimeUnitTypeToString.
            l_LinkLag += " " + ConvertTimeUnitTypeToString(p_Context, p_Project, p_TaskLink.LagFormat, p_TimeUnitDelegate, p_ScheduleType);
            return l_LinkLag;
        }
        /// <summary>
        /// Formats one predecessor reference: the predecessor's number, the localised link code,
        /// then the lag when there is one. For example, with delegates that return their input,
        /// predecessor 5 linked start-to-start with a positive lag reads "5SS+" followed by the
        /// lag.
        /// </summary>
        internal static string GetTaskPredDisplay(object p_Context, Aspose.Tasks.Project p_Project, TaskLink p_TaskLink, TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate, PredecessorLocalizationDelegate p_PredecessorLocalizationWrapperDelegate, ScheduleType p_ScheduleType, bool p_UseIndex)
        {
            var l_FormattedTaskPred = "";
            // p_UseIndex chooses the task's Id; otherwise its Uid is shown, and the two can differ
            // for the same task.
            if (p_UseIndex)
            {
                l_FormattedTaskPred += p_TaskLink.PredTask.Get(Aspose.Tasks.Tsk.Id).ToString();
            }
            else
            {
                l_FormattedTaskPred += p_TaskLink.PredTask.Get(Aspose.Tasks.Tsk.Uid).ToString();
            }
            // The include flag is "lag is nonzero", so a plain finish-to-start link without lag
            // hands an empty code to the delegate, while one with lag hands it "FS".
            l_FormattedTaskPred += p_PredecessorLocalizationWrapperDelegate(p_Context, Utility.InterpretLink(p_TaskLink.LinkType, p_TaskLink.LinkLag != 0));

            // Zero lag adds nothing, which is why FormatLagDisplay never sees a zero lag from
            // here.
            if (p_TaskLink.LinkLag != 0)
            {
                l_FormattedTaskPred += FormatLagDisplay(p_Context, p_Project, p_TaskLink, p_TimeUnitLocalizationDelegate, p_ScheduleType);
            }

            return l_FormattedTaskPred;
        }

        /// <summary>
        /// Mirror of GetTaskPredDisplay that reads the successor end of the link. It uses the same
        /// predecessor localisation delegate for the link code and the same lag formatting.
        /// </summary>
        internal static string GetTaskSuccDisplay(object p_Context, Aspose.Tasks.Project p_Project, TaskLink p_TaskLink, TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate, PredecessorLocalizationDelegate p_PredecessorLocalizationWrapperDelegate, ScheduleType p_ScheduleType, bool p_UseIndex)
        {
            var l_FormattedString = "";
            if (p_UseIndex)
            {
                // Id rather than Uid when p_UseIndex is set, exactly as on the predecessor side.
                l_FormattedString += p_TaskLink.SuccTask.Get(Aspose.Tasks.Tsk.Id).ToString();
            }
            else
            {
                l_FormattedString += p_TaskLink.SuccTask.Get(Aspose.Tasks.Tsk.Uid).ToString();
            }
            // Same rule as predecessors: finish-to-start is spelled out only when a lag follows
            // it.
            l_FormattedString += p_PredecessorLocalizationWrapperDelegate(p_Context, InterpretLink(p_TaskLink.LinkType, p_TaskLink.LinkLag != 0));

            if (p_TaskLink.LinkLag != 0)
            {
                l_FormattedString += FormatLagDisplay(p_Context, p_Project, p_TaskLink, p_TimeUnitLocalizationDelegate, p_ScheduleType);
            }

            return l_FormattedString;
        }

        /// <summary>
        /// Joins the display text of every predecessor link of p_CurrentTask with commas and no
        /// spaces, for example "3,5FS+2 d,7SS" when the delegates return their input. Order follows
        /// the task's Predecessors. A predecessor without a matching link in p_TaskLinkCollection
        /// is left out, and a task with none gives "".
        /// </summary>
        internal static string GetTaskPredDisplayList(object p_Context, Aspose.Tasks.Project p_Project, Aspose.Tasks.Task p_CurrentTask, TaskLinkCollection p_TaskLinkCollection, TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate, PredecessorLocalizationDelegate p_PredecessorLocalizationDelegate, ScheduleType p_ScheduleType, bool p_UseIndex)
        {
            var l_LinkCollection = "";
            var l_FirstDisplay = true;
            foreach (
                TaskLink l_TaskLink in p_CurrentTask.Predecessors.Cast<Aspose.Tasks.Task>().Select(predTask => new
                {
                    predTask,
                    tasklink = p_TaskLinkCollection.FirstOrDefault(
                        x => x.SuccTask.Get(Aspose.Tasks.Tsk.Uid) == p_CurrentTask.Get(Aspose.Tasks.Tsk.Uid) &&
                             x.PredTask.Get(Aspose.Tasks.Tsk.Uid) == predTask.Get(Aspose.Tasks.Tsk.Uid))
                }).Where(e => e.tasklink != null).Select(e => e.tasklink))
            {
                // The comma goes before every entry but the first, so the result never starts or
                // ends with a comma.
                if (!l_FirstDisplay)
                    l_LinkCollection += ",";
                l_FirstDisplay = false;
                l_LinkCollection += GetTaskPredDisplay(p_Context, p_Project, l_TaskLink, p_TimeUnitLocalizationDelegate, p_PredecessorLocalizationDelegate, p_ScheduleType, p_UseIndex);
            }
            return l_LinkCollection;
        }
        /// <summary>
        /// Mirror of GetTaskPredDisplayList over the task's Successors, matching links whose
        /// predecessor is this task, with the same comma joining and skipping.
        /// </summary>
        internal static string GetTaskSuccDisplayList(object p_Context, Aspose.Tasks.Project p_Project, Aspose.Tasks.Task p_CurrentTask, TaskLinkCollection p_TaskLinkCollection, TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate, PredecessorLocalizationDelegate p_PredecessorLocalizationDelegate, ScheduleType p_ScheduleType, bool p_UseIndex)
        {
            string l_LinkCollection = "";
            bool l_FirstDisplay = true;
            foreach (Aspose.Tasks.TaskLink l_TaskLink in p_CurrentTask.Successors.Cast<Aspose.Tasks.Task>().Select(succTask => new
            {
                succTask,
                tasklink = p_TaskLinkCollection.FirstOrDefault(
                    x => x.PredTask.Get(Aspose.Tasks.Tsk.Uid) == p_CurrentTask.Get(Aspose.Tasks.Tsk.Uid) &&
                             x.SuccTask.Get(Aspose.Tasks.Tsk.Uid) == succTask.Get(Aspose.Tasks.Tsk.Uid))
            }).Where(e => e.tasklink != null).Select(e => e.tasklink))
            {
                // Same separator rule as the predecessor list: the comma goes only between
                // entries.
                if (!l_FirstDisplay)
                    l_LinkCollection += ",";
                l_FirstDisplay = false;
                l_LinkCollection += GetTaskSuccDisplay(p_Context, p_Project, l_TaskLink, p_TimeUnitLocalizationDelegate, p_PredecessorLocalizationDelegate, p_ScheduleType, p_UseIndex);
            }
            return l_LinkCollection;
        }
        /// <summary>
        /// Returns the two-letter link code. FinishToStart is written only when
        /// p_IncludeFinishToStart is set, and any unrecognised link type also gives "".
        /// </summary>
        internal static string InterpretLink(TaskLinkType p_TaskLinkType, bool p_IncludeFinishToStart)
        {
            switch (p_TaskLinkType)
            {
                case TaskLinkType.FinishToStart:
                    if (p_IncludeFinishToStart)
                    {
                        return "FS";
                    }
                    else
                    {
                        return "";
                    }
                case TaskLinkType.StartToFinish:
                    return "SF";
                case TaskLinkType.FinishToFinish:
                    return "FF";
                case TaskLinkType.StartToStart:
                    return "SS";
            }
            return "";
        }

        /// <summary>
        /// Describes each predecessor link of the task as a RelationshipInfo. With p_ActiveOnly,
        /// only links from active predecessors count, and when there are none the search moves on
        /// to the predecessors' own predecessors.
        /// </summary>
        internal static List<RelationshipInfo> GetPredecessorInfoList(Aspose.Tasks.Task p_CurrentTask, TaskLinkCollection p_TaskLinkCollection, bool p_ActiveOnly = false)
        {
            List<RelationshipInfo> l_PredecessorAndRelationshipInfoList = new List<RelationshipInfo>();
            // Grab actual links that meet criteria
            var l_TaskLinkList = new List<TaskLink>();
            // The link's predecessor must have IsActive set, because .Value is read for every link
            // scanned until a match is found; an unset flag throws InvalidOperationException.
            if (p_ActiveOnly)
            {
                l_TaskLinkList.AddRange(p_CurrentTask.Predecessors.Cast<Aspose.Tasks.Task>().Select(
                        predTask => new
                    {
                        predTask,
                        tasklink = p_TaskLinkCollection.FirstOrDefault(
                            x =>
                                x.PredTask.Get(Tsk.IsActive).Value &&
                                x.SuccTask.Get(Aspose.Tasks.Tsk.Uid) ==
                                p_CurrentTask.Get(Aspose.Tasks.Tsk.Uid) &&
                                x.PredTask.Get(Aspose.Tasks.Tsk.Uid) == predTask.Get(Aspose.Tasks.Tsk.Uid))
                    }).Where(e => e.tasklink != null).Select(e => e.tasklink));
                // When the collection holds links but none reach this task from an active
                // predecessor, each predecessor is processed in turn. The infos that come back
                // therefore describe those farther links, with their own lag and type, not the
                // link into this task. An empty link collection skips this and returns an empty
                // list.
                if (p_TaskLinkCollection.Count > 0 && l_TaskLinkList.Count == 0)
                {
                    foreach (Aspose.Tasks.Task l_PredTask in p_CurrentTask.Predecessors)
                    {
                        l_PredecessorAndRelationshipInfoList.AddRange(GetPredecessorInfoList(l_PredTask, p_TaskLinkCollection, p_ActiveOnly));
                    }
                }
                else
                {
                    // At least one active predecessor was found here, so only those links are
                    // reported and inactive siblings are not expanded.
                    foreach (TaskLink l_TaskLink in l_TaskLinkList)
                    {
                        // The predecessor's UID is recorded with the raw LinkLag, which is not
                        // divided by 10 here, so callers must apply the same tenths-of-a-minute
                        // scale as FormatLagDisplay if they show it.
                        l_PredecessorAndRelationshipInfoList.Add(new RelationshipInfo()
                        {
                            LagFormat = l_TaskLink.LagFormat,
                            UniqueID = l_TaskLink.PredTask.Get(Tsk.Uid),
                            Lag = l_TaskLink.LinkLag,
                            LinkType = l_TaskLink.LinkType
                        });
                    }
                }
            }
            else
            {
                // Without the active filter, every predecessor that has a matching link is
                // reported, in Predecessors order, with no recursion.
                l_TaskLinkList.AddRange(p_CurrentTask.Predecessors.Cast<Aspose.Tasks.Task>().Select(
                        predTask => new {
                        predTask,
                        tasklink = p_TaskLinkCollection.FirstOrDefault(
                            x =>
                                x.SuccTask.Get(Aspose.Tasks.Tsk.Uid) ==
                                p_CurrentTask.Get(Aspose.Tasks.Tsk.Uid) &&
                                x.PredTask.Get(Aspose.Tasks.Tsk.Uid) == predTask.Get(Aspose.Tasks.Tsk.Uid))
                    }).Where(e => e.tasklink != null).Select(e => e.tasklink));
                // One RelationshipInfo per matched link, built with the same fields as in the
                // active branch.
                foreach (TaskLink l_TaskLink in l_TaskLinkList)
                {
                    l_PredecessorAndRelationshipInfoList.Add(new RelationshipInfo()
                    {
                        LagFormat = l_TaskLink.LagFormat,
                        UniqueID = l_TaskLink.PredTask.Get(Tsk.Uid),
                        Lag = l_TaskLink.LinkLag,
                        LinkType = l_TaskLink.LinkType
                    });
                }
            }
            return l_PredecessorAndRelationshipInfoList;
        }
        /// <summary>
        /// Successor counterpart of GetPredecessorInfoList: UniqueID holds the successor's UID, and
        /// the active filter and recursion apply to successors instead of predecessors.
        /// </summary>
        internal static List<RelationshipInfo> GetSuccessorInfoList(Aspose.Tasks.Task p_CurrentTask, TaskLinkCollection p_TaskLinkCollection, bool p_ActiveOnly = false)
        {
            List<RelationshipInfo> l_PredecessorAndRelationshipInfoList = new List<RelationshipInfo>();
            // Grab actual links that meet criteria
            var l_TaskLinkList = new List<TaskLink>();
            if (p_ActiveOnly)
            {
                // A link is kept only when its successor task is active and its two UIDs match
                // this task and the successor being examined; IsActive must have a value on each
                // successor scanned.
                l_TaskLinkList.AddRange(p_CurrentTask.Successors.Cast<Aspose.Tasks.Task>().Select(
                        succTask => new {
                        succTask,
                        tasklink = p_TaskLinkCollection.FirstOrDefault(
                            x =>
                                x.SuccTask.Get(Tsk.IsActive).Value &&
                                x.SuccTask.Get(Tsk.IsActive).Value &&
                                x.PredTask.Get(Aspose.Tasks.Tsk.Uid) ==
                                p_CurrentTask.Get(Aspose.Tasks.Tsk.Uid) &&
                                x.SuccTask.Get(Aspose.Tasks.Tsk.Uid) == succTask.Get(Aspose.Tasks.Tsk.Uid))
                    }).Where(e => e.tasklink != null).Select(e => e.tasklink));

                // Same fallback as on the predecessor side: with no active successor link here,
                // each successor's own successors are searched, and their links are reported
                // instead.
                if (p_TaskLinkCollection.Count > 0 && l_TaskLinkList.Count == 0)
                {
                    foreach (Aspose.Tasks.Task l_SuccTask in p_CurrentTask.Successors)
                    {
                        l_PredecessorAndRelationshipInfoList.AddRange(GetSuccessorInfoList(l_SuccTask, p_TaskLinkCollection, p_ActiveOnly));
                    }
                }
                else
                {
                    // Active successors were found, so their links are reported directly and not
                    // expanded further.
                    foreach (TaskLink l_TaskLink in l_TaskLinkList)
                    {
                        l_PredecessorAndRelationshipInfoList.Add(new RelationshipInfo()
                        {
                            LagFormat = l_TaskLink.LagFormat,
                            UniqueID = l_TaskLink.SuccTask.Get(Tsk.Uid),
                            Lag = l_TaskLink.LinkLag,
                            LinkType = l_TaskLink.LinkType
                        });
                    }
                }
            }
            else
            {
                // Unfiltered: every successor with a matching link is reported once, in Successors
                // order.
                l_TaskLinkList.AddRange(p_CurrentTask.Successors.Cast<Aspose.Tasks.Task>().Select(
                        succTask => new
                    {
                        succTask,
                        tasklink = p_TaskLinkCollection.FirstOrDefault(
                            x =>
                                x.PredTask.Get(Aspose.Tasks.Tsk.Uid) ==
                                p_CurrentTask.Get(Aspose.Tasks.Tsk.Uid) &&
                                x.SuccTask.Get(Aspose.Tasks.Tsk.Uid) == succTask.Get(Aspose.Tasks.Tsk.Uid))
                    }).Where(e => e.tasklink != null).Select(e => e.tasklink));

                foreach (TaskLink l_TaskLink in l_TaskLinkList)
                {
                    l_PredecessorAndRelationshipInfoList.Add(new RelationshipInfo()
                    {
                        LagFormat = l_TaskLink.LagFormat,
                        UniqueID = l_TaskLink.SuccTask.Get(Tsk.Uid),
                        Lag = l_TaskLink.LinkLag,
                        LinkType = l_TaskLink.LinkType
                    });
                }
            }
            return l_PredecessorAndRelationshipInfoList;
        }
        /// <summary>
        /// Because &amp;&amp; binds tighter than ||, the test is (delay &gt; 0 and percent complete
        /// is used and the task is at 0%) or percent complete is not used. Without percent complete
        /// the answer is always true. With it, a delay of 3 on a task at 0% gives true, while the
        /// same delay at 40%, or a delay of 0 at 0%, gives false.
        /// </summary>
        internal static bool ShouldDelayAffectStartDate(bool p_UsePercentComplete, double p_SimulatedDelay, int p_PercentComplete)
        {
            if (p_SimulatedDelay > 0 && p_UsePercentComplete && p_PercentComplete == 0 ||
                    (!p_UsePercentComplete))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Retrieve available custom fields
        /// </summary>
        /// <returns>The available custom fields</returns>
        internal static AvailableCustomFields GetAvailableFields(Aspose.Tasks.Project p_Project)
        {
            // Starts empty; a field only gets in when the project actually defines it.
            AvailableCustomFields l_CustomFields;

            // Enum.GetNames returns the names ordered by underlying value, so the result follows
            // that order and not the order of the project's definitions.
            var l_CustomFieldList = Enum.GetNames(typeof(CustomFieldNames));

            l_CustomFields = new AvailableCustomFields();

            foreach (string l_Name in l_CustomFieldList)
            {
                // The match is exact and case-sensitive on FieldName, and if the project defines a
                // field twice, only the first definition is used.
                Aspose.Tasks.ExtendedAttributeDefinition l_Extended =
                   p_Project.ExtendedAttributes.FirstOrDefault(x => x.FieldName == l_Name.ToString());
                if (l_Extended != null)
                {
                    // A null Alias falls back to the field name. Enum.Parse cannot fail here
                    // because l_Name came from Enum.GetNames on the same enum.
                    l_CustomFields.CustomFields.Add(new CustomField()
                    {
                        FieldName = l_Extended.FieldName,
                        Alias = l_Extended.Alias ?? l_Extended.FieldName,
                        CustomFieldName = (CustomFieldNames)Enum.Parse(typeof(CustomFieldNames), l_Name)
                    });
                }
            }

            return l_CustomFields;
        }

        /// <summary>
        /// Copies the task's custom field values into the TaskNodeList entry at p_Index, which must
        /// already exist. Duration fields also get a unit label built with the same context,
        /// delegate and schedule type as the rest of the display code.
        /// </summary>
        internal static void RetrieveCustomFieldData(int p_Index, Aspose.Tasks.Task p_Task, ref TaskNodeList p_TaskNodeList, Aspose.Tasks.Project p_Project, ScheduleType p_ScheduleType, object p_Context, TimeUnitLocalizationDelegate p_TimeUnitLocalizationDelegate)
        {
            // The negated chain of inequalities keeps an attribute only when its definition's
            // FieldId equals one of the listed ids, compared as decimal strings. Attributes with
            // any other id never reach the switch, and AttributeDefinition must be non-null for
            // every attribute tested.
            IEnumerable<Aspose.Tasks.ExtendedAttribute> l_ExtendedAttributeList =
                             p_Task.ExtendedAttributes.Where(
                                 data => !(
                                 data.AttributeDefinition.FieldId != 188743786.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743787.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743788.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743938.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743939.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743940.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743941.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743942.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743943.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743944.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743945.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743946.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743947.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743948.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743949.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743950.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743951.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743952.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743953.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743954.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743783.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743784.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743785.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743955.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743956.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743957.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743958.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743959.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743960.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743961.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743733.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743736.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743739.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743742.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743745.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743963.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743965.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743967.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743969.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743971.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743752.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743753.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743754.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743755.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743756.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743757.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743758.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743759.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743760.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743761.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743972.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743973.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743974.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743975.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743976.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743977.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743978.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743979.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743980.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743981.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743767.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743768.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743769.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743770.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743771.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743982.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743983.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743984.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743985.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743986.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743987.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743988.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743989.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743990.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743991.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743992.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743993.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743994.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743995.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743996.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743732.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743735.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743738.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743741.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743744.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743962.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743964.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743966.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743968.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743970.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743731.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743734.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743737.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743740.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743743.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743746.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743747.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743748.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743749.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743750.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743997.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743998.ToString() &&
                                 data.AttributeDefinition.FieldId != 188743999.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744000.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744001.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744002.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744003.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744004.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744005.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744006.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744007.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744008.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744009.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744010.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744011.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744012.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744013.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744014.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744015.ToString() &&
                                 data.AttributeDefinition.FieldId != 188744016.ToString()));
            // Attributes are handled in the task's order, so if two of them carry the same field
            // name, the later value overwrites the earlier one.
            foreach (Aspose.Tasks.ExtendedAttribute l_ExtendedAttribute in l_ExtendedAttributeList)
            {
                if (l_ExtendedAttribute != null)
                {
                    // Dispatch is on FieldName, not on the FieldId used in the filter. A name that
                    // matches no case below is ignored without error, and the comparison is
                    // case-sensitive.
                    switch (l_ExtendedAttribute.AttributeDefinition.FieldName)
                    {
                        // Cost1 to Cost10 take NumericValue, the same source the Number fields use
                        // further down.
                        case "Cost1":
                            p_TaskNodeList.GetByIndex(p_Index).Cost1 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Cost2":
                            p_TaskNodeList.GetByIndex(p_Index).Cost2 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Cost3":
                            p_TaskNodeList.GetByIndex(p_Index).Cost3 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Cost4":
                            p_TaskNodeList.GetByIndex(p_Index).Cost4 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Cost5":
                            p_TaskNodeList.GetByIndex(p_Index).Cost5 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Cost6":
                            p_TaskNodeList.GetByIndex(p_Index).Cost6 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Cost7":
                            p_TaskNodeList.GetByIndex(p_Index).Cost7 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Cost8":
                            p_TaskNodeList.GetByIndex(p_Index).Cost8 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Cost9":
                            p_TaskNodeList.GetByIndex(p_Index).Cost9 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Cost10":
                            p_TaskNodeList.GetByIndex(p_Index).Cost10 = l_ExtendedAttribute.NumericValue;
                            break;
                        // Date1 to Date10 take DateValue unchanged.
                        case "Date1":
                            p_TaskNodeList.GetByIndex(p_Index).Date1 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Date2":
                            p_TaskNodeList.GetByIndex(p_Index).Date2 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Date3":
                            p_TaskNodeList.GetByIndex(p_Index).Date3 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Date4":
                            p_TaskNodeList.GetByIndex(p_Index).Date4 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Date5":
                            p_TaskNodeList.GetByIndex(p_Index).Date5 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Date6":
                            p_TaskNodeList.GetByIndex(p_Index).Date6 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Date7":
                            p_TaskNodeList.GetByIndex(p_Index).Date7 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Date8":
                            p_TaskNodeList.GetByIndex(p_Index).Date8 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Date9":
                            p_TaskNodeList.GetByIndex(p_Index).Date9 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Date10":
                            p_TaskNodeList.GetByIndex(p_Index).Date10= l_ExtendedAttribute.DateValue;
                            break;
                        // Duration1 to Duration10 first store the duration and then derive its
                        // label from that stored value's TimeUnit. The assignment must therefore
                        // come first, or the label would be built from whatever the node held
                        // before.
                        case "Duration1":
                            p_TaskNodeList.GetByIndex(p_Index).DurationInternal1 = l_ExtendedAttribute.DurationValue;
                            // A Null or Undefined unit on the stored duration falls back to the
                            // project's DurationFormat inside ConvertTimeUnitTypeToString, and a
                            // percent unit gives "%".
                            p_TaskNodeList.GetByIndex(p_Index).DurationUnit1 = ConvertTimeUnitTypeToString(p_Context, p_Project, p_TaskNodeList.GetByIndex(p_Index).DurationInternal1.TimeUnit, p_TimeUnitLocalizationDelegate, p_ScheduleType);
                            break;
                        case "Duration2":
                            // Same two-step store-then-label pattern as Duration1, repeated for
                            // each of the ten duration fields.
                            p_TaskNodeList.GetByIndex(p_Index).DurationInternal2 = l_ExtendedAttribute.DurationValue;
                            p_TaskNodeList.GetByIndex(p_Index).DurationUnit2 = ConvertTimeUnitTypeToString(p_Context, p_Project, p_TaskNodeList.GetByIndex(p_Index).DurationInternal2.TimeUnit, p_TimeUnitLocalizationDelegate, p_ScheduleType);
                            break;
                        case "Duration3":
                            p_TaskNodeList.GetByIndex(p_Index).DurationInternal3 = l_ExtendedAttribute.DurationValue;
                            p_TaskNodeList.GetByIndex(p_Index).DurationUnit3 = ConvertTimeUnitTypeToString(p_Context, p_Project, p_TaskNodeList.GetByIndex(p_Index).DurationInternal3.TimeUnit, p_TimeUnitLocalizationDelegate, p_ScheduleType);
                            break;
                        case "Duration4":
                            p_TaskNodeList.GetByIndex(p_Index).DurationInternal4 = l_ExtendedAttribute.DurationValue;
                            p_TaskNodeList.GetByIndex(p_Index).DurationUnit4 = ConvertTimeUnitTypeToString(p_Context, p_Project, p_TaskNodeList.GetByIndex(p_Index).DurationInternal4.TimeUnit, p_TimeUnitLocalizationDelegate, p_ScheduleType);
                            break;
                        case "Duration5":
                            p_TaskNodeList.GetByIndex(p_Index).DurationInternal5 = l_ExtendedAttribute.DurationValue;
                            p_TaskNodeList.GetByIndex(p_Index).DurationUnit5 = ConvertTimeUnitTypeToString(p_Context, p_Project, p_TaskNodeList.GetByIndex(p_Index).DurationInternal5.TimeUnit, p_TimeUnitLocalizationDelegate, p_ScheduleType);
                            break;
                        case "Duration6":
                            p_TaskNodeList.GetByIndex(p_Index).DurationInternal6 = l_ExtendedAttribute.DurationValue;
                            p_TaskNodeList.GetByIndex(p_Index).DurationUnit6 = ConvertTimeUnitTypeToString(p_Context, p_Project, p_TaskNodeList.GetByIndex(p_Index).DurationInternal6.TimeUnit, p_TimeUnitLocalizationDelegate, p_ScheduleType);
                            break;
                        case "Duration7":
                            p_TaskNodeList.GetByIndex(p_Index).DurationInternal7 = l_ExtendedAttribute.DurationValue;
                            p_TaskNodeList.GetByIndex(p_Index).DurationUnit7 = ConvertTimeUnitTypeToString(p_Context, p_Project, p_TaskNodeList.GetByIndex(p_Index).DurationInternal7.TimeUnit, p_TimeUnitLocalizationDelegate, p_ScheduleType);
                            break;
                        case "Duration8":
                            p_TaskNodeList.GetByIndex(p_Index).DurationInternal8 = l_ExtendedAttribute.DurationValue;
                            p_TaskNodeList.GetByIndex(p_Index).DurationUnit8 = ConvertTimeUnitTypeToString(p_Context, p_Project, p_TaskNodeList.GetByIndex(p_Index).DurationInternal8.TimeUnit, p_TimeUnitLocalizationDelegate, p_ScheduleType);
                            break;
                        case "Duration9":
                            p_TaskNodeList.GetByIndex(p_Index).DurationInternal9 = l_ExtendedAttribute.DurationValue;
                            p_TaskNodeList.GetByIndex(p_Index).DurationUnit9= ConvertTimeUnitTypeToString(p_Context, p_Project, p_TaskNodeList.GetByIndex(p_Index).DurationInternal9.TimeUnit, p_TimeUnitLocalizationDelegate, p_ScheduleType);
                            break;
                        case "Duration10":
                            p_TaskNodeList.GetByIndex(p_Index).DurationInternal10 = l_ExtendedAttribute.DurationValue;
                            p_TaskNodeList.GetByIndex(p_Index).DurationUnit10 = ConvertTimeUnitTypeToString(p_Context, p_Project, p_TaskNodeList.GetByIndex(p_Index).DurationInternal10.TimeUnit, p_TimeUnitLocalizationDelegate, p_ScheduleType);
                            break;
                        // Finish1 to Finish10 fill the FinishDate properties, not the Date ones,
                        // so the two sets stay separate even though both read DateValue.
                        case "Finish1":
                            p_TaskNodeList.GetByIndex(p_Index).FinishDate1 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Finish2":
                            p_TaskNodeList.GetByIndex(p_Index).FinishDate2 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Finish3":
                            p_TaskNodeList.GetByIndex(p_Index).FinishDate3 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Finish4":
                            p_TaskNodeList.GetByIndex(p_Index).FinishDate4 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Finish5":
                            p_TaskNodeList.GetByIndex(p_Index).FinishDate5 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Finish6":
                            p_TaskNodeList.GetByIndex(p_Index).FinishDate6 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Finish7":
                            p_TaskNodeList.GetByIndex(p_Index).FinishDate7 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Finish8":
                            p_TaskNodeList.GetByIndex(p_Index).FinishDate8 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Finish9":
                            p_TaskNodeList.GetByIndex(p_Index).FinishDate9 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Finish10":
                            p_TaskNodeList.GetByIndex(p_Index).FinishDate10 = l_ExtendedAttribute.DateValue;
                            break;
                        // Flag1 to Flag20 take FlagValue.
                        case "Flag1":
                            p_TaskNodeList.GetByIndex(p_Index).Flag1 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag2":
                            p_TaskNodeList.GetByIndex(p_Index).Flag2 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag3":
                            p_TaskNodeList.GetByIndex(p_Index).Flag3 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag4":
                            p_TaskNodeList.GetByIndex(p_Index).Flag4 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag5":
                            p_TaskNodeList.GetByIndex(p_Index).Flag5 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag6":
                            p_TaskNodeList.GetByIndex(p_Index).Flag6 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag7":
                            p_TaskNodeList.GetByIndex(p_Index).Flag7 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag8":
                            p_TaskNodeList.GetByIndex(p_Index).Flag8 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag9":
                            p_TaskNodeList.GetByIndex(p_Index).Flag9 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag10":
                            p_TaskNodeList.GetByIndex(p_Index).Flag10 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag11":
                            p_TaskNodeList.GetByIndex(p_Index).Flag11 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag12":
                            p_TaskNodeList.GetByIndex(p_Index).Flag12 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag13":
                            p_TaskNodeList.GetByIndex(p_Index).Flag13 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag14":
                            p_TaskNodeList.GetByIndex(p_Index).Flag14 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag15":
                            p_TaskNodeList.GetByIndex(p_Index).Flag15 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag16":
                            p_TaskNodeList.GetByIndex(p_Index).Flag16 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag17":
                            p_TaskNodeList.GetByIndex(p_Index).Flag17 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag18":
                            p_TaskNodeList.GetByIndex(p_Index).Flag18 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag19":
                            p_TaskNodeList.GetByIndex(p_Index).Flag19 = l_ExtendedAttribute.FlagValue;
                            break;
                        case "Flag20":
                            p_TaskNodeList.GetByIndex(p_Index).Flag20 = l_ExtendedAttribute.FlagValue;
                            break;
                        // Number1 to Number20 take NumericValue as it is stored.
                        case "Number1":
                            p_TaskNodeList.GetByIndex(p_Index).Number1 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number2":
                            p_TaskNodeList.GetByIndex(p_Index).Number2 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number3":
                            p_TaskNodeList.GetByIndex(p_Index).Number3 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number4":
                            p_TaskNodeList.GetByIndex(p_Index).Number4 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number5":
                            p_TaskNodeList.GetByIndex(p_Index).Number5 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number6":
                            p_TaskNodeList.GetByIndex(p_Index).Number6 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number7":
                            p_TaskNodeList.GetByIndex(p_Index).Number7 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number8":
                            p_TaskNodeList.GetByIndex(p_Index).Number8 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number9":
                            p_TaskNodeList.GetByIndex(p_Index).Number9 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number10":
                            p_TaskNodeList.GetByIndex(p_Index).Number10 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number11":
                            p_TaskNodeList.GetByIndex(p_Index).Number11 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number12":
                            p_TaskNodeList.GetByIndex(p_Index).Number12 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number13":
                            p_TaskNodeList.GetByIndex(p_Index).Number13 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number14":
                            p_TaskNodeList.GetByIndex(p_Index).Number14 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number15":
                            p_TaskNodeList.GetByIndex(p_Index).Number15 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number16":
                            p_TaskNodeList.GetByIndex(p_Index).Number16 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number17":
                            p_TaskNodeList.GetByIndex(p_Index).Number17 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number18":
                            p_TaskNodeList.GetByIndex(p_Index).Number18 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number19":
                            p_TaskNodeList.GetByIndex(p_Index).Number19 = l_ExtendedAttribute.NumericValue;
                            break;
                        case "Number20":
                            p_TaskNodeList.GetByIndex(p_Index).Number20 = l_ExtendedAttribute.NumericValue;
                            break;
                        // Start1 to Start10 fill the StartDate properties from DateValue, matching
                        // the Finish group.
                        case "Start1":
                            p_TaskNodeList.GetByIndex(p_Index).StartDate1 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Start2":
                            p_TaskNodeList.GetByIndex(p_Index).StartDate2 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Start3":
                            p_TaskNodeList.GetByIndex(p_Index).StartDate3 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Start4":
                            p_TaskNodeList.GetByIndex(p_Index).StartDate4 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Start5":
                            p_TaskNodeList.GetByIndex(p_Index).StartDate5 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Start6":
                            p_TaskNodeList.GetByIndex(p_Index).StartDate6 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Start7":
                            p_TaskNodeList.GetByIndex(p_Index).StartDate7 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Start8":
                            p_TaskNodeList.GetByIndex(p_Index).StartDate8 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Start9":
                            p_TaskNodeList.GetByIndex(p_Index).StartDate9 = l_ExtendedAttribute.DateValue;
                            break;
                        case "Start10":
                            p_TaskNodeList.GetByIndex(p_Index).StartDate10 = l_ExtendedAttribute.DateValue;
                            break;
                        // Text1 to Text30 take TextValue as stored.
                        case "Text1":
                            p_TaskNodeList.GetByIndex(p_Index).Text1 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text2":
                            p_TaskNodeList.GetByIndex(p_Index).Text2 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text3":
                            p_TaskNodeList.GetByIndex(p_Index).Text3 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text4":
                            p_TaskNodeList.GetByIndex(p_Index).Text4 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text5":
                            p_TaskNodeList.GetByIndex(p_Index).Text5 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text6":
                            p_TaskNodeList.GetByIndex(p_Index).Text6 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text7":
                            p_TaskNodeList.GetByIndex(p_Index).Text7 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text8":
                            p_TaskNodeList.GetByIndex(p_Index).Text8 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text9":
                            p_TaskNodeList.GetByIndex(p_Index).Text9 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text10":
                            p_TaskNodeList.GetByIndex(p_Index).Text10 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text11":
                            p_TaskNodeList.GetByIndex(p_Index).Text11 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text12":
                            p_TaskNodeList.GetByIndex(p_Index).Text12 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text13":
                            p_TaskNodeList.GetByIndex(p_Index).Text13 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text14":
                            p_TaskNodeList.GetByIndex(p_Index).Text14 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text15":
                            p_TaskNodeList.GetByIndex(p_Index).Text15 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text16":
                            p_TaskNodeList.GetByIndex(p_Index).Text16 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text17":
                            p_TaskNodeList.GetByIndex(p_Index).Text17 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text18":
                            p_TaskNodeList.GetByIndex(p_Index).Text18 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text19":
                            p_TaskNodeList.GetByIndex(p_Index).Text19 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text20":
                            p_TaskNodeList.GetByIndex(p_Index).Text20 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text21":
                            p_TaskNodeList.GetByIndex(p_Index).Text21 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text22":
                            p_TaskNodeList.GetByIndex(p_Index).Text22 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text23":
                            p_TaskNodeList.GetByIndex(p_Index).Text23 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text24":
                            p_TaskNodeList.GetByIndex(p_Index).Text24 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text25":
                            p_TaskNodeList.GetByIndex(p_Index).Text25 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text26":
                            p_TaskNodeList.GetByIndex(p_Index).Text26 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text27":
                            p_TaskNodeList.GetByIndex(p_Index).Text27 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text28":
                            p_TaskNodeList.GetByIndex(p_Index).Text28 = l_ExtendedAttribute.TextValue;
                            break;
                        case "Text29":
                            p_TaskNodeList.GetByIndex(p_Index).Text29 = l_ExtendedAttribute.TextValue;
                            break;
                        // Text30 is the last case; there is no default branch, so any other field
                        // name passes through without touching the node.
                        case "Text30":
                            p_TaskNodeList.GetByIndex(p_Index).Text30 = l_ExtendedAttribute.TextValue;
                            break;
                    }
                }
            }
        }
    }
}
