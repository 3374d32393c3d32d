using System;
using System.Runtime.InteropServices;
using System.IO;

namespace Galvator.DecisionTools.NeuralNets
{
    /// <summary>
    /// Wrapper class for calling FITLIB methods
    /// </summary>
    internal static class FitLib
    {
        /// <summary>
        /// Both names must match the file names built in LoadAndInitializeFitLibLibrary, so the
        /// DllImport calls bind to the module already loaded from the system directory rather than
        /// one found by a separate search.
        /// </summary>
        private const string fitlibDllNameX86 = "FITLIB8_x86.dll";
        private const string fitlibDllNameX64 = "FITLIB8_x64.dll";
        /// <summary>
        /// Zero until a load succeeds; kept so FreeFitLibLibrary can release the same module.
        /// </summary>
        private static IntPtr fitlibHandle;

        /// <summary>
        /// Function that initializes FITLIB library in 32 bit process
        /// </summary>
        [DllImport(fitlibDllNameX86, EntryPoint = "FitLibInitializeLibrary", CharSet = CharSet.Unicode, PreserveSig = false)]
        private static extern void FitLibInitializeLibrary_X86();

        /// <summary>
        /// Function that initializes FITLIB library in 64 bit process
        /// </summary>
        [DllImport(fitlibDllNameX64, EntryPoint = "FitLibInitializeLibrary", CharSet = CharSet.Unicode, PreserveSig = false)]
        private static extern void FitLibInitializeLibrary_X64();

        /// <summary>
        /// Function that loads the library into memory dynamically
        /// </summary>
        /// <param name="dllPath">Path of the Library to load</param>
        /// <returns>Pointer to Library Instance</returns>
        [DllImport("Kernel32.dll", EntryPoint = "LoadLibrary")]
        private static extern IntPtr LoadLibrary(string dllPath);

        /// <summary>
        /// Fucntion that frees the loaded library from the memory
        /// </summary>
        /// <param name="libraryHandle">Library Instance Pointer</param>
        /// <returns>True if free successfully</returns>
        [DllImport("Kernel32.dll", EntryPoint = "FreeLibrary")]
        private static extern bool FreeLibrary(IntPtr libraryHandle);

        /// <summary>
        /// PreserveSig = false turns a failing HRESULT from the native initializer into an
        /// exception, which is logged and rethrown wrapped in PalNeuralExceptionInRskLibDLL.
        /// </summary>
        public static void FitLibInitializeLibraryWrapper()
        {
            try
            {
                GlobalItems.Logger.LogBeforeCall("FitLibInitializeLibrary");
                // P/Invoke binds an import on its first call, so only the DLL matching the process
                // bitness has to exist.
                if (Environment.Is64BitProcess)
                {
                    FitLibInitializeLibrary_X64();
                }
                else
                {
                    FitLibInitializeLibrary_X86();
                }
                GlobalItems.Logger.LogAfterCall("FitLibInitializeLibrary", null);
            }
            catch (Exception exception)
            {
                // Logged before wrapping so the original exception is kept in the log; callers get
                // it only as the inner exception.
                GlobalItems.Logger.LogCaughtException(exception);
                throw new PalNeuralExceptionInRskLibDLL(exception);
            }
        }

        /// <summary>
        /// This loads the library and initializes it.
        /// </summary>
        public static void LoadAndInitializeFitLibLibrary()
        {
            // For a 64-bit process this gives "<system directory>\FITLIB8_x64.DLL".
            string fullyQualifiedDynamicLinkLibraryPath = Utilities.GetGalvatorSystemDirectory() + "\\FITLIB8_x" +
                (Environment.Is64BitProcess ? "64" : "86") + ".DLL";
            // Checked first so a missing file reports "not installed" instead of a generic load
            // failure.
            if (!File.Exists(fullyQualifiedDynamicLinkLibraryPath))
            {
                throw new PalNeuralExceptionPCRNotInstalled("The file " + fullyQualifiedDynamicLinkLibraryPath +
                    " is required to run @RISK, but it is missing");
            }
            fitlibHandle = LoadLibrary(fullyQualifiedDynamicLinkLibraryPath);//64 bit or 32 bit, 32 bit processes => 32 bit library, 64 bit process => 64 bit library
            // LoadLibrary returns zero on failure instead of throwing.
            if (fitlibHandle == IntPtr.Zero)
            {
                string errorMessage = "The attempt to load " + fullyQualifiedDynamicLinkLibraryPath + " failed.";
                throw new PalNeuralExceptionFailureToLoadComponent(errorMessage);
            }
            // Must follow the load so the initializer runs in the module loaded from the full
            // path.
            FitLibInitializeLibraryWrapper();
        }

        /// <summary>
        /// This function frees the unmanaged library i.e. FITLIB
        /// </summary>
        public static void FreeFitLibLibrary()
        {
            // LibraryDispose calls this while the flag is still true and clears it afterwards;
            // clearing it first would skip the free.
            if (GlobalItems.NeuralNetLibraryIsInitialized)
                FreeLibrary(fitlibHandle);
        }
    }
}
