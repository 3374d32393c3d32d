using System;
using Microsoft.Office.Interop.Excel;

namespace Galvator.Risk.Schedule
{
    #region Enumerated Types
    /// <summary>
    /// The scheduling program a file comes from; XER and P6 XML files are Primavera, all others Microsoft Project.
    /// </summary>
    public enum ScheduleType
    {
        Unknown = 0,
        MicrosoftProject,
        PrimaveraP6
    }

    /// <summary>
    /// Where a column's values come from.
    /// </summary>
    public enum ScheduleSource
    {
        Unknown = 0,
        Task,
        Resource,
        Input
    }

    public enum ReimportSource
    {
        None = 0,
        Project
    }

    public enum ReimportAction
    {
        Update = 0,
        Add,
        Delete,
        Reindex
    }

    /// <summary>
    /// The calculation settings the engine asks the host for through SettingsAttributeDelegate.
    /// </summary>
    public enum SettingsAttribute
    {
        UsePercentComplete,
        CalculateTaskCost,
        CalculateCriticalPath
    }

    /// <summary>
    /// Duration unit labels, short to long, handed to the host for localization.
    /// </summary>
    public enum TimeUnitText
    {
        M, Min, Minute,
        H, Hr, Hour,
        D, Dy, Day,
        W, Wk, Week,
        Mo, Mon, Month,
        Y, Year
    }

    /// <summary>
    /// Same members and numbering as Aspose.Tasks.TaskType.
    /// </summary>
    public enum TaskType
    {
        FixedUnits = 0,
        FixedDuration = 1,
        FixedWork = 2
    }

    public enum TaskCalcMode
    {
        Manual = 0,
        Automatic
    }

    public enum TaskTimeUnitType
    {
        Undefined = -1,
        Minute = 0,
        Hour,
        Day,
        Week,
        Month,
        Year,
        // The duration units the SRA layer (018) distinguishes when it reads a schedule's time units.
        Mins, Emins, Hours, Ehours, Days, DayE, DaysE, Edays, Ndays, Weeks, WeekE, WeeksE, Mons, MonthE, Months, MonthsE,
        Quarter, QuarterE, Quarters, QuartersE, Years, YearsE, Eyears, AppxYears, ElapsedAppxYears, ElapsedDays, ElapsedHours,
        ElapsedMinutes, ElapsedMonths, ElapsedNonWorkingDays, ElapsedNonWorkingHours, ElapsedNonWorkingMinutes, ElapsedWeeks,
        ElapsedYears, Pay, PayE, Pays, PaysE, SemiMonthlies, SemiMonthliesE, SemiMonthly, SemiMonthlyE, NotUsed
    }

    public enum ResourceType
    {
        Material = 0,
        Work,
        Cost
    }

    public enum ResourceAccrualType
    {
        Undefined = -1,
        Start = 0,
        Prorated,
        End,
        Invalid
    }

    /// <summary>
    /// Same members and numbering as Aspose.Tasks.WorkContourType.
    /// </summary>
    public enum WorkContourType
    {
        Undefined = -1,
        Flat = 0,
        BackLoaded,
        FrontLoaded,
        DoublePeak,
        EarlyPeak,
        LatePeak,
        Bell,
        Turtle,
        Contoured
    }
    #endregion

    #region Delegates
    public delegate void UpdateProgressCountDelegate(int p_Count);

    public delegate void UpdateProgressTextDelegate(string p_Text);

    public delegate string TimeUnitLocalizationDelegate(object p_Context, TimeUnitText p_TimeUnitText);

    public delegate string PredecessorLocalizationDelegate(object p_Context, string p_LinkText);

    public delegate bool SettingsAttributeDelegate(SettingsAttribute p_SettingsAttribute);

    public delegate void QuickScreenUpdateDelegate();

    /// <summary>
    /// Writes the schedule file kept in the workbook under the unique key back to disk and returns its path.
    /// </summary>
    public delegate string ReconstituteScheduleFileDelegate(Workbook p_Workbook, string p_UniqueKey);

    public delegate double RetrieveLagThresholdDelegate(object p_ScheduleAuditSettings, AuditIssueType p_AuditIssueType);

    /// <summary>
    /// Returns seven numbers per task (see AsposeSchedule.GetProbabilisticResults).
    /// </summary>
    public delegate double[] ProbabilisticDataDelegate(int p_SimIndex, double p_LowerPTail, double p_UpperPTail, object p_LowerMiddlePointMarker, object p_UpperMiddlePointMarker);

    public delegate string LocalizeWorkContourDelegate(object p_Context, WorkContourType p_WorkContourType);
    #endregion
}
