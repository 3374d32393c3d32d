/*
 * Writes the state of the installed license systems to the diagnostics log in two ways: by loading
 * license DLLs from the program's system directory and calling their utility entry points through
 * P/Invoke, and by running the network license server executable and capturing its output.
 * WriteLicensesToLog drives the sequence. Each section method opens a log block, catches its own
 * exceptions and writes at most one "Failed:" line from a local err string, so a failing section
 * never stops the next one. The DllImport declarations name only a file, so they bind to a DLL
 * that LoadLibrary has already loaded from the system directory under the same name.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace EvvoVik
{
    class LicenseInfo
    {
        #region PalFlex188
        [DllImport("PalFlex8_x86.DLL", EntryPoint = "PFX5_InitLibraryVB")]
        private static extern int PFX5_InitLibraryVB();

        [DllImport("PalFlex8_x86.DLL", EntryPoint = "PFX5_FreeLibraryVB")]
        private static extern long PFX5_FreeLibraryVB();

        [DllImport("PalFlex8_x86.DLL", EntryPoint = "PFX7_GetExceptionInfoVB")]
        private static extern int PFX7_GetExceptionInfoVB(int exceptionId, int languageId, [MarshalAs(UnmanagedType.BStr)] ref string exceptionNameString, [MarshalAs(UnmanagedType.BStr)] ref string methodNameString, [MarshalAs(UnmanagedType.BStr)] ref string messageString);

        [DllImport("PalNetSvrUtil8_x86.DLL", EntryPoint = "PNS6_InitLibraryVB")]
        private static extern int PNS6_InitLibraryVB();

        [DllImport("PalNetSvrUtil8_x86.DLL", EntryPoint = "PNS6_FreeLibraryVB")]
        private static extern int PNS6_FreeLibraryVB();

        /// <summary>
        /// With PreserveSig = false the runtime throws for a failing HRESULT, and the int return is
        /// the native function's out value. PNS8_SvrActUtilNet and PCT8_AppActUtilNet below are
        /// declared the same way. The two arrays are marshalled as SAFEARRAYs of BSTR and filled by
        /// the call.
        /// </summary>
        [DllImport("PalFlex8_x86.dll", EntryPoint = "PFX8_AppActUtilNet", PreserveSig = false)]
        private static extern int PFX8_AppActUtilNet([MarshalAs(UnmanagedType.LPStr)] string argString, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_BSTR)] ref string[] consoleOutputs, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_BSTR)] ref string[] errorOutputs);

        [DllImport("PalNetSvrUtil8_x86.dll", EntryPoint = "PNS8_SvrActUtilNet", PreserveSig = false)]
        public static extern int PNS8_SvrActUtilNet([MarshalAs(UnmanagedType.LPStr)] string argString, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_BSTR)] ref string[] consoleOutputs, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_BSTR)] ref string[] errorOutputs);
        #endregion

        #region PalFlex190

        [DllImport("PalCrypt8_x86.DLL", EntryPoint = "PCT5_InitLibraryVB")]
        private static extern int PCT5_InitLibraryVB();

        [DllImport("PalCrypt8_x86.DLL", EntryPoint = "PCT5_FreeLibraryVB")]
        private static extern long PCT5_FreeLibraryVB();

        [DllImport("PalCrypt8_x86.DLL", EntryPoint = "PCT7_GetExceptionInfoVB")]
        private static extern int PCT7_GetExceptionInfoVB(int exceptionId, int languageId, [MarshalAs(UnmanagedType.BStr)] ref string exceptionNameString, [MarshalAs(UnmanagedType.BStr)] ref string methodNameString, [MarshalAs(UnmanagedType.BStr)] ref string messageString);

        [DllImport("PalCrypt8_x86.dll", EntryPoint = "PCT8_AppActUtilNet", PreserveSig = false)]
        private static extern int PCT8_AppActUtilNet([MarshalAs(UnmanagedType.LPStr)] string argString, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_BSTR)] ref string[] consoleOutputs, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_BSTR)] ref string[] errorOutputs);

        #endregion

        /// <summary>
        /// Copies two license-related registry trees under HKLM into the log through
        /// SoftwareInfo.ExportRegistryBlock.
        /// </summary>
        internal static void LicenseLocations()
        {
            SoftwareInfo.ExportRegistryBlock(RegistryHive.LocalMachine, "Software\\Galvator\\Licenses");
            SoftwareInfo.ExportRegistryBlock(RegistryHive.LocalMachine, "Software\\Flexlm License Manager");
        }

        /// <summary>
        /// Runs each license section in turn: first local and network licenses, then client trusted
        /// storage, client .lic files and server trusted storage. The order only decides their
        /// order in the log. Always returns false, which RunDiagnostics ignores.
        /// </summary>
        internal static bool WriteLicensesToLog()
        {
            WriteLocalLicensesToLog_Cryptlex();
            WriteNetworkLicensesToLog_Cryptlex();

            WriteTrustedStorageToLog_Client();
            WriteLicenseFiles_Client();

            WriteTrustedStorageToLog_Server();

            return false;
        }

        #region Client-Side Stuff
        /// <summary>
        /// Lists the *.lic files in the system directory with the Visual Basic Dir function. Dir
        /// returns the first match for a pattern, then the next one on each call without arguments,
        /// and an empty string when none remain. Each name is then logged as a heading followed by
        /// AppendTextFile for that name.
        /// </summary>
        private static void WriteLicenseFiles_Client()
        {
            string err = "";
            try
            {
                Diagnostics.StartTestingBlock("License System (Client .LIC files)");

                // Trim makes a whitespace-only path count as missing. The return still runs the
                // finally block, which logs the message.
                string thedir = Utilities.GalvatorSystemDirectory.Trim();
                if (thedir == "")
                {
                    err = "System directory doesn't exist.";
                    return;
                }

                string buff;
                buff = Microsoft.VisualBasic.FileSystem.Dir(thedir + "\\*.lic", Microsoft.VisualBasic.FileAttribute.Normal);

                var foList = new string[256];
                int num;
                // num ends as the count of stored names. With two matches, foList[0] and foList[1]
                // are filled, Dir then returns "" and the loop exits with num = 2. A Dir call that
                // throws ends the loop early.
                for (num = 0; buff != "" && num <= 256; num++)
                {
                    foList[num] = buff;
                    try
                    {
                        buff = Microsoft.VisualBasic.FileSystem.Dir();
                    }
                    catch (Exception)
                    {
                        break;
                    }
                }

                Program.g_Log.WriteToLogFile("Number of .LIC files found: " + num.ToString(), false);

                for (int i = 0; i < num; i++)
                {
                    // With num = 2 the headings read "name (File 1/2)" and "name (File 2/2)", each
                    // on a new line.
                    Program.g_Log.WriteToLogFile("\r\n" + foList[i] + " (File " + (i + 1).ToString() + "/" + num.ToString() + ")", false);
                    Program.g_Log.AppendTextFile(foList[i]);
                }
            }
            catch (Exception e)
            {
                // err is usually still empty here, so the logged line is "Failed: " followed by
                // the exception message in parentheses.
                err += " (" + e.Message + ")";
            }
            finally
            {
                if (err != "")
                {
                    Program.g_Log.WriteToLogFile("Failed: " + err, false);
                }
            }
        }

        /// <summary>
        /// Checks, in order, that no C:\Program file exists, that Dtools8_x86.xll is in the system
        /// directory, and that both PalFlex DLLs load by full path. Each failed check sets err and
        /// returns, so the finally block logs one "Failed:" line. Only after PFX5_InitLibraryVB
        /// succeeds does it log the trusted storage view and free the library.
        /// </summary>
        private static void WriteTrustedStorageToLog_Client()
        {
            string err = "";
            try
            {
                Diagnostics.StartTestingBlock("License System (Client Trusted Storage Licenses)");

                //When breaking a path into it's directories, Galvator code has traditionally assumed
                //that all really will be complete paths.  If this directory exists it will cause us to not even
                //recognize it as a path.
                if (File.Exists(@"C:\Program"))
                {
                    err = "File 'C:\\Program' exists which breaks Flex utilities.";
                    return;
                }
                string dir = Utilities.GalvatorSystemDirectory;
                if (!File.Exists(dir + "\\Dtools8_x86.xll"))
                {
                    err = "8.x software doesn't appear to be installed on this machine, so a license check can't be performed.";
                    return;
                }

                int calibDLLHandle;
                // PalFlex8_x86_libFNP.dll is loaded first so it is already in the process when
                // PalFlex8_x86.dll loads. The handle is only tested for 0 and then overwritten.
                calibDLLHandle = Utilities.LoadLibrary(dir + @"\PalFlex8_x86_libFNP.dll");
                if (calibDLLHandle == 0)
                {
                    err = "Could not load PalFlex8_x86_libFNP.dll.";
                    return;
                }
                calibDLLHandle = Utilities.LoadLibrary(dir + @"\PalFlex8_x86.dll");
                if (calibDLLHandle == 0)
                {
                    err = "Could not load PalFlex8_x86.dll.";
                    return;
                }

                // A non-zero return is passed to PFX7_GetExceptionInfoVB to obtain a message. If
                // that call itself returns 0, a fixed text is logged instead.
                int ret = PFX5_InitLibraryVB();
                if (ret != 0)
                {
                    String exceptionName = "";
                    String methodName = "";
                    String exceptionMessage = "";

                    ret = PFX7_GetExceptionInfoVB(ret, 9, ref exceptionName, ref methodName, ref exceptionMessage);
                    if (ret == 0)
                        err = "PalFlex Exception";
                    else
                        err = exceptionMessage;
                    return;
                }

                // This call swallows every exception itself, so PFX5_FreeLibraryVB below runs
                // whenever initialisation succeeded.
                WriteTrustedStorageToLog_Client_AppActUtilViewLong();

                PFX5_FreeLibraryVB();
            }
            catch (Exception e)
            {
                err += " (" + e.Message + ")";
            }
            finally
            {
                if (err != "")
                {
                    Program.g_Log.WriteToLogFile("Failed: " + err, false);
                }
            }
        }

        /// <summary>
        /// Calls the utility with "-view -long" and logs its return code, then the console lines
        /// and the error lines. Each group is indented two spaces under its own heading and written
        /// as one log entry.
        /// </summary>
        private static void WriteTrustedStorageToLog_Client_AppActUtilViewLong()
        {
            try
            {
                String ssgFlexArgString = "-view -long";

                Program.g_Log.WriteToLogFile("AppActUtil " + ssgFlexArgString, false);

                string[] consoleOutputs = null;
                string[] errorOutputs = null;

                int result = PFX8_AppActUtilNet(ssgFlexArgString, ref consoleOutputs, ref errorOutputs);

                Program.g_Log.WriteToLogFile("  callRC = " + result.ToString() + "\r\n", false);

                //Process output of the console and error logs.
                int consoleOutputCount;
                try
                {
                    // UBound − LBound + 1 is the element count for any lower bound, so bounds 0..2
                    // give 3. A null array makes UBound throw, and the catch turns that into 0 so
                    // the section is skipped.
                    consoleOutputCount = Microsoft.VisualBasic.Information.UBound(consoleOutputs, 1) - Microsoft.VisualBasic.Information.LBound(consoleOutputs, 1) + 1;
                }
                catch (Exception)
                {
                    consoleOutputCount = 0;
                }

                if (consoleOutputCount > 0)
                {
                    string p_Output = "\r\n  Console Output:\r\n";
                    int loopTo = Microsoft.VisualBasic.Information.UBound(consoleOutputs, 1);
                    for (int i = Microsoft.VisualBasic.Information.LBound(consoleOutputs, 1); i <= loopTo; i++)
                        p_Output = p_Output + "  " + consoleOutputs[i] + "\r\n";
                    Program.g_Log.WriteToLogFile(p_Output, false);
                }

                int errorOutputCount;
                try
                {
                    // Same count as for the console lines, applied to the error array.
                    errorOutputCount = Microsoft.VisualBasic.Information.UBound(errorOutputs, 1) - Microsoft.VisualBasic.Information.LBound(errorOutputs, 1) + 1;
                }
                catch (Exception)
                {
                    errorOutputCount = 0;
                }
                if (errorOutputCount > 0)
                {
                    string p_Output = "\r\n  Error Output:\r\n";
                    int loopTo1 = Microsoft.VisualBasic.Information.UBound(errorOutputs, 1);
                    for (int i = Microsoft.VisualBasic.Information.LBound(errorOutputs, 1); i <= loopTo1; i++)
                        p_Output = p_Output + "  " + errorOutputs[i] + "\r\n";
                    Program.g_Log.WriteToLogFile(p_Output, false);
                }
            }
            catch (Exception)
            {
                // Program likely isn't installed, so quietly fail.
            }
        }
        #endregion

        #region Server-Side Stuff
        /// <summary>
        /// Logs "No server installed." and returns without a failure line when the Program
        /// Directory value under the NetServer key in the 32-bit HKLM view is empty or missing.
        /// Otherwise it loads four DLLs by full path from the system directory and initialises the
        /// server library. It then logs each console line of the "-view long" call as it stands and
        /// frees the library.
        /// </summary>
        private static void WriteTrustedStorageToLog_Server()
        {
            string err = "";
            try
            {
                Diagnostics.StartTestingBlock("License System (Server Trusted Storage Licenses)");

                //When breaking a path into it's directories, Galvator code has traditionally assumed
                //that all really will be complete paths.  If this directory exists it will cause us to not even
                //recognize it as a path.
                if (File.Exists(@"C:\Program"))
                {
                    err = "File 'C:\\Program' exists which breaks Flex utilities.";
                    return;
                }

                string dir = Utilities.GalvatorSystemDirectory;
                if (Utilities.ReadRegistryString(RegistryHive.LocalMachine, "Software\\Galvator\\NetServer", "Program Directory", "", RegistryView.Registry32) == "")
                {
                    Program.g_Log.WriteToLogFile("No server installed.", false);
                    return;
                }

                int calibDLLHandle;
                calibDLLHandle = Utilities.LoadLibrary(dir + @"\FnpCommsSoap.dll");
                if (calibDLLHandle == 0)
                {
                    err = "Unable to load FnpCommsSoap.dll.";
                    return;
                }
                calibDLLHandle = Utilities.LoadLibrary(dir + @"\FNP_Act_Installer.dll");
                if (calibDLLHandle == 0)
                {
                    err = "Unable to load FNP_Act_Installer.dll.";
                    return;
                }
                calibDLLHandle = Utilities.LoadLibrary(dir + @"\PalNetSvrUtil8_x86_libFNP.dll");
                if (calibDLLHandle == 0)
                {
                    err = "Unable to load PalNetSvrUtil8_x86_libFNP.dll.";
                    // Throwing instead of returning sends this case through the catch, so the
                    // logged line ends with the generic exception message in parentheses.
                    throw (new Exception());
                }
                calibDLLHandle = Utilities.LoadLibrary(dir + @"\PalNetSvrUtil8_x86.dll");
                if (calibDLLHandle == 0)
                {
                    err = "Unable to load PalNetSvrUtil8_x86.dll.";
                    return;
                }

                int ret = PNS6_InitLibraryVB();
                if (ret != 0)
                {
                    err = "PNS6_InitLibraryVB failed";
                    return;
                }
                string[] consoleOutputs = null;
                string[] errorOutputs = null;
                // The return value and the error array are not read. If consoleOutputs comes back
                // null, UBound throws and the catch logs it as a failure.
                PNS8_SvrActUtilNet("-view long", ref consoleOutputs, ref errorOutputs);
                int loopTo = Microsoft.VisualBasic.Information.UBound(consoleOutputs, 1);
                for (int i = Microsoft.VisualBasic.Information.LBound(consoleOutputs, 1); i <= loopTo; i++)
                    Program.g_Log.WriteToLogFile(consoleOutputs[i], false);

                PNS6_FreeLibraryVB();
            }
            catch (Exception e)
            {
                err += " (" + e.Message + ")";
            }
            finally
            {
                if (err != "")
                {
                    Program.g_Log.WriteToLogFile("Failed: " + err, false);
                }
            }
        }
        #endregion

        #region Cryptlex
        /// <summary>
        /// Needs Dtools8_x86.xll in the system directory, then loads PalCrypt8_x86.dll by full path
        /// so the PCT imports bind to it. It initialises the library and logs the "--version" and
        /// "--status" utility calls before freeing it.
        /// </summary>
        private static void WriteLocalLicensesToLog_Cryptlex()
        {
            string err = "";
            try
            {
                Diagnostics.StartTestingBlock("License System (Cryptlex Local Licenses)");

                string dir = Utilities.GalvatorSystemDirectory;
                if (!File.Exists(dir + "\\Dtools8_x86.xll"))
                {
                    err = "8.x software doesn't appear to be installed on this machine, so a license check can't be performed.";
                    return;
                }


                int calibDLLHandle;
                calibDLLHandle = Utilities.LoadLibrary(dir + @"\PalCrypt8_x86.dll");
                if (calibDLLHandle == 0)
                {
                    err = "Could not load PalCrypt8_x86.dll.";
                    return;
                }

                int ret = PCT5_InitLibraryVB();
                if (ret != 0)
                {
                    String exceptionName = "";
                    String methodName = "";
                    String exceptionMessage = "";

                    // Same error lookup as the client init: a 0 result falls back to a fixed text,
                    // otherwise the returned message is logged.
                    ret = PCT7_GetExceptionInfoVB(ret, 9, ref exceptionName, ref methodName, ref exceptionMessage);
                    if (ret == 0)
                        err = "PalCrypt Exception";
                    else
                        err = exceptionMessage;
                    return;
                }

                // Each command catches its own exceptions, so a failing "--version" does not stop
                // "--status", and PCT5_FreeLibraryVB still runs.
                WriteLocalLicensesToLog_Cryptlex_Command("--version");
                WriteLocalLicensesToLog_Cryptlex_Command("--status");

                PCT5_FreeLibraryVB();
            }
            catch (Exception e)
            {
                err += " (" + e.Message + ")";
            }
            finally
            {
                if (err != "")
                {
                    Program.g_Log.WriteToLogFile("Failed: " + err, false);
                }
            }
        }

        /// <summary>
        /// Logs the command and the return code from PCT8_AppActUtilNet, then the console and error
        /// lines, counted the same way as in the client view call. A null array only skips its own
        /// section.
        /// </summary>
        private static void WriteLocalLicensesToLog_Cryptlex_Command(string p_Args)
        {
            try
            {
                Program.g_Log.WriteToLogFile("AppActUtil " + p_Args, false);

                string[] consoleOutputs = null;
                string[] errorOutputs = null;
                int result = PCT8_AppActUtilNet(p_Args, ref consoleOutputs, ref errorOutputs);

                Program.g_Log.WriteToLogFile("  callRC = " + result.ToString() + "\r\n", false);

                //Process output of the console and error logs.
                int consoleOutputCount;
                try
                {
                    consoleOutputCount = Microsoft.VisualBasic.Information.UBound(consoleOutputs, 1) - Microsoft.VisualBasic.Information.LBound(consoleOutputs, 1) + 1;
                }
                catch (Exception)
                {
                    consoleOutputCount = 0;
                }

                if (consoleOutputCount > 0)
                {
                    string p_Output = "\r\n  Console Output:\r\n";
                    int loopTo = Microsoft.VisualBasic.Information.UBound(consoleOutputs, 1);
                    for (int i = Microsoft.VisualBasic.Information.LBound(consoleOutputs, 1); i <= loopTo; i++)
                        p_Output = p_Output + "  " + consoleOutputs[i] + "\r\n";
                    Program.g_Log.WriteToLogFile(p_Output, false);
                }

                int errorOutputCount;
                try
                {
                    errorOutputCount = Microsoft.VisualBasic.Information.UBound(errorOutputs, 1) - Microsoft.VisualBasic.Information.LBound(errorOutputs, 1) + 1;
                }
                catch (Exception)
                {
                    errorOutputCount = 0;
                }
                if (errorOutputCount > 0)
                {
                    string p_Output = "\r\n  Error Output:\r\n";
                    int loopTo1 = Microsoft.VisualBasic.Information.UBound(errorOutputs, 1);
                    for (int i = Microsoft.VisualBasic.Information.LBound(errorOutputs, 1); i <= loopTo1; i++)
                        p_Output = p_Output + "  " + errorOutputs[i] + "\r\n";
                    Program.g_Log.WriteToLogFile(p_Output, false);
                }
            }
            catch (Exception)
            {
                // Program likely isn't installed, so quietly fail.
            }
        }

        /// <summary>
        /// With no server Program Directory in the 32-bit HKLM view, it logs "No server installed."
        /// and returns without a failure line. Unlike the local helper, the command helper here
        /// throws. So a missing server executable during "--version" ends the section before
        /// "--status" and is logged as one failure carrying the exception message.
        /// </summary>
        private static void WriteNetworkLicensesToLog_Cryptlex()
        {
            string err = "";
            try
            {
                Diagnostics.StartTestingBlock("License System (Cryptlex Network Licenses)");

                if (Utilities.ReadRegistryString(RegistryHive.LocalMachine, "Software\\Galvator\\NetServer", "Program Directory", "", RegistryView.Registry32) == "")
                {
                    Program.g_Log.WriteToLogFile("No server installed.", false);
                    return;
                }

                WriteNetworkLicensesToLog_Cryptlex_Command("--version");
                WriteNetworkLicensesToLog_Cryptlex_Command("--status");
            }
            catch (Exception e)
            {
                err += " (" + e.Message + ")";
            }
            finally
            {
                if (err != "")
                {
                    Program.g_Log.WriteToLogFile("Failed: " + err, false);
                }
            }
        }

        private static void WriteNetworkLicensesToLog_Cryptlex_Command(string p_Args)
        {
            // The executable is looked up under the main directory's NetServer folder, not under
            // the registry's Program Directory value.
            string p_Filename = Utilities.GalvatorMainDirectory + "\\NetServer\\LexFloatServer.exe";

            // Throwing rather than returning lets the caller's catch log the message as a failure.
            if (!File.Exists(p_Filename))
            {
                System.IO.FileNotFoundException e = new FileNotFoundException("LexFloatServer doesn't appear to be installed on this machine, so a license check can't be performed.");
                throw (e);
            }

            System.Diagnostics.Process p = new System.Diagnostics.Process();
            p.StartInfo.FileName = p_Filename;
            p.StartInfo.Arguments = p_Args;
            p.StartInfo.CreateNoWindow = true;
            // UseShellExecute must be false for RedirectStandardOutput to take effect.
            // CreateNoWindow keeps a console window from appearing.
            p.StartInfo.UseShellExecute = false;
            p.StartInfo.RedirectStandardOutput = true;
            p.Start();
            // Output is read only after the process exits, and every line, including empty ones,
            // is logged with two spaces in front.
            p.WaitForExit();

            using (StreamReader reader = p.StandardOutput)
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                    Program.g_Log.WriteToLogFile("  " + line, false);
            }
        }
        #endregion
    }
}
