/*
 * Drives the diagnostics form and its helpers: the logging check box creates and deletes an empty
 * trigger file, the run button rewrites the report and shows its path, and a directory in place of
 * the report makes the run fail. Further tests point the licence block at a fake install folder
 * through the registry, check a mutex probe and parse version strings. Tests that change the
 * trigger file, report path or registry restore them in `finally` blocks.
 */
using System.IO;
using System.Windows.Forms;
using EvvoVik;
using Microsoft.Win32;
using Xunit;

namespace EvvoVik.Tests
{
    // One class: the tests share the trigger file and the report in the temp directory.
    public class EvvoVikTests
    {
        /// <summary>
        /// `GetTempPath` ends with a separator, so plain concatenation gives a valid path.
        /// </summary>
        static readonly string TriggerFile = Path.GetTempPath() + "GalvatorLoggingDetail.txt";
        static readonly string ReportFile = Path.GetTempPath() + "BrireZa.txt";

        static T Find<T>(Form p_Form, string p_Name) where T : Control
        {
            // Searches nested controls too; a missing name throws on `[0]` instead of returning
            // null.
            return (T)p_Form.Controls.Find(p_Name, true)[0];
        }

        [Fact]
        public void LoggingCheckBoxCreatesAndRemovesTheTriggerFile()
        {
            // Any earlier trigger file is remembered so `finally` can put an empty one back,
            // though its old content is not restored.
            bool lWasOn = File.Exists(TriggerFile);
            File.Delete(TriggerFile);
            try
            {
                using (var lForm = new FormMain())
                {
                    var lBox = Find<CheckBox>(lForm, "checkBoxLogging");
                    lBox.Checked = true;
                    Assert.True(File.Exists(TriggerFile));
                    Assert.Equal(0, new FileInfo(TriggerFile).Length);
                    lBox.Checked = false;
                    Assert.False(File.Exists(TriggerFile));
                }
            }
            finally
            {
                if (lWasOn)
                    File.Create(TriggerFile).Dispose();
            }
        }

        [Fact]
        public void OpeningTheFormShowsAnExistingTriggerFileWithoutTouchingIt()
        {
            bool lWasOn = File.Exists(TriggerFile);
            // Known content lets the test detect whether opening the form rewrites the file.
            File.WriteAllText(TriggerFile, "kept");
            try
            {
                using (var lForm = new FormMain())
                {
                    Assert.True(Find<CheckBox>(lForm, "checkBoxLogging").Checked);
                    Assert.Equal("kept", File.ReadAllText(TriggerFile));
                }
            }
            finally
            {
                File.Delete(TriggerFile);
                if (lWasOn)
                    File.Create(TriggerFile).Dispose();
            }
        }

        [Fact]
        public void RunTestsWritesTheReportAndShowsItsPath()
        {
            using (var lForm = new FormMain())
            {
                // `PerformClick` only raises `Click` on a button that can be selected, which needs
                // the form to be visible.
                lForm.Show();
                // Stale text here lets the assertion below prove the report is replaced and not
                // appended to.
                File.WriteAllText(ReportFile, "old report");
                Find<Button>(lForm, "buttonRunTests").PerformClick();

                Assert.Equal("Diagnostics Completed\r\nThe log file can be found at " + ReportFile, lForm.StatusText);
                string lReport = File.ReadAllText(ReportFile);
                Assert.DoesNotContain("old report", lReport);
                Assert.StartsWith("Starting Galvator Diagnostics: ", lReport);
                // A Windows-only probe reports its failure and the run goes on to the later blocks.
                Assert.Contains("Test of Windows Management Instrumentation Service: Failed", lReport);
            Assert.Contains("License System (Cryptlex Local Licenses)", lReport);
                Assert.Contains("Excel API Version Consistency Test: ", lReport);
                Assert.Contains("Registry Security Tests", lReport);
                Assert.Contains("Diagnostic Log Terminated", lReport);
            }
        }

        [Fact]
        public void ALogThatCannotBeReplacedEndsTheRunWithAFailureMessage()
        {
            File.Delete(ReportFile);
            // A directory at the report path makes deleting the old log fail, so the run stops
            // with its failure message.
            Directory.CreateDirectory(ReportFile);
            try
            {
                // Clears the static log object that other tests may have left set.
                Program.g_Log = null;
                Assert.Equal("Diagnostics Failed: Unable to delete existing log file.", Diagnostics.RunDiagnostics());
            }
            finally
            {
                // The directory must go, or later tests could not write the report.
                Directory.Delete(ReportFile);
            }
        }

        [Fact]
        public void TheLocalLicenceBlockReportsTheRefusalOfTheLicenceLibrary()
        {
            // Empty files carrying the install file names stand in for an installation the licence
            // block can find.
            string lInstall = Path.Combine(Path.GetTempPath(), "EvvoVikTestInstall");
            Directory.CreateDirectory(lInstall);
            File.WriteAllText(Path.Combine(lInstall, "Dtools8_x86.xll"), "");
            File.WriteAllText(Path.Combine(lInstall, "PalCrypt8_x86.dll"), "");
            // Writing under `HKEY_LOCAL_MACHINE` needs administrator rights; the key is deleted
            // afterwards only if this test created it.
            bool lKeyExisted = Registry.LocalMachine.OpenSubKey(@"Software\Galvator") != null;
            using (RegistryKey lKey = Registry.LocalMachine.CreateSubKey(@"Software\Galvator"))
            {
                object lOld = lKey.GetValue("System Directory");
                lKey.SetValue("System Directory", lInstall);
                try
                {
                    // The licence block writes through the shared log, and the report file is read
                    // back below.
                    Program.g_Log = new PDLogFile();
                    LicenseInfo.WriteLicensesToLog();
                }
                finally
                {
                    if (lOld == null)
                        lKey.DeleteValue("System Directory");
                    else
                        lKey.SetValue("System Directory", lOld);
                    Directory.Delete(lInstall, true);
                }
            }
            if (!lKeyExisted)
                Registry.LocalMachine.DeleteSubKeyTree(@"Software\Galvator", false);
            string lReport = File.ReadAllText(ReportFile);
            Assert.Contains("License System (Cryptlex Local Licenses)", lReport);
            Assert.Contains("Failed: The licensing system is not available on this machine", lReport);
            Assert.DoesNotContain("AppActUtil", lReport);
        }

        [Fact]
        public void CheckingAMutexNobodyHoldsLeavesItFree()
        {
            // A fresh GUID keeps any other process from holding the same mutex name.
            string lName = "EvvoVikTests" + System.Guid.NewGuid().ToString("N");
            using (var lMutex = new System.Threading.Mutex(false, lName))
            {
                // A mutex is owned per thread, so if the check had kept it, the other thread's
                // `WaitOne(0)` would return false.
                Assert.False(Utilities.MutexCheckIfOwned(lName));
                bool lTaken = false;
                var lOther = new System.Threading.Thread(() => { lTaken = lMutex.WaitOne(0); if (lTaken) lMutex.ReleaseMutex(); });
                lOther.Start();
                lOther.Join();
                Assert.True(lTaken);
            }
        }

        [Theory]
        [InlineData("1033", 1033, 0, 0, 0)]
        [InlineData(" 16.0 ", 16, 0, 0, 0)]
        [InlineData("not a version", 0, 0, 0, 0)]
        public void VersionStringsFillOnlyTheirParts(string p_Text, int a, int b, int c, int d)
        {
            // Starting from 9 shows that parts missing from the text come back as 0 instead of
            // keeping their old values; " 16.0 " shows that surrounding spaces are accepted.
            int la = 9, lb = 9, lc = 9, ld = 9;
            Utilities.ParseVersionString(p_Text, ref la, ref lb, ref lc, ref ld);
            Assert.Equal(new[] { a, b, c, d }, new[] { la, lb, lc, ld });
        }
    }
}
