using System;
using System.IO;
using Microsoft.Office.Interop.Excel;

namespace ExcelHost
{
    /// <summary>PrecisionTree.xlam's start: Initialize, the licence checkout, then the initialization callback.</summary>
    internal sealed class PrecisionTreeStart : AddinStart
    {
        private const int VERSION_MAJOR = 8, VERSION_MINOR = 0, VERSION_REVISION = 0;

        public PrecisionTreeStart(ApplicationClass p_Excel) : base(p_Excel)
        {
        }

        protected override string WorkbookName => "PrecisionTree.xlam";

        protected override string LibraryClass => "Galvator.PrecisionTree.Main.Library, Galvator.PrecisionTree.Main";

        public override void Start()
        {
            CreateLibrary();
            // The log is written when the suite's logging trigger file exists (set by the diagnostics program).
            bool logEnabled = File.Exists(Path.Combine(Path.GetTempPath(), "GalvatorLoggingDetail.txt"));
            Call("Initialize", Book, new WorkbookCallbacks(Book), "PrecisionTree.Log", logEnabled,
                 VERSION_MAJOR, VERSION_MINOR, VERSION_REVISION, @"HKEY_CURRENT_USER\Software\Galvator\PrecisionTree\" + VERSION_MAJOR + ".0");
            Call("CheckOutLicense");
            Call("InitializationCallback");
        }
    }
}
