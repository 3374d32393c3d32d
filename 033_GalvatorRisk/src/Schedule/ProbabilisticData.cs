/*
 * A plain data holder with no logic: six dates running from minimum start to maximum finish, plus
 * a critical index stored as a double.
 */
using System;

namespace Galvator.Risk.Schedule
{
    public class ProbabilisticData
    {
        public DateTime StartDateMin { get; set; }
        public DateTime MinPValue { get; set; }
        public DateTime StartMid { get; set; }
        public DateTime FinishMid { get; set; }
        public DateTime MaxPValue { get; set; }
        public DateTime FinishDateMax { get; set; }
        public double CriticalIndex { get; set; }
    }
}
