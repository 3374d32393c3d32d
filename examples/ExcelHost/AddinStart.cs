using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.Office.Interop.Excel;

namespace ExcelHost
{
    /// <summary>
    /// One add-in as Excel holds it: its workbook, the .NET start class its VBA creates, and the VBA's calls into it.
    /// </summary>
    internal abstract class AddinStart
    {
        /// <summary>The add-ins the host can start, by the name given on the command line.</summary>
        public static readonly Dictionary<string, Func<ApplicationClass, AddinStart>> Known =
            new Dictionary<string, Func<ApplicationClass, AddinStart>>(StringComparer.OrdinalIgnoreCase)
            {
                ["PrecisionTree"] = excel => new PrecisionTreeStart(excel),
            };

        protected readonly ApplicationClass Excel;
        protected Workbook Book;
        /// <summary>The add-in's start class, held late bound as the VBA holds it.</summary>
        protected object Library;

        protected AddinStart(ApplicationClass p_Excel)
        {
            Excel = p_Excel;
        }

        /// <summary>The add-in workbook's file name, e.g. PrecisionTree.xlam.</summary>
        protected abstract string WorkbookName { get; }

        /// <summary>The start class the VBA creates ("namespace.class, assembly").</summary>
        protected abstract string LibraryClass { get; }

        /// <summary>The workbook VBA's start: calls into Library.</summary>
        public abstract void Start();

        /// <summary>The workbook VBA's unload (Auto_Close).</summary>
        public virtual void Stop()
        {
            if (Library != null)
            {
                Call("Free");
            }
        }

        /// <summary>
        /// Opens the add-in workbook from the AddIns folder beside the host. One that is not there is made with the names
        /// and cells every add-in workbook carries and saved there.
        /// </summary>
        public void Open()
        {
            string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AddIns", WorkbookName);
            if (File.Exists(file))
            {
                Book = Excel.Workbooks.Open(file);
            }
            else
            {
                Book = Excel.Workbooks.Add();
                Worksheet sheet = (Worksheet)Book.Worksheets[1];
                string[] excelStrings = { "=1", "=#N/A", "=#NULL!", "=#DIV/0!", "=#NUM!", "=#REF!", "=#VALUE!", "=TRUE", "=FALSE" };
                for (int i = 0; i < excelStrings.Length; i++)
                {
                    sheet.Range["B" + (i + 1)].Formula = excelStrings[i];
                }
                sheet.Range["C1"].Formula = "=DATE(2000,1,1)";
                sheet.Range["C2"].Formula = "=TIME(0,0,0)";
                sheet.Range["C3"].Formula = "=DATEVALUE(\"1/1/2000\")";
                Book.Names.Add("Dtools5ExcelStrings", "=Sheet1!$B$1:$B$9");
                Book.Names.Add("DateAndTimeExcelStrings", "=Sheet1!$C$1:$C$3");
                Book.Names.Add("Formula2TestCell", "=Sheet1!$A$1");
                Directory.CreateDirectory(Path.GetDirectoryName(file));
                Book.SaveAs(file);
            }
            Book.IsAddin = true;
        }

        /// <summary>Creates the start class as the VBA's CreateObject does.</summary>
        protected void CreateLibrary()
        {
            Library = Activator.CreateInstance(Type.GetType(LibraryClass, true));
        }

        /// <summary>A late-bound call, as VBA makes it on an Object variable.</summary>
        protected object Call(string p_Member, params object[] p_Args)
        {
            return Library.GetType().InvokeMember(p_Member, BindingFlags.InvokeMethod | BindingFlags.GetProperty | BindingFlags.Public | BindingFlags.Instance,
                                                  null, Library, p_Args, CultureInfo.InvariantCulture);
        }

        /// <summary>A workbook macro the add-in runs by name (Run, OnTime), standing for a call into the add-in.</summary>
        protected void Macro(string p_Name, Func<object[], object> p_Handler)
        {
            Excel.RegisterMacro(WorkbookName + "!" + p_Name, args =>
            {
                m_LastMacroRun = DateTime.Now;
                return p_Handler(args);
            });
        }

        private DateTime m_LastMacroRun = DateTime.Now;

        /// <summary>A ribbon command: the add-in member it calls, with its arguments ("Name=arg,arg").</summary>
        public virtual object Command(string p_Command)
        {
            string[] parts = p_Command.Split(new[] { '=' }, 2);
            object[] args = parts.Length == 1 ? new object[0] : parts[1].Split(',').Select(Argument).ToArray();
            return Call(parts[0], args);
        }

        private static object Argument(string p_Text)
        {
            if (int.TryParse(p_Text, NumberStyles.Integer, CultureInfo.InvariantCulture, out int i)) return i;
            if (bool.TryParse(p_Text, out bool b)) return b;
            return p_Text;
        }

        /// <summary>Lets Excel run what the add-in scheduled with OnTime: messages are handled until no macro ran for a while.</summary>
        public void RunScheduledMacros()
        {
            m_LastMacroRun = DateTime.Now;
            while (DateTime.Now < m_LastMacroRun.AddMilliseconds(300))
            {
                System.Windows.Forms.Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
        }
    }
}
