using System.Collections.Generic;
using System.IO;
using System.Linq;
using DevExpress.XtraEditors;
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
    public void ReimportPreviewsTheChangesAndUpdatesTheModel()
    {
        string file = Path.Combine(Path.GetTempPath(), "sra-reimport.xml");
        File.Copy(TestSupport.SmallProject, file, true);
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        TestSupport.Import(sra, context, file);
        // The duration of Docs (third task) on the internal model sheet.
        Excel.Range docs = TestSupport.Sheet(context, "ro_SRA_Model").Range["A4"];
        Assert.Equal(1.0, docs.Value2);
        File.WriteAllText(file, File.ReadAllText(file).Replace("PT8H0M0S", "PT16H0M0S"));
        var shown = new List<string>();
        Assert.Null(TestSupport.AnsweringDialogs(() => Assert.True(sra.ReimportSchedule(false, false)), shown, d => true));
        Assert.Equal(new[] { "SRAReimportSettingsDialog", "SRAScheduleAuditDialog", "SRAImportChangesPreviewDialog" }, shown);
        Assert.Equal(2.0, docs.Value2);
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
