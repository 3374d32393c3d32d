using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace EvvoVik
{
	/// <summary>
	/// Retrieves Excel info
	/// </summary>
	internal class PDExcelInfo
	{
		List<string> m_XLStartDirectories;
		string m_DefaultPath = "";
		string m_VersionString = "";

		/// <summary>
		/// Each lookup is caught on its own so a failure leaves the defaults in place and the next
		/// step still runs; an empty path yields an empty version string.
		/// </summary>
		public PDExcelInfo()
		{
			try { m_DefaultPath = DefaultExcelPath(); } catch { }
			try { m_VersionString = Utilities.GetFileVersion(m_DefaultPath); } catch { }
			// If this throws, m_XLStartDirectories stays null and WriteToLog will fail on its
			// Count.
			try { m_XLStartDirectories = IdentifyXLStartDirectories(m_DefaultPath, m_VersionString); } catch { }
		}

		public void WriteToLog(PDLogFile p_Log)
		{
			int lFilesFound = 0;
			List<string> lFiles = null;
			int i = 0; int j = 0; // Iteration vars

			p_Log.WriteToLogFile("Basic Excel Information", true);

			// Only when both lookups came back empty is the program reported as missing; a path
			// with no version still prints both lines.
			if ((this.m_DefaultPath == "") && (this.m_VersionString == ""))
				p_Log.WriteToLogFile("Program not found", false);
			else
			{
				p_Log.WriteToLogFile("Default Path = " + this.m_DefaultPath, false);
				p_Log.WriteToLogFile("Version = " + this.m_VersionString, false);
				// A path without a backslash after its first character is not a usable file path,
				// so bitness is not reported.
				if (this.m_DefaultPath.IndexOf("\\") > 0)
				{
					if (Environment.Is64BitOperatingSystem)
					{
						if (Utilities.ExecutableIs64Bit(this.m_DefaultPath))
							p_Log.WriteToLogFile("Excel is 64-bit.", false);
						else
							p_Log.WriteToLogFile("Excel is 32-bit.", false);
					}
					else
						p_Log.WriteToLogFile("Excel is 32-bit (based on the fact that the Operating System is 32-bit.)", false);
				}
			}

			p_Log.WriteToLogFile("Excel Automatic Startup Directories", true);
			for (i = 0; i < this.m_XLStartDirectories.Count; i++)
			{
				lFiles = GetDirectoryFiles(this.m_XLStartDirectories[i]);
				lFilesFound = lFiles.Count;
				p_Log.WriteToLogFile(this.m_XLStartDirectories[i] + " {" + lFilesFound.ToString() + " File" + ((lFilesFound == 1) ? "" : "s") + "}", false);
				for (j = 0; j < lFilesFound; j++)
					p_Log.WriteToLogFile("   " + lFiles[j], false);
			}
		}

		/// <summary>
		/// Determines the default path of Excel as it would be when an unqualified file is launched (such as when a user double-clicks on an .XLS file.
		/// Only works for Excel 2003 and later.
		/// </summary>
		/// <returns>Path; Otherwise empty string</returns>
		string DefaultExcelPath(bool p_IgnoreGalvatorOverride = false)
		{
			string lResult = "";
			string lPath = "";
			string lRegistryCommand;

			// The very first thing needed is the default path to Excel.  This is the path where the most important Excel files are stored

			// Echo EXCELPATH Registry entry by default - Does not work with Office 13
			if (!p_IgnoreGalvatorOverride)
				lResult = Utilities.ReadRegistryString(RegistryHive.LocalMachine, @"Software\Galvator", "Excel Path", "", RegistryView.Registry32);

			// The registry override wins when present; file association lookup runs only when it
			// is empty.
			if (lResult == "")
			{
				// Next use one of two functions to find the default Excel path
				lPath = Utilities.WindowsTempDirectory + @"\GalvatorLaunchTemp.xls";
				// FindExecutable needs an existing file with the .xls extension to resolve the
				// associated program, so a zero-length dummy is created.
				if (!File.Exists(lPath))
					File.Create(lPath).Dispose();					//Create dummy file if it doesn't already exist

				StringBuilder lReturn = new StringBuilder(1024);
				// Return values of 32 or less are error codes from the shell lookup, so the buffer
				// is read only above 32.
				if (Utilities.FindExecutable(lPath, Utilities.WindowsTempDirectory, lReturn) > 32)
				{
					lResult = lReturn.ToString();

					// If file not found search registry
					if (!File.Exists(lResult))
					{
						lRegistryCommand = Utilities.ReadRegistryString(RegistryHive.ClassesRoot, @"Excel.Sheet.8\Shell\New\Command", "", "", RegistryView.Registry32);
						if (!string.IsNullOrEmpty(lRegistryCommand))
						{
							// Chop and search for file
							int pos1 = lRegistryCommand.IndexOf("excel.exe", StringComparison.OrdinalIgnoreCase);
							int pos2 = lRegistryCommand.IndexOf(":", StringComparison.OrdinalIgnoreCase);

							if (pos1 >= 0 && pos2 >= 1)
							{
								// Takes from the character before the colon (the drive letter)
								// through the end of "excel.exe", which is 9 characters plus the
								// one before the colon. For "C:\Office\excel.exe /e", pos2 is 1
								// and pos1 is 10, so the length is 10 - 1 + 10 = 19 and the result
								// is "C:\Office\excel.exe".
								lResult = lRegistryCommand.Substring(pos2 - 1, pos1 - pos2 + 10);
								if (!File.Exists(lResult))
									lResult = "";
							}
						}
					}
				}
			}

			// lPath is set only when the override was empty, so the dummy file is removed only in
			// that case.
			if (!string.IsNullOrEmpty(lPath))
			{
				try { File.Delete(lPath); }
				catch { }
			}

			return lResult;
		}

		/// <summary>
		/// Identifies all the XLSTART automatic startup directories that appear to apply in this
		/// system. Logs the directories that are thought to be automatic startup directories
		/// and lists the files in each directory.
		/// Note that this function is concerned only with the directories. Packages installed
		/// in the directories are another matter.
		/// </summary>
		/// <returns>List of paths</returns>
		List<string> IdentifyXLStartDirectories(dynamic p_ExcelPath, string p_VersionString)
		{
			// Any failure returns the directories found so far, never null.
			List<string> lResult = new List<string>();
			string lPath = "";					// General purpose path string
			string lFolder = "";
			string lFileName = "";
			string lCommonPath = "";
			string lApplicationDataPath = "";

			try
			{
				// Determine the three PATHs we're interested in.  
				Utilities.SplitPathAndFile(p_ExcelPath, ref lFolder, ref lFileName);
                // lFolder holds the folder part of the Excel path; with an empty path this becomes
                // "\XLSTART", which the Exists check filters out.
                lCommonPath = lFolder + @"\XLSTART";					// Excel Install\XLSTART

                lPath = lCommonPath;
                if (Directory.Exists(lPath))
                    lResult.Add(lPath);

                //User AppData\Roaming\Microsoft\Excel\XLSTART
                lApplicationDataPath = Utilities.ApplicationDataDirectoryPath;
				if (lApplicationDataPath != "")
					lPath = lApplicationDataPath + @"\Microsoft\Excel\XLSTART";
				else
					lPath = "";
				// An empty path fails Directory.Exists, so a missing AppData path adds nothing.
				if (Directory.Exists(lPath))
					lResult.Add(lPath);

				// Alternative XLSTART path, if set
				lFolder = GetExcelAltStartupPath(p_VersionString);
				if (lFolder != "")
				{
					lPath = lFolder;
					if (Directory.Exists(lPath))
						lResult.Add(lPath);
				}

			}
			catch { }
			return lResult;
		}

		/// <summary>
		/// List files in p_Path
		/// </summary>
		/// <param name="p_Path"></param>
		/// <returns></returns>
		List<string> GetDirectoryFiles(string p_Path)
		{
			List<string> lResult = new List<string>();
			try
			{
				// Only top-level file names are listed, without their folders; an unreadable or
				// missing folder gives an empty list.
				foreach (string lFile in Directory.GetFiles(p_Path))
					lResult.Add(Path.GetFileName(lFile));
			}
			catch { }
			return lResult;
		}

		/// <summary>
		/// Determines the alternate Excel startup directory.
		/// </summary>
		/// <param name="p_VersionString"></param>
		/// <returns>Empty String if not found</returns>
		string GetExcelAltStartupPath(string p_VersionString)
		{
			string lResult = "";
			string lVersionPath = "";
			int lMajorVersion = 0;
			int lMinorVersion = 0;
			int lBuild = 0;
			int lMinorBuild = 0;

			if (p_VersionString != "")
			{
				Utilities.ParseVersionString(p_VersionString, ref lMajorVersion, ref lMinorVersion, ref lBuild, ref lMinorBuild);
				// The registry key uses only major.minor, so "16.0.1234.1000" gives "16.0".
				lVersionPath = lMajorVersion.ToString() + "." + lMinorVersion.ToString();
				lResult = Utilities.ReadRegistryString(RegistryHive.CurrentUser, @"Software\Microsoft\Office\" + lVersionPath + @"\Excel\Options", "AltStartup", "", RegistryView.Registry32);
			}

			return lResult;
		}
	}
}
