using Microsoft.VisualBasic.Logging;
using Microsoft.Win32;
using System;
using System.Linq;
using System.IO;

namespace EvvoVik
{
	class SoftwareInfo
	{
		/// <summary>
		/// Logs the Windows OS Version
		/// </summary>
		internal static void WriteWindowsOSInformationToLog()
		{
			// Write to Log File
			Diagnostics.StartTestingBlock("Windows OS Information");
			Program.g_Log.WriteToLogFile("Windows Version = " + Utilities.WindowsVersion, false);
			Program.g_Log.WriteToLogFile("Windows Build Number = " + Utilities.WindowsBuildNumberStr, false);
			Program.g_Log.WriteToLogFile("Windows Directory = " + Utilities.WindowsDirectory, false);
			Program.g_Log.WriteToLogFile("Windows Temporary Directory = " + Utilities.WindowsTempDirectory, false);
		}

		/// <summary>
		/// Determine whether the dtermine Office Group Policy is in effect
		/// If not, do nothing.
		/// If so, dump other policy settings
		/// There may also be important policies for Windows, but we don't yet know
		/// what they might be.
		/// </summary>
		public static void OfficeGroupPolicies()
		{
			// Nothing is written unless some Office policy key exists for the current user.
			if (!Utilities.RegistryKeyExists(RegistryHive.CurrentUser, @"software\policies\microsoft\office"))
				return;

			Program.g_Log.WriteToLogFile("Group Policy can also specify trusted locations for all Office applications.", true);

			foreach (OfficeMajorVersion lIter in Enum.GetValues(typeof(OfficeMajorVersion)))
			{
				string lVersion = Utilities.OfficeVersionToString(lIter);
				ExportRegistryBlock(RegistryHive.CurrentUser, @"software\policies\microsoft\office\" + lVersion + @"\common\security\trusted locations");
			}
		}

		/// <summary>
		/// Dump some basic security settings for all installed versions of Excel
		/// </summary>
		internal static void OfficeSecuritySettings()
		{
			Program.g_Log.WriteToLogFile("The security settings below should not affect the ability to run our software, but they may affect the " + 
				"ability to use workbooks with macros.", true);

			foreach (OfficeMajorVersion lIter in Enum.GetValues(typeof(OfficeMajorVersion)))
				WriteRegistrySecuritySettings(lIter);
		}

		/// <summary>
		/// Report basic Excel options including defaults, regional settings
		/// </summary>
		internal static void OfficeOptions()
		{
			// Regional Settings (Control Panel)
			ExportRegistryBlock(RegistryHive.CurrentUser, @"Control Panel\International");

			// Excel Options
			foreach (OfficeMajorVersion lIter in Enum.GetValues(typeof(OfficeMajorVersion)))
			{
				string lVersion = Utilities.OfficeVersionToString(lIter);
				ExportRegistryBlock(RegistryHive.CurrentUser, @"Software\Microsoft\Office\" + lVersion + @"\Excel\Options");
			}

			// Excel installed addins
			ExportRegistryBlock(RegistryHive.CurrentUser, @"Software\Microsoft\Office\Excel\Addins");

			ExportRegistryBlock(RegistryHive.LocalMachine, @"Software\Microsoft\Office\Excel\Addins");

			// Items disabled by Excel
			foreach (OfficeMajorVersion lIter in Enum.GetValues(typeof(OfficeMajorVersion)))
			{
				string lVersion = Utilities.OfficeVersionToString(lIter);
				ExportRegistryBlock(RegistryHive.CurrentUser, @"Software\Microsoft\Office\" + lVersion + @"\Excel\Resiliency\DisabledItems");
			}
		}

		/// <summary>
		/// Writes selected values from the Excel security registry
		/// </summary>
		/// <param name="p_Version"></param>
		static void WriteRegistrySecuritySettings(OfficeMajorVersion p_Version)
		{
			string lVersion = Utilities.OfficeVersionToString(p_Version);
			string lPolicyPath = @"software\policies\microsoft\office\" + lVersion + @"\excel\security";
			string lNonPolicyPath = @"software\microsoft\office\" + lVersion + @"\excel\security";

			// The heading is written only if either the policy or the user security key exists for
			// this version.
			if (!Utilities.RegistryKeyExists(RegistryHive.CurrentUser, lNonPolicyPath) &&
				!Utilities.RegistryKeyExists(RegistryHive.CurrentUser, lPolicyPath))
				return;

			Program.g_Log.WriteToLogFile("", false);
			Program.g_Log.WriteToLogFile("Security Settings for Excel " + lVersion, true);

			lPolicyPath = @"software\policies\microsoft\office\" + lVersion + @"\excel\security";
			lNonPolicyPath = @"software\microsoft\office\" + lVersion + @"\excel\security";

			WriteSpecificRegistrySecuritySetting(RegistryHive.CurrentUser, lPolicyPath, "vbawarnings");
			WriteSpecificRegistrySecuritySetting(RegistryHive.CurrentUser, lNonPolicyPath, "vbawarnings");

			WriteSpecificRegistrySecuritySetting(RegistryHive.CurrentUser, lPolicyPath, "disablealladdins");
			WriteSpecificRegistrySecuritySetting(RegistryHive.CurrentUser, lNonPolicyPath, "disablealladdins");

			WriteSpecificRegistrySecuritySetting(RegistryHive.CurrentUser, lPolicyPath, "requireaddinsig");
			WriteSpecificRegistrySecuritySetting(RegistryHive.CurrentUser, lNonPolicyPath, "requireaddinsig");

			ExportRegistryBlock(RegistryHive.CurrentUser, lPolicyPath + @"\trusted locations");
			ExportRegistryBlock(RegistryHive.CurrentUser, lNonPolicyPath + @"\trusted locations");
		}

		/// <summary>
		/// Writes specific value from registry, if it exists.  Not the best way to make the Excel version dynamic (since it should be changing 
		/// the arguments rather than the function.)
		/// </summary>
		/// <param name="p_Hive">Registry hive being examined</param>
		/// <param name="p_Path">Registry path being examined</param>
		/// <param name="p_ValueName">Specific registry entry name to check</param>
		static void WriteSpecificRegistrySecuritySetting(RegistryHive p_Hive, string p_Path, string p_ValueName)
		{
			int lValue = 0;

			// Both the policy and non-policy locations are always logged, even when the value is
			// absent, so the report shows where each setting could come from.
			if (Utilities.RegistryValueExists(p_Hive, p_Path, p_ValueName))
			{
				lValue = Utilities.ReadRegistryLong(p_Hive, p_Path, p_ValueName, 0);
				// The text always says HKEY_CURRENT_USER whatever p_Hive is; every caller shown
				// passes CurrentUser.
				Program.g_Log.WriteToLogFile(@"HKEY_CURRENT_USER\" + p_Path + @"!" + p_ValueName + "=" + lValue.ToString(), false);
			}
			else
				Program.g_Log.WriteToLogFile(@"HKEY_CURRENT_USER\" + p_Path + @"!" + p_ValueName + " does not exist.", false);
		}

		/// <summary>
		/// Dumps some basic Registry entries
		/// Among the problems we are looking for here are entries in the Registry record that particular versions of Excel
		/// has been given a demo license.
		/// </summary>
		public static void GalvatorRegistryEntries()
		{
			ExportRegistryBlock(RegistryHive.LocalMachine, @"Software\Galvator");
			ExportRegistryBlock(RegistryHive.CurrentUser, @"Software\Galvator");
		}

		/// <summary>
		/// Dumps the Galvator folder content
		/// </summary>
		public static void GalvatorDirectoryContents()
		{
			var lPath = Utilities.GalvatorMainDirectory;

			if (!Directory.Exists(lPath))
				return;

			Diagnostics.StartTestingBlock("Contents of " + lPath);

			// A path that cannot be quoted for the command line falls back to managed enumeration.
			if (!IsSafeShellArgument(lPath) || !IsSafeShellArgument(Program.g_Log.LogFilePath))
			{
				ReadDirectoryContents(lPath);
				return;
			}

			try
			{
				// The command output is appended straight into the log file, so no writes to the
				// log may overlap this call.
				Utilities.SynchronizedShell("dir /s /a-d \"" + lPath + "\" >> \"" + Program.g_Log.LogFilePath + "\"");
			}
			catch (Exception ex)
			{
				Program.g_Log.WriteToLogFile("Failed to run CMD command: " + ex.Message, false);

				// Try managed method if failed.
				ReadDirectoryContents(lPath);
			}
		}

		/// <summary>
		/// Exports the requested registry hive to a text file, then reopens it to cat the results into BrireZa.txt
		/// Does nothing if Key not found or lack permissions to read.
		/// </summary>
		/// <param name="p_Hive"></param>
		/// <param name="p_KeyPath"></param>
		internal static void ExportRegistryBlock(RegistryHive p_Hive, string p_KeyPath)
		{
			// A key that cannot be read or does not exist is skipped silently, with no heading
			// written.
			if (!Utilities.PermissionCheck(p_Hive, p_KeyPath))
				return;

			if (!Utilities.RegistryKeyExists(p_Hive, p_KeyPath))
				return;

			using (var registryKey = Utilities.GetRegKey(p_Hive, p_KeyPath))
			{
				if(registryKey == null)
					return;

				// The key's ToString gives the full name with hive, which is the form reg export
				// takes.
				var strKey = registryKey.ToString();
				Diagnostics.StartTestingBlock("Registry entries for " + strKey);

				var tempFile = Utilities.WindowsTempDirectory + @"\GalvatorRegDump.txt";

				// Each value is placed inside double quotes on a command line, so quote or percent
				// characters send it to the managed reader.
				if (!IsSafeShellArgument(strKey) || !IsSafeShellArgument(tempFile) || !IsSafeShellArgument(Program.g_Log.LogFilePath))
				{
					ReadRegistryKey(registryKey, strKey);
					return;
				}

				try
				{
					// Export goes to a temporary file first and is then appended with type, so the
					// log gets the full text in .reg format.
					Utilities.SynchronizedShell("reg export \"" + strKey + "\" \"" + tempFile + "\"");
					Utilities.SynchronizedShell("type \"" + tempFile + "\" >> \"" + Program.g_Log.LogFilePath + "\"");
				}
				catch (Exception ex)
				{
					Program.g_Log.WriteToLogFile("Failed to run CMD command: " + ex.Message, false);

					// Try managed method if failed.
					ReadRegistryKey(registryKey, strKey);
				}
				finally
				{
					// The temporary dump is removed whether the export worked or not, so a stale
					// dump is never appended next time.
					if (File.Exists(tempFile))
						File.Delete(tempFile);
				}
			}
		}

		/// <summary>
		/// True when the text can be placed inside a quoted command line argument
		/// </summary>
		/// <param name="p_Text"></param>
		/// <returns></returns>
		static bool IsSafeShellArgument(string p_Text)
		{
			// Empty or null text is rejected too, so an unset log path never reaches the command
			// line.
			return !string.IsNullOrEmpty(p_Text) && p_Text.IndexOf('"') < 0 && p_Text.IndexOf('%') < 0;
		}

		/// <summary>
		/// Dumps directory contents
		/// </summary>
		/// <param name="path"></param>
		static void ReadDirectoryContents(string path)
		{
			try
			{
				foreach (string filePath in Directory.EnumerateFiles(path, "*", SearchOption.AllDirectories))
				{
					Program.g_Log.WriteToLogFile(filePath, false);
				}
			}
			catch (Exception ex)
			{
				Program.g_Log.WriteToLogFile("Failed to enumerate directory contents: " + ex.Message, false);
			}
		}

		/// <summary>
		/// Recursively dumps the content of a registry key/subtree to the log file.
		/// </summary>
		/// <param name="regKey"></param>
		/// <param name="regPath"></param>
		static void ReadRegistryKey(RegistryKey regKey, string regPath)
		{
			try
			{
				// Output the current key path
				Program.g_Log.WriteToLogFile($"[{regPath}]", false);

				// Output values
				foreach (string valueName in regKey.GetValueNames())
				{
					var value = regKey.GetValue(valueName);
					var valueKind = regKey.GetValueKind(valueName);
					// The unnamed default value is shown as @, matching .reg file notation.
					var valueNameStr = string.IsNullOrEmpty(valueName) ? "@" : $"\"{valueName}\"";
					Program.g_Log.WriteToLogFile($"{valueNameStr}={FormatRegistryValue(value, valueKind)}", false);
				}

				// Recursively process subkeys
				foreach (string subKeyName in regKey.GetSubKeyNames())
				{
					using (var subKey = regKey.OpenSubKey(subKeyName))
					{
						// A subkey that cannot be opened is skipped rather than ending the walk.
						if (subKey == null) continue;
						Program.g_Log.WriteToLogFile("", false);
						ReadRegistryKey(subKey, regPath + @"\" + subKeyName);
					}
				}
			}
			catch (Exception ex)
			{
				Program.g_Log.WriteToLogFile("Failed to read registry key: " + ex.Message, false);
			}
		}

		/// <summary>
		/// Formats registry value based on its type
		/// </summary>
		/// <param name="value"></param>
		/// <param name="valueKind"></param>
		/// <returns></returns>
		static string FormatRegistryValue(object value, RegistryValueKind valueKind)
		{
			if (value == null)
				return "\"\"";

			switch (valueKind)
			{
				case RegistryValueKind.String:
				case RegistryValueKind.ExpandString:
					return $"\"{value}\"";

				case RegistryValueKind.MultiString:
					// Multi-string entries are each quoted and joined with semicolons, e.g. a;b
					// becomes "a";"b".
					return $"\"{string.Join("\";\"", (string[])value)}\"";

				case RegistryValueKind.Binary:
					// Bytes appear as space-separated hex pairs, e.g. 01 0A FF.
					return BitConverter.ToString((byte[])value).Replace("-", " ");

				default:
					return value.ToString();
			}
		}
	} // end of SoftwareInfo
}
