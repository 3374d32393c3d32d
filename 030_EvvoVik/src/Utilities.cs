/*
 * Static helpers used by the test classes: registry reads, named-mutex handling, path and string
 * cleanup, Windows and program-directory lookups, process launching and COM creation. The value
 * readers go through GetRegValue and GetRegValueKind, each of which opens the requested hive and
 * view afresh. ReadRegistryString and ReadRegistryLong test for existence first and fall back to a
 * caller-supplied default instead of throwing. The directory properties pass their paths through
 * RemoveTrailingString, so none ends in a backslash. Most helpers swallow failures and return a
 * default, "", false or null, while others, such as GetFileVersion and SynchronizedShell, let
 * exceptions reach the caller.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using Microsoft.Win32;

namespace EvvoVik
{
    /// <summary>
    /// The values are the Office major version numbers that OfficeVersionToString turns into
    /// strings such as "16.0".
    /// </summary>
    internal enum OfficeMajorVersion
    {
        Office2010 = 14,
        Office2013 = 15,
        Office2016 = 16
    }

    internal enum COMRegistryKeyMajorVersion
    {
        COMRegistryKeyExcel = 1,
        COMRegistryKeyOffice = 2
    }

    internal enum Language
    {
        English = 9,
        Spanish = 10
    }

    internal static class Utilities
    {
        #region "Constant Definitions"

        // Window positioning constants

        private const int HWND_TOPMOST = -1;
        private const int SWP_NOSIZE = 0x0001;
        private const int SWP_NOMOVE = 0x0002;
        /// <summary>
        /// GetBinaryType writes this code into lpBinaryType for a 64-bit executable, and
        /// ExecutableIs64Bit compares against it.
        /// </summary>
        private const short SCS_64BIT_BINARY = 6;

        #endregion

        #region "API Declarations"

        // Used to support bringing PDA/DME dialogs to the topmost Z-order.
        [DllImport(dllName: "user32", EntryPoint = "SetWindowPos")]
        private static extern int SetWindowPos(IntPtr hwnd, int hWndInsertAfter, int x, int y, int cx, int cy, int wFlags);

        // Used to determine if an EXE is 32 or 64-bit based on the PE file header.
        [DllImport(dllName: "kernel32", EntryPoint = "GetBinaryTypeA")]
        private static extern int GetBinaryType([MarshalAs(UnmanagedType.LPStr)] string lpApplicationName, ref int lpBinaryType);

        // Used to determine the name of the Associated application to run a file.
        [DllImport("shell32.dll", EntryPoint = "FindExecutableA")]
        public static extern int FindExecutable(string lpFile, string lpDirectory, StringBuilder lpResult);

        // Used to validate that a certain DLL can be loaded.
        [DllImport(dllName: "kernel32", EntryPoint = "LoadLibraryA")]
        public static extern int LoadLibrary(string lpLibFileName);

        #endregion

        #region "Registry Utilities"

        /// <summary>
        /// Returns the value as text, or defaultValue when the key or value is missing. Non-string
        /// values come back through ToString, so a DWORD of 1 gives "1". The value kind is fetched
        /// only after the existence check.
        /// </summary>
        public static string ReadRegistryString(RegistryHive hive, string keyPath, string itemName, string defaultValue = "", RegistryView view = RegistryView.Registry32)
        {
            string result;

            if (RegistryValueExists(hive, keyPath, itemName, view))
            {
                result = GetRegValue(hive, keyPath, itemName, view).ToString();

                // Only REG_EXPAND_SZ values are expanded, so "%SystemRoot%\Temp" becomes a full
                // path while a plain string stays literal.
                if (GetRegValueKind(hive, keyPath, itemName, view) == Microsoft.Win32.RegistryValueKind.ExpandString)
                {
                    result = Environment.ExpandEnvironmentVariables(result);
                }
            }
            else
            {
                result = defaultValue;
            }

            return result;
        }

        /// <summary>
        /// The unboxing cast below succeeds only for a REG_DWORD. A QWORD or a string such as "5"
        /// throws InvalidCastException, which is caught and leaves defaultValue. Both branches
        /// return the same variable.
        /// </summary>
        public static int ReadRegistryLong(RegistryHive hive, string keyPath, string itemName, int defaultValue = 0, RegistryView view = RegistryView.Registry32)
        {
            int result = defaultValue;

            if (RegistryValueExists(hive, keyPath, itemName, view))
            {
                try
                {
                    result = (int)GetRegValue(hive, keyPath, itemName, view);
                }
                catch
                {
                }

                return result;
            }
            else
            {
                return result;
            }
        }

        public static bool RegistryKeyExists(RegistryHive hive, string keyPath, RegistryView view = RegistryView.Registry32)
        {
            return (GetRegKey(hive, keyPath, view) != null);
        }

        /// <summary>
        /// A missing key and a missing value both make GetRegValue return null, so both give false.
        /// A value holding an empty string still counts as present.
        /// </summary>
        public static bool RegistryValueExists(RegistryHive hive, string keyPath, string itemName, RegistryView view = RegistryView.Registry32)
        {
            return (GetRegValue(hive, keyPath, itemName, view) != null);
        }

        /// <summary>
        /// Opens the base key, then the subkey read-only, and returns the raw value or null. An
        /// empty ValueName reads the key's default value, which is how VB6Tests reads TypeLib
        /// paths.
        /// </summary>
        public static object GetRegValue(RegistryHive hive, string regPath, string ValueName, RegistryView view)
        {
            RegistryKey rk;

            rk = RegistryKey.OpenBaseKey(hive, view);

            using (rk)
            {
                using (RegistryKey key = rk.OpenSubKey(regPath))
                {
                    if (key != null)
                    {
                        return key.GetValue(ValueName);
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Returns null only when the subkey is missing. For an existing key whose value is
        /// missing, GetValueKind throws, which is why ReadRegistryString checks existence first.
        /// </summary>
        public static RegistryValueKind? GetRegValueKind(RegistryHive hive, string regPath, string ValueName, RegistryView view)
        {
            RegistryKey rk = RegistryKey.OpenBaseKey(hive, view);

            using (rk)
            {
                using (RegistryKey key = rk.OpenSubKey(regPath))
                {
                    if (key != null)
                        return key.GetValueKind(ValueName);
                }
            }

            return null;
        }

        // This is a test to validate permissions are properly set up to allow 32/64-bit registry access
        // Microsoft is deprecating use of the Registry class and using this type of class for this purpose, so this code may work
        // differently (fail when Microsoft doesn't defensively fail and doesn't throw an exception) in future versions.
        // We should be diligent that coding standards are maintained if we discover this interface suffers defects.
        public static bool PermissionCheck(RegistryHive hive, string regPath, RegistryView view = RegistryView.Registry32)
        {
            // Any exception while opening, such as a security error, leaves pass false. False
            // therefore means missing or unreadable.
            bool pass = false;
            try
            {
                using (var rk = Microsoft.Win32.RegistryKey.OpenBaseKey(hive, view))
                {
                    using (var key = rk.OpenSubKey(regPath, RegistryKeyPermissionCheck.Default))
                    {
                        if (key != null)
                        {
                            pass = true;
                            key.Close();
                        }
                    }
                }
            }
            catch { }

            return pass;
        }

        /// <summary>
        /// Returns the opened subkey or null. The subkey has its own handle, which outlives the
        /// disposed base key and belongs to the caller.
        /// </summary>
        public static RegistryKey GetRegKey(RegistryHive hive, string regPath, RegistryView view = RegistryView.Registry32)
        {
            RegistryKey rk;

            rk = RegistryKey.OpenBaseKey(hive, view);

            using (rk)
            {
                return rk.OpenSubKey(regPath);
            }
        }

        #endregion

        #region "Mutex"

        /// <summary>
        /// With initiallyOwned true, the calling thread owns the mutex only if this call creates
        /// it. If the name already exists, the returned Mutex is not owned.
        /// </summary>
        public static Mutex MutexCreateAndTakeOwnership(string p_MutexName)
        {
            return new Mutex(true, p_MutexName);
        }

        /// <summary>
        /// ReleaseMutex succeeds only on the owning thread. If the name does not exist, or if this
        /// is called from another thread, nothing changes; the exception from the wrong thread is
        /// swallowed.
        /// </summary>
        public static void MutexRelease(string p_MutexName)
        {
            Mutex currentMutex = null;

            try
            {
                if (Mutex.TryOpenExisting(p_MutexName, out currentMutex))
                {
                    currentMutex.ReleaseMutex();
                }
            }
            catch { }
            finally
            {
                if (currentMutex != null) currentMutex.Dispose();
            }
        }

        /// <summary>
        /// Returns true only when the mutex exists and cannot be acquired within 1 ms. A missing
        /// mutex, a successful grab or any exception, including an abandoned-mutex exception, gives
        /// false. Because a Mutex is re-entrant, the thread that already owns it acquires it again
        /// and also gets false.
        /// </summary>
        public static bool MutexCheckIfOwned(string p_MutexName)
        {
            bool Result = true;
            Mutex currentMutex = null;

            try
            {
                if (Mutex.TryOpenExisting(p_MutexName, out currentMutex))
                {
                    // Attempt to immediately claim it.  Unlikely to be successful but worth a try.
                    if (currentMutex.WaitOne(1))
                    {
                        // If successful, nobody else owns it.
                        currentMutex.ReleaseMutex();
                        Result = false;
                    }
                }
                else
                {
                    Result = false;
                }
            }
            catch
            {
                Result = false;
            }
            finally
            {
                if (currentMutex != null) currentMutex.Dispose();
            }

            return Result;
        }

        #endregion

        #region "File and Path Handling"

        // Removes the trailing "\" from a path.  Some don't have it at all.
        public static string RemoveTrailingString(string p_StringToSearch, string p_StringToRemove)
        {
            if (p_StringToSearch == null)
                return null;

            if (!(p_StringToSearch.EndsWith(p_StringToRemove, StringComparison.InvariantCultureIgnoreCase)))
            {
                // If these were MFC API calls, this would be an error.  But a trailing "\" is just optional in .Net,
                // so we don't want to return Nothing in this case as it causes more problems then it solves.
                return p_StringToSearch;
            }
            else
            {
                // ("C:\Temp\", "\") gives "C:\Temp". The match ignores case, so ("file.TXT",
                // ".txt") gives "file".
                return p_StringToSearch.Substring(0, p_StringToSearch.Length - p_StringToRemove.Length);
            }
        }

        // For version string in registry only
        public static void ParseVersionString(string p_Text, ref int p_Major, ref int p_Minor, ref int p_Build, ref int p_Revision)
        {
            // Trim runs outside the try, so a null p_Text throws instead of yielding zeros.
            p_Text = p_Text.Trim();
            p_Major = 0;
            p_Minor = 0;
            p_Build = 0;
            p_Revision = 0;

            // A bare integer such as "1033" fills only p_Major; p_Minor, p_Build and p_Revision stay 0.
            if (Int32.TryParse(p_Text, out p_Major))
            {
                // VList has "1033" in it, not backwards compatible, keep going
                return;
            }

            // A failed TryParse has already set p_Major back to 0. For example, "16.0.4266.1001"
            // fills all four parts.
            try
            {
                // Version.Parse needs 2 to 4 parts. For example, "16.0" gives p_Major=16 and p_Minor=0, with p_Build
                // and p_Revision at -1 before clamping. An unparsable string leaves everything 0, or partly
                // set if the parse fails midway.
                Version theVersion = Version.Parse(p_Text);
                p_Major = theVersion.Major;
                p_Minor = theVersion.Minor;
                p_Build = theVersion.Build;
                p_Revision = theVersion.Revision;

                // .Net can return -1 if it's not set
                if (p_Major < 0)
                    p_Major = 0;
                if (p_Minor < 0)
                    p_Minor = 0;
                if (p_Build < 0)
                    p_Build = 0;
                if (p_Revision < 0)
                    p_Revision = 0;
            }
            catch { }
        }

        /// <summary>
        /// Replaces every occurrence of oldValue under comparisonType, scanning from just past each
        /// match, so matches never overlap and inserted text is never rescanned. An empty str
        /// returns before oldValue is checked, so ("", null) does not throw. For example, with
        /// OrdinalIgnoreCase, "Windows 10 Pro" with "windows 10" and "Windows 11" becomes "Windows
        /// 11 Pro".
        /// </summary>
        [DebuggerStepThrough()]
        public static string ReplaceSubstring(this string str, string oldValue, string newValue, StringComparison comparisonType)
        {
            if (str == null)
            {
                throw new ArgumentNullException("str");
            }

            if (str.Length == 0)
            {
                return str;
            }

            if (oldValue == null)
            {
                throw new ArgumentNullException("oldValue");
            }

            if (oldValue.Length == 0)
            {
                throw new ArgumentException("String cannot be of zero length.");
            }

            StringBuilder resultStringBuilder = new StringBuilder(str.Length);

            // A null or empty newValue deletes each match.
            bool isReplacementNullOrEmpty = string.IsNullOrEmpty(newValue);

            const int valueNotFound = -1;
            int foundAt;
            int startSearchFromIndex = 0;
            while ((foundAt = str.IndexOf(oldValue, startSearchFromIndex, comparisonType)) != valueNotFound)
            {
                int charsUntilReplacment = foundAt - startSearchFromIndex;
                bool isNothingToAppend = charsUntilReplacment == 0;
                if (!isNothingToAppend)
                {
                    resultStringBuilder.Append(str, startSearchFromIndex, charsUntilReplacment);
                }

                if (!isReplacementNullOrEmpty)
                {
                    resultStringBuilder.Append(newValue);
                }

                // When a match ends exactly at the end of str, the builder already holds the whole
                // result. Otherwise the tail after the last match is copied below.
                startSearchFromIndex = foundAt + oldValue.Length;
                bool isEntireStringReplaced = startSearchFromIndex == str.Length;
                if (isEntireStringReplaced)
                {
                    return resultStringBuilder.ToString();
                }
            }

            int charsUntilStringEnd = str.Length - startSearchFromIndex;
            resultStringBuilder.Append(str, startSearchFromIndex, charsUntilStringEnd);

            return resultStringBuilder.ToString();
        }

        /// <summary>
        /// Relabels the name when CurrentBuild parses to 22000 or more and the name contains
        /// "Windows 10". For example, "Windows 10 Pro" with build "22631" gives "Windows 11 Pro
        /// (64-bit)", while "19045" or "&lt;UNKNOWN&gt;" leaves the name as read.
        /// </summary>
        public static string WindowsVersion
        {
            get
            {
                string Result;

                // We run 100% as a 32-bit process, so check for WOW64
                string cTemp = Environment.Is64BitOperatingSystem ? "64-bit" : "32-bit";
                // Registry64 reads the native view on a 64-bit OS whatever the process's bitness.
                RegistryView rv = (Environment.Is64BitOperatingSystem ? RegistryView.Registry64 : RegistryView.Registry32);

                Result = ReadRegistryString(RegistryHive.LocalMachine, @"Software\Microsoft\Windows NT\CurrentVersion", "ProductName", "<UNKNOWN>", rv);

                int buildNumber = 0;
                if (int.TryParse(WindowsBuildNumberStr, out buildNumber) && buildNumber >= 22000 && Result.IndexOf("Windows 10", System.StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    Result = Result.ReplaceSubstring("Windows 10", "Windows 11", System.StringComparison.OrdinalIgnoreCase);
                }

                return Result + " (" + cTemp + ")";
            }
        }

        /// <summary>
        /// Returns "&lt;UNKNOWN&gt;" when the value is missing, which WindowsVersion's TryParse
        /// rejects.
        /// </summary>
        public static string WindowsBuildNumberStr
        {
            get
            {
                RegistryView rv = (Environment.Is64BitOperatingSystem ? RegistryView.Registry64 : RegistryView.Registry32);

                return ReadRegistryString(RegistryHive.LocalMachine, @"Software\Microsoft\Windows NT\CurrentVersion", "CurrentBuild", "<UNKNOWN>", rv);
            }
        }

        /// <summary>
        /// Path.GetTempPath ends in a backslash, which is stripped here.
        /// </summary>
        public static string WindowsTempDirectory
        {
            get
            {
                return RemoveTrailingString(Path.GetTempPath(), "\\");
            }
        }

        public static string WindowsDirectory
        {
            get
            {
                return RemoveTrailingString(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "\\");
            }
        }

        public static string ApplicationDataDirectoryPath
        {
            get
            {
                return RemoveTrailingString(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "\\");
            }
        }

        /// <summary>
        /// Reads the 32-bit view of HKLM\Software\Galvator. A missing value or any failure yields
        /// "", never null.
        /// </summary>
        public static string GalvatorMainDirectory
        {
            get
            {
                string Result = "";

                try
                {
                    Result =
                        ReadRegistryString(RegistryHive.LocalMachine, "Software\\Galvator", "Main Directory", "",
                            RegistryView.Registry32);
                    Result = RemoveTrailingString(Result, "\\");
                }
                catch { }

                return Result;
            }
        }

        public static string GalvatorSystemDirectory
        {
            get
            {
                string Result = "";

                try
                {
                    Result =
                        ReadRegistryString(RegistryHive.LocalMachine, "Software\\Galvator", "System Directory", "",
                            RegistryView.Registry32);
                    Result = RemoveTrailingString(Result, "\\");
                }
                catch { }

                return Result;
            }
        }

        /// <summary>
        /// Returns null when the file has no version resource. A missing file throws
        /// FileNotFoundException to the caller.
        /// </summary>
        public static string GetFileVersion(string p_FilePath)
        {
            return FileVersionInfo.GetVersionInfo(p_FilePath).FileVersion;
        }

        /// <summary>
        /// SWP_NOMOVE and SWP_NOSIZE make SetWindowPos ignore the zero position and size, so only
        /// the Z-order changes.
        /// </summary>
        public static void MakeTopmost(IntPtr p_Hwnd)
        {
            SetWindowPos(p_Hwnd, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOMOVE | SWP_NOSIZE);
        }

        /// <summary>
        /// "C:\Data\report.xls" gives "C:\Data" and "report.xls". For a file at a drive root, "C:\"
        /// becomes "C:".
        /// </summary>
        public static void SplitPathAndFile(string fullPathAndFilename, ref string theFolderPath, ref string theFileName)
        {
            // Note that theFolderPath will never have a trailing backslash.  That is intentional.
            FileInfo f = new FileInfo(fullPathAndFilename);

            theFolderPath = Utilities.RemoveTrailingString(f.DirectoryName, "\\");
            theFileName = f.Name;
        }

        /// <summary>
        /// GetBinaryType returns nonzero on success. A missing or non-executable file, a P/Invoke
        /// failure or any non-64-bit type gives false.
        /// </summary>
        public static bool ExecutableIs64Bit(string p_Path)
        {
            int retVal = 0;
            bool Result = false;

            try
            {
                if (GetBinaryType(p_Path, ref retVal) != 0)
                {
                    Result = retVal == SCS_64BIT_BINARY;
                }
            }
            catch
            {
            }

            return Result;
        }

        /// <summary>
        /// Wraps the whole command in quotes after cmd.exe /c and blocks until it exits. A process
        /// that fails to start, or a nonzero exit code, throws InvalidOperationException.
        /// </summary>
        public static void SynchronizedShell(string p_ShellCommand)
        {
            var psi = new ProcessStartInfo();
            psi.FileName = "cmd.exe";
            psi.Arguments = "/c \"" + p_ShellCommand + "\"";
            using (var p = Process.Start(psi))
            {
                if (p == null)
                {
                    throw new InvalidOperationException("Unable to start process for command " + p_ShellCommand);
                }
                else
                {
                    p.WaitForExit();
                    if (p.ExitCode != 0)
                        throw new InvalidOperationException("Unable to run command " + p_ShellCommand);
                }

            }
        }

        #endregion

        #region "Interop"

        /// <summary>
        /// An unregistered ProgID makes GetTypeFromProgID return null, so CreateInstance throws and
        /// the method returns null, as it does for any creation failure.
        /// </summary>
        internal static object CreateObject(string p_ClassName)
        {
            try
            {
                return Activator.CreateInstance(Type.GetTypeFromProgID(p_ClassName));
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// For example, Office2016 (16) maps to "16.0". Any other integer cast to the enum throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        internal static string OfficeVersionToString(OfficeMajorVersion p_Version)
        {
            switch (p_Version)
            {
                case OfficeMajorVersion.Office2010:
                    return "14.0";
                case OfficeMajorVersion.Office2013:
                    return "15.0";
                case OfficeMajorVersion.Office2016:
                    return "16.0";
                default:
                    throw new ArgumentOutOfRangeException("Version");
            }
        }

        #endregion
    }
}
