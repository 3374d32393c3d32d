using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
using Galvator.Risk.Main;
using Galvator.Risk.SRA;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

/// <summary>The Model sheet, the Gantt window and its export dialog show English text: a key the string table lacks would show as "&lt;key&gt;".</summary>
public class TextTests
{
    static bool IsRawKey(object p_Text) => Regex.IsMatch(p_Text as string ?? "", @"<[\w.]+_[\w.]+>");

    static IEnumerable<string> RawKeys(Control p_Control) =>
        (IsRawKey(p_Control.Text) ? new[] { p_Control.Name + ": " + p_Control.Text } : new string[0]).Concat(p_Control.Controls.Cast<Control>().SelectMany(RawKeys));

    [Fact]
    public void ModelSheetGanttWindowAndExportDialogShowNoRawKey()
    {
        SRAMain sra = TestSupport.NewSRAMain(out RiskContext context);
        TestSupport.Import(sra, context, TestSupport.SmallProject);
        Excel.Worksheet model = TestSupport.Sheet(context, "Model");
        var raw = new List<string>();
        // The column headers and the first tasks.
        for (int row = 1; row <= 4; row++)
            for (int col = 1; col <= 40; col++)
                if (IsRawKey(((Excel.Range)model.Cells[row, col]).Value2)) raw.Add(((Excel.Range)model.Cells[row, col]).Value2.ToString());
        sra.StandardGantt();
        Form window = Application.OpenForms.Cast<Form>().Single(f => f.Visible && f.GetType().Name == "GanttChartWindow");
        raw.AddRange(RawKeys(window));
        var export = (DropDownButton)window.Controls.Find("DXDropDownButtonExport", true).Single();
        var shown = new List<string>();
        // Export menu, PDF: the page settings are read, then the dialog is cancelled.
        TestSupport.AnsweringDialogs(() => { export.ShowDropDown(); ((DXPopupMenu)export.DropDownControl).Items[0].GenerateClickEvent(); }, shown,
            d => { if (d == "GanttChartExportDialog") raw.AddRange(RawKeys(Application.OpenForms.Cast<Form>().Last(f => f.GetType().Name == d))); return false; });
        window.Close();
        Assert.Contains("GanttChartExportDialog", shown);
        Assert.Empty(raw);
    }
}
