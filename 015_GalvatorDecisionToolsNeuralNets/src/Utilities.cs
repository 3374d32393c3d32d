/*
 * Gathers shared helpers for the neural net library: mapping net types to names and traits,
 * working out the library versions written into and required by saved files, and saving, checking
 * and loading nets or their information in two file layouts. The older layout writes an Int32
 * identifier, then a BinaryFormatter header and information object, then the engine's raw bytes.
 * The newer layout saves a header, the information and the engine bytes as keyed MStructure
 * records through MStructures. Both layouts pass the engine through a temporary file under TEMP,
 * using ExecuteCommand called by reflection with SAVE NETWORK or RESTORE NETWORK. Byte converters,
 * registry, session and reflection lookups complete the set.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters;
using System.Runtime.Serialization.Formatters.Binary;
using System.Web;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Galvator.DecisionTools.NeuralNets
{
    /// <summary summary="utilities private to NeuralNets assembly">
    /// Utilities private to NeuralNets assembly.
    /// </summary>
    internal class Utilities
    {
        /// <summary>
        /// Keys for the two Version entries that
        /// SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK writes into a
        /// SerializationInfo and
        /// CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion
        /// reads back, so both sides must use the same strings.
        /// </summary>
        internal const string SERIALIZING_LIBRARY_VERSION = "SerializingLibraryVersion";
        internal const string MINIMUM_DESERIALIZING_LIBRARY_VERSION = "MinimumDeserializingLibraryVersion";
        /// <summary>
        /// First Int32 of an older-layout file; a full net file and an information-only file get
        /// different values, and the loaders and checkers compare against them.
        /// </summary>
        internal const int NEURAL_NET_FILE_IDENTIFIER = 1234321;
        internal const int NEURAL_NET_INFO_FILE_IDENTIFIER = 5678765;
        /// <summary>
        /// Top-level identifiers passed to MStructures.SaveToFile and returned by LoadFromFile;
        /// CheckFile uses them to tell a full net file from an information-only one.
        /// </summary>
        internal const int NEURAL_NET_MFORMAT_FILE_ID = 255779199;
        internal const int NEURAL_NET_INFO_MFORMAT_FILE_ID = 1934867711;
        /// <summary>
        /// Network name used in both the SAVE NETWORK and RESTORE NETWORK engine commands, so a
        /// saved engine is restored under the name it was saved under.
        /// </summary>
        internal const string NameForNeuralEngine = "THE_NETWORK";
        internal const int MAX_EXCEL_STRING_LENGTH = 32767; // byte[] MAX is 2,147,483,591
        internal const int MAX_CATEGORIES_IN_VARIABLE = 165;

        internal const int MAX_ENGINE_SIGNALS = 15000; // Namely, the sum of the number input and hidden neurons

        /// <summary>
        /// Keys of the three records in a newer-layout file, used both when adding them on save and
        /// when indexing mStructures on load.
        /// </summary>
        private const int MSTRUCTURE_ID_FILE_HEADER = 592273791;
        private const int MSTRUCTURE_ID_NET_INFO = 302426751;
        private const int MSTRUCTURE_ID_ENGINE = 1837546751;
        /// <summary>
        /// Field keys inside the header record (the two Int32 versions) and inside the engine
        /// record (the raw engine bytes).
        /// </summary>
        private const int MFIELD_ID_SAVING_LIB_VERSION = 1;
        private const int MFIELD_ID_MIN_LOADING_LIB_VERSION = 2;
        private const int MFIELD_ID_ENGINE_BYTES = 1011;

        /// <summary>
        /// One shared generator, created once in the static constructor, that supplies one factor
        /// of each Get20CharacterGuid result.
        /// </summary>
        static private Random staticRandom;
        static Utilities()
        {
            staticRandom = new Random();
        } // Utilities..cctor


        /// <summary>
        /// Walks every entry of the SerializationInfo and compares names case-sensitively, so
        /// callers can test for an optional entry before reading it with GetValue, which throws
        /// when the name is missing.
        /// </summary>
        public static bool NameExists(SerializationInfo info, string name)
        {
            SerializationInfoEnumerator e = info.GetEnumerator();
            while (e.MoveNext())
            {
                if (string.Compare(e.Current.Name, name, false) == 0) return true;
            }
            return false;
        } // Utilities.NameExists

        
        /// <summary>
        /// True when the executing assembly's simple name contains "NTDK" at an index above zero;
        /// the serialization helper below refuses to run when it is true.
        /// </summary>
        public static bool IamNTDKAssembly()
        {
            AssemblyName assemblyName = Assembly.GetExecutingAssembly().GetName();
            int nameIndex;
            nameIndex = assemblyName.Name.IndexOf("NTDK");
            if (nameIndex > 0) return true;
            return false;
        } // Utilities.IamNTDKAssembly

        
        /// <summary>
        /// Tests only the length, so s must not be null; a null argument throws
        /// NullReferenceException rather than counting as empty.
        /// </summary>
        public static bool StringIsEmpty(string s)
        {
            return (s.Length == 0);
        } // Utilities.StringIsEmpty

        
        /// <summary>
        /// Maps each of the five NetType values to a display name; any other value throws.
        /// </summary>
        public static string TypeOfNetToName(NetType type)
        {
            switch (type)
            {
                case NetType.NumericPredictorGrnn:
                    return "GRNN Numeric Predictor";
                case NetType.NumericPredictorMlfn:
                    return "MLFN Numeric Predictor";
                case NetType.CategoryPredictorPnn:
                    return "PNN Category Predictor";
                case NetType.CategoryPredictorMlfn:
                    return "MLFN Category Predictor";
                case NetType.NumericPredictorLinearRegression:
                    return "Linear Regression Predictor";
                default:
                    throw new Exception("Cannot get name of unknown type of net");
            }
        } // Utilities.TypeOfNetToName

        
        /// <summary>
        /// True only for the two MLFN types; GRNN, PNN and linear regression give false and any
        /// other value throws.
        /// </summary>
        public static bool IsMlfnNet(NetType type)
        {
            switch (type)
            {
                case NetType.NumericPredictorGrnn:
                    return false;
                case NetType.NumericPredictorMlfn:
                    return true;
                case NetType.CategoryPredictorPnn:
                    return false;
                case NetType.CategoryPredictorMlfn:
                    return true;
                case NetType.NumericPredictorLinearRegression:
                    return false;
                default:
                    throw new Exception("Cannot get name of unknown type of net");
            }
        } // Utilities.IsMlfnNet

       
        /// <summary>
        /// True only for the PNN and MLFN category predictors; the numeric and linear regression
        /// types give false and any other value throws.
        /// </summary>
        public static bool IsCategoryPredictor(NetType type)
        {
            switch (type)
            {
                case NetType.NumericPredictorGrnn:
                    return false;
                case NetType.NumericPredictorMlfn:
                    return false;
                case NetType.CategoryPredictorPnn:
                    return true;
                case NetType.CategoryPredictorMlfn:
                    return true;
                case NetType.NumericPredictorLinearRegression:
                    return false;
                default:
                    throw new Exception("Cannot get name of unknown type of net");
            }
        } // Utilities.IsCategoryPredictor

        
        /// <summary>
        /// Builds "hh:mm:ss" from the Hours, Minutes and Seconds components, zero-padding each
        /// below 10. Whole days are not folded into the hours, so 1 day 2 h 3 min 4 s gives
        /// "02:03:04", and 3 h 5 min 9 s gives "03:05:09".
        /// </summary>
        public static string TimeSpanToHoursMinutesSeconds(TimeSpan ts)
        {
            int hours = 0;
            int minutes = 0;
            int seconds = 0;
            hours = ts.Hours;
            // Taking away the whole hours and then the whole minutes leaves the Minutes and
            // Seconds components unchanged, so each step only narrows the span before the next
            // component is read.
            TimeSpan ts2 = ts.Subtract(new TimeSpan(hours, 0, 0));
            minutes = ts2.Minutes;
            ts2 = ts2.Subtract(new TimeSpan(0, minutes, 0));
            seconds = ts2.Seconds;
            String timeAsString = "";
            if (hours < 10) timeAsString += "0";
            timeAsString += hours.ToString() + ":";
            if (minutes < 10) timeAsString += "0";
            timeAsString += minutes.ToString() + ":";
            if (seconds < 10) timeAsString += "0";
            timeAsString += seconds.ToString();
            return timeAsString;
        } // Utilities.TimeSpanToHoursMinutesSeconds

        
        public static Version GetMinimumDeserializingLibraryVersion()
        {
            Version minimumDeserializingLibraryVersion;
            if (GlobalItems._currentAssemblyVersion.Equals(new Version(0, 0, 1, 0)))
            {
                minimumDeserializingLibraryVersion = new Version(0, 0, 1, 0);
            }
            else if (GlobalItems._currentAssemblyVersion.Equals(new Version(0, 0, 2, 0)))
            {
                minimumDeserializingLibraryVersion = new Version(0, 0, 2, 0);
            }
            else if (GlobalItems._currentAssemblyVersion.Equals(new Version(1, 0, 0, 0)))
            {
                minimumDeserializingLibraryVersion = new Version(0, 0, 2, 0);
            }
            else if (GlobalItems._currentAssemblyVersion.Equals(new Version(1, 1, 0, 0)))
            {
                minimumDeserializingLibraryVersion = new Version(0, 0, 2, 0);
            }
            else
            {
                minimumDeserializingLibraryVersion = new Version(0, 0, 2, 0);
            }
            return minimumDeserializingLibraryVersion;
        } // Utilities.GetMinimumDeserializingLibraryVersion

        
        public static Version GetMinimumSerializingLibraryVersion()
        {
            Version minimumSerializingLibraryVersion;
            if (GlobalItems._currentAssemblyVersion.Equals(new Version(0, 0, 1, 0)))
            {
                minimumSerializingLibraryVersion = new Version(0, 0, 1, 0);
            }
            else if (GlobalItems._currentAssemblyVersion.Equals(new Version(0, 0, 2, 0)))
            {
                minimumSerializingLibraryVersion = new Version(0, 0, 2, 0);
            }
            else if (GlobalItems._currentAssemblyVersion.Equals(new Version(1, 0, 0, 0)))
            {
                minimumSerializingLibraryVersion = new Version(0, 0, 2, 0);
            }
            else if (GlobalItems._currentAssemblyVersion.Equals(new Version(1, 1, 0, 0)))
            {
                minimumSerializingLibraryVersion = new Version(0, 0, 2, 0);
            }
            else
            {
                minimumSerializingLibraryVersion = new Version(0, 0, 2, 0);
            }
            return minimumSerializingLibraryVersion;
        } // Utilities.GetMinimumSerializingLibraryVersion


        public static Version GetMinimumMFormatLoadingLibraryVersion()
        {
            Version minimumMLibraryVersion;
            if (GlobalItems._currentAssemblyVersion.Equals(new Version(1, 1, 0, 0)))
            {
                minimumMLibraryVersion = new Version(1, 1, 0, 0);
            }
            else if (GlobalItems._currentAssemblyVersion.CompareTo(new Version(7, 0, 0, 0)) >= 0)
            {
                minimumMLibraryVersion = new Version(5, 7, 1, 0);
            }
            else
            {
                minimumMLibraryVersion = new Version(1, 1, 0, 0);
            }

            return minimumMLibraryVersion;
        } // Utilities.GetMinimumMFormatLoadingLibraryVersion


        /// <summary>
        /// Fixed minimum loading version for linear regression predictors, which
        /// SaveNeuralNetOrInformation uses in place of the general rule for that NetType.
        /// </summary>
        public static Version GetMinimumMFormatLoadingLibraryVersionForLinearRegressionPredictors()
        {
            return new Version(5, 0, 0, 0);
        }


        public static Version GetMinimumMFormatSavingLibraryVersion()
        {
            Version minimumMLibraryVersion;
            if (GlobalItems._currentAssemblyVersion.Equals(new Version(1, 1, 0, 0)))
            {
                minimumMLibraryVersion = new Version(1, 1, 0, 0);
            }
            else
            {
                minimumMLibraryVersion = new Version(1, 1, 0, 0);
            }
            return minimumMLibraryVersion;
        } // Utilities.GetMinimumMFormatSavingLibraryVersion


        /// <summary>
        /// Writes the current library version and the caller's minimum deserializing version into
        /// the SerializationInfo. It throws before writing anything when IamNTDKAssembly is true.
        /// </summary>
        public static void SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(SerializationInfo info, Version minimumDeserializingLibraryVersion)
        {
            if (IamNTDKAssembly())
            {
                throw new Exception("Serialization functionality not available in NeuralTools Developer's Kit.");
            }
            info.AddValue(SERIALIZING_LIBRARY_VERSION, GlobalItems._currentAssemblyVersion);
            info.AddValue(MINIMUM_DESERIALIZING_LIBRARY_VERSION, minimumDeserializingLibraryVersion);
        } // Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK

        
        public static void CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(SerializationInfo info, string className, Version minimumSerializingLibraryVersion)
        {
            Version earlierLibraryVersionWhenItSaved;
            // GetValue throws when the entry is missing, so objects serialized without the version
            // entries fail here before any comparison.
            earlierLibraryVersionWhenItSaved = (Version)info.GetValue(SERIALIZING_LIBRARY_VERSION, typeof(Version));
            if (earlierLibraryVersionWhenItSaved.CompareTo(minimumSerializingLibraryVersion) < 0)
            {
                throw new SerializationException("Current neural net library version (" + GlobalItems._currentAssemblyVersion.ToString() + ") is not backward compatible with version " + earlierLibraryVersionWhenItSaved.ToString() + " used while saving/serializing library object.");
            }
            Version minimumLaterLibraryVersionAllowedWhenItLoads;
            minimumLaterLibraryVersionAllowedWhenItLoads = (Version)info.GetValue(MINIMUM_DESERIALIZING_LIBRARY_VERSION, typeof(Version));
            if (GlobalItems._currentAssemblyVersion.CompareTo(minimumLaterLibraryVersionAllowedWhenItLoads) < 0)
            {
                throw new SerializationException("Current neural net library version (" + GlobalItems._currentAssemblyVersion.ToString() + ") is not forward compatible with version used while saving/serializing libary object.");
            }
            return;
        } // Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion


        /// <summary>
        /// Formats the index as uppercase hexadecimal with at least two digits: 10 gives "0A", and
        /// 164 (the last index when MAX_CATEGORIES_IN_VARIABLE is reached) gives "A4".
        /// </summary>
        public static string DependentVariableCategoryIndexToString(int index)
        {
            return index.ToString("X2");
        } // Utilities.DependentVariableCategoryIndexToString

        
        /// <summary>
        /// Builds the list from the indexes 0 to Count-1, not from the category contents. Every
        /// index but the last gets a trailing comma, so Count 3 gives "00,01,02".
        /// </summary>
        public static string DependentVariableCategoriesToCommaDelimitedString(VariableCategories categories)
        {
            string categoryList = "";
            for (int i = 0; i < categories.Count - 1; i++)
            {
                categoryList += DependentVariableCategoryIndexToString(i) + ",";
            }
            categoryList += DependentVariableCategoryIndexToString(categories.Count - 1);
            return categoryList;
        } // Utilities.DependentVariableCategoriesToCommaDelimitedString

        
        /// <summary>
        /// Returns "G" followed by 19 digits. One factor comes from the shared generator, and the
        /// other comes from chaining 16 fresh Random instances, each seeded with the previous
        /// result plus one byte of a new Guid.
        /// </summary>
        public static string Get20CharacterGuid()
        {
            // Next() is in [0, 2147483647), so this factor can be zero, which gives
            // "G0000000000000000000".
            Int64 aInt64 = staticRandom.Next();
            byte[] guidBytes = Guid.NewGuid().ToByteArray();
            int t = 1;
            // Each round's seed is the previous t (at most 2147483391) plus a byte (at most 255),
            // so it stays inside Int32 and the final t is in [1, 2147483392).
            for (int i = 0; i < 16; i++)
            {
                // Next(Int32, Int32) "the range of the return value includes minValue but not maxValue."
                t = new Random(t + guidBytes[i]).Next(1, 2147483392);

            }
            // Both factors are below 2^31, so their product is below 2^62 (about 4.6e18) and fits
            // in Int64 without overflow.
            Int64 tInt64 = t;
            Int64 xInt64 = aInt64 * tInt64;
            // The product never has more than 19 digits, so the zero-padded format always gives
            // exactly 19, and 20 characters in all with the prefix.
            return "G" + xInt64.ToString("0000000000000000000");
        } // Utilities.Get20CharacterGuid

        
        /// <summary>
        /// Writes the older layout: an Int32 identifier, a BinaryFormatter FileHeader holding the
        /// engine byte count, the serialized information, then the engine bytes copied from a
        /// temporary file. Passing a null net saves information only. A non-null net must be
        /// undisposed and trained at least once.
        /// </summary>
        public static void SaveNeuralNetOrInformationOriginalFormat(string fileName, NeuralNet net, NeuralNetInformation info)
        {
            if (!(net == null))
            {
                if (net._disposedOf)
                {
                    throw new Exception("NeuralNet object disposed of");
                }
                if (net._info._timesTrained == 0)
                {
                    throw new Exception("The neural net cannot be saved to file, since it hasn't been trained.");
                }
            }
            // finallyCount records how far setup got. The catch and finally blocks close or delete
            // only what was actually created: 1 means the output is open, 2 the writer exists, 3
            // the engine temp path is set and saved, 4 the temp file is open.
            int finallyCount = 0;
            FileInfo fi1 = null;
            FileStream fs1 = null;
            FileInfo fi2 = null;
            FileStream fs2 = null;
            BinaryWriter bw = null;
            try
            {
                fi1 = new FileInfo(fileName);
                fs1 = fi1.Open(FileMode.Create, FileAccess.Write, FileShare.Read);
                finallyCount = 1;
                bw = new BinaryWriter(fs1);
                finallyCount = 2;
                if (!(net == null))
                {
                    string engineFileName;
                    // The engine can only save itself to a path, so a unique name under TEMP
                    // stands between the engine and the output stream.
                    engineFileName = Environment.GetEnvironmentVariable("TEMP") + "\\" + "NTLS_" + Guid.NewGuid().ToString();
                    fi2 = new FileInfo(engineFileName);
                    // ExecuteCommand is found and called by reflection on the engine object, with
                    // a command that saves THE_NETWORK to the temporary path.
                    net._nEngine.GetType().GetMethod("ExecuteCommand").Invoke(net._nEngine, new Object[] { "SAVE NETWORK = " + Utilities.NameForNeuralEngine + " TO " + engineFileName });
                }
                finallyCount = 3;
                if (!(net == null))
                {
                    fs2 = fi2.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
                }
                finallyCount = 4;
                // The identifier must come first; the loaders and checkers read it as an Int32
                // before deserializing anything.
                if (net == null)
                {
                    bw.Write(NEURAL_NET_INFO_FILE_IDENTIFIER);
                }
                else
                {
                    bw.Write(NEURAL_NET_FILE_IDENTIFIER);
                }
                long engineFileStreamLength;
                // The header records how many engine bytes follow the information object, which is
                // how the loader knows how much to copy back out; it is 0 for an information-only
                // file.
                engineFileStreamLength = (net == null ? 0 : fs2.Length);
                FileHeader fh;
                // The writer Version stored in the header is the current assembly version, and the
                // minimum reader version comes from GetMinimumDeserializingLibraryVersion.
                fh = new FileHeader(GlobalItems._currentAssemblyVersion, GetMinimumDeserializingLibraryVersion(), engineFileStreamLength);
                BinaryFormatter formatter;
                formatter = new BinaryFormatter();
                // Simple assembly style records assembly names without full version details in the
                // stream; the loader sets Full and supplies its own binder when reading.
                formatter.AssemblyFormat = FormatterAssemblyStyle.Simple;
                formatter.Serialize(fs1, fh);
                formatter.Serialize(fs1, info);
                // The engine bytes go last, after both serialized objects, so the loader can read
                // them at the stream position left by the second Deserialize.
                if (!(net == null))
                {
                    byte[] engineBytes;
                    engineBytes = new byte[fs2.Length];
                    fs2.Read(engineBytes, 0, (int)(fs2.Length));
                    fs1.Write(engineBytes, 0, (int)(fs2.Length));
                }
                return;
            }
            catch
            {
                // On any failure after the output file opened, the partial file is closed and
                // deleted before the exception is rethrown, so no half-written file is left under
                // fileName.
                if (finallyCount > 0)
                {
                    fs1.Close();
                    fi1.Delete();
                }
                throw;
            }
            finally
            {
                // Runs on success and failure alike. It closes the engine stream, deletes the
                // temporary engine file whenever it was created, and closes the writer and output
                // stream in reverse order of creation.
                if ((!(net == null)) && finallyCount > 3) fs2.Close();
                if ((!(net == null)) && finallyCount > 2) fi2.Delete();
                if (finallyCount > 1) bw.Close();
                if (finallyCount > 0) fs1.Close();
            }
        } // Utilities.SaveNeuralNetOrInformationOriginalFormat


        /// <summary>
        /// Writes the newer layout. A header record holds the saving and minimum loading versions,
        /// an information record comes from the NeuralNetInformation, and for a non-null net that
        /// is not linear regression an engine record holds the saved engine bytes. The file
        /// identifier marks whether a net or only information was saved. A non-null net must be
        /// undisposed and trained.
        /// </summary>
        public static void SaveNeuralNetOrInformation(string fileName, NeuralNet net, NeuralNetInformation info)
        {
            if (!(net == null))
            {
                if (net._disposedOf)
                {
                    throw new Exception("NeuralNet object disposed of");
                }
                if (net._info._timesTrained == 0)
                {
                    throw new Exception("The neural net cannot be saved to file, since it hasn't been trained.");
                }
            }
        
            int finallyCount = 0;
            FileInfo fi = null;
            FileStream fs = null;
            try
            {
                MStructure mFileHeader = new MStructure(MSTRUCTURE_ID_FILE_HEADER);
                // The saving version here comes from the executing assembly's own version by
                // reflection.
                mFileHeader.AddMField(MFIELD_ID_SAVING_LIB_VERSION, BytesFromVersion(System.Reflection.Assembly.GetExecutingAssembly().GetName().Version));
                if (info.NetType == NetType.NumericPredictorLinearRegression)
                {
                    mFileHeader.AddMField(MFIELD_ID_MIN_LOADING_LIB_VERSION, BytesFromVersion(GetMinimumMFormatLoadingLibraryVersionForLinearRegressionPredictors()));
                }
                else
                {
                    mFileHeader.AddMField(MFIELD_ID_MIN_LOADING_LIB_VERSION, BytesFromVersion(GetMinimumMFormatLoadingLibraryVersion()));
                }

                MStructure mNetInfo;
                // The information object builds its own record under the net-information key,
                // which LoadNeuralNetOrInformation later reads back with the NeuralNetInformation
                // constructor.
                mNetInfo = info.GetMStructure(MSTRUCTURE_ID_NET_INFO);

                MStructure mEngine = null;
                // Linear regression predictors keep no separate engine, so no engine record is
                // built for them even when a net is passed.
                if ((!(net == null)) && info.NetType != NetType.NumericPredictorLinearRegression)
                {
                    string engineFileName;
                    engineFileName = Environment.GetEnvironmentVariable("TEMP") + "\\" + "NTLS_" + Guid.NewGuid().ToString();
                    fi = new FileInfo(engineFileName);
                    net._nEngine.GetType().GetMethod("ExecuteCommand").Invoke(net._nEngine, new Object[] { "SAVE NETWORK = " + Utilities.NameForNeuralEngine + " TO " + engineFileName });
                    finallyCount = 1;
                    fs = fi.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
                    finallyCount = 2;
                    byte[] fileBytes = new byte[fs.Length];
                    int count = fs.Read(fileBytes, 0, (int)(fs.Length));
                    mEngine = new MStructure(MSTRUCTURE_ID_ENGINE);
                    mEngine.AddMField(MFIELD_ID_ENGINE_BYTES, fileBytes);
                }

                // Records are added in the order header, information, engine. CheckFile and the
                // information-only load read just the first two.
                MStructures mStructures = new MStructures();
                mStructures.AddExisting(mFileHeader);
                mStructures.AddExisting(mNetInfo);
                if ((!(net == null)) && info.NetType != NetType.NumericPredictorLinearRegression)
                {
                    mStructures.AddExisting(mEngine);
                }
                // The identifier passed here is what CheckFile later compares to tell a net file
                // from an information-only file.
                if (net == null)
                {
                    mStructures.SaveToFile(fileName, NEURAL_NET_INFO_MFORMAT_FILE_ID);
                }
                else
                {
                    mStructures.SaveToFile(fileName, NEURAL_NET_MFORMAT_FILE_ID);
                }
                return;
            }
            finally
            {
                // Closes the temporary engine stream if it was opened, and deletes the temporary
                // file once the engine has been asked to save, whether or not reading it
                // succeeded.
                if ((!(net == null)) && finallyCount > 1) fs.Close();
                if ((!(net == null)) && finallyCount > 0) fi.Delete();
            }
        } // Utilities.SaveNeuralNetOrInformation


        /// <summary>
        /// Runs CheckFile first and throws IOException carrying its message unless the file passes.
        /// It then loads the records, builds the NeuralNetInformation, and for a net restores the
        /// engine through a temporary file. It returns a NeuralNet when loadNN is true, otherwise a
        /// NeuralNetInformation.
        /// </summary>
        public static object LoadNeuralNetOrInformation(string fileName, bool loadNN)
        {
            // check that the passed file contains what is expected and whether in original or MStructure format, by passing 2 as the expectedMStructures
            string userError = "";
            if (CheckFile(fileName, loadNN, ref userError) != CheckFileMessage.FileOK)
            {
                throw new IOException("Error loading neural net file: " + userError);
            }

            NeuralNet net = null;
            if (loadNN)
            {
                net = new NeuralNet();
            }
            NeuralNetInformation info = null;
            
            int finallyCount = 0;
            FileInfo fi = null; // in case needed
            FileStream fs = null; // in case needed
            try
            {
                int mStructures_ID = 0;
                MStructures mStructures = null; // CheckFile already did the check, so this should load again successfully
                // Passes -1 when a net is wanted, so the engine record is read as well, and 2
                // otherwise, matching the call CheckFile makes.
                if (loadNN)
                {
                    mStructures = MStructures.LoadFromFile(fileName, -1, ref mStructures_ID);
                }
                else
                {
                    mStructures = MStructures.LoadFromFile(fileName, 2, ref mStructures_ID);
                }
                // The information is attached to the net before the engine is restored, so its
                // NetType decides whether an engine record is expected.
                info = new NeuralNetInformation(mStructures[Utilities.MSTRUCTURE_ID_NET_INFO]);
                if (loadNN) net._info = info;
                // Linear regression nets were saved without an engine record, so they are returned
                // with only their information attached.
                if (loadNN && info.NetType != NetType.NumericPredictorLinearRegression)
                {
                    string tempFileName;
                    tempFileName = Environment.GetEnvironmentVariable("TEMP") + "\\" + "NTLS_" + Guid.NewGuid().ToString();
                    fi = new FileInfo(tempFileName);
                    fs = fi.Open(FileMode.Create, FileAccess.Write, FileShare.Read);
                    finallyCount = 1;
                    // The engine record's bytes are written back to a fresh TEMP file, because the
                    // engine can only restore itself from a path.
                    byte[] fileBytes = mStructures[Utilities.MSTRUCTURE_ID_ENGINE].GetFieldBytes(Utilities.MFIELD_ID_ENGINE_BYTES);
                    fs.Write(fileBytes, 0, fileBytes.Length);
                    fs.Close();
                    // The engine must be constructed before RESTORE NETWORK can be sent to it; the
                    // command reloads THE_NETWORK from the temporary file.
                    net.ConstructAndInitializeNeuralEngine();
                    net._nEngine.GetType().GetMethod("ExecuteCommand").Invoke(net._nEngine, new Object[] { "RESTORE NETWORK = " + Utilities.NameForNeuralEngine + " FROM " + tempFileName });
                }
            }
            finally
            {
                // Once the temporary file was created it is closed and deleted, even if the
                // restore failed.
                if (finallyCount > 0)
                {
                    fs.Close();
                    fi.Delete();
                }
            }
            if (loadNN)
            {
                return net; 
            }
            else
            {
                return info; 
            }
        } // Utilities.LoadNeuralNetOrInformation

        
        /// <summary>
        /// Reads the older layout. It checks the leading identifier (a net requires the net
        /// identifier, information accepts either), then deserializes the FileHeader and the
        /// information. For a net, it copies EngineFileStreamLength bytes to a temporary file and
        /// restores the engine from that file.
        /// </summary>
        public static object LoadNeuralNetOrInformationOriginalFormat(string fileName, bool loadNN)
        {
            NeuralNet net = null;
            if (loadNN)
            {
                net = new NeuralNet();
            }
            NeuralNetInformation info = null;
            
            int finallyCount = 0;
            FileInfo fi1 = null;
            FileStream fs1 = null;
            FileInfo fi2 = null;
            FileStream fs2 = null;
            BinaryReader br = null;
            try
            {
                fi1 = new FileInfo(fileName);
                fs1 = fi1.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
                finallyCount = 1;
                br = new BinaryReader(fs1);
                finallyCount = 2;
                // At least four bytes are needed for the Int32 identifier; a shorter file throws
                // IOException before any read.
                if (fi1.Length < 4)
                {
                    throw new IOException("Failed attempt to load neural net/ neural net information from file that is too short to be a neural net file");
                }
                int fileIdentifier;
                fileIdentifier = br.ReadInt32();
                // A net can only come from a file marked as a net file, while information can be
                // read from either kind, since both contain the information object.
                if (loadNN)
                {
                    if (fileIdentifier != NEURAL_NET_FILE_IDENTIFIER)
                    {
                        throw new IOException("Failed attempt to load neural net from file that does not contain one");
                    }
                }
                else
                {
                    if (!(fileIdentifier == NEURAL_NET_FILE_IDENTIFIER || fileIdentifier == NEURAL_NET_INFO_FILE_IDENTIFIER)) throw new IOException("Failed attempt to load neural net information from file that does not contain it");
                }
                finallyCount = 3;
                BinaryFormatter formatter;
                formatter = new BinaryFormatter();
                // Reading uses the full assembly style and NTSerializationBinder, which takes part
                // in resolving the types recorded in the stream.
                formatter.AssemblyFormat = FormatterAssemblyStyle.Full;
                formatter.Binder = new NTSerializationBinder();
                FileHeader fh;
                fh = (FileHeader)formatter.Deserialize(fs1);
                finallyCount = 4;
                info = (NeuralNetInformation)formatter.Deserialize(fs1);
                if (loadNN) net._info = info;
                finallyCount = 5;
                if (loadNN)
                {
                    string tempFileName;
                    tempFileName = Environment.GetEnvironmentVariable("TEMP") + "\\" + "NTLS_" + Guid.NewGuid().ToString();
                    fi2 = new FileInfo(tempFileName);
                    fs2 = fi2.Open(FileMode.Create, FileAccess.Write, FileShare.Read);
                    finallyCount = 6;
                    // The header's byte count tells how many engine bytes follow the information
                    // object; the stream is already positioned at their start after the second
                    // Deserialize.
                    long copyThisMany = fh.EngineFileStreamLength;
                    byte[] copiedBytes = new byte[copyThisMany];
                    int theCount = fs1.Read(copiedBytes, 0, (int)copyThisMany);
                    fs2.Write(copiedBytes, 0, (int)copyThisMany);
                    fs2.Close();
                    net.ConstructAndInitializeNeuralEngine();
                    net._nEngine.GetType().GetMethod("ExecuteCommand").Invoke(net._nEngine, new Object[] { "RESTORE NETWORK = " + Utilities.NameForNeuralEngine + " FROM " + tempFileName });
                }
            }
            finally
            {
                // The temporary engine file exists only past stage 5, so only then is it closed
                // and deleted; the reader and source stream are closed whenever they were opened.
                if (finallyCount > 5)
                {
                    fs2.Close();
                    fi2.Delete();
                }
                if (finallyCount > 1) br.Close();
                if (finallyCount > 0) fs1.Close();
            }
            if (loadNN)
            {
                return net;
            }
            else
            {
                return info;
            }
        } // Utilities.LoadNeuralNetOrInformationOriginalFormat


        /// <summary>
        /// Checks an older-layout file in three stages: it must exist and open for reading, its
        /// first Int32 must match the kind wanted, and NeuralNetInformation.Load must succeed. A
        /// load failure whose inner exception is a SerializationException is reported as a version
        /// problem; other inner exceptions are reported as other read problems.
        /// </summary>
        public static CheckFileMessage CheckFileOriginalFormat(string filePath, bool lookingForNeuralNetFile)
        {
            // check file accessability
            if (!File.Exists(filePath))
            {
                return CheckFileMessage.FileDoesNotExist;
            }
            FileStream fs = null;
            try
            {
                FileInfo fi;
                fi = new FileInfo(filePath);
                fs = fi.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
            }
            catch
            {
                return CheckFileMessage.FileNotAccessible;
            }
            finally
            {
                if (!(fs == null)) fs.Close();
            }

            // check that neural net or information, and no parts missing
            FileStream fs2 = null;
            BinaryReader br = null;
            try
            {
                FileInfo fi;
                fi = new FileInfo(filePath);
                fs2 = fi.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
                br = new BinaryReader(fs2);
                // A file under four bytes cannot hold the identifier and is reported as wrong
                // format instead of letting ReadInt32 throw.
                if (fi.Length < 4)
                {
                    return CheckFileMessage.FileInWrongFormat;
                }
                int fileIdentifier;
                fileIdentifier = br.ReadInt32();
                if (lookingForNeuralNetFile)
                {
                    if (fileIdentifier != Utilities.NEURAL_NET_FILE_IDENTIFIER)
                    {
                        return CheckFileMessage.FileInWrongFormat;
                    }
                }
                else
                {
                    if (!(fileIdentifier == Utilities.NEURAL_NET_FILE_IDENTIFIER || fileIdentifier == Utilities.NEURAL_NET_INFO_FILE_IDENTIFIER))
                    {
                        return CheckFileMessage.FileInWrongFormat;
                    }
                }
            }
            finally
            {
                if (!(br == null)) br.Close();
                if (!(fs2 == null)) fs2.Close();
            }

            // then make sure the file header and net info can be loaded
            try
            {
                // Only success or failure matters here; the loaded information is discarded.
                NeuralNetInformation.Load(filePath);
            }
            catch (Exception e)
            {
                if (!(e.InnerException == null)) // look at this since in this procedure the NET info is loaded before the file check
                {
                        if (e.InnerException.GetType().Name.Equals("SerializationException"))
                        {
                            return CheckFileMessage.FileVersionProblem;
                        }
                        else
                        {
                            return CheckFileMessage.OtherProblemReadingFile;
                        }
                }
            }
            return CheckFileMessage.FileOK;
        } // Utilities.CheckFileOriginalFormat


        public static CheckFileMessage CheckFile(string filePath, bool lookingForNeuralNetFile, ref string errorMessage)
        {
            // check file accessability
            if (!File.Exists(filePath))
            {
                errorMessage = "File does not exist";
                return CheckFileMessage.FileDoesNotExist;
            }
            FileStream fs = null;
            try
            {
                FileInfo fi;
                fi = new FileInfo(filePath);
                fs = fi.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
            }
            catch
            {
                errorMessage = "File is not accessible.";
                return CheckFileMessage.FileNotAccessible;
            }
            finally
            {
                if (!(fs == null)) fs.Close();
            }

            // check that neural net or information, and no parts missing, first just by getting bytes and comparing to indicators
            FileStream fs2 = null;
            BinaryReader br = null;
            try
            {
                FileInfo fi;
                fi = new FileInfo(filePath);
                fs2 = fi.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
                br = new BinaryReader(fs2);
                if (fi.Length < 4)
                {
                    errorMessage = "File is to short to be a valid neural net file.";
                    return CheckFileMessage.FileInWrongFormat;
                }
                int fileIdentifier;
                fileIdentifier = br.ReadInt32();
                // Older-layout identifiers get their own result, OriginalFormat, so callers can
                // route such files to the older loader instead of treating them as unreadable.
                if (fileIdentifier == Utilities.NEURAL_NET_FILE_IDENTIFIER || fileIdentifier == Utilities.NEURAL_NET_INFO_FILE_IDENTIFIER)
                {
                    errorMessage = "File is saved on original format used by NeuralTools 1.0.0.  It cannot be read by NeuralToold Developer's Kit.";
                    return CheckFileMessage.OriginalFormat;
                }
                // The leading Int32 of a newer-layout file equals MStructures.MFORMAT_CODE;
                // anything else is an unknown format.
                if (fileIdentifier != MStructures.MFORMAT_CODE)
                {
                    errorMessage = "File does not appear to be in the format used by NeuralTools.";
                    return CheckFileMessage.FileInWrongFormat;
                }
                // now the serialization level version is about right but not perfect as the (high level) bits could be bad
            }
            finally
            {
                if (!(br == null)) br.Close();
                if (!(fs2 == null)) fs2.Close();
            }

            // then make sure the information and file header can be loaded properly with the using library
            MStructures mStructures = null;
            int mStructures_ID = 0;
            try
            {
                // Only the header and information records are loaded here, so a net file's engine
                // bytes are not read during the check. Any failure is reported as a version
                // problem.
                mStructures = MStructures.LoadFromFile(filePath, 2, ref mStructures_ID);
            }
            catch
            {
                errorMessage = "File cannot be read by this version of Galvator product.  The product may need to be upgraded.";
                return CheckFileMessage.FileVersionProblem;
            }
            // A net file must carry the net identifier, while a request for information accepts
            // either identifier.
            if (lookingForNeuralNetFile)
            {
                if (mStructures_ID != NEURAL_NET_MFORMAT_FILE_ID)
                {
                    errorMessage = "The file is not a neural net file.";
                    return CheckFileMessage.FileInWrongFormat;
                }
            }
            else
            {
                if (!(mStructures_ID == NEURAL_NET_MFORMAT_FILE_ID || mStructures_ID == NEURAL_NET_INFO_MFORMAT_FILE_ID))
                {
                    errorMessage = "The file does not contain neural net or information about neural net.";
                    return CheckFileMessage.FileInWrongFormat;
                }
            }
            // Both version fields are 16-byte values written by BytesFromVersion when the file was
            // saved.
            MStructure mFileHeader = mStructures[Utilities.MSTRUCTURE_ID_FILE_HEADER];
            Version savingLibraryVersion, minLoadingLibraryVersion;
            savingLibraryVersion = BytesToVersion(mFileHeader.GetFieldBytes(MFIELD_ID_SAVING_LIB_VERSION));
            minLoadingLibraryVersion = BytesToVersion(mFileHeader.GetFieldBytes(MFIELD_ID_MIN_LOADING_LIB_VERSION));
            // Rejects files written by libraries older than the minimum saving version, 1.1.0.0.
            if (savingLibraryVersion.CompareTo(GetMinimumMFormatSavingLibraryVersion()) < 0)
            {
                errorMessage = "The file is in old format not supported by current version of Galvator product.";
                return CheckFileMessage.FileVersionProblem;
            }
            if (GlobalItems._currentAssemblyVersion.CompareTo(minLoadingLibraryVersion) < 0)
            {
                errorMessage = "The file is in a new format not supported by the version of Galvator product being used.";
                return CheckFileMessage.FileVersionProblem;
            }

            return CheckFileMessage.FileOK;
        } // Utilities.CheckFile


        /// <summary>
        /// BinaryWriter writes a bool as one byte. ToArray still returns the contents after the
        /// MemoryStream is closed, so closing first is harmless.
        /// </summary>
        public static byte[] BytesFromBoolean(bool b)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter bw;
            bw = new BinaryWriter(ms);
            bw.Write(b);
            bw.Close();
            ms.Close();
            return ms.ToArray();
        } // Utilities.BytesFromBoolean


        public static byte[] BytesFromDouble(double d)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter bw;
            bw = new BinaryWriter(ms);
            bw.Write(d);
            bw.Close();
            ms.Close();
            return ms.ToArray();
        } // Utilities.BytesFromDouble

        
        public static byte[] BytesFromInt32(int i)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter bw;
            bw = new BinaryWriter(ms);
            bw.Write(i);
            bw.Close();
            ms.Close();
            return ms.ToArray();
        } // Utilities.BytesFromInt32


        /// <summary>
        /// The string is written with a length prefix followed by UTF-8 bytes, the form
        /// BytesToString reads back with ReadString.
        /// </summary>
        public static byte[] BytesFromString(string s)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter bw;
            bw = new BinaryWriter(ms);
            bw.Write(s);
            bw.Close();
            ms.Close();
            return ms.ToArray();
        } // Utilities.BytesFromString


        /// <summary>
        /// Writes Major, Minor, Build and Revision as four little-endian Int32 values, 16 bytes in
        /// all, in the order BytesToVersion reads them.
        /// </summary>
        public static byte[] BytesFromVersion(Version v)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter bw;
            bw = new BinaryWriter(ms);
            int major, minor, build, revision;
            major = v.Major;
            minor = v.Minor;
            build = v.Build;
            revision = v.Revision;
            bw.Write(major);
            bw.Write(minor);
            bw.Write(build);
            bw.Write(revision);
            bw.Close();
            ms.Close();
            return ms.ToArray();
        } // Utilities.BytesFromVersion


        public static bool BytesToBoolean(byte[] theBytes)
        {
            bool b = false;
            MemoryStream ms = new MemoryStream(theBytes);
            BinaryReader br;
            br = new BinaryReader(ms);
            b = br.ReadBoolean();
            br.Close();
            ms.Close();
            return b;
        } // Utilities.BytesToBoolean


        public static double BytesToDouble(byte[] theBytes)
        {
            double d = 0.0;
            MemoryStream ms = new MemoryStream(theBytes);
            BinaryReader br;
            br = new BinaryReader(ms);
            d = br.ReadDouble();
            br.Close();
            ms.Close();
            return d;
        } // Utilities.BytesToDouble

        
        public static int BytesToInt32(byte[] theBytes)
        {
            int i = 0;
            MemoryStream ms = new MemoryStream(theBytes);
            BinaryReader br;
            br = new BinaryReader(ms);
            i = br.ReadInt32();
            br.Close();
            ms.Close();
            return i;
        } // Utilities.BytesToInt32


        public static string BytesToString(byte[] theBytes)
        {
            string s = null;
            MemoryStream ms = new MemoryStream(theBytes);
            BinaryReader br;
            br = new BinaryReader(ms);
            s = br.ReadString();
            br.Close();
            ms.Close();
            return s;
        } // Utilities.BytesToString


        /// <summary>
        /// Reads the four Int32 values in the order BytesFromVersion wrote them; fewer than 16
        /// bytes makes ReadInt32 throw EndOfStreamException.
        /// </summary>
        public static Version BytesToVersion(byte[] theBytes)
        {
            MemoryStream ms = new MemoryStream(theBytes);
            BinaryReader br;
            br = new BinaryReader(ms);
            int major, minor, build, revision;
            major = br.ReadInt32();
            minor = br.ReadInt32();
            build = br.ReadInt32();
            revision = br.ReadInt32();
            br.Close();
            ms.Close();
            return new Version(major, minor, build, revision);
        } // Utilities.BytesToVersion


        /// <summary>
        /// Reads "System Directory" from the vendor key under HKLM Software and drops one trailing
        /// backslash. Any failure, including a missing key, gives an empty string.
        /// </summary>
        public static string GetGalvatorSystemDirectory()
        {
            string systemDirectory;
            try
            {
                RegistryKey regkey;
                // A 64-bit process opens the Wow6432Node path directly, so it reads the same
                // 32-bit registry view that a 32-bit process sees.
                if (Environment.Is64BitProcess)
                {
                    regkey = Registry.LocalMachine.OpenSubKey("Software\\Wow6432Node\\Galvator");
                }
                else
                {
                    regkey = Registry.LocalMachine.OpenSubKey("Software\\Galvator");
                }
                // Convert.ToString of a missing value gives an empty string, so EndsWith below has
                // a non-null string to test.
                systemDirectory = Convert.ToString(regkey.GetValue("System Directory"));
                regkey.Close();
                // Only one trailing backslash is removed, so "C:\dir\" becomes "C:\dir".
                if (systemDirectory.EndsWith("\\"))
                {
                    systemDirectory = systemDirectory.Substring(0, systemDirectory.Length - 1);
                }
            }
            catch
            {
                systemDirectory = "";
            }
            if (systemDirectory == null)
            {
                systemDirectory = "";
            }
            return systemDirectory;
        } // Utilities.GetGalvatorSystemDirectory

        
        /// <summary>
        /// Same lookup as GetGalvatorSystemDirectory, but for the "Main Directory" value: one
        /// trailing backslash is dropped, and any failure gives an empty string.
        /// </summary>
        public static string GetGalvatorMainDirectory()
        {
            string mainDirectory;
            try
            {
                RegistryKey regkey;
                if (Environment.Is64BitProcess)
                {
                    regkey = Registry.LocalMachine.OpenSubKey("Software\\Wow6432Node\\Galvator");
                }
                else
                {
                    regkey = Registry.LocalMachine.OpenSubKey("Software\\Galvator");
                }
                mainDirectory = Convert.ToString(regkey.GetValue("Main Directory"));
                regkey.Close();
                if (mainDirectory.EndsWith("\\"))
                {
                    mainDirectory = mainDirectory.Substring(0, mainDirectory.Length - 1);
                }
            }
            catch
            {
                mainDirectory = "";
            }
            if (mainDirectory == null)
            {
                mainDirectory = "";
            }
            return mainDirectory;
        } // Utilities.GetGalvatorMainDirectory


        // Get user session ID
        internal static string UserSessionID(string customUserSessionID = null)
        {
            string userSessionID = null;

            // A non-empty custom ID wins outright; null or empty falls through to detecting the
            // hosting environment.
            if (string.IsNullOrEmpty(customUserSessionID))
            {
                // A non-null AppDomainAppId means the code runs inside an ASP.NET application, so
                // the ID comes from the current HTTP session.
                if (HttpRuntime.AppDomainAppId != null)
                {
                    userSessionID = System.Web.HttpContext.Current.Session.SessionID;
                }
                else
                {
                    // Under a terminal server session, the Windows session number of the current
                    // process serves as the ID.
                    if (SystemInformation.TerminalServerSession)
                    {
                        userSessionID = Process.GetCurrentProcess().SessionId.ToString();
                    }
                    else
                    {
                        // Outside both environments the result is this fixed text rather than a
                        // per-user identifier.
                        userSessionID = "Accept only local PCR licenses.";
                    }
                }
            }
            else
            {
                userSessionID = customUserSessionID;
            }
            return userSessionID;
        } // Utilities.UserSessionID


        /// <summary summary="GetTypeFromAssembly">
        /// Gets a type from an assembly.
        /// </summary>
        /// <param name="p_Assembly">Assembly to search.</param>
        /// <param name="p_Name">Name of type.</param>
        /// <returns></returns>
        internal static Type GetTypeFromAssembly(Assembly p_Assembly, String p_Name)
        {
            Type t_Type = null;
            // Scans every type in the assembly and returns the first whose simple Name matches
            // without regard to case, or null when none does; namespaces are not compared.
            foreach (Type t_t in p_Assembly.GetTypes())
            {
                if (string.Compare(t_t.Name, p_Name, true) == 0)
                {
                    t_Type = t_t;
                    break;
                }
            }
            return (t_Type);
        } // end of GetTypeFromAssembly

    }
} // namespace ends
