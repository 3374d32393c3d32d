namespace Galvator.DecisionTools.NeuralNets
{
	using System;
	using System.Runtime.InteropServices;
	using System.Runtime.Serialization;

	/// <summary>
	/// The container of the independent variables (numeric, category and tag) of a
	/// <see cref="Galvator.DecisionTools.NeuralNets.NeuralNet"/> input.
	/// </summary>
	[Serializable()]
	[ClassInterface (ClassInterfaceType.None)]
	public sealed class IndependentVariables : Galvator.DecisionTools.NeuralNets.IIndependentVariables, System.Runtime.Serialization.ISerializable
	{
		/// <summary>
		/// Id used for determining serialized name values.
		/// </summary>
		private const int _independentNumericVariables_id =		1001;
		/// <summary>
		/// Id used for determining serialized name values.
		/// </summary>
		private const int _independentCategoryVariables_id =	1002;
		/// <summary>
		/// Id used for determining serialized name values.
		/// </summary>
		private const int _tagVariable_id =						1003;

		/// <summary>
		/// Setters and every constructor path assign non-null values, so members can be
		/// dereferenced without null checks.
		/// </summary>
		internal NumericVariables _independentNumericVariables;
		internal CategoryVariables _independentCategoryVariables;
		internal TagVariable _tagVariable;

		/// <summary>
		/// Tells whether the current object is the same as the passed in object
		/// </summary>
		/// <param name="variables"></param>
		/// <returns></returns>
		public bool IsEqual (IndependentVariables variables)
		{
			// All three parts must match; a null argument throws rather than returning false.
			if (!this.NumericVariables.IsEqual (variables.NumericVariables))
				return false;
			if (!this.CategoryVariables.IsEqual (variables.CategoryVariables))
				return false;
			if (!this.TagVariable.IsEqual (variables.TagVariable))
				return false;
			return true;
		}

		#region Serialization

		/// <summary>
		/// used for internal .NET serialization services
		/// </summary>
		/// <param name="info"></param>
		/// <param name="sc"></param>.
		public void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			// Version information is written before the members, and a minimum reading version
			// goes with it.
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK (info, Utilities.GetMinimumDeserializingLibraryVersion ());

			info.AddValue("_independentNumericVariables", this._independentNumericVariables);
			info.AddValue("_independentCategoryVariables", this._independentCategoryVariables);
			info.AddValue("_tagVariable", this._tagVariable);
		}

		/// <summary>
		/// Returns the corresponding MStructure of the object.
		/// </summary>
		/// <param name="mStructureID"></param>
		/// <returns></returns>
		internal MStructure GetMStructure (int mStructureID)
		{
			// Create MStructure for current object
			MStructure iVStructure = new MStructure (mStructureID);

			// Get MStructure from every data member object and add it as a child structure.
			iVStructure._childStructures.AddExisting (this._independentNumericVariables.GetMStructure (IndependentVariables._independentNumericVariables_id));
			// Children are stored under the fixed ids above; the MStructure constructor looks them
			// up by the same ids, so those values must not change once data is saved.
			iVStructure._childStructures.AddExisting (this._independentCategoryVariables.GetMStructure (IndependentVariables._independentCategoryVariables_id));
			iVStructure._childStructures.AddExisting (this._tagVariable.GetMStructure (IndependentVariables._tagVariable_id));

			return iVStructure;
		}

		#endregion

		#region Constructors/Destructous

		/// <summary>
		/// Creates an empty <see cref="Galvator.DecisionTools.NeuralNets.IndependentVariables"/> container not containing any
		/// independent variables.
		/// </summary>
		public IndependentVariables()
		{
			InitializeIndependentVariables (null, null);
		}

		/// <summary>
		/// Real .NET deserialization constructor
		/// </summary>
		/// <param name="info"></param>
		/// <param name="sc"></param>
		internal IndependentVariables(SerializationInfo info, StreamingContext sc)
		{
			// Check serialization compatibility with the library version that wrote the data
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion (
				info, GetType ().ToString (), Utilities.GetMinimumSerializingLibraryVersion ());

            InitializeIndependentVariables (info, null);
		}

		/// <summary>
		/// Restores the object from an MStructure
		/// </summary>
		/// <param name="theStructure"></param>
		internal IndependentVariables (MStructure theStructure)
		{
			InitializeIndependentVariables (null, theStructure);
		}

		/// <summary>
		/// Serialization/Deserialization helper method.  Do not call otherwise.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="theStructure"></param>.
		private void InitializeIndependentVariables(SerializationInfo info, MStructure theStructure)
		{
			// Both null means plain construction; info takes priority over theStructure if both
			// are given.
			if (info == null && theStructure == null)
			{
				// --- Constructor code
				// Create empty independent variables on own construction
				this._independentNumericVariables = new NumericVariables();
				this._independentCategoryVariables = new CategoryVariables();

				// Tag variable must be empty, since that's what we ABSOLUTELY need to do as default construction.
				this._tagVariable = new TagVariable();
			}
			else if (info != null)
			{
				// Deserialization
				// Pre-1.1, 'null' means old version, so initialize from scratch
				if (Utilities.NameExists (info, "_independentNumericVariables"))
					this._independentNumericVariables = (NumericVariables)info.GetValue("_independentNumericVariables", typeof(NumericVariables));
				else
					this._independentNumericVariables = new NumericVariables ();
				// Each member is read independently, so data that lacks any one of them still
				// loads, with that member empty.
				if (Utilities.NameExists (info, "_independentCategoryVariables"))
					this._independentCategoryVariables = (CategoryVariables)info.GetValue("_independentCategoryVariables", typeof(CategoryVariables));
				else
					this._independentCategoryVariables = new CategoryVariables ();
				if (Utilities.NameExists (info, "_tagVariable"))
					this._tagVariable = (TagVariable)info.GetValue("_tagVariable", typeof(TagVariable));
				else
					this._tagVariable = new TagVariable ();

			}
			else
			{
				// theStructure != null.
				// Deserialization from MStructure
				this._independentNumericVariables = new NumericVariables (theStructure.ChildStructures [IndependentVariables._independentNumericVariables_id]);
				// Every child id must be present in the structure being read.
				this._independentCategoryVariables = new CategoryVariables (theStructure.ChildStructures [IndependentVariables._independentCategoryVariables_id]);
				this._tagVariable = new TagVariable (theStructure.ChildStructures [IndependentVariables._tagVariable_id]);
			}
		}

		#endregion

		#region Properties

		/// <summary>
		/// The Numeric Independent Variables in this <see cref="Galvator.DecisionTools.NeuralNets.IndependentVariables"/> collection.  May be empty.
		/// </summary>
		public Galvator.DecisionTools.NeuralNets.NumericVariables NumericVariables
		{
			get
			{
				return _independentNumericVariables;
			}
			set
			{
				if (value == null)
					throw new System.Exception ("Null passed for NumericVariables of IndependentVariables object");
				_independentNumericVariables = value;
			}
		}

		/// <summary>
		/// The Category Independent Variables in this <see cref="Galvator.DecisionTools.NeuralNets.IndependentVariables"/> collection.  May be empty.
		/// </summary>
		public Galvator.DecisionTools.NeuralNets.CategoryVariables CategoryVariables
		{
			get
			{
				return _independentCategoryVariables;
			}
			set
			{
				if (value == null)
					throw new System.Exception ("Null passed for CategoryVariables of IndependentVariables object");
				_independentCategoryVariables = value;
			}
		}

		/// <summary>
		/// The <see cref="Galvator.DecisionTools.NeuralNets.TagVariable"/> set on this <see cref="Galvator.DecisionTools.NeuralNets.IndependentVariables"/> collection.
		/// It is an empty <see cref="Galvator.DecisionTools.NeuralNets.TagVariable"/> if no tag variable was specified.
		/// </summary>
		public Galvator.DecisionTools.NeuralNets.TagVariable TagVariable
		{
			get
			{
				return _tagVariable;
			}
			set
			{
				if (value == null)
					throw new System.Exception ("Null passed for TheTagVariable of IndependentVariables object");
				_tagVariable = value;
			}
		}
		#endregion

		#region Methods

		/// <summary>
		/// Verifies whether everything is correct for network operation.  Returns true if so, otherwise
		/// returns false and sets the error report.
		/// </summary>
		/// <returns></returns>
		internal bool Check (ref string errorReport)
		{
			if (! _independentNumericVariables.Check (ref errorReport))
				return false;
			if (! _independentCategoryVariables.Check (ref errorReport))
				return false;
			if (! _tagVariable.Check (ref errorReport))
				return false;
			// At least one numeric or category variable is required; a tag alone is not enough.
			if (_independentNumericVariables.Count + _independentCategoryVariables.Count == 0)
			{
				errorReport = "There are no numeric independent variables and no category independent variables";
				return false;
			}
			// Only the first variable of each kind is compared here; lengths within one kind are
			// left to each collection's own Check.
			if (_independentNumericVariables.Count > 0 && _independentCategoryVariables.Count > 0 &&
				_independentNumericVariables[0].RealLength != _independentCategoryVariables[0].RealLength)
			{
				errorReport = "Numeric variables are different in length from category variables";
				return false;
			}
			// A tag variable without data is skipped in the length checks.
			if (_independentNumericVariables.Count > 0 && _tagVariable._data != null &&
				_independentNumericVariables [0].RealLength != _tagVariable.RealLength)
			{
				errorReport = "The tag variable is different in length from numeric variables";
				return false;
			}
			if (_independentCategoryVariables.Count > 0 && _tagVariable._data != null &&
				_independentCategoryVariables[0].RealLength != _tagVariable.RealLength)
			{
				errorReport = "The tag variable is different in length from category variables";
				return false;
			}

			return true;
		}

		/// <summary>
		/// Creates and returns a deep copy of the object
		/// </summary>
		/// <returns></returns>
		public Galvator.DecisionTools.NeuralNets.IndependentVariables Copy()
		{
			// MemberwiseClone shares references, so each child is replaced by its own copy to make
			// the result independent.
			IndependentVariables newObject = (IndependentVariables)(this.MemberwiseClone ());
			newObject._independentNumericVariables = (Galvator.DecisionTools.NeuralNets.NumericVariables)
				(this._independentNumericVariables.Copy ());
			newObject._independentCategoryVariables = (Galvator.DecisionTools.NeuralNets.CategoryVariables)
				(this._independentCategoryVariables.Copy ());
			newObject._tagVariable = (Galvator.DecisionTools.NeuralNets.TagVariable)
				(this._tagVariable.Copy ());
			return newObject;
		}

		/// <summary>
		/// Frees data in all child objects
		/// </summary>
		internal void FreeData ()
		{
			this._independentNumericVariables.FreeData ();
			this._independentCategoryVariables.FreeData ();
			// The tag is nulled only when it holds data, which keeps the setter from running
			// needlessly.
			if (this._tagVariable.Data != null)
				this._tagVariable.Data = null;
		}
		#endregion
	}
}
