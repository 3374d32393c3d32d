/*
 * Defines four public, COM-visible classes used when training and testing a neural net.
 * TrainingStoppingConditions holds the on/off switches and limits that can end training.
 * TagVariable is a Variable whose data is one string tag per case, marking it for training,
 * testing or prediction, and it can build a random train/test split. TestingInput and
 * TestingOutput are the request and result for a test run. The serializable classes follow one
 * pattern: GetObjectData and GetMStructure write every field, and each constructor sends its
 * source into a single Initialize method that reads them back by the same names or ids.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Runtime.CompilerServices;
using System.Text;
using Galvator.DecisionTools.NeuralEngine;
//***************************************
namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Settings are read and written through the properties, whose setters reject out-of-range
	/// values. Check then confirms that every enabled condition has its parameters. The public
	/// constructor, the deserializing constructor and the MStructure constructor all fill the
	/// fields through InitializeTrainingStoppingConditions.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Serializable()]
	public sealed class TrainingStoppingConditions : ITrainingStoppingConditions, ISerializable
	{
		internal bool _doNotAutoStopBeforeNetUsable;    // over-rides all the rest, may not stop before net usable
		internal bool _stopAfterHours;                  // true if training is to be stopped after number of hours
		internal double _stopAfterHoursNumber;          // the number of hours
		internal bool _stopAfterTrials;                 // true if training is to be stopped after number of trials
		internal double _stopAfterTrialsNumber;			// the number of trials
		internal bool _stopOnErrorChangeAfterMinutes;           // training is to be stopped when the RMSE changes {0} %
		internal double _stopOnErrorChangeAfterMinutesNumber;	// over how many minutes
		internal double _stopOnErrorChangeAfterMinutesPercent;	// error change in per cent
		/// <summary>
		/// Error-change condition counted in trials: the flag, the number of trials to look back
		/// over, and the percent change. Unlike _stopAfterTrialsNumber, this count is an int, so it
		/// is written and read as Int32.
		/// </summary>
		internal bool _stopOnErrorChangeAfterTrials;
		internal int _stopOnErrorChangeAfterTrialsNumber;
		internal double _stopOnErrorChangeAfterTrialsPercent;
		//********
		// *** METHODS ***
		//***************************************
		internal TrainingStoppingConditions Copy()
		{
			// All fields are value types, so the shallow MemberwiseClone gives a copy that shares
			// no state with the original.
			return (TrainingStoppingConditions) this.MemberwiseClone();
		}
		//***************************************
		public bool IsEqual(TrainingStoppingConditions conditions)
		{
			// Compares every field and returns false at the first difference. A null argument
			// throws NullReferenceException here. The doubles are compared with Equals rather than
			// ==, so two NaN values count as equal.
			if (this._doNotAutoStopBeforeNetUsable != conditions._doNotAutoStopBeforeNetUsable) return false;
			if (this._stopAfterHours != conditions._stopAfterHours) return false;
			if (!this._stopAfterHoursNumber.Equals(conditions._stopAfterHoursNumber)) return false;
			if (this._stopAfterTrials != conditions._stopAfterTrials) return false;
			if (!this._stopAfterTrialsNumber.Equals(conditions._stopAfterTrialsNumber)) return false;
			if (this._stopOnErrorChangeAfterMinutes != conditions._stopOnErrorChangeAfterMinutes) return false;
			if (!this._stopOnErrorChangeAfterMinutesNumber.Equals(conditions._stopOnErrorChangeAfterMinutesNumber)) return false;
			if (!this._stopOnErrorChangeAfterMinutesPercent.Equals(conditions._stopOnErrorChangeAfterMinutesPercent)) return false;
			if (this._stopOnErrorChangeAfterTrials != conditions._stopOnErrorChangeAfterTrials) return false;
			if (!this._stopOnErrorChangeAfterTrialsNumber.Equals(conditions._stopOnErrorChangeAfterTrialsNumber)) return false;
			if (!this._stopOnErrorChangeAfterTrialsPercent.Equals(conditions._stopOnErrorChangeAfterTrialsPercent)) return false;
			return true;
		}
		//***************************************
		//***************************************
		public void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			// Version info is written before the fields. Each key string must match the name that
			// InitializeTrainingStoppingConditions looks up, or the value falls back to its
			// default on reading.
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
			info.AddValue("_doNotAutoStopBeforeNetUsable", this._doNotAutoStopBeforeNetUsable);
			info.AddValue("_stopAfterHours", this._stopAfterHours);
			info.AddValue("_stopAfterHoursNumber", this._stopAfterHoursNumber);
			info.AddValue("_stopAfterTrials", this._stopAfterTrials);
			info.AddValue("_stopAfterTrialsNumber", this._stopAfterTrialsNumber);
			info.AddValue("_stopOnErrorChangeAfterMinutes", this._stopOnErrorChangeAfterMinutes);
			info.AddValue("_stopOnErrorChangeAfterMinutesNumber", this._stopOnErrorChangeAfterMinutesNumber);
			info.AddValue("_stopOnErrorChangeAfterMinutesPercent", this._stopOnErrorChangeAfterMinutesPercent);
			info.AddValue("_stopOnErrorChangeAfterTrials", this._stopOnErrorChangeAfterTrials);
			info.AddValue("_stopOnErrorChangeAfterTrialsNumber", this._stopOnErrorChangeAfterTrialsNumber);
			info.AddValue("_stopOnErrorChangeAfterTrialsPercent", this._stopOnErrorChangeAfterTrialsPercent);
		}
		//***************************************
		//***************************************
		internal MStructure GetMStructure(int mStructureID)
		{
			// Each field is stored under a fixed numeric id (1 to 11) as bytes from the converter
			// for its type. The MStructure branch of InitializeTrainingStoppingConditions must
			// read each id with the matching converter. For example, id 10 is written with
			// BytesFromInt32 and read with BytesToInt32.
			MStructure structure = new MStructure(mStructureID);

			structure.AddMField(_doNotAutoStopBeforeNetUsable_id, Utilities.BytesFromBoolean(this._doNotAutoStopBeforeNetUsable));
			structure.AddMField(_stopAfterHours_id, Utilities.BytesFromBoolean(this._stopAfterHours));
			structure.AddMField(_stopAfterHoursNumber_id, Utilities.BytesFromDouble(this._stopAfterHoursNumber));
			structure.AddMField(_stopAfterTrials_id, Utilities.BytesFromBoolean(this._stopAfterTrials));
			structure.AddMField(_stopAfterTrialsNumber_id, Utilities.BytesFromDouble(this._stopAfterTrialsNumber));
			structure.AddMField(_stopOnErrorChangeAfterMinutes_id, Utilities.BytesFromBoolean(this._stopOnErrorChangeAfterMinutes));
			structure.AddMField(_stopOnErrorChangeAfterMinutesNumber_id, Utilities.BytesFromDouble(this._stopOnErrorChangeAfterMinutesNumber));
			structure.AddMField(_stopOnErrorChangeAfterMinutesPercent_id, Utilities.BytesFromDouble(this._stopOnErrorChangeAfterMinutesPercent));
			structure.AddMField(_stopOnErrorChangeAfterTrials_id, Utilities.BytesFromBoolean(this._stopOnErrorChangeAfterTrials));
			structure.AddMField(_stopOnErrorChangeAfterTrialsNumber_id, Utilities.BytesFromInt32(this._stopOnErrorChangeAfterTrialsNumber));
			structure.AddMField(_stopOnErrorChangeAfterTrialsPercent_id, Utilities.BytesFromDouble(this._stopOnErrorChangeAfterTrialsPercent));

			return structure;
		}
		//***************************************
		//***************************************
			const int  _doNotAutoStopBeforeNetUsable_id = 1,
			_stopAfterHours_id = 2,
			_stopAfterHoursNumber_id = 3,
			_stopAfterTrials_id = 4,
			_stopAfterTrialsNumber_id = 5,
			_stopOnErrorChangeAfterMinutes_id = 6,
			_stopOnErrorChangeAfterMinutesNumber_id = 7,
			_stopOnErrorChangeAfterMinutesPercent_id = 8,
			_stopOnErrorChangeAfterTrials_id = 9,
			_stopOnErrorChangeAfterTrialsNumber_id = 10,
			_stopOnErrorChangeAfterTrialsPercent_id = 11;
		//***************************************
		public TrainingStoppingConditions()
		{
			// Passing two nulls selects the default-values branch of the initializer.
			this.InitializeTrainingStoppingConditions(null, null);
		}
		//***************************************
		//***************************************
		internal TrainingStoppingConditions(SerializationInfo info, StreamingContext sc)
		{
			// The version compatibility check runs before any field is read from info.
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, this.GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
			this.InitializeTrainingStoppingConditions(info, null);
		}
		//***************************************
		//***************************************
		internal TrainingStoppingConditions(MStructure theStructure)
		{
			// Reads every field from the given structure; see the last branch of the initializer.
			this.InitializeTrainingStoppingConditions(null, theStructure);
		}
		//***************************************
		//***************************************
		void InitializeTrainingStoppingConditions(SerializationInfo info, MStructure theStructure)
		{
			// The branch is chosen by which source is non-null: neither gives defaults, info gives
			// binary deserialization, and otherwise the MStructure is used. If both are passed,
			// info wins.
			if (info == null && theStructure == null)
			{
				// By default only the do-not-stop-before-usable guard is on. Every limit is 0,
				// which Check treats as "not defined" if its condition is later switched on.
				this._doNotAutoStopBeforeNetUsable = true;
				this._stopAfterHours = false;
				this._stopAfterHoursNumber = 0.0;
				this._stopAfterTrials = false;
				this._stopAfterTrialsNumber = 0.0;
				this._stopOnErrorChangeAfterMinutes = false;
				this._stopOnErrorChangeAfterMinutesNumber = 0.0;
				this._stopOnErrorChangeAfterMinutesPercent = 0.0;
				this._stopOnErrorChangeAfterTrials = false;
				this._stopOnErrorChangeAfterTrialsNumber = 0;
				this._stopOnErrorChangeAfterTrialsPercent = 0.0;
			}
			else if (info != null)
			{
// Each name is looked up before it is read. A missing entry gets the same default as a new object,
// so a stream without some of these fields still loads.
if (Utilities.NameExists(info, "_doNotAutoStopBeforeNetUsable")) {this._doNotAutoStopBeforeNetUsable = info.GetBoolean("_doNotAutoStopBeforeNetUsable");} else {this._doNotAutoStopBeforeNetUsable = true;}; //Before8 initialization
if (Utilities.NameExists(info, "_stopAfterHours")) {this._stopAfterHours = info.GetBoolean("_stopAfterHours");} else {this._stopAfterHours = false;}; //Before8 initialization
if (Utilities.NameExists(info, "_stopAfterHoursNumber")) {this._stopAfterHoursNumber = info.GetDouble("_stopAfterHoursNumber");} else {this._stopAfterHoursNumber = 0.0;}; //Before8 initialization
if (Utilities.NameExists(info, "_stopAfterTrials")) {this._stopAfterTrials = info.GetBoolean("_stopAfterTrials");} else {this._stopAfterTrials = false;}; //Before8 initialization
if (Utilities.NameExists(info, "_stopAfterTrialsNumber")) {this._stopAfterTrialsNumber = info.GetDouble("_stopAfterTrialsNumber");} else {this._stopAfterTrialsNumber = 0.0;}; //Before8 initialization
if (Utilities.NameExists(info, "_stopOnErrorChangeAfterMinutes")) {this._stopOnErrorChangeAfterMinutes = info.GetBoolean("_stopOnErrorChangeAfterMinutes");} else {this._stopOnErrorChangeAfterMinutes = false;}; //Before8 initialization
if (Utilities.NameExists(info, "_stopOnErrorChangeAfterMinutesNumber")) {this._stopOnErrorChangeAfterMinutesNumber = info.GetDouble("_stopOnErrorChangeAfterMinutesNumber");} else {this._stopOnErrorChangeAfterMinutesNumber = 0.0;}; //Before8 initialization
if (Utilities.NameExists(info, "_stopOnErrorChangeAfterMinutesPercent")) {this._stopOnErrorChangeAfterMinutesPercent = info.GetDouble("_stopOnErrorChangeAfterMinutesPercent");} else {this._stopOnErrorChangeAfterMinutesPercent = 0.0;}; //Before8 initialization
if (Utilities.NameExists(info, "_stopOnErrorChangeAfterTrials")) {this._stopOnErrorChangeAfterTrials = info.GetBoolean("_stopOnErrorChangeAfterTrials");} else {this._stopOnErrorChangeAfterTrials = false;}; //Before8 initialization
if (Utilities.NameExists(info, "_stopOnErrorChangeAfterTrialsNumber")) {this._stopOnErrorChangeAfterTrialsNumber = info.GetInt32("_stopOnErrorChangeAfterTrialsNumber");} else {this._stopOnErrorChangeAfterTrialsNumber = 0;}; //Before8 initialization
if (Utilities.NameExists(info, "_stopOnErrorChangeAfterTrialsPercent")) {this._stopOnErrorChangeAfterTrialsPercent = info.GetDouble("_stopOnErrorChangeAfterTrialsPercent");} else {this._stopOnErrorChangeAfterTrialsPercent = 0.0;}; //Before8 initialization
			}
			else
			{
				// Unlike the info branch, this one checks for no missing ids and reads every field
				// straight from the structure.
				this._doNotAutoStopBeforeNetUsable = Utilities.BytesToBoolean(theStructure.GetFieldBytes(_doNotAutoStopBeforeNetUsable_id));
				this._stopAfterHours = Utilities.BytesToBoolean(theStructure.GetFieldBytes(_stopAfterHours_id));
				this._stopAfterHoursNumber = Utilities.BytesToDouble(theStructure.GetFieldBytes(_stopAfterHoursNumber_id));
				this._stopAfterTrials = Utilities.BytesToBoolean(theStructure.GetFieldBytes(_stopAfterTrials_id));
				this._stopAfterTrialsNumber = Utilities.BytesToDouble(theStructure.GetFieldBytes(_stopAfterTrialsNumber_id));
				this._stopOnErrorChangeAfterMinutes = Utilities.BytesToBoolean(theStructure.GetFieldBytes(_stopOnErrorChangeAfterMinutes_id));
				this._stopOnErrorChangeAfterMinutesNumber = Utilities.BytesToDouble(theStructure.GetFieldBytes(_stopOnErrorChangeAfterMinutesNumber_id));
				this._stopOnErrorChangeAfterMinutesPercent = Utilities.BytesToDouble(theStructure.GetFieldBytes(_stopOnErrorChangeAfterMinutesPercent_id));
				this._stopOnErrorChangeAfterTrials = Utilities.BytesToBoolean(theStructure.GetFieldBytes(_stopOnErrorChangeAfterTrials_id));
				this._stopOnErrorChangeAfterTrialsNumber = Utilities.BytesToInt32(theStructure.GetFieldBytes(_stopOnErrorChangeAfterTrialsNumber_id));
				this._stopOnErrorChangeAfterTrialsPercent = Utilities.BytesToDouble(theStructure.GetFieldBytes(_stopOnErrorChangeAfterTrialsPercent_id));
			}
		}
		//***************************************
		public bool DoNotAutoStopBeforeNetUsable
		{
			get
			{
				return this._doNotAutoStopBeforeNetUsable;
			}

			set
			{
				this._doNotAutoStopBeforeNetUsable = value;
			}
		}
		//***************************************
		//
		public bool StopAfterHours
		{
			set
			{
				this._stopAfterHours = value;
			}

			get
			{
				return this._stopAfterHours;
			}
		}
		//***************************************
		//
		public double StopAfterHoursNumber
		{
			set
			{
				// Written as !(value > 0.0) so that zero, negative numbers and NaN are all
				// rejected, because NaN > 0 is false.
				if (!(value > 0.0))
					throw new System.ArgumentException("Invalid value of StopAfterHoursNumber property");
				this._stopAfterHoursNumber = value;
			}

			get
			{
				return this._stopAfterHoursNumber;
			}
		}
		//***************************************
		//
		public bool StopAfterTrials
		{
			set
			{
				this._stopAfterTrials = value;
			}

			get
			{
				return this._stopAfterTrials;
			}
		}
		//***************************************
		//
		public double StopAfterTrialsNumber
		{
			set
			{
				// Also demands a whole number: 2.5 fails because Math.Ceiling(2.5) is 3, while 3.0
				// passes. Zero, negatives and NaN fail the first test.
				if (!(value > 0.0) || Math.Ceiling(value) != value)
					throw new System.ArgumentException("Invalid value of StopAfterTrialsNumber property");
				this._stopAfterTrialsNumber = value;
			}

			get
			{
				return this._stopAfterTrialsNumber;
			}
		}
		//***************************************
		//
		public bool StopOnErrorChangeAfterMinutes
		{
			set
			{
				this._stopOnErrorChangeAfterMinutes = value;
			}

			get
			{
				return this._stopOnErrorChangeAfterMinutes;
			}
		}
		//***************************************
		//
		public double StopOnErrorChangeAfterMinutesNumber
		{
			set
			{
				// Accepts values in the range (0, int.MaxValue]. For example, 0 is rejected and 30
				// is accepted.
				if (value <= 0.0 || value > (double)int.MaxValue)
					throw new System.ArgumentException("Invalid value of StopAfterMinutesNumber property");
				this._stopOnErrorChangeAfterMinutesNumber = value;
			}
			get
			{
				return this._stopOnErrorChangeAfterMinutesNumber;
			}
		}
		//***************************************
		//
		public double StopOnErrorChangeAfterMinutesPercent
		{
			set
			{
				// The percent must lie strictly between 0 and 100. For example, 0.5 is accepted
				// and both 0 and 100 are rejected.
				if (value <= 0.0 || value >= 100.0)
					throw new System.ArgumentException("Invalid value of StopOnErrorChangeAfterMinutesPercent property");
				this._stopOnErrorChangeAfterMinutesPercent = value;
			}
			get
			{
				return this._stopOnErrorChangeAfterMinutesPercent;
			}
		}
		//***************************************
		//
		public bool StopOnErrorChangeAfterTrials
		{
			set
			{
				this._stopOnErrorChangeAfterTrials = value;
			}

			get
			{
				return this._stopOnErrorChangeAfterTrials;
			}
		}
		//***************************************
		//
		public int StopOnErrorChangeAfterTrialsNumber
		{
			set
			{
				// At least one trial is required.
				if (value <= 0)
					throw new System.ArgumentException("Invalid value of StopAfterTrialsNumber property");
				this._stopOnErrorChangeAfterTrialsNumber = value;
			}
			get
			{
				return this._stopOnErrorChangeAfterTrialsNumber;
			}
		}
		//***************************************
		//
		public double StopOnErrorChangeAfterTrialsPercent
		{
			set
			{
				if (value <= 0.0 || value >= 100.0)
					throw new System.ArgumentException("Invalid value of StopOnErrorChangeAfterTrialsPercent property");
				this._stopOnErrorChangeAfterTrialsPercent = value;
			}
			get
			{
				return this._stopOnErrorChangeAfterTrialsPercent;
			}
		}
		//***************************************
		internal bool Check(ref string errorReport)
		{
			// The setters never store 0, so a zero here can only come from the defaults or from
			// deserialized data, which is written straight to the fields. The checks run in the
			// order shown, and only the first failure is reported. Example: StopAfterHours set
			// true while the hours stay at the default 0 returns false with the hours message.
			if (this.StopAfterHours && this.StopAfterHoursNumber == 0.0)
			{
				errorReport = "StopAfterHours selected as stopping condition, but the number of hours not defined";
				return false;
			}
			if (this.StopAfterTrials && this.StopAfterTrialsNumber == 0.0)
			{
				errorReport = "StopAfterTrials selected as stopping condition, but the number of trials not defined";
				return false;
			}
			//
			if (this.StopOnErrorChangeAfterMinutes)
			{
				// The condition fails if either its time window or its percent is still 0.
				if (this.StopOnErrorChangeAfterMinutesNumber == 0.0 || this.StopOnErrorChangeAfterMinutesPercent == 0.0)
				{
					errorReport = "StopOnErrorChangeAfterMinutes selected as stopping condition, but stopping condition parameters are not defined.";
					return false;
				}
			}
			//
			if (this.StopOnErrorChangeAfterTrials)
			{
				if (this.StopOnErrorChangeAfterTrialsNumber == 0 || this.StopOnErrorChangeAfterTrialsPercent == 0.0)
				{
					errorReport = "StopOnErrorChangeAfterTrials selected as stopping condition, but stopping condition parameters are not defined.";
					return false;
				}
			}
			//
			return true;
		}
	}
	/// <summary>
	/// Cases are tagged with the three tag strings, which default to "train", "test" and "predict".
	/// The serialization, equality and copy methods extend the base Variable versions with the
	/// three tag fields.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Serializable()]
	public sealed class TagVariable : Variable, ITagVariable
	{
		/// <summary>
		/// These defaults are used for new objects and also as fallbacks when a deserialized stream
		/// lacks a tag.
		/// </summary>
		internal const string DefaultTrainingTag = "train";
		internal const string DefaultTestingTag = "test";
		internal const string DefaultPredictionTag = "predict";
		internal const string DefaultName = "tag_variable";
		//********
		internal string _tagTraining;                   // the training tag
		internal string _tagTesting;                    // the testing tag
		internal string _tagPrediction;                 // the prediction tag
		//************************************************
		//
		internal bool InvariantTagVariable()
		{
			// Runs only the base invariant and then returns true whatever that call found.
			this.InvariantVariable();
			return true;
		}
		//***************************************
		public override bool IsEqual(INamedObject namedObject)
		{
			//such type cast done because this method is also called from base class BaseNamedObject
			//which doesn't know its children types
			if (namedObject == null)
				return false;
			// Requires the exact same runtime type, so a different Variable subclass with equal
			// base data is never equal. After that come the base fields, then the three tags
			// compared by string.Equals, which is ordinal and case-sensitive.
			if (!this.GetType().Equals(namedObject.GetType()))
				return false;
			TagVariable variable = (TagVariable) namedObject;
			if (!IsEqualVariable(variable)) return false;
			if (!this._tagTraining.Equals(variable._tagTraining))
				return false;
			if (!this._tagTesting.Equals(variable._tagTesting))
				return false;
			if (!this._tagPrediction.Equals(variable._tagPrediction))
				return false;
			return true;
		}
		//***************************************
		public override void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			// Base variable data is written first, then version info, then the three tags.
			this.GetObjectDataVariable(info, sc);
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
			info.AddValue("_tagTraining", this._tagTraining);
			info.AddValue("_tagTesting", this._tagTesting);
			info.AddValue("_tagPrediction", this._tagPrediction);
		}
		//***************************************
		//***************************************
		internal override MStructure GetMStructure(int mStructureID)
		{
			// Base fields go into the same structure first through AddToMStructureFromBase. The
			// tags follow under their own ids, which are numbered from 1001.
			MStructure structure = new MStructure(mStructureID);

			this.AddToMStructureFromBase(structure);
			structure.AddMField(_tagTraining_id, Utilities.BytesFromString(this._tagTraining));
			structure.AddMField(_tagTesting_id, Utilities.BytesFromString(this._tagTesting));
			structure.AddMField(_tagPrediction_id, Utilities.BytesFromString(this._tagPrediction));
			
			return structure;
		}
		//***************************************
		//***************************************
		const int _tagTraining_id = 1001,
			_tagTesting_id = 1002,
			_tagPrediction_id = 1003;
		//***************************************
		//
		public TagVariable()
		{
			// The parameterless form sets the name directly to "tag_variable" and then applies the
			// default tags.
			_name = DefaultName;
			this.InitializeTagVariable(null, null);
		}
		//
		public TagVariable(string name)
			:
			base(name)
		{
			// The base constructor takes the name, and the tags get their defaults.
			this.InitializeTagVariable(null, null);
		}
		//***************************************
		//***************************************
		internal TagVariable(SerializationInfo info, StreamingContext sc) : base (info, sc)
		{
			// By language rules, the base constructor has already read the base fields from info
			// before this check runs.
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, this.GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
			this.InitializeTagVariable(info, null);
		}
		//***************************************
		//***************************************
		internal TagVariable(MStructure theStructure)
			:
			base(theStructure)
		{
			this.InitializeTagVariable(null, theStructure);
		}
		//***************************************
		//***************************************
		void InitializeTagVariable(SerializationInfo info, MStructure theStructure)
		{
			// Uses the same three-way choice as the stopping-conditions initializer: defaults,
			// info, or structure.
			if (info == null && theStructure == null)
			{
				this._tagTraining = DefaultTrainingTag;
				this._tagTesting = DefaultTestingTag;
				this._tagPrediction = DefaultPredictionTag;
			}
			else if (info != null)
			{
// A missing tag name falls back to the matching default constant.
if (Utilities.NameExists(info, "_tagTraining")) {this._tagTraining = info.GetString("_tagTraining");} else {this._tagTraining = DefaultTrainingTag;}; //Before8 initialization
if (Utilities.NameExists(info, "_tagTesting")) {this._tagTesting = info.GetString("_tagTesting");} else {this._tagTesting = DefaultTestingTag;}; //Before8 initialization
if (Utilities.NameExists(info, "_tagPrediction")) {this._tagPrediction = info.GetString("_tagPrediction");} else {this._tagPrediction = DefaultPredictionTag;}; //Before8 initialization
			}
			else
			{
				// Tags are read from ids 1001 to 1003 with no check for presence.
				this._tagTraining = Utilities.BytesToString(theStructure.GetFieldBytes(_tagTraining_id));
				this._tagTesting = Utilities.BytesToString(theStructure.GetFieldBytes(_tagTesting_id));
				this._tagPrediction = Utilities.BytesToString(theStructure.GetFieldBytes(_tagPrediction_id));
			}
		}
		//***************************************
		//
		[MethodImpl(MethodImplOptions.Synchronized)]
		public void Rename(string newName)
		{
			// Synchronized locks on the instance. Only an empty name is rejected here, and the
			// name is not checked against other variables.
			if (Utilities.StringIsEmpty(newName))
				throw new Exception("Variable name cannot be empty");
			this._name = newName;
		}
		//***************************************
		//
		public string[] Data
		{
			get
			{
				// Unset data reads as null; otherwise the stored array is cast to string[] and
				// returned as is.
				if (this._data == null)
					return null;
				return (string[])this._data;
			}
			set
			{
				// Storing goes through the base DataSetVariable, like COM_DataSet.
				this.DataSetVariable(value);
			}
		}
		//***************************************
		//
		public string TagTraining
		{
			get
			{
				return this._tagTraining;
			}
			set
			{
				// Each tag setter rejects an empty string. The new value applies only to tags
				// written later and does not rewrite tags already in the data array.
				if (Utilities.StringIsEmpty(value))
					throw new Exception("Tag string cannot be empty");
				this._tagTraining = value;
			}
		}
		//***************************************
		//**********************************************************
		//
		public string TagTesting
		{
			get
			{
				return this._tagTesting;
			}
			set
			{
				if (Utilities.StringIsEmpty(value))
					throw new Exception("Tag string cannot be empty");
				this._tagTesting = value;
			}
		}
		//***************************************
		//**********************************************************
		//
		public string TagPrediction
		{
			get
			{
				return this._tagPrediction;
			}
			set
			{
				if (Utilities.StringIsEmpty(value))
					throw new Exception("Tag string cannot be empty");
				this._tagPrediction = value;
			}
		}
		//***************************************
		//**********************************************************
		//
		internal bool CheckTagData(ref string errorReport)
		{
			// Walks the active range inclusively from RealIndexStart to RealIndexStop and reports
			// the first null entry by 1-based position and 0-based index. Example: a null at index
			// 4 is reported as position 5 (array index 4).
			for (int i = this.RealIndexStart; i <= this.RealIndexStop; i++)
			{
				string tagValue = (string) this._data.GetValue(i);
				if (tagValue == null)
				{
					errorReport = "The data array in tag variable " + this._name + " contains no value at position " + (i + 1).ToString() + " (array index " + i.ToString() + ")";
					return false;
				}
			}
			return true;
		}
		//***************************************
		internal override bool Check(ref string errorReport)
		{
			// A variable with no data passes. Indices are checked before tag data because
			// CheckTagData reads _data at every index in the range.
			if (this._data != null)
			{
				//check error on indices and return if error
				if (!CheckIndices(ref errorReport))
					return false;

				//check error on tag data and return if error
				if (!CheckTagData(ref errorReport))
					return false;
			}
			return true;
		}
		//***************************************
		internal override TypeOfVariable GetVariableType()
		{
			return TypeOfVariable.TagVariable;
		}
		//***************************************
		public override object Copy()
		{
			// MemberwiseClone copies references, so the copy shares the same _data array as the
			// original. The tag strings are immutable, so sharing them is harmless.
			return MemberwiseClone();
		}
		//***************************************
		internal override bool MissingDataValueAt(int i)
		{
			// A tag variable reports no missing values at any position. Null entries are caught by
			// CheckTagData instead.
			return false;
		}
		//***************************************
		// NOTES
		// all COM methods: symmetric to corresponding DataSet, DataGet names

		public void COM_DataSet(ref string[] data)
		{
			// COM-facing setter with a ref array. It behaves like the Data setter.
			this.DataSetVariable(data);
		}
		//***************************************
		//
		public void COM_DataGet(ref string[] data)
		{
			// The caller must pass an unassigned (null) array. On return it refers to the internal
			// data array itself, not a copy.
			if (data != null)
				throw new Exception("The DataGet() method requires an unallocated array variable.");
			data = (string[])this._data;
		}

		/// <summary>
		/// Synchronized on the instance. It replaces the whole data array with caseCount tags, a
		/// random subset tagged with the current TagTesting value and the rest with TagTraining.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public void MakeRandomTrainingAndTestingTags(int caseCount, double percentTestingCases)
		{
			// Four cases is the least that fits the clamp below, which keeps at least 2 testing
			// and at least 2 training cases.
			if (caseCount < 4)
				throw new Exception("Invalid number of cases passed to method generating tags randomly");
			// Zero as well as negative percents is rejected here.
			if (percentTestingCases <= 0)
				throw new Exception("Negative percent testing cases passed to method generating tags randomly");
			if (percentTestingCases >= 100.0)
				throw new Exception("Invalid percent testing cases passed to method generating tags randomly");


			//calculate testing cases
			int testingCases = (int)Math.Round(percentTestingCases * caseCount / 100.0, 0);
			// Math.Round uses round-half-to-even by default. Example: 10 cases at 25% gives 2.5,
			// which rounds to 2. At 5% it gives 0.5, which rounds to 0 and is raised to 2. At 95%
			// it gives 9.5, which rounds to 10 and is lowered to caseCount - 2 = 8.
			if (testingCases < 2)
				testingCases = 2;
			if (testingCases > caseCount - 2)
				testingCases = caseCount - 2;

			//generate a test arraylist with caseCount elements, 0 to caseCount - 1
			ArrayList tmpIntArrayList = new ArrayList();
			// Pool of case indices 0 to caseCount - 1 from which testing cases are drawn without
			// replacement.
			for (int i = 0; i < caseCount; i++)
				tmpIntArrayList.Add(i);

			//the empty hash table
			Hashtable randomHashtable = new Hashtable();
			// The Random has no fixed seed, so the split differs from call to call and cannot be
			// reproduced.
			Random r = new Random();
			int indexInStillAvailable = 0;
			for (int i = 0; i < testingCases; i++)
			{
				// After i removals the pool holds caseCount - i items, so the drawn position is
				// always valid. Removing each pick means no index is drawn twice, and
				// Hashtable.Add never meets a duplicate key.
				indexInStillAvailable = r.Next(0, caseCount - i);
				randomHashtable.Add(tmpIntArrayList[indexInStillAvailable], tmpIntArrayList[indexInStillAvailable]);
				tmpIntArrayList.RemoveAt(indexInStillAvailable);
			}

			// Writes _data directly rather than through DataSetVariable and sizes it to caseCount.
			this._data = new string[caseCount];
			for (int i = 0; i < caseCount; i++)
			{
				// Boxed int keys compare by value, so Contains(i) finds the indices picked above.
				if (randomHashtable.Contains(i))
					this._data.SetValue(this.TagTesting, i);
				else
					this._data.SetValue(this.TagTraining, i);
			}
		}
	}
//***************************************
	[ClassInterface(ClassInterfaceType.None)]
	[Serializable()]
	public sealed class TestingInput : ProcedureInput, ITestingInput
	{
		/// <summary>
		/// Copying is left entirely to the base ProcedureInput.BaseCopy.
		/// </summary>
		public override ProcedureInput Copy()
		{
			return this.BaseCopy();
		}
	//***************************************
	//***************************************
	//
		public bool IsEqual(TestingInput input)
		{
			// Equality rests only on the base ProcedureInput fields, because this class adds no
			// data of its own.
			if (!IsEqualProcedureInput(input))
				return false;
			return true;
		}
	//***************************************
	//***************************************
		public override void GetObjectData (SerializationInfo info, StreamingContext sc)
		{
			// Only base data and version info are written, since the class has no fields of its
			// own.
			this.GetObjectDataProcedureInput(info, sc);
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
		}
		// CONSTRUCTORS
		//***************************************
		//***************************************
		public TestingInput(TypeOfVariable dependentVariableType)
		{
			// Starts with an empty dependent variable of the requested type under the default
			// name. Any type other than numeric or category throws.
			switch (dependentVariableType)
			{
				case TypeOfVariable.NumericVariable:
					this._dependentVariable = new NumericVariable(TestingInput.DefaultDependentVariableName);
					break;
				case TypeOfVariable.CategoryVariable:
					this._dependentVariable = new CategoryVariable(TestingInput.DefaultDependentVariableName);
					break;
				default:
					throw new Exception("TrainingInput: invalid type of variable");
			}
		}
		//***************************************
		// invoked by binary deserialization
		//***************************************
		//
		internal TestingInput(SerializationInfo info, StreamingContext sc) : base (info, sc)
		{
			// The base constructor reads all the data, and this constructor only checks version
			// compatibility.
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, this.GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
		}
		//***************************************
		//***************************************
		public object DependentVariable
		{
			get
			{
				return this._dependentVariable;
			}
			set
			{
				// Accepts only objects whose runtime class name is exactly NumericVariable or
				// CategoryVariable. The name is compared as a string, so a subclass with any other
				// name is rejected.
				if (value == null)
					throw new System.Exception("Null passed for DependentVariable of TestingInput object");
				// check valid object
				if (string.Compare(value.GetType().Name, "NumericVariable") != 0 && string.Compare(value.GetType().Name, "CategoryVariable") != 0)
					throw new System.ArgumentException("Invalid object type passed to DependentVariable");
				this._dependentVariable = (Variable) value;
			}
		}
		//***************************************
		//***************************************
		public NumericVariable DependentNumericVariable
		{
			get
			{
				// A failed cast is turned into null, so this returns null when the dependent
				// variable is a category one. Casting a null reference succeeds and also gives
				// null.
				NumericVariable returned;
				try
				{
					returned = (NumericVariable) this._dependentVariable;
				}
				catch
				{
					returned = null;
				}
				return returned;
			}
		}
		//***************************************
		//***************************************
		public CategoryVariable DependentCategoryVariable
		{
			get
			{
				CategoryVariable returned;
				try
				{
					returned = (CategoryVariable) this._dependentVariable;
				}
				catch
				{
					returned = null;
				}
				return returned;
			}
		}
		// METHODS
		//***************************************
		//***************************************
		//
		[MethodImpl(MethodImplOptions.Synchronized)]
		public override CheckingOutput Check(NeuralNet netForCompatibilityTest)
		{
			// The checks run in sequence, and each later one runs only if the earlier ones passed:
			// the base checks, then at least 2 cases to process, then compatibility with the net,
			// then for a category dependent variable that the test data uses only categories valid
			// in the net's original training input, limited to the cases flagged for processing. A
			// numeric dependent variable skips the category step and passes.
			CheckingOutput returned = new CheckingOutput();
			this.CheckBase(netForCompatibilityTest, ref returned);

			if (returned.Checks)
			{
				if (this._toProcessCount < 2)
				{
					returned._errorReport = "At least 2 cases are required to test the neural net.";
					returned._checks = false;
				}
				else if (!this.CheckCompatibilityWithNeuralNetForTestingOrPrediction(netForCompatibilityTest, ref returned._errorReport))
				{
					returned._checks = false;
				}
				else
				{
					CategoryVariable testingInputCatVar = null;
					CategoryVariable trainingInputCatVar = null;
					bool categoriesCheck = true;
					if (this._dependentVariable.GetVariableType() == TypeOfVariable.CategoryVariable)
					{
						testingInputCatVar =  (CategoryVariable) this._dependentVariable;
						// Reference categories come from the dependent variable of the training
						// input stored in the net's info.
						trainingInputCatVar =  (CategoryVariable) netForCompatibilityTest._info._originalTrainingInput._dependentVariable;
						if (!testingInputCatVar.CheckDataAgainstCategories(trainingInputCatVar.ValidCategories, ref returned._errorReport, this._toProcessFlags))
							categoriesCheck = false;
					}
					returned._checks = categoriesCheck;
				}
			}
			//cleanup
			this.CheckBaseCleanup();
			return returned;
		}
		internal override ProcedureType ProcedureTypeGet()
		{
			// Identifies this input as a testing procedure.
			return ProcedureType.Testing;
		}
	}
	//***************************************
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class TestingOutput : ProcedureOutput, ITestingOutput
	{
		/// <summary>
		/// The result fields are internal and written by code inside the assembly, while callers
		/// see them only through the read-only properties below. Unlike the classes above, this one
		/// carries no [Serializable] attribute.
		/// </summary>
		internal double _rootMeanSquareError;
		internal double _meanAbsoluteError;
		internal double _standardDeviationOfAE;
		internal double _incorrectCategoryPredictionsAsPercent;
		internal ClassificationMatrix _classificationMatrix;
//***************************************
		internal TestingOutput()
		{
		}
//***************************************
//***************************************
		public double RootMeanSquareError
		{
			get
			{
				return this._rootMeanSquareError;
			}
		}
//***************************************
//***************************************
		public double MeanAbsoluteError
		{
			get
			{
				return this._meanAbsoluteError;
			}
		}
//***************************************
//***************************************
		public double StandardDeviationOfAE
		{
			get
			{
				return this._standardDeviationOfAE;
			}
		}
//***************************************
//***************************************
		public double IncorrectCategoryPredictionsAsPercent
		{
			get
			{
				return this._incorrectCategoryPredictionsAsPercent;
			}
		}
//***************************************
//***************************************
		public ClassificationMatrix ClassificationMatrix
		{
			get
			{
				return this._classificationMatrix;
			}
		}
	}
}
