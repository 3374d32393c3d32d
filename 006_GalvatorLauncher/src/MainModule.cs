/*
 * Starts Excel if needed, attaches to it, and loads the StatTools add-in, with only one launcher
 * instance running at a time. Main takes a named mutex and then hands control to LuncherMain,
 * which runs the checks and the launch in order. Every outcome, whether success, early exit or
 * exception, jumps to one shared cleanup block. That block closes the progress window, brings
 * Excel to the front and restores the start-window registry value. It then passes any error
 * message to KillLauncher and exits.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Galvator.DT.Core;
using Galvator.DT.CoreUI;
using Galvator.DT.XLUtil;
using Microsoft.VisualBasic;

namespace Galvator.Launcher
{
    internal static class MainModule
    {
        /// <summary>
        /// The version that the workbook function DtoolsVersion must report for the add-in to be
        /// loaded.
        /// </summary>
        public const short DTS_MAJOR_VERSION = 8;
        public const string PROCESS_MUTEX = "GalvatorProductLauncher";
        public const string LOG_FILE_NAME = "GalvatorLauncher.Log";
        public const Product PRODUCT_IDENTIFIER = Product.StatTools;
        public const string PROGRAM_NAME = "StatTools";
        public const string ADDIN_NAME = "StatTools.xlam";
        public const string REGISTRY_PATH = @"\StatTools\8.0";

        /// <summary>
        /// Registry subkey whose DisableBootToOfficeStart value is restored during cleanup; an
        /// empty value skips the restore.
        /// </summary>
        public static string g_ReEnableStartWindowRegistryKey = string.Empty;
        /// <summary>
        /// During cleanup, true deletes the DisableBootToOfficeStart value and false writes it back
        /// as 0.
        /// </summary>
        public static bool g_StartWindowRegistryKeyShouldBeDeleted = false;

        public static LauncherContext g_LauncherContext;
        public static ProgressFormController g_FormController;

        /// <summary>
        /// Gives the add-in file name used both to detect a running copy and to load the add-in.
        /// </summary>
        public static string WrappedAddinName()
        {
            return ADDIN_NAME;
        }

        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            using (Mutex mtx = new Mutex(false, PROCESS_MUTEX))
            {
                // A zero timeout returns at once, so a second launcher started while one holds the
                // mutex exits without any message.
                if (mtx.WaitOne(0, true))
                {
                    LuncherMain(args);
                }
            }
        }

        public static void LuncherMain(string[] args)
        {
            Library.Initialize();

            // The file version of the launcher executable is stored in the context.
            var f = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location);
            g_LauncherContext = new LauncherContext(PRODUCT_IDENTIFIER, f.FileVersion,
                new DebugLog(LOG_FILE_NAME, LogEnabledState.Enabled));
            g_FormController = ProgressFormController.Initialize(g_LauncherContext);
            // The arguments are joined with ";" so the /AFTERUPGRADE test below matches the flag
            // anywhere in any argument.
            var cmdline = string.Join(";", args);
            g_LauncherContext.DebugLog.WriteText(
                $@"StatTools Launcher Started Date = {DateTime.Today.ToString("d")} Time = {DateTime.Now.ToString("T")}",
                true);
            g_LauncherContext.DebugLog.WriteText($@"CommandLine = {cmdline}", false);

            var errorMessage = string.Empty;
            dynamic oXL = null;

            int foundExcelHwnd = 0;
            // After an upgrade the user is asked whether to run now; answering No skips straight
            // to cleanup with an empty error message.
            if (cmdline.Contains("/AFTERUPGRADE") && !g_LauncherContext.DisplayAppYesNoQuery(
                    g_LauncherContext.ResourceString(LocalizedStringCategory.MessageBox,
                        PartialResourceKey.
                            ProductUpdatedRunNowQuery.ToString(), PROGRAM_NAME)))
            {
                // do nothing
            }
            else
            {
                var message = string.Empty;
                // True means launching must stop, and the message it fills in is shown before
                // cleanup.
                if (ProductInfo.ProductLaunchingCheck(PRODUCT_IDENTIFIER, g_LauncherContext.Language, ref message))
                {
                    g_LauncherContext.DisplayAppMessage(message);
                    goto FInishedLauncher;
                }

                LaunchExcelAddIn.TryToKillUnresponsiveExcel();
                if (LaunchExcelAddIn.ExcelWindowExists(WrappedAddinName(), out foundExcelHwnd))
                {
                    errorMessage = g_LauncherContext.ResourceString(LocalizedStringCategory.MessageBox, PartialResourceKey.ProgramIsAlreadyRunning.ToString(), PROGRAM_NAME);
                    goto FInishedLauncher;
                }

                // Looks for a second title form in which the add-in name has ".xlam" replaced, for
                // example "StatTools.xlam" becomes "StatTools  -" (two spaces and a hyphen).
                if (LaunchExcelAddIn.ExcelWindowExists(WrappedAddinName().Replace(".xlam", "  -"), out foundExcelHwnd))
                {
                    errorMessage = g_LauncherContext.ResourceString(LocalizedStringCategory.MessageBox, PartialResourceKey.ProgramIsAlreadyRunning.ToString(), PROGRAM_NAME);
                    goto FInishedLauncher;
                }


                try
                {
                    var excelHwnd = LaunchExcelAddIn.StartExcelIfNotRunning(ref errorMessage);
                    // A handle of 0 means Excel could not be started or found, and errorMessage
                    // has already been set through the ref argument.
                    if (excelHwnd == 0) goto FInishedLauncher; // finished if there is an error


                    g_FormController.ShowProgressWindow(excelHwnd);
                    // Allows the Excel process to take the foreground, so its window can come to
                    // the front over the launcher.
                    WindowAPI.AllowSetForegroundWindow(windowsPID: WindowAPI.GetProcessID(new IntPtr(excelHwnd)));

                    oXL = LaunchExcelAddIn.GetExcelApplicationObject(excelHwnd, 60000, PROGRAM_NAME, true, ref errorMessage);
                    if (oXL == null)
                        goto FInishedLauncher; // finished if there is an error

                    try
                    {
                        // The version check is best effort: any exception is swallowed and
                        // launching continues. A version of 0 is treated as unknown and allowed.
                        Utilities.ExcelMajorVersion excelVersion = Utilities.ApplicationVersion(oXL);
                        if (excelVersion < Utilities.ExcelMajorVersion.Excel2010 && excelVersion != 0)
                        {
                            errorMessage = g_LauncherContext.ResourceString(LocalizedStringCategory.MessageBox,
                                PartialResourceKey.RequiredExcelVersion.ToString(), PROGRAM_NAME, "2010");
                            goto FInishedLauncher;
                        }
                    }
                    catch
                    {
                    }

                    short dtsMajorVersion;
                    try
                    {
                        // Asks Excel to evaluate DtoolsVersion; if it fails, for example because
                        // the function is not defined, the version becomes 0.
                        dtsMajorVersion = Convert.ToInt16((object)oXL.Evaluate("=DtoolsVersion()"));
                    }
                    catch (Exception)
                    {
                        dtsMajorVersion = 0;
                    }

                    switch (dtsMajorVersion)
                    {
                        // Both 0 (not reported) and 8 lead to loading the add-in. Any other value,
                        // such as 7, yields a mismatch message naming 7 and 8.
                        case 0:
                        case DTS_MAJOR_VERSION:
                            {
                                if (excelHwnd != 0)
                                    WindowAPI.Enable(new IntPtr(excelHwnd));
                                if (!LaunchExcelAddIn.LoadXLAIntoExcel(oXL, WrappedAddinName(), ref errorMessage))
                                {
                                    goto FInishedLauncher;
                                }

                                g_LauncherContext.DebugLog.WriteText(@"Launcher Successfully Completed", false);
                                // Clearing the message makes KillLauncher treat the run as a
                                // success.
                                errorMessage = string.Empty;
                                goto FInishedLauncher;
                            }
                        default:
                            errorMessage = g_LauncherContext.ResourceString(LocalizedStringCategory.MessageBox,
                                PartialResourceKey.DtoolsVersionsMismatch.ToString(), dtsMajorVersion.ToString(),
                                DTS_MAJOR_VERSION.ToString());
                            break;
                    }
                }
                catch (Exception ex)
                {
                    g_LauncherContext.DebugLog.WriteText(@"Error = " + ex.Message, false);
                    // This HResult is shown as the localized unresponsive-Excel message; any other
                    // exception shows its raw text.
                    if (ex.HResult == -2147418111)
                    {
                        errorMessage = g_LauncherContext.ResourceString(LocalizedStringCategory.MessageBox,
                            PartialResourceKey.ExcelAppearsUnresponsive.ToString(), PROGRAM_NAME);
                    }
                    else
                    {
                        errorMessage = ex.Message;
                    }
                }
            }

            // Shared exit point: the progress window is closed first, so Excel can be activated
            // without it in the way.
            FInishedLauncher:
            g_FormController.KillProgressWindow();

            if (oXL != null)
            {
                try
                {
                    // Brings Excel to the front by matching its window caption.
                    Interaction.AppActivate(oXL.Caption);
                }
                catch (Exception)
                {
                    // semi - suppress any errors due to office versions etc
                }
            }

            if (!string.IsNullOrEmpty(g_ReEnableStartWindowRegistryKey))
            {
                // re-enable the start window
                if (g_StartWindowRegistryKeyShouldBeDeleted)
                {
                    // The value is removed or written back as 0 under the registry root chosen by
                    // RegistryUtil.
                    RegistryUtil.DeleteValue(RegistryUtil.RootKey(RegistryBranch.TruthfulRegistry) + g_ReEnableStartWindowRegistryKey, "DisableBootToOfficeStart");
                }
                else
                {
                    RegistryUtil.WriteValue(RegistryUtil.RootKey(RegistryBranch.TruthfulRegistry) + g_ReEnableStartWindowRegistryKey, "DisableBootToOfficeStart", 0);
                }
            }

            oXL = null;
            // Passes the error message, which is empty on success, and any existing Excel window
            // handle found earlier.
            g_FormController.KillLauncher(errorMessage, foundExcelHwnd);
            Library.Free();

            // The second collect reclaims objects whose finalizers ran during the first, including
            // the dropped Excel object reference.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
            GC.WaitForPendingFinalizers();
            Application.Exit();
        }
    }
}
