using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
using DevExpress.XtraGantt;
using Galvator.Risk.Main;
using Galvator.Risk.SRA;
using Xunit;

/// <summary>The Gantt window of an imported project: six tasks from Mon 2024-03-04, Mon-Fri 8-12 and 13-17, finish-to-start links.</summary>
public class GanttTests
{
    static readonly string ReleaseProject = Path.Combine(AppContext.BaseDirectory, "ReleaseProject.xml");

    static readonly string[] ReleaseBars =
    {
        "1 - Plan 03-04 08:00 03-05 17:00", "2 - Design 03-06 08:00 03-08 17:00", "3 - Docs 03-06 08:00 03-06 17:00",
        "4 - Build 03-11 08:00 03-12 17:00", "5 - Review 03-07 08:00 03-07 17:00", "6 - Test 03-13 08:00 03-14 17:00"
    };

    static string Bar(CustomDrawTaskEventArgs e) => e.Node.GetValue("IdName") + " " + e.StartDate?.ToString("MM-dd HH:mm") + " " + e.FinishDate?.ToString("MM-dd HH:mm");

    /// <summary>Imports the project and opens the standard Gantt window from the SRA menu; the bars drawn or printed go to p_Bars.</summary>
    static (Form Window, GanttControl Gantt) OpenStandardGantt(SortedSet<string> p_Bars)
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        TestSupport.Import(sra, context, ReleaseProject);
        sra.StandardGantt();
        Form window = Application.OpenForms.Cast<Form>().Single(f => f.Visible && f.GetType().Name == "GanttChartWindow");
        var gantt = (GanttControl)window.Controls.Find("DXGantt", true).Single();
        gantt.CustomDrawTask += (s, e) => p_Bars.Add(Bar(e));
        gantt.CustomPrintTask += (s, e) => p_Bars.Add("printed " + Bar(e));
        return (window, gantt);
    }

    [Fact]
    public void StandardGanttShowsOneRowAndBarPerTask()
    {
        var bars = new SortedSet<string>();
        var (window, gantt) = OpenStandardGantt(bars);
        window.Refresh();
        Application.DoEvents();
        int rows = gantt.RowCount;
        window.Close();
        Assert.Equal(6, rows);
        // Each task's bar runs from its start to its finish as the engine schedules them.
        Assert.Equal(ReleaseBars, bars);
    }

    // A column width the user sets is saved when the window closes and given to the next Gantt window.
    [Fact]
    public void ColumnWidthIsKeptForTheNextGanttWindow()
    {
        var (window, gantt) = OpenStandardGantt(new SortedSet<string>());
        gantt.Columns["IdName"].Width = 321;
        window.Close();
        (window, gantt) = OpenStandardGantt(new SortedSet<string>());
        int width = gantt.Columns["IdName"].Width;
        window.Close();
        // (It is stored without the display's scaling and scaled back, each step truncated; the default is 250.)
        Assert.InRange(width, 320, 321);
    }

    [Fact]
    public void PdfExportDrawsTheChart()
    {
        var bars = new SortedSet<string>();
        var (window, gantt) = OpenStandardGantt(bars);
        var export = (DropDownButton)window.Controls.Find("DXDropDownButtonExport", true).Single();
        string pdf = Path.GetFullPath("Gantt Chart.pdf");
        File.Delete(pdf);
        var shown = new List<string>();
        // Export menu, PDF: the page settings, then where to save the file.
        Assert.Null(TestSupport.AnsweringDialogs(() => { export.ShowDropDown(); ((DXPopupMenu)export.DropDownControl).Items[0].GenerateClickEvent(); }, shown, d => true));
        window.Close();
        Assert.Equal(new[] { "GanttChartExportDialog", "DialogForm" }, shown);
        // The chart is printed with a bar for each task.
        Assert.Equal(ReleaseBars.Select(b => "printed " + b), bars.Where(b => b.StartsWith("printed")));
        Assert.StartsWith("%PDF", File.ReadAllText(pdf));
    }

    // The page range saved by an earlier export is offered again when the dialog opens (page 2 of the two-page preview).
    [Fact]
    public void ExportDialogOffersTheSavedPageRange()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        TestSupport.Import(sra, context, ReleaseProject);
        var saved = new SRAReportPreviewPageSettings();
        saved.RestoreStoredSettings(context, GanttTimescaleUnit.Day);
        saved.PagesToExportType = ReportPagesToExportType.CustomRange;
        saved.CustomStartPage = saved.CustomEndPage = 2;
        saved.StoreSettings(context);
        sra.StandardGantt();
        Form window = Application.OpenForms.Cast<Form>().Single(f => f.Visible && f.GetType().Name == "GanttChartWindow");
        var export = (DropDownButton)window.Controls.Find("DXDropDownButtonExport", true).Single();
        var pages = new List<int>();
        TestSupport.AnsweringDialogs(() => { export.ShowDropDown(); ((DXPopupMenu)export.DropDownControl).Items[0].GenerateClickEvent(); }, new List<string>(), d =>
        {
            Form dialog = Application.OpenForms.Cast<Form>().Last(f => f.GetType().Name == d);
            pages.AddRange(new[] { "SpinEdit_PagesFrom", "SpinEdit_PagesTo" }.Select(n => Convert.ToInt32(((SpinEdit)dialog.Controls.Find(n, true).Single()).EditValue)));
            return false;
        });
        window.Close();
        Assert.Equal(new[] { 2, 2 }, pages);
    }

    [Fact]
    public void ExportPageSettingsKeepTheCustomDateRange()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        // The export dialog's page settings, with a custom date range, stored in the workbook and read back.
        new SRAReportPreviewPageSettings { CustomStartDate = new DateTime(2024, 3, 5), CustomFinishDate = new DateTime(2024, 3, 12) }.StoreSettings(context);
        var restored = new SRAReportPreviewPageSettings();
        restored.RestoreStoredSettings(context, GanttTimescaleUnit.Day);
        Assert.Equal(ReportDateRangeType.CustomRange, restored.DateRangeType);
        Assert.Equal((new DateTime(2024, 3, 5), new DateTime(2024, 3, 12)), (restored.CustomStartDate, restored.CustomFinishDate));
    }

    [Fact]
    public void ProbabilisticGanttWithoutSimulationResultsSaysSoAndOpensNoWindow()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        TestSupport.Import(sra, context, ReleaseProject);
        var shown = new List<string>();
        Assert.Null(TestSupport.AnsweringDialogs(() => sra.ProbabilisticGantt(), shown, d => true));
        Assert.Equal(new[] { "MessageBoxForm" }, shown);
        Assert.DoesNotContain(Application.OpenForms.Cast<Form>(), f => f.GetType().Name == "GanttChartWindow");
    }

    [Fact]
    public void RandomRecalculationShowsTheIterationOverTheOriginalDates()
    {
        // With static values the chart shows the original dates alone; with random values, the dates of the
        // recalculated schedule with the original ones as baselines.
        foreach (var (recalc, bars, baselines) in new[] { (StandardRecalcBehavior.StaticValues, "OriginalStartDate", ""), (StandardRecalcBehavior.RandomValues, "IterationStartDate", "OriginalStartDate") })
        {
            SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
            TestSupport.Import(sra, context, ReleaseProject);
            context.SimulationSettings.StdRecalcBehavior = recalc;
            sra.StandardGantt();
            Form window = Application.OpenForms.Cast<Form>().Single(f => f.Visible && f.GetType().Name == "GanttChartWindow");
            var gantt = (GanttControl)window.Controls.Find("DXGantt", true).Single();
            window.Close();
            Assert.Equal((bars, baselines), (gantt.ChartMappings.StartDateFieldName, gantt.ChartMappings.BaselineStartDateFieldName));
            Assert.Equal(6, ((System.Collections.IList)gantt.DataSource).Count);
        }
    }
}
