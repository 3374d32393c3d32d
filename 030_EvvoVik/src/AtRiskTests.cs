using Microsoft.Win32;

namespace EvvoVik
{
	static class AtRiskTests
	{
		// Various version specific paths
		const string ROOT_REGISTRY_PATH = @"Software\Galvator\@RISK for Excel\8.0";  // In the case of both 32 bits Excel AND 32 bits @RISK

		public static void RunAtRiskTest()
		{
			// Read from the 32-bit registry view; an empty path is still logged.
			string lPath = Utilities.ReadRegistryString(RegistryHive.LocalMachine, ROOT_REGISTRY_PATH, "Program Directory", "", RegistryView.Registry32);

			Diagnostics.StartTestingBlock("@RISK 8.x Tests");
			Program.g_Log.WriteToLogFile("Directory = " + lPath);
		}
	}
}
