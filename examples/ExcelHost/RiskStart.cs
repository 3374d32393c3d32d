using System;
using System.IO;
using Microsoft.Office.Interop.Excel;

namespace ExcelHost
{
    /// <summary>Adds Risk to the add-ins the host can start, before Main runs.</summary>
    internal static class RiskAddin
    {
        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Register()
        {
            AddinStart.Known["Risk"] = excel => new RiskStart(excel);
        }
    }

    /// <summary>
    /// Risk.xlam's start: its VBA creates the root object with the add-in workbook and its callbacks; the constructor
    /// runs the whole start (libraries, Excel set-up, context, interface, licence checkout, engines) and schedules the
    /// initialization callback with OnTime, which the workbook macro passes back to InitializationCallback.
    /// </summary>
    internal sealed class RiskStart : AddinStart
    {
        public RiskStart(ApplicationClass p_Excel) : base(p_Excel)
        {
        }

        protected override string WorkbookName => "Risk.xlam";

        protected override string LibraryClass => "Galvator.Risk.Manager.RiskApplication, Galvator.Risk.Manager8";

        public override void Start()
        {
            // The ribbon workbook lies beside Risk.xlam; its VBA's initialization hands back the ribbon controller, whose
            // calls run the ribbon workbook's macros.
            string ribbonFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AddIns", "RiskRibbon_EN.xlam");
            if (!File.Exists(ribbonFile))
            {
                Workbook ribbon = Excel.Workbooks.Add();
                ribbon.SaveAs(ribbonFile);
                ribbon.Close(false);
            }
            Excel.RegisterMacro("RiskInitializeRibbonController", args => new WorkbookCallbacks(Excel.Workbooks["RiskRibbon_EN.xlam"]));
            Macro("RiskCallback_InitializationCompleted", args => Call("InitializationCallback"));
            Library = Activator.CreateInstance(Type.GetType(LibraryClass, true), Book, new WorkbookCallbacks(Book));
        }

        /// <summary>The workbook VBA's unload: the root object's Shutdown.</summary>
        public override void Stop()
        {
            if (Library != null)
            {
                Call("Shutdown");
            }
        }
    }
}
