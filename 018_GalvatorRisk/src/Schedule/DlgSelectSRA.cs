/*
 * Declares the callback signature used to hand a chosen schedule file location to a handler.
 */
using System.Windows.Forms;
using Galvator.Risk.Main;
using Galvator.Risk.SRA.Schedule;
using Galvator.DT.XLUtil;
using Microsoft.Office.Interop.Excel;
using Excel = Microsoft.Office.Interop.Excel;

namespace Galvator.Risk.Schedule
{
    delegate void FileSelectedDelegate(string p_FileLocation);
}
