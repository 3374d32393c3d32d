namespace EvvoVik
{
    using System;
    using Microsoft.Win32;

    internal class VCTests
    {
        // Tests VC2015-2019 runtime to assist in startup-latency issues
        public static void RunVC2015To2019Tests()
        {
            // Any exception while opening the block or running the check is swallowed, leaving no
            // result line.
            try
            {
                Diagnostics.StartTestingBlock("VC2015-2019 System Tests");
                ExistenceTest();
            }
            catch
            {
            }
        }
        private static void ExistenceTest()
        {
            // This test checks the existence of Visual C++ 2015-2019 Runtimes. Users without this runtime experience
            // high-latency (30 seconds) on loading some DLLs, making our product appear slow and/or defective.
            // Since this has the potential to cause several Calls every month, it's better (faster) to run these tests
            // at installation and cache the results.

            bool TestResult = false;

            try
            {
                // On a 64-bit OS the x86 runtime is required, plus at least one of x64 or ia64;
                // any other combination fails.
                if (Environment.Is64BitOperatingSystem)
                {
                    // All runtime keys are read through the 32-bit view. A missing key or value
                    // reads as 0, which counts as not installed.
                    if (Utilities.ReadRegistryLong(RegistryHive.LocalMachine, "SOFTWARE\\Microsoft\\VisualStudio\\14.0\\VC\\Runtimes\\x86", "Installed", 0, RegistryView.Registry32) == 0)
                    {
                        TestResult = false;
                    }
                    else if (Utilities.ReadRegistryLong(RegistryHive.LocalMachine, "SOFTWARE\\Microsoft\\VisualStudio\\14.0\\VC\\Runtimes\\x64", "Installed", 0, RegistryView.Registry32) == 0 && Utilities.ReadRegistryLong(RegistryHive.LocalMachine, "SOFTWARE\\Microsoft\\VisualStudio\\14.0\\VC\\Runtimes\\ia64", "Installed", 0, RegistryView.Registry32) == 0)
                    {
                        TestResult = false;
                    }
                    else
                    {
                        TestResult = true;
                    }
                }
                else
                {
                    // On a 32-bit OS only the x86 runtime is checked.
                    TestResult = Utilities.ReadRegistryLong(RegistryHive.LocalMachine, "SOFTWARE\\Microsoft\\VisualStudio\\14.0\\VC\\Runtimes\\x86", "Installed", 0, RegistryView.Registry32) != 0;
                }
            }
            catch
            {
            }

            // If reading the registry throws, TestResult stays false, so the log reads Failed.
            Program.g_Log.WriteToLogFile("Existence Test: " + (TestResult ? "Passed" : "Failed"), p_NewHeading: false);
        }
    }
}
