using System;
using System.IO;
using System.Reflection;
using Microsoft.Office.Interop.Excel;

namespace ExcelHost
{
    /// <summary>Adds Evolver to the add-ins the host can start, before Main runs.</summary>
    internal static class EvolverAddin
    {
        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Register()
        {
            AddinStart.Known["Evolver"] = excel => new EvolverStart(excel);
        }
    }

    /// <summary>
    /// Evolver.xlam's start: its VBA creates the callback manager and asks it for the application with the add-in
    /// workbook and its callbacks; the application's constructor runs the whole start and schedules
    /// EvolverCallback_InitializationCompleted, which the workbook macro passes back to InitializationCallback. The
    /// ribbon's buttons call ExecuteRibbonCommand with the control's name.
    /// </summary>
    internal sealed class EvolverStart : AddinStart
    {
        public EvolverStart(ApplicationClass p_Excel) : base(p_Excel)
        {
        }

        protected override string WorkbookName => "Evolver.xlam";

        protected override string LibraryClass => "Galvator.Evolver.Manager.Library+AddinCallbackManager, Galvator.Evolver.Manager";

        public override void Start()
        {
            // The ribbon workbook lies beside Evolver.xlam; its VBA's initialization hands back the ribbon controller.
            string ribbonFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AddIns", "EvolverRibbon_EN.xlam");
            if (!File.Exists(ribbonFile))
            {
                Workbook ribbon = Excel.Workbooks.Add();
                ribbon.SaveAs(ribbonFile);
                ribbon.Close(false);
            }
            // The installer puts EvLib beside the add-in, and Evolver checks that the file is there before loading it; here
            // an empty EvLib8_x64.dll stands beside the stand-in libEvLib8_x64.so, which kernel32's LoadLibraryA loads for it.
            string evLib = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EvLib8_x64.dll");
            if (!File.Exists(evLib))
            {
                File.WriteAllBytes(evLib, new byte[0]);
            }
            Excel.RegisterMacro("EvolverInitializeRibbonController", args => new WorkbookCallbacks(Excel.Workbooks["EvolverRibbon_EN.xlam"]));
            Macro("EvolverCallback_InitializationCompleted", args => Call("InitializationCallback"));
            Macro("EvolverShutdown", args => { Stop(); return null; });
            CreateLibrary();
            Library = Call("GetApplication", Book, new WorkbookCallbacks(Book));
            m_Started = true;
        }

        private bool m_Started;

        /// <summary>A ribbon button: the control's name passed to ExecuteRibbonCommand.</summary>
        public override object Command(string p_Command)
        {
            return Call("ExecuteRibbonCommand", p_Command);
        }

        /// <summary>The workbook VBA's unload: the application's Shutdown.</summary>
        public override void Stop()
        {
            // A start that failed has shut itself down already.
            if (m_Started)
            {
                object application = Library;
                m_Started = false;
                application.GetType().InvokeMember("Shutdown", BindingFlags.InvokeMethod, null, application, new object[] { false });
            }
        }
    }
}
