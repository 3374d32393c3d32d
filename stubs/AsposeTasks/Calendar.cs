// Stands in for Aspose.Tasks: working-time calendars (week days, exceptions, base calendar) and the date arithmetic on them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Aspose.Tasks
{
    public class WorkingTime
    {
        public WorkingTime(DateTime p_From, DateTime p_To) { From = p_From; To = p_To; }
        public DateTime From { get; }
        public DateTime To { get; }
    }

    public class WorkingTimeCollection : IEnumerable<WorkingTime>
    {
        private readonly List<WorkingTime> m_Items;
        internal WorkingTimeCollection(IEnumerable<WorkingTime> p_Items) { m_Items = p_Items.ToList(); }
        public int Count => m_Items.Count;
        public WorkingTime this[int p_Index] => m_Items[p_Index];
        public IEnumerator<WorkingTime> GetEnumerator() => m_Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public struct WorkUnit
    {
        internal WorkUnit(TimeSpan p_Hours) { WorkingHours = p_Hours; }
        public TimeSpan WorkingHours { get; }
    }

    internal class CalendarException
    {
        internal DateTime FromDate, ToDate;
        internal List<TimeSpan[]> Times = new List<TimeSpan[]>();
    }

    public class Calendar
    {
        private const int MaxDays = 36600;
        internal readonly Dictionary<DayOfWeek, List<TimeSpan[]>> WeekDays = new Dictionary<DayOfWeek, List<TimeSpan[]>>();
        internal readonly List<CalendarException> Exceptions = new List<CalendarException>();

        public int Uid { get; internal set; }
        public string Name { get; internal set; }
        public Calendar BaseCalendar { get; internal set; }

        /// <summary>The standard calendar: Monday to Friday, 8:00-12:00 and 13:00-17:00.</summary>
        internal static Calendar MakeStandard(int p_Uid, string p_Name)
        {
            var cal = new Calendar { Uid = p_Uid, Name = p_Name };
            for (var d = DayOfWeek.Monday; d <= DayOfWeek.Friday; d++)
                cal.WeekDays[d] = new List<TimeSpan[]> { new[] { TimeSpan.FromHours(8), TimeSpan.FromHours(12) }, new[] { TimeSpan.FromHours(13), TimeSpan.FromHours(17) } };
            cal.WeekDays[DayOfWeek.Saturday] = new List<TimeSpan[]>();
            cal.WeekDays[DayOfWeek.Sunday] = new List<TimeSpan[]>();
            return cal;
        }

        private List<TimeSpan[]> TimesOf(DateTime p_Day)
        {
            var ex = Exceptions.LastOrDefault(e => e.FromDate.Date <= p_Day && p_Day <= e.ToDate.Date);
            if (ex != null) return ex.Times;
            if (WeekDays.TryGetValue(p_Day.DayOfWeek, out var times)) return times;
            return BaseCalendar != null ? BaseCalendar.TimesOf(p_Day) : new List<TimeSpan[]>();
        }

        public WorkingTimeCollection GetWorkingTimes(DateTime p_Date)
        {
            DateTime day = p_Date.Date;
            return new WorkingTimeCollection(TimesOf(day).Select(t => new WorkingTime(day + t[0], day + t[1])));
        }

        public DateTime GetNextWorkingDayStart(DateTime p_Date)
        {
            for (int i = 1; i < MaxDays; i++)
            {
                var times = GetWorkingTimes(p_Date.Date.AddDays(i));
                if (times.Count > 0) return times[0].From;
            }
            throw new InvalidOperationException("Calendar '" + Name + "' has no working time.");
        }

        public DateTime GetPreviousWorkingDayEnd(DateTime p_Date)
        {
            for (int i = 1; i < MaxDays; i++)
            {
                var times = GetWorkingTimes(p_Date.Date.AddDays(-i));
                if (times.Count > 0) return times[times.Count - 1].To;
            }
            throw new InvalidOperationException("Calendar '" + Name + "' has no working time.");
        }

        /// <summary>Adds the duration's working time to the start, through the working periods (calendar time for elapsed units).</summary>
        public DateTime GetFinishDateByStartAndWork(DateTime p_Start, Duration p_Work)
        {
            if (p_Work.IsElapsed) return p_Start + p_Work.TimeSpan;
            return Walk(p_Start, p_Work.TimeSpan.TotalMinutes);
        }

        public DateTime GetStartDateFromFinishAndDuration(DateTime p_Finish, Duration p_Duration)
        {
            if (p_Duration.IsElapsed) return p_Finish - p_Duration.TimeSpan;
            return Walk(p_Finish, -p_Duration.TimeSpan.TotalMinutes);
        }

        private DateTime Walk(DateTime p_From, double p_Minutes)
        {
            if (p_Minutes == 0) return p_From;
            bool forward = p_Minutes > 0;
            double left = Math.Abs(p_Minutes);
            for (int i = 0; i < MaxDays; i++)
            {
                var periods = GetWorkingTimes(p_From.Date.AddDays(forward ? i : -i)).ToList();
                if (!forward) periods.Reverse();
                foreach (var wt in periods)
                {
                    DateTime s = forward ? (wt.From > p_From ? wt.From : p_From) : wt.From;
                    DateTime e = forward ? wt.To : (wt.To < p_From ? wt.To : p_From);
                    if (e <= s) continue;
                    double avail = (e - s).TotalMinutes;
                    if (left <= avail) return forward ? s.AddMinutes(left) : e.AddMinutes(-left);
                    left -= avail;
                }
            }
            throw new InvalidOperationException("Calendar '" + Name + "' has no working time.");
        }

        /// <summary>Working time between two dates; zero when the finish is not after the start.</summary>
        public WorkUnit GetWorkingHours(DateTime p_Start, DateTime p_Finish)
        {
            double minutes = 0;
            for (DateTime day = p_Start.Date; day <= p_Finish; day = day.AddDays(1))
                foreach (var wt in GetWorkingTimes(day))
                {
                    DateTime s = wt.From > p_Start ? wt.From : p_Start, e = wt.To < p_Finish ? wt.To : p_Finish;
                    if (e > s) minutes += (e - s).TotalMinutes;
                }
            return new WorkUnit(TimeSpan.FromMinutes(minutes));
        }
    }

    public class CalendarCollection : IEnumerable<Calendar>
    {
        private readonly List<Calendar> m_Items = new List<Calendar>();
        internal void Add(Calendar p_Calendar) => m_Items.Add(p_Calendar);
        internal void Clear() => m_Items.Clear();
        public int Count => m_Items.Count;
        public Calendar GetByUid(int p_Uid) => m_Items.FirstOrDefault(c => c.Uid == p_Uid);
        public IEnumerator<Calendar> GetEnumerator() => m_Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
