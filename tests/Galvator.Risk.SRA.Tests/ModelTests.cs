using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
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

    [Fact]
    public void CopySettingsDefaultsAreSavedAndReset()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        TestSupport.Import(sra, context, TestSupport.SmallProject);
        bool initial = false, saved = false, reset = false;
        // In the Copy Settings dialog the user flips Truncation Max and saves it as the default, flips it back and resets
        // to the defaults; then puts the first default back and cancels.
        Assert.Null(TestSupport.AnsweringDialogs(() => sra.CopySpecial(TestSupport.Sheet(context, "Model").Range["A3"]), new List<string>(), d =>
        {
            Form dialog = Application.OpenForms.Cast<Form>().Last(f => f.GetType().Name == d);
            var truncationMax = (CheckEdit)dialog.Controls.Find("PalCheckTruncationMax", true).Single();
            var settings = (DropDownButton)dialog.Controls.Find("DXDropDownButtonSettings", true).Single();
            Action<int> menu = item => { settings.ShowDropDown(); ((DXPopupMenu)settings.DropDownControl).Items[item].GenerateClickEvent(); };
            initial = truncationMax.Checked;
            truncationMax.Checked = !initial;
            menu(0);
            saved = new CopySettings(sra).getColumnSelected(CustomTaskColumnNames.TruncationMax);
            truncationMax.Checked = initial;
            menu(1);
            reset = truncationMax.Checked;
            truncationMax.Checked = initial;
            menu(0);
            return false;
        }));
        Assert.Equal((!initial, !initial), (saved, reset));
    }
}
