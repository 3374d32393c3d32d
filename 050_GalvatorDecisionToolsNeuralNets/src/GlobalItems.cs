/*
 * Holds process-wide static state. This is the culture used for string comparisons, which starts
 * as invariant and can be replaced, and the executing assembly's version. It also keeps a table of
 * file streams backing debug trace listeners, keyed by file name. Each DebugListenerFileClose must
 * use the same name passed to DebugListenerFileOpen.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Globalization;
namespace Galvator.DecisionTools.NeuralNets
{
    [ComVisible(false)]
    internal abstract class GlobalItems
    {
        internal static Hashtable _listenerFiles;
        internal static CultureInfo _stringComparisonCulture;
        internal static Version _currentAssemblyVersion;
        static GlobalItems()
        {
            _listenerFiles = new Hashtable();
            _stringComparisonCulture = CultureInfo.InvariantCulture;
            _currentAssemblyVersion = Assembly.GetExecutingAssembly().GetName().Version;
        }
        internal static CultureInfo StringComparisonCulture
        {
            set { _stringComparisonCulture = value; }
            get { return _stringComparisonCulture; }
        }
        /// <summary>
        /// Opens the file for writing, truncating or appending, while letting other readers open
        /// it. The listener is named after the file so Close can remove it by that name. Opening
        /// the same name twice throws at Hashtable.Add.
        /// </summary>
        internal static void DebugListenerFileOpen(String fileName, bool overwriteExistingFile)
        {
            FileInfo fi = new FileInfo(fileName);
            FileStream fs;
            if (overwriteExistingFile)
                fs = fi.Open(FileMode.Create, FileAccess.Write, FileShare.Read);
            else fs = fi.Open(FileMode.Append, FileAccess.Write, FileShare.Read);
            _listenerFiles.Add(fileName, fs);
            TextWriterTraceListener twtl = new TextWriterTraceListener(fs, fileName);
            Debug.Listeners.Add(twtl);
            Debug.AutoFlush = true;
        }
        /// <summary>
        /// The listener is removed first, then its stream is closed. A name that was never opened
        /// looks up null and fails at fs.Close.
        /// </summary>
        internal static void DebugListenerFileClose(String fileName)
        {
            Debug.Listeners.Remove(fileName);
            FileStream fs = (FileStream)_listenerFiles[fileName];
            fs.Close();
            _listenerFiles.Remove(fileName);
        }
    }  // end of class GlobalItems
}
