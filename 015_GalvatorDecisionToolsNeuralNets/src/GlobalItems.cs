using System;

using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Collections;

namespace Galvator.DecisionTools.NeuralNets
{
    /// <summary>
    /// Process-wide static state for loading, disposing and logging the neural net library.
    /// </summary>
    [ComVisible(false)]
	public abstract class GlobalItems
	{
        internal static NeuralLogger Logger = new NeuralLogger("GalvatorNeuralNetLibrary");
		internal static bool           NeuralNetLibraryIsInitialized;
        internal static bool           _initializedForPCR;
		internal static bool           LoggingOn;

        // By keeping the association of debug listener files to file streams we can
        // enable adding debug listeners and then closing these files while a program
        // using discover is still running.
        internal static Hashtable _listenerFiles = new Hashtable();

        /// <summary>
        /// The impact output tables build their case-insensitive comparers from this when they are
        /// constructed, so a later change doesn't affect existing outputs.
        /// </summary>
        internal static CultureInfo _stringComparisonCulture = CultureInfo.InvariantCulture;

        /// <summary>
        /// The Major part picks the engine assembly name, and the full version must match exactly
        /// when loading it.
        /// </summary>
        internal static Version _currentAssemblyVersion = Assembly.GetExecutingAssembly().GetName().Version;

        internal static CultureInfo StringComparisonCulture
        {
            get { return _stringComparisonCulture; }
            set { _stringComparisonCulture = value; }
        }

        internal static Assembly _neuralEngineAssembly;

		/// <summary>
		/// Does nothing if already initialized. The order is: engine assembly, PCR version check,
		/// PalFlexLib, FitLib. The flag is set only after all of these succeed, so a failure leaves
		/// the library marked uninitialized.
		/// </summary>
		public static void LibraryInitialize(bool p_InitializeForPCR)
		{
            try
            {
                if (!NeuralNetLibraryIsInitialized)
                {
                    Logger = new NeuralLogger("GalvatorNeuralNetLibrary");
                    // A 64-bit process must initialize for PCR; otherwise this throws before
                    // anything is loaded.
                    if (Environment.Is64BitProcess && !p_InitializeForPCR)
                    {
                        //If you do not initialize for PCR, then it will use the versions in ...\Common Files\Galvator\System.
                        //In a 64 bit process, you are due to set up the PCR directory with your app's bytes first.  
                        //Then you tell neuralnet library to initialize for PCR and it will use those files instead.
                        //After you are done using the library you dispose of it.
                        throw new PalNeuralExceptionOther("The neural net library has to be initialized for Galvator Custom Runtime to run in a 64-bit process.  To initialize for PCR, call NeuralNetCustomRuntime.PCRLibraryInitialize.");
                    }

                    string nakedAssemblyName = "";
                    if (Environment.Is64BitProcess)
                    {
                        // This gives "Galvator.DT.NeuralEngine{Major}_x64".
                        nakedAssemblyName = string.Format("Galvator.DT.NeuralEngine{0}_x64", _currentAssemblyVersion.Major);
                    }
                    else//32 bit process
                    {
                        nakedAssemblyName = string.Format("Galvator.DT.NeuralEngine{0}_x86", _currentAssemblyVersion.Major);
                    }

                    // A full strong name, so only an engine with exactly this assembly version and
                    // public key token loads. Otherwise Assembly.Load throws.
                    _neuralEngineAssembly = Assembly.Load(nakedAssemblyName +
                        ", Version=" + _currentAssemblyVersion.ToString() +
                        ", Culture=neutral, PublicKeyToken=048511af3aa46d20");

                    // If being initialized for PCR, then we check that the version of this dll, if found in PCR directory
                    // matches the version found in the Common Files\System directory of the @RISK installed on the local machine.
                    string localNeuralNetLibrary = Assembly.GetExecutingAssembly().Location;
                    // The file version is compared, not the assembly version.
                    string localVersion = FileVersionInfo.GetVersionInfo(localNeuralNetLibrary).FileVersion;
                    if (p_InitializeForPCR)
                    {
                        string separateProcessNeuralNetLibrary = Utilities.GetGalvatorSystemDirectory() + "\\" + Path.GetFileName(localNeuralNetLibrary);
                        if (!File.Exists(separateProcessNeuralNetLibrary))
                        {
                            throw new PalNeuralExceptionPCRNotInstalled("The file " + separateProcessNeuralNetLibrary +
                                " is required to run GalvatorCustomRuntime, but it is missing.");
                        }
                        string PCRVersion = FileVersionInfo.GetVersionInfo(separateProcessNeuralNetLibrary).FileVersion;
                        // An exact string comparison, so any difference in the file version text
                        // fails.
                        if (!PCRVersion.Equals(localVersion))
                        {
                            throw new PalNeuralExceptionFailureToLoadComponent(Path.GetFileName(localNeuralNetLibrary) + " version doesn't match the version of the same file in: " +
                                Utilities.GetGalvatorSystemDirectory().ToString());
                        }
                    }

                    //PalFlexLib
                    if (!p_InitializeForPCR && !Environment.Is64BitProcess)//If p_InitializeForPCR then it uses the library files provided by PCR itself
                    {
                        PalFlexLib.LoadPalFlexLibrary();
                    }
                    // Fitlib
                    FitLib.LoadAndInitializeFitLibLibrary();
                    
                    NeuralNetLibraryIsInitialized = true;
                    // Stored so LibraryDispose can free with the same condition used at load time.
                    _initializedForPCR = p_InitializeForPCR;
                    Logger.WriteLine("PalNeural.LibraryInitialize: exiting");
                    Logger.WriteLine("Galvator Custom Runtime libraries initialized:");
                    Logger.WriteLine(System.IO.Path.GetFileNameWithoutExtension(localNeuralNetLibrary) + " File Version: " + localVersion);
                }
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }//End of LibraryInitialize

		/// <summary>
		/// Does nothing if not initialized. The flag is cleared only after FitLib is freed, because
		/// FreeFitLibLibrary checks it.
		/// </summary>
		public static void LibraryDispose()
		{
            try
            {
                if (NeuralNetLibraryIsInitialized)//If library was never initialized then delete won't work.  Why should it?
                {
                    Logger.WriteLine("PalNeural.LibraryDispose: entering");

                    if (!_initializedForPCR && !Environment.Is64BitProcess)//I.e. if not for PCR and in a regular (non-64bit) process
                    {
                        Logger.WriteLine("About to call PalFlexLib.FreePalFlexLibrary");
                        PalFlexLib.FreePalFlexLibrary();
                        Logger.WriteLine("PalFlexLib.FreePalFlexLibrary returned");
                    }
                    FitLib.FreeFitLibLibrary();
                    
                    NeuralNetLibraryIsInitialized = false;
                    Logger.WriteLine("PalNeural.LibraryDispose: exiting");
                }
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }//End of LibraryDispose

        //This function takes a string of hex digits and converts it to a byte array.
        private static byte[] StringToByteArrayFastest(string hex)
        {
            if (hex.Length % 2 == 1)
            {
                throw new Exception("The binary key cannot have an odd number of digits");
            }
            byte[] arr = new byte[hex.Length >> 1];

            for (int i = 0; i < hex.Length >> 1; ++i)
            {
                arr[i] = (byte)((GetHexVal(hex[i << 1]) << 4) + (GetHexVal(hex[(i << 1) + 1])));
            }

            return arr;
        }

        private static int GetHexVal(char hex)
        {
            int val = (int)hex;
            //For uppercase A-F letters:
            return val - (val < 58 ? 48 : 55);
        } 

        /// <summary>
        /// Start an output file listener for debug messages.
        /// </summary>
        /// <param name="fileName">
        /// The file into which to write debug messages.
        /// </param>
        /// <param name="overwriteExistingFile">
        /// If true then an existing file will be over written.
        /// </param>
        internal static void DebugListenerFileOpen(string fileName, bool overwriteExistingFile)
        {
            // Create output file
            FileInfo  debugFileInfo = new FileInfo(fileName);
            FileStream debugFileStream;
            if(overwriteExistingFile)
            {
                // FileShare.Read lets the log be read while it is still open.
                debugFileStream = debugFileInfo.Open(FileMode.Create, FileAccess.Write, FileShare.Read);
            }
            else
		    {
			    debugFileStream = debugFileInfo.Open(FileMode.Append, FileAccess.Write, FileShare.Read);
            }
			// Remember file name
			_listenerFiles.Add(fileName, debugFileStream);
			
			// Create and add trace listener to manage output.
            TextWriterTraceListener  traceFileListener = new TextWriterTraceListener(debugFileStream, fileName);
            // The listener is named by the file name, so DebugListenerFileClose can remove it by
            // that name.
            Debug.Listeners.Add(traceFileListener);
			// Each message reaches the file without an explicit flush, so nothing is pending when
			// the stream is closed.
			Debug.AutoFlush = true;			
		}

        /// <summary>
        /// Stop an output file listener for debug messages.
        /// </summary>
        /// <param name="fileName">
        /// The file from which to stop recording debug messages.
        /// </param>
        internal static void DebugListenerFileClose(string fileName)
        {
            // Close file, and free handle for debug output.
            Debug.Listeners.Remove(fileName);
            // The name must match the one used at open, since keys compare case-sensitively. An
            // unknown name gives null, and Close then throws NullReferenceException.
            FileStream debugFileStream = (FileStream)_listenerFiles[fileName];
            debugFileStream.Close();
            // Remove file from file stream hash table.
            _listenerFiles.Remove(fileName);
        }

	}
}
