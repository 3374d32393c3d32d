using System;
using Microsoft.VisualBasic;
using System.IO;
using System.Runtime.InteropServices;

namespace EvvoVik
{
	// LOG FILE class
	internal class PDLogFile
	{
		const int SW_NORMAL = 1;                        //Value for "Normal" window opening (used in call to ShellExecute)
		const string LOG_FILE_NAME = "BrireZa.txt";
		private string m_LogFilePath = "";

		[System.Runtime.InteropServices.DllImport("shell32.dll", EntryPoint = "ShellExecuteA")]
		private static extern int ShellExecute(int hwnd, string lpOperation, string lpFile, string lpParameters, string lpDirectory, int nShowCmd);

		public PDLogFile()
		{
			// Identify and delete existing BrireZa.txt file, if it exists
			m_LogFilePath = System.IO.Path.GetTempPath() + LOG_FILE_NAME;
			try { File.Delete(m_LogFilePath); }
			catch { throw new Exception("Unable to delete existing log file."); }
		}

		/// <summary>
		/// Path for the log file
		/// </summary>
		public String LogFilePath
		{
			get { return m_LogFilePath; }
		}

		/// <summary>
		/// Appends a text line to the log file
		/// </summary>
		/// <param name="p_TextToLog"></param>
		/// <param name="p_NewHeading"></param>
		public void WriteToLogFile(String p_TextToLog, bool p_NewHeading = false)
		{
			// Every write reopens and closes the file, so shell commands can append to it between
			// calls.
			if (m_LogFilePath == "")
				return;

			try
			{
				// Write errors are swallowed so a logging failure never stops the diagnostics.
				using (StreamWriter lWriter = File.AppendText(m_LogFilePath))
				{
					if (p_NewHeading)
						lWriter.WriteLine("\r\n\r\n\r\n********************************************************************"); //Blank line (only if new heading)

					lWriter.WriteLine(p_TextToLog);

					if (p_NewHeading)
						lWriter.WriteLine("--------------------------------------------------------------------");
				}
			}
			catch { }
		}

		/// <summary>
		/// Handy routine for standardizing failure log messages
		/// </summary>
		/// <param name="p_Text"></param>
		public void Failure(string p_Text)
		{
			WriteToLogFile("<FAILURE> " + p_Text, false);
		}

		/// <summary>
		/// Terminates the log file and optionally displays it to the user
		/// </summary>
		public void CloseLogFile(bool p_OpenAndDisplayToUser)
		{
			if (m_LogFilePath == "")
				return;

			try
			{
				WriteToLogFile("", false);
				WriteToLogFile("--------------------------------------------------------", false);
				WriteToLogFile("Diagnostic Log Terminated", false);

				//Give user the option to view, print & close the report
				if (p_OpenAndDisplayToUser)
					DisplayToUser();
			}
			catch { }
		}

		/// <summary>
		/// Displays the log file to the user
		/// </summary>
		public void DisplayToUser()
		{
			// The file opens with whatever program is associated with .txt files.
			if (m_LogFilePath != "")
				ShellExecute(0, "open", m_LogFilePath, null, "", SW_NORMAL);
		}

		/// <summary>
		/// Reads a file and writes its contents into the log file
		/// </summary>
		/// <param name="p_SourceFile"></param>
		public void AppendTextFile(string p_SourceFile)
		{
			try
			{
				string lContents = File.ReadAllText(p_SourceFile);
				if (!String.IsNullOrEmpty(lContents))
					File.AppendAllText(m_LogFilePath, lContents);
			}
			catch { }
		}
    }

    // MAIN
    static class Program
	{
		/// <summary>
		/// The main form, so it can be changed by multiple threads.
		/// Important!  This code relies on the fact that the main thread ends
		/// before the reporting thread finishes.  It is sloppy code and a problem
		/// could easily arise if someone changes or copies this dialog-opening pattern.
		/// </summary>
		public static FormMain g_Dialog;

		/// <summary>
		/// The log file.  Static because multiple threads may need to write to the log file
		/// </summary>
		public static PDLogFile g_Log;

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main()
		{
			System.Windows.Forms.Application.EnableVisualStyles();
			System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(false);

			// Ensure that this application can run as a single instance.
			var assemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName();
			var progName = assemblyName.Name;

			try
			{
				// Check if the mutex already exists, which means another instance is running
				if (Utilities.MutexCheckIfOwned(progName))
				{
					return;
				}

				// Create the mutex
				Utilities.MutexCreateAndTakeOwnership(progName);
			}
			catch { }

			//Creates main GUI
			try
			{
				g_Dialog = new FormMain();
				System.Windows.Forms.Application.Run(g_Dialog);
			}
			catch (Exception ex)
			{
				if (g_Dialog != null)
					g_Dialog.Hide();
				System.Windows.Forms.MessageBox.Show(ex.Message);
			}
			finally
			{
				// Runs on every exit from the form, including after an exception.
				Utilities.MutexRelease(progName);
			}
		}
	}
}
