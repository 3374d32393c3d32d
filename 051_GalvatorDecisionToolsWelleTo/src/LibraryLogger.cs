/*
 * Appends diagnostic lines to a per-name .log file in the TEMP folder, but only when the marker
 * file GalvatorLoggingDetail.txt, or that name with a second .txt added, exists in TEMP when the
 * logger is built. The constructor sets LoggingOn, deletes the previous log so each run starts
 * fresh, and only then creates the lock object. Every output path checks LoggingOn and then passes
 * through WriteLine, which opens, appends to and closes the file once per line under the lock. The
 * Log* helpers turn arrays, call parameters, return values and exceptions into lines, and ShowLog
 * opens the finished file.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;

namespace Galvator.DecisionTools.WelleTo
{
    internal class LibraryLogger
    {
        /// <summary>
        /// Created only when logging is on at construction, so it stays null otherwise; WriteLine
        /// checks LoggingOn before locking on it.
        /// </summary>
        private readonly object _syncObject;

        /// <summary>
        /// Set by the constructor from the marker file.
        /// </summary>
        public bool LoggingOn = false;

        private string m_FileNameWithoutExtension = "";
        private string m_FilePath = "";
        private string m_TempFolderPath = "";

        //constructors
        public LibraryLogger(string p_FileNameWithoutExtension)
        {
            string loggingDetailFile = Environment.GetEnvironmentVariable("TEMP") + "\\" + "GalvatorLoggingDetail.txt";

            m_FileNameWithoutExtension = p_FileNameWithoutExtension;
            m_TempFolderPath = Environment.GetEnvironmentVariable("TEMP");
            m_FilePath = m_TempFolderPath + "\\" + p_FileNameWithoutExtension + ".log";

            // Only whether a marker file exists is checked; its contents are never read.
            if (File.Exists(loggingDetailFile) || File.Exists(loggingDetailFile + ".txt"))
            {
                LoggingOn = true;
            }

            if (LoggingOn)
            {
                try
                {
                    // Clears the previous run's log so the file holds only this logger's lines;
                    // any delete failure is ignored.
                    DeleteFileQuietly(m_FilePath);
                }
                catch
                {
                }

                _syncObject = new object();
                // The first line of each log names the marker file that enabled logging.
                WriteLine("Logging turned on because this file was found: " + loggingDetailFile);
            }

        } //constructor

        private void DeleteFileQuietly(string p_FilePath)
        {
            try
            {
                File.Delete(p_FilePath);
            }
            catch
            {
            }

        }

        public void WriteLine(string p_Line)
        {
            if (LoggingOn)
            {
                lock (_syncObject)
                {
                    // Empty strings write nothing, so the log never gets blank lines from this
                    // method.
                    if (p_Line.Length > 0)
                    {
                        WriteLineToFile(m_FilePath, p_Line);
                    }

                } //lock
            }

        } //WriteLine

        private void WriteLineToFile(string p_FilePath, string p_Line)
        {

            // Append mode creates the file if it is absent. Flushing and closing after each line
            // leaves the file complete at every point, at the cost of reopening it for every line.
            StreamWriter sw = new StreamWriter(p_FilePath, true);
            sw.WriteLine(p_Line);
            sw.Flush();
            sw.Close();
        } //WriteLineToFile

        /// <summary>
        /// Builds one line from the prefix, a space, and then up to maxItemsToLog elements joined
        /// by ", ". For example, prefix "x" with array {1,2,3} and maxItemsToLog 2 gives "x 1, 2".
        /// A maxItemsToLog of zero or less gives only the prefix and the space.
        /// </summary>
        public void LogArray(Array theArray, int maxItemsToLog, string precedeWithThisMessage = "")
        {
            string messageToLog = "";
            if (LoggingOn)
            {
                messageToLog = messageToLog + precedeWithThisMessage + " ";

                if (theArray == null)
                {
                    messageToLog = messageToLog + "Array object is null";
                } //if (theArray==null)

                else if (theArray.Length == 0)
                {
                    messageToLog = messageToLog + "Array object has zero elements";
                } //else if (theArray.Length==0)

                else
                {
                    for (int i = 0; i < maxItemsToLog; i++)
                    {
                        if (i >= theArray.Length)
                        {
                            break;
                        } //if i>=...

                        if (i > 0)
                        {
                            messageToLog = messageToLog + ", ";
                        } //if (i>0)

                        // GetValue with a single index expects a one-dimensional array.
                        messageToLog = messageToLog + theArray.GetValue(i);
                    } //for (int i)
                }// (//else)

                WriteLine(messageToLog);

            }

        } //LogArray

        /// <summary>
        /// Synchronized on the instance, so the block of lines from one call does not interleave
        /// with another synchronized Log* call on the same logger.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public void LogBeforeCall(string methodName, params object[] list)
        {
            if (LoggingOn)
            {
                WriteLine("++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++");
                WriteLine("About to call " + methodName);
                // Parameters are numbered from 1, so LogBeforeCall("F", 5, null) writes "param1:
                // 5" and then "param2: null.".
                for (int i = 0; i < list.Length; i++)
                {
                    if (list[i] == null)
                    {
                        WriteLine("param" + (i + 1).ToString() + ": null.");
                    }
                    else
                    {
                        WriteLine("param" + (i + 1).ToString() + ": " + list[i].ToString());
                    } //else
                } //for i
            } //if

        } //LogBeforeCall
       
        [MethodImpl(MethodImplOptions.Synchronized)]
        public void LogAfterCall(string methodName, object returnValue = null)
        {
            if (LoggingOn)
            {
                string returnValueString;

                // A null return value prints only "returned.", so void calls and calls returning
                // null look the same in the log.
                if (returnValue == null)
                {
                    returnValueString = methodName + " returned.";
                }
                else
                {
                    returnValueString = methodName + " returned: " + returnValue.ToString();
                }

                WriteLine(returnValueString);
                WriteLine("*********************************************************************");
            } //if

        } //LogAfterCall
       
       
        [MethodImpl(MethodImplOptions.Synchronized)]
        public void LogNewException(Exception e)
        {
            if (LoggingOn)
            {
                WriteLine("New exception of type " + e.GetType().ToString() + ", ToString: " + e.ToString());
            }
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public void LogCaughtException(Exception e)
        {
            if (LoggingOn)
            {
                WriteLine("Caught exception of type " + e.GetType().ToString() + ", ToString: " + e.ToString());
            }
        }

        public void ShowLog()
        {
            if (LoggingOn)
            {
                // Passes the log path to Process.Start, which opens it in the application
                // registered for that file type.
                Process.Start(m_FilePath);
            }
        }

    } //class

}
