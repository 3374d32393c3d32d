/*
 * Runs the Windows-level checks in a fixed order and logs one Passed or Failed line per check
 * through Program.g_Log. The system DEP check calls GetSystemDEPPolicy directly and logs the raw
 * policy number. The process DEP check only writes a fixed note. The WMI check passes only if
 * every Win32_Service instance can be enumerated and its Derivation_ read as an array.
 */
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace EvvoVik
{
    internal class WindowsTests
    {
        [DllImport(dllName: "kernel32", EntryPoint = "GetSystemDEPPolicy")]
        private static extern int GetSystemDEPPolicy();

        [DllImport(dllName: "kernel32.dll", EntryPoint = "GetProcessDEPPolicy")]
        private static extern int GetProcessDEPPolicy(int hProcess, ref int flags, ref int permanent);

        [DllImport(dllName: "kernel32", EntryPoint = "OpenProcess")]
        private static extern int OpenProcess(int dwDesiredAccess, int bInheritHandle, int dwProcessId);

        private const int PROCESS_QUERY_INFORMATION = 0x0400;
        private const int PROCESS_VM_READ = 0x0010;

        /// <summary>
        /// This method has no try, unlike the checks it calls. An exception from StartTestingBlock
        /// reaches the caller, and then none of the checks run.
        /// </summary>
        public static void RunWindowsTests()
        {
            Diagnostics.StartTestingBlock("Windows Tests");

            DataExecutionPreventionTest_SystemSetting();
            DataExecutionPreventionTest_ProcessSetting();
            TestWindowsManagementInstrumentationService();
        }

        private static void DataExecutionPreventionTest_SystemSetting()
        {
            bool TestResult = false;
            // GetSystemDEPPolicy: https://msdn.microsoft.com/en-us/library/windows/desktop/cc704671(v=vs.85).aspx
            int systemDepPolicy = 0;

            try
            {
                systemDepPolicy = GetSystemDEPPolicy();
                // Policy values 0, 2 and 3 pass, and 1 or any other value fails. If the call
                // throws, systemDepPolicy stays 0 and TestResult stays false, so the log shows
                // "Failed (0)".
                TestResult = systemDepPolicy == 0 || systemDepPolicy == 2 || systemDepPolicy == 3;
            }
            catch
            {
            }

            Program.g_Log.WriteToLogFile("Test of Data Execution Prevention (System Setting): " + (TestResult ? "Passed" : "Failed") + " (" + systemDepPolicy + ")", p_NewHeading: false);
        }

        private static void DataExecutionPreventionTest_ProcessSetting()
        {
            Program.g_Log.WriteToLogFile("Test of Data Execution Prevention (Process Settings): This test is no longer needed.", p_NewHeading: false);
        }

        // Tests whether WMS is responding, but more importantly, is the WMI Provider Host service running for our DLLs.
        // If this test fails, WindowSR can't run (EventID 5090).
        public static void TestWindowsManagementInstrumentationService()
        {
            bool TestResult = false;
            object objWMS = null;
            object instance = null;
            object systemDrivers = null;

            try
            {
                // GetObject("winmgmts:") binds late to the local WMI service. If WMI is
                // unavailable, it throws and the test logs Failed.
                objWMS = Microsoft.VisualBasic.Interaction.GetObject("winmgmts:");
                foreach (object _instance in ((dynamic)objWMS).InstancesOf("Win32_Service") as System.Collections.IEnumerable)
                {
                    instance = _instance;
                    systemDrivers = ((dynamic)instance).Derivation_;
                    // UBound throws unless Derivation_ is an array, so every service must expose
                    // one for the loop to finish.
                    int upperBound = Microsoft.VisualBasic.Information.UBound((dynamic)systemDrivers);
                }

                instance = null;
                // Reached only when the enumeration completes without an exception. An empty
                // service list also passes.
                TestResult = true;
            }
            catch
            {
            }

            Program.g_Log.WriteToLogFile("Test of Windows Management Instrumentation Service: " + (TestResult ? "Passed" : "Failed"), p_NewHeading: false);
        }
    }
}
