// Stands in for Aspose.Tasks: the enumerations the schedule engine reads, numbered as in Microsoft Project XML.
namespace Aspose.Tasks
{
    public enum TimeUnitType
    {
        Undefined = -1, Minute = 3, ElapsedMinute = 4, Hour = 5, ElapsedHour = 6, Day = 7, ElapsedDay = 8, Week = 9,
        ElapsedWeek = 10, Month = 11, ElapsedMonth = 12, Percent = 19, ElapsedPercent = 20, Null = 21,
        MinuteEstimated = 35, ElapsedMinuteEstimated = 36, HourEstimated = 37, ElapsedHourEstimated = 38,
        DayEstimated = 39, ElapsedDayEstimated = 40, WeekEstimated = 41, ElapsedWeekEstimated = 42,
        MonthEstimated = 43, ElapsedMonthEstimated = 44, PercentEstimated = 51, ElapsedPercentEstimated = 52, Year = 60
    }

    public enum ConstraintType
    {
        Undefined = -1, AsSoonAsPossible = 0, AsLateAsPossible = 1, MustStartOn = 2, MustFinishOn = 3,
        StartNoEarlierThan = 4, StartNoLaterThan = 5, FinishNoEarlierThan = 6, FinishNoLaterThan = 7
    }

    public enum TaskLinkType { FinishToFinish = 0, FinishToStart = 1, StartToFinish = 2, StartToStart = 3 }

    public enum TaskType { FixedUnits = 0, FixedDuration = 1, FixedWork = 2 }

    public enum CalculationMode { None = 0, Manual = 1, Automatic = 2 }

    public enum WorkContourType
    {
        Undefined = -1, Flat = 0, BackLoaded = 1, FrontLoaded = 2, DoublePeak = 3, EarlyPeak = 4, LatePeak = 5, Bell = 6,
        Turtle = 7, Contoured = 8
    }

    public enum EarnedValueMethodType { PercentComplete = 0, PhysicalPercentComplete = 1 }

    public enum CostAccrualType { Invalid = 0, StartToDate = 1, EndToDate = 2, EvenyPeriod = 3 }

    public enum ResourceType { Material = 0, Work = 1, Cost = 2 }

    public enum MinuteLabelDisplay { ShortString = 0, MediumString = 1, LongString = 2 }
    public enum HourLabelDisplay { ShortString = 0, MediumString = 1, LongString = 2 }
    public enum DayLabelDisplay { ShortString = 0, MediumString = 1, LongString = 2 }
    public enum WeekLabelDisplay { ShortString = 0, MediumString = 1, LongString = 2 }
    public enum MonthLabelDisplay { ShortString = 0, MediumString = 1, LongString = 2 }

    /// <summary>
    /// Only five formats are listed here; Aspose.Tasks' FileFormat has more, MPX among them, and
    /// this stub reports such files as Unknown.
    /// </summary>
    public enum FileFormat { Unknown = 0, MPP = 1, Xml = 2, Xer = 3, PrimaveraP6XML = 4 }
}
