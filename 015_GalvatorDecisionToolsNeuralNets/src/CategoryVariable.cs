/*
 * A named variable whose data is a string array of category labels, together with the set of
 * categories it may take. It builds itself in one of three ways: by name with empty categories,
 * from serialization info, or from an MStructure whose category set sits under child id 1101.
 * Check runs the base checks and then rejects any null entry in the real index range.
 * CheckDataAgainstCategories rejects any flagged, non-missing label that is not in a reference
 * category set. Copy clones the object and gives the copy its own category set.
 */
using System;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace Galvator.DecisionTools.NeuralNets
{
	[ClassInterface(ClassInterfaceType.None)]
	[Serializable]
	public sealed class CategoryVariable : Variable, ICategoryVariable
	{
		/// <summary>
		/// Child id under which the category set is stored in and read back from an MStructure.
		/// </summary>
		private const int _validCategories_id = 1101;

		internal VariableCategories _validCategories;

		/// <summary>
		/// Equal only for another object of exactly this runtime type with equal base variable
		/// fields and equal category sets.
		/// </summary>
		public override bool IsEqual(INamedObject namedObject)
		{
			if (namedObject == null)
			{
				return false;
			}
			if (!this.GetType().Equals(namedObject.GetType()))
			{
				return false;
			}
			CategoryVariable objB = (CategoryVariable)namedObject;

			if (!this.IsEqualVariable(objB))
			{
				return false;
			}
			if (!_validCategories.IsEqual(objB._validCategories))
			{
				return false;
			}
			return true;
		}

		internal bool InvariantCategoryVariable()
		{
			InvariantVariable();
			return true;
		}

		/// <summary>
		/// Writes the base variable data, then the version info, then the category set.
		/// InitializeCategoryVariable reads back the category set by name.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			this.GetObjectDataVariable(info, sc);
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
			info.AddValue("_validCategories", _validCategories);
		}

		internal override MStructure GetMStructure(int mStructureID)
		{
			MStructure mStructure = new MStructure(mStructureID);
			this.AddToMStructureFromBase(mStructure);
			mStructure._childStructures.AddExisting(_validCategories.GetMStructure(_validCategories_id));
			return mStructure;
		}

		#region Constructors
		public CategoryVariable(string name) : base(name)
		{
			this.InitializeCategoryVariable(null, null);
		}
		
		internal CategoryVariable(SerializationInfo info, StreamingContext sc) : base(info, sc)
		{
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, this.GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
			this.InitializeCategoryVariable(info, null);
		}

		internal CategoryVariable(MStructure theStructure) : base(theStructure)
		{
			this.InitializeCategoryVariable(null, theStructure);
		}
		
		private void InitializeCategoryVariable(SerializationInfo info, MStructure theStructure)
		{
			if (info == null && theStructure == null)			// Standard constructor
			{
				_validCategories = new VariableCategories();
			}
			else if (info != null)
			{	// Deserializing
				// Serialized data with no _validCategories entry is still read and gets an empty
				// category set.
				if (Utilities.NameExists(info, "_validCategories"))
				{
					_validCategories = (VariableCategories) info.GetValue("_validCategories", typeof(VariableCategories));
				}
				else
				{
					_validCategories = new VariableCategories();
				}
			}
			else
			{	// Message data passed
				// The category set is rebuilt from the child structure that GetMStructure stored
				// under id 1101.
				_validCategories = new VariableCategories(theStructure.ChildStructures[_validCategories_id]);
			}
		}
		#endregion
		
		#region Properties
				
		public static string MissingDataValue
		{
			get {return "";}
		}

		public string[] Data 
		{
			get {return (string[])_data;}
			set {this.DataSetVariable(value);}
		}

		public VariableCategories ValidCategories
		{
			get {return _validCategories;}
			set
			{
				// A null category set is refused, so _validCategories is never null after
				// construction.
				if (value == null)
				{
					throw new Exception("Null passed for Categories of CategoryVariable object");
				}
				_validCategories = value;
			}
		}
		#endregion

		#region Virtual methods

		/// <summary>
		/// Scans only RealIndexStart to RealIndexStop and stops at the first null. The position is
		/// reported 1-based next to the array index, e.g. index 4 is reported as position 5.
		/// </summary>
		internal bool CheckCategoryData(ref string errorReport)
		{
			for (int i=RealIndexStart; i<=RealIndexStop; i++)
			{
				string categoryAtThisIndex = (string) _data.GetValue(i);
				if (categoryAtThisIndex == null)
				{
					errorReport = "The data array in category variable \"" + _name  + 
						"\" contains no value at position " + (i+1).ToString() + " (array index " + i.ToString() + ")";
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Only indices whose toProcessFlags entry is true are checked, and missing values pass.
		/// toProcessFlags must cover every index up to RealIndexStop.
		/// </summary>
		internal bool CheckDataAgainstCategories(VariableCategories refCategories, ref string errorReport, bool[] toProcessFlags)
		{
			for (int i=RealIndexStart; i<=RealIndexStop; i++)
			{
				if (toProcessFlags[i])
				{
					string thisCategory = (string) _data.GetValue(i);
					if (thisCategory != MissingDataValue && !refCategories.Contains(thisCategory))
					{
						errorReport = "Invalid category \"" + thisCategory + "\" in variable " + _name;
						return false;
					}
				}
			}
			return true;
		}

		/// <summary>
		/// The checks run in order and stop at the first failure; the data array must exist before
		/// the indices and entries are checked.
		/// </summary>
		internal override bool Check(ref string errorReport)
		{
			if (!this.CheckDataArrayNotNull(ref errorReport))
			{
				return false;
			}
			if (!CheckIndices(ref errorReport))
			{
				return false;
			}
			if (!CheckCategoryData(ref errorReport))
			{
				return false;
			}
			return true;
		}
		
		internal override TypeOfVariable GetVariableType()
		{
			return TypeOfVariable.CategoryVariable;
		}
		#endregion
		
		#region Public methods
		
		public override object Copy()
		{
			// MemberwiseClone shares the data array with the original; only the category set is
			// copied separately.
			CategoryVariable newItem = (CategoryVariable)MemberwiseClone();
			newItem._validCategories = (VariableCategories)ValidCategories.Copy();
			return newItem;
		}
		#endregion
		
		internal override bool MissingDataValueAt(int i)
		{
			return Utilities.StringIsEmpty((string)_data.GetValue(i));
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void COM_DataSet(ref string[] data) 
		{
			DataSetVariable(data);
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void COM_DataGet(ref string[] data) 
		{
			// The caller must pass an unassigned array. It then receives the internal array
			// itself, not a copy.
			if (data != null)
			{
				throw new Exception("The DataGet() method requires an unallocated array variable.");
			}
			data = (string[])_data;
		}
		#region Constants
		internal const double DEFAULT_YES = 1.0;
		internal const double DEFAULT_NO  = 0.0;
		#endregion
	}
}
