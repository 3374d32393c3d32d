/*
 * Runs development round-trip checks on the model objects and their storage format. Most checks
 * build an object with non-default values, turn it into an MStructure, pass it through
 * WriteToFileAndRead, rebuild it from the structure it reads back, and assert with Trace.Assert
 * that both are equal. The later checks nest objects built in earlier ones, so they also cover
 * child structures. The remaining tests only construct ErrorChangeTracker objects or round-trip a
 * FileHeader through BinaryFormatter, and assert nothing.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Runtime.Serialization.Formatters.Binary ;

namespace Galvator.DecisionTools.NeuralNets
{
  /// <summary>
  /// This class is used to run tests on NeuralNet assembly
  /// internal structures.  Intended for development use.
  /// </summary>
  [ComVisible(false)]
  internal class InternalTests
  {
        /// <summary>
        /// Blocks run in order because later ones reuse earlier objects: nts goes into nv, nv into
        /// nvs and ti, cv into cvs and ti, and cvs, nvs and tv into ivs. Trace.Assert reports a
        /// failure without throwing, so the steps after a failed check still run.
        /// </summary>
        public static void MStructureTests()
        {

            VariableCategory vc = new VariableCategory("ala");
            MStructure ms = vc.GetMStructure(234);
            ms = WriteToFileAndRead(ms);
            VariableCategory vc2 = new VariableCategory(ms);
            System.Diagnostics.Trace.Assert(vc.IsEqual(vc2));


            VariableCategories vcs = new VariableCategories();
            vcs.Add("c1");
            vcs.Add("c2");
            ms = vcs.GetMStructure(237);
            ms = WriteToFileAndRead(ms);
            VariableCategories vcs2 = new VariableCategories(ms);
            System.Diagnostics.Trace.Assert(vcs.IsEqual(vcs2));
            // An empty collection is round-tripped as well, to check that zero categories survive
            // writing and reading.
            vcs = new VariableCategories();
            ms = vcs.GetMStructure(239);
            ms = WriteToFileAndRead(ms);
            vcs2 = new VariableCategories(ms);
            System.Diagnostics.Trace.Assert(vcs.IsEqual(vcs2));

            NumericVariableStatistics nts = new NumericVariableStatistics();
            nts._minimum = 1.1;
            nts._maximum = 2.2;
            nts._mean = 3.3;
            nts._standardDeviation = 4.4;
            ms = nts.GetMStructure(89);
            ms = WriteToFileAndRead(ms);
            NumericVariableStatistics nts2 = new NumericVariableStatistics(ms);
            System.Diagnostics.Trace.Assert(nts.IsEqual(nts2));

            NumericVariable nv = new NumericVariable("myNV");
            nv.DataIndexStart = 3;
            nv.DataIndexStop = 5;
            // The flag is flipped rather than set, so it differs from its default whatever that
            // default is, and the round trip shows it was stored.
            nv.OverrideFalseStandardizationSetting =
              !nv.OverrideFalseStandardizationSetting;
            nv.StandardizationMean = 1.1;
            nv.StandardizationStdDeviation = 2.2;
            // The statistics object from the previous block is assigned, so the variable's
            // structure must carry it as nested data.
            nv._trainingStatistics = nts;
            ms = nv.GetMStructure(455);
            ms = WriteToFileAndRead(ms);
            NumericVariable nv2 = new NumericVariable(ms);
            System.Diagnostics.Trace.Assert(nv.IsEqual(nv2));

            NumericVariables nvs = new NumericVariables();
            nvs.AddExisting(nv);
            nvs.Add("blah");
            // The new entry is looked up by its name and given a value, so the collection holds
            // two variables that differ.
            nvs["blah"].StandardizationMean = 3.45;
            ms = nvs.GetMStructure(4544);
            ms = WriteToFileAndRead(ms);
            NumericVariables nvs2 = new NumericVariables(ms);
            System.Diagnostics.Trace.Assert(nvs.IsEqual(nvs2));

            CategoryVariable cv = new CategoryVariable("mycv");
            cv.ValidCategories.Add("thecat");
            cv.ValidCategories.Add("thecat2");
            ms = cv.GetMStructure(425);
            ms = WriteToFileAndRead(ms);
            CategoryVariable cv2 = new CategoryVariable(ms);
            System.Diagnostics.Trace.Assert(cv.IsEqual(cv2));

            CategoryVariables cvs = new CategoryVariables();
            cvs.AddExisting(cv);
            cvs.Add("blah");
            ms = cvs.GetMStructure(4534);
            ms = WriteToFileAndRead(ms);
            CategoryVariables cvs2 = new CategoryVariables(ms);
            System.Diagnostics.Trace.Assert(cvs.IsEqual(cvs2));

            TagVariable tv = new TagVariable("tv");
            tv.TagTraining = "t1";
            tv.TagTesting = "t2";
            tv.TagPrediction = "t3";
            ms = tv.GetMStructure(4234);
            ms = WriteToFileAndRead(ms);
            TagVariable tv2 = new TagVariable(ms);
            System.Diagnostics.Trace.Assert(tv.IsEqual(tv2));

            TrainingStoppingConditions tsc = new TrainingStoppingConditions();
            // Flipped from its default for the same reason as the flags above. The other settings
            // mix true and false with distinct numbers, so a swapped field would fail the equality
            // check.
            tsc.DoNotAutoStopBeforeNetUsable = !tsc.DoNotAutoStopBeforeNetUsable;
            tsc.StopAfterHours = true;
            tsc.StopAfterHoursNumber = 1.1;
            tsc.StopAfterTrials = true;
            tsc.StopAfterTrialsNumber = 4.0;
            tsc.StopOnErrorChangeAfterMinutes = false;
            tsc.StopOnErrorChangeAfterMinutesNumber = 2.2;
            tsc.StopOnErrorChangeAfterMinutesPercent = 3.3;
            tsc.StopOnErrorChangeAfterTrials = true;
            tsc.StopOnErrorChangeAfterTrialsNumber = 7;
            tsc.StopOnErrorChangeAfterTrialsPercent = 5.5;
            ms = tsc.GetMStructure(4234);
            ms = WriteToFileAndRead(ms);
            TrainingStoppingConditions tsc2 = new TrainingStoppingConditions(ms);
            System.Diagnostics.Trace.Assert(tsc.IsEqual(tsc2));

            IndependentVariables ivs = new IndependentVariables();
            ivs.CategoryVariables = cvs;
            ivs.NumericVariables = nvs;
            ivs.TagVariable = tv;
            ms = ivs.GetMStructure(3234);
            ms = WriteToFileAndRead(ms);
            IndependentVariables ivs2 = new IndependentVariables(ms);
            System.Diagnostics.Trace.Assert(ivs.IsEqual(ivs2));

            // The training input is tested twice, once with a numeric dependent variable and once
            // with a category dependent variable. The variable type passed here has to match the
            // kind of variable assigned to DependentVariable.
            TrainingInput ti = new TrainingInput(TypeOfVariable.NumericVariable);
            ti.IndependentVariables = ivs;
            ti.DependentVariable = nv;
            ti.StoppingConditions = tsc;
            ti.TrainingDialogShow = !ti.TrainingDialogShow;
            ti.StandardizeNumericVariables = !ti.StandardizeNumericVariables;
            ms = ti.GetMStructure(3294);
            ms = WriteToFileAndRead(ms);
            TrainingInput ti2 = new TrainingInput(ms);
            System.Diagnostics.Trace.Assert(ti.IsEqual(ti2));

            ti = new TrainingInput(TypeOfVariable.CategoryVariable);
            ti.IndependentVariables = ivs;
            ti.DependentVariable = cv;
            ti.StoppingConditions = tsc;
            ti.TrainingDialogShow = !ti.TrainingDialogShow;
            ti.StandardizeNumericVariables = !ti.StandardizeNumericVariables;
            ms = ti.GetMStructure(3293);
            ms = WriteToFileAndRead(ms);
            ti2 = new TrainingInput(ms);
            System.Diagnostics.Trace.Assert(ti.IsEqual(ti2));

        }

        /// <summary>
        /// Setting Position to 1 skips the begin-code byte written first, because ReadFromStream
        /// expects that byte to be consumed already. It starts reading at the structure ID.
        /// </summary>
        private static MStructure WriteToStreamAndRead(MStructure theStructure)
        {

            MStructure retVal = null;

            MemoryStream ms = new MemoryStream();
            BinaryWriter bw = new BinaryWriter(ms);
            theStructure.WriteToStream(bw);

            ms.Position = 1;
            BinaryReader br = new BinaryReader(ms);
            retVal = MStructure.ReadFromStream(br);

            ms.Close();
            return retVal;

        }

        /// <summary>
        /// The structure is saved between two neighbours with IDs 123 and 23, so the file holds
        /// three structures in a row. The lookup by ID then has to find the middle one, which
        /// checks that each structure stops at its own end code. Because the keys are unique, a
        /// structure whose ID is 123 or 23 would make AddExisting throw.
        /// </summary>
        private static MStructure WriteToFileAndRead(MStructure theStructure)
        {

            MStructure retVal = null;

            int id = theStructure.MStructureID;
            MStructures testStructures = new MStructures();
            testStructures.AddExisting(new MStructure(123));
            testStructures.AddExisting(theStructure);
            testStructures.AddExisting(new MStructure(23));
            // The same fixed file under TEMP is overwritten by every call.
            string fileName = System.Environment.GetEnvironmentVariable("TEMP")
              + "\\MStructures";

            testStructures.SaveToFile(fileName, 84927);
            int retrievedInt = 0;
            // Passing -1 sets no limit on the load, because only a positive maximum stops the
            // loop. The returned contents ID is read but not checked.
            testStructures = MStructures.LoadFromFile(fileName,-1,ref retrievedInt );
            
            retVal = (MStructure)testStructures._mStructures[id];

            return retVal;

        }


      #region ErrorChangeTracker tests
      /// <summary>
      /// Only constructs trackers with the arguments (1, 10.0) and (2, 10.0) and checks no results.
      /// It can fail only if the constructor throws.
      /// </summary>
      public static void ErrorChangeTrackerTest()
    {

      ErrorChangeTracker t =
        new ErrorChangeTracker( 1, 10.0 );

      t  =
        new ErrorChangeTracker( 1, 10.0 );

      t  =
        new ErrorChangeTracker( 1, 10.0 );

      t  =
        new ErrorChangeTracker( 1, 10.0 );

      t  =
        new ErrorChangeTracker( 1, 10.0 );

      t  =
        new ErrorChangeTracker( 2, 10.0 );

      t  =
        new ErrorChangeTracker( 2, 10.0 );

    }
    #endregion

      /// <summary>
      /// Writes a FileHeader with BinaryFormatter to a file in the current directory, then reads it
      /// back. Nothing is compared, so the test fails only if serializing, deserializing or the
      /// cast throws.
      /// </summary>
      public static void FileInfoSerializtionTest()
      {

        BinaryFormatter bf = new BinaryFormatter();
        System.IO.FileInfo fi = new System.IO.FileInfo("FileHeaderSerializationTests");
        System.IO.FileStream fs =
          fi.Open(System.IO.FileMode.Create,
          System.IO.FileAccess.Write,
          System.IO.FileShare.None);

        FileHeader h =
          new FileHeader( new System.Version( 1, 2, 3, 4 ), new System.Version( 5, 6, 7, 8 ), 9999 );
        bf.Serialize( fs, h );
        fs.Close();

        fs = fi.Open(System.IO.FileMode.Open,
          System.IO.FileAccess.Read,
          System.IO.FileShare.None);

        FileHeader fh = (FileHeader)bf.Deserialize(
          fs );

        fs.Close();
      }


  }
}
