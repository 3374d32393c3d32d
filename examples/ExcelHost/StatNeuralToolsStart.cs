using System;
using System.IO;
using System.Runtime.CompilerServices;
using Microsoft.Office.Interop.Excel;

namespace ExcelHost
{
    /// <summary>Adds StatTools and NeuralTools to the add-ins the host can start, before Main runs.</summary>
    internal static class StatNeuralToolsAddins
    {
        [ModuleInitializer]
        internal static void Register()
        {
            AddinStart.Known["StatTools"] = excel => new StatToolsStart(excel);
            AddinStart.Known["NeuralTools"] = excel => new NeuralToolsStart(excel);
        }

        /// <summary>The log is written when the suite's logging trigger file exists (set by the diagnostics program).</summary>
        internal static bool LogEnabled => File.Exists(Path.Combine(Path.GetTempPath(), "GalvatorLoggingDetail.txt"));
    }

    /// <summary>StatTools.xlam's start: Initialize, the licence checkout, then the initialization callback (telemetry).</summary>
    internal sealed class StatToolsStart : AddinStart
    {
        public StatToolsStart(ApplicationClass p_Excel) : base(p_Excel)
        {
        }

        protected override string WorkbookName => "StatTools.xlam";

        protected override string LibraryClass => "Galvator.StatTools.Main.Library, Galvator.StatTools.Main";

        public override void Start()
        {
            CreateLibrary();
            // The last argument is the VBA's own StatTools object (help, variables); the host has none.
            Call("Initialize", Book, new WorkbookCallbacks(Book), "StatTools.Log", StatNeuralToolsAddins.LogEnabled, 8, 0, 0,
                 @"HKEY_CURRENT_USER\Software\Galvator\StatTools\8.0", null);
            Call("CheckOutLicense");
            Call("InitializationCallback");
        }
    }

    /// <summary>NeuralTools.xlam's start: Initialize, then the licence checkout.</summary>
    internal sealed class NeuralToolsStart : AddinStart
    {
        public NeuralToolsStart(ApplicationClass p_Excel) : base(p_Excel)
        {
        }

        protected override string WorkbookName => "NeuralTools.xlam";

        protected override string LibraryClass => "Galvator.NeuralTools.Main.Library, Galvator.NeuralTools.Main";

        public override void Start()
        {
            CreateLibrary();
            Call("Initialize", Book, new WorkbookCallbacks(Book), "NeuralTools.Log", StatNeuralToolsAddins.LogEnabled, 8, 0, 0,
                 @"HKEY_CURRENT_USER\Software\Galvator\NeuralTools\8.0");
            Call("CheckOutLicense");
        }
    }
}

namespace System.Runtime.CompilerServices
{
    /// <summary>net48 lacks this attribute; the compiler needs only its name to emit a module initializer.</summary>
    [AttributeUsage(AttributeTargets.Method, Inherited = false)]
    internal sealed class ModuleInitializerAttribute : Attribute
    {
    }
}
