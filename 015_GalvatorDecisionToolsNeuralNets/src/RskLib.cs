// Declare a delegate to the OptQuest function being passed into process_in_cpp (both c++ and c#)
using System;
using System.Runtime.InteropServices;
using System.IO;


namespace Galvator.DecisionTools.NeuralNets
{
    /// <summary>
    /// Each native entry point is declared twice, once per RSKLIB8 build, and every wrapper picks
    /// one with Environment.Is64BitProcess. P/Invoke binds a DLL only on its first call, so a
    /// process only ever loads the build that matches its bitness.
    /// </summary>
    internal static class RskLib
    {
        /// <summary>
        /// These names must match the file that LoadRskLibLibrary loads by full path. Windows
        /// compares file names case-insensitively, so the ".DLL" suffix built there still matches.
        /// After that load, the P/Invoke lookups resolve to the module already in the process
        /// instead of searching the normal DLL path.
        /// </summary>
        internal const string rsklibDllNameX86 = "RSKLIB8_x86.dll";
        internal const string rsklibDllNameX64 = "RSKLIB8_x64.dll";
        /// <summary>
        /// Holds the module handle from LoadLibrary. It is IntPtr.Zero until LoadRskLibLibrary
        /// succeeds, and FreeRskLibLibrary later hands it to FreeLibrary.
        /// </summary>
        private static IntPtr rsklibHandle = new IntPtr(0);

        /// <summary>
        /// Cdecl must match the native callback signature. When native code receives this delegate
        /// it gets an unmanaged function pointer, so the managed delegate must stay referenced for
        /// as long as native code may call it; otherwise the garbage collector can reclaim it.
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        public delegate void OptQuestFunctionDelegate(int param);

        // PCR7_OperationType must be kept in sync with CRTTUtil.hpp
        public enum PCR7_OperationType
        {
            // Remember to update PCR7_OperationTypeToString() in CRTTUtil.cpp
            allocLicense,
            /// <summary>
            /// Members are sent to native code as their implicit integer values. For example,
            /// allocLicense is 0, freeLicense is 1, optimize is 8 and neuralNetPredict is 11.
            /// Inserting or reordering a member renumbers every member after it.
            /// </summary>
            freeLicense,
            allocVars,
            freeVars,
            simulate,
            getDistributionSamples,
            getTheoreticalDistributionStatistic,
            other,
            optimize,
            neuralNetTrain,    // from 5.5 DT - neural nets
            neuralNetTest,     // from 5.5 DT - neural nets
            neuralNetPredict   // from 5.5 DT - neural nets
        };

        /// <summary>
        /// PreserveSig = false treats the native return as an HRESULT. A failing HRESULT is raised
        /// as a managed exception, and a declared managed return value comes from the native
        /// function's trailing out parameter rather than its return register.
        /// </summary>
        [DllImport(rsklibDllNameX86, EntryPoint = "PCR7_InitLibraryNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        extern private static void PCR7_InitLibraryNet_X86();
        [DllImport(rsklibDllNameX64, EntryPoint = "PCR7_InitLibraryNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        extern private static void PCR7_InitLibraryNet_X64();
        [DllImport(rsklibDllNameX86, EntryPoint = "PCR7_FreeLibraryNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        extern private static void PCR7_FreeLibraryNet_X86();
        [DllImport(rsklibDllNameX64, EntryPoint = "PCR7_FreeLibraryNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        extern private static void PCR7_FreeLibraryNet_X64();
        [DllImport(rsklibDllNameX86, EntryPoint = "PCR7_CreateLogFileNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        extern private static void PCR7_CreateLogFileNet_X86();
        [DllImport(rsklibDllNameX64, EntryPoint = "PCR7_CreateLogFileNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        extern private static void PCR7_CreateLogFileNet_X64();


        /// <summary>
        /// With PreserveSig = false, this bool is read from the native out parameter. A failure
        /// HRESULT surfaces as an exception.
        /// </summary>
        [DllImport(rsklibDllNameX86, EntryPoint = "PCR7_SessionHasLicenseNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        extern private static bool PCR7_SessionHasLicenseNet_X86([MarshalAs(UnmanagedType.AnsiBStr)] string UserSessionID);
        [DllImport(rsklibDllNameX64, EntryPoint = "PCR7_SessionHasLicenseNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        extern private static bool PCR7_SessionHasLicenseNet_X64([MarshalAs(UnmanagedType.AnsiBStr)] string UserSessionID);


         /// <summary>
         /// The MarshalAs AnsiBStr attribute controls how the session ID is sent: as a BSTR holding
         /// ANSI characters. So the differing CharSet settings across these declarations don't
         /// change string marshaling.
         /// </summary>
         [DllImport(rsklibDllNameX86, EntryPoint = "PCR7_AllocLicenseNet", CharSet = CharSet.Ansi, PreserveSig = false)]
        extern private static int PCR7_AllocLicenseNet_X86([MarshalAs(UnmanagedType.AnsiBStr)] string UserSessionID);
        [DllImport(rsklibDllNameX64, EntryPoint = "PCR7_AllocLicenseNet", CharSet = CharSet.Ansi, PreserveSig = false)]
        extern private static int PCR7_AllocLicenseNet_X64([MarshalAs(UnmanagedType.AnsiBStr)] string UserSessionID);

        [DllImport(rsklibDllNameX86, EntryPoint = "PCR7_FreeLicenseNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        extern private static int PCR7_FreeLicenseNet_X86([MarshalAs(UnmanagedType.AnsiBStr)] string UserSessionID);
        [DllImport(rsklibDllNameX64, EntryPoint = "PCR7_FreeLicenseNet", CharSet = CharSet.Unicode, PreserveSig = false)]
        extern private static int PCR7_FreeLicenseNet_X64([MarshalAs(UnmanagedType.AnsiBStr)] string UserSessionID);

        /// <summary>
        /// The returned AnsiBStr is converted into a managed string, and the marshaler releases the
        /// native BSTR afterwards.
        /// </summary>
        [DllImport(rsklibDllNameX86, EntryPoint = "PCR7_GetLicenseVendorStringNet", CharSet = CharSet.Ansi, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.AnsiBStr)]
        extern private static string PCR7_GetLicenseVendorStringNet_X86([MarshalAs(UnmanagedType.AnsiBStr)] string UserSessionID);
        [DllImport(rsklibDllNameX64, EntryPoint = "PCR7_GetLicenseVendorStringNet", CharSet = CharSet.Ansi, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.AnsiBStr)]
        extern private static string PCR7_GetLicenseVendorStringNet_X64([MarshalAs(UnmanagedType.AnsiBStr)] string UserSessionID);

        [DllImport(rsklibDllNameX86, EntryPoint = "PCR7_LogOperationNet", CharSet = CharSet.Ansi, PreserveSig = false)]
        extern private static void PCR7_LogOperationNet_X86([MarshalAs(UnmanagedType.AnsiBStr)] string UserSessionID,
                                                      PCR7_OperationType operationType,
                                                      long operationStartTime,
                                                      long operationEndTime,
                                                      [MarshalAs(UnmanagedType.AnsiBStr)] string operationSpecificData);
        [DllImport(rsklibDllNameX64, EntryPoint = "PCR7_LogOperationNet", CharSet = CharSet.Ansi, PreserveSig = false)]
        extern private static void PCR7_LogOperationNet_X64([MarshalAs(UnmanagedType.AnsiBStr)] string UserSessionID,
                                              PCR7_OperationType operationType,
                                              long operationStartTime,
                                              long operationEndTime,
                                              [MarshalAs(UnmanagedType.AnsiBStr)] string operationSpecificData);


        /// <summary>
        /// hVars is passed as a 64-bit value in both builds, regardless of process bitness.
        /// </summary>
        [DllImport(rsklibDllNameX86, EntryPoint = "RDK7_LogOperationNet", CharSet = CharSet.Ansi, PreserveSig = false)]
        extern private static void RDK7_LogOperationNet_X86(long hVars,
                                                      PCR7_OperationType operationType,
                                                      long operationStartTime,
                                                      long operationEndTime,
                                                      [MarshalAs(UnmanagedType.AnsiBStr)] string operationSpecificData);
        [DllImport(rsklibDllNameX64, EntryPoint = "RDK7_LogOperationNet", CharSet = CharSet.Ansi, PreserveSig = false)]
        extern private static void RDK7_LogOperationNet_X64(long hVars,
                                                      PCR7_OperationType operationType,
                                                      long operationStartTime,
                                                      long operationEndTime,
                                                      [MarshalAs(UnmanagedType.AnsiBStr)] string operationSpecificData);

        /// <summary>
        /// This binds by plain name to a different library from RSKLIB8, so LoadRskLibLibrary does
        /// not preload it and it goes through the normal DLL search. PreserveSig keeps its default,
        /// so no HRESULT translation happens.
        /// </summary>
        [DllImport("PCRLibrary.dll",
            EntryPoint = "ProcessInCPP",
            CharSet = CharSet.Ansi)]
        extern private static void ProcessInCPP(OptQuestFunctionDelegate theOptQuestFunction);

        /// <summary>
        /// PreserveSig is left at its default here, so the bool is the native function's direct
        /// return value. Native failures are not turned into exceptions by the marshaler.
        /// </summary>
        [DllImport(rsklibDllNameX86,
            EntryPoint = "PCR7_ProcessInCPPNet",
            CharSet = CharSet.Ansi)]
        extern private static bool PCR7_ProcessInCPPNet_X86([MarshalAs(UnmanagedType.AnsiBStr)] string userSessionID, OptQuestFunctionDelegate theOptQuestFunction);
        [DllImport(rsklibDllNameX64,
            EntryPoint = "PCR7_ProcessInCPPNet",
            CharSet = CharSet.Ansi)]
        extern private static bool PCR7_ProcessInCPPNet_X64([MarshalAs(UnmanagedType.AnsiBStr)] string userSessionID, OptQuestFunctionDelegate theOptQuestFunction);


        /// <summary>
        /// Returns IntPtr.Zero when the module cannot be loaded. LoadRskLibLibrary checks for
        /// exactly that value.
        /// </summary>
        [DllImport("Kernel32.dll", EntryPoint = "LoadLibrary")]
        private static extern IntPtr LoadLibrary(string dllPath);      // must use this to replace DllImport for RSKLIB8 which comes from Galvator System directory

        [DllImport("Kernel32.dll", EntryPoint = "FreeLibrary")]
        private static extern bool FreeLibrary(IntPtr libraryHandle);      // must use this to replace DllImport for RSKLIB8 which comes from Galvator System directory

        /// <summary>
        /// Every wrapper in this group follows the same pattern: log the call name and arguments,
        /// call the bitness-matched import, log the result, and on any exception log it and throw a
        /// PalNeuralExceptionInRskLibDLL built from it. Callers therefore see one exception type
        /// for native failures.
        /// </summary>
        public static void PCR7_InitLibraryWrapper()
        {
            try
            {
                // An empty argument array is logged because the native call takes no parameters.
                GlobalItems.Logger.LogBeforeCall("PCR7_InitLibraryNet", new object[] { });
                if (Environment.Is64BitProcess)
                    PCR7_InitLibraryNet_X64();
                else
                    PCR7_InitLibraryNet_X86();
                GlobalItems.Logger.LogAfterCall("PCR7_InitLibraryNet", null);
            }
            catch (Exception e)
            {
                GlobalItems.Logger.LogCaughtException(e);
                throw new PalNeuralExceptionInRskLibDLL(e);
            }
        }

        /// <summary>
        /// Releases the library's internal state. FreeRskLibLibrary calls this before unloading the
        /// module with FreeLibrary, so the native code still exists while it cleans up.
        /// </summary>
        public static void PCR7_FreeLibraryWrapper()
        {
            try
            {
                GlobalItems.Logger.LogBeforeCall("PCR7_FreeLibraryNet", new object[] { });
                if (Environment.Is64BitProcess)
                    PCR7_FreeLibraryNet_X64();
                else
                    PCR7_FreeLibraryNet_X86();
                GlobalItems.Logger.LogAfterCall("PCR7_FreeLibraryNet", null);
            }
            catch (Exception e)
            {
                GlobalItems.Logger.LogCaughtException(e);
                throw new PalNeuralExceptionInRskLibDLL(e);
            }
        }


        /// <summary>
        /// LoadRskLibLibrary calls this right after loading the module, so it runs before
        /// PCR7_InitLibraryWrapper.
        /// </summary>
        public static void PCR7_CreateLogFileWrapper()
        {
            try
            {
                GlobalItems.Logger.LogBeforeCall("PCR7_CreateLogFileNet", new object[] { });
                if (Environment.Is64BitProcess)
                    PCR7_CreateLogFileNet_X64();
                else
                    PCR7_CreateLogFileNet_X86();
                GlobalItems.Logger.LogAfterCall("PCR7_CreateLogFileNet", null);
            }
            catch (Exception e)
            {
                GlobalItems.Logger.LogCaughtException(e);
                throw new PalNeuralExceptionInRskLibDLL(e);
            }
        }

        // from 6.0.2
        public static bool PCR7_SessionHasLicenseWrapper(string UserSessionID)
        {
            // Unlike the other wrappers, this one neither logs nor catches. Any exception from the
            // native call, including one produced from a failing HRESULT, reaches the caller
            // unwrapped.
            bool isInUse = false;
            if (Environment.Is64BitProcess)
                isInUse = PCR7_SessionHasLicenseNet_X64(UserSessionID);
            else
                isInUse = PCR7_SessionHasLicenseNet_X86(UserSessionID);
            return isInUse;
        }

        public static int PCR7_AllocLicenseWrapper(string UserSessionID)
        {
            // The zero start value is never returned on a failure path, because any exception is
            // rethrown as PalNeuralExceptionInRskLibDLL. The result is always the native status.
            int licenseStatus = 0;
            try
            {
                GlobalItems.Logger.LogBeforeCall("PCR7_AllocLicenseNet", new object[] { UserSessionID });
                if (Environment.Is64BitProcess)
                    licenseStatus = PCR7_AllocLicenseNet_X64(UserSessionID);
                else
                    licenseStatus = PCR7_AllocLicenseNet_X86(UserSessionID);
                // The native status is logged as the call's result before being returned
                // unchanged, so callers interpret the code themselves.
                GlobalItems.Logger.LogAfterCall("PCR7_AllocLicenseNet", licenseStatus);
                return licenseStatus;
            }
            catch (Exception e)
            {
                GlobalItems.Logger.LogCaughtException(e);
                throw new PalNeuralExceptionInRskLibDLL(e);
            }
        }

        // 13.0.0 FreeLicense
        public static int PCR7_FreeLicenseWrapper(string UserSessionID)
        {
            // Mirrors PCR7_AllocLicenseWrapper and returns the native status code unchanged, or
            // throws.
            int licenseStatus = 0;
            try
            {
                GlobalItems.Logger.LogBeforeCall("PCR7_FreeLicenseNet", new object[] { UserSessionID });
                if (Environment.Is64BitProcess)
                    licenseStatus = PCR7_FreeLicenseNet_X64(UserSessionID);
                else
                    licenseStatus = PCR7_FreeLicenseNet_X86(UserSessionID);
                GlobalItems.Logger.LogAfterCall("PCR7_FreeLicenseNet", licenseStatus);
                return licenseStatus;
            }
            catch (Exception e)
            {
                GlobalItems.Logger.LogCaughtException(e);
                throw new PalNeuralExceptionInRskLibDLL(e);
            }
        }

        public static string PCR7_GetLicenseVendorStringWrapper(string UserSessionID)
        {
            try
            {
                // Stays null only if neither branch assigns it. On success it holds the converted
                // native string, which this wrapper passes through without checking.
                string vendorString = null;
                GlobalItems.Logger.LogBeforeCall("PCR7_GetLicenseVendorStringNet", new object[] { });
                if (Environment.Is64BitProcess)
                    vendorString = PCR7_GetLicenseVendorStringNet_X64(UserSessionID);
                else
                    vendorString = PCR7_GetLicenseVendorStringNet_X86(UserSessionID);
                GlobalItems.Logger.LogAfterCall("PCR7_GetLicenseVendorStringNet", null);
                return vendorString;
            }
            catch (Exception e)
            {
                GlobalItems.Logger.LogCaughtException(e);
                throw new PalNeuralExceptionInRskLibDLL(e);
            }
        }

        /// <summary>
        /// Forwards all five values unchanged to native logging, and also records them through
        /// GlobalItems.Logger before the call.
        /// </summary>
        public static void PCR7_LogOperationWrapper(string UserSessionID, PCR7_OperationType operationType, long operationStartTime, long operationEndTime, string operationSpecificData
            )
        {
            try
            {
                GlobalItems.Logger.LogBeforeCall("PCR7_LogOperationNet", new object[] { UserSessionID, operationType, operationStartTime, operationEndTime, operationSpecificData });
                if (Environment.Is64BitProcess)
                    PCR7_LogOperationNet_X64(UserSessionID, operationType, operationStartTime, operationEndTime, operationSpecificData);
                else
                    PCR7_LogOperationNet_X86(UserSessionID, operationType, operationStartTime, operationEndTime, operationSpecificData);
                GlobalItems.Logger.LogAfterCall("PCR7_LogOperationNet", null);
            }
            catch (Exception e)
            {
                GlobalItems.Logger.LogCaughtException(e);
                throw new PalNeuralExceptionInRskLibDLL(e);
            }
        }

        /// <summary>
        /// Same flow as PCR7_LogOperationWrapper, but keyed by the hVars value instead of a session
        /// ID.
        /// </summary>
        public static void RDK7_LogOperationNetWrapper(long hVars, PCR7_OperationType operationType, long operationStartTime, long operationEndTime, string operationSpecificData)
        {
            try
            {
                GlobalItems.Logger.LogBeforeCall("RDK7_LogOperationNet", new object[] { hVars, operationType, operationStartTime, operationEndTime, operationSpecificData });
                if (Environment.Is64BitProcess)
                    RDK7_LogOperationNet_X64(hVars, operationType, operationStartTime, operationEndTime, operationSpecificData);
                else
                    RDK7_LogOperationNet_X86(hVars, operationType, operationStartTime, operationEndTime, operationSpecificData);
                GlobalItems.Logger.LogAfterCall("RDK7_LogOperationNet", null);
            }
            catch (Exception e)
            {
                GlobalItems.Logger.LogCaughtException(e);
                throw new PalNeuralExceptionInRskLibDLL(e);
            }
        }

        /// <summary>
        /// Passes the callback to native code along with the session ID and returns the native bool
        /// as licenseCheck. Only the session ID is logged, not the delegate.
        /// </summary>
        public static bool PCR7_ProcessInCPPWrapper(string userSessionID, OptQuestFunctionDelegate theOptQuestFunction)
        {
            bool licenseCheck = false;
            try
            {
                // The name logged here differs from the native entry point PCR7_ProcessInCPPNet,
                // so log searches should use this string.
                GlobalItems.Logger.LogBeforeCall("PCR7_ProcessInCPP", new object[] { userSessionID });
                if (Environment.Is64BitProcess)
                    licenseCheck = PCR7_ProcessInCPPNet_X64(userSessionID, theOptQuestFunction);
                else
                    licenseCheck = PCR7_ProcessInCPPNet_X86(userSessionID, theOptQuestFunction);
                GlobalItems.Logger.LogAfterCall("PCR7_ProcessInCPP", null);
                return licenseCheck;
            }
            catch (Exception e)
            {
                GlobalItems.Logger.LogCaughtException(e);
                throw new PalNeuralExceptionInRskLibDLL(e);
            }
        }

        // 6.0.4 - load the library from the system directory.  Use to delay load the library.
        public static void LoadRskLibLibrary()
        {
            string libraryFullName;
            // Builds a path from the directory that Utilities.GetGalvatorSystemDirectory returns
            // and the bitness suffix. For a 64-bit process and a directory D, the result is
            // D\RSKLIB8_x64.DLL; for 32-bit it is D\RSKLIB8_x86.DLL.
            libraryFullName = NeuralNets.Utilities.GetGalvatorSystemDirectory() + "\\" + "RSKLIB8_x" + (Environment.Is64BitProcess ? "64" : "86") + ".DLL";

            // A missing file fails early with a message that names the full path, rather than
            // failing later inside LoadLibrary or at the first P/Invoke call.
            if (!File.Exists(libraryFullName))
                throw new PalNeuralExceptionFailureToLoadComponent("The file " + libraryFullName + " is required to initialize neural net library, but it is missing");

            // Loading by full path here is what lets the DllImport declarations above find RSKLIB8
            // in this directory. This must happen before any wrapper is called, or P/Invoke would
            // search the default DLL path instead.
            rsklibHandle = LoadLibrary(libraryFullName);
            if (rsklibHandle == IntPtr.Zero)
                throw new PalNeuralExceptionFailureToLoadComponent("The attempt to load " + libraryFullName + " failed.");

            // This is the first native call after loading, so the native log file exists before
            // PCR7_InitLibraryWrapper runs.
            PCR7_CreateLogFileWrapper();
        }

        // 6.0.4 -  Lets user of RskLib library indicate when RskLib should be initialized.
        // Initialize initializes only is RskLib is already load (from above function)
        public static void InitializeRskLibLibrary()
        {
            // Relies on LoadRskLibLibrary having already loaded the module. Otherwise the P/Invoke
            // call falls back to the default DLL search for the file name.
            PCR7_InitLibraryWrapper();
        }

        public static void FreeRskLibLibrary()
        {
            // Skips all cleanup unless GlobalItems.NeuralNetLibraryIsInitialized is set. Native
            // state is released first and the module is unloaded second.
            if (GlobalItems.NeuralNetLibraryIsInitialized)
            {
                PCR7_FreeLibraryWrapper();
                // The boolean result of FreeLibrary is discarded, and rsklibHandle keeps its old
                // value afterwards.
                FreeLibrary(rsklibHandle);
            }
        }
    }
}
