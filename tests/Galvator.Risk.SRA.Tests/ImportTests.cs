using System.Collections.Generic;
using System.IO;
using System.Linq;
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraGantt;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid;
using Galvator.DT.Core;
using Galvator.Risk.Main;
using Galvator.Risk.SRA;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

/// <summary>Importing a schedule into a workbook, as the SRA menu's Import command runs it.</summary>
public class ImportTests
{
    [Fact]
    public void DeclinedAuditStopsTheImportBeforeAnySheetIsBuilt()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        RegistryUtil.WriteValue(context.get_RootRegistryKey(RegistryBranch.CurrentUser) + "\\Recently Imported Projects", "SRA0", TestSupport.SmallProject);
        var shown = new List<string>();
        bool ok = false;
        Assert.Null(TestSupport.AnsweringDialogs(() => ok = sra.ImportSchedule(), shown, d => d != "SRAScheduleAuditDialog"));
        Assert.True(ok);
        // The audit of the small schedule has findings, so its dialog comes up; declining it ends the import there.
        Assert.Equal(new[] { "SRAImportSettingsDialog", "SRAScheduleAuditDialog" }, shown);
        Assert.Equal(new[] { "Sheet1" }, context.ExcelApplication.ActiveWorkbook.Worksheets.Cast<Excel.Worksheet>().Select(w => w.Name));
    }

    [Fact]
    public void UnreadableScheduleEndsTheImportWithAMessage()
    {
        // A binary Project file: the import reports it cannot be read and builds no sheet.
        string file = Path.Combine(Path.GetTempPath(), "sra-binary.mpp");
        File.WriteAllBytes(file, new byte[] { 0xD0, 0xCF, 0x11, 0xE0, 0xA1, 0xB1, 0x1A, 0xE1 });
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        RegistryUtil.WriteValue(context.get_RootRegistryKey(RegistryBranch.CurrentUser) + "\\Recently Imported Projects", "SRA0", file);
        var shown = new List<string>();
        Assert.Null(TestSupport.AnsweringDialogs(() => Assert.False(sra.ImportSchedule()), shown, d => true));
        Assert.Equal(new[] { "SRAImportSettingsDialog", "MessageBoxForm" }, shown);
        Assert.Equal(new[] { "Sheet1" }, context.ExcelApplication.ActiveWorkbook.Worksheets.Cast<Excel.Worksheet>().Select(w => w.Name));
    }

    [Fact]
    public void ImportBuildsTheModelSheet()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        Assert.Equal(new[] { "SRAImportSettingsDialog", "SRAScheduleAuditDialog", "SRAModelDefinitionDialog" }, TestSupport.Import(sra, context, TestSupport.SmallProject));
        // The workbook's empty sheet gives way to the model's sheets.
        Assert.Equal(new[] { "ro_SRA_Main", "Model", "ro_SRA_Statistics", "ro_SRA_Model" }, context.ExcelApplication.ActiveWorkbook.Worksheets.Cast<Excel.Worksheet>().Select(w => w.Name));
        // Under its two header rows the model sheet lists the tasks; each duration cell takes the simulated duration.
        Excel.Worksheet model = TestSupport.Sheet(context, "Model");
        Assert.Equal(new object[] { "Design", "Build", "Docs", "Test" }, ((object[,])model.Range["A3:A6"].Value2).Cast<object>());
        Assert.Equal("=SimulatedDuration", model.Range["E4"].Formula);
        // ... which shows each task's duration in days, as the engine holds it.
        Assert.Equal(new object[] { 2.0, 3.0, 1.0, 2.0 }, ((object[,])model.Range["E3:E6"].Value2).Cast<object>());
        // The schedule calculation's inputs on the internal sheet read the imported values through their reference names.
        Excel.Worksheet internalModel = TestSupport.Sheet(context, "ro_SRA_Model");
        Assert.Equal("=Duration", internalModel.Range["L3"].Formula);
        Assert.Equal(new object[] { 2.0, 3.0, 1.0, 2.0 }, ((object[,])internalModel.Range["L2:L5"].Value2).Cast<object>());
        Assert.Equal(internalModel.Range["B2:B5"].Value2, internalModel.Range["M2:M5"].Value2);
    }

    [Fact]
    public void ChosenDistributionDrivesEachDurationAndFeedsTheModel()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        // In the model definition the user picks Pert for the tasks' durations.
        TestSupport.Import(sra, context, TestSupport.SmallProject, f =>
        {
            if (f.Name == "SRAModelDefinitionDialog") ((ComboBoxEdit)f.Controls.Find("PalComboDistributionType", true).Single()).SelectedIndex = 1;
        });
        // Design's duration: Pert over its three estimates, named after the task; the model's duration input reads it.
        Assert.StartsWith("=RiskPert(J3,K3,L3,RiskName(($A3,E$1))", (string)TestSupport.Sheet(context, "Model").Range["E3"].Formula);
        Assert.Equal("=Model!$E$3", TestSupport.Sheet(context, "ro_SRA_Model").Range["L2"].Formula);
    }

    [Fact]
    public void LognormalPlusMinusTemplateScalesTheMostLikelyDuration()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        // The user picks the plus/minus template and Lognorm.
        TestSupport.Import(sra, context, TestSupport.SmallProject, f =>
        {
            if (f.Name != "SRAModelDefinitionDialog") return;
            ((ComboBoxEdit)f.Controls.Find("PalComboTemplateType", true).Single()).SelectedIndex = (int)TaskTemplateType.PlusMinusExplicitTimeEstimation;
            ((ComboBoxEdit)f.Controls.Find("PalComboDistributionType", true).Single()).SelectedIndex = (int)TaskTemplateDistributionType.Lognorm;
        });
        // Param 2 is the most likely duration (duration plus the most likely offset) times the standard deviation, 0.1.
        Assert.Equal("=(Duration+H3)*0.1", TestSupport.Sheet(context, "Model").Range["K3"].Formula);
    }

    [Fact]
    public void ImportedLinksKeepTheirTypeInTheGantt()
    {
        // Build follows Design start-to-start, Docs follows it finish-to-finish and Test follows Build start-to-finish
        // (the file's link codes 3, 0 and 2).
        string file = Path.Combine(Path.GetTempPath(), "sra-link-types.xml");
        string text = File.ReadAllText(TestSupport.SmallProject);
        int build = text.IndexOf("<Name>Build</Name>"), docs = text.IndexOf("<Name>Docs</Name>"), test = text.IndexOf("<Name>Test</Name>");
        Func<int, int, string, string> type = (from, to, code) => text.Substring(from, to - from).Replace("<Type>1</Type>", "<Type>" + code + "</Type>");
        File.WriteAllText(file, text.Substring(0, build) + type(build, docs, "3") + type(docs, test, "0") + type(test, text.Length, "2"));
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        TestSupport.Import(sra, context, file);
        var links = sra.GetSRASchedule(context.ExcelApplication.ActiveWorkbook, false, "test").DependencySource.Rows.Cast<System.Data.DataRow>();
        Assert.Equal(new[] { "1 2 StartToStart", "1 3 FinishToFinish", "2 4 StartToFinish" },
            links.Select(r => r[0] + " " + r[1] + " " + (DependencyType)Convert.ToInt32(r[2])).OrderBy(x => x));
    }

    [Fact]
    public void ReimportPreviewsTheChangesAndUpdatesTheModel()
    {
        string file = Path.Combine(Path.GetTempPath(), "sra-reimport.xml");
        File.Copy(TestSupport.SmallProject, file, true);
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        TestSupport.Import(sra, context, file);
        int loaded = sra.Count();
        // The duration of Docs (third task) on the internal model sheet.
        Excel.Range docs = TestSupport.Sheet(context, "ro_SRA_Model").Range["A4"];
        Assert.Equal(1.0, docs.Value2);
        // Docs takes two days instead of one.
        File.WriteAllText(file, File.ReadAllText(file).Replace("PT8H0M0S", "PT16H0M0S").Replace("<Finish>2024-01-03T17:00:00", "<Finish>2024-01-04T17:00:00"));
        var shown = new List<string>();
        var changes = new List<string>();
        Assert.Null(TestSupport.AnsweringDialogs(() => Assert.True(sra.ReimportSchedule(false, false)), shown, d =>
        {
            // The preview lists each changed field of a task with its value before and after.
            if (d == "SRAImportChangesPreviewDialog")
            {
                var updated = (GridView)((GridControl)Application.OpenForms.Cast<Form>().Last(f => f.GetType().Name == d).Controls.Find("DXGridUpdated", true).Single()).MainView;
                for (int row = 0; row < updated.RowCount; row++)
                    changes.Add(string.Join(" | ", new[] { "TaskName", "ColumnName", "ValueBefore", "ValueAfter" }.Select(c => updated.GetRowCellDisplayText(row, c))));
            }
            return true;
        }));
        Assert.Equal(new[] { "SRAReimportSettingsDialog", "SRAScheduleAuditDialog", "SRAImportChangesPreviewDialog" }, shown);
        // Docs' duration (in days) and finish date, before and after.
        Assert.Equal(2, changes.Count);
        Assert.Matches(@"^Docs \| .* \| 1\.00 .* \| 2\.00 ", changes[0]);
        Assert.Matches(@"^Docs \| .* \| 01/03/2024 17:00:00 \| 01/04/2024 17:00:00$", changes[1]);
        Assert.Equal(2.0, docs.Value2);
        // The reimport takes the changes into the loaded schedule, which stays the only one in memory.
        Assert.Equal(loaded, sra.Count());
    }

    [Fact]
    public void ReimportPreviewListsCreatedAndDeletedTasks()
    {
        string file = Path.Combine(Path.GetTempPath(), "sra-reimport-add-delete.xml");
        File.Copy(TestSupport.SmallProject, file, true);
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        TestSupport.Import(sra, context, file);
        // Docs (unique ID 3) is gone from the file, and a new task Ship (unique ID 5) follows Test.
        string text = File.ReadAllText(file);
        int docs = text.IndexOf("  <Task><UID>3</UID>"), test = text.IndexOf("  <Task><UID>4</UID>");
        File.WriteAllText(file, text.Remove(docs, test - docs).Replace(" </Tasks>",
            "  <Task><UID>5</UID><ID>5</ID><Name>Ship</Name><OutlineLevel>1</OutlineLevel><Start>2024-01-10T08:00:00</Start><Finish>2024-01-10T17:00:00</Finish>"
            + "<Duration>PT8H0M0S</Duration><DurationFormat>7</DurationFormat>"
            + "<PredecessorLink><PredecessorUID>4</PredecessorUID><Type>1</Type><LinkLag>0</LinkLag><LagFormat>7</LagFormat></PredecessorLink></Task>\n </Tasks>"));
        var rows = new List<object>();
        Assert.Null(TestSupport.AnsweringDialogs(() => sra.ReimportSchedule(false, false), new List<string>(), d =>
        {
            if (d == "SRAImportChangesPreviewDialog")
                foreach (string grid in new[] { "DXGridCreated", "DXGridDeleted" })
                {
                    // The grids bind lists alone: each tab's list holds its tasks.
                    var source = ((GridControl)Application.OpenForms.Cast<Form>().Last(f => f.GetType().Name == d).Controls.Find(grid, true).Single()).DataSource;
                    rows.Add(source is System.Collections.IList list ? string.Join(",", list.Cast<Galvator.Risk.Schedule.ReimportChangeLog>().Select(c => c.Action + " " + c.UniqueIDOld + " " + c.UniqueIDNew)) : source);
                }
            return true;
        }));
        Assert.Equal(new object[] { "Add -1 5", "Delete 3 -1" }, rows);
    }

    [Fact]
    public void WorksheetFunctionGivesBackTooShortInput()
    {
        // SRACalculate with fewer than three values has nothing to calculate: the cell keeps what it passed in.
        // (A full call needs the simulation's native context, which the add-in completes only after its licence check.)
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        object input = new object[] { 1.0, 2.0 };
        Assert.Same(input, sra.SRACalculate_FromExcel(in input, "Book2"));
    }
}
