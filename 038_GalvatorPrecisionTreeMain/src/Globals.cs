using Excel = Microsoft.Office.Interop.Excel;
using System.Diagnostics.CodeAnalysis;
using Microsoft.CSharp;
using Microsoft.VisualBasic.CompilerServices;

namespace Galvator.PrecisionTree.Main
{
    /// <summary>
    /// Marked as a standard module, so its static members act like VB module-level globals.
    /// </summary>
    [StandardModule]
    [SuppressMessage("Microsoft.Maintainability", "CA1501")]
    internal sealed class Globals
    {
		//! This will cache the Excel application for use by Global subroutines
		public static Excel.Application g_ExcelApplication;

		//! The add-in's context, created by Library.Initialize and released by Library.Free
		public static PrecisionTreeContext g_Context;

    }

}
