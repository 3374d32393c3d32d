using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
using Galvator.Risk.Main;
using Galvator.Risk.SRA;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

/// <summary>Working on an imported model: copying tasks and the Gantt window.</summary>
public class ModelTests
{
    [Fact]
    public void PastedTaskTakesTheCopiedDistribution()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        TestSupport.Import(sra, context, TestSupport.SmallProject);
        Excel.Worksheet model = TestSupport.Sheet(context, "Model");
        // The user picks a distribution for Design.
        model.Range["F3"].Value2 = "Pert";
        sra.CopyModelTasks(model.Range["A3"]);
        sra.PasteModelTasks(model.Range["A5"]);
        Assert.Equal("Pert", model.Range["F5"].Value2);
        // Only the distribution columns are copied: Docs keeps its name.
        Assert.Equal("Docs", model.Range["A5"].Value2);
    }

    [Fact]
    public void GanttWindowOpensAndExportsToPdf()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        TestSupport.Import(sra, context, TestSupport.SmallProject);
        sra.StandardGantt();
        Form window = Application.OpenForms.Cast<Form>().Single(f => f.Visible && f.GetType().Name == "GanttChartWindow");
        var export = (DropDownButton)window.Controls.Find("DXDropDownButtonExport", true).Single();
        string pdf = Path.GetFullPath("Gantt Chart.pdf");
        File.Delete(pdf);
        var shown = new List<string>();
        // Export menu, PDF: the page settings, then where to save the file.
        Assert.Null(TestSupport.AnsweringDialogs(() => { export.ShowDropDown(); ((DXPopupMenu)export.DropDownControl).Items[0].GenerateClickEvent(); }, shown, d => true));
        window.Close();
        Assert.Equal(new[] { "GanttChartExportDialog", "DialogForm" }, shown);
        Assert.StartsWith("%PDF", File.ReadAllText(pdf));
    }
}
