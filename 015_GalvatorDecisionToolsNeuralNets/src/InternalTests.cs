/*
 * Round-trip checks for the library's MStructure persistence. MStructureTests builds each data
 * type with values that differ from its defaults and turns it into an MStructure under a chosen
 * ID. It passes that through WriteToFileAndRead, rebuilds the object from the structure read back,
 * and compares the two with IsEqual under Trace.Assert, which only acts when TRACE is defined.
 * Later checks reuse objects already checked, so IndependentVariables and TrainingInput are tested
 * with members whose own round trip has already run. FileInfoSerializtionTest writes a FileHeader
 * with BinaryFormatter to a file in the current directory and reads it back.
 */
namespace Galvator.DecisionTools.NeuralNets.Types
{
	using System;
	using System.Diagnostics;
	using System.IO;
	using System.Runtime.Serialization.Formatters;
	using System.Runtime.Serialization.Formatters.Binary;

	/// <summary>
	/// This class runs unit tests for all the classes when Trace is turned on.
	/// To turn Trace on, the project settings have to be set to
	/// 
	/// Build -> compiler -> Advanced -> Define TRACE constant
	/// 
	/// (Settings exist for Debug and for Release configurations.)
	/// </summary>
	[System.Runtime.InteropServices.ComVisible (false)]
	internal class InternalTests
	{
		// All unit tests
		public static void MStructureTests ()
		{
			// VariableCategory
			VariableCategory vc1 = new VariableCategory ("ala");
			// The MStructure constructor overload rebuilds the object, and the ID given to
			// GetMStructure is what WriteToFileAndRead uses to find the structure again after
			// loading.
			VariableCategory vc2 = new VariableCategory (
				InternalTests.WriteToFileAndRead (vc1.GetMStructure (234)));
			System.Diagnostics.Trace.Assert (vc1.IsEqual (vc2));


			// VariableCategories
			VariableCategories vCs1 = new VariableCategories ();
			vCs1.Add ("c1");
			vCs1.Add ("c2");
			VariableCategories vCs2 = new VariableCategories (
				InternalTests.WriteToFileAndRead (vCs1.GetMStructure (237)));
			System.Diagnostics.Trace.Assert (vCs1.IsEqual (vCs2));
			// An empty collection is round-tripped as well, so the zero-member case of
			// VariableCategories is covered alongside the two-member one.
			VariableCategories vCs3 = new VariableCategories ();
			VariableCategories vCs4 = new VariableCategories (
				InternalTests.WriteToFileAndRead (vCs3.GetMStructure (239)));
			System.Diagnostics.Trace.Assert (vCs3.IsEqual (vCs4));

			// NumericVariableStatistics
			NumericVariableStatistics nVstats1 = new NumericVariableStatistics ();
			// The internal fields are set directly to four different values, so no two fields can
			// match each other by chance.
			nVstats1._minimum = 1.1;
			nVstats1._maximum = 2.2;
			nVstats1._mean = 3.3;
			nVstats1._standardDeviation = 4.4;
			NumericVariableStatistics nVstats2 = new NumericVariableStatistics (
				InternalTests.WriteToFileAndRead (nVstats1.GetMStructure (89)));
			System.Diagnostics.Trace.Assert (nVstats1.IsEqual (nVstats2));

			// NumericVariable
			NumericVariable nV1 = new NumericVariable ("myNV");
			nV1.DataIndexStart = 3;
			nV1.DataIndexStop = 5;
			// Negating the current value gives a non-default setting whatever the default is, so
			// the flag has to survive the round trip rather than simply be re-created.
			nV1.OverrideFalseStandardizationSetting = ! nV1.OverrideFalseStandardizationSetting;
			nV1.StandardizationMean = 1.1;
			nV1.StandardizationStdDeviation = 2.2;
			// The statistics object checked above is attached, so the NumericVariable is compared
			// with set statistics rather than default ones.
			nV1._trainingStatistics = nVstats1;
			NumericVariable nV2 = new NumericVariable (
				InternalTests.WriteToFileAndRead (nV1.GetMStructure (455)));
			System.Diagnostics.Trace.Assert (nV1.IsEqual (nV2));

			// NumericVariables
			NumericVariables nVs1 = new NumericVariables ();
			// One member is the already-checked nV1, and the other is added by name and then
			// reached through the name indexer, giving two members with different contents.
			nVs1.AddExisting (nV1);
			nVs1.Add ("blah");
			nVs1 ["blah"].StandardizationMean = 3.45;
			NumericVariables nVs2 = new NumericVariables (
				InternalTests.WriteToFileAndRead (nVs1.GetMStructure (4544)));
			System.Diagnostics.Trace.Assert (nVs1.IsEqual (nVs2));

			// CategoryVariable
			CategoryVariable cv1 = new CategoryVariable ("mycv");
			cv1.ValidCategories.Add ("thecat");
			cv1.ValidCategories.Add ("thecat2");
			CategoryVariable cv2 = new CategoryVariable (
				InternalTests.WriteToFileAndRead (cv1.GetMStructure (425)));
			System.Diagnostics.Trace.Assert (cv1.IsEqual (cv2));

			// CategoryVariables
			CategoryVariables cVs1 = new CategoryVariables ();
			cVs1.AddExisting (cv1);
			cVs1.Add ("blah");
			CategoryVariables cVs2 = new CategoryVariables (
				InternalTests.WriteToFileAndRead (cVs1.GetMStructure (4534)));
			System.Diagnostics.Trace.Assert (cVs1.IsEqual (cVs2));

			// TagVariable
			TagVariable tv1 = new TagVariable ("tv");
			tv1.TagTraining = "t1";
			tv1.TagTesting = "t2";
			tv1.TagPrediction = "t3";
			TagVariable tv2 = new TagVariable (
				InternalTests.WriteToFileAndRead (tv1.GetMStructure (4234)));
			System.Diagnostics.Trace.Assert (tv1.IsEqual (tv2));

			// TrainingStoppingConditions
			TrainingStoppingConditions tsc1 = new TrainingStoppingConditions ();
			// Negated for the same reason as the standardization flag above;
			// StopOnErrorChangeAfterMinutes is false while its number and percent are still set,
			// so the test also covers values held while their switch is off.
			tsc1.DoNotAutoStopBeforeNetUsable = ! tsc1.DoNotAutoStopBeforeNetUsable;
			tsc1.StopAfterHours = true;
			tsc1.StopAfterHoursNumber = 1.1;
			tsc1.StopAfterTrials = true;
			tsc1.StopAfterTrialsNumber = 4.0;
			tsc1.StopOnErrorChangeAfterMinutes = false;
			tsc1.StopOnErrorChangeAfterMinutesNumber = 2.2;
			tsc1.StopOnErrorChangeAfterMinutesPercent = 3.3;
			tsc1.StopOnErrorChangeAfterTrials = true;
			tsc1.StopOnErrorChangeAfterTrialsNumber = 7;
			tsc1.StopOnErrorChangeAfterTrialsPercent = 5.5;
			TrainingStoppingConditions tsc2 = new TrainingStoppingConditions (
				InternalTests.WriteToFileAndRead (tsc1.GetMStructure (4234)));
			System.Diagnostics.Trace.Assert (tsc1.IsEqual (tsc2));

			// IndpendentVariables
			IndependentVariables iv1 = new IndependentVariables ();
			// Reuses the collections and tag variable checked above as the three members that
			// IndependentVariables holds.
			iv1.CategoryVariables = cVs1;
			iv1.NumericVariables = nVs1;
			iv1.TagVariable = tv1;
			IndependentVariables iv2 = new IndependentVariables (
				InternalTests.WriteToFileAndRead (iv1.GetMStructure (3234)));
			System.Diagnostics.Trace.Assert (iv1.IsEqual (iv2));

			// TrainingInput - for numeric prediction
			TrainingInput ti1 = new TrainingInput (TypeOfVariable.NumericVariable);
			ti1.IndependentVariables = iv1;
			ti1.DependentVariable = nV1;
			ti1.StoppingConditions = tsc1;
			ti1.TrainingDialogShow = ! ti1.TrainingDialogShow;
			ti1.StandardizeNumericVariables = ! ti1.StandardizeNumericVariables;
			TrainingInput ti2 = new TrainingInput (
				InternalTests.WriteToFileAndRead (ti1.GetMStructure (3294)));
			System.Diagnostics.Trace.Assert (ti1.IsEqual (ti2));

			// TrainingInput - for category prediction
			TrainingInput ti3 = new TrainingInput (TypeOfVariable.CategoryVariable);
			ti3.IndependentVariables = iv1;
			ti3.DependentVariable = cv1;
			ti3.StoppingConditions = tsc1;
			ti3.TrainingDialogShow = ! ti3.TrainingDialogShow;
			ti3.StandardizeNumericVariables = ! ti3.StandardizeNumericVariables;
			// ti2 is reused to hold the category round trip, since the numeric comparison has
			// already run.
			ti2 = new TrainingInput (
				InternalTests.WriteToFileAndRead (ti3.GetMStructure (3293)));
			System.Diagnostics.Trace.Assert (ti3.IsEqual (ti2));

		}

		// Writes a structure to a memory stream and reads it back
		private static MStructure WriteToStreamAndRead (MStructure theStructure)
		{
			// Write to stream and read
			System.IO.MemoryStream stream = new System.IO.MemoryStream ();
			BinaryWriter binaryWriter = new BinaryWriter (stream);
			theStructure.WriteToStream (binaryWriter);
			stream.Position = 1;	// skips the root structure in the MStructures object
			MStructure structureFromMemory = MStructure.ReadFromStream (new BinaryReader (stream));
			stream.Close ();
			return structureFromMemory;
		}

		// Used by "MStructureTests" unit test to check MStructure serialization services
		// through a temporary file.
		private static MStructure WriteToFileAndRead (MStructure theStructure)
		{
			// Write a structure out to file and then read it back for testing
			int toGetID = theStructure.MStructureID;
			// The structure under test sits between two others with IDs 123 and 23, so reading it
			// back relies on lookup by ID rather than on position; the IDs used by the tests above
			// avoid those two.
			MStructures mStructures = new MStructures ();
			mStructures.AddExisting (new MStructure (123));
			mStructures.AddExisting (theStructure);
			mStructures.AddExisting (new MStructure (23));
			// Every call builds the same path from the TEMP environment variable, then saves to it
			// and loads from it in turn.
			string tempName = System.Environment.GetEnvironmentVariable("TEMP") +
				"\\MStructures";
			mStructures.SaveToFile (tempName, 84927);
			int fileID = 0;
			MStructures readMStructures =  MStructures.LoadFromFile (
				tempName, -1, ref fileID);
			// Indexing the loaded collection by the ID of the structure passed in picks the tested
			// structure out of the three that were saved.
			return (MStructure)readMStructures._mStructures[toGetID];
		}

		/// <summary>
		/// Tests the ErrorChangeTracker class
		/// </summary>
		public static void ErrorChangeTrackerTest ()
		{
			ErrorChangeTracker tracker1 = new ErrorChangeTracker (1, 10.0);
			ErrorChangeTracker tracker2 = new ErrorChangeTracker (1, 10.0);
			ErrorChangeTracker tracker3 = new ErrorChangeTracker (1, 10.0);
			ErrorChangeTracker tracker4 = new ErrorChangeTracker (1, 10.0);
			ErrorChangeTracker tracker5 = new ErrorChangeTracker (1, 10.0);
			ErrorChangeTracker tracker6 = new ErrorChangeTracker (2, 10.0);
			ErrorChangeTracker tracker7 = new ErrorChangeTracker (2, 10.0);
		}

		/// <summary>
		/// Tests binary serialization of the FileHeader class through a file
		/// </summary>
		public static void FileInfoSerializtionTest ()
		{
			BinaryFormatter converter = new BinaryFormatter ();
			FileInfo fileInfo = new FileInfo ("FileHeaderSerializationTests");
			// FileMode.Create replaces any earlier file of that name, and the stream is closed
			// before it is reopened for reading, because FileShare.None refuses a second open
			// while the first handle is held.
			FileStream theStream = fileInfo.Open (FileMode.Create, FileAccess.Write, FileShare.None);
			FileHeader fileHeader = new FileHeader (new Version (1, 2, 3, 4), new Version (5, 6, 7, 8), 9999);
			converter.Serialize (theStream, fileHeader);
			theStream.Close ();
			theStream = fileInfo.Open (FileMode.Open, FileAccess.Read, FileShare.None);
			FileHeader readFileHeader = (FileHeader) converter.Deserialize (theStream);
			theStream.Close ();
		}
	}
}
