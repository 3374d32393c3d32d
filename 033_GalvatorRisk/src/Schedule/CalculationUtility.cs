/*
 * Schedules the tasks of an Aspose.Tasks project over their working calendars for a simulation
 * run. A forward pass and a backward pass set early and late dates, and from these come total
 * slack and critical flags. Predecessor- and successor-driven rescheduling (NavigateTaskTree,
 * ProcessAsLateAsPossibleTasks, ApplyTaskConstraint) recomputes start and finish dates from
 * simulated durations, delays and constraints; summary methods roll child dates and costs up the
 * hierarchy, and task costs are computed in parallel. All date arithmetic goes through
 * CalculateCalendarDate and the boundary helpers, which move a date by working time and shift it
 * between the close of one working period and the opening of the next. State lives in TaskNode
 * fields, each pass skips nodes whose evaluated flag is set, and DateTime.MinValue marks an unset
 * date throughout.
 */
using Aspose.Tasks;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;

namespace Galvator.Risk.Schedule
{
    /// <summary>
    /// Holds no state of its own beyond one constant; every method reads and writes TaskNode fields
    /// through the TaskNodeList it is given and looks calendars up by UID on the Project. Apart
    /// from DependencyEvaluated, which ProcessAsLateAsPossibleTasks clears on successors, the
    /// per-node evaluated flags are only ever set to true here, so a node computed once keeps its
    /// values until those flags are reset.
    /// </summary>
    internal static class CalculationUtility
    {
        /// <summary>
        /// Caps how many successor hops one round of BackwardPass or ResetTaskSuccessor may take
        /// from a starting task. Without it a successor cycle such as A→B→A would bounce between
        /// the two forever; after 100 calls the outer loop moves on to the next task, and the tasks
        /// in the cycle stay unevaluated for that round.
        /// </summary>
        private const int MAX_RECURSION_COUNT = 100;

        #region Main process for critical path calculation
        //Function to perform the forward pass on a task list and calculate the start date so that the activity 
        //can begin as soon as its predecessor has been completed.
        internal static void CriticalPath_ForwardPass(
            Project p_Project, List<int> p_UniqueIDList, ref TaskNodeList p_TaskNodeList,
            DateTime p_ProjectStartDate, bool p_UsePercentComplete)
        {
            // Tasks are taken in list order, and an ALAP task reads its predecessors' EarlyFinish
            // as it stands, so the list must put predecessors first; a predecessor not yet visited
            // contributes whatever EarlyFinish it already holds.
            foreach (int taskUniqueId in p_UniqueIDList)
            {
                // CriticalPredEvaluated makes the pass skip a task already done, so running it
                // again over an overlapping list changes nothing until the flag is cleared.
                if (!p_TaskNodeList.GetByKey(taskUniqueId).CriticalPredEvaluated)
                {
                    // Only As Late As Possible tasks get early dates calculated here; every other
                    // constraint type takes its current scheduled StartDate and FinishDate as its
                    // early dates in the else branch.
                    if (p_TaskNodeList.GetByKey(taskUniqueId).ConstraintType == ConstraintType.AsLateAsPossible)
                    {
                        // An ALAP task already under way keeps its scheduled start as its early
                        // start when percent complete is honoured.
                        if (p_TaskNodeList.GetByKey(taskUniqueId).PercentComplete > 0
                            && p_UsePercentComplete)
                        {
                            p_TaskNodeList.GetByKey(taskUniqueId).EarlyStart
                                = p_TaskNodeList.GetByKey(taskUniqueId).StartDate;
                        }
                        else
                        {
                            // With no active predecessors the task may start as early as the
                            // project start.
                            if (p_TaskNodeList.GetByKey(taskUniqueId).ActivePredecessorUidList.Count == 0)
                            {
                                p_TaskNodeList.GetByKey(taskUniqueId).EarlyStart = p_ProjectStartDate;
                            }
                            else if (p_TaskNodeList.GetByKey(taskUniqueId).ActivePredecessorUidList.Count > 0)
                            {
                                int count = 0;
                                // Early start is the latest EarlyFinish among the active
                                // predecessors, e.g. predecessors finishing Mon 17:00 and Tue
                                // 12:00 give Tue 12:00. MinValue is the seed, so if every
                                // predecessor still holds MinValue the early start stays MinValue
                                // and CalculateCalendarDate passes it through as the early finish
                                // too.
                                DateTime maxFinish = DateTime.MinValue;
                                foreach (int taskUid
                                    in p_TaskNodeList.GetByKey(taskUniqueId).ActivePredecessorUidList)
                                {
                                    if (p_TaskNodeList.GetByKey(taskUid).EarlyFinish > maxFinish)
                                    {
                                        maxFinish = p_TaskNodeList.GetByKey(taskUid).EarlyFinish;
                                    }
                                    count += 1;
                                }
                                p_TaskNodeList.GetByKey(taskUniqueId).EarlyStart = maxFinish;
                            }
                        }
                        // Early finish is the early start plus the task's Duration, worked forward
                        // on the task's own calendar; SimulatedDuration is not used in this pass.
                        p_TaskNodeList.GetByKey(taskUniqueId).EarlyFinish
                            = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(taskUniqueId).EarlyStart,
                                p_TaskNodeList.GetByKey(taskUniqueId).CalendarUid,
                                p_TaskNodeList.GetByKey(taskUniqueId).Duration,
                                p_TaskNodeList.GetByKey(taskUniqueId).DurationTimeUnitType,
                                CalendarDateCalcType.Finish);
                    }
                    else
                    {
                        p_TaskNodeList.GetByKey(taskUniqueId).EarlyFinish
                            = p_TaskNodeList.GetByKey(taskUniqueId).FinishDate;
                        p_TaskNodeList.GetByKey(taskUniqueId).EarlyStart
                            = p_TaskNodeList.GetByKey(taskUniqueId).StartDate;
                    }
                    // Set on both branches, so each task is handled once per pass whether its
                    // dates were calculated or copied.
                    p_TaskNodeList.GetByKey(taskUniqueId).CriticalPredEvaluated = true;
                }
            }
        }
        #endregion

        #region Main method to calculate calendar date
        //Function to calculate and return the calendar date after the specified duration is added to the specified
        //date.
        internal static DateTime CalculateCalendarDate(Project p_Project, DateTime p_InDate, int p_CalendarUid,
            double p_DurationDouble, TimeUnitType p_TimeUnitType, CalendarDateCalcType p_CalendarDateCalcType)
        {
            DateTime calendarDate;

            // DateTime.MinValue marks an unset date and is returned without touching the calendar,
            // so unset inputs stay unset through chains of calls.
            if (p_InDate == DateTime.MinValue) { calendarDate = p_InDate; }
            else
            {
                // The duration is rounded to two decimals with halves away from zero (7.125
                // becomes 7.13, where banker's rounding would give 7.12) before
                // Project.GetDuration turns it into a Duration in the given unit.
                Duration duration =
                    p_Project.GetDuration(Math.Round(p_DurationDouble, 2, MidpointRounding.AwayFromZero),
                        p_TimeUnitType);

                // Start treats p_InDate as a finish and works backward through the calendar's
                // working time to the matching start; Finish treats it as a start and works
                // forward. Either result is passed to Utility.DateTimeRoundUp with a one-minute
                // step.
                switch (p_CalendarDateCalcType)
                {
                    case CalendarDateCalcType.Start:
                        calendarDate = Utility.DateTimeRoundUp(p_Project.Calendars.GetByUid(p_CalendarUid)
                            .GetStartDateFromFinishAndDuration(p_InDate, duration), TimeSpan.FromMinutes(1));
                        break;
                    case CalendarDateCalcType.Finish:
                        calendarDate = Utility.DateTimeRoundUp(p_Project.Calendars.GetByUid(p_CalendarUid)
                            .GetFinishDateByStartAndWork(p_InDate, duration), TimeSpan.FromMinutes(1));
                        break;
                    default:
                        // Any other enum value is rejected instead of yielding an unset date.
                        throw new ArgumentOutOfRangeException("CalendarDateCalcType");
                }
            }
            return calendarDate;
        }
        #endregion

        #region Miscellaneous methods
        //Function to get previous finish date before the specified input date and within the specified calendar
        internal static DateTime GetPreviousFinishDate(Project p_Project, DateTime p_InDate, int p_CalendarUid)
        {
            // Working periods of the calendar day of p_InDate, in collection order; the gap search
            // below compares neighbouring entries, so it reads them as being in time order.
            WorkingTimeCollection workingTimes = p_Project.Calendars.GetByUid(p_CalendarUid).GetWorkingTimes(p_InDate);
            // Before the first working period of the day, or on a day with no working periods,
            // the answer is the end of the previous working day.
            if (workingTimes.Count == 0 || p_InDate.TimeOfDay < workingTimes[0].From.TimeOfDay)
            {
                return p_Project.Calendars.GetByUid(p_CalendarUid).GetPreviousWorkingDayEnd(p_InDate);
            }
            else
            {
                // Looks for the gap between two consecutive periods that holds p_InDate. With
                // periods 08:00-12:00 and 13:00-17:00, 12:30 returns 12:00 of the same day. Both
                // comparisons are strict, so a time equal to a boundary is not in any gap.
                for (int i = 0; i < workingTimes.Count() - 1; i++)
                {
                    if (workingTimes[i].To.TimeOfDay < p_InDate.TimeOfDay
                        && p_InDate.TimeOfDay < workingTimes[i + 1].From.TimeOfDay)
                    {
                        return p_InDate.Date + workingTimes[i].To.TimeOfDay;
                    }
                }
            }
            // Reached when the time is after the day's last period, e.g. 18:00 returns 17:00 that
            // day. GetMaximumFinishDate only calls this for times outside every period, endpoints
            // included, so from that path a time inside a period never gets here.
            return p_InDate.Date + workingTimes[workingTimes.Count() - 1].To.TimeOfDay;
        }

        //Function to check whether the specified input date lies within the finish times specified for the calendar
        internal static bool CheckDateIsInWorkingTime(Project p_Project, DateTime p_InDate, int p_CalendarUid)
        {
            // Each period of that day is tested with inclusive bounds, so 12:00 counts as working
            // time for a period ending at 12:00.
            WorkingTimeCollection workingTimes =
                p_Project.Calendars.GetByUid(p_CalendarUid).GetWorkingTimes(p_InDate);

            foreach (WorkingTime wt in workingTimes)
            {
                // A period whose To time of day is midnight (00:00, the time part of
                // DateTime.MinValue) is read as running to the end of the day, so for 22:00-00:00
                // a time of 23:30 counts as working. An empty collection gives false.
                if (wt.From.TimeOfDay <= p_InDate.TimeOfDay
                    && (p_InDate.TimeOfDay <= wt.To.TimeOfDay || wt.To.TimeOfDay == DateTime.MinValue.TimeOfDay))
                {
                    return true;
                }
            }
            return false;
        }

        //Function to return the updated finish date with respect to the availability (or non-availability) of 
        //that finish date in the calendar's working times.
        internal static DateTime GetMaximumFinishDate(Project p_Project, DateTime p_MaxFinishDate, int p_CalendarUid)
        {
            // Keeps a finish that already lies in working time, endpoints included; otherwise
            // pulls it back to the nearest earlier end of working time through
            // GetPreviousFinishDate.
            if (CheckDateIsInWorkingTime(p_Project, p_MaxFinishDate, p_CalendarUid))
            {
                return p_MaxFinishDate;
            }
            else
            {
                return GetPreviousFinishDate(p_Project, p_MaxFinishDate, p_CalendarUid);
            }
        }

        //Function to check whether the specified input date lies within the specified calendar times 
        //and recalculate if it is not
        internal static DateTime CheckDateIsInWorkingTimeAndRecalculate(Project p_Project, DateTime p_InDate,
            DateTime p_DateForRecalculation, double p_DurationDouble, int p_CalendarUid,
            TimeUnitType p_TimeUnitType, CalendarDateCalcType p_CalendarDateCalcType)
        {
            // Unlike CheckDateIsInWorkingTime, this test has no special case for a period ending
            // at midnight.
            WorkingTimeCollection workingTimes =
                p_Project.Calendars.GetByUid(p_CalendarUid).GetWorkingTimes(p_InDate);

            foreach (WorkingTime wt in workingTimes)
            {
                if (wt.From.TimeOfDay <= p_InDate.TimeOfDay && p_InDate.TimeOfDay <= wt.To.TimeOfDay)
                {
                    // A date already in working time is returned as it is; p_DateForRecalculation
                    // and the duration are then ignored.
                    return p_InDate;
                }
            }

            // Otherwise the date is rebuilt by moving p_DateForRecalculation by the duration on
            // the calendar: backward for Start, forward for Finish.
            DateTime calcDate = CalculateCalendarDate(p_Project, p_DateForRecalculation, p_CalendarUid,
                p_DurationDouble, p_TimeUnitType, p_CalendarDateCalcType);
            // For a non-zero duration the rebuilt date is shifted off a period boundary: a start
            // landing on a closing time moves to the next opening, and a finish landing on an
            // opening time moves back to the previous closing. A zero duration returns the raw
            // calculated date.
            if (p_DurationDouble != 0)
            {
                switch (p_CalendarDateCalcType)
                {
                    case CalendarDateCalcType.Start:
                        return ConvertFinishDateToStartDate(p_Project, calcDate, p_CalendarUid);
                    case CalendarDateCalcType.Finish:
                        return ConvertStartDateToFinishDate(p_Project, calcDate, p_CalendarUid);
                    default:
                        break;
                }
            }

            return calcDate;
        }

        //Function to calculate total cost of the task for each iteration
        internal static decimal CalculateTaskCost_Simple(object p_Context, in TaskNode p_TaskNode, double p_SimulatedDuration, 
            decimal p_SimulatedAdditionalCost,  out bool p_InvalidIteration, DebugLogDelegate p_DebugLogDelegate)
        {
            decimal decTotalTaskCost = 0;

            decimal decTotalCostResourceCost = 0;
            decimal decTotalMaterialResourceCost = 0;
            decimal decTotalWorkResourceCost = 0;
            // Assigned before the try because an out parameter must be set on every exit; the
            // catch sets it to true before rethrowing.
            p_InvalidIteration = false;

            try
            {
                #region Code to calculate task total cost

                // Resources and the per-resource lists (ResourceCostList, ResourceUnitsList,
                // ResourceWorkHoursList, ResourceOvertimeWorkHoursList) are matched by position,
                // so the index advances for every entry, null ones included, to keep them aligned.
                int iResourceIndex = 0;
                foreach (Resource rsc in p_TaskNode.Resources)
                {
                    if (rsc != null)
                    {
                        switch (rsc.Get<ResourceType>(Rsc.Type))
                        {
                            case ResourceType.Cost:

                                // A cost resource adds its stored cost unchanged; the simulated
                                // duration does not scale it.
                                decTotalCostResourceCost += p_TaskNode.ResourceCostList[iResourceIndex];

                                break;
                            case ResourceType.Material:

                                // Material cost is units times standard rate plus one cost per
                                // use, e.g. 10 units at 4.50 with 20 per use gives 65. It does not
                                // scale with the simulated duration.
                                decTotalMaterialResourceCost += ((decimal)p_TaskNode.ResourceUnitsList[iResourceIndex] *
                                    rsc.Get<decimal>(Rsc.StandardRate));
                                decTotalMaterialResourceCost += rsc.Get<decimal>(Rsc.CostPerUse);
                                break;
                            case ResourceType.Work:
                                // Work cost scales with simulated over original duration; when the
                                // original duration is zero the branch is skipped and work
                                // resources add nothing, cost per use included.
                                if (p_TaskNode.DurationOriginal != 0)
                                {
                                    // E.g. original 10 and simulated 12 give a ratio of 1.2, so 40
                                    // regular hours at 50 cost 2,000 × 1.2 = 2,400; overtime hours
                                    // at the overtime rate are scaled the same way.
                                    double dWorkRatio = p_SimulatedDuration / p_TaskNode.DurationOriginal;

                                    decTotalWorkResourceCost += ((decimal)p_TaskNode.ResourceWorkHoursList[iResourceIndex] 
                                        * rsc.Get<decimal>(Rsc.StandardRate)) * (decimal)dWorkRatio;

                                    decTotalWorkResourceCost += ((decimal)p_TaskNode.ResourceOvertimeWorkHoursList[iResourceIndex] 
                                        * rsc.Get<decimal>(Rsc.OvertimeRate)) * (decimal)dWorkRatio;
                                    // Cost per use is multiplied by units and is not scaled by the
                                    // duration ratio.
                                    decTotalWorkResourceCost += rsc.Get<decimal>(Rsc.CostPerUse) *
                                        (decimal)p_TaskNode.ResourceUnitsList[iResourceIndex];
                                }
                                break;
                        }
                    }
                    iResourceIndex++;
                }

                #endregion

                // The total is the three resource sums plus the task's FixedCost and the
                // iteration's SimulatedAdditionalCost; no sign check is made on any of them.
                decTotalTaskCost += decTotalCostResourceCost + decTotalMaterialResourceCost + decTotalWorkResourceCost;
                decTotalTaskCost += p_TaskNode.FixedCost;
                decTotalTaskCost += p_SimulatedAdditionalCost;
            }
            catch (Exception e)
            {
                // The message names the method, the exception text, and the task index, simulated
                // duration and added cost; it is sent only when both the context and the delegate
                // are non-null.
                string msg =
                    $"SRA - {MethodBase.GetCurrentMethod().Name} failed due to error: {e.Message}\n" +
                    $"TaskIndex:{p_TaskNode.Index}, Duration:{p_SimulatedDuration}, Added Cost: {p_SimulatedAdditionalCost} ";
                if (p_Context != null && p_DebugLogDelegate != null)
                    p_DebugLogDelegate(p_Context, msg);

                // After flagging, the exception is rethrown, so the caller receives the exception
                // rather than a returned cost.
                p_InvalidIteration = true;
                throw;
            }

            return decTotalTaskCost;
        }
        #endregion

        #region Total float and critical path calculations (methods - non-summary)

        //Function to calculate total float for all tasks
        internal static void CalculateTotalFloat(Project p_Project, TaskNodeList p_TaskNodeList)
        {
            // Summary tasks are skipped and keep their TotalSlack; every other task's slack comes
            // from its current early and late dates, so the forward and backward passes must have
            // run first.
            foreach (TaskNode taskNode in p_TaskNodeList)
            {
                if (taskNode.IsSummary) { continue; }
                taskNode.TotalSlack = CalculateTotalFloat_Each(p_Project, taskNode.CalendarUid,
                    taskNode.LateFinish, taskNode.EarlyFinish, taskNode.LateStart, taskNode.EarlyStart);
            }
        }

        //Function to calculate the total float for the task using the logic described in the BRD:
        // The minimum time that a task can be delayed without delaying the project finish date or another task. 
        internal static double CalculateTotalFloat_Each(Project p_Project, int p_CalendarUid, 
            DateTime p_LateFinish, DateTime p_EarlyFinish, DateTime p_LateStart, DateTime p_EarlyStart)
        {
            // Slack is measured in working time on the task's calendar and returned as TimeSpan
            // ticks, not hours: 8 working hours is 288,000,000,000 ticks.
            Calendar p_Calendar = p_Project.Calendars.GetByUid(p_CalendarUid);
            double dTotalSlackFinish;
            // Equal dates give zero without consulting the calendar; a late date before the early
            // date gives negative slack, found by measuring the interval the other way round and
            // negating it.
            if (p_LateFinish.Ticks == p_EarlyFinish.Ticks) { dTotalSlackFinish = 0; }
            else
            {
                if (p_LateFinish < p_EarlyFinish)
                {
                    dTotalSlackFinish = p_Calendar.GetWorkingHours(p_LateFinish, p_EarlyFinish).WorkingHours.Ticks * -1;
                }
                else
                {
                    dTotalSlackFinish = p_Calendar.GetWorkingHours(p_EarlyFinish, p_LateFinish).WorkingHours.Ticks;
                }
            }

            double dTotalSlackStart;
            if (p_LateStart.Ticks == p_EarlyStart.Ticks) { dTotalSlackStart = 0; }
            else
            {
                if (p_LateStart < p_EarlyStart)
                {
                    dTotalSlackStart = p_Calendar.GetWorkingHours(p_LateStart, p_EarlyStart).WorkingHours.Ticks * -1;
                }
                else
                {
                    dTotalSlackStart = p_Calendar.GetWorkingHours(p_EarlyStart, p_LateStart).WorkingHours.Ticks;
                }
            }
            // The smaller of finish slack and start slack wins, e.g. 8 working hours at the finish
            // and 4 at the start give 4 hours' worth of ticks; zero or below makes the task
            // critical in CalculateCriticalPath_Each.
            return Math.Min(dTotalSlackFinish, dTotalSlackStart);
        }

        //Function to calculate Project cost at the Project Summary level and propagate values in the Main Program.
        internal static decimal FinalProjectLevelCost(List<int> UniqueIDList, TaskNodeList p_TaskNodeList)
        {
            // Sums FinalProjectLevelCost_Each over the listed UIDs; an empty list gives zero.
            decimal decProjectCost = 0;
            foreach (int taskUID in UniqueIDList)
            {
                decProjectCost += FinalProjectLevelCost_Each(p_TaskNodeList.GetByKey(taskUID));
            }
            return decProjectCost;
        }

        /// <summary>
        /// Inactive tasks add nothing and leaf tasks add their SimulatedCost; a summary adds only
        /// its own fixed and simulated additional cost, so its children's costs count only when
        /// their UIDs are in the list as well.
        /// </summary>
        internal static decimal FinalProjectLevelCost_Each(TaskNode p_TaskNode)
        {
            if (!p_TaskNode.IsActive) { return decimal.Zero; }
            else if (!p_TaskNode.IsSummary)
            {
                return p_TaskNode.SimulatedCost;
            }
            else
            {
                return p_TaskNode.FixedCost + p_TaskNode.SimulatedAdditionalCost;
            }
        }
        #endregion

        #region Critical path flag calculations (methods - non-summary)

        /// <summary>
        /// Runs CalculateCriticalPath_Each on each non-summary task. It reads TotalSlack, so
        /// CalculateTotalFloat must run first, and CalculateCriticalPathSummary later reads the
        /// flags it writes.
        /// </summary>
        internal static void CalculateCriticalPath(bool p_ScheduleFromStart, bool p_SetOriginalValue,
            TaskNodeList p_TaskNodeList, bool p_UsePercentComplete)
        {
            foreach (TaskNode taskNode in p_TaskNodeList)
            {
                if (taskNode.IsSummary) { continue; }
                CalculateCriticalPath_Each(p_ScheduleFromStart, p_SetOriginalValue, taskNode, p_UsePercentComplete);
            }
        }

        /// <summary>
        /// Cases are checked in order: an inactive task is never critical, nor is a finished one
        /// (100 percent) when percent complete is honoured; otherwise slack at or below zero, a
        /// Must Start On or Must Finish On constraint, ALAP while scheduling from the start, or
        /// ASAP while scheduling from the finish makes it critical.
        /// </summary>
        internal static void CalculateCriticalPath_Each(bool p_ScheduleFromStart, bool p_SetOriginalValue,
            TaskNode p_TaskNode, bool p_UsePercentComplete)
        {
            bool isCritical;
            if (!p_TaskNode.IsActive) { isCritical = false; }
            else if (p_UsePercentComplete && p_TaskNode.PercentComplete == 100)
            { isCritical = false; }
            else
            {
                //If the _TotalSlack value is less than or equal to 0 (zero) (in other words, the early dates are 
                //the same as the late dates), then the task is critical. 
                //The _TotalSlack value is a built-in value in Microsoft Project.
                //Have included additional clauses for internal processes as well.
                if ((p_TaskNode.TotalSlack <= 0)
                    || (p_TaskNode.ConstraintType == ConstraintType.MustStartOn)
                    || (p_TaskNode.ConstraintType == ConstraintType.MustFinishOn)
                    || (p_TaskNode.ConstraintType == ConstraintType.AsLateAsPossible && p_ScheduleFromStart))
                { isCritical = true; } //MSP Default concepts
                else if (p_TaskNode.ConstraintType == ConstraintType.AsSoonAsPossible 
                    && !p_ScheduleFromStart) //Product-specific concepts
                { isCritical = true; }
                else { isCritical = false; }
                
            } // if ( p_TaskNode.IsActive == false

            // The boolean flag and CriticalIndex (1 for critical, 0 otherwise) are kept in step;
            // IsCriticalOriginal is overwritten only when p_SetOriginalValue is set and otherwise
            // keeps its earlier value.
            p_TaskNode.IsCriticalCalculated = isCritical;
            p_TaskNode.CriticalIndex = isCritical ? 1 : 0;
            if (p_SetOriginalValue) { p_TaskNode.IsCriticalOriginal = isCritical; }
        }

        /// <summary>
        /// Pushes p_InDate later by p_DelayDouble of working time on the calendar, rounding the
        /// delay to two decimals as CalculateCalendarDate does; unlike that method, the result is
        /// not passed through Utility.DateTimeRoundUp. An unset MinValue input comes back
        /// unchanged.
        /// </summary>
        internal static DateTime CalculateStartDateDelay(Project p_Project, DateTime p_InDate, int p_CalendarUid,
            double p_DelayDouble, TimeUnitType p_TimeUnitType)
        {
            if (p_InDate == DateTime.MinValue) return p_InDate;
            Duration duration
                = p_Project.GetDuration(Math.Round(p_DelayDouble, 2, MidpointRounding.AwayFromZero), p_TimeUnitType);
            DateTime dateTime = p_Project.Calendars.GetByUid(p_CalendarUid).GetFinishDateByStartAndWork(p_InDate, duration);
            if (Equals(duration, 0))
            {
                return dateTime;
            }
            else
            {
                // A delay ending exactly at a period's closing time moves to the next opening,
                // e.g. on a 08:00-12:00, 13:00-17:00 calendar a delayed start that the calendar
                // puts at 12:00 becomes 13:00 the same day.
                return ConvertFinishDateToStartDate(p_Project, dateTime, p_CalendarUid);
            }
        }

        /// <summary>
        /// Moves a date that sits on a period's opening time back to the closing time of the period
        /// before it, so a finish does not rest on the moment the next stretch of work begins.
        /// </summary>
        internal static DateTime ConvertStartDateToFinishDate(Project p_Project, DateTime p_InDate,
            int p_CalendarUid)
        {
            WorkingTimeCollection workingTimes = p_Project.Calendars.GetByUid(p_CalendarUid).GetWorkingTimes(p_InDate);
            // iCounter starts at -1 and grows for each non-matching period, so when period k
            // matches it holds k-1, the previous period. With 08:00-12:00 and 13:00-17:00, 13:00
            // gives 12:00 the same day, and 08:00 (k = 0, iCounter = -1) gives the previous
            // working day's end.
            int iCounter = -1;
            bool booFound = false;
            foreach (WorkingTime wt in workingTimes)
            {
                if (wt.From.TimeOfDay == p_InDate.TimeOfDay)
                {
                    booFound = true;
                    break;
                }
                iCounter += 1;
            }

            if (booFound)
            {
                if (iCounter >= 0)
                {
                    return p_InDate.Date + workingTimes[iCounter].To.TimeOfDay;
                }
                else
                {
                    return p_Project.Calendars.GetByUid(p_CalendarUid).GetPreviousWorkingDayEnd(p_InDate);
                }
            }
            else
            {
                // A time equal to no opening, including one inside a period, is returned
                // unchanged.
                return p_InDate;
            }
        }

        /// <summary>
        /// Mirror of ConvertStartDateToFinishDate: a date on a period's closing time moves forward
        /// to the next period's opening, so a start does not sit at the moment work stops.
        /// </summary>
        internal static DateTime ConvertFinishDateToStartDate(Project p_Project, DateTime p_InDate,
            int p_CalendarUid)
        {
            WorkingTimeCollection workingTimes = p_Project.Calendars.GetByUid(p_CalendarUid).GetWorkingTimes(p_InDate);
            // iCounter starts at 1, so when period k matches it holds k+1. With 08:00-12:00 and
            // 13:00-17:00, 12:00 gives 13:00 the same day; 17:00 leaves iCounter at 2, equal to
            // the count, so the next working day's start is returned.
            int iCounter = 1;
            bool booFound = false;
            foreach (WorkingTime wt in workingTimes)
            {
                if (wt.To.TimeOfDay == p_InDate.TimeOfDay)
                {
                    booFound = true;
                    break;
                }
                iCounter += 1;
            }

            if (booFound)
            {
                if (iCounter < workingTimes.Count)
                {
                    return p_InDate.Date + workingTimes[iCounter].From.TimeOfDay;
                }
                else
                {
                    return p_Project.Calendars.GetByUid(p_CalendarUid).GetNextWorkingDayStart(p_InDate);
                }
            }
            else
            {
                // A time equal to no closing time, including one inside a period, is returned
                // unchanged.
                return p_InDate;
            }
        }
        #endregion

        #region Critical path flag calculations (methods - summary)

        //Function to calculate project start and finish dates and propagate the values to the main program
        internal static ProjectSummary_LateDates FinalSummaryProcess_LateDates(List<int> UniqueIDList,
            TaskNodeList p_TaskNodeList)
        {
            // Starts from the MaxValue and MinValue sentinels, so an empty list returns them as
            // they are.
            ProjectSummary_LateDates proj_LateDates = new ProjectSummary_LateDates();
            foreach (int taskUID in UniqueIDList)
            {
                TaskNode taskNode = p_TaskNodeList.GetByKey(taskUID);

                // A node's children are aggregated once; ChildrenEvaluated_LateDates stops the
                // work being repeated when the node is reached again and also makes later calls
                // keep the earlier result until the flag is cleared.
                if (!taskNode.ChildrenEvaluated_LateDates)
                {
                    if (taskNode.ActiveChildrenUidList.Count() > 0)
                    {
                        // Recursion follows the summary hierarchy depth first: a summary's late
                        // window becomes the earliest late start and latest late finish of its
                        // active children, each child summary aggregated before it is read.
                        ProjectSummary_LateDates proj_LateDates_Child =
                            FinalSummaryProcess_LateDates(taskNode.ActiveChildrenUidList, p_TaskNodeList);
                        taskNode.LateStart = proj_LateDates_Child.MinLateStart;
                        taskNode.LateFinish = proj_LateDates_Child.MaxLateFinish;
                    }
                    taskNode.ChildrenEvaluated_LateDates = true;
                }

                // Every listed node, leaf or summary, then widens this level's window, which the
                // caller applies to its own summary task.
                if (taskNode.LateStart < proj_LateDates.MinLateStart)
                { proj_LateDates.MinLateStart = taskNode.LateStart; }
                if (taskNode.LateFinish > proj_LateDates.MaxLateFinish)
                { proj_LateDates.MaxLateFinish = taskNode.LateFinish; }

            }
            return proj_LateDates;
        }

        //Function to calculate early start and early finish dates for summary tasks
        internal static void CalculateEarlyDatesSummary(bool p_SetOriginalValue, TaskNodeList p_TaskNodeList,
            List<int> p_UniqueIDList)
        {
            // The accumulators are shared by the summaries of this list and reset after each one;
            // recursive calls have their own locals, so they do not disturb them.
            DateTime dateMinEarlyStart = DateTime.MaxValue;
            DateTime dateMaxEarlyFinish = DateTime.MinValue;
            DateTime dateMinLateStart = DateTime.MaxValue;
            DateTime dateMaxLateFinish = DateTime.MinValue;

            foreach (int iUniqueIDCounter in p_UniqueIDList)
            {
                TaskNode taskNode = p_TaskNodeList.GetByKey(iUniqueIDCounter);
                // Leaf entries are skipped; only summaries receive dates here, built from their
                // active children's early and late dates set by the passes.
                if (taskNode.IsSummary)
                {
                    foreach (int iUniqueID in taskNode.ActiveChildrenUidList)
                    {
                        if (p_TaskNodeList.GetByKey(iUniqueID).IsSummary)
                        {
                            // The recursion runs over the whole child list, not just this child,
                            // so every summary among the siblings is filled before any is read;
                            // later siblings then skip because SummaryEarlyEvaluted is set.
                            if (!p_TaskNodeList.GetByKey(iUniqueID).SummaryEarlyEvaluted)
                            {
                                CalculateEarlyDatesSummary(p_SetOriginalValue, p_TaskNodeList,
                                    taskNode.ActiveChildrenUidList);
                            }
                        }
                        if (p_TaskNodeList.GetByKey(iUniqueID).IsActive)
                        {
                            if (dateMinEarlyStart > p_TaskNodeList.GetByKey(iUniqueID).EarlyStart)
                            { dateMinEarlyStart = p_TaskNodeList.GetByKey(iUniqueID).EarlyStart; }
                            if (dateMaxEarlyFinish < p_TaskNodeList.GetByKey(iUniqueID).EarlyFinish)
                            { dateMaxEarlyFinish = p_TaskNodeList.GetByKey(iUniqueID).EarlyFinish; }
                            if (dateMinLateStart > p_TaskNodeList.GetByKey(iUniqueID).LateStart)
                            { dateMinLateStart = p_TaskNodeList.GetByKey(iUniqueID).LateStart; }
                            if (dateMaxLateFinish < p_TaskNodeList.GetByKey(iUniqueID).LateFinish)
                            { dateMaxLateFinish = p_TaskNodeList.GetByKey(iUniqueID).LateFinish; }
                        }
                    }
                    // A summary with no active children receives the untouched sentinels: MaxValue
                    // starts and MinValue finishes.
                    p_TaskNodeList.GetByKey(iUniqueIDCounter).EarlyStart = dateMinEarlyStart;
                    p_TaskNodeList.GetByKey(iUniqueIDCounter).EarlyFinish = dateMaxEarlyFinish;
                    p_TaskNodeList.GetByKey(iUniqueIDCounter).LateStart = dateMinLateStart;
                    p_TaskNodeList.GetByKey(iUniqueIDCounter).LateFinish = dateMaxLateFinish;
                    p_TaskNodeList.GetByKey(iUniqueIDCounter).SummaryEarlyEvaluted = true;
                    dateMinEarlyStart = DateTime.MaxValue;
                    dateMaxEarlyFinish = DateTime.MinValue;
                    dateMinLateStart = DateTime.MaxValue;
                    dateMaxLateFinish = DateTime.MinValue;
                } // if (taskNode.IsSummary)
            }// foreach (int iUniqueIDCounter in p_UniqueIDList)
        }

        //Function to calculate static critical path flag for summary tasks
        internal static void CalculateCriticalPathSummary(bool p_SetOriginalValue, TaskNodeList p_TaskNodeList,
            List<int> p_UniqueIDList)
        {
            bool isCritical;
            foreach (int uid in p_UniqueIDList)
            {
                TaskNode taskNode = p_TaskNodeList.GetByKey(uid);
                // The task with UniqueID 0 is left as it is and never marked.
                if (taskNode.UniqueID != 0)
                {
                    if (taskNode.IsSummary)
                    {
                        // A summary is critical when any active child is, and the scan stops at
                        // the first critical child. Child summaries are resolved first by
                        // recursing over the whole child list, so their flags are final before
                        // they are read.
                        isCritical = false;
                        foreach (int iUniqueID in taskNode.ActiveChildrenUidList)
                        {
                            if (p_TaskNodeList.GetByKey(iUniqueID).IsSummary)
                            {
                                if (!p_TaskNodeList.GetByKey(iUniqueID).SummaryCriticalEvaluted)
                                {
                                    CalculateCriticalPathSummary(p_SetOriginalValue, p_TaskNodeList,
                                        taskNode.ActiveChildrenUidList);
                                }
                            }
                            if (p_TaskNodeList.GetByKey(iUniqueID).IsCriticalCalculated)
                            {
                                isCritical = true;
                                break;
                            }
                        }
                        p_TaskNodeList.GetByKey(uid).IsCriticalCalculated = isCritical;
                        p_TaskNodeList.GetByKey(uid).CriticalIndex = isCritical ? 1 : 0;
                        if (p_SetOriginalValue)
                        { p_TaskNodeList.GetByKey(uid).IsCriticalOriginal = isCritical; }
                        // Marking it stops a second evaluation when a parent's recursion meets
                        // this summary again.
                        p_TaskNodeList.GetByKey(uid).SummaryCriticalEvaluted = true;
                    } // if (taskNode.IsSummary)
                } // if (taskNode.UniqueID != 0)
            } //foreach (int uid in p_UniqueIDList)
        }
        #endregion

        //Function to calculate the start date, finish date, total cost, duration for a summary task
        internal static ProjectSummary_Dates FinalSummaryProcess_Dates(Project p_Project, TimeUnitType p_ProjectDurationFormat,
            List<int> UniqueIDList, TaskNodeList p_TaskNodeList)
        {
            // Walks the list depth first: each summary takes its dates and cost from its active
            // children, then every listed task widens this level's date window and adds its cost,
            // which the caller applies to its own summary.
            ProjectSummary_Dates proj_Dates = new ProjectSummary_Dates();

            foreach (int taskUID in UniqueIDList)
            {
                TaskNode taskNode = p_TaskNodeList.GetByKey(taskUID);

                // UID 0 only has its start reset to its original start and is left out of the
                // window and the cost.
                if (taskUID == 0)
                {
                    taskNode.StartDate = taskNode.StartDateOriginal; continue;
                }
                if (taskUID != 0)
                {
                    if (!taskNode.ChildrenEvaluated_Dates)
                    {
                        if (taskNode.ActiveChildrenUidList.Count() > 0)
                        {
                            ProjectSummary_Dates proj_Dates_Child
                                = FinalSummaryProcess_Dates(p_Project, p_ProjectDurationFormat,
                                    taskNode.ActiveChildrenUidList, p_TaskNodeList);

                            // A MinValue child minimum means some child start is unset; the
                            // summary then keeps its own start instead of adopting it, while the
                            // finish is always taken.
                            if (proj_Dates_Child.MinStartDate != DateTime.MinValue)
                                taskNode.StartDate = proj_Dates_Child.MinStartDate;
                            taskNode.FinishDate = proj_Dates_Child.MaxFinishDate;
                            if (!taskNode.IsActive)
                            {
                                taskNode.SimulatedCost = decimal.Zero;
                            }
                            else
                            {
                                // An active summary costs its children's simulated costs plus its
                                // own fixed and additional cost; an inactive one costs zero.
                                taskNode.SimulatedCost = proj_Dates_Child.Cost + taskNode.FixedCost + taskNode.SimulatedAdditionalCost;
                            }
                        }

                        taskNode.ChildrenEvaluated_Dates = true;
                    }

                    if (taskNode.StartDate < proj_Dates.MinStartDate)
                    { proj_Dates.MinStartDate = taskNode.StartDate; }
                    if (taskNode.FinishDate > proj_Dates.MaxFinishDate)
                    { proj_Dates.MaxFinishDate = taskNode.FinishDate; }
                    // Only active tasks add cost, and for a leaf this is whatever SimulatedCost
                    // holds, so task costs must be computed before this roll-up.
                    if (!taskNode.IsActive) { proj_Dates.Cost += decimal.Zero; }
                    else
                    {
                        proj_Dates.Cost += taskNode.SimulatedCost;
                    }

                    if (taskNode.IsSummary)
                    {
                        // A summary's duration is the working time between its start and finish on
                        // its own calendar, taken first in hours, e.g. 16 working hours.
                        taskNode.DurationInternal = p_Project.GetDuration(p_Project.Calendars
                            .GetByUid(taskNode.CalendarUid).GetWorkingHours(taskNode.StartDate,
                            taskNode.FinishDate).WorkingHours.TotalHours, TimeUnitType.Hour);

                        // A project with no minutes-per-day setting is given 480 per day and 2,400
                        // per week before conversion, changing the Project object itself; at 480,
                        // 16 hours converts to 2 days.
                        if (p_Project.MinutesPerDay == 0)
                        {
                            p_Project.MinutesPerDay = 480;
                            p_Project.MinutesPerWeek = 2400;
                        }
                        // The target unit is the task's own, or the project's duration format when
                        // the task's unit is Null.
                        taskNode.DurationInternal = taskNode.DurationInternal.Convert(
                            taskNode.DurationTimeUnitType == TimeUnitType.Null ?
                            p_ProjectDurationFormat : taskNode.DurationTimeUnitType);
                    }// if (taskNode.IsSummary)
                }// if (taskUID != 0)
            }// foreach (int taskUID in UniqueIDList)

            return proj_Dates;
        }

        #region User-defined cost method

        //Function to calculate costs for all tasks.
        // This method has been added to account for AsyncVersion and Parallel.ForEach
        internal static bool CalculateAllTaskCosts(TaskNodeList p_TaskNodeList, QueueController p_QueueController, 
            object p_Context, DebugLogDelegate p_DebugLogDelegate)
        {
            // Written from several worker threads, but only ever set to true, so any flagged task
            // makes the result true.
            bool InvalidIteration = false;

            // At most five tasks are costed at once; each body writes only its own node's
            // SimulatedCost.
            Parallel.ForEach(p_TaskNodeList, new ParallelOptions { MaxDegreeOfParallelism = 5 }, taskNode_Cost =>
            {
                // Tasks with no original cost, no resources, or the FixedWork type skip resource
                // costing; their simulated cost is the original cost plus the iteration's
                // additional cost.
                if ((taskNode_Cost.CostOriginal == decimal.Zero || taskNode_Cost.HasResources == false)
                    || taskNode_Cost.TaskType == TaskType.FixedWork)
                {
                    taskNode_Cost.SimulatedCost = taskNode_Cost.CostOriginal + taskNode_Cost.SimulatedAdditionalCost;
                }
                else
                {
                    int iQueueIndex;
                    // A queue slot from QueueController is held around the resource costing, and
                    // the index GetQueue returned is the one released afterwards.
                    p_QueueController.GetQueue(out iQueueIndex);
                    bool invalidIteration;
                    taskNode_Cost.SimulatedCost = CalculateTaskCost_Simple(p_Context, in taskNode_Cost, 
                        taskNode_Cost.SimulatedDuration, taskNode_Cost.SimulatedAdditionalCost, out invalidIteration, p_DebugLogDelegate);
                    if (invalidIteration) InvalidIteration = true;
                    p_QueueController.ReleaseQueue(iQueueIndex);
                }
            });

            return InvalidIteration;
        }
        #endregion

        //Function to calculate late start and late finish dates for backward pass for each task
        internal static void CalculateLateDates(Project p_Project, DateTime p_ProjectFinishDate, TaskNodeList p_TaskNodeList,
            int taskUid, int succUid, RelationshipInfo succRelationshipInfo,
            ref DateTime MinLateFinish, ref DateTime CalcLateStart,
            ref DateTime LateFinish, ref DateTime LateStart, bool p_UsePercentComplete)
        {
            // A succUid of -1 means the task has no active successors: its late dates come from
            // its constraint and the project finish, and succRelationshipInfo is not read.
            if (succUid == -1)
            {
                switch (p_TaskNodeList.GetByKey(taskUid).ConstraintType)
                {
                    // Start No Later Than ties the late dates to the scheduled start and finish.
                    case ConstraintType.StartNoLaterThan:
                        LateStart = p_TaskNodeList.GetByKey(taskUid).StartDate;
                        LateFinish = p_TaskNodeList.GetByKey(taskUid).FinishDate;
                        break;

                    case ConstraintType.StartNoEarlierThan:
                        LateFinish = p_ProjectFinishDate;
                        LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                        break;
                    // Finish No Later Than takes the constraint date as the late finish and works
                    // the late start back by Duration.
                    case ConstraintType.FinishNoLaterThan:
                        LateFinish = p_TaskNodeList.GetByKey(taskUid).ConstraintDate;
                        LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                        break;

                    case ConstraintType.FinishNoEarlierThan:
                        LateFinish = p_ProjectFinishDate;
                        LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                        break;

                    // ALAP takes the project finish as late finish but keeps its scheduled
                    // StartDate as late start instead of working back from the finish.
                    case ConstraintType.AsLateAsPossible:
                        LateFinish = p_ProjectFinishDate;
                        LateStart = p_TaskNodeList.GetByKey(taskUid).StartDate;
                        break;

                    // ASAP and any other type: late finish is the project finish and late start is
                    // that finish moved back by the task's Duration.
                    case ConstraintType.AsSoonAsPossible:
                    default:
                        LateFinish = p_ProjectFinishDate;
                        LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                        break;
                }
            }
            else
            {
                // With a successor, the link type picks which of the successor's late dates
                // anchors this task; lag is in minutes on this task's calendar, and a positive lag
                // always moves the anchor earlier.
                switch (succRelationshipInfo.LinkType)
                {
                    // Start-to-start: this task's late start lines up with the successor's late
                    // start, earlier by a positive lag, and the late finish follows by Duration; a
                    // negative lag instead ties the late finish to the successor's late finish.
                    case TaskLinkType.StartToStart:
                        if (succRelationshipInfo.LagMinutes > 0)
                        {
                            LateStart = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(succUid).LateStart, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                succRelationshipInfo.LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Start);
                            LateFinish = CalculateCalendarDate(p_Project, LateStart, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Finish);
                            break;
                        }
                        else if (succRelationshipInfo.LagMinutes < 0)
                        {
                            LateFinish = p_TaskNodeList.GetByKey(succUid).LateFinish;
                            LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);

                            break;
                        }
                        LateStart = p_TaskNodeList.GetByKey(succUid).LateStart;
                        LateFinish = CalculateCalendarDate(p_Project, LateStart, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Finish);

                        break;

                    // Finish-to-finish: late finish is the successor's late finish, earlier by a
                    // positive lag or later by the absolute value of a negative one; late start
                    // works back by Duration.
                    case TaskLinkType.FinishToFinish:
                        if (succRelationshipInfo.LagMinutes > 0)
                        {
                            LateFinish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(succUid).LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                succRelationshipInfo.LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Start);
                            LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                            break;
                        }
                        else if (succRelationshipInfo.LagMinutes < 0)
                        {
                            LateFinish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(succUid).LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                succRelationshipInfo.LagMinutes * -1, TimeUnitType.Minute, CalendarDateCalcType.Finish);
                            LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                            break;
                        }
                        LateFinish = p_TaskNodeList.GetByKey(succUid).LateFinish;
                        LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);

                        break;

                    // Start-to-finish: this task's late start anchors on the successor's late
                    // finish, earlier by a positive lag; a negative lag ties this task's late
                    // finish to the successor's late finish instead.
                    case TaskLinkType.StartToFinish:
                        if (succRelationshipInfo.LagMinutes > 0)
                        {
                            LateStart = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(succUid).LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                succRelationshipInfo.LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Start);
                            LateFinish = CalculateCalendarDate(p_Project, LateStart, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Finish);
                            break;
                        }
                        else if (succRelationshipInfo.LagMinutes < 0)
                        {
                            LateFinish = p_TaskNodeList.GetByKey(succUid).LateFinish;
                            LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                            break;
                        }
                        LateStart = p_TaskNodeList.GetByKey(succUid).LateFinish;
                        LateFinish = CalculateCalendarDate(p_Project, LateStart, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Finish);

                        break;

                    // Finish-to-start: late finish is the successor's late start, shifted as for
                    // finish-to-finish, e.g. a successor late start of Wed 09:00 with 60 minutes
                    // of lag gives a late finish one working hour earlier.
                    case TaskLinkType.FinishToStart:
                        if (succRelationshipInfo.LagMinutes > 0)
                        {
                            LateFinish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(succUid).LateStart, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                succRelationshipInfo.LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Start);
                            LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                            break;
                        }
                        else if (succRelationshipInfo.LagMinutes < 0)
                        {
                            LateFinish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(succUid).LateStart, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                succRelationshipInfo.LagMinutes * -1, TimeUnitType.Minute, CalendarDateCalcType.Finish);
                            LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                            break;
                        }
                        LateFinish = p_TaskNodeList.GetByKey(succUid).LateStart;
                        LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                        break;
                }
            }

            // Non-milestones are moved off period boundaries: a late finish on an opening time
            // goes back to the previous closing and a late start on a closing time forward to the
            // next opening, e.g. a late finish of 13:00 on a 08:00-12:00, 13:00-17:00 calendar
            // becomes 12:00.
            if (!p_TaskNodeList.GetByKey(taskUid).IsMilestone)
            {
                LateFinish = ConvertStartDateToFinishDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid);
                LateStart = ConvertFinishDateToStartDate(p_Project, LateStart, p_TaskNodeList.GetByKey(taskUid).CalendarUid);
            }

            // No late finish may pass the project finish; a clamped finish has its late start
            // recomputed from it by Duration.
            if (LateFinish > p_ProjectFinishDate)
            {
                LateFinish = p_ProjectFinishDate;
                LateStart = CalculateCalendarDate(p_Project, LateFinish, p_TaskNodeList.GetByKey(taskUid).CalendarUid,
                    p_TaskNodeList.GetByKey(taskUid).Duration, p_TaskNodeList.GetByKey(taskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
            }
            // Across successors the pair with the earliest late finish wins: MinLateFinish and
            // CalcLateStart carry the running minimum back to BackwardPass_Each, while LateFinish
            // and LateStart are scratch values for this one successor.
            if (LateFinish < MinLateFinish)
            {
                MinLateFinish = LateFinish;
                CalcLateStart = LateStart;
            }
        }

        /// <summary>
        /// Drives BackwardPass_Each depth first. A call returns -1 once its task is evaluated, or
        /// the UID of an unevaluated successor, which is processed next. When a chain ends the same
        /// starting task is retried until a call on it returns -1 at once. For A→B→C: round 1
        /// visits A, B, C and evaluates C; round 2 evaluates B; round 3 evaluates A and moves on.
        /// </summary>
        internal static void BackwardPass(Project p_Project, List<int> p_UniqueIDList, DateTime p_ProjectFinishDate,
            TaskNodeList p_TaskNodeList, bool p_UsePercentComplete)
        {
            int iSelectedUID, iTaskUID;
            bool booUpdate;
            int i = 0;
            while (i < p_UniqueIDList.Count)
            {
                booUpdate = false; iSelectedUID = p_UniqueIDList[i]; iTaskUID = iSelectedUID;
                int iCounter = 0;
                while (iTaskUID != -1 && iCounter < MAX_RECURSION_COUNT)
                {
                    iTaskUID = BackwardPass_Each(p_Project, iTaskUID, p_ProjectFinishDate, p_TaskNodeList, p_UsePercentComplete);
                    if (iTaskUID != -1) { booUpdate = true; }
                    iCounter++;
                }
                // The index also advances when the hop cap is reached, so a successor cycle cannot
                // hold the loop forever.
                if (!booUpdate || iCounter >= MAX_RECURSION_COUNT) { i++; }
            }
        }

        //Function to perform the backward pass calculation on a task
        internal static int BackwardPass_Each(Project p_Project, int uid, DateTime p_ProjectFinishDate,
            TaskNodeList p_TaskNodeList, bool p_UsePercentComplete)
        {
            // An already evaluated task does nothing and returns -1 at once.
            try
            {
                if (!p_TaskNodeList.GetByKey(uid).CriticalSuccEvaluated)
                {
                    // Summary tasks are only marked evaluated here; their late dates come from
                    // their children in FinalSummaryProcess_LateDates and
                    // CalculateEarlyDatesSummary.
                    if (!p_TaskNodeList.GetByKey(uid).IsSummary)
                    {
                        switch (p_TaskNodeList.GetByKey(uid).ConstraintType)
                        {
                            // Must Finish On and Must Start On fix the late dates to the scheduled
                            // dates and ignore successors.
                            case ConstraintType.MustFinishOn:
                                p_TaskNodeList.GetByKey(uid).LateFinish = p_TaskNodeList.GetByKey(uid).FinishDate;
                                p_TaskNodeList.GetByKey(uid).LateStart = p_TaskNodeList.GetByKey(uid).StartDate;
                                break;
                            case ConstraintType.MustStartOn:
                                p_TaskNodeList.GetByKey(uid).LateFinish = p_TaskNodeList.GetByKey(uid).FinishDate;
                                p_TaskNodeList.GetByKey(uid).LateStart = p_TaskNodeList.GetByKey(uid).StartDate;
                                break;
                            default:
                                // Seeds for the fold in CalculateLateDates: the earliest late
                                // finish starts at MaxValue so the first successor always replaces
                                // it.
                                DateTime dateEarliestLateFinish = DateTime.MaxValue;
                                DateTime dateLateFinish = DateTime.MinValue;
                                DateTime dateLateStart = DateTime.MinValue;
                                DateTime dateFinalLateStart = DateTime.MinValue;
                                int count = 0;

                                // A finished task, when percent complete is honoured, takes its
                                // actual dates as its late dates.
                                if (p_UsePercentComplete && p_TaskNodeList.GetByKey(uid).PercentComplete == 100)
                                {
                                    p_TaskNodeList.GetByKey(uid).LateStart = p_TaskNodeList.GetByKey(uid).ActualStartDate;
                                    p_TaskNodeList.GetByKey(uid).LateFinish
                                        = p_TaskNodeList.GetByKey(uid).ActualFinishDate;
                                }
                                else
                                {
                                    // With no successors the dates come from the constraint and
                                    // the project finish through CalculateLateDates' succUid -1
                                    // path.
                                    if (p_TaskNodeList.GetByKey(uid).ActiveSuccessorUidList?.Count == 0)
                                    {
                                        CalculateLateDates(p_Project, p_ProjectFinishDate, p_TaskNodeList, uid,
                                            -1, null, ref dateEarliestLateFinish, ref dateLateStart,
                                            ref dateLateFinish, ref dateFinalLateStart, p_UsePercentComplete);

                                        p_TaskNodeList.GetByKey(uid).LateStart = dateLateStart;
                                        p_TaskNodeList.GetByKey(uid).LateFinish = dateEarliestLateFinish;
                                    }
                                    else
                                    {
                                        foreach (int iSuccUID in p_TaskNodeList.GetByKey(uid).ActiveSuccessorUidList)
                                        {
                                            dateLateFinish = DateTime.MinValue;
                                            dateFinalLateStart = DateTime.MinValue;

                                            // A successor with no late dates yet makes this call
                                            // return its UID before this task is marked, so the
                                            // driver evaluates that successor first and comes
                                            // back; successors already folded are calculated again
                                            // on the retry.
                                            if (!p_TaskNodeList.GetByKey(iSuccUID).CriticalSuccEvaluated)
                                            {
                                                return iSuccUID;
                                            }

                                            // ActiveSuccessorInfoList is read by position
                                            // alongside ActiveSuccessorUidList, so count advances
                                            // with every folded successor.
                                            CalculateLateDates(p_Project, p_ProjectFinishDate, p_TaskNodeList, uid, iSuccUID,
                                                p_TaskNodeList.GetByKey(uid).ActiveSuccessorInfoList[count],
                                                ref dateEarliestLateFinish, ref dateLateStart,
                                                ref dateLateFinish, ref dateFinalLateStart, p_UsePercentComplete);
                                            count++;
                                        }
                                        // The task's late finish is the earliest across all
                                        // successors, and its late start is the one paired with
                                        // that finish.
                                        p_TaskNodeList.GetByKey(uid).LateStart = dateLateStart;
                                        p_TaskNodeList.GetByKey(uid).LateFinish = dateEarliestLateFinish;
                                    }
                                }
                                break;
                        }
                    }
                    p_TaskNodeList.GetByKey(uid).CriticalSuccEvaluated = true;
                }
            }
            catch (Exception exp)
            {
                throw exp;
            }
            return -1;
        }

        //Function to calculate dates based on predecssors for each task
        internal static CalculatedDates CalculateTaskDatesBasedOnPredecessors(int p_TaskUid, Project p_Project,
            TaskNodeList p_TaskNodeList, DateTime p_ProjectStartDate, bool p_UsePercentComplete)
        {
            // iCounter indexes ActivePredecessorInfoList in step with ActivePredecessorUidList.
            int iCounter = 0;
            CalculatedDates cal_Dates = new CalculatedDates();
            // Tracks the predecessor that drives the latest finish for this task: dt_MaxFinish is
            // that finish, dt_FinalFinishDate its anchor date and maxFinishLinkType its link type.
            // With no predecessors they stay MinValue and finish-to-start, and the start ends up
            // clamped to the project start.
            DateTime dt_FinalFinishDate = DateTime.MinValue;
            //The below variable lets the program know whether to push dates forward or backward
            TaskLinkType maxFinishLinkType = TaskLinkType.FinishToStart;
            DateTime dt_Finish, dt_MaxFinish = DateTime.MinValue;
            foreach (int iPredUID in p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorUidList)
            {
                DateTime Calc_Finish = DateTime.MinValue;
                switch (p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LinkType)
                {
                    // Finish-to-start: the anchor is the predecessor's finish, later by a positive
                    // lag or earlier by a negative one, in minutes on this task's calendar; the
                    // candidate finish is that anchor plus this task's simulated duration.
                    case TaskLinkType.FinishToStart:
                        if (p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes > 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iPredUID).FinishDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Finish);
                        }
                        else if (p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes < 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iPredUID).FinishDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes * -1, TimeUnitType.Minute, CalendarDateCalcType.Start);
                        }
                        else { Calc_Finish = p_TaskNodeList.GetByKey(iPredUID).FinishDate; }

                        dt_Finish = CalculateCalendarDate(p_Project, Calc_Finish,
                            p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration,
                            p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Finish);
                        // With zero lag across different calendars the anchor may fall outside
                        // this task's working time; if so it is rebuilt by working Duration back
                        // from the candidate finish, while the candidate finish itself stays as
                        // computed.
                        if (p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes == 0
                            && p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid != p_TaskNodeList.GetByKey(iPredUID).CalendarUid)

                            Calc_Finish = CheckDateIsInWorkingTimeAndRecalculate(p_Project, Calc_Finish, dt_Finish,
                                p_TaskNodeList.GetByKey(p_TaskUid).Duration, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Start);

                        // The comparison is strict, so on a tie the first predecessor in list
                        // order keeps the lead.
                        if (dt_Finish > dt_MaxFinish)
                        {
                            dt_MaxFinish = dt_Finish;
                            dt_FinalFinishDate = Calc_Finish;
                            maxFinishLinkType = TaskLinkType.FinishToStart;
                        }

                        break;
                    // Start-to-start works like finish-to-start but anchors on the predecessor's
                    // start.
                    case TaskLinkType.StartToStart:
                        if (p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes > 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iPredUID).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Finish);
                        }
                        else if (p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes < 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iPredUID).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes * -1, TimeUnitType.Minute, CalendarDateCalcType.Start);
                        }
                        else { Calc_Finish = p_TaskNodeList.GetByKey(iPredUID).StartDate; }

                        dt_Finish = CalculateCalendarDate(p_Project, Calc_Finish,
                            p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration,
                            p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Finish);
                        if (p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes == 0
                            && p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid != p_TaskNodeList.GetByKey(iPredUID).CalendarUid)

                            Calc_Finish = CheckDateIsInWorkingTimeAndRecalculate(p_Project, Calc_Finish, dt_Finish,
                                p_TaskNodeList.GetByKey(p_TaskUid).Duration, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Start);

                        if (dt_Finish > dt_MaxFinish)
                        {
                            dt_MaxFinish = dt_Finish;
                            dt_FinalFinishDate = Calc_Finish;
                            maxFinishLinkType = TaskLinkType.StartToStart;
                        }
                        break;

                    // Start-to-finish anchors on the predecessor's start, but the anchor is this
                    // task's finish, so it is compared directly with no duration added.
                    case TaskLinkType.StartToFinish:
                        if (p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes > 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iPredUID).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Finish);
                        }
                        else if (p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes < 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iPredUID).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes * -1, TimeUnitType.Minute, CalendarDateCalcType.Start);
                        }
                        else { Calc_Finish = p_TaskNodeList.GetByKey(iPredUID).StartDate; }

                        dt_Finish = Calc_Finish;

                        if (dt_Finish > dt_MaxFinish)
                        {
                            dt_MaxFinish = dt_Finish;
                            dt_FinalFinishDate = Calc_Finish;
                            maxFinishLinkType = TaskLinkType.StartToFinish;
                        }

                        break;

                    // Finish-to-finish: the predecessor's finish, shifted by any lag, is taken
                    // directly as this task's finish.
                    case TaskLinkType.FinishToFinish:
                        if (p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes > 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iPredUID).FinishDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Finish);
                        }
                        else if (p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes < 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iPredUID).FinishDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActivePredecessorInfoList[iCounter].LagMinutes * -1, TimeUnitType.Minute, CalendarDateCalcType.Start);
                        }
                        else { Calc_Finish = p_TaskNodeList.GetByKey(iPredUID).FinishDate; }

                        dt_Finish = Calc_Finish;

                        if (dt_Finish > dt_MaxFinish)
                        {
                            dt_MaxFinish = dt_Finish;
                            dt_FinalFinishDate = Calc_Finish;
                            maxFinishLinkType = TaskLinkType.FinishToFinish;
                        }
                        break;
                }

                iCounter++;
            }

            // When a start-type link drives, the anchor becomes the start: moved to the next
            // opening if it sits on a closing time (milestones and an unset anchor excepted),
            // clamped to the project start and optionally delayed; the finish is then start plus
            // simulated duration, pulled back to the previous closing if it lands on an opening.
            if (maxFinishLinkType == TaskLinkType.FinishToStart || maxFinishLinkType == TaskLinkType.StartToStart)
            {
                cal_Dates.MaxFinishLinkType = maxFinishLinkType;
                if (dt_FinalFinishDate != DateTime.MinValue && !p_TaskNodeList.GetByKey(p_TaskUid).IsMilestone)
                {
                    cal_Dates.StartDate = ConvertFinishDateToStartDate(p_Project, dt_FinalFinishDate,
                    p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid);
                }
                else { cal_Dates.StartDate = dt_FinalFinishDate; }

                //Don't allow task start dates to be calculated earlier than the project start date
                if (cal_Dates.StartDate < p_ProjectStartDate)
                {
                    cal_Dates.StartDate
                        = p_ProjectStartDate;
                }

                // Utility.ShouldDelayAffectStartDate decides from the percent-complete setting,
                // the simulated delay and the percent complete whether the delay applies; the
                // delay is counted in the unit of DurationInternal.
                if (Utility.ShouldDelayAffectStartDate(p_UsePercentComplete, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDelay,
                    p_TaskNodeList.GetByKey(p_TaskUid).PercentComplete))
                {
                    cal_Dates.StartDate = CalculateStartDateDelay(p_Project, cal_Dates.StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid, 
                        p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDelay, p_TaskNodeList.GetByKey(p_TaskUid).DurationInternal.TimeUnit);
                }
                cal_Dates.FinishDate = CalculateCalendarDate(p_Project, cal_Dates.StartDate,
                    p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration,
                    p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Finish);

                cal_Dates.FinishDate = ConvertStartDateToFinishDate(p_Project, cal_Dates.FinishDate,
                    p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid);
            }
            else if (maxFinishLinkType == TaskLinkType.FinishToFinish || maxFinishLinkType == TaskLinkType.StartToFinish)
            {
                // When a finish-type link drives, the anchor is the finish; a delay pushes the
                // finish later and the start is worked back by simulated duration.
                cal_Dates.MaxFinishLinkType = maxFinishLinkType;
                cal_Dates.FinishDate = dt_FinalFinishDate;
                if (Utility.ShouldDelayAffectStartDate(p_UsePercentComplete, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDelay,
                    p_TaskNodeList.GetByKey(p_TaskUid).PercentComplete))
                {
                    cal_Dates.FinishDate = CalculateCalendarDate(p_Project, cal_Dates.FinishDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                        p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDelay, p_TaskNodeList.GetByKey(p_TaskUid).DurationInternal.TimeUnit,
                        CalendarDateCalcType.Finish);
                }
                cal_Dates.StartDate = CalculateCalendarDate(p_Project, cal_Dates.FinishDate,
                    p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration,
                    p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Start);

                //Don't allow task start dates to be calculated earlier than the project start date
                if (cal_Dates.StartDate < p_ProjectStartDate)
                {
                    // A start clamped to the project start moves the finish forward again, keeping
                    // the duration and giving up the predecessor-driven finish.
                    cal_Dates.StartDate = p_ProjectStartDate;
                    cal_Dates.FinishDate = CalculateCalendarDate(p_Project, cal_Dates.StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                        p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration, p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType,
                        CalendarDateCalcType.Finish);
                }
            }

            return cal_Dates;
        }

        //Function to calculate dates based on successors for each task
        internal static CalculatedDates CalculateTaskDatesBasedOnSuccessors(int p_TaskUid, Project p_Project, 
            TaskNodeList p_TaskNodeList, bool p_UsePercentComplete)
        {
            int iCounter = 0;
            CalculatedDates cal_Dates = new CalculatedDates();
            // With no active successors the result keeps its defaults: both dates
            // DateTime.MinValue and link type finish-to-start.
            if (p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorUidList.Count == 0) { return cal_Dates; }

            // Mirror of the predecessor version: it keeps the successor giving the earliest
            // candidate start for this task (dt_MinStart, seeded with MaxValue) together with the
            // anchor and link type behind it.
            DateTime dt_FinalStartDate = DateTime.MinValue;
            //The below variable lets the program know whether to push dates forward or backward
            TaskLinkType maxFinishLinkType = TaskLinkType.FinishToStart;
            DateTime dt_Finish, dt_MinStart = DateTime.MaxValue;
            foreach (int iSuccUID in p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorUidList)
            {
                DateTime Calc_Finish = DateTime.MinValue;
                // ActiveSuccessorInfoList is built in the same order as ActiveSuccessorUidList, so
                // iCounter indexes both.
                switch (p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LinkType)
                {
                    // Finish-to-start: the anchor is the successor's start, earlier by a positive
                    // lag and later by a negative one; the candidate start is that anchor worked
                    // back by simulated duration.
                    case TaskLinkType.FinishToStart:
                        if (p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes > 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iSuccUID).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Start);
                        }
                        else if (p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes < 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iSuccUID).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes * -1, TimeUnitType.Minute, CalendarDateCalcType.Finish);
                        }
                        else { Calc_Finish = p_TaskNodeList.GetByKey(iSuccUID).StartDate; }

                        dt_Finish = CalculateCalendarDate(p_Project, Calc_Finish,
                            p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration,
                            p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                        // With zero lag across calendars, an anchor outside this task's working
                        // time is rebuilt forward by Duration from the candidate start.
                        if (p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes == 0
                            && p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid != p_TaskNodeList.GetByKey(iSuccUID).CalendarUid)

                            Calc_Finish = CheckDateIsInWorkingTimeAndRecalculate(p_Project, Calc_Finish, dt_Finish,
                                p_TaskNodeList.GetByKey(p_TaskUid).Duration, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Finish);

                        if (dt_Finish < dt_MinStart)
                        {
                            dt_MinStart = dt_Finish;
                            dt_FinalStartDate = Calc_Finish;
                            maxFinishLinkType = TaskLinkType.FinishToStart;
                        }
                        break;

                    // Start-to-start: the anchor is this task's start; a negative lag pushes it
                    // later and, for non-milestones, a result on a closing time moves to the next
                    // opening.
                    case TaskLinkType.StartToStart:
                        if (p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes > 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iSuccUID).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Start);
                        }
                        else if (p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes < 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iSuccUID).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes * -1, TimeUnitType.Minute, CalendarDateCalcType.Finish);

                            if (!p_TaskNodeList.GetByKey(p_TaskUid).IsMilestone)
                            {
                                Calc_Finish = ConvertFinishDateToStartDate(p_Project, Calc_Finish,
                                    p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid);
                            }
                        }
                        else { Calc_Finish = p_TaskNodeList.GetByKey(iSuccUID).StartDate; }

                        dt_Finish = Calc_Finish;

                        if (dt_Finish < dt_MinStart)
                        {
                            dt_MinStart = dt_Finish;
                            dt_FinalStartDate = Calc_Finish;
                            maxFinishLinkType = TaskLinkType.StartToStart;
                        }
                        break;

                    // Start-to-finish anchors on the successor's finish, earlier by a positive lag
                    // and later by a negative one.
                    case TaskLinkType.StartToFinish:
                        if (p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes > 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iSuccUID).FinishDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Start);
                        }
                        else if (p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes < 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iSuccUID).FinishDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes * -1, TimeUnitType.Minute, CalendarDateCalcType.Finish);
                        }
                        else { Calc_Finish = p_TaskNodeList.GetByKey(iSuccUID).FinishDate; }

                        dt_Finish = Calc_Finish;

                        if (dt_Finish < dt_MinStart)
                        {
                            dt_MinStart = dt_Finish;
                            dt_FinalStartDate = Calc_Finish;
                            maxFinishLinkType = TaskLinkType.StartToFinish;
                        }
                        break;

                    // Finish-to-finish: the anchor is the successor's finish, earlier by a
                    // positive lag; a negative lag leaves it at the successor's finish, as zero
                    // lag does.
                    case TaskLinkType.FinishToFinish:
                        if (p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes > 0)
                        {
                            Calc_Finish = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iSuccUID).FinishDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                                p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes, TimeUnitType.Minute, CalendarDateCalcType.Start);
                        }
                        else if (p_TaskNodeList.GetByKey(p_TaskUid).ActiveSuccessorInfoList[iCounter].LagMinutes < 0)
                        {
                            Calc_Finish = p_TaskNodeList.GetByKey(iSuccUID).FinishDate;
                        }
                        else { Calc_Finish = p_TaskNodeList.GetByKey(iSuccUID).FinishDate; }

                        dt_Finish = Calc_Finish;

                        if (dt_Finish < dt_MinStart)
                        {
                            dt_MinStart = dt_Finish;
                            dt_FinalStartDate = Calc_Finish;
                            maxFinishLinkType = TaskLinkType.FinishToFinish;
                        }
                        break;
                }

                iCounter++;
            }

            // Finish-type results: the anchor becomes the finish (an opening time is pulled back
            // to the previous closing), the start is worked back by simulated duration, and a
            // finish outside working time is then rebuilt forward from that start.
            if (maxFinishLinkType == TaskLinkType.FinishToStart || maxFinishLinkType == TaskLinkType.FinishToFinish)
            {
                cal_Dates.FinishDate = dt_FinalStartDate != DateTime.MaxValue ?
                    ConvertStartDateToFinishDate(p_Project, dt_FinalStartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid) : dt_FinalStartDate;
                cal_Dates.StartDate = CalculateCalendarDate(p_Project, cal_Dates.FinishDate,
                    p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration,
                    p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                cal_Dates.FinishDate = CheckDateIsInWorkingTimeAndRecalculate(p_Project, cal_Dates.FinishDate, cal_Dates.StartDate,
                    p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                    p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Finish);
            }
            else if (maxFinishLinkType == TaskLinkType.StartToStart && !p_TaskNodeList.GetByKey(p_TaskUid).IsMilestone)
            {
                // A start-to-start result becomes the start, moved off a closing time, and the
                // finish is worked forward from it.
                cal_Dates.StartDate = dt_FinalStartDate != DateTime.MaxValue ?
                ConvertFinishDateToStartDate(p_Project, dt_FinalStartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid) : dt_FinalStartDate;
                cal_Dates.FinishDate = CalculateCalendarDate(p_Project, cal_Dates.StartDate,
                    p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration,
                    p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Finish);
            }
            else if (maxFinishLinkType == TaskLinkType.StartToFinish && !p_TaskNodeList.GetByKey(p_TaskUid).IsMilestone)
            {
                // A start-to-finish result becomes the finish, with a closing time moved to the
                // next opening, and the start is worked back from it.
                cal_Dates.FinishDate = dt_FinalStartDate != DateTime.MaxValue ?
                ConvertFinishDateToStartDate(p_Project, dt_FinalStartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid) : dt_FinalStartDate;
                cal_Dates.StartDate = CalculateCalendarDate(p_Project, cal_Dates.FinishDate,
                    p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration,
                    p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
            }

            // A delay moves the start later and the finish is recomputed from it, whichever link
            // drove the dates.
            if (Utility.ShouldDelayAffectStartDate(p_UsePercentComplete, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDelay,
                p_TaskNodeList.GetByKey(p_TaskUid).PercentComplete))
            {
                cal_Dates.StartDate = CalculateStartDateDelay(p_Project, cal_Dates.StartDate,
                    p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDelay,
                    p_TaskNodeList.GetByKey(p_TaskUid).DurationInternal.TimeUnit);
                cal_Dates.FinishDate = CalculateCalendarDate(p_Project, cal_Dates.StartDate,
                    p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid, p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration,
                    p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Finish);
            }

            return cal_Dates;
        }

        //Function to  process those tasks that are classified as AsLateAsPossible
        internal static void ProcessAsLateAsPossibleTasks(Project p_Project, List<int> p_UniqueIDList,
            TaskNodeList p_TaskNodeList, bool p_UsePercentComplete, DateTime p_MaxFinishDate, DateTime p_MinStartDate)
        {
            // Each listed task is placed to finish as late as p_MaxFinishDate allows, then
            // adjusted by its successors and predecessors, and finally its successors are
            // rescheduled through NavigateTaskTree; AsLateAsPossibleEvaluated makes a second call
            // skip tasks already placed.
            for (int i = 0; i < p_UniqueIDList.Count(); i++)
            {
                int iTaskUID = p_UniqueIDList[i];
                if (p_TaskNodeList.GetByKey(iTaskUID).AsLateAsPossibleEvaluated) { continue; }
                if (!p_TaskNodeList.GetByKey(iTaskUID).AsLateAsPossibleEvaluated)
                {
                    // When percent complete is honoured, a task already under way keeps its actual
                    // start and only its finish follows the simulated duration; the later steps
                    // leave that start alone.
                    if (p_UsePercentComplete && p_TaskNodeList.GetByKey(iTaskUID).PercentComplete > 0)
                    {
                        p_TaskNodeList.GetByKey(iTaskUID).StartDate = p_TaskNodeList.GetByKey(iTaskUID).ActualStartDate;
                        p_TaskNodeList.GetByKey(iTaskUID).FinishDate = CalculateCalendarDate(p_Project,
                            p_TaskNodeList.GetByKey(iTaskUID).StartDate, p_TaskNodeList.GetByKey(iTaskUID).CalendarUid,
                            p_TaskNodeList.GetByKey(iTaskUID).SimulatedDuration, p_TaskNodeList.GetByKey(iTaskUID).DurationTimeUnitType,
                            CalendarDateCalcType.Finish);
                    }
                    else
                    {
                        // Otherwise the finish is the latest working moment at or before
                        // p_MaxFinishDate, and the start is worked back by simulated duration and
                        // moved off a closing time for non-milestones.
                        p_TaskNodeList.GetByKey(iTaskUID).FinishDate =
                        GetMaximumFinishDate(p_Project, p_MaxFinishDate, p_TaskNodeList.GetByKey(iTaskUID).CalendarUid);

                        p_TaskNodeList.GetByKey(iTaskUID).StartDate = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iTaskUID).FinishDate,
                            p_TaskNodeList.GetByKey(iTaskUID).CalendarUid, p_TaskNodeList.GetByKey(iTaskUID).SimulatedDuration,
                            p_TaskNodeList.GetByKey(iTaskUID).DurationTimeUnitType, CalendarDateCalcType.Start);

                        if (!p_TaskNodeList.GetByKey(iTaskUID).IsMilestone)
                        {
                            p_TaskNodeList.GetByKey(iTaskUID).StartDate =
                            ConvertFinishDateToStartDate(p_Project, p_TaskNodeList.GetByKey(iTaskUID).StartDate, p_TaskNodeList.GetByKey(iTaskUID).CalendarUid);
                        }
                    }

                    // The finish is then checked against working time and rebuilt forward from the
                    // start if it lies outside.
                    p_TaskNodeList.GetByKey(iTaskUID).FinishDate =
                        CheckDateIsInWorkingTimeAndRecalculate(p_Project, p_TaskNodeList.GetByKey(iTaskUID).FinishDate,
                        p_TaskNodeList.GetByKey(iTaskUID).StartDate, p_TaskNodeList.GetByKey(iTaskUID).SimulatedDuration,
                        p_TaskNodeList.GetByKey(iTaskUID).CalendarUid, p_TaskNodeList.GetByKey(iTaskUID).DurationTimeUnitType,
                        CalendarDateCalcType.Finish);

                    // Calc_MaxFinish holds the earliest start the predecessors allow; it stays
                    // MinValue when predecessors are not consulted, which turns off the adjustment
                    // further down.
                    DateTime Calc_MaxFinish = DateTime.MinValue;
                    if ((p_TaskNodeList.GetByKey(iTaskUID).ActivePredecessorUidList.Count() > 0)
                        && (!p_UsePercentComplete || !(p_TaskNodeList.GetByKey(iTaskUID).PercentComplete > 0)))
                    {
                        CalculatedDates cal_Dates =
                            CalculateTaskDatesBasedOnPredecessors(iTaskUID, p_Project, p_TaskNodeList, p_MinStartDate, p_UsePercentComplete);
                        switch (cal_Dates.MaxFinishLinkType)
                        {
                            // When predecessors require a later start than the ALAP position, the
                            // task takes the predecessor-driven dates. Otherwise the predecessor
                            // start is kept as a floor only if the task has successors; without
                            // them its own start is used, which the later adjustment leaves alone.
                            case TaskLinkType.FinishToStart:
                            case TaskLinkType.StartToStart:
                                if (p_TaskNodeList.GetByKey(iTaskUID).StartDate < cal_Dates.StartDate
                                    || (p_UsePercentComplete
                                        && p_TaskNodeList.GetByKey(iTaskUID).PercentComplete > 0))
                                {
                                    Calc_MaxFinish = cal_Dates.StartDate;
                                    //13-Nov-17 Not sure why it was coded this way, since in the if condition we are checking
                                    //start date smaller than start date or as late as possible and percent complete > 0.
                                    if (!p_UsePercentComplete || !(p_TaskNodeList.GetByKey(iTaskUID).PercentComplete > 0))
                                        p_TaskNodeList.GetByKey(iTaskUID).StartDate = cal_Dates.StartDate;
                                    p_TaskNodeList.GetByKey(iTaskUID).FinishDate = cal_Dates.FinishDate;
                                }
                                else if (p_TaskNodeList.GetByKey(iTaskUID).ActiveSuccessorUidList.Count() > 0)
                                { Calc_MaxFinish = cal_Dates.StartDate; }
                                else { Calc_MaxFinish = p_TaskNodeList.GetByKey(iTaskUID).StartDate; }

                                break;
                            // A finish-to-finish driver supplies its computed start as the floor;
                            // start-to-finish uses p_MaxFinishDate, which the adjustment below
                            // excludes.
                            case TaskLinkType.FinishToFinish: Calc_MaxFinish = cal_Dates.StartDate; break;
                            case TaskLinkType.StartToFinish: Calc_MaxFinish = p_MaxFinishDate; break;
                        }
                    }
                    else
                    {
                        // Without consulted predecessors, a finish earlier than the limit moves to
                        // the latest working time at or before it; the start is not recomputed
                        // here.
                        if (p_TaskNodeList.GetByKey(iTaskUID).FinishDate < p_MaxFinishDate
                            && (!p_UsePercentComplete || !(p_TaskNodeList.GetByKey(iTaskUID).PercentComplete > 0)))
                        {
                            p_TaskNodeList.GetByKey(iTaskUID).FinishDate =
                            GetMaximumFinishDate(p_Project, p_MaxFinishDate, p_TaskNodeList.GetByKey(iTaskUID).CalendarUid);
                        }
                    }

                    // With successors, the successor chain's ALAP placement is reset against
                    // p_MaxFinishDate first, and this task's dates are then recomputed from its
                    // successors.
                    if ((p_TaskNodeList.GetByKey(iTaskUID).ActiveSuccessorUidList.Count() > 0)
                        && (!p_UsePercentComplete || !(p_TaskNodeList.GetByKey(iTaskUID).PercentComplete > 0)))
                    {
                        ResetTaskSuccessor(p_Project, p_TaskNodeList.GetByKey(iTaskUID).ActiveSuccessorUidList, p_MaxFinishDate, p_TaskNodeList,
                            p_UsePercentComplete);
                        CalculatedDates cal_Dates =
                            CalculateTaskDatesBasedOnSuccessors(iTaskUID, p_Project, p_TaskNodeList, p_UsePercentComplete);
                        // If a finish-to-start successor drives, every successor's
                        // DependencyEvaluated is cleared so NavigateTaskTree recomputes them from
                        // this task's new dates.
                        if (cal_Dates.MaxFinishLinkType == TaskLinkType.FinishToStart)
                        {
                            for (int j = 0; j < p_TaskNodeList.GetByKey(iTaskUID).ActiveSuccessorUidList.Count; j++)
                            {
                                p_TaskNodeList.
                                    GetByKey(p_TaskNodeList.GetByKey(iTaskUID).ActiveSuccessorUidList[j]).DependencyEvaluated = false;
                            }
                        }
                        if (!p_UsePercentComplete || !(p_TaskNodeList.GetByKey(iTaskUID).PercentComplete > 0))
                            p_TaskNodeList.GetByKey(iTaskUID).StartDate = cal_Dates.StartDate;
                        p_TaskNodeList.GetByKey(iTaskUID).FinishDate = cal_Dates.FinishDate;
                    }

                    // The predecessor floor is applied last: if it is later than the current start
                    // and is not the project limit, the start moves to it and the finish follows
                    // by simulated duration.
                    if (Calc_MaxFinish > p_TaskNodeList.GetByKey(iTaskUID).StartDate && Calc_MaxFinish != p_MaxFinishDate)
                    {
                        if (!p_UsePercentComplete || !(p_TaskNodeList.GetByKey(iTaskUID).PercentComplete > 0))
                            p_TaskNodeList.GetByKey(iTaskUID).StartDate = Calc_MaxFinish;

                        p_TaskNodeList.GetByKey(iTaskUID).FinishDate = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iTaskUID).StartDate,
                            p_TaskNodeList.GetByKey(iTaskUID).CalendarUid, p_TaskNodeList.GetByKey(iTaskUID).SimulatedDuration,
                            p_TaskNodeList.GetByKey(iTaskUID).DurationTimeUnitType, CalendarDateCalcType.Finish);
                    }

                    // Successors are then rescheduled from the new dates; only those whose
                    // DependencyEvaluated is clear get recomputed.
                    NavigateTaskTree(p_Project, p_TaskNodeList.GetByKey(iTaskUID).ActiveSuccessorUidList,
                        p_TaskNodeList, p_UsePercentComplete, p_MinStartDate);
                    p_TaskNodeList.GetByKey(iTaskUID).AsLateAsPossibleEvaluated = true;
                }
            }
        }

        //Function to reset task dates based on successors
        internal static void ResetTaskSuccessor(Project p_Project, List<int> p_UniqueIDList, DateTime p_ProjectFinishDate,
            TaskNodeList p_TaskNodeList, bool p_UsePercentComplete)
        {
            // Same depth-first driver as BackwardPass, over ALAPSuccEvaluated and
            // ResetTaskSuccessor_Each: a returned UID is processed next, and a starting task is
            // retried until a call on it returns -1 straight away.
            int iSelectedUID, iTaskUID;
            bool booUpdate;
            int i = 0;
            while (i < p_UniqueIDList.Count)
            {
                booUpdate = false; iSelectedUID = p_UniqueIDList[i]; iTaskUID = iSelectedUID;
                // As in BackwardPass, the counter caps how many successor hops one starting task
                // may take; when it reaches the cap the outer loop moves on to the next task.
                int iCounter = 0;
                while (iTaskUID != -1 && iCounter < MAX_RECURSION_COUNT)
                {
                    iTaskUID = ResetTaskSuccessor_Each(p_Project, iTaskUID, p_ProjectFinishDate, p_TaskNodeList, p_UsePercentComplete);
                    if (iTaskUID != -1) { booUpdate = true; }
                    iCounter++;
                }
                if (!booUpdate || iCounter >= MAX_RECURSION_COUNT) { i++; }
            }
        }

        internal static int ResetTaskSuccessor_Each(Project p_Project, int p_Uid, DateTime p_ProjectFinishDate,
            TaskNodeList p_TaskNodeList, bool p_UsePercentComplete)
        {
            try
            {
                // Each task is placed once until ALAPSuccEvaluated is cleared; an evaluated task
                // returns -1 at once.
                if (!p_TaskNodeList.GetByKey(p_Uid).ALAPSuccEvaluated)
                {
                    // A task with no successors is pushed to finish at p_ProjectFinishDate, with
                    // its start worked back by Duration (not simulated) and moved off a closing
                    // time unless it is a milestone.
                    if (p_TaskNodeList.GetByKey(p_Uid).ActiveSuccessorUidList?.Count == 0)
                    {
                        p_TaskNodeList.GetByKey(p_Uid).FinishDate = p_ProjectFinishDate;
                        p_TaskNodeList.GetByKey(p_Uid).StartDate = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(p_Uid).FinishDate,
                            p_TaskNodeList.GetByKey(p_Uid).CalendarUid, p_TaskNodeList.GetByKey(p_Uid).Duration,
                            p_TaskNodeList.GetByKey(p_Uid).DurationTimeUnitType, CalendarDateCalcType.Start);
                        if (!p_TaskNodeList.GetByKey(p_Uid).IsMilestone)
                        {
                            p_TaskNodeList.GetByKey(p_Uid).StartDate = ConvertFinishDateToStartDate(p_Project, p_TaskNodeList.GetByKey(p_Uid).StartDate,
                                p_TaskNodeList.GetByKey(p_Uid).CalendarUid);
                        }
                    }
                    else
                    {
                        foreach (int iSuccUID in p_TaskNodeList.GetByKey(p_Uid).ActiveSuccessorUidList)
                        {
                            // An unplaced successor is returned so the driver places it first, as
                            // in BackwardPass_Each.
                            if (!p_TaskNodeList.GetByKey(iSuccUID).ALAPSuccEvaluated)
                            {
                                return iSuccUID;
                            }
                            else
                            {
                                // A placed successor that has successors of its own is recomputed
                                // from them; one without is pushed to the project finish with its
                                // start worked back by Duration.
                                if (p_TaskNodeList.GetByKey(iSuccUID).ActiveSuccessorUidList.Count > 0)
                                {
                                    CalculatedDates cal_Dates =
                                        CalculateTaskDatesBasedOnSuccessors(iSuccUID, p_Project, p_TaskNodeList, p_UsePercentComplete);
                                    p_TaskNodeList.GetByKey(iSuccUID).FinishDate = cal_Dates.FinishDate;
                                    p_TaskNodeList.GetByKey(iSuccUID).StartDate = cal_Dates.StartDate;
                                }
                                else
                                {
                                    p_TaskNodeList.GetByKey(iSuccUID).FinishDate = p_ProjectFinishDate;
                                    p_TaskNodeList.GetByKey(iSuccUID).StartDate = CalculateCalendarDate(p_Project, p_TaskNodeList.GetByKey(iSuccUID).FinishDate,
                                        p_TaskNodeList.GetByKey(iSuccUID).CalendarUid, p_TaskNodeList.GetByKey(iSuccUID).Duration,
                                        p_TaskNodeList.GetByKey(iSuccUID).DurationTimeUnitType, CalendarDateCalcType.Start);

                                    if (!p_TaskNodeList.GetByKey(p_Uid).IsMilestone)
                                    {
                                        p_TaskNodeList.GetByKey(p_Uid).StartDate = ConvertFinishDateToStartDate(p_Project, p_TaskNodeList.GetByKey(p_Uid).StartDate,
                                            p_TaskNodeList.GetByKey(p_Uid).CalendarUid);
                                    }
                                }
                            }
                        }
                        //Updating Result 
                        CalculatedDates cal_Dates1 = CalculateTaskDatesBasedOnSuccessors(p_Uid, p_Project, p_TaskNodeList, p_UsePercentComplete);
                        // Finally this task's dates are recomputed from its successors' updated
                        // dates.
                        p_TaskNodeList.GetByKey(p_Uid).FinishDate = cal_Dates1.FinishDate;
                        p_TaskNodeList.GetByKey(p_Uid).StartDate = cal_Dates1.StartDate;
                    }

                    p_TaskNodeList.GetByKey(p_Uid).ALAPSuccEvaluated = true;
                }
            }
            catch (Exception exp)
            {
                throw exp;
            }
            return -1;
        }

        //Function to navigate through the task tree
        internal static void NavigateTaskTree(Project p_Project, List<int> p_UniqueIDList,
            TaskNodeList p_TaskNodeList, bool p_UsePercentComplete, DateTime p_MinStartDate,
            List<int> p_VisitedUIDs = null)
        {
            // Walks from the given tasks back through predecessors and down through summary
            // children, so each task's dates are computed after its predecessors'. p_VisitedUIDs
            // is shared by every recursive call and lets a task skip predecessors it has already
            // entered.
            try
            {
                if (p_VisitedUIDs == null) p_VisitedUIDs = new List<int>();

                int iUID;
                for (int iTaskCounter = 0; iTaskCounter < p_UniqueIDList.Count(); iTaskCounter++)
                {
                    iUID = p_UniqueIDList[iTaskCounter];
                    // A summary not yet evaluated first walks all its children, then all its
                    // predecessors, active or not.
                    if (p_TaskNodeList.GetByKey(iUID).IsSummary)
                    {
                        if (!p_TaskNodeList.GetByKey(iUID).SummaryEvaluted)
                        {
                            if (p_TaskNodeList.GetByKey(iUID).ChildrenUidList.Count() > 0)
                            {
                                NavigateTaskTree(p_Project, p_TaskNodeList.GetByKey(iUID).ChildrenUidList,
                                    p_TaskNodeList, p_UsePercentComplete, p_MinStartDate, p_VisitedUIDs);
                            }

                            if (p_TaskNodeList.GetByKey(iUID).PredecessorUidList.Count() > 0)
                            {
                                NavigateTaskTree(p_Project, p_TaskNodeList.GetByKey(iUID).PredecessorUidList,
                                    p_TaskNodeList, p_UsePercentComplete, p_MinStartDate, p_VisitedUIDs);
                            }
                        }

                        // The roll-up below runs on every visit, evaluated or not, so a summary
                        // reflects its children's current dates: the earliest child start that is
                        // not MinValue (MinValue if there is none) and the latest child finish.
                        DateTime dat_MinStart = DateTime.MinValue;
                        DateTime dat_MaxFinish = DateTime.MinValue;
                        DateTime dat_FinalMinStart = DateTime.MaxValue;
                        if (p_TaskNodeList.GetByKey(iUID).ActiveChildrenUidList.Count > 0)
                        {
                            foreach (int iSumUID in p_TaskNodeList.GetByKey(iUID).ActiveChildrenUidList)
                            {
                                if (dat_FinalMinStart > p_TaskNodeList.GetByKey(iSumUID).StartDate
                                    && p_TaskNodeList.GetByKey(iSumUID).StartDate != DateTime.MinValue)
                                {
                                    dat_FinalMinStart = p_TaskNodeList.GetByKey(iSumUID).StartDate;
                                }

                                if (dat_MaxFinish < p_TaskNodeList.GetByKey(iSumUID).FinishDate)
                                { dat_MaxFinish = p_TaskNodeList.GetByKey(iSumUID).FinishDate; }
                            }
                            p_TaskNodeList.GetByKey(iUID).StartDate
                                = (dat_FinalMinStart == DateTime.MaxValue) ? DateTime.MinValue : dat_FinalMinStart;
                            p_TaskNodeList.GetByKey(iUID).FinishDate = dat_MaxFinish;
                        }
                        // Active predecessors override the rolled-up start with their latest
                        // finish.
                        if (p_TaskNodeList.GetByKey(iUID).ActivePredecessorUidList.Count > 0)
                        {
                            foreach (int iPredUID in p_TaskNodeList.GetByKey(iUID).ActivePredecessorUidList)
                            {
                                if (dat_MinStart < p_TaskNodeList.GetByKey(iPredUID).FinishDate)
                                {
                                    dat_MinStart = p_TaskNodeList.GetByKey(iPredUID).FinishDate;
                                }
                            }
                            p_TaskNodeList.GetByKey(iUID).StartDate = dat_MinStart;
                        }

                        p_TaskNodeList.GetByKey(iUID).SummaryEvaluted = true;
                    }
                    else
                    {
                        if (p_TaskNodeList.GetByKey(iUID).IsSummary == false)
                        {

                            // A leaf is computed once until DependencyEvaluated is cleared, as
                            // ProcessAsLateAsPossibleTasks does for successors.
                            if (!p_TaskNodeList.GetByKey(iUID).DependencyEvaluated)
                            {
                                if (p_TaskNodeList.GetByKey(iUID).ActivePredecessorUidList.Count == 0)
                                {
                                    // Without active predecessors an ALAP task starts at
                                    // p_MinStartDate and any other task at its original start,
                                    // before any delay.
                                    if (p_TaskNodeList.GetByKey(iUID).ConstraintType == ConstraintType.AsLateAsPossible)
                                    {
                                        p_TaskNodeList.GetByKey(iUID).StartDate
                                            = p_MinStartDate;
                                    }
                                    else
                                    {
                                        p_TaskNodeList.GetByKey(iUID).StartDate
                                            = p_TaskNodeList.GetByKey(iUID).StartDateOriginal;
                                    }

                                    if (Utility.ShouldDelayAffectStartDate(p_UsePercentComplete,
                                        p_TaskNodeList.GetByKey(iUID).SimulatedDelay,
                                        p_TaskNodeList.GetByKey(iUID).PercentComplete))
                                    {
                                        p_TaskNodeList.GetByKey(iUID).StartDate = CalculateStartDateDelay(p_Project,
                                            p_TaskNodeList.GetByKey(iUID).StartDate, p_TaskNodeList.GetByKey(iUID).CalendarUid,
                                            p_TaskNodeList.GetByKey(iUID).SimulatedDelay, p_TaskNodeList.GetByKey(iUID).DurationInternal.TimeUnit);
                                    }

                                    // Only when percent complete is honoured and the task is
                                    // unfinished is the finish recomputed from the simulated
                                    // duration; otherwise the original finish is kept.
                                    if (p_UsePercentComplete
                                        && p_TaskNodeList.GetByKey(iUID).PercentComplete < 100)
                                    {
                                        p_TaskNodeList.GetByKey(iUID).FinishDate = CalculateCalendarDate(p_Project,
                                            p_TaskNodeList.GetByKey(iUID).StartDate, p_TaskNodeList.GetByKey(iUID).CalendarUid,
                                            p_TaskNodeList.GetByKey(iUID).SimulatedDuration, p_TaskNodeList.GetByKey(iUID).DurationTimeUnitType,
                                            CalendarDateCalcType.Finish);
                                    }
                                    else
                                    {
                                        p_TaskNodeList.GetByKey(iUID).FinishDate
                                            = p_TaskNodeList.GetByKey(iUID).FinishDateOriginal;
                                    }
                                }
                                else
                                {
                                    // The full predecessor list is copied so entries can be
                                    // removed without changing the node's own list.
                                    List<int> preds = new List<int>(p_TaskNodeList.GetByKey(iUID).PredecessorUidList);
                                    //all the visited ones are added as the first since we go back a level
                                    p_VisitedUIDs.Add(iUID);
                                    //remove any tasks that have already been 'visited' because we would have already recorded this data previously
                                    foreach(int predUID in p_TaskNodeList.GetByKey(iUID).PredecessorUidList)
                                    {
                                        // A predecessor is skipped when the entry just before its
                                        // last appearance in p_VisitedUIDs is this task, meaning
                                        // it was already entered from here. E.g. task 7 with
                                        // predecessor 5 that has predecessors of its own: the
                                        // first visit leaves [7, 5, ...]; on a revisit 7 is
                                        // appended again, 5's last index is 1 and is preceded by
                                        // 7, so 5 is dropped. A predecessor at index 0 is never
                                        // dropped.
                                        int lastIndex = p_VisitedUIDs.LastIndexOf(predUID);
                                        if (lastIndex > 0)
                                        {
                                            int previousVisisted = p_VisitedUIDs[lastIndex - 1];
                                            if (previousVisisted == iUID)
                                                preds.Remove(predUID);
                                        }
                                    }                                    
                                    NavigateTaskTree(p_Project, preds,
                                        p_TaskNodeList, p_UsePercentComplete, p_MinStartDate, p_VisitedUIDs);
                                    // Started tasks keep their actual start; an unfinished one
                                    // gets a finish from its simulated duration and a finished one
                                    // its actual finish.
                                    if (p_UsePercentComplete && p_TaskNodeList.GetByKey(iUID).PercentComplete > 0)
                                    {
                                        p_TaskNodeList.GetByKey(iUID).StartDate = p_TaskNodeList.GetByKey(iUID).ActualStartDate;
                                        if (p_UsePercentComplete
                                            && p_TaskNodeList.GetByKey(iUID).PercentComplete < 100)
                                        {
                                            p_TaskNodeList.GetByKey(iUID).FinishDate = CalculateCalendarDate(p_Project,
                                                p_TaskNodeList.GetByKey(iUID).StartDate, p_TaskNodeList.GetByKey(iUID).CalendarUid,
                                                p_TaskNodeList.GetByKey(iUID).SimulatedDuration, p_TaskNodeList.GetByKey(iUID).DurationTimeUnitType,
                                                CalendarDateCalcType.Finish);
                                        }
                                        else
                                        {
                                            p_TaskNodeList.GetByKey(iUID).FinishDate = p_TaskNodeList.GetByKey(iUID).ActualFinishDate;
                                        }
                                    }
                                    else
                                    {
                                        // All other tasks take the dates driven by their
                                        // predecessors.
                                        CalculatedDates cal_Dates =
                                            CalculateTaskDatesBasedOnPredecessors(iUID, p_Project, p_TaskNodeList, p_MinStartDate, p_UsePercentComplete);
                                        p_TaskNodeList.GetByKey(iUID).StartDate = cal_Dates.StartDate;
                                        p_TaskNodeList.GetByKey(iUID).FinishDate = cal_Dates.FinishDate;
                                    }
                                }

                                // Constraints apply only to tasks that have not started when
                                // percent complete is honoured, so actual dates are never moved by
                                // a constraint.
                                if (!p_UsePercentComplete || !(p_TaskNodeList.GetByKey(iUID).PercentComplete > 0))
                                {
                                    ApplyTaskConstraint(p_Project, p_TaskNodeList, iUID, p_UsePercentComplete);
                                }

                                p_TaskNodeList.GetByKey(iUID).DependencyEvaluated = true;
                            }
                        }
                    }
                }
            }
            catch { throw; }
        }

        /// <summary>
        /// Moves predecessor-driven dates to satisfy the task's constraint. Must constraints set
        /// the date outright; the no-earlier and no-later constraints move a date only when it
        /// breaks the bound, and the other end follows by simulated duration. ASAP and any type
        /// without a case leave the dates as they are.
        /// </summary>
        internal static void ApplyTaskConstraint(Project p_Project, TaskNodeList p_TaskNodeList, int p_TaskUid,
            bool p_UsePercentComplete)
        {
            switch (p_TaskNodeList.GetByKey(p_TaskUid).ConstraintType)
            {
                case ConstraintType.MustStartOn:
                    p_TaskNodeList.GetByKey(p_TaskUid).StartDate = p_TaskNodeList.GetByKey(p_TaskUid).ConstraintDate;
                    p_TaskNodeList.GetByKey(p_TaskUid).FinishDate = CalculateCalendarDate(p_Project,
                        p_TaskNodeList.GetByKey(p_TaskUid).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                        p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration, p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType,
                        CalendarDateCalcType.Finish);
                    break;

                case ConstraintType.MustFinishOn:
                    p_TaskNodeList.GetByKey(p_TaskUid).FinishDate = p_TaskNodeList.GetByKey(p_TaskUid).ConstraintDate;
                    p_TaskNodeList.GetByKey(p_TaskUid).StartDate = CalculateCalendarDate(p_Project,
                        p_TaskNodeList.GetByKey(p_TaskUid).FinishDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                        p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration, p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType,
                        CalendarDateCalcType.Start);
                    break;

                case ConstraintType.StartNoEarlierThan:
                    if (p_TaskNodeList.GetByKey(p_TaskUid).StartDate < p_TaskNodeList.GetByKey(p_TaskUid).ConstraintDate)
                    {
                        p_TaskNodeList.GetByKey(p_TaskUid).StartDate = p_TaskNodeList.GetByKey(p_TaskUid).ConstraintDate;
                        p_TaskNodeList.GetByKey(p_TaskUid).FinishDate = CalculateCalendarDate(p_Project,
                            p_TaskNodeList.GetByKey(p_TaskUid).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration, p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType,
                            CalendarDateCalcType.Finish);
                        // A start pushed to the constraint date that falls outside working time is
                        // rebuilt by working Duration back from the new finish and moving it off a
                        // closing time.
                        p_TaskNodeList.GetByKey(p_TaskUid).StartDate = CheckDateIsInWorkingTimeAndRecalculate(p_Project,
                            p_TaskNodeList.GetByKey(p_TaskUid).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).FinishDate,
                            p_TaskNodeList.GetByKey(p_TaskUid).Duration, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                    }
                    break;

                case ConstraintType.StartNoLaterThan:
                    if (p_TaskNodeList.GetByKey(p_TaskUid).StartDate > p_TaskNodeList.GetByKey(p_TaskUid).ConstraintDate)
                    {
                        p_TaskNodeList.GetByKey(p_TaskUid).StartDate = p_TaskNodeList.GetByKey(p_TaskUid).ConstraintDate;
                        p_TaskNodeList.GetByKey(p_TaskUid).FinishDate = CalculateCalendarDate(p_Project,
                            p_TaskNodeList.GetByKey(p_TaskUid).StartDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration, p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType,
                            CalendarDateCalcType.Finish);
                    }
                    break;

                case ConstraintType.FinishNoEarlierThan:
                    if (p_TaskNodeList.GetByKey(p_TaskUid).FinishDate < p_TaskNodeList.GetByKey(p_TaskUid).ConstraintDate)
                    {
                        p_TaskNodeList.GetByKey(p_TaskUid).FinishDate = p_TaskNodeList.GetByKey(p_TaskUid).ConstraintDate;
                        p_TaskNodeList.GetByKey(p_TaskUid).StartDate = CalculateCalendarDate(p_Project,
                            p_TaskNodeList.GetByKey(p_TaskUid).FinishDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration, p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType,
                            CalendarDateCalcType.Start);
                    }
                    break;

                case ConstraintType.FinishNoLaterThan:
                    if (p_TaskNodeList.GetByKey(p_TaskUid).FinishDate > p_TaskNodeList.GetByKey(p_TaskUid).ConstraintDate)
                    {
                        p_TaskNodeList.GetByKey(p_TaskUid).FinishDate = p_TaskNodeList.GetByKey(p_TaskUid).ConstraintDate;
                        p_TaskNodeList.GetByKey(p_TaskUid).StartDate = CalculateCalendarDate(p_Project,
                            p_TaskNodeList.GetByKey(p_TaskUid).FinishDate, p_TaskNodeList.GetByKey(p_TaskUid).CalendarUid,
                            p_TaskNodeList.GetByKey(p_TaskUid).SimulatedDuration,
                            p_TaskNodeList.GetByKey(p_TaskUid).DurationTimeUnitType, CalendarDateCalcType.Start);
                    }
                    break;

                case ConstraintType.AsLateAsPossible:
                    //No code required. This is the method called after Early dates calculation
                    break;
            }
        }

        //Function to return the earliest task start date
        internal static DateTime GetEarliestTaskStartDate(TaskNodeList p_TaskNodeList)
        {
            // Summaries and inactive tasks map to MaxValue so they never win; if every task is
            // excluded the result is MaxValue, and an empty list makes Enumerable.Min throw
            // InvalidOperationException.
            return p_TaskNodeList.Min(x => (x.IsSummary || !x.IsActive) ? DateTime.MaxValue : x.StartDate);
        }

        //Function to return the latest task finish date
        internal static DateTime GetLatestTaskFinishDate(TaskNodeList p_TaskNodeList)
        {
            // Excluded tasks map to MinValue, which is what comes back when no task qualifies; an
            // empty list makes Enumerable.Max throw InvalidOperationException.
            return p_TaskNodeList.Max(x => (x.IsSummary || !x.IsActive) ? DateTime.MinValue : x.FinishDate);
        }

        #region Classes to hold Project and task date values
 
        //Class to aggregate minimum and maximum dates for late start/late finish
        internal class ProjectSummary_LateDates
        {
            public ProjectSummary_LateDates()
            {
                // The sentinels start the fold: any real date replaces them at its first
                // comparison, and an empty list returns them unchanged.
                MinLateStart = DateTime.MaxValue;
                MaxLateFinish = DateTime.MinValue;
            }
            public DateTime MinLateStart { get; set; }
            public DateTime MaxLateFinish { get; set; }
        }

        //Class to hold project cost, min/max start and finish dates
        internal class ProjectSummary_Dates
        {
            public ProjectSummary_Dates()
            {
                // Same sentinels as the late-date holder, and Cost starts at zero, so an empty
                // list yields an empty window and no cost.
                MinStartDate = DateTime.MaxValue; MaxFinishDate = DateTime.MinValue;
            }
            public DateTime MinStartDate { get; set; }
            public DateTime MaxFinishDate { get; set; }
            public decimal Cost { get; set; }
        }

        /// <summary>
        /// Result of the predecessor- and successor-driven date calculations. Both dates default to
        /// DateTime.MinValue, and MaxFinishLinkType records which link type drove the result,
        /// starting as finish-to-start.
        /// </summary>
        internal class CalculatedDates
        {
            internal DateTime StartDate;
            internal DateTime FinishDate;
            internal TaskLinkType MaxFinishLinkType = TaskLinkType.FinishToStart;
        }
        #endregion
    }
}
