using System;
using System.Diagnostics;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Windows.Forms;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.XLUtil;
using Excel = Microsoft.Office.Interop.Excel;

namespace Galvator.Launcher
{
    static class LaunchExcelAddIn
    {
        // when calling User32.GetWindow
        private const short GW_HWNDNEXT = 2;
        private const short GW_CHILD = 5;

        private const short PROCESS_TERMINATE = 1;
        private const short SW_RESTORE = 9;
        private const int SYNCHRONIZE = 0x100000;

        // Used to pass to AccessibleObjectFromWindow.
        private const int OBJID_NATIVEOM = -16;
        private const string IID_IDISPATCH = "{00020400-0000-0000-C000-000000000046}";

        [DllImport("user32", EntryPoint = "GetWindow")]
        private static extern int GetWindow(int Hwnd, int wCmd);

        [DllImport("user32", EntryPoint = "GetWindowThreadProcessId")]
        private static extern int GetWindowThreadProcessId(int Hwnd, ref int lpdwProcessId);

        [DllImport("kernel32", EntryPoint = "OpenProcess")]
        private static extern int OpenProcess(int dwDesiredAccess, int bInheritHandle, int dwProcessId);

        [DllImport("user32", EntryPoint = "ShowWindow")]
        private static extern int ShowWindow(int Hwnd, int nCmdShow);

        [DllImport("kernel32", EntryPoint = "TerminateProcess")]
        private static extern int TerminateProcess(int hProcess, int uExitCode);

        [DllImport("oleacc.dll")]
        private static extern int AccessibleObjectFromWindow(IntPtr hwnd, int id,
                                                             ref Guid iid,
                                                             [MarshalAs(UnmanagedType.IUnknown)]
                                                             [In, Out]
                                                             ref object ppvObject);
        public static int StartExcelIfNotRunning(ref string p_ErrMsg)
        {           
            MainModule.g_LauncherContext.DebugLog.WriteText("StartExcelIfNotRunning");

            int l_ExcelWindowHandle = ExistingExcelWindowHandle();
            if (l_ExcelWindowHandle == 0)
            {
                MainModule.g_LauncherContext.DebugLog.WriteText(" - Excel is not running.  Preparing to launch it.");

                // if we don't suppress this dialog, it will intercept any control event subsequently shown
                SuppressVBASFIDialog();
                MainModule.g_LauncherContext.DebugLog.WriteText(" - VBASFIDialog Suppressed");

                // can't just blast in all versions here, or we might find ourselves holding a progid that won't work
                Utilities.AddinRemoveFromRegistry("Dtools32.xll");
                Utilities.AddinRemoveFromRegistry("StatToolsFuncs.xll");
                Utilities.AddinRemoveFromRegistry("Dtools5.xll");
                MainModule.g_LauncherContext.DebugLog.WriteText(" - Removed old DTS .xlls from add-ins list.");
                Utilities.AddinRemoveFromRegistry("RiskOpt.xla");

                // Start Excel if it's not running
                if (!LaunchExcel(ref p_ErrMsg))
                {
                    // LaunchExcel leaves the message empty when no executable path was found or
                    // the start failed, so a generic message is supplied; a version message it set
                    // is kept.
                    if (p_ErrMsg == string.Empty)
                    {
                        p_ErrMsg = MainModule.g_LauncherContext.ResourceString(LocalizedStringCategory.Launcher, PartialResourceKey.CouldNotStartApplication.ToString(), "Microsoft Excel");
                    }
                    // Returns 0 here because the handle was 0 before the launch; callers treat 0
                    // as "no Excel window".
                    return l_ExcelWindowHandle;
                }

                // now get the window handle again and loop through until the window is visible... 
                // this will ensure we don't hold onto an already invisible window
                l_ExcelWindowHandle = ExistingExcelWindowHandle();

                if (l_ExcelWindowHandle == 0)
                {
                    p_ErrMsg = MainModule.g_LauncherContext.ResourceString(LocalizedStringCategory.Launcher, PartialResourceKey.CouldNotStartApplication.ToString(), "Microsoft Excel");
                    return l_ExcelWindowHandle;
                }
            }
            if (WindowAPI.IsMinimized(new IntPtr(l_ExcelWindowHandle)))
            {
                ShowWindow(l_ExcelWindowHandle, SW_RESTORE);
            }
            return l_ExcelWindowHandle;
        }

        private static void SuppressVBASFIDialog()
        {
            // -12345 serves as a "value absent" marker, so an existing LoadControlsInForms setting
            // is never overwritten, only created when missing.
            if (RegistryUtil.ReadValue(RegistryUtil.RootKey(RegistryBranch.LocalMachine) + @"Software\Microsoft\VBA\Security", "LoadControlsInForms", -12345) == -12345)
            {
                RegistryUtil.WriteValue(RegistryUtil.RootKey(RegistryBranch.LocalMachine) + @"Software\Microsoft\VBA\Security", "LoadControlsInForms", 4);
            }
        }

        private static bool LaunchExcel(ref string p_ErrorMessage)
        {
            bool launchResult = false;
            p_ErrorMessage = string.Empty;
            MainModule.g_LauncherContext.DebugLog.WriteText("LaunchExcel");

            // Find the path of the excel executable, and check what version of excel is installed
            string l_ExcelPath = Utilities.DefaultExecutablePath();
            if (l_ExcelPath != String.Empty)
            {
                MainModule.g_LauncherContext.DebugLog.WriteText("Excel Path = " + l_ExcelPath);

                // determine the version number
                Utilities.ExcelMajorVersion l_ExcelVersion;
                try
                {
                    string excelVersionString = FileUtil.FileVersion(l_ExcelPath);

                    if (excelVersionString != string.Empty)
                    {
                        // Only the text before the first dot is used, so a file version like
                        // "16.0.1234.1000" gives major version 16, which is cast to the enum
                        // without checking that a member exists.
                        l_ExcelVersion = (Utilities.ExcelMajorVersion)Convert.ToInt32(StringUtil.GetNextSubString(ref excelVersionString, "."));
                    }
                    else
                    {
                        l_ExcelVersion = 0;
                    }
                }
                catch (Exception)
                {
                    // Do not care
                    l_ExcelVersion = 0;
                }

                // versions older than 2010 are not supported; an unknown version is allowed to go on
                if (l_ExcelVersion < Utilities.ExcelMajorVersion.Excel2010 && l_ExcelVersion != 0)
                {
                    p_ErrorMessage = MainModule.g_LauncherContext.ResourceString(LocalizedStringCategory.Launcher, PartialResourceKey.RequiredExcelVersion.ToString(), "StatTools", "2010");
                    return launchResult;
                }

                if (l_ExcelVersion >= Utilities.ExcelMajorVersion.Excel2013)
                {
                    // 2013 and above have the intro splash screen that interferes with our ability to use the registration wizards and stat checker
                    // we need to disable that screen in the registry temporarily
                    string userOptionsRegistryKey = $@"Software\Microsoft\Office\{(int)l_ExcelVersion}.0\Excel\Options";
                    int currentSetting = RegistryUtil.ReadValue(RegistryUtil.RootKey(RegistryBranch.LocalMachine) + userOptionsRegistryKey, "DisableBootToOfficeStart", -1);

                    // the settings are reversed - disabling the boot page is done in 2013 by "DisableBootToOfficeStart" := true which equates to dword 1
                    if (currentSetting == -1)
                    {
                        // the value doesn't exist
                        RegistryUtil.WriteValue(RegistryUtil.RootKey(RegistryBranch.LocalMachine) + userOptionsRegistryKey, "DisableBootToOfficeStart", 1);
                        MainModule.g_ReEnableStartWindowRegistryKey = userOptionsRegistryKey;
                        MainModule.g_StartWindowRegistryKeyShouldBeDeleted = true;
                    }
                    else if (currentSetting == 0)
                    {
                        // the start screen is enabled - disable it now and restore the value later
                        RegistryUtil.WriteValue(RegistryUtil.RootKey(RegistryBranch.LocalMachine) + userOptionsRegistryKey, "DisableBootToOfficeStart", 1);
                        MainModule.g_ReEnableStartWindowRegistryKey = userOptionsRegistryKey;
                        MainModule.g_StartWindowRegistryKeyShouldBeDeleted = false;
                    }
                    else
                    {
                        // no need for any change - we've already disabled Excel's Start Screen, so just carry on
                        MainModule.g_ReEnableStartWindowRegistryKey = string.Empty;
                        MainModule.g_StartWindowRegistryKeyShouldBeDeleted = false;
                    }
                }

                // Launch Excel via VB Shell
                if (VBUtil_Shell(l_ExcelPath, string.Empty))
                {
                    // Wait for Excel to finish loading (may take over 30 seconds on Win98/NT)
                    // The add-ins need to be loaded before proceeding
                    int l_StartTickCount = Environment.TickCount;
                    do
                    {
                        System.Threading.Thread.Sleep(50);
                        if (ExistingExcelWindowHandle() == 0)
                        {
                            // Spin (with a 60 second timeout) 
                            if (Environment.TickCount - l_StartTickCount > 60000)
                            {
                                launchResult = false;
                                return launchResult;
                            }
                        }
                        else
                            break;
                    } while (true);

                    // give the process thread a chance to run before going on
                    if (l_ExcelVersion >= Utilities.ExcelMajorVersion.Excel2013)
                    {
                        Application.DoEvents();
                        System.Threading.Thread.Sleep(1000);
                        Application.DoEvents();
                    }

                    launchResult = true;
                }
            }

            return launchResult;
        }

        public static dynamic GetExcelApplicationObject(int p_xlHwnd, int p_TimeOutInMilliseconds, string p_ProgramName, bool p_64BitVersionAllowed, ref string p_ErrMsg)
        {
            dynamic l_ExcelApp = null;
            int l_StartTime;
            Guid l_IIDguid = new Guid(IID_IDISPATCH);
            dynamic l_Window = null;

            p_ErrMsg = string.Empty;
            MainModule.g_LauncherContext.DebugLog.WriteText("GetExcelApplicationObject");
            MainModule.g_FormController.SetProgressText(PartialResourceKey.InitializingApplication.ToString(), "Microsoft Excel");
            l_StartTime = Environment.TickCount;
            do
            {
                // The code to do this connection needs a sec to get ready
                // do nothing until at least 2 secs have passed since startup.
                if (Environment.TickCount - l_StartTime >= 2000)
                {
                    try
                    {
                        // Get the Application interface from the EXCEL7 window under xlDesk.
                        AccessibleObjectFromWindow(WindowAPI.GetChildWindow(WindowAPI.GetChildWindow(new IntPtr(p_xlHwnd), "XLDESK"), "EXCEL7"), OBJID_NATIVEOM, ref l_IIDguid, ref l_Window);
                        if (l_Window != null)
                            l_ExcelApp = l_Window.Application;
                    }
                    catch (Exception ex)
                    {
                        l_ExcelApp = null;
                        MainModule.g_LauncherContext.DebugLog.WriteText("GetExcelApplicationObject Exception: " + ex.Message);
                    }
                }

                // Exits on success or after the timeout; the timeout is checked after an attempt,
                // so one try can still happen right at the limit.
                if (l_ExcelApp != null || Environment.TickCount - l_StartTime >= p_TimeOutInMilliseconds)
                    break;
                Application.DoEvents();
                System.Threading.Thread.Sleep(500);
                MainModule.g_FormController.PingProgressTextForLongProcess();
            } while (true);

            // did we connect?
            if (l_ExcelApp == null)
            {
                p_ErrMsg = MainModule.g_LauncherContext.ResourceString(LocalizedStringCategory.Launcher, PartialResourceKey.ApplicationCouldNotBeContacted.ToString(), "Microsoft Excel");
                // but we should still exit here, because the process may open again if local admin policies allow it, and it's the fastest way back to doing a registration check ... 
                if (!LauncharRunningAsAdministrator() && CheckExcelRunningAsAdmin())
                {
                    p_ErrMsg = MainModule.g_LauncherContext.ResourceString(LocalizedStringCategory.Launcher, PartialResourceKey.ApplicationCouldNotBeContactedWithExcelRunningAsAdmin.ToString(), "Microsoft Excel");
                }
            }
            else
            {
                // Don't attach to an Excel instance that is not visible
                if (!l_ExcelApp.Visible)
                {
                    l_ExcelApp = null;
                    p_ErrMsg = MainModule.g_LauncherContext.ResourceString(LocalizedStringCategory.Launcher, PartialResourceKey.CouldNotAttachToExcel.ToString());
                }
                else
                {
                    try
                    {
                        if (Utilities.ApplicationVersion(l_ExcelApp) < Utilities.ExcelMajorVersion.Excel2007)
                        {
                            l_ExcelApp = null;
                            p_ErrMsg = MainModule.g_LauncherContext.ResourceString(LocalizedStringCategory.Launcher, PartialResourceKey.RequiredExcelVersion.ToString(), "StatTools", "2007");
                        }
                        else if (p_64BitVersionAllowed == false)
                        {
                            if (Utilities.ApplicationIs64Bit(l_ExcelApp))
                            {
                                l_ExcelApp = null;
                                p_ErrMsg = MainModule.g_LauncherContext.ResourceString(LocalizedStringCategory.Launcher, PartialResourceKey.Requires32BitExcel.ToString(), p_ProgramName);
                            }
                        }
                    }
                    catch
                    { }

                    // If the window is minimized, restore it to normal
                    if (l_ExcelApp != null)
                    {
                        // WindowState is compared through the interop enum's integer value because
                        // l_ExcelApp is dynamic.
                        if (l_ExcelApp.WindowState == (int)Excel.XlWindowState.xlMinimized)
                        {
                            l_ExcelApp.WindowState = (int)Excel.XlWindowState.xlNormal;
                        }
                    }
                }
            }
            MainModule.g_FormController.ClearProgressText();
            return l_ExcelApp;
        }

        public static bool LoadXLAIntoExcel(dynamic p_XlApp, string p_AddInName, ref string p_ErrMsg)
        {
            bool l_Result = false;
            string l_XLAPath = string.Empty;
            dynamic l_AddInWorkbook = null;

            MainModule.g_LauncherContext.DebugLog.WriteText("LoadXLAIntoExcel: " + p_AddInName);
            p_ErrMsg = string.Empty;

            // Do not call this method if excel is hidden since
            // Legacy behavior (9.7 or prior) was to call all Galvator
            // XLAs because we always started Excel.
            if (p_XlApp.Visible == true)
            {
                MainModule.g_FormController.SetProgressText(PartialResourceKey.LoadingFile.ToString(), p_AddInName);

                // If an add-in of this name is already open from another folder, it is a different version.
                l_XLAPath = AddInPath() + "\\" + p_AddInName;
                dynamic l_OpenWorkbook = ReturnAddinAsWorkbook(p_XlApp, p_AddInName);
                // The folder comparison ignores case; AddInPath returns the folder without a
                // trailing separator, matching the form of Workbook.Path.
                if (l_OpenWorkbook != null && string.Compare(Convert.ToString(l_OpenWorkbook.Path), AddInPath(), true) != 0)
                {
                    p_ErrMsg = MainModule.g_LauncherContext.ResourceString(LocalizedStringCategory.Launcher, PartialResourceKey.DifferentVersionOfAddinInList.ToString(), "StatTools");
                }
                else
                {
                    MainModule.g_LauncherContext.DebugLog.WriteText(" - Done checking if a wrong version of the XLA is open");

                    // Check to see if this particular XLA is already open in Excel
                    try
                    {
                        // Workbooks(name) throws when no workbook has that name, so an exception
                        // means "not open".
                        l_AddInWorkbook = p_XlApp.Workbooks(p_AddInName);
                    }
                    catch (Exception)
                    {
                        l_AddInWorkbook = null;
                    }

                    // If so, do not open the xla again
                    if (l_AddInWorkbook != null)
                    {
                        l_Result = true;
                    }
                    else
                    {

                        MainModule.g_LauncherContext.DebugLog.WriteText(" - Done checking if the correct version of the XLA is open");

                        // Open the xla file
                        bool l_Opened;
                        try
                        {
                            l_AddInWorkbook = p_XlApp.Workbooks.Open(l_XLAPath);
                            l_Opened = true;
                        }
                        catch (Exception)
                        {
                            l_Opened = false;
                        }

                        if (l_Opened)
                        {
                            MainModule.g_LauncherContext.DebugLog.WriteText(" - Addin loaded - about to run auto open macro");

                            // Excel 97 does not always automatically run the auto_open macro when an add-in is added via VB.  
                            // Explicitly run it here.
                            bool l_MacrosRan = true;
                            try
                            {
                                // 1 is xlAutoOpen, running the Auto_Open macro of the workbook
                                // just opened.
                                l_AddInWorkbook.RunAutoMacros(1);
                            }
                            catch (Exception Ex)
                            {
                                // An exception with HResult 0 or 50290 still counts as the macro
                                // having run; any other code fails the load.
                                if (Ex.HResult != 0 && Ex.HResult != 50290)
                                    l_MacrosRan = false;
                            }

                            if (l_MacrosRan)
                            {
                                try
                                {
                                    // The process id is stored only after a successful open and
                                    // auto-macro run; a failure to record does not fail the load.
                                    RecordExcelProcessID(p_XlApp);
                                }
                                catch
                                {

                                }
                                l_Result = true;
                            }
                        }
                    }
                }
            }
            // A specific message set earlier, such as the different-version message, is kept;
            // otherwise a generic "file could not be opened" message is supplied, including when
            // Excel is hidden.
            if (l_Result == false && p_ErrMsg == string.Empty)
            {
                p_ErrMsg = MainModule.g_LauncherContext.ResourceString(LocalizedStringCategory.Launcher, PartialResourceKey.FileCouldNotBeOpened.ToString(), p_AddInName);
            }

            MainModule.g_FormController.ClearProgressText();
            return l_Result;
        }
        private static dynamic ReturnAddinAsWorkbook(dynamic p_ExcelApplication, string p_AddinName)
        {
            dynamic l_ReturnAnswer = null; ;
            try
            {
                l_ReturnAnswer = p_ExcelApplication.Workbooks(p_AddinName);
            }
            catch
            {
                //returnAnswer will be null, so skip
            }
            return l_ReturnAnswer;
        }

        private static int ExistingExcelWindowHandle()
        {
            int l_ReturnHandle = 0;
            int[] l_ExcelHwnds = null;

            // Returns the first window found by FindWindowEx in z-order, which may be any of
            // several running instances.
            if (GetListOfTopListExcelHwnds(ref l_ExcelHwnds) != 0)
            {
                l_ReturnHandle = l_ExcelHwnds[0];
            }

            return l_ReturnHandle;
        }

        public static bool ExcelWindowExists(string p_WindowName, out int FoundExcelHwnd)
        {
            bool returnValue = false;
            int l_HwndCount;
            int l_LoopControl;
            int[] l_ExcelHwnds = null;
            int l_ChildHwnd;

            FoundExcelHwnd = 0;

            l_HwndCount = GetListOfTopListExcelHwnds(ref l_ExcelHwnds);

            for (l_LoopControl = 0; l_LoopControl < l_HwndCount; l_LoopControl++)
            {
                // The XLDESK class must match exactly; the workbook window under it is then
                // matched by caption prefix.
                l_ChildHwnd = FindChildWindow(l_ExcelHwnds[l_LoopControl], "XLDESK", true, true);
                if (l_ChildHwnd != 0)
                {
                    returnValue = FindChildWindow(l_ChildHwnd, p_WindowName, false) != 0;
                    if (returnValue)
                    {
                        FoundExcelHwnd = l_ChildHwnd;
                        break;
                    }
                    //continue and check for more excel instances...
               }
            }
            return returnValue;
        }

        public static int GetListOfTopListExcelHwnds(ref int[] p_Hwnds)
        {
            int l_ReturnValue = 0;
            IntPtr l_Handle = new IntPtr(0);
            // At most 256 windows are collected; the array is cut to the count found, or zeroed
            // when none were found, so it is never null on return.
            p_Hwnds = new int[256];

            do
            {
                l_Handle = WindowAPI.FindWindowEx(IntPtr.Zero, l_Handle, "XLMAIN", null);
                if (l_Handle != IntPtr.Zero)
                {
                    // A window is skipped only when it is both hidden and minimized.
                    if (WindowAPI.IsVisible(l_Handle) || !WindowAPI.IsMinimized(l_Handle))
                    {
                        // We have to check for the caption because before the startup code has been run, 
                        // but after Excel has been opened, the caption is still empty. 
                        if (WindowAPI.GetCaption(l_Handle) != string.Empty)
                        {
                            p_Hwnds[l_ReturnValue] = l_Handle.ToInt32();
                            l_ReturnValue++;
                        }
                    }
                }

            } while (l_Handle != IntPtr.Zero && l_ReturnValue < 256);

            if (l_ReturnValue == 0)
            {
                Array.Clear(p_Hwnds, l_ReturnValue, p_Hwnds.Length - l_ReturnValue);
            }
            else
            {
                Array.Resize(ref p_Hwnds, l_ReturnValue);
            }

            return l_ReturnValue;
        }

        /// <summary>
        /// Searches only direct children of p_Hwnd, comparing upper-cased class names or captions;
        /// without an exact match, a window whose text starts with p_TheName matches, so "Book1"
        /// also matches "BOOK1 [Read-Only]".
        /// </summary>
        private static int FindChildWindow(int p_Hwnd, string p_TheName, bool p_Class, bool p_MustBeExactMatch = false)
        {
            int l_ReturnValue = 0;
            string l_WindowCaption;

            int l_ChildWindow = GetWindow(p_Hwnd, GW_CHILD);
            p_TheName = p_TheName.ToUpper();

            while (l_ChildWindow != 0)
            {
                if (p_Class)
                {
                    l_WindowCaption = WindowAPI.ClassName(new IntPtr(l_ChildWindow));
                }
                else
                {
                    l_WindowCaption = WindowAPI.GetCaption(new IntPtr(l_ChildWindow));
                }
                // Children with an empty class or caption never match.
                if (l_WindowCaption.Length > 0)
                {
                    string l_UpperCaption = l_WindowCaption.ToUpper();
                    // nothing is differentiating between workbooks and their addins because the addins aren't loaded yet
                    if (!p_MustBeExactMatch)
                    {
                        if (l_UpperCaption.Length > p_TheName.Length)
                        {
                            l_UpperCaption = l_UpperCaption.Substring(0, p_TheName.Length);
                        }
                    }
                    if (l_UpperCaption == p_TheName)
                    {
                        l_ReturnValue = l_ChildWindow;
                        break;
                    }
                }
                l_ChildWindow = GetWindow(l_ChildWindow, GW_HWNDNEXT);
            }
            return l_ReturnValue;
        }

        public static bool VBUtil_Shell(string p_Program, string p_CommandLine)
        {
            try 
            {
                using (Process process = new System.Diagnostics.Process())
                {
                    // The path is quoted first so that paths with spaces start; if that throws, a
                    // retry uses the path unquoted.
                    process.StartInfo.FileName = "\"" + p_Program + "\"";
                    process.StartInfo.Arguments = p_CommandLine;
                    process.StartInfo.UseShellExecute = true;
                    process.StartInfo.WindowStyle = ProcessWindowStyle.Normal;
                    // Disposing the Process object only releases the handle; the started Excel
                    // keeps running.
                    process.Start();
                    return true;
                }
            }
            catch { }

            try
            {
                using (Process process = new System.Diagnostics.Process())
                {
                    process.StartInfo.FileName = p_Program;
                    process.StartInfo.Arguments = p_CommandLine;
                    process.StartInfo.UseShellExecute = true;
                    process.StartInfo.WindowStyle = ProcessWindowStyle.Normal;
                    process.Start();
                    return true;
                }
            }
            catch { }

            return false;
        }

        public static void TryToKillUnresponsiveExcel()
        {
            // Excel is known to hang indefinitely if an error is receive or a message is displayed to the user (in Excel 2003 and 2007).
            // This frees up the wayward process
            int pid = 0;
            try
            {
                // GetActiveObject returns only the instance registered in the running object
                // table, which need not be the hung one.
                dynamic app = Marshal.GetActiveObject("Excel.Application");
                if (app == null)
                    return;
                // A visible instance is left alone; only a hidden one whose process id matches the
                // last recorded one is killed.
                if (app.Visible)
                    return;
                int l_Hwnd = app.Hwnd;
                GetWindowThreadProcessId(l_Hwnd, ref pid);

                if (RegistryUtil.ReadValue(RegistryUtil.GalvatorRootKey(RegistryBranch.LocalMachine) + @"Software\Galvator", "LastExcelPID", 0) == pid)
                {
                    // The recorded id is deleted before terminating so that a reused process id
                    // cannot be killed on a later call.
                    RegistryUtil.DeleteValue(RegistryUtil.GalvatorRootKey(RegistryBranch.LocalMachine) + @"Software\Galvator", "LastExcelPID");

                    // The access rights are combined with + because the two flags share no bits;
                    // the process handle is not closed.
                    int proc = OpenProcess(PROCESS_TERMINATE + SYNCHRONIZE, 0, pid);
                    if (proc != 0)
                        TerminateProcess(proc, 0);
                }
            }
            catch (Exception)
            {
                // Do not care
            }
        }

        static void RecordExcelProcessID(Excel.Application p_ExcelApplication)
        {
            int l_ExcelPID = 0;
            try
            {
                // Hwnd of the Excel application is the XLMAIN window, whose owning process is the
                // Excel process.
                GetWindowThreadProcessId(p_ExcelApplication.Hwnd, ref l_ExcelPID);
                RegistryUtil.WriteValue(RegistryUtil.GalvatorRootKey(RegistryBranch.LocalMachine) + @"Software\Galvator", "LastExcelPID", l_ExcelPID);
            }
            catch (Exception)
            {
                // Do not care
            }
        }

        private static string AddInPath()
        {
            // Returns an empty string when the value is missing, which makes the add-in path begin
            // with a backslash.
            return RegistryUtil.ReadValue(RegistryUtil.GalvatorRootKey(RegistryBranch.LocalSoftware) + @"\StatTools\8.0", "Program Directory", string.Empty);
        }

        private static bool LauncharRunningAsAdministrator()
        {
            WindowsIdentity identity = WindowsIdentity.GetCurrent();
            WindowsPrincipal principal = new WindowsPrincipal(identity);
            return principal.IsInRole(WindowsBuiltInRole.Administrator);
        }

        private static bool CheckExcelRunningAsAdmin()
        {
            // even if we're admin now, excel might not have been when we started it.
            // Process.GetProcessesByName doesn't tell us if the process is running as admin,
            // so try to get the running instance and treat a COM failure as an elevated Excel.

            if (Process.GetProcessesByName("EXCEL").Any())
            {
                try
                {
                    // The object is fetched only to see whether the call succeeds.
                    Excel.Application app = (Excel.Application)Marshal.GetActiveObject("Excel.Application");
                    return false;
                }
                catch (System.InvalidCastException)
                {
                    return false;
                }
                catch (System.Runtime.InteropServices.COMException)
                {
                    // this is caught because of elevation issues in Windows 7
                    return true;
                }
                catch (Exception)
                {
                    // could be access denied or some odd system error thrown by getting the running instance
                    return false;
                }
                finally
                {

                }
            }
            return false;
        }
    }
}
