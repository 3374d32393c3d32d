using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Galvator.DT.Core;
using Galvator.PrecisionTree.Main;
using Microsoft.Office.Interop.Excel;
using Xunit;

namespace Galvator.PrecisionTree.Tests
{
    // The started add-ins are not freed: Free disposes the context, which releases the Excel objects through
    // Marshal.ReleaseComObject, which takes only real COM objects, not the Excel stand-in's.
    public class StartTests
    {
        static StartTests()
        {
            // The licence libraries (native stand-ins) are loaded from the system directory: here.
            Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\" + (Environment.Is64BitProcess ? @"Wow6432Node\" : "") + "Galvator",
                                              "System Directory", AppDomain.CurrentDomain.BaseDirectory);
        }

        /// <summary>A fresh Excel with PrecisionTree's add-in workbook: the names and cells the add-in reads.</summary>
        private static Workbook AddinWorkbook(bool p_WithTestCell = true)
        {
            Workbook wb = new ApplicationClass().Workbooks.Add();
            Worksheet ws = (Worksheet)wb.Worksheets[1];
            string[] strings = { "=1", "=#N/A", "=#NULL!", "=#DIV/0!", "=#NUM!", "=#REF!", "=#VALUE!", "=TRUE", "=FALSE" };
            for (int i = 0; i < strings.Length; i++) ws.Range["B" + (i + 1)].Formula = strings[i];
            ws.Range["C1"].Formula = "=DATE(2000,1,1)";
            ws.Range["C2"].Formula = "=TIME(0,0,0)";
            ws.Range["C3"].Formula = "=DATEVALUE(\"1/1/2000\")";
            wb.Names.Add("Dtools5ExcelStrings", "=Sheet1!$B$1:$B$9");
            wb.Names.Add("DateAndTimeExcelStrings", "=Sheet1!$C$1:$C$3");
            if (p_WithTestCell) wb.Names.Add("Formula2TestCell", "=Sheet1!$A$1");
            return wb;
        }

        private static void Initialize(Library p_Library, Workbook p_Book)
        {
            p_Library.Initialize(p_Book, null, "PrecisionTreeTests.Log", false, 8, 0, 0, @"HKEY_CURRENT_USER\Software\Galvator\PrecisionTree\8.0");
        }

        /// <summary>Runs p_Call, closing whatever window comes up as a user cancelling it would; gives the windows' names.</summary>
        private static List<string> Closing(Action p_Call, out Exception p_Error)
        {
            var shown = new List<string>();
            using (var closer = new Timer { Interval = 200 })
            {
                closer.Tick += (s, e) =>
                {
                    foreach (Form f in System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(x => x.Visible).ToList())
                    {
                        shown.Add(f.GetType().Name);
                        f.Close();
                    }
                };
                closer.Start();
                p_Error = Record.Exception(p_Call);
            }
            return shown;
        }

        [Fact]
        public void StartReachesTheLicenceCheckAndItsRefusalCancelsTheStart()
        {
            var library = new Library();
            Initialize(library, AddinWorkbook());
            List<string> shown = Closing(() => library.CheckOutLicense(), out Exception ex);
            Assert.Null(library.License);
            // Both licence libraries refuse, so the licence manager is opened; closing it cancels the start.
            // Under Mono the manager stops before its window, in a VB Declare with strings (PalFlexEx).
            if (ex is OperationCanceledException)
                Assert.Contains("LicenseDisplayDialog", shown);
            else
                Assert.Contains("LicenseDisplayDialogController.Display", ex.StackTrace);
        }

        [Fact]
        public void LicenceManagerClosedWithoutAChangeReportsItCancelled()
        {
            var library = new Library();
            Initialize(library, AddinWorkbook());
            LicenseDialogReturnStatus status = 0;
            List<string> shown = Closing(() => status = library.DisplayLicenseManager(), out Exception ex);
            Assert.Null(ex);
            Assert.Contains("LicenseDisplayDialog", shown);
            Assert.Equal(LicenseDialogReturnStatus.LicenseUnchanged, status);
        }

        /// <summary>
        /// A started PrecisionTree whose user has not yet answered the usage-data question. Its licence checkout is
        /// refused here; behind it the test attaches a licence as a checkout leaves it (test-only, as
        /// tests/Shared/AddinTestLicense.vb does for the VB parts), as the workbook calls these members only after it.
        /// </summary>
        private static Library NotYetAsked()
        {
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"Software\Galvator\UsageData\8.0", true)?.DeleteValue("UserConsent", false);
            var library = new Library();
            Initialize(library, AddinWorkbook());
            var context = (Galvator.DT.XLUtil.AddinContext)typeof(Library).Assembly.GetType("Galvator.PrecisionTree.Main.Globals").GetField("g_Context").GetValue(null);
            context.AttachLicense((Galvator.DT.XLUtil.AddinLicense)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(Galvator.DT.XLUtil.AddinLicense)));
            return library;
        }

        [Fact]
        public void UsageDataSettingIsReadBackAsSet()
        {
            Library library = NotYetAsked();
            library.SetSendUsageInfoState(1);
            Assert.Equal(1, library.GetSendUsageInfoState());
        }

        [Fact]
        public void UsageDataIsUnansweredUntilSetAndEveryOtherStateIsARefusal()
        {
            Library library = NotYetAsked();
            Assert.Equal(-1, library.GetSendUsageInfoState());
            library.SetSendUsageInfoState(0);
            Assert.Equal(0, library.LegacyTelemetry_GetSendUsageInfoState());
            library.SetSendUsageInfoState(1);
            library.SetSendUsageInfoState(-1);
            Assert.Equal(0, library.GetSendUsageInfoState());
        }

        [Fact]
        public void ExcelSwitchesComeBackAfterAStartAndAfterAFailedOne()
        {
            Workbook book = AddinWorkbook();
            book.Application.DisplayAlerts = false;
            var library = new Library();
            Initialize(library, book);
            Assert.True(book.Application.EnableEvents);
            Assert.True(book.Application.MultiThreadedCalculation.Enabled);
            Assert.False(book.Application.DisplayAlerts);

            // A workbook without Formula2TestCell is refused while events, alerts and multi-threaded calculation are off.
            Workbook bad = AddinWorkbook(false);
            var failed = new Library();
            Assert.Contains("Formula2TestCell", Assert.ThrowsAny<Exception>(() => Initialize(failed, bad)).Message);
            Assert.True(bad.Application.EnableEvents);
            Assert.True(bad.Application.MultiThreadedCalculation.Enabled);
            Assert.True(bad.Application.DisplayAlerts);
        }
    }
}
