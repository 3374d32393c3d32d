using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Galvator.DT.Core;
using Galvator.DT.XLUtil;
using Galvator.Risk.Main;
using Galvator.Risk.SRA;
using Excel = Microsoft.Office.Interop.Excel;

/// <summary>The Risk context as the Risk manager builds it over an add-in workbook in the Excel stand-in, and the SRA layer on it.</summary>
static class TestSupport
{
    public static readonly string SmallProject = Path.Combine(AppContext.BaseDirectory, "SmallProject.xml");

    public static RiskContext NewRiskContext()
    {
        Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\" + (Environment.Is64BitProcess ? @"Wow6432Node\" : "") + "Galvator",
            "System Directory", AppDomain.CurrentDomain.BaseDirectory);
        Excel.Workbook wb = new Excel.ApplicationClass().Workbooks.Add();
        Excel.Worksheet ws = (Excel.Worksheet)wb.Worksheets[1];
        string[] strings = { "=1", "=#N/A", "=#NULL!", "=#DIV/0!", "=#NUM!", "=#REF!", "=#VALUE!", "=TRUE", "=FALSE" };
        for (int i = 0; i < strings.Length; i++) ws.Range["B" + (i + 1)].Formula = strings[i];
        ws.Range["C1"].Formula = "=DATE(2000,1,1)";
        ws.Range["C2"].Formula = "=TIME(0,0,0)";
        ws.Range["C3"].Formula = "=DATEVALUE(\"1/1/2000\")";
        wb.Names.Add("Dtools5ExcelStrings", "=Sheet1!$B$1:$B$9");
        wb.Names.Add("DateAndTimeExcelStrings", "=Sheet1!$C$1:$C$3");
        wb.Names.Add("Formula2TestCell", "=Sheet1!$A$1");
        return new RiskContext(wb, null, new DebugLog("sra-tests.log", LogEnabledState.Disabled), new ProductVersion("8.9.0"));
    }

    /// <summary>The SRA layer on a fresh context, with the add-in's calculator macros registered in Excel as the add-in workbook holds them.</summary>
    public static SRAMain NewSRAMain(out RiskContext p_Context)
    {
        p_Context = NewRiskContext();
        var app = (Excel.ApplicationClass)p_Context.ExcelApplication;
        // Excel's main window, which owns the add-in's windows.
        var mainWindow = new Form { Text = "Excel", ShowInTaskbar = false, Tag = "NoAutoClose" };
        mainWindow.Show();
        app.HostWindowHandle = mainWindow.Handle;
        // As the Risk add-in's start does: the utility macro sheet that formula translation runs on.
        p_Context.ConfigureExcel4UtilityMacroSheet(p_Context.AddinWorkbook);
        // ... and its simulation manager: the simulation settings the Gantt window reads.
        p_Context.SimulationSettings = new SimulationSettings(p_Context, (Excel.Workbook)null);
        foreach (string macro in new[] { "Risk.xlam!SetupSRACalculatorMacroName", "Risk.xlam!RemoveSRACalculatorMacroName" })
            app.RegisterMacro(macro, a => null);
        // As the Risk manager's NewWorkbook handler: a new workbook becomes a known workbook; the user works in one.
        RiskContext context = p_Context;
        app.NewWorkbook += w => { List<RiskWorkbook> dead = null; context.KnownWorkbooks.Update(false, ref dead); };
        app.Workbooks.Add();
        return SRAMain.Instance(p_Context, new AddinWindowManager());
    }

    /// <summary>Imports p_File through the SRA menu's Import command, accepting each dialog (after p_Answer's choices); gives the dialogs shown.</summary>
    public static List<string> Import(SRAMain p_SRA, RiskContext p_Context, string p_File, Action<Form> p_Answer = null)
    {
        RegistryUtil.WriteValue(p_Context.get_RootRegistryKey(RegistryBranch.CurrentUser) + "\\Recently Imported Projects", "SRA0", p_File);
        var shown = new List<string>();
        Xunit.Assert.Null(AnsweringDialogs(() => Xunit.Assert.True(p_SRA.ImportSchedule()), shown,
            d => { p_Answer?.Invoke(Application.OpenForms.Cast<Form>().Last(f => f.GetType().Name == d)); return true; }));
        // As the Risk manager does after each command: the workbook the import made becomes a known workbook.
        List<RiskWorkbook> dead = null;
        p_Context.KnownWorkbooks.Update(false, ref dead);
        return shown;
    }

    public static Excel.Worksheet Sheet(RiskContext p_Context, string p_Name) => (Excel.Worksheet)p_Context.ExcelApplication.ActiveWorkbook.Worksheets[p_Name];

    /// <summary>Runs p_Action while answering each modal dialog as a user would: its OK (accept) button when p_Accept says so
    /// for the dialog's type, else its Cancel button. The types of the dialogs shown go to p_Shown.</summary>
    public static Exception AnsweringDialogs(Action p_Action, List<string> p_Shown, Func<string, bool> p_Accept)
    {
        using (var timer = new Timer { Interval = 200 })
        {
            timer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(x => x.Visible && x.Modal && !"NoAutoClose".Equals(x.Tag)).ToList())
                {
                    p_Shown.Add(f.GetType().Name);
                    (p_Accept(f.GetType().Name) ? f.AcceptButton : f.CancelButton)?.PerformClick();
                }
            };
            timer.Start();
            return Xunit.Record.Exception(p_Action);
        }
    }
}
