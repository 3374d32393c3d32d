/*
 * Runs a fixed sequence of system, framework, runtime, Office, license and install checks and
 * writes every result into one shared log held in Program.g_Log. It returns an empty string on
 * success or an error message. RunDiagnostics creates that log before anything else, so each test
 * method here and in the other test classes can write to it without checking. Each test opens its
 * section through StartTestingBlock, which also updates the progress dialog when one exists.
 * Failures inside the test sequence are swallowed so later tests still run, and the log is closed
 * in every case.
 */
using System;
using System.IO;
using Microsoft.Win32;

namespace EvvoVik
{
    static class Diagnostics
    {
        /// <summary>
        /// Only an exception from creating the log or writing its first line reaches the outer
        /// catch and becomes the returned message. Anything thrown later is swallowed by the inner
        /// catch, so such a run still returns an empty string and counts as completed.
        /// </summary>
        public static string RunDiagnostics()
        {
            string lErrorMessage = "";
            try
            {
                // A new log object is created on every call, so running the tests twice does not
                // reuse the previous run's log.
                Program.g_Log = new PDLogFile();
                Program.g_Log.WriteToLogFile("Starting Galvator Diagnostics: " + DateTime.Now.ToString(), false);

                try
                {
                    //We have to use a try/catch because these tests can cause the program to crash on some Windows installations
                    //But I want to continue on even if those fail, to get the maximum benefit of the tests

                    string lAppVersion = Utilities.GetFileVersion(System.Windows.Forms.Application.ExecutablePath);
                    Program.g_Log.WriteToLogFile("Diagnostic Utility Version: " + lAppVersion, false);
                    Program.g_Log.WriteToLogFile("Log File Path = " + Program.g_Log.LogFilePath, false);

                    SoftwareInfo.WriteWindowsOSInformationToLog();
                    PerformWindowsTests();

                    NET40FrameworkTests(false);
                    // The 32-bit framework directory is checked on every system, and the
                    // Framework64 one only when the OS is 64-bit.
                    if (Environment.Is64BitOperatingSystem)
                        NET40FrameworkTests(true);

                    WindowsTests.RunWindowsTests();
                    VB6Tests.RunVB6Tests();
                    VCTests.RunVC2015To2019Tests();

                    PDExcelInfo pdei = new PDExcelInfo();
                    pdei.WriteToLog(Program.g_Log);

                    WriteGalvatorDirectoryLocationsToLog();
                    ComponentTests.RunDTSSystemTests();
                    AtRiskTests.RunAtRiskTest();

                	LicenseInfo.LicenseLocations();
                    LicenseInfo.WriteLicensesToLog();

                    SoftwareInfo.OfficeOptions();
                    OfficeTests.ExcelCOMTypeLibraryRegistrations();
                    OfficeTests.OfficeCOMTypeLibraryRegistrations();
                    OfficeTests.ExcelAPIVersionConsistencyTest();
                    OfficeTests.ExcelAPITestForEmptyRegistryKeys();
                    OfficeTests.IsExcelRunningTest();
                    OfficeTests.TestOfRegisteredExcelTypeLibraryLocations();

                    OfficeTests.RunRegistrySecurityTests();

                    SoftwareInfo.OfficeSecuritySettings();

                    SoftwareInfo.OfficeGroupPolicies();

                    SoftwareInfo.GalvatorRegistryEntries();

                    SoftwareInfo.GalvatorDirectoryContents();
                }
                catch
                {
                }
            }
            catch (Exception ex)
            {
                lErrorMessage = "Diagnostics Failed: " + ex.Message;
            }
            finally
            {
                // The null-conditional covers a constructor that threw before g_Log was set. The
                // argument is true only when no error message was recorded.
                Program.g_Log?.CloseLogFile(lErrorMessage == "");
            }
                
            return lErrorMessage;
        }

        /// <summary>
        /// Writes the heading with the second WriteToLogFile argument true, unlike the plain result
        /// lines, and mirrors it in the progress dialog. Whichever of the log or the dialog is null
        /// is skipped. Refresh repaints the dialog so the new text shows before the next test
        /// starts.
        /// </summary>
        public static void StartTestingBlock(string p_Text)
		{
            if (Program.g_Log != null)
            	Program.g_Log.WriteToLogFile(p_Text, true);
            if (Program.g_Dialog != null)
            {
                Program.g_Dialog.StatusText = "Running Diagnostic Test\r\n" + p_Text;
                Program.g_Dialog.Refresh();
            }
		}

        internal static void PerformWindowsTests()
        {
            Diagnostics.StartTestingBlock("Windows OS Tests");

            //When breaking a path into it's directories, Galvator code has traditionally assumed
            //that all really will be complete paths.  If this directory exists it will cause us to not even
            //recognize it as a path.
            Program.g_Log.WriteToLogFile("'C:\\Program' File Bug Test: " + (File.Exists(@"C:\Program") ? "Failed" : "Passed"), false);

            // Reads the value from the 32-bit registry view; any non-zero result adds the extra
            // line below.
            int lValue = Utilities.ReadRegistryLong(Microsoft.Win32.RegistryHive.LocalMachine, @"System\CurrentControlSet\Control\Lsa\FipsAlgorithmPolicy", "Enabled", 0, Microsoft.Win32.RegistryView.Registry32);
            Program.g_Log.WriteToLogFile(@"HKLM\System\CurrentControlSet\Control\Lsa\FipsAlgorithmPolicy Enabled Setting = " + lValue.ToString(), false);
            if (lValue != 0)
                Program.g_Log.WriteToLogFile("  - A non-zero value here was the source of a problem that has been addressed since DTS 5.7.1", false);
        }

        /// <summary>
        /// Checks, in order, that the framework directory exists, then mscorlib.dll, then
        /// RegAsm.exe inside it, stopping at the first miss, and logs one Status line. For example,
        /// with p_64Bit true, the Framework64 directory present and RegAsm.exe missing, the log
        /// shows "Status: File RegAsm.exe not found.".
        /// </summary>
        internal static void NET40FrameworkTests(bool p_64Bit)
        {
            string lStatus = "";
            string lFrameworkDirectory = "";
            string lFilename = "";

            Diagnostics.StartTestingBlock(".NET 4.0 Framework" + (p_64Bit ? " x64" : " x86"));

            try
            {
                lFrameworkDirectory = Utilities.WindowsDirectory + "\\Microsoft.NET\\Framework" + (p_64Bit ? "64" : "") + "\\v4.0.30319";
                Program.g_Log.WriteToLogFile("Framework Directory = " + lFrameworkDirectory, false);
                if (!Directory.Exists(lFrameworkDirectory))
                {
                    lStatus = "Directory does not exist.";
                }
                else
                {
                    lFilename = "mscorlib.dll";
                    if (!File.Exists(lFrameworkDirectory + "\\" + lFilename))
                    {
                        lStatus = "File " + lFilename + " not found.";
                    }
                    else
                    {
                        lFilename = "RegAsm.exe";
                        if (!File.Exists(lFrameworkDirectory + "\\" + lFilename))
                            lStatus = "File " + lFilename + " not found.";
                        else
                            lStatus = "Passed";
                    }
                }
            }
            catch (Exception ex)
            {
                // lStatus is normally still empty when an exception arrives, so the status is just
                // the exception text in parentheses.
                lStatus = lStatus + " (Exception: " + ex.ToString() + ")";
            }

            Program.g_Log.WriteToLogFile("Status: " + lStatus, false);
        }

        public static void WriteGalvatorDirectoryLocationsToLog()
        {
            Diagnostics.StartTestingBlock("Galvator Directory Locations");

            // It stops early only when both directories are empty. If one is known, both lines are
            // written and the other is left blank.
            if (Utilities.GalvatorMainDirectory == "" && Utilities.GalvatorSystemDirectory == "")
            {
                Program.g_Log.WriteToLogFile("Program not found", false);
                return;
            }

            Program.g_Log.WriteToLogFile("Galvator Main Directory = " + Utilities.GalvatorMainDirectory, false);
            Program.g_Log.WriteToLogFile("Galvator System Directory = " + Utilities.GalvatorSystemDirectory, false);
        }    
    }
}
