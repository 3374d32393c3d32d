using System.Linq;
using Galvator.Risk.Main;
using Galvator.Risk.SRA;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

/// <summary>Working on an imported model: copying tasks.</summary>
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
}
