// Stands in for Aspose.Tasks: a duration (working time held as a TimeSpan) in a display unit, converted with the
// project's minutes per day, minutes per week and days per month.
using System;

namespace Aspose.Tasks
{
    public struct Duration
    {
        private readonly double m_MinutesPerDay, m_MinutesPerWeek, m_DaysPerMonth;

        internal Duration(TimeSpan p_TimeSpan, TimeUnitType p_Unit, double p_MinutesPerDay, double p_MinutesPerWeek, double p_DaysPerMonth)
        {
            TimeSpan = p_TimeSpan;
            TimeUnit = p_Unit;
            m_MinutesPerDay = p_MinutesPerDay;
            m_MinutesPerWeek = p_MinutesPerWeek;
            m_DaysPerMonth = p_DaysPerMonth;
        }

        public TimeSpan TimeSpan { get; }
        public TimeUnitType TimeUnit { get; }
        public bool IsElapsed => TimeUnit.ToString().StartsWith("Elapsed");
        public bool IsEstimated => TimeUnit.ToString().EndsWith("Estimated");

        /// <summary>Minutes in one unit; elapsed units count calendar time (24 hours a day, 7 days a week).</summary>
        internal static double MinutesPerUnit(TimeUnitType p_Unit, double p_MinutesPerDay, double p_MinutesPerWeek, double p_DaysPerMonth)
        {
            string name = p_Unit.ToString().Replace("Estimated", "");
            bool elapsed = name.StartsWith("Elapsed");
            switch (name.Replace("Elapsed", ""))
            {
                case "Minute": return 1;
                case "Hour": return 60;
                case "Day": return elapsed ? 1440 : p_MinutesPerDay;
                case "Week": return elapsed ? 10080 : p_MinutesPerWeek;
                case "Month": return elapsed ? 43200 : p_DaysPerMonth * p_MinutesPerDay;
                case "Year": return 12 * p_DaysPerMonth * p_MinutesPerDay;
                default: return 60; // Null, Undefined and Percent carry no unit of their own: hours
            }
        }

        internal double MinutesPerUnit(TimeUnitType p_Unit) => MinutesPerUnit(p_Unit, m_MinutesPerDay, m_MinutesPerWeek, m_DaysPerMonth);

        public double ToDouble()
        {
            double per = MinutesPerUnit(TimeUnit);
            return per == 0 ? 0 : TimeSpan.TotalMinutes / per;
        }

        public Duration Convert(TimeUnitType p_Unit) => new Duration(TimeSpan, p_Unit, m_MinutesPerDay, m_MinutesPerWeek, m_DaysPerMonth);

        public override bool Equals(object p_Other)
        {
            if (p_Other is Duration d) return d.TimeSpan == TimeSpan && d.TimeUnit == TimeUnit;
            if (p_Other is IConvertible) return ToDouble() == System.Convert.ToDouble(p_Other);
            return false;
        }

        public override int GetHashCode() => TimeSpan.GetHashCode();
        public override string ToString() => ToDouble().ToString("0.##") + " " + TimeUnit;
    }
}
