using System;
using System.Windows.Forms;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Contains information about a neural net, that is not neural net data or neural net components.
	/// </summary>
	[Serializable]
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class NeuralNetInformation:
		INeuralNetInformation, ISerializable
	{	

		internal NetType _typeOfNet;
		internal ProcedureInput _originalTrainingInput;
		internal string _name;
		internal string _description;
		internal string _guidOfLastTrainingSession;
		internal int _timesTrained;
		internal int _mlfnNumberOfNodesLayer1;
		internal int _mlfnNumberOfNodesLayer2;

		internal bool _trainingInProgressFlag;
		//Needed for AddIns Wizard only:

		private const int _typeOfNet_id = 1;
		private const int _name_id = 2;
		private const int _description_id = 3;
		private const int _guidOfLastTrainingSession_id = 4;
		private const int _timesTrained_id = 5;
		private const int _mlfnNumberOfNodesLayer1_id = 6;
		private const int _mlfnNumberOfNodesLayer2_id = 7;

		private const int _originalTrainingInput_id = 1001;

		internal bool InvariantNeuralNetInformation()
		{			
			return true;
		}
		
		/// <summary>
		/// For internal and testing use only.
		/// </summary>
		/// <param name="info"></param>
		/// <returns></returns>
		public bool IsEqual(NeuralNetInformation info)
		{
			if (_typeOfNet != info._typeOfNet)
			{
				return false;
			}
			
			if (_originalTrainingInput != null && 
				!((TrainingInput)_originalTrainingInput).IsEqual((TrainingInput)info._originalTrainingInput) )
			{
				return false;
			}

			if (!_name.Equals(info._name))
			{
				return false;
			}
			if (!_description.Equals(info._description))
			{
				return false;
			}
			if (!_guidOfLastTrainingSession.Equals(info._guidOfLastTrainingSession))
			{
				return false;
			}
			if (_timesTrained != info._timesTrained)
			{
				return false;
			}
			
			if (_mlfnNumberOfNodesLayer1 != info._mlfnNumberOfNodesLayer1)
			{
				return false;
			}
			if (_mlfnNumberOfNodesLayer2 != info._mlfnNumberOfNodesLayer2)
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// For use by the marshaler only.
		/// </summary>
		public void GetObjectData(
			SerializationInfo info,
			StreamingContext sc)
		{

			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, 
				Utilities.GetMinimumDeserializingLibraryVersion());

			//in V3, changed from enum to int (versions 1 and 2 had enum which serialized as string)
			int enumAsInt = (int)_typeOfNet;
			info.AddValue("_typeOfNet", enumAsInt);
			info.AddValue("_originalTrainingInput", _originalTrainingInput);
			
			info.AddValue("_name", _name);
			info.AddValue("_description", _description);
			info.AddValue("_guidOfLastTrainingSession", _guidOfLastTrainingSession);
			info.AddValue("_timesTrained", _timesTrained);

			info.AddValue("_mlfnNumberOfNodesLayer1", _mlfnNumberOfNodesLayer1);
			info.AddValue("_mlfnNumberOfNodesLayer2", _mlfnNumberOfNodesLayer2);
		}

		/// <summary>
		/// Internal use only.
		/// </summary>
		/// <param name="mStructureID"></param>
		/// <returns></returns>
		internal MStructure GetMStructure(int mStructureID)
		{
			MStructure theStructure = new MStructure(mStructureID);

			int enumAsInt = (int)_typeOfNet;
			theStructure.AddMField(_typeOfNet_id, Utilities.BytesFromInt32(enumAsInt));
			theStructure.AddMField(_name_id, Utilities.BytesFromString(_name));
			theStructure.AddMField(_description_id, Utilities.BytesFromString(_description));
			theStructure.AddMField(_guidOfLastTrainingSession_id, Utilities.BytesFromString(_guidOfLastTrainingSession));
			theStructure.AddMField(_timesTrained_id, Utilities.BytesFromInt32(_timesTrained));
			theStructure.AddMField(_mlfnNumberOfNodesLayer1_id, Utilities.BytesFromInt32(_mlfnNumberOfNodesLayer1));
			theStructure.AddMField(_mlfnNumberOfNodesLayer2_id, Utilities.BytesFromInt32(_mlfnNumberOfNodesLayer2));

			TrainingInput originalTrainingInput = (TrainingInput)_originalTrainingInput;
			if (originalTrainingInput != null)
				theStructure.ChildStructures.AddExisting(
					originalTrainingInput.GetMStructure(_originalTrainingInput_id) );
			
			return theStructure;
		}

		/// <summary>
		/// Constructs a NeuralNetInformation object.  The arguments of the constructor specify the type of
		/// neural net that the user should construct, so that objects of the NeuralNetInformation class
		/// may not be created directly.  If you are familiar only with the COM interface, you may 
		/// view the NeuralNetInformation constructor as having a procId of 1 and an arguments list
		/// of arguments:
		/// TypeOfNeuralNetIdentifier. 
		/// </summary>
		/// <param name="typeOfNet">The type of neural net desired.</param>
        public NeuralNetInformation(NetType typeOfNet)
		{
			_typeOfNet = typeOfNet;
			InitializeNeuralNetInformation(null, null);
		}

		/// <summary>
		/// For use by the Deserializer only. 
		/// 
		/// Below, we use the "backup method" of reading in data from a serialization object, just in case users manually
		/// modify the serialization and change the order of variable serialization for existing files (or just
		/// don't know that if they write new rules with the NTDK they must be sorted alphabetically by category name,
		/// which implies that deserialization order would change).
		/// </summary>
		/// <param name="info"></param>
		/// <param name="sc"></param>
		internal NeuralNetInformation(
			SerializationInfo info,
			StreamingContext sc)
		{
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(),
				Utilities.GetMinimumSerializingLibraryVersion());

			InitializeNeuralNetInformation(info, null);
		}

		/// <summary>
		/// Internal use only.
		/// </summary>
		internal NeuralNetInformation(MStructure theStructure)
		{
			InitializeNeuralNetInformation(null, theStructure);
		}

		private void InitializeNeuralNetInformation(SerializationInfo info, MStructure theStructure)
		{
			if (info == null && theStructure == null) //Does not need to be private-- can be created from User-level API
			{
				_originalTrainingInput = null;
				_name = "Neural Net";
				_description = "";
				_guidOfLastTrainingSession = "";
				_timesTrained = 0;
				_mlfnNumberOfNodesLayer1 = 0;
				_mlfnNumberOfNodesLayer2 = 0;
			}
			else if (info != null)
			{
				//Created from the serialized XML (SOAP) format

				//in V3, changed from enum to int (versions 1 and 2 had enum which serialized as string)

				if (Utilities.NameExists(info, "_typeOfNet"))
				{
					int enumAsInt = info.GetInt32("_typeOfNet");
					_typeOfNet = (NetType)enumAsInt;
				}
				else
				{
					_typeOfNet = NetType.CategoryPredictorPnn;
				}

				//_originalTrainingInput was not serialized before V2
				if (Utilities.NameExists(info, "_originalTrainingInput"))
				{
					_originalTrainingInput = (TrainingInput)info.GetValue("_originalTrainingInput", typeof(TrainingInput));
				}
				else
				{
					_originalTrainingInput = null;
				}

				if (Utilities.NameExists(info, "_name"))
				{
					_name = info.GetString("_name");
				}
				else
				{
					_name = "Neural Net";
				}

				if (Utilities.NameExists(info, "_description"))
				{
					_description = info.GetString("_description");
				}
				else
				{
					_description = "";
				}

				if (Utilities.NameExists(info, "_guidOfLastTrainingSession"))
				{
					_guidOfLastTrainingSession = info.GetString("_guidOfLastTrainingSession");
				}
				else
				{
					_guidOfLastTrainingSession = "";
				}

				if (Utilities.NameExists(info, "_timesTrained"))
				{
					_timesTrained = info.GetInt32("_timesTrained");
				}
				else
				{
					_timesTrained = 0;
				}

				if (Utilities.NameExists(info, "_mlfnNumberOfNodesLayer1"))
				{
					_mlfnNumberOfNodesLayer1 = info.GetInt32("_mlfnNumberOfNodesLayer1");
				}
				else
				{
					_mlfnNumberOfNodesLayer1 = 0;
				}
				if (Utilities.NameExists(info, "_mlfnNumberOfNodesLayer2"))
				{
					_mlfnNumberOfNodesLayer2 = info.GetInt32("_mlfnNumberOfNodesLayer2");
				}
				else
				{
					_mlfnNumberOfNodesLayer2 = 0;
				}
			}
			else if (theStructure != null)
			{
				//Created from the binary "M" format (used in relational databases)

				_typeOfNet = (NetType)Utilities.BytesToInt32(theStructure.GetFieldBytes(_typeOfNet_id));
				_name =  Utilities.BytesToString(theStructure.GetFieldBytes(_name_id));
				_description =  Utilities.BytesToString(theStructure.GetFieldBytes(_description_id));
				_guidOfLastTrainingSession =  Utilities.BytesToString(theStructure.GetFieldBytes(_guidOfLastTrainingSession_id));
				_timesTrained = Utilities.BytesToInt32(theStructure.GetFieldBytes(_timesTrained_id));
				_mlfnNumberOfNodesLayer1 = Utilities.BytesToInt32(theStructure.GetFieldBytes(_mlfnNumberOfNodesLayer1_id));
				_mlfnNumberOfNodesLayer2 = Utilities.BytesToInt32(theStructure.GetFieldBytes(_mlfnNumberOfNodesLayer2_id));
				_originalTrainingInput = new TrainingInput(theStructure.ChildStructures[_originalTrainingInput_id]);
			}
		} 

		/// <summary>
		/// <p>Saves the NeuralNetInformation object to a Galvator .tpdt file, given the complete 
		/// file path in the parameter <paramref>fileName</paramref>.
		/// </summary>
		/// <param name="fileName">Complete file name and directory path for saving 
		/// the NeuralNet</param>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public void Save(string fileName)
		{
			Utilities.SaveNeuralNetOrInformation(fileName, null, this);
		}

		/// <summary>
		/// <p>Returns a NeuralNetInformation object, native to NTDK, that is saved in a Galvator
		/// .tpdt file.
		/// <p>Deserialization (loading) is possible from any Galvator .tpdt file version 1.0 or 2.0.
		/// 
		/// </summary>
		/// <param name="fileName">Complete file path for the Galvator .tpdt file to be loaded.</param>
		/// <returns>A NeuralNetInformation object, native to NTDK, that is saved in a Galvator
		/// .tpdt file.</returns>
		public static NeuralNetInformation Load(string fileName)
		{
			return (NeuralNetInformation)Utilities.LoadNeuralNetOrInformation(fileName, false);
		}
		
		/// <summary>
		/// <p>Load the original file format, used in NTE 1.0
		/// 
		/// </summary>
		/// <param name="fileName">Complete file path for the Galvator .tpdt file to be loaded.</param>
		/// <returns>A NeuralNetInformation object, native to NTDK, that is saved in a Galvator
		/// .tpdt file.</returns>
		public static NeuralNetInformation LoadOriginalFormat(string fileName)
		{
			if (Utilities.IamNTDKAssembly())
			{
				throw new Exception("Original neural net file format (used in NeuralTools for Excel 1.0.0) not supported in NTDK");
			}
			return (NeuralNetInformation)Utilities.LoadNeuralNetOrInformationOriginalFormat(fileName, false);
		}

		/// <summary>
		/// Internal use only.
		/// </summary>
		public static CheckFileMessage CheckFile(string filePath)
		{
			string discard = "";
			return Utilities.CheckFile(filePath, false, ref discard);
		}

		/// <summary>
		/// The neural net type for this information object.
		/// </summary>
		public NetType NetType
		{
			get
			{
				return _typeOfNet;
			}
		}

		/// <summary>
		/// <p>The neural net name.
		/// <p>This is not semantically used in NTDK except in translation functions (see below), 
		/// so users who create their own whiteboard fields or other data structures can set this
		/// to anything they want.
		/// <p>When used in the translation function GetNeuralNetInformationFromGalvatorIntegratedCombinedFile(), 
		/// this cannot be set to length == 0 or length > 32767 (and if you attempt to set it
		/// to length 0, then it gets set to the default name e.g. "Neural Net", if this occurs during
		/// execution of the translation function; the user can of course then change the name to
		/// length 0).
		/// </summary>
		public string Name
		{
			get
			{
				return _name;
			}
			set
			{
				if (value == null) 
				{
					throw new ArgumentNullException("Value of Name property of NeuralNetInformation");
				}
				if (value.Length == 0 || value.Length > 32767)
				{
					throw new ArgumentException("Value of Name property of NeuralNetInformation");
				}

				_name = (string)value;
			}
		}

		/// <summary>
		/// The neural net description.
		/// <p>This is not semantically used in the NTDK, so users who create their own whiteboard fields or other
		/// data structures can set this to anything they want, including created e.g. blank strings (length 0)
		/// or too-long strings (length >32767).  (However, "<>" are not allowed as in all string fields in Galvator
		/// serialized formats.)
		/// </summary>
		public string Description
		{
			get
			{
				return _description;
			}
			set
			{
				if (value == null || value.Length > 32767)
				{
					throw new ArgumentNullException("Value of Description property of NeuralNet");
				}

				_description = (string)value;
			}
		}

		/// <summary>
		/// <p>Returns the string-encoded GuidOfLastTrainingSession, which or can be used to 
		/// sort runs in tables so that the runs all the training session are sorted 
		/// adjacent to each other.
		/// <p>This shows the GUID of the LAST set of runs;
		/// if a set of runs is interrupted before completion, then the GUID of the interrupted run is 
		/// cleared and lost forever--this is not expected to be a problem since runs are not as expensive
		/// as trainings.
		/// <p>This property is no settable because its value is automatically and always set at the beginning
		/// of training.
		///
		/// 
		/// </summary>
		public string GuidOfLastTrainingSession
		{
			get
			{
				return _guidOfLastTrainingSession;
			}
		}
	
		/// <summary>
		/// <p>The number of nodes in layer 1, for any Multi-Layer Feedforward Net (MLFN).
		/// <p>Use 0, or don't change this setting, if you want automatic determination of the # of nodes;
		/// this will use the semi-automatic determination by specifyingMinIterationsFinalQcMlfn,
		/// if the user has not changed that setting from its default (zero), or the fully-automatic QC approach.
		/// <p>Use a value >= 1 (not guaranteed) if you want the MLFN to use the specified number of nodes
		/// instead (this will be ignored if a larger MLFN is needed, if this MLFN creates a degenerate
		/// prediction, if you try this for a CatPredPnnGmdh, or if all layers will not fit within 
		/// the global layer total--see the User Guide).
		/// <p>This can only be changed before training.  If you return a value before training, it is ">= 0".
		/// <p>This value can only be set if _timesTrained == 0.
		/// </summary>
		public int MlfnNumberOfNodesLayer1
		{
			get
			{
				return _mlfnNumberOfNodesLayer1;
			}
			set
			{
				if (_timesTrained > 0)
				{
					throw new Exception("The neural net has already been trained, and the number " +
						"of nodes cannot be changed.");
				}
				if (_trainingInProgressFlag)
				{
					throw new Exception("The neural net is beeing trained, and the number of nodes " +
						"cannot be changed.");
				}
				if(value < 0)
				{
					throw new ArgumentException("Value of MlfnNumberOfNodesLayer1 property of NeuralNet");
				}

				_mlfnNumberOfNodesLayer1 = (int)value;
			}
		}

		/// <summary>
		/// <p>As with MlfnNumberOfNodesLayer1 above, except this is for Layer 2 of the MLFN.
		/// </summary>
		public int MlfnNumberOfNodesLayer2
		{
			get
			{
				return _mlfnNumberOfNodesLayer2;
			}
			set
			{
				if (_timesTrained > 0)
				{
					throw new Exception("The neural net has already been trained, and the number " +
						"of nodes cannot be changed.");
				}
				if (_trainingInProgressFlag)
				{
					throw new Exception("The neural net is beeing trained, and the number of nodes " +
						"cannot be changed.");
				}
				if(value < 0)
				{
					throw new ArgumentException("Value of MlfnNumberOfNodesLayer2 property of NeuralNet");
				}
				_mlfnNumberOfNodesLayer2 = (int)value;
			}
		}

		/// <summary>
		/// <p>This returns a copy of the TrainingInput that was passed to the last training of this NN; 
		/// the NeuralNetInformation or NeuralNet.
		/// object is updated with training information.
		/// <p>Do not use this method if you are training multicore or multithreaded.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public TrainingInput GetCopyOfOriginalTrainingInput()
		{
			if (_timesTrained == 0)
			{
				throw new Exception("The neural net has not been trained.");
			}
			return (TrainingInput)_originalTrainingInput.Copy();
		}

	} //end 

	/// <summary>
	/// This allows v2.0 and above to fix assembly versions in messed up and unmessed up
	/// cases. Only the library's own types and the framework types its saved objects hold are
	/// admitted; any other type a file names is refused.
	/// </summary>
	internal class NTSerializationBinder: SerializationBinder
	{
		// Version stamps, the hashtables and lists of the named-object lists, and the hashtables'
		// culture-aware key comparer with what it holds.
		private static readonly Type[] _frameworkTypesInFiles = new Type[] {
			typeof(Version), typeof(System.Collections.Hashtable), typeof(System.Collections.ArrayList),
			StringComparer.Create(System.Globalization.CultureInfo.InvariantCulture, true).GetType(),
			typeof(System.Globalization.CompareInfo), typeof(System.Globalization.CompareOptions),
			typeof(System.Globalization.SortVersion), typeof(Guid) };

		public override System.Type BindToType(string assemblyName, string typeName)
		{
			System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
			string version = assembly.GetName().Version.ToString();
			string productNameInAssemblyManifest = assembly.GetName().Name;
			string cultureName = "neutral";
			string publicKeyToken = "048511af3aa46d20";

			if (assemblyName.StartsWith("Galvator.DecisionTools.NeuralNets")
				|| assemblyName.StartsWith("Galvator.DecisionTools.NTDK"))
			{
				assemblyName = productNameInAssemblyManifest
					+ ", Version="
					+ version
					+ ", Culture="
					+ cultureName
					+ ", PublicKeyToken="
					+ publicKeyToken;
			}

			System.Type type = Type.GetType(typeName + ", " + assemblyName);
			if (type == null || !(type.Assembly == assembly || Array.IndexOf(_frameworkTypesInFiles, type) >= 0))
			{
				throw new SerializationException("Type not allowed in a neural net file: " + typeName + ", " + assemblyName);
			}
			return type;
		}
	}
}
