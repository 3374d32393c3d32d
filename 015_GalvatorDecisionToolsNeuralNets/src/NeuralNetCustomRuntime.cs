/*
 * Gives the host process static entry points for starting and stopping the library and for
 * checking licenses out and in. Start-up raises GlobalItems._initializedForPCR before
 * LibraryInitialize(true) and lowers it again if that call throws. Every license overload funnels
 * into the one that takes a session ID, passed through Utilities.UserSessionID. That overload
 * returns the count of licenses in use reported by RskLib.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
	[ComVisible(false)] 
	public static class NeuralNetCustomRuntime
	{
		public static void PCRLibraryInitialize()
		{
			// The flag is raised before initialization so it is already set while
			// LibraryInitialize runs.
			GlobalItems._initializedForPCR = true;
			try
			{
				GlobalItems.LibraryInitialize(true);
			}
			catch
			{
				// A failed start must not leave the permission check open (NeuralGate passes PCR callers).
				GlobalItems._initializedForPCR = false;
				throw;
			}
		}

		public static void PCRLibraryDispose()
		{
			GlobalItems.LibraryDispose();
		}

		public static void LicenseCheckOut(String customUserSessionID, out int licensesInUse)
		{
			try
			{
				licensesInUse = RskLib.PCR7_AllocLicenseWrapper(Utilities.UserSessionID(customUserSessionID));
			}
			catch (Exception anException)
			{
				throw anException;
			}
		}

		public static void LicenseCheckOut(out int licensesInUse)
		{
			// A null session ID is handed to Utilities.UserSessionID, which derives the ID passed
			// on.
			LicenseCheckOut(null, out licensesInUse);
		}

		public static void LicenseCheckOut()
		{
			int dummyLicensesInUse;
			LicenseCheckOut(null, out dummyLicensesInUse);
		}

		public static void LicenseCheckIn(String customUserSessionID, out int licensesInUse)
		{
			try
			{
				licensesInUse = RskLib.PCR7_FreeLicenseWrapper(Utilities.UserSessionID(customUserSessionID));
			}
			catch (Exception anException)
			{
				throw anException;
			}
		}

		public static void LicenseCheckIn(out int licensesInUse)
		{
			LicenseCheckIn(null, out licensesInUse);
		}

		public static void LicenseCheckIn()
		{
			int dummyLicensesInUse;
			LicenseCheckIn(null, out dummyLicensesInUse);
		}
	}
}
