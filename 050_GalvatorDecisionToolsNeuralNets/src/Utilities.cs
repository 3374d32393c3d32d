using System;
using System.Runtime.Serialization;
using System.Reflection;
using System.IO;
using System.IO.IsolatedStorage;
using System.Runtime.Serialization.Formatters;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Cryptography;


using System.Windows.Forms;

using Galvator.DecisionTools.NeuralEngine;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Useful functions
	/// </summary>
	class Utilities
	{
		#region Constants
		/// <summary>
		/// Key for saving information about .NET library version used for serialization
		/// </summary>
		internal const string SERIALIZING_LIBRARY_VERSION = "SerializingLibraryVersion";

		/// <summary>
		/// Key for saving information about minimum .NET library version required for deserialization
		/// </summary>
		internal const string MINIMUM_DESERIALIZING_LIBRARY_VERSION = "MinimumDeserializingLibraryVersion";

		internal const int NEURAL_NET_FILE_IDENTIFIER = 1234321; // user for saving neural net and related information
		internal const int NEURAL_NET_INFO_FILE_IDENTIFIER = 5678765;  // used for saving neural net information only

		internal const int NEURAL_NET_MFORMAT_FILE_ID = 255779199; // user for saving neural net and related information
		internal const int NEURAL_NET_INFO_MFORMAT_FILE_ID = 1934867711;  // used for saving neural net information only

		internal const string NameForNeuralEngine = "THE_NETWORK";

		internal const int MAX_EXCEL_STRING_LENGTH = 32767;
		internal const int MAX_CATEGORIES_IN_VARIABLE = 165;
		internal const int MAX_ENGINE_SIGNALS = 15000;

		private const int MSTRUCTURE_ID_FILE_HEADER = 592273791;
		private const int MSTRUCTURE_ID_NET_INFO = 302426751;
		private const int MSTRUCTURE_ID_ENGINE = 1837546751;

		private const int MFIELD_ID_SAVING_LIB_VERSION = 1;
		private const int MFIELD_ID_MIN_LOADING_LIB_VERSION = 2;

		private const int MFIELD_ID_ENGINE_BYTES = 1011;

		#endregion

		static private Random staticRandom;
		
		#region Constructor

		static Utilities()
		{
			staticRandom = new Random();
		}

		#endregion

		#region Serialization related functions

		/// <summary>
		/// Returns true is string is found among the names in serialization.
		/// </summary>
		/// <param name="info">Serialization info</param>
		/// <param name="name">String to be found</param>
		public static bool NameExists(SerializationInfo info, string name)
		{
			foreach (SerializationEntry entry in info)
			{
				if (String.Compare(entry.Name, name, false) == 0)
					return true;
			}
			return false;
		}

		#endregion

		#region Detecting whether NeuralTools of NTDK assemblies are executing
		public static bool IamNTDKAssembly()
		{
			string asmName = Assembly.GetExecutingAssembly().GetName().Name;
			return (asmName.IndexOf("NTDK") > 0);
		}
		#endregion
		#region StringIsEmpty
		/// <summary>
		/// Determines whether the specified string has zero length or not
		/// </summary>
		/// <param name="s">String to be evaluated</param>
		/// <returns>True if string has 0 length</returns>
		static public bool StringIsEmpty(string s)
		{
			return (s.Length == 0);
		}
		#endregion

		#region TypeOfNetToName
		/// <summary>
		/// Translaes net type to its name
		/// </summary>
		/// <param name="type">Type of net</param>
		/// <returns>Type of net as a string</returns>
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
		}
		#endregion

		#region IsMlfnNet
		/// <summary>
		/// Determines whether the net type is Mlfn
		/// </summary>
		/// <param name="type">Type of net</param>
		/// <returns>True is net type is MLFN</returns>
		static public bool IsMlfnNet(NetType type)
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
		}
		#endregion

		#region IsCategoryPredictor
		/// <summary>
		/// Determines whether the net type is category predictor
		/// </summary>
		/// <param name="type">Type of net</param>
		/// <returns>True is net type is category predictor</returns>
		static public bool IsCategoryPredictor(NetType type)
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
		}
		#endregion

		#region TimeSpan to "hours:minutes:seconds" string
		/// <summary>
		/// Translates TimeSpan structure into string in "hours:minutes:seconds" format
		/// </summary>
		/// <param name="ts">TimeSpan being converted</param>
		/// <returns>"hours:minutes:seconds"</returns>
		static public string TimeSpanToHoursMinutesSeconds(TimeSpan ts)
		{
			int hours = 0;
			int minutes = 0;
			int seconds = 0;

			hours = ts.Hours;
			TimeSpan spanForMinutes = ts.Subtract(new TimeSpan(hours, 0, 0));

			minutes = spanForMinutes.Minutes;
			
			TimeSpan spanForSeconds = spanForMinutes.Subtract(new TimeSpan(0, minutes, 0));

			seconds = spanForSeconds.Seconds;


			string s = "";
			if (hours < 10)s += "0";
			s = s + hours.ToString() + ":";
			if (minutes < 10)s += "0";
			s = s + minutes.ToString() + ":";
			if (seconds < 10)s += "0";
			s = s + seconds.ToString();

			return s;
		}
		#endregion

		#region GetMinimumDeserializingVersion()
		/// <summary>
		/// This method is used in serialization provess during saving.  It assumes that it
		/// is called by DTPro running under use of a specific version.  For example, DTPro Release
		/// 6.0 uses .NET library Version 1.0, as long as a server version is not used that can run
		/// under something else (like .NET Service Pack 1 ).
		/// </summary>
		/// <returns>Version of .NET library (e.g. 1.0) under which object being serialized can
		/// be de-serialized</returns>
		static public Version GetMinimumDeserializingLibraryVersion()
		{
			Version v = GlobalItems._currentAssemblyVersion;

			if (v.Equals(new Version(0, 0, 1, 0)))
				return new Version(0, 0, 1, 0);

			if (v.Equals(new Version(0, 0, 2, 0)))
				return new Version(0, 0, 2, 0);

			if (v.Equals(new Version(1, 0, 0, 0)))
				return new Version(0, 0, 2, 0);
			if (v.Equals(new Version(1, 1, 0, 0)))
				return new Version(0, 0, 2, 0);
			return new Version(0, 0, 2, 0);
		}
		#endregion

		#region GetMinimumSerializingLibraryVersion()
		/// <summary> 
		/// This is to be used to determine the minimum library version object must be serialized
		/// with for it to be de-serializable under current library.
		/// </summary>
		/// <returns>Minimum .NET library version required for de-serialization</returns>
		static public Version GetMinimumSerializingLibraryVersion()
		{
			Version v = GlobalItems._currentAssemblyVersion;

			if (v.Equals(new Version(0, 0, 1, 0)))
				return new Version(0, 0, 1, 0);

			if (v.Equals(new Version(0, 0, 2, 0)))
				return new Version(0, 0, 2, 0);

			if (v.Equals(new Version(1, 0, 0, 0)))
				return new Version(0, 0, 2, 0);
			if (v.Equals(new Version(1, 1, 0, 0)))
				return new Version(0, 0, 2, 0);
			return new Version(0, 0, 2, 0);
		}
		#endregion

		#region GetMinimumMFormatLoadingLibraryVersion
		/// <summary>
		/// Returns minimum version of library that can load files that have MFormat
		/// </summary>
		static public Version GetMinimumMFormatLoadingLibraryVersion()
		{
			Version v = GlobalItems._currentAssemblyVersion;
			
			if (v.Equals(new Version(1, 1, 0, 0)))
				return new Version(1, 1, 0, 0);
			
			// release 7 version assume they are loading from release 5.7 H1
			if (v.Equals(new Version(7, 0, 0, 0)))
				return new Version(5, 7, 1, 0);

			return new Version(1, 1, 0, 0);
		}
		#endregion

		#region GetMinimumMFormatLoadingLibraryVersionForLinearRegressionPredictors()
		static public Version GetMinimumMFormatLoadingLibraryVersionForLinearRegressionPredictors()
		{
			return new Version(5, 0, 0, 0);
		}
		#endregion

		#region GetMinimumMFormatSavingLibraryVersion
		/// <summary>
		///  Returns minimum version of library that can save files that have MFormat
		/// </summary>
		static public Version GetMinimumMFormatSavingLibraryVersion()
		{
			Version v = GlobalItems._currentAssemblyVersion;

			if (v.Equals(new Version(1, 1, 0, 0)))
				return new Version(1, 1, 0, 0);
			return new Version(1, 1, 0, 0);
		}
		#endregion

		#region SerializeVersionInfo
		/// <summary>
		/// Serializes information about library version.  That include version of library used
        /// to serialize object and the minimum version required for de-serializing.
		/// </summary>
		/// <param name="info">Provided by serialization engine</param>
		/// <param name="minimumDeserializingLibraryVersion">Result of GetMinimumDeserializingLibraryVersion
		/// function.</param>
		static public void SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(
			SerializationInfo info, Version minimumDeserializingLibraryVersion)
		{
			if (IamNTDKAssembly())
			{
				throw new Exception("Serialization functionality not available in NeuralTools Developer's Kit.");
			}

			info.AddValue(SERIALIZING_LIBRARY_VERSION, GlobalItems._currentAssemblyVersion);
			info.AddValue(MINIMUM_DESERIALIZING_LIBRARY_VERSION, minimumDeserializingLibraryVersion);
		}
		#endregion

		#region CheckBackwardForwardSerializationCompatibility
		/// <summary>
		/// Checks whether the version of the library with which object was serialized and the version
		/// of library under which it is being deserialized are backwards and forward compatible.
		/// </summary>
		/// <param name="info">Provided by serialization engine</param>
		/// <param name="className">Class name being de-serialized</param>
		/// <param name="minimumSerializingLibraryVersion">Result of GetMinimumSerializingLibraryVersion()
		/// function.</param>
		static public void CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(
			SerializationInfo info, string className, Version minimumSerializingLibraryVersion)
		{
			// Check backward compatibility
			Version serializingVersion = (Version)info.GetValue(SERIALIZING_LIBRARY_VERSION, typeof(Version));
			if (serializingVersion.CompareTo(minimumSerializingLibraryVersion) < 0)
			{
				throw (new SerializationException("Current neural net library version (" +
					GlobalItems._currentAssemblyVersion.ToString() + ") is not backward compatible with version " +
					serializingVersion.ToString() + " used while saving/serializing library object."));
			}

			// Check forward compatibility
			Version minimumDeserializingVersion = (Version)info.GetValue(MINIMUM_DESERIALIZING_LIBRARY_VERSION, typeof(Version));
			if (GlobalItems._currentAssemblyVersion.CompareTo(minimumDeserializingVersion) < 0)
			{
				throw (new SerializationException("Current neural net library version (" +
					GlobalItems._currentAssemblyVersion.ToString() + ") is not forward compatible with version used " +
					"while saving/serializing libary object."));
			}

		}
		#endregion

		#region Readable names of dependent variable categories: "DependentVariableCategoryIndexToString" and "DependentVariableCategoriesToCommaDelimitedString"
		/// <summary>
		/// Converts index of category in dependent variable to a number
		/// </summary>
		/// <param name="index">index of dependent variable category. first variable has index 0</param>
		/// <returns>Unique number representing the category index</returns>
		static public string DependentVariableCategoryIndexToString(int index)
		{
			return index.ToString("X2");
		}

		/// <summary>
		/// Converts categories names into comma delimited string
		/// </summary>
		/// <param name="categories">Vector oc categories whose names need to be converted</param>
		/// <returns>Comma-delimited string</returns>
		static public string DependentVariableCategoriesToCommaDelimitedString(VariableCategories categories)
		{
			string s = "";
			for (int i = 0; i < categories.Count - 1; i++)
			{
				s = s + DependentVariableCategoryIndexToString(i) + ",";
			}
			s += DependentVariableCategoryIndexToString(categories.Count - 1);

			return s;
		}
		#endregion

		#region Get20CharacterGuid
		/// <summary>
		/// Generates a guid string with 20 characters.  This will be enough to save say 10,000
		/// guids per second without running into much risk of overlapping guids.
		/// </summary>
		static public string Get20CharacterGuid()
		{
			long l1 = staticRandom.Next();
			byte[] ba = Guid.NewGuid().ToByteArray();
			Int32 mySeed = 0;
			int bigval = 1;
			System.Random r2 = null;
			int i;
			for (i = 0; i < 16; i++)
			{
				mySeed = bigval + ba[i];
				r2 = new Random(mySeed);
				bigval = r2.Next(1, 2147483392);
			}

			long l2 = bigval;
			long l3 = l1 * l2;
			return "G" + l3.ToString("0000000000000000000");
		}
		#endregion


		#region Save/Load Neural Net File - Original Format

		static public void SaveNeuralNetOrInformationOriginalFormat(string fileName, NeuralNet net, NeuralNetInformation info)
		{
			if (net != null)
			{
				if (net._disposedOf)
					throw new Exception("NeuralNet object disposed of");
				if (net._info._timesTrained == 0)
					throw new Exception("The neural net cannot be saved to file, since it hasn't been trained.");
			}

			int progress = 0;
			FileInfo outputFileInfo = null;
			FileStream outputFileStream = null;
			FileInfo engineFileInfo = null;
			FileStream engineFileStream = null;
			BinaryWriter bw = null;

			try
			{
				outputFileInfo = new FileInfo(fileName);
				outputFileStream = outputFileInfo.Open(FileMode.Create, FileAccess.Write, FileShare.Read);
				progress = 1;

				bw = new BinaryWriter(outputFileStream);
				progress = 2;

				if (net != null)
				{
					string tempDirectory = System.Environment.GetEnvironmentVariable("TEMP") + "\\";
					string tempNetSaveFileName;
					tempNetSaveFileName = tempDirectory + "NTLS_" + System.Guid.NewGuid().ToString();
					engineFileInfo = new FileInfo(tempNetSaveFileName);

					net._nEngine.ExecuteCommand("SAVE NETWORK = " + NameForNeuralEngine + " TO " + tempNetSaveFileName);
				}
				progress = 3;

				if (net != null)
				{
					engineFileStream = engineFileInfo.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
				}

				progress = 4;

				if (net == null)
					bw.Write((Int32)NEURAL_NET_INFO_FILE_IDENTIFIER);
				else
					bw.Write((Int32)NEURAL_NET_FILE_IDENTIFIER);
				long tempLength = (net == null) ? (0) : (engineFileStream.Length);
				FileHeader fileHeader = new FileHeader(GlobalItems._currentAssemblyVersion,
					GetMinimumDeserializingLibraryVersion(), tempLength);
				BinaryFormatter formatter = new BinaryFormatter();
				formatter.AssemblyFormat = FormatterAssemblyStyle.Simple;

				formatter.Serialize(outputFileStream, fileHeader);
				formatter.Serialize(outputFileStream, info);

				byte[] buffer;
				if (net != null)
				{
					buffer = new byte[engineFileStream.Length];
					engineFileStream.Read(buffer, 0, (int)engineFileStream.Length);
					outputFileStream.Write(buffer, 0, (int)engineFileStream.Length);
				}
			}
			catch
			{
				if (progress > 0)
				{
					outputFileStream.Close();
					outputFileInfo.Delete();
				}
				throw;
			}
			finally
			{
				if (net != null && progress > 3)
					engineFileStream.Close();

				if (net != null && progress > 2)
					engineFileInfo.Delete();
				if (progress > 1)
					bw.Close();
				if (progress > 0)
					outputFileStream.Close();
			}
		}

		#endregion

		#region Save/Load Neural Net File - MFormat

		static public void SaveNeuralNetOrInformation(string fileName, NeuralNet net, NeuralNetInformation info)
		{
			if (net != null)
			{
				if (net._disposedOf)
					throw new Exception("NeuralNet object disposed of");
				if (net._info._timesTrained == 0)
					throw new Exception("The neural net cannot be saved to file, since it hasn't been trained.");
			}

			int progress = 0;
			FileInfo engineFileInfo = null;
			FileStream engineFileStream = null;

			try
			{
				MStructure headerStructure = new MStructure(MSTRUCTURE_ID_FILE_HEADER);
				headerStructure.AddMField(MFIELD_ID_SAVING_LIB_VERSION, BytesFromVersion(Assembly.GetExecutingAssembly().GetName().Version));
				if (info.NetType == NetType.NumericPredictorLinearRegression)
				{
					headerStructure.AddMField(MFIELD_ID_MIN_LOADING_LIB_VERSION, BytesFromVersion(GetMinimumMFormatLoadingLibraryVersionForLinearRegressionPredictors()));
				}
				else
				{
					headerStructure.AddMField(MFIELD_ID_MIN_LOADING_LIB_VERSION, BytesFromVersion(GetMinimumMFormatLoadingLibraryVersion()));
				}

				MStructure infoStructure = info.GetMStructure(MSTRUCTURE_ID_NET_INFO);

				MStructure engineStructure = null;
				if(net != null && info.NetType != NetType.NumericPredictorLinearRegression)
				{
					string tempDirectory = System.Environment.GetEnvironmentVariable("TEMP") + "\\";
					string tempNetSaveFileName;
					tempNetSaveFileName = tempDirectory + "NTLS_" + System.Guid.NewGuid().ToString();
					engineFileInfo = new FileInfo(tempNetSaveFileName);
					net._nEngine.ExecuteCommand("SAVE NETWORK = " + NameForNeuralEngine + " TO " + tempNetSaveFileName);

					progress = 1;
					engineFileStream = engineFileInfo.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
					progress = 2;
					byte[] engineBytes = new byte[engineFileStream.Length];
					engineFileStream.Read(engineBytes, 0, (int)engineFileStream.Length);

					engineStructure = new MStructure(MSTRUCTURE_ID_ENGINE);
					engineStructure.AddMField(MFIELD_ID_ENGINE_BYTES, engineBytes);
				}

				MStructures structures = new MStructures();
				structures.AddExisting(headerStructure);
				structures.AddExisting(infoStructure);
				if(net != null && info.NetType != NetType.NumericPredictorLinearRegression)
					structures.AddExisting(engineStructure);

				if (net == null)
					structures.SaveToFile(fileName, NEURAL_NET_INFO_MFORMAT_FILE_ID);
				else
					structures.SaveToFile(fileName, NEURAL_NET_MFORMAT_FILE_ID);
			}
			finally
			{
				if (net != null && progress > 1)
					engineFileStream.Close();
				if (net != null && progress > 0)
					engineFileInfo.Delete();
			}
		}

		#endregion #region Save/Load Neural Net File - MFormat

		#region LoadNeuralNetOrInformation
		/// <summary>
		/// Loades either neural net or neural net information or both from a given file.  Back door used by
		/// CheckFile method of either NeuralNet, or NeuralNetInformation.  These methods usually
		/// throw exceptions when they encounter problems reading the file.
		/// </summary>
		/// <param name="fileName">Filename from which to restore network or network information</param>
		/// <param name="loadNN">Whether to load neural net as well</param>
		/// <returns>Depending on value of loadNN parameter either neural net, or neural net
		/// information is returned</returns>
		static public object LoadNeuralNetOrInformation(string fileName, bool loadNN)
		{
			string s = "";
			FileInfo fileInfoEngine = null;
			FileStream fileStreamEngine = null;
			int iprogress;
			

			CheckFileMessage cfm = CheckFile(fileName, loadNN, ref s);
			if (cfm != CheckFileMessage.FileOK)
				throw (new IOException("Error loading neural net file: " + s));			     

			NeuralNet nn = null;
			if (loadNN)
			{
				nn = new NeuralNet();				
			}
			NeuralNetInformation nni = null;
			iprogress = 0;

			try
			{
				int formatId = 0;
				MStructures structures = null;
				if (loadNN)
					structures = MStructures.LoadFromFile(fileName, -1, ref formatId);
				else
					structures = MStructures.LoadFromFile(fileName, 2, ref formatId);

				nni = new NeuralNetInformation(structures[MSTRUCTURE_ID_NET_INFO]);
				if (loadNN)
					nn._info = nni;

				if (loadNN && nni.NetType != NetType.NumericPredictorLinearRegression)
				{
					string tempDirectory = System.Environment.GetEnvironmentVariable("TEMP") + "\\";
					string tempNetSaveFileName;
					tempNetSaveFileName = tempDirectory + "NTLS_" + System.Guid.NewGuid().ToString();
					fileInfoEngine = new FileInfo(tempNetSaveFileName);
					fileStreamEngine = fileInfoEngine.Open(FileMode.Create, FileAccess.Write, FileShare.Read);
					iprogress = 1;


					MStructure engineStructure = structures[MSTRUCTURE_ID_ENGINE];
					byte[] engineBytes = engineStructure.GetFieldBytes(MFIELD_ID_ENGINE_BYTES);

					fileStreamEngine.Write(engineBytes, 0, engineBytes.Length);

					fileStreamEngine.Close();

					nn.ConstructAndInitializeNeuralEngine();
					nn._nEngine.ExecuteCommand("RESTORE NETWORK = " + NameForNeuralEngine + " FROM " + tempNetSaveFileName);
				}
			}
			finally
			{
				if (iprogress > 0)
				{
					fileStreamEngine.Close();
					fileInfoEngine.Delete();
				}
			}

			if (loadNN)
				return nn;
			else
				return nni;
		}
		#endregion

		#region LoadNeuralNetOrInformation
		/// <summary>
		/// Loades either neural net or neural net information or both from a given file.  Back door used by
		/// CheckFile method of either NeuralNet, or NeuralNetInformation.  These methods usually
		/// throw exceptions when they encounter problems reading the file.
		/// </summary>
		/// <param name="fileName">Filename from which to restore network or network information</param>
		/// <param name="loadNN">Whether to load neural net as well</param>
		/// <returns>Depending on value of loadNN parameter either neural net, or neural net
		/// information is returned</returns>
		static public object LoadNeuralNetOrInformationOriginalFormat(string fileName, bool loadNN)
		{
			NeuralNet nn = null;
			if (loadNN)
			{
				nn = new NeuralNet();
			}
			NeuralNetInformation nni = null;

			int iprogress = 0;

			FileInfo fileInfo = null;
			FileInfo fileInfoEngine = null;
			FileStream fileStream = null;
			FileStream fileStreamEngine = null;
			BinaryReader br = null;

			try
			{
				fileInfo = new FileInfo(fileName);
				fileStream = fileInfo.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
				iprogress = 1;
				br = new BinaryReader(fileStream);			
				iprogress = 2;

				if (fileInfo.Length < 4)
				{
					
					throw (new IOException("Failed attempt to load neural net/ neural net information " + "from file that is too short to be a neural net file"));
				}
				int ID = br.ReadInt32();
				if (loadNN)
				{
					if (ID != NEURAL_NET_FILE_IDENTIFIER)
					{

						throw (new IOException("Failed attempt to load neural net from file that does not contain " +
							"one"));
					}
				}
				else
				{
					if (ID != NEURAL_NET_FILE_IDENTIFIER && ID != NEURAL_NET_INFO_FILE_IDENTIFIER)
					{
						throw (new IOException("Failed attempt to load neural net information from file that does not contain " +
							"it"));
					}
				}
				iprogress = 3;

				BinaryFormatter formatter = new BinaryFormatter();
				formatter.AssemblyFormat = FormatterAssemblyStyle.Full;
				formatter.Binder = new NTSerializationBinder();

				FileHeader fileHeader = (FileHeader)formatter.Deserialize(fileStream);
				iprogress = 4;

				nni = (NeuralNetInformation)formatter.Deserialize(fileStream);
				if (loadNN)
					nn._info = nni;
				iprogress = 5;

				if (loadNN)
				{
					string tempDirectory = System.Environment.GetEnvironmentVariable("TEMP") + "\\";
					string tempNetSaveFileName;
					tempNetSaveFileName = tempDirectory + "NTLS_" + System.Guid.NewGuid().ToString();
					fileInfoEngine = new FileInfo(tempNetSaveFileName);
					fileStreamEngine = fileInfoEngine.Open(FileMode.Create, FileAccess.Write, FileShare.Read);
					iprogress = 6;

					long engineFileLength = fileHeader.EngineFileStreamLength;
					byte[] buffer = new byte[engineFileLength];

					fileStream.Read(buffer, 0, (int)engineFileLength);

					fileStreamEngine.Write(buffer, 0, (int)engineFileLength);


					fileStreamEngine.Close();

					nn.ConstructAndInitializeNeuralEngine();
					nn._nEngine.ExecuteCommand("RESTORE NETWORK = " + NameForNeuralEngine + " FROM " + tempNetSaveFileName);
				}
			}
			finally
			{
				if (iprogress > 5)
				{
					fileStreamEngine.Close();
					fileInfoEngine.Delete();
				}
				if (iprogress > 1)
					br.Close();
				if (iprogress > 0)
					fileStream.Close();
			}
			if (loadNN)
				return nn;
			else
				return nni;
		}
		#endregion

		#region CheckFileOriginalFormat
		static public CheckFileMessage CheckFileOriginalFormat(string filePath, bool lookingForNeuralNetFile)
		{
			if (!File.Exists(filePath))
			{
				return CheckFileMessage.FileDoesNotExist;
			}

			FileInfo fileInfo = null;
			FileStream fileStream = null;
			BinaryReader br = null;

			try
			{
				fileInfo = new FileInfo(filePath);
				fileStream = fileInfo.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
			}
			catch
			{
				return CheckFileMessage.FileNotAccessible;
			}
			finally
			{
				if (fileStream != null)
					fileStream.Close();
			}

			try
			{
				fileInfo = new FileInfo(filePath);
				fileStream = fileInfo.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
				br = new BinaryReader(fileStream);
				if (fileInfo.Length < 4)
				{
					return CheckFileMessage.FileInWrongFormat;
				}
				int ID = br.ReadInt32();
				if (lookingForNeuralNetFile)
				{
					if (ID != NEURAL_NET_FILE_IDENTIFIER)
					{
						return CheckFileMessage.FileInWrongFormat;
					}
				}
				else
				{
					if (ID != NEURAL_NET_FILE_IDENTIFIER && ID != NEURAL_NET_INFO_FILE_IDENTIFIER)
					{
						return CheckFileMessage.FileInWrongFormat;
					}
				}
			}
			finally
			{
				if (br != null)
					br.Close();
				if (fileStream != null)
					fileStream.Close();
			}

			try
			{
				NeuralNetInformation nni = NeuralNetInformation.Load(filePath);
			}
			catch (Exception e)
			{
				if (e.InnerException != null)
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
		}
		#endregion CheckFileOriginalFormat



		#region CheckFile
		static public CheckFileMessage CheckFile(string filePath, bool lookingForNeuralNetFile, ref string errorMessage)
		{
			if (!File.Exists(filePath))
			{
				errorMessage = "File does not exist";
				return CheckFileMessage.FileDoesNotExist;
			}

			FileInfo fileInfo = null;
			FileStream fileStream = null;
			BinaryReader br = null;

			try
			{
				fileInfo = new FileInfo(filePath);
				fileStream = fileInfo.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
			}
			catch
			{
				errorMessage = "File is not accessible.";
				return CheckFileMessage.FileNotAccessible;
			}
			finally
			{
				if (fileStream != null)
					fileStream.Close();
			}

			try
			{
				fileInfo = new FileInfo(filePath);
				fileStream = fileInfo.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
				br = new BinaryReader(fileStream);
				if (fileInfo.Length < 4)
				{
					errorMessage = "File is to short to be a valid neural net file.";
					return CheckFileMessage.FileInWrongFormat;
				}
				int ID = br.ReadInt32();

				if (ID == NEURAL_NET_FILE_IDENTIFIER || ID == NEURAL_NET_INFO_FILE_IDENTIFIER)
				{
					errorMessage = "File is saved on original format used by NeuralTools 1.0.0.  It cannot be read by NeuralToold Developer's Kit.";
					return CheckFileMessage.OriginalFormat;
				}
				else if (ID != 225522) 
				{
					errorMessage = "File does not appear to be in the format used by NeuralTools.";
					return CheckFileMessage.FileInWrongFormat;
				}
			}
			finally
			{
				if (br != null)
					br.Close();
				if (fileStream != null)
					fileStream.Close();
			}

			MStructures structures = null;
			int formatId = 0;
			try
			{
				structures = MStructures.LoadFromFile(filePath, 2, ref formatId);
			}
			catch
			{
				errorMessage = "File cannot be read by this version of Galvator product.  The product may need to be upgraded.";
				return CheckFileMessage.FileVersionProblem;
			}

			if (lookingForNeuralNetFile)
			{
				if (formatId != NEURAL_NET_MFORMAT_FILE_ID)
				{
					errorMessage = "The file is not a neural net file.";
					return CheckFileMessage.FileInWrongFormat;
				}
			}
			else
			{
				if (formatId != NEURAL_NET_MFORMAT_FILE_ID && formatId != NEURAL_NET_INFO_MFORMAT_FILE_ID)
				{
					errorMessage = "The file does not contain neural net or information about neural net.";
					return CheckFileMessage.FileInWrongFormat;
				}
			}


			MStructure headerStructure = structures[MSTRUCTURE_ID_FILE_HEADER];
			Version savingLibraryVersion = BytesToVersion(headerStructure.GetFieldBytes(
				MFIELD_ID_SAVING_LIB_VERSION));
			Version minLoadingLibraryVersion = BytesToVersion(headerStructure.GetFieldBytes(
				MFIELD_ID_MIN_LOADING_LIB_VERSION));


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
		}
		#endregion CheckFile

		#region Bytes-X-X-Bytes
		static public byte[] BytesFromBoolean(bool b)
		{
			MemoryStream ms = new MemoryStream();
			BinaryWriter bw = new BinaryWriter(ms);
			bw.Write(b);
			bw.Close();
			ms.Close();
			return ms.ToArray();
		}
		static public byte[] BytesFromDouble(double d)
		{
			MemoryStream ms = new MemoryStream();
			BinaryWriter bw = new BinaryWriter(ms);
			bw.Write(d);
			bw.Close();
			ms.Close();
			return ms.ToArray();
		}
		static public byte[] BytesFromInt32(Int32 i)
		{
			MemoryStream ms = new MemoryStream();
			BinaryWriter bw = new BinaryWriter(ms);
			bw.Write(i);
			bw.Close();
			ms.Close();
			return ms.ToArray();
		}
		static public byte[] BytesFromString(string s)
		{
			MemoryStream ms = new MemoryStream();
			BinaryWriter bw = new BinaryWriter(ms);
			bw.Write(s);
			bw.Close();
			ms.Close();
			return ms.ToArray();
		}
		static public byte[] BytesFromVersion(Version v)
		{
			MemoryStream ms = new MemoryStream();
			BinaryWriter bw = new BinaryWriter(ms);
			int major = v.Major;
			int minor = v.Minor;
			int build = v.Build;
			int revision = v.Revision;

			bw.Write(major);
			bw.Write(minor);
			bw.Write(build);
			bw.Write(revision);

			bw.Close();
			ms.Close();
			return ms.ToArray();
		}

		static public bool BytesToBoolean(byte[] theBytes)
		{
			bool b = false;
			MemoryStream ms = new MemoryStream(theBytes);
			BinaryReader br = new BinaryReader(ms);
			b = br.ReadBoolean();
			br.Close();
			ms.Close();
			return b;
		}
		static public double BytesToDouble(byte[] theBytes)
		{
			double d = 0;
			MemoryStream ms = new MemoryStream(theBytes);
			BinaryReader br = new BinaryReader(ms);
			d = br.ReadDouble();
			br.Close();
			ms.Close();
			return d;
		}
		static public Int32 BytesToInt32(byte[] theBytes)
		{
			Int32 i = 0;
			MemoryStream ms = new MemoryStream(theBytes);
			BinaryReader br = new BinaryReader(ms);
			i = br.ReadInt32();
			br.Close();
			ms.Close();
			return i;
		}
		static public string BytesToString(byte[] theBytes)
		{
			string s = null;
			MemoryStream ms = new MemoryStream(theBytes);
			BinaryReader br = new BinaryReader(ms);
			s = br.ReadString();
			br.Close();
			ms.Close();
			return s;
		}
		static public Version BytesToVersion(byte[] theBytes)
		{
			MemoryStream ms = new MemoryStream(theBytes);
			BinaryReader br = new BinaryReader(ms);
			int major = br.ReadInt32();
			int minor = br.ReadInt32();
			int build = br.ReadInt32();
			int revision = br.ReadInt32();
			br.Close();
			ms.Close();
			return new Version(major, minor, build, revision);
		}
		#endregion #region Bytes-X-X-Bytes 

		#region GetGalvatorSystemDirectory and GetGalvatorMainDirectory

		static public string GetGalvatorSystemDirectory()
		{
			string result;
			try
			{
				Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\Galvator");
				result = Convert.ToString(key.GetValue("System Directory"));
				key.Close();
				if (result.EndsWith("\\"))
				{
					result = result.Substring(0, result.Length - 1);
				}
			}
			catch
			{
				result = "";
			}
			if (result == null)
				result = "";
			return result;
		}

		static public string GetGalvatorMainDirectory()
		{
			string s;
			try
			{
				Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\Galvator");
				s = Convert.ToString(key.GetValue("Main Directory"));
				key.Close();
				if (s.EndsWith("\\"))
				{
					s = s.Substring(0, s.Length - 1);
				}
			}
			catch
			{
				s = "";
			}
			if (s == null)
				s = "";
			return s;
		}
		#endregion #region GetGalvatorSystemDirectory and GetGalvatorMainDirectory

	}
}
