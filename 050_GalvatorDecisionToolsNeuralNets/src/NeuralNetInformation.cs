/*
 * Describes one neural net apart from its weights: its type, name, description, last training
 * session id, times trained, the node counts of two MLFN layers and the training input it was
 * first trained on. Every constructor ends in InitializeNeuralNetInformation, which sets defaults
 * for a new net, reads named values from .NET serialization or reads numbered fields from an
 * MStructure. GetObjectData and GetMStructure write the same fields back in those two forms, so a
 * new field needs a matching write and read in both. Save and the static loaders hand the file
 * work to Utilities.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Runtime.InteropServices;
using System.ComponentModel;
using Galvator.DecisionTools.NeuralEngine;

namespace Galvator.DecisionTools.NeuralNets
{
	[Serializable]
	[ClassInterface(ClassInterfaceType.None)] 
	public sealed class NeuralNetInformation: INeuralNetInformation, ISerializable
	{
		/// <summary>
		/// Runs once before the type is first used, so the engine's session name is set before any
		/// instance is built or loaded.
		/// </summary>
		static NeuralNetInformation()
		{
			NeuralNetEngine.SessionNameSet("nnsession");
		}

		internal bool InvariantNeuralNetInformation()
		{
			return true;
		}

		/// <summary>
		/// Compares field by field and returns false at the first difference. The training input is
		/// compared only when this object holds one.
		/// </summary>
		public bool IsEqual(NeuralNetInformation info)
		{
			if (_typeOfNet != info._typeOfNet)
				return false;
			if (_originalTrainingInput != null && !((TrainingInput)_originalTrainingInput).IsEqual((TrainingInput)info._originalTrainingInput))
				return false;
			if (!_name.Equals(info._name))
				return false;
			if (!_description.Equals(info._description))
				return false;
			if (!_guidOfLastTrainingSession.Equals(info._guidOfLastTrainingSession))
				return false;
			if (_timesTrained != info._timesTrained)
				return false;
			if (_mlfnNumberOfNodesLayer1 != info._mlfnNumberOfNodesLayer1)
				return false;
			if (_mlfnNumberOfNodesLayer2 != info._mlfnNumberOfNodesLayer2)
				return false;
			return true;
		}

		/// <summary>
		/// Writes the version stamp first through Utilities, then each field under its own name.
		/// The net type goes out as its int value and is read back with GetInt32. These names must
		/// match the ones InitializeNeuralNetInformation looks up.
		/// </summary>
		public void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
			int netTypeInt = (int)_typeOfNet;
			info.AddValue("_typeOfNet", netTypeInt);
			info.AddValue("_originalTrainingInput", _originalTrainingInput);
			info.AddValue("_name", _name);
			info.AddValue("_description", _description);
			info.AddValue("_guidOfLastTrainingSession", _guidOfLastTrainingSession);
			info.AddValue("_timesTrained", _timesTrained);
			info.AddValue("_mlfnNumberOfNodesLayer1", _mlfnNumberOfNodesLayer1);
			info.AddValue("_mlfnNumberOfNodesLayer2", _mlfnNumberOfNodesLayer2);
		}

		/// <summary>
		/// Field ids for the MStructure form. The scalar fields use ids 1 to 7, while the training
		/// input is stored as a child structure under id 1001. Changing an id stops structures
		/// written with the old id from being read.
		/// </summary>
		const int _typeOfNet_id = 1;
		const int _name_id = 2;
		const int _description_id = 3;
		const int _guidOfLastTrainingSession_id = 4;
		const int _timesTrained_id = 5;
		const int _mlfnNumberOfNodesLayer1_id = 6;
		const int _mlfnNumberOfNodesLayer2_id = 7;
		const int _originalTrainingInput_id = 1001;

		/// <summary>
		/// Each scalar is turned into bytes by Utilities and added as a field, then the training
		/// input is added as a child, but only when one is set.
		/// </summary>
		internal MStructure GetMStructure(int mStructureID)
		{      
			MStructure theMStructure = new MStructure(mStructureID);
			int netTypeInt = (int)_typeOfNet;
			theMStructure.AddMField(_typeOfNet_id, Utilities.BytesFromInt32(netTypeInt));
			theMStructure.AddMField(_name_id, Utilities.BytesFromString(_name));
			theMStructure.AddMField(_description_id, Utilities.BytesFromString(_description));
			theMStructure.AddMField(_guidOfLastTrainingSession_id, Utilities.BytesFromString(_guidOfLastTrainingSession));
			theMStructure.AddMField(_timesTrained_id, Utilities.BytesFromInt32(_timesTrained));
			theMStructure.AddMField(_mlfnNumberOfNodesLayer1_id, Utilities.BytesFromInt32(_mlfnNumberOfNodesLayer1));
			theMStructure.AddMField(_mlfnNumberOfNodesLayer2_id, Utilities.BytesFromInt32(_mlfnNumberOfNodesLayer2));
			// The field is declared as ProcedureInput, so it is cast to TrainingInput to reach
			// that class's GetMStructure.
			TrainingInput theTrainingInput = (TrainingInput)_originalTrainingInput;
			if (theTrainingInput != null)
				theMStructure.ChildStructures.AddExisting(theTrainingInput.GetMStructure(_originalTrainingInput_id));
			return theMStructure;
		}

		/// <summary>
		/// The type is set before initializing because the default branch of
		/// InitializeNeuralNetInformation leaves _typeOfNet unchanged.
		/// </summary>
		public NeuralNetInformation(NetType typeOfNet)
		{
			_typeOfNet = typeOfNet;
			InitializeNeuralNetInformation(null, null);
		}

		internal NeuralNetInformation(SerializationInfo info, StreamingContext sc)
		{
			// The version check runs before any field is read.
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
			InitializeNeuralNetInformation(info, null);
		}

		internal NeuralNetInformation(MStructure theStructure)
		{
			InitializeNeuralNetInformation(null, theStructure);
		}

		/// <summary>
		/// This flag is not saved in either format and not set by InitializeNeuralNetInformation,
		/// so it starts false on every instance. The node-count setters refuse changes while it is
		/// true.
		/// </summary>
		internal bool _trainingInProgressFlag;
		internal NetType _typeOfNet;
		internal  ProcedureInput _originalTrainingInput;   // = null
		internal string _name;
		internal string  _description;
		internal  string  _guidOfLastTrainingSession;
		internal  int _timesTrained;
		internal  int _mlfnNumberOfNodesLayer1;
		internal  int _mlfnNumberOfNodesLayer2;

		/// <summary>
		/// Only one source is used. With neither argument the defaults of a new net are set. With
		/// info, each value is read by name and falls back to the same default when its name is
		/// absent, so files without a field still load. Otherwise every field is read from the
		/// structure by id with no fallback.
		/// </summary>
		private void InitializeNeuralNetInformation(SerializationInfo info, MStructure theStructure)
		{
			if (info==null && theStructure==null)
			{
				_originalTrainingInput = null;
				_name = "Neural Net";
				_description = "";
				_guidOfLastTrainingSession = "";
				_timesTrained = 0;
				_mlfnNumberOfNodesLayer1 = 0;
				_mlfnNumberOfNodesLayer2 = 0;
			}
			else
			{
				if (info != null)
				{
					if (Utilities.NameExists(info, "_typeOfNet"))
					{
						int netTypeInt = info.GetInt32("_typeOfNet");
						_typeOfNet = (NetType)netTypeInt;
					}
					else
					{
						// A file with no stored net type is read as a PNN category predictor.
						_typeOfNet = NetType.CategoryPredictorPnn;
					}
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
				else
				{
					// The net type is stored as an int and cast back to NetType.
					_typeOfNet = (NetType)Utilities.BytesToInt32(theStructure.GetFieldBytes(_typeOfNet_id));
					_name = Utilities.BytesToString(theStructure.GetFieldBytes(_name_id));
					_description = Utilities.BytesToString(theStructure.GetFieldBytes(_description_id));
					_guidOfLastTrainingSession = Utilities.BytesToString(theStructure.GetFieldBytes(_guidOfLastTrainingSession_id));
					_timesTrained = Utilities.BytesToInt32(theStructure.GetFieldBytes(_timesTrained_id));
					_mlfnNumberOfNodesLayer1 = Utilities.BytesToInt32(theStructure.GetFieldBytes(_mlfnNumberOfNodesLayer1_id));
					_mlfnNumberOfNodesLayer2 = Utilities.BytesToInt32(theStructure.GetFieldBytes(_mlfnNumberOfNodesLayer2_id));
					_originalTrainingInput = new TrainingInput(theStructure.ChildStructures[_originalTrainingInput_id]);
				}
			}
		}

		/// <summary>
		/// Synchronized locks on this instance for the whole save. Utilities gets null for the net
		/// and this object as the information.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public void Save(string fileName)
		{
			Utilities.SaveNeuralNetOrInformation(fileName, null, this);
		}
		
		static public NeuralNetInformation Load(string fileName)
		{
			// Utilities reads the file, and the object it returns is cast to NeuralNetInformation.
			return (NeuralNetInformation)Utilities.LoadNeuralNetOrInformation(fileName, false);
		}

		static public NeuralNetInformation LoadOriginalFormat(string fileName)
		{
			// Refused when Utilities.IamNTDKAssembly() is true; otherwise the reader for the older
			// format is used.
			if (Utilities.IamNTDKAssembly())
				throw (new Exception("Original neural net file format (used in NeuralTools for Excel 1.0.0) not supported in NTDK"));
			return (NeuralNetInformation)Utilities.LoadNeuralNetOrInformationOriginalFormat(fileName, false);
		}

		static public CheckFileMessage CheckFile(string filePath)
		{
			// The text Utilities.CheckFile hands back through its ref argument is dropped; only
			// the CheckFileMessage is returned.
			string unused = "";
			return Utilities.CheckFile(filePath, false, ref unused);
		}

		public NetType NetType
		{
			get
			{
				return _typeOfNet;
			}
		}

		public string Name
		{
			get
			{
				return _name;
			}
			set
			{
				// Null throws ArgumentNullException, while an empty name or one over 32767
				// characters throws ArgumentException.
				if (value==null)
					throw new ArgumentNullException("Value of Name property of NeuralNetInformation");
				if (value.Length==0 || value.Length>32767)
					throw new ArgumentException("Value of Name property of NeuralNetInformation");
				_name = value;
			}
		}

		public string Description
		{
			get
			{
				return _description;
			}
			set
			{
				// Unlike Name, an empty description is allowed; null and over 32767 characters
				// both throw ArgumentNullException.
				if (value==null || value.Length>32767)
					throw new ArgumentNullException("Value of Description property of NeuralNet");
				_description = value;
			}
		}

		public string GuidOfLastTrainingSession
		{
			get
			{
				return _guidOfLastTrainingSession;
			}
		}

		public int MlfnNumberOfNodesLayer1
		{
			get
			{
				return _mlfnNumberOfNodesLayer1;
			}
			set
			{
				// The count is fixed once the net has been trained at least once and while
				// training runs, and it must be at least 2. The checks run in this order, so a
				// trained net reports the training error even for a value below 2.
				if (_timesTrained>0)
					throw new Exception("The neural net has already been trained, and the number of nodes cannot be changed.");
				if (_trainingInProgressFlag)
					throw new Exception("The neural net is beeing trained, and the number of nodes cannot be changed.");
				if (value < 2)
					throw new ArgumentException("Value of MlfnNumberOfNodesLayer1 property of NeuralNet");
				_mlfnNumberOfNodesLayer1 = value;
			}
		}

		public int MlfnNumberOfNodesLayer2
		{
			get
			{
				return _mlfnNumberOfNodesLayer2;
			}
			set
			{
				// Same rules as layer 1: no change after or during training, and at least 2 nodes.
				if (_timesTrained>0)
					throw new Exception("The neural net has already been trained, and the number of nodes cannot be changed.");
				if (_trainingInProgressFlag)
					throw new Exception("The neural net is beeing trained, and the number of nodes cannot be changed.");
				if (value < 2)
					throw new ArgumentException("Value of MlfnNumberOfNodesLayer2 property of NeuralNet");
				_mlfnNumberOfNodesLayer2 = value;
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		public TrainingInput GetCopyOfOriginalTrainingInput()
		{
			// A net never trained has nothing to copy, so the call throws. Otherwise the caller
			// gets a copy and can change it without touching the stored input.
			if (_timesTrained==0)
				throw new Exception("The neural net has not been trained.");
			return (TrainingInput) _originalTrainingInput.Copy();
		}
	}
}
