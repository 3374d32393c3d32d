/*
 * Settable container of per-task results: for start date, finish date and duration it holds
 * minimum, maximum, mean, median, StdDev, LowerP, UpperP, original and iteration values, plus
 * flags and a CriticalIndex. The shown code computes none of these values and enforces no relation
 * between them. Callers must fill each property themselves.
 */
using System;

namespace Galvator.Risk.SRA
{
    public class TaskStatistics
    {
        public string Name { get; set; }
        public string PredecessorDisplay { get; set; }
        public bool IsMilestone { get; set; }
        public bool IsCritical { get; set; }
        public double PercentComplete { get; set; }

        public bool IsActive { get; set; }
        public bool IsCriticalIteration { get; set; }

        /// <summary>
        /// Cell reference strings are plain text with no format check.
        /// </summary>
        public string StartDateCellRef { get; set; }
        public DateTime StartDateMinimum { get; set; }
        public DateTime StartDateMaximum { get; set; }
        public DateTime StartDateMean { get; set; }
        public DateTime StartDateMedian { get; set; }
        /// <summary>
        /// The spread is a double rather than a DateTime or TimeSpan, so its unit is not fixed by
        /// this class.
        /// </summary>
        public double StartDateStdDev { get; set; }
        public DateTime StartDateLowerP { get; set; }
        public DateTime StartDateUpperP { get; set; }
        public DateTime StartDateOriginal { get; set; }
        public DateTime StartDateIteration { get; set; }
        public double StartDateOriginalXtoP { get; set; }

        public string FinishDateCellRef { get; set; }
        public DateTime FinishDateMinimum { get; set; }
        public DateTime FinishDateMaximum { get; set; }
        public DateTime FinishDateMean { get; set; }
        public DateTime FinishDateMedian { get; set; }
        public double FinishDateStdDev { get; set; }
        public DateTime FinishDateLowerP { get; set; }
        public DateTime FinishDateUpperP { get; set; }
        public DateTime FinishDateOriginal { get; set; }
        public DateTime FinishDateIteration { get; set; }
        public double FinishDateOriginalXtoP { get; set; }

        public string DurationCellRef { get; set; }
        /// <summary>
        /// The unit is a separate free-text string, because the duration values themselves are bare
        /// doubles.
        /// </summary>
        public string DurationUnit { get; set; }
        public double DurationMinimum { get; set; }
        public double DurationMaximum { get; set; }
        public double DurationMean { get; set; }
        public double DurationMedian { get; set; }
        public double DurationStdDev { get; set; }
        public double DurationLowerP { get; set; }
        public double DurationUpperP { get; set; }
        public double DurationOriginal { get; set; }
        public double DurationIteration { get; set; }
        public double DurationOriginalXtoP { get; set; }

        public double CriticalIndex { get; set; }

        /// <summary>
        /// Unset values keep their defaults: DateTime.MinValue for dates, 0 for doubles, false for
        /// flags and null for strings.
        /// </summary>
        public TaskStatistics()
        {
            return;
        }
    }
}
