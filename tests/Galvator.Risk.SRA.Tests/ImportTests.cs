using System.Collections.Generic;
using System.Linq;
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
    public void WorksheetFunctionGivesBackTooShortInput()
    {
        // SRACalculate with fewer than three values has nothing to calculate: the cell keeps what it passed in.
        // (A full call needs the simulation's native context, which the add-in completes only after its licence check.)
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        object input = new object[] { 1.0, 2.0 };
        Assert.Same(input, sra.SRACalculate_FromExcel(in input, "Book2"));
    }
}
