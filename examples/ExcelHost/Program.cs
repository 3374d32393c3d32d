using System;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Office.Interop.Excel;

namespace ExcelHost
{
    /// <summary>
    /// Does Excel's part in an add-in's start: ExcelHost &lt;add-in&gt; [command[=arg,...]] ...
    /// It opens the add-in workbook in the Excel stand-in, starts the add-in as the workbook's VBA does, passes the
    /// commands (the ribbon's) to the add-in and unloads it at the end.
    /// </summary>
    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            if (args.Length == 0 || !AddinStart.Known.TryGetValue(args[0], out var make))
            {
                Console.Error.WriteLine("usage: ExcelHost <" + string.Join("|", AddinStart.Known.Keys) + "> [command[=arg,...]] ...");
                return 2;
            }
            // Macros scheduled with OnTime come back to this thread, as in Excel.
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            var excel = new ApplicationClass();
            AddinStart addin = make(excel);
            int result = 0;
            try
            {
                addin.Open();
                addin.Start();
                addin.RunScheduledMacros();
                foreach (string command in args.Skip(1))
                {
                    Console.WriteLine(command + " -> " + (addin.Command(command) ?? "done"));
                    addin.RunScheduledMacros();
                }
            }
            catch (Exception ex)
            {
                Exception inner = ex.GetBaseException();
                Console.WriteLine(args[0] + " start ended: " + inner.GetType().Name + ": " + inner.Message);
                result = 1;
            }
            finally
            {
                try
                {
                    addin.Stop();
                }
                catch (Exception ex)
                {
                    Console.WriteLine(args[0] + " unload failed: " + ex.GetBaseException().Message);
                    result = result == 0 ? 1 : result;
                }
                excel.Quit();
            }
            return result;
        }
    }
}
