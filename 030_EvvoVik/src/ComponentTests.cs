using System;
using System.IO;
using System.Threading;

namespace EvvoVik
{
	static class ComponentTests
	{
		/// Test 1 and 2 are for the Galvator version of Exel
		public static void RunDTSSystemTests()
		{
			Diagnostics.StartTestingBlock("DTS 8.x System Tests");

			// Test 1 (this one makes sure that there is a PALUTILITY8.DLL for Excel) PalUtility8.dll is a utility library found in GalvatorProgramFilesDirectory\DTSystem8
			if (ComponentTest_PalUtility8())
			{
				// Test 2 (this one makes sure that there is a PGRGRAPH8.EXE for Excel) PGrGraph8.exe is a graphing engine (GraphImp?) found in GalvatorProgramFilesDirectory\DTSystem8
				ComponentTest_GraphingEngine8();
			}
			else
			{
				Program.g_Log.WriteToLogFile("GraphingEngine8: Test not run because PalUtility8 test failed.", false);
			}

			// Test 3, make sure the following files exist: GalvatorProgramFilesDirectory\SYSTEM
			// a. GALVATOR.DT.GRAPHING8.TLB
			// b. GALVATOR.DT.LICENSING8.TLB
			// c. GALVATOR.DT.NEURALNETS8.TLB
			// d. GALVATOR.DT.CORE8.TLB
			ComponentTest_TLBFilesRegistered();
		}

		/// <summary>
		/// Tests creation of 
		///         "PalUtility8.PalUtil" object,
		///         GalvatorSystemDirectory\PalUtility8.dll
		/// </summary>
		/// <returns>false if failed</returns>
		static private bool ComponentTest_PalUtility8()
		{
			string lResult = "";

			try
			{
				string lPath = Utilities.GalvatorSystemDirectory + @"\PalUtility8.dll";

				// Test for File existence
				if (!File.Exists(lPath))
				{
					lResult = "File " + lPath + " not found";
					return false; // **** EARLY RETURN ****
				}

				// Test Obect Creation
				dynamic lUtility = Utilities.CreateObject(@"PalUtility8.PalUtil");
				if (lUtility == null)
				{
					lResult = "Unable to create root PalUtility8.PalUtil object";
					return false; // **** EARLY RETURN ****
				}

				// else all good
				lResult = "Passed";
				return true; // **** EARLY RETURN ****
			}
			catch (Exception ex)
			{
				lResult = lResult + " (" + ex.Message + ")";
				return false;
			}
			finally
			{
				// Only a non-empty result is logged, which every path here sets before returning.
				if (lResult != "")
					Program.g_Log.WriteToLogFile("PalUtility8: " + lResult, false);
			}
		}

		//====================================================================================================
		// Tests creation of GraphingEngine object (PGrGraph8.exe)
		// return false on error
		//====================================================================================================
		static private bool ComponentTest_GraphingEngine8()
		{
			string lResult = "";
			Mutex graphInitMutex = null;
			var lockName = "GalvatorSurvivalMutex_GraphingEngineVersion8";

			try
			{
				// Prevent multiple graph engines from being started at the same time - sometimes this causes a crash, no idea why. Some of 
				// this multiple launch is probably the fault of PD8 forcing graph init each time it is opened or shows its window.".
				graphInitMutex = Utilities.MutexCreateAndTakeOwnership(lockName);
				if(graphInitMutex == null)
				{
					lResult = "Unable to create graph mutex.";
					return false;
				}

				// Test Obect Creation
				dynamic lGraph = Utilities.CreateObject(@"PalGraph8Server.PGrGraph");
				if (lGraph == null)
				{
					lResult = "Unable to create PalGraph8Server.PGrGraph object";
					return false; // **** EARLY RETURN ****
				}

				// Attempt to Initialize GrEngine Graph
				try { lGraph.Initialize(0); }
				catch (Exception ex)
				{
					// Initialization failed
					Program.g_Log.Failure("Unable to initialize test graph : " + ex.Message);
					return false; // **** EARLY RETURN ****
				}

				// else all good
				lResult = "Passed";
				return true; // **** EARLY RETURN ****
			}
			catch (Exception ex)
			{
				lResult = lResult + " (" + ex.Message + ")";
				return false;
			}
			finally
			{
				// The mutex is released only if it was obtained.
				if (graphInitMutex != null)
					Utilities.MutexRelease(lockName);

				graphInitMutex = null;
				if (lResult != "")
					Program.g_Log.WriteToLogFile("GraphingEngine8: " + lResult, false);
			}
		}


		/// <summary>
		/// Makes sure that Galvator.DT.*.TLB exists and have been registered
		/// </summary>
		/// <returns></returns>
		static private bool ComponentTest_TLBFilesRegistered()
		{
			// All four files are checked and logged even after one is missing.
			bool lResult = true;

			if (!ComponentTest_FileExistence("Galvator.DT.Graphing8.tlb"))
				lResult = false;

			if (!ComponentTest_FileExistence("Galvator.DT.Licensing8.tlb"))
				lResult = false;

			if (!ComponentTest_FileExistence("Galvator.DT.NeuralNets8.tlb"))
				lResult = false;

			if (!ComponentTest_FileExistence("Galvator.DT.Core8.tlb"))
				lResult = false;

			return lResult;
		}


		/// <summary>
		/// Tests for p_FileName in Utilities.GalvatorSystemDirectory
		/// </summary>
		/// <param name="p_FileName"></param>
		/// <returns></returns>
		static private bool ComponentTest_FileExistence(string p_FileName)
		{
			string lResult = "";
			try
			{
				string lPath = Utilities.GalvatorSystemDirectory + @"\" + p_FileName;
				if (!File.Exists(lPath))
				{
					lResult = "File " + lPath + " not found";
					return false; // **** EARLY RETURN ****
				}

				lResult = "Passed";
				return true; // **** EARLY RETURN ****
			}
			catch (Exception ex)
			{
				lResult = lResult + " (" + ex.Message + ")";
				return false;
			}
			finally
			{
				if (lResult != "")
					Program.g_Log.WriteToLogFile(p_FileName + ": " + lResult, false);
			}
		}

	}// END OF CLASS
}
