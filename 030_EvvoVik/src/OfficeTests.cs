/*
 * Reads the Excel and Office type library keys under HKEY_CLASSES_ROOT and the running processes,
 * and writes result lines to Program.g_Log. ReadTypeLibrary is the shared reader. It walks every
 * registry view that Views returns and merges versions seen in both views into one sorted map,
 * from version key to its distinct win32/win64 paths. The public checks then judge that map by
 * version count, major version, empty path lists and files on disk. The checks share no state and
 * can run in any order. Those that call Diagnostics.StartTestingBlock open a block heading before
 * their lines.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;

namespace EvvoVik
{
    /// <summary>
    /// Checks of Excel and of the Excel and Office COM type library registrations. Each check logs
    /// its own result line, so one failing check does not hide the others.
    /// </summary>
    static class OfficeTests
    {
        /// <summary>
        /// Paths relative to HKEY_CLASSES_ROOT: every read pairs them with
        /// RegistryHive.ClassesRoot, and LogTypeLibrary writes the hive name only into its log
        /// text.
        /// </summary>
        const string EXCEL_TYPELIB = @"TypeLib\{00020813-0000-0000-C000-000000000046}";
        const string OFFICE_TYPELIB = @"TypeLib\{2DF8D04C-5BFA-101B-BDE5-00AA0044DE52}";

        public static void ExcelCOMTypeLibraryRegistrations()
        {
            // The enum value is the expected major version; LogTypeLibrary casts it to int and
            // marks any version key whose major part differs.
            LogTypeLibrary("Excel", EXCEL_TYPELIB, COMRegistryKeyMajorVersion.COMRegistryKeyExcel);
        }

        public static void OfficeCOMTypeLibraryRegistrations()
        {
            LogTypeLibrary("Office", OFFICE_TYPELIB, COMRegistryKeyMajorVersion.COMRegistryKeyOffice);
        }

        /// <summary>
        /// Passes only when exactly one version of the Excel type library is registered and its
        /// major version is the one Excel has always used; leftovers of older installs fail.
        /// </summary>
        public static void ExcelAPIVersionConsistencyTest()
        {
            var lVersions = ReadTypeLibrary(EXCEL_TYPELIB);
            string lList = string.Join(", ", lVersions.Keys);
            // With Count == 1 the joined list is the single version key, so MajorVersion can parse
            // it directly; e.g. keys {"1.9"} give lList "1.9" and major 1, which must then equal
            // the enum value. With two keys the && stops at the count test, and the joined string
            // only feeds the message.
            bool lPassed = lVersions.Count == 1 && MajorVersion(lList) == (int)COMRegistryKeyMajorVersion.COMRegistryKeyExcel;
            // The detail in parentheses tells the unregistered case apart from a wrong count or
            // major version, since both log Failed.
            Program.g_Log.WriteToLogFile("Excel API Version Consistency Test: " + (lPassed ? "Passed" : "Failed") + " (" +
                (lVersions.Count == 0 ? "Excel type library is not registered." : lVersions.Count + " version(s) registered: " + lList) + ")", false);
        }

        /// <summary>
        /// A version key without any win32/win64 path makes COM report the library as not
        /// registered.
        /// </summary>
        public static void ExcelAPITestForEmptyRegistryKeys()
        {
            var lEmpty = new List<string>();
            var lVersions = ReadTypeLibrary(EXCEL_TYPELIB);
            // A version whose list is empty had no non-empty win32/win64 value under any language
            // subkey in any view, because ReadTypeLibrary adds the version key before it reads
            // paths.
            foreach (var lVersion in lVersions)
                if (lVersion.Value.Count == 0)
                    lEmpty.Add(lVersion.Key);

            // With zero versions lEmpty stays empty and would read as Passed, so that case is
            // reported as not run instead.
            if (lVersions.Count == 0)
                Program.g_Log.WriteToLogFile("Excel API Test for Empty Registry Keys: Not run (Excel type library is not registered.)", false);
            else
                Program.g_Log.WriteToLogFile("Excel API Test for Empty Registry Keys: " + (lEmpty.Count == 0 ? "Passed" : "Failed (empty version keys: " + string.Join(", ", lEmpty) + ")"), false);
        }

        public static void IsExcelRunningTest()
        {
            // Matches processes by name without the .exe extension; the count only goes into the
            // log, and no other check is skipped while Excel runs.
            Process[] lProcesses = Process.GetProcessesByName("EXCEL");
            Program.g_Log.WriteToLogFile("Is Excel Running Test: " + (lProcesses.Length == 0 ? "Excel is not running." :
                "Excel is running (" + lProcesses.Length + " instance(s)). Results are most reliable with Excel closed."), false);
        }

        public static void TestOfRegisteredExcelTypeLibraryLocations()
        {
            Diagnostics.StartTestingBlock("Registered Excel Type Library Locations");
            int lCount = 0;
            // Each path is checked on disk separately, so a version registered for both win32 and
            // win64 logs two lines, each prefixed with its version key.
            foreach (var lVersion in ReadTypeLibrary(EXCEL_TYPELIB))
                foreach (string lPath in lVersion.Value)
                {
                    lCount++;
                    Program.g_Log.WriteToLogFile(lVersion.Key + " " + lPath + ": " + (File.Exists(lPath) ? "Passed" : "Failed (file not found)"), false);
                }
            // lCount counts paths, not versions, so versions that have only empty path lists still
            // end in this line.
            if (lCount == 0)
                Program.g_Log.WriteToLogFile("No registered locations found.", false);
        }

        /// <summary>
        /// Tests that the keys the products read can be opened in each registry view. A key that
        /// is not there is reported as such rather than as a failure.
        /// </summary>
        public static void RunRegistrySecurityTests()
        {
            Diagnostics.StartTestingBlock("Registry Security Tests");
            // Four keys are tested in each view from Views: eight log lines on a 64-bit OS, four
            // otherwise.
            var lKeys = new[] { Tuple.Create(RegistryHive.CurrentUser, @"Software\Galvator"), Tuple.Create(RegistryHive.LocalMachine, @"Software\Galvator"),
                Tuple.Create(RegistryHive.ClassesRoot, EXCEL_TYPELIB), Tuple.Create(RegistryHive.ClassesRoot, OFFICE_TYPELIB) };
            foreach (RegistryView lView in Views())
                foreach (var lKey in lKeys)
                {
                    string lResult;
                    try
                    {
                        // Existence is tested first, so a missing key logs Key not present instead
                        // of reaching PermissionCheck; an exception from either call is caught per
                        // key, so the remaining keys and views are still tested.
                        if (!Utilities.RegistryKeyExists(lKey.Item1, lKey.Item2, lView))
                            lResult = "Key not present";
                        else
                            lResult = Utilities.PermissionCheck(lKey.Item1, lKey.Item2, lView) ? "Passed" : "Failed";
                    }
                    catch (Exception ex)
                    {
                        lResult = "Failed (" + ex.Message + ")";
                    }
                    // The hive and view print as their enum names, e.g. "ClassesRoot\TypeLib\...
                    // (Registry64): Passed".
                    Program.g_Log.WriteToLogFile(lKey.Item1 + @"\" + lKey.Item2 + " (" + lView + "): " + lResult, false);
                }
        }

        /// <summary>
        /// Lists every registered version with its paths; unlike ExcelAPIVersionConsistencyTest it
        /// never logs Passed or Failed, and only marks a version whose major part differs from
        /// p_Major.
        /// </summary>
        static void LogTypeLibrary(string p_Name, string p_Key, COMRegistryKeyMajorVersion p_Major)
        {
            Diagnostics.StartTestingBlock(p_Name + " COM Type Library Registrations");
            var lVersions = ReadTypeLibrary(p_Key);
            // When no version is found, the foreach below logs nothing, so this line is the only
            // output after the block heading.
            if (lVersions.Count == 0)
                Program.g_Log.WriteToLogFile(p_Name + " type library is not registered (HKEY_CLASSES_ROOT\\" + p_Key + ").", false);
            foreach (var lVersion in lVersions)
                Program.g_Log.WriteToLogFile("Version " + lVersion.Key + (MajorVersion(lVersion.Key) == (int)p_Major ? "" : " (unexpected major version)") +
                    ": " + (lVersion.Value.Count == 0 ? "<no path registered>" : string.Join("; ", lVersion.Value)), false);
        }

        /// <summary>
        /// Every registered version ("1.9") with the win32/win64 paths found under its language
        /// subkeys, from each registry view. A version with no path gets an empty list.
        /// </summary>
        static SortedDictionary<string, List<string>> ReadTypeLibrary(string p_Key)
        {
            // SortedDictionary keeps the versions in string order whichever view they came from,
            // e.g. "1.10" sorts before "1.9".
            var lResult = new SortedDictionary<string, List<string>>();
            foreach (RegistryView lView in Views())
                using (RegistryKey lTypeLib = Utilities.GetRegKey(RegistryHive.ClassesRoot, p_Key, lView))
                {
                    // A view without the key is skipped, so a library registered in only one view
                    // still appears.
                    if (lTypeLib == null)
                        continue;
                    foreach (string lVersion in lTypeLib.GetSubKeyNames())
                    {
                        // The version is added before its paths are read, so a key without paths
                        // still appears with an empty list; a version found in both views shares
                        // one list.
                        if (!lResult.ContainsKey(lVersion))
                            lResult[lVersion] = new List<string>();
                        using (RegistryKey lVersionKey = lTypeLib.OpenSubKey(lVersion))
                            foreach (string lLanguage in lVersionKey.GetSubKeyNames())
                                foreach (string lPlatform in new[] { "win32", "win64" })
                                {
                                    // The platform key path is built from p_Key and read through
                                    // Utilities for the same view. An empty result is skipped.
                                    // Contains drops a path already found, e.g. the same file
                                    // under two language subkeys or in both views.
                                    string lPath = Utilities.ReadRegistryString(RegistryHive.ClassesRoot, p_Key + @"\" + lVersion + @"\" + lLanguage + @"\" + lPlatform, "", "", lView);
                                    if (lPath != "" && !lResult[lVersion].Contains(lPath))
                                        lResult[lVersion].Add(lPath);
                                }
                    }
                }
            return lResult;
        }

        static RegistryView[] Views()
        {
            // On a 64-bit OS both the 32-bit and the 64-bit views are read, since each can hold
            // its own registrations; a 32-bit OS has only the one view.
            return Environment.Is64BitOperatingSystem ? new[] { RegistryView.Registry32, RegistryView.Registry64 } : new[] { RegistryView.Registry32 };
        }

        static int MajorVersion(string p_Version)
        {
            int lMajor;
            // Only the text before the first dot is parsed: "1.9" gives 1, "16" gives 16, and an
            // empty or non-numeric part gives -1.
            return int.TryParse(p_Version.Split('.')[0], out lMajor) ? lMajor : -1;
        }
    }
}
