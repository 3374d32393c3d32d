/*
 * Runs three checks against one Visual Basic 6 TypeLib entry and logs a Passed or Failed line for
 * each through Program.g_Log. All three read the default value of the same HKEY_CLASSES_ROOT key.
 * The first only looks for "MSVBVM60.DLL" in the text. The second confirms that the 32-bit view's
 * path exists as a file, and the third repeats that through the 64-bit view on 64-bit Windows.
 * Each check catches its own exceptions, so one failure does not stop the rest.
 */
using System;
using System.IO;
using Microsoft.Win32;

namespace EvvoVik
{
    internal class VB6Tests
    {
        /// <summary>
        /// StartTestingBlock runs before the checks. If it throws, the exception is swallowed and
        /// all three checks are skipped.
        /// </summary>
        public static void RunVB6Tests()
        {
            try
            {
                Diagnostics.StartTestingBlock("VB6 System Tests");

                SkypeTest();
                MSVBVM60Testx86();
                MSVBVM60Testx64();
            }
            catch
            {
            }
        }

        private static void SkypeTest()
        {
            bool TestResult = false;
            string RegKeyPath = "";
            string RegKeyValue = "";

            try
            {
                // If the Skype Registry value is correct, assume that our DLLs are are also
                // registered correctly.
                RegKeyPath = @"TypeLib\{000204EF-0000-0000-C000-000000000046}\6.0\9\win32";
                // A missing key or value returns "", which fails the IndexOf test.
                RegKeyValue = Utilities.ReadRegistryString(RegistryHive.ClassesRoot, RegKeyPath, "", "", RegistryView.Registry32);
                TestResult = (RegKeyValue.IndexOf("MSVBVM60.DLL", StringComparison.OrdinalIgnoreCase) >= 0);
            }
            catch
            {
            }

            Program.g_Log.WriteToLogFile("Skype Test: " + (TestResult ? "Passed" : "Failed") + " (" + RegKeyValue + ")", p_NewHeading: false);
        }

        private static void MSVBVM60Testx86()
        {
            bool TestResult = false;
            string RegKeyPath = "";
            string RegKeyTarget = "";

            try
            {
                RegKeyPath = @"TypeLib\{000204EF-0000-0000-C000-000000000046}\6.0\9\win32";
                RegKeyTarget = Utilities.ReadRegistryString(RegistryHive.ClassesRoot, RegKeyPath, "", "", RegistryView.Registry32);
                TestResult = (File.Exists(RegKeyTarget));
            }
            catch
            {
            }

            // An empty path is logged as "Registry value not found." instead of empty parentheses.
            Program.g_Log.WriteToLogFile("MSVBVM60Testx86: " + (TestResult ? "Passed" : "Failed") + " (" + (RegKeyTarget == "" ? "Registry value not found." : RegKeyTarget) + ")", p_NewHeading: false);
        }

        private static void MSVBVM60Testx64()
        {
            bool TestResult = false;
            string RegKeyPath = "";
            string RegKeyTarget = "";

            try
            {
                if (Environment.Is64BitOperatingSystem)
                {
                    RegKeyPath = @"TypeLib\{000204EF-0000-0000-C000-000000000046}\6.0\9\win32";
                    // Reads the same key path through the 64-bit registry view.
                    RegKeyTarget = Utilities.ReadRegistryString(RegistryHive.ClassesRoot, RegKeyPath, "", "", RegistryView.Registry64);
                    TestResult = (File.Exists(RegKeyTarget));
                    Program.g_Log.WriteToLogFile("MSVBVM60Testx64: " + (TestResult ? "Passed" : "Failed") + " (" + (RegKeyTarget == "" ? "Registry value not found." : RegKeyTarget) + ")", p_NewHeading: false);
                }
                else
                {
                    Program.g_Log.WriteToLogFile("MSVBVM60Testx64: Not running the test, because this is a 32-bit machine.", p_NewHeading: false);
                }
            }
            catch
            {
            }
        }
    }
}
