/*
 * Writes a debug log to the TEMP folder, but only when a marker file is present there. The
 * constructor checks for the marker, turns on both this instance's flag and GlobalItems.LoggingOn,
 * removes old logs from earlier runs, and creates the lock object. Every write goes through
 * WriteLine, which takes that lock and appends one line by opening and closing the file. The other
 * methods only format arrays, call entries and exits, and exceptions into lines for WriteLine.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.Permissions;

namespace Galvator.DecisionTools.NeuralNets
{
	internal class NeuralLogger
	{
#pragma warning disable 0414
		/// <summary>
		/// Created only when the constructor turns logging on; WriteLine locks on it only while
		/// LoggingOn is true.
		/// </summary>
		private readonly object _syncObject;
#pragma warning restore 0414

		public bool LoggingOn = false;
		
		private string m_FileNameWithoutExtension = "";
		private string m_FilePath = "";
		private string m_TempFolderPath = "";


		public NeuralLogger(string p_FileNameWithoutExtension)
		{
			// see if a text file has been created called GalvatorLoggingDetail.txt.
			// this will be the case if our developer has manually created the file.
			string FusionLoggingDetail = System.Environment.GetEnvironmentVariable("TEMP") + "\\GalvatorLoggingDetail.txt";

			m_FileNameWithoutExtension = p_FileNameWithoutExtension;

			m_TempFolderPath = System.Environment.GetEnvironmentVariable("TEMP");
			// For a name of Neural the log path is TEMP\Neural.log.
			m_FilePath = m_TempFolderPath + "\\" + p_FileNameWithoutExtension + ".log";

			// The marker is accepted under either name, GalvatorLoggingDetail.txt or
			// GalvatorLoggingDetail.txt.txt.
			if(System.IO.File.Exists(FusionLoggingDetail) || System.IO.File.Exists(FusionLoggingDetail + ".txt"))
			{
				LoggingOn = true;
				GlobalItems.LoggingOn = true;
			}

			if(LoggingOn)
			{
				// now delete it
				try
				{
					DeleteFileQuietly(m_FilePath);

					// log files for other threads
					for(int i = 0; i < 100; i++)
					{
						DeleteFileQuietly(FilePathForThread(i.ToString()));
					}
				}
				catch {}

				_syncObject = new object();
				WriteLine("Logging turned on because this file was found: " + FusionLoggingDetail);
			}
		}


		private void DeleteFileQuietly(string p_FilePath)
		{
			try
			{
				System.IO.File.Delete(p_FilePath);
			}
			catch(Exception)
			{
				// no worries
			}
		}


		private string FilePathForThread(string threadID)
		{
			// For example, name Neural with thread ID 3 gives TEMP\Neural_Thread3.log.
			return m_TempFolderPath + "\\" + m_FileNameWithoutExtension + "_Thread" + threadID + ".log";
		}


		public void WriteLine(string p_Line)
		{
			if(LoggingOn)
				lock(_syncObject)
				{
					// Empty lines are skipped, so nothing is written for them.
					if(p_Line.Length > 0)
					{
						WriteLineToFile(m_FilePath, p_Line);
					}
				}
		}


		private void WriteLineToFile(string p_FilePath, string p_Line)
		{
			// The file is opened in append mode on each call and closed right after, so it is
			// never held open between lines; the price is one open and close per line.
			System.IO.StreamWriter LogFile = new System.IO.StreamWriter(p_FilePath, true);
			LogFile.WriteLine(p_Line);
			LogFile.Flush();
			LogFile.Close();
		}


		public void LogArray(Array theArray, Int32 maxItemsToLog, string precedeWithThisMessage = "")
		{
			string finalMessage = "";

			if(this.LoggingOn)
			{
				finalMessage += precedeWithThisMessage + " ";

				if (theArray == null)
					finalMessage += "Array object is null";
				else if (theArray.Length == 0)
					finalMessage += "Array object has zero elements";
				else
				{
					// Stops at maxItemsToLog or at the array length, whichever comes first. For
					// example, five items with a maximum of 3 give "msg a, b, c".
					for (Int32 i = 0; i < maxItemsToLog; i++)
					{
						if (i >= theArray.Length)
							break;

						if (i > 0)
							finalMessage += ", ";

						finalMessage += theArray.GetValue(i);
					}
				}

				this.WriteLine(finalMessage);
			}
		}


		/// <summary>
		/// Synchronized locks the logger instance, so a header and its parameter lines are not
		/// mixed with other synchronized log calls; WriteLine's own lock is a separate object.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public void LogBeforeCall(string methodName, params object[] list)
		{
			if(this.LoggingOn)
			{
				WriteLine("++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++");
				WriteLine("About to call " + methodName);

				// Parameters are numbered from 1, and null arguments are written out as null
				// rather than being skipped.
				for(int i = 0; i < list.Length; i++)
					if(list[i] == null)
					{
						WriteLine("param" + (i + 1).ToString() + ": null.");
					}
					else
					{
						WriteLine("param" + (i + 1).ToString() + ": " + list[i].ToString());
					}
			}
		}


		[MethodImpl(MethodImplOptions.Synchronized)]
		public void LogAfterCall(string methodName, object returnValue = null)
		{
			if(LoggingOn)
			{
				string logLine;

				if(returnValue == null)
				{
					logLine = methodName + " returned.";
				}
				else
				{
					logLine = methodName + " returned: " + returnValue;
				}

				WriteLine(logLine);
				WriteLine("*********************************************************************");
			}
		}


		[MethodImpl(MethodImplOptions.Synchronized)]
		public void LogNewException(Exception e)
		{
			if(LoggingOn)
			{
				WriteLine("New exception of type " + e.GetType().ToString() + ", ToString: " + e.ToString());
			}
		}


		[MethodImpl(MethodImplOptions.Synchronized)]
		public void LogCaughtException(Exception e)
		{
			if(LoggingOn)
			{
				WriteLine("Caught exception of type " + e.GetType().ToString() + ", ToString: " + e.ToString());
			}
		}


		public void ShowLog()
		{
			// Opens the main log with the shell's default handler for .log files.
			if(LoggingOn)
				Process.Start(m_FilePath);
		}
	}
}
