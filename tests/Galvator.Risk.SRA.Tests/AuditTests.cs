using System.Linq;
using Galvator.Risk.Main;
using Galvator.Risk.SRA;
using Galvator.Risk.Schedule;
using Xunit;
using Utility = Galvator.Risk.SRA.Utility;
using Excel = Microsoft.Office.Interop.Excel;

/// <summary>Schedule audit as the SRA layer runs it: the engine's findings, filtered by the model's audit settings.</summary>
public class AuditTests
{
    static ISchedule Open(RiskContext p_Context)
    {
        string file = TestSupport.SmallProject;
        ISchedule schedule = new AsposeSchedule(p_Context, file, (i, a, b, c, d) => new double[0], (c, w) => w.ToString(), Utility.DebugLogCallback, s => true);
        Excel.Workbook wb = p_Context.ExcelApplication.Workbooks.Add();
        schedule.AsposeSchedule_Finalize(in wb, "key", TaskTimeUnitType.Day, file, false, (w, k) => file, s => true,
            Utility.TimeUnitLocalizerWrapper, Utility.LocalizePredecessorDisplayWrapper, n => { }, n => { }, s => { }, () => false, true, file);
        return schedule;
    }

    static string[] Audit(ScheduleAuditSettings p_Settings, ISchedule p_Schedule) =>
        p_Schedule.GetScheduleAuditResults(p_Settings, Utility.EvaluateAuditSettings, Utility.RetrieveLagThresholds, Utility.TimeUnitLocalizerWrapper,
            Utility.LocalizePredecessorDisplayWrapper).Select(f => f.Name + " " + f.IssueType).OrderBy(x => x).ToArray();

    [Fact]
    public void AuditWithDefaultSettingsFindsMissingSuccessorAndConstraint()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        Assert.Equal(new[] { "Docs NoSuccessor", "Docs StartNoEarlierThan" }, Audit(new ScheduleAuditSettings(sra, true), Open(context)));
    }

    [Fact]
    public void DisabledChecksDropTheirFindings()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        ISchedule schedule = Open(context);
        var settings = new ScheduleAuditSettings(sra, true) { NoSucessorsEnabled = false };
        Assert.Equal(new[] { "Docs StartNoEarlierThan" }, Audit(settings, schedule));
        settings.NoSucessorsEnabled = true;
        settings.ConstraintsStartEnabled = false;
        Assert.Equal(new[] { "Docs NoSuccessor" }, Audit(settings, schedule));
    }
}
