/*
 * Opens project files through AsposeSchedule, finalizes each against a new Excel workbook, then
 * checks the tasks, critical path, audit findings and recalculated dates it reports. Open builds
 * and finalizes a schedule, Variant writes an edited copy of the test file to open instead, and
 * Calculate feeds a duration and delay per task to CalculateProject and returns finish dates and
 * critical flags. Each test opens its own schedule; only the file path and the four column
 * attributes are shared, and they are never changed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Galvator.Risk.Schedule;
using Microsoft.Office.Interop.Excel;
using Xunit;

public class ScheduleEngineTests
{
    static readonly string File1 = Path.Combine(AppContext.BaseDirectory, "SmallProject.xml");
    /// <summary>
    /// InputSourceIndex picks the column of the inputs array: column 0 holds each task's duration
    /// in days, column 1 its delay.
    /// </summary>
    static readonly ColumnAttribute Duration = new ColumnAttribute { ColumnName = ColumnNames.Duration, InputSourceIndex = 0 };
    static readonly ColumnAttribute Delay = new ColumnAttribute { ColumnName = ColumnNames.TaskDelay, InputSourceIndex = 1 };
    /// <summary>
    /// OutputSourceIndex picks the column of the outputs array: column 0 gets the finish as an OLE
    /// Automation date, column 1 the critical flag (1 or 0).
    /// </summary>
    static readonly ColumnAttribute Finish = new ColumnAttribute { ColumnName = ColumnNames.FinishDate, OutputSourceIndex = 0 };
    static readonly ColumnAttribute Critical = new ColumnAttribute { ColumnName = ColumnNames.CriticalPath, OutputSourceIndex = 1 };

    static ISchedule Open(string p_File = null, bool p_WithProgress = true)
    {
        p_File = p_File ?? File1;
        // The constructor's delegates return fixed results: no samples, ToString for text, and
        // true for every check.
        var schedule = new AsposeSchedule(null, p_File, (i, a, b, c, d) => new double[0], (c, w) => w.ToString(), (c, t) => { }, s => true);
        ISchedule result = schedule;
        Workbook wb = new ApplicationClass().Workbooks.Add();
        // With p_WithProgress false every progress delegate is null, which is how
        // OpensWithoutProgressDelegates runs the finalize step without them.
        UpdateProgressCountDelegate count = p_WithProgress ? n => { } : (UpdateProgressCountDelegate)null;
        // TaskTimeUnitType.Day makes the engine hold durations in days, the unit that the inputs
        // in Calculate use.
        result.AsposeSchedule_Finalize(in wb, "key", TaskTimeUnitType.Day, p_File, false, (w, k) => p_File, s => true,
            (c, t) => t.ToString(), (c, l) => l, count, count, p_WithProgress ? s => { } : (UpdateProgressTextDelegate)null,
            p_WithProgress ? () => false : (GetProgressCancelledDelegate)null, true, p_File);
        return result;
    }

    /// <summary>
    /// p_Inputs has one row per task, in the order Tasks returns them; the second input set is
    /// empty, so it gets a 1 by 0 array.
    /// </summary>
    static double[,] Calculate(ISchedule p_Schedule, double[,] p_Inputs)
    {
        p_Schedule.CalculateProject(() => { }, new[] { Duration, Delay }, in p_Inputs, new ColumnAttribute[0], new double[1, 0],
            new[] { Finish, Critical }, out double[,] outputs, new ColumnAttribute[0], out _, out bool invalid, out string error);
        // An invalid result fails the test with the engine's error text as the message.
        Assert.False(invalid, error);
        return outputs;
    }

    /// <summary>A copy of the test schedule with edits (text to find, its replacement, ...), in a temporary file.</summary>
    static string Variant(params string[] p_FindReplace)
    {
        // A new Guid name gives each variant its own temporary file.
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
        string text = System.IO.File.ReadAllText(File1);
        // Pairs are applied in order, so a later find sees the earlier replacements; an odd count
        // throws IndexOutOfRangeException on the last find.
        for (int i = 0; i < p_FindReplace.Length; i += 2) text = text.Replace(p_FindReplace[i], p_FindReplace[i + 1]);
        System.IO.File.WriteAllText(file, text);
        return file;
    }

    static List<TaskNode> Tasks(ISchedule p_Schedule) => p_Schedule.Tasks.Cast<TaskNode>().ToList();

    [Fact]
    public void OpensMspdiWithTasksCriticalPathAndFinish()
    {
        var schedule = Open();
        var tasks = Tasks(schedule);
        Assert.Equal(new[] { "Design", "Build", "Docs", "Test" }, tasks.Select(t => t.Name));
        Assert.Equal("Phase", schedule.AvailableCustomFields.CustomFields.Single().Alias);
        Assert.Equal("Early", tasks[0].Text1);
        // Docs is the only task of the four left off the calculated critical path.
        Assert.Equal(new[] { "Design", "Build", "Test" }, tasks.Where(t => t.IsCriticalCalculated).Select(t => t.Name));
        Assert.Equal(new DateTime(2024, 1, 9, 17, 0, 0), tasks.Max(t => t.FinishDate));
    }

    [Fact]
    public void OpensWithoutProgressDelegates()
    {
        // The add-in's import passes no progress window's delegates.
        Assert.Equal(4, Tasks(Open(p_WithProgress: false)).Count);
    }

    [Fact]
    public void RecalculatesWithChangedDurations()
    {
        // Build takes 5 days instead of 3, Docs 10 days instead of 1: Docs becomes the critical path.
        var outputs = Calculate(Open(), new double[,] { { 2, 0 }, { 5, 0 }, { 10, 0 }, { 2, 0 } });
        // Build at 5 days instead of 3 moves Test's finish from 9 to 11 January, two working days
        // later.
        Assert.Equal(new DateTime(2024, 1, 11, 17, 0, 0), DateTime.FromOADate(outputs[3, 0]));
        // Docs at 10 working days from 3 January skips the weekend of 13 and 14 January and ends
        // on the 16th, the new project finish.
        Assert.Equal(new DateTime(2024, 1, 16, 17, 0, 0), DateTime.FromOADate(outputs[2, 0]));
        Assert.Equal(new double[] { 1, 0, 1, 0 }, Enumerable.Range(0, 4).Select(i => outputs[i, 1]));
    }

    [Fact]
    public void AuditFindsMissingSuccessorAndConstraint()
    {
        // Every issue type is enabled, with a threshold of 5 for each.
        var findings = Open().GetScheduleAuditResults(null, (s, t) => true, (s, t) => 5, (c, t) => t.ToString(), (c, l) => l);
        Assert.Equal(new[] { "Docs NoSuccessor", "Docs StartNoEarlierThan" },
            findings.Select(f => f.Name + " " + f.IssueType).OrderBy(x => x));
    }

    [Theory]
    [InlineData(-3, "2024-01-09T17:00:00")] // a negative sampled delay counts as none
    [InlineData(2, "2024-01-11T17:00:00")]  // two days' delay on Build moves Test two working days
    public void DelayOnlyEverAddsTime(double p_Delay, string p_TestFinish)
    {
        // The delay is set on Build's row, the second of the four.
        var outputs = Calculate(Open(), new double[,] { { 2, 0 }, { 3, p_Delay }, { 1, 0 }, { 2, 0 } });
        Assert.Equal(DateTime.Parse(p_TestFinish), DateTime.FromOADate(outputs[3, 0]));
    }

    [Fact]
    public void AsLateAsPossibleTaskFinishesWithTheProject()
    {
        // In MSPDI, ConstraintType 4 is Start No Earlier Than and 1 is As Late As Possible, so
        // Docs loses the constraint the audit reports and is pushed to the project's finish day.
        var docs = Tasks(Open(Variant("<ConstraintType>4</ConstraintType>", "<ConstraintType>1</ConstraintType>")))[2];
        Assert.Equal(new DateTime(2024, 1, 9, 8, 0, 0), docs.StartDate);
        Assert.Equal(new DateTime(2024, 1, 9, 17, 0, 0), docs.FinishDate);
    }

    [Fact]
    public void AsLateAsPossibleTaskOnACalendarIdleOnTheProjectFinishDay()
    {
        // Docs runs on a calendar without Tuesdays; the project finishes on Tuesday 9 January.
        var docs = Tasks(Open(Variant("<ConstraintType>4</ConstraintType>", "<ConstraintType>1</ConstraintType><CalendarUID>2</CalendarUID>",
            "</Calendar></Calendars>", "</Calendar><Calendar><UID>2</UID><Name>No Tuesdays</Name><IsBaseCalendar>0</IsBaseCalendar><BaseCalendarUID>1</BaseCalendarUID>"
            + "<WeekDays><WeekDay><DayType>3</DayType><DayWorking>0</DayWorking></WeekDay></WeekDays></Calendar></Calendars>")))[2];
        // DayType 3 is Tuesday, so Docs cannot work on the finish day and falls back to Monday 8
        // January.
        Assert.Equal(new DateTime(2024, 1, 8, 8, 0, 0), docs.StartDate);
        Assert.Equal(new DateTime(2024, 1, 8, 17, 0, 0), docs.FinishDate);
    }

    [Fact]
    public void AsLateAsPossibleTaskFollowedOnlyByAnInactiveTask()
    {
        // Docs is followed only by Test, made inactive; Test is followed by a new task Ship, Docs's active successor.
        var tasks = Tasks(Open(Variant("<ConstraintType>4</ConstraintType>", "<ConstraintType>1</ConstraintType>",
            "<Name>Test</Name>", "<Name>Test</Name><Active>0</Active>",
            "<PredecessorUID>2</PredecessorUID><Type>1</Type><LinkLag>0</LinkLag><LagFormat>7</LagFormat></PredecessorLink>",
            "<PredecessorUID>2</PredecessorUID><Type>1</Type><LinkLag>0</LinkLag><LagFormat>7</LagFormat></PredecessorLink>"
            + "<PredecessorLink><PredecessorUID>3</PredecessorUID><Type>1</Type><LinkLag>0</LinkLag><LagFormat>7</LagFormat></PredecessorLink>",
            " </Tasks>", "  <Task><UID>5</UID><ID>5</ID><Name>Ship</Name><OutlineLevel>1</OutlineLevel><Start>2024-01-10T08:00:00</Start><Finish>2024-01-10T17:00:00</Finish>"
            + "<Duration>PT8H0M0S</Duration><DurationFormat>7</DurationFormat>"
            + "<PredecessorLink><PredecessorUID>4</PredecessorUID><Type>1</Type><LinkLag>0</LinkLag><LagFormat>7</LagFormat></PredecessorLink></Task>\n </Tasks>")));
        // The edits make Docs as late as possible, make Test inactive, give Test a second
        // predecessor link from Docs, and append Ship after Test.
        TaskNode docs = tasks.Single(t => t.Name == "Docs");
        Assert.Equal(new DateTime(2024, 1, 8, 8, 0, 0), docs.StartDate);
        Assert.Equal(new DateTime(2024, 1, 8, 17, 0, 0), docs.FinishDate);
    }

    [Fact]
    public void AllLinksOfATaskKeepAnInactiveSuccessor()
    {
        // Test, Build's only successor, is inactive: Build's links list it all the same, as Test's list Build.
        var tasks = Tasks(Open(Variant("<Name>Test</Name>", "<Name>Test</Name><Active>0</Active>")));
        TaskNode build = tasks.Single(t => t.Name == "Build"), test = tasks.Single(t => t.Name == "Test");
        // The inactive Test still appears among Build's successors, and Build among Test's
        // predecessors.
        Assert.Equal(new[] { 4 }, build.SuccessorInfoList.Select(r => r.UniqueID));
        Assert.Equal(new[] { 2 }, test.PredecessorInfoList.Select(r => r.UniqueID));
    }

    [Fact]
    public void CriticalPathOfAnIterationStartsAtTheEarliestTask()
    {
        // Two new tasks without predecessors: Permit from 1 January, and Tidy as late as possible. Design starts two days late.
        var schedule = Open(Variant(" </Tasks>",
            "  <Task><UID>5</UID><ID>5</ID><Name>Permit</Name><OutlineLevel>1</OutlineLevel><Start>2024-01-01T08:00:00</Start><Finish>2024-01-01T17:00:00</Finish>"
            + "<Duration>PT8H0M0S</Duration><DurationFormat>7</DurationFormat></Task>\n"
            + "  <Task><UID>6</UID><ID>6</ID><Name>Tidy</Name><OutlineLevel>1</OutlineLevel><Start>2024-01-01T08:00:00</Start><Finish>2024-01-01T17:00:00</Finish>"
            + "<Duration>PT8H0M0S</Duration><DurationFormat>7</DurationFormat><ConstraintType>1</ConstraintType></Task>\n </Tasks>"));
        // The six rows follow the file's task order: Design gets 2 days of delay, and Permit and
        // Tidy take 1 day each.
        Calculate(schedule, new double[,] { { 2, 2 }, { 3, 0 }, { 1, 0 }, { 2, 0 }, { 1, 0 }, { 1, 0 } });
        // Tidy has no predecessor, so its early start stays at the earliest task's start, 1
        // January 8:00, even though Design is delayed.
        Assert.Equal(new DateTime(2024, 1, 1, 8, 0, 0), Tasks(schedule).Single(t => t.Name == "Tidy").EarlyStart);
    }

    [Theory]
    [InlineData(2, false)] // a lag equal to the threshold is not reported
    [InlineData(1, true)]
    public void NegativeLagIsReportedBeyondThreshold(double p_ThresholdDays, bool p_Reported)
    {
        // Test follows Build with a lag of -2 working days (tenths of a minute).
        string file = Variant("<PredecessorUID>2</PredecessorUID><Type>1</Type><LinkLag>0</LinkLag>", "<PredecessorUID>2</PredecessorUID><Type>1</Type><LinkLag>-9600</LinkLag>");
        // Only negative lags are enabled, and the threshold comes from the theory's data: a lag of
        // 2 days against a threshold of 2 is not reported, while against 1 it is.
        var findings = Open(file).GetScheduleAuditResults(null, (s, t) => t == AuditIssueType.NegativeLags, (s, t) => p_ThresholdDays, (c, t) => t.ToString(), (c, l) => l);
        Assert.Equal(p_Reported, findings.Any(f => f.Name == "Test" && f.Value == "-2 Day"));
    }

    [Fact]
    public void BinaryProjectFileIsRefused()
    {
        string mpp = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".mpp");
        System.IO.File.WriteAllBytes(mpp, new byte[] { 0xD0, 0xCF, 0x11, 0xE0, 0xA1, 0xB1, 0x1A, 0xE1 });
        // The Aspose.Tasks reading exception passes out of Open uncaught.
        Assert.Throws<Aspose.Tasks.TasksReadingException>(() => Open(mpp));
    }

    const string P6Xer = "ERMHDR|8.0;%T|PROJECT;%F|proj_id|proj_short_name|export_flag|plan_start_date;%R|7|P7|Y|2024-01-01 08:00;%T|TASK;"
        + "%F|task_id|proj_id|task_code|task_name|target_drtn_hr_cnt|early_start_date|early_end_date;"
        + "%R|1|7|A10|Dig|16|2024-01-01 08:00|2024-01-02 17:00;%R|2|7|A20|Pour|8|2024-01-03 08:00|2024-01-03 17:00;"
        + "%T|TASKPRED;%F|task_id|pred_task_id|pred_type|lag_hr_cnt;%R|2|1|PR_FS|0;%E;";
    const string P6Xml = "<APIBusinessObjects><Project><ObjectId>7</ObjectId><Id>P7</Id><PlannedStartDate>2024-01-01T08:00:00</PlannedStartDate>"
        + "<Activity><ObjectId>1</ObjectId><ProjectObjectId>7</ProjectObjectId><Id>A10</Id><Name>Dig</Name><PlannedDuration>16</PlannedDuration><StartDate>2024-01-01T08:00:00</StartDate><FinishDate>2024-01-02T17:00:00</FinishDate></Activity>"
        + "<Activity><ObjectId>2</ObjectId><ProjectObjectId>7</ProjectObjectId><Id>A20</Id><Name>Pour</Name><PlannedDuration>8</PlannedDuration><StartDate>2024-01-03T08:00:00</StartDate><FinishDate>2024-01-03T17:00:00</FinishDate></Activity>"
        + "<Relationship><PredecessorActivityObjectId>1</PredecessorActivityObjectId><SuccessorActivityObjectId>2</SuccessorActivityObjectId><Type>Finish to Start</Type><Lag>0</Lag></Relationship></Project></APIBusinessObjects>";

    [Theory]
    [InlineData(P6Xer, ".xer")]
    [InlineData(P6Xml, ".xml")]
    public void OpensPrimaveraSchedules(string p_Content, string p_Extension)
    {
        string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + p_Extension);
        System.IO.File.WriteAllText(file, p_Content.Replace("|", "\t").Replace(";", "\r\n"));
        var schedule = Open(file);
        var tasks = Tasks(schedule);
        // In both formats the project itself comes first as a task named by its Id, P7, ahead of
        // its two activities.
        Assert.Equal(new[] { "P7", "Dig", "Pour" }, tasks.Select(t => t.Name));
        Assert.Equal(ScheduleType.PrimaveraP6, schedule.ScheduleStatistics.ScheduleType);
        // The project task finishes with Pour on 3 January at 17:00.
        Assert.Equal(new DateTime(2024, 1, 3, 17, 0, 0), tasks[0].FinishDate);
        Assert.All(tasks.Skip(1), t => Assert.True(t.IsCriticalCalculated));
    }
}
