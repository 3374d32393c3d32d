/*
 * A named collection of CategoryVariable objects that can be serialized, packed into an
 * MStructure, and checked as a whole. In an MStructure, a count field under id 1 is followed by
 * one child structure per variable, numbered from a large base id. The MStructure constructor
 * reads the count and then rebuilds each variable in order. Check validates each variable and then
 * requires all of them to have the same real length.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Runtime.CompilerServices;
using System.ComponentModel;

namespace Galvator.DecisionTools.NeuralNets 
{
	[ClassInterface(ClassInterfaceType.None)]
	[Serializable]
	public sealed class CategoryVariables : NamedObjectList, ICategoryVariables
	{
		public override void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
			GetObjectDataNamedObjectList(info, sc);
		}

		/// <summary>
		/// Three variables become count 3 and children 1000000000, 1000000001 and 1000000002. The
		/// MStructure constructor reads them back with the same ids.
		/// </summary>
		internal MStructure GetMStructure(int mStructureID)
		{
			MStructure mStructure = new MStructure(mStructureID);
			mStructure.AddMField(CVARS_COLLECTION_COUNT_ID, Utilities.BytesFromInt32(Count));
			for (int i=0; i<Count; i++)
			{
				mStructure.ChildStructures.AddExisting(
					this[i].GetMStructure(CVARS_COLLECTION_BASE_ID + i));
			}
			return mStructure;
		}

		#region Constructors
		public CategoryVariables() 
		{
		}
		internal CategoryVariables(SerializationInfo info, StreamingContext sc) : base(info, sc)
		{
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, this.GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
		}

		internal CategoryVariables(MStructure theStructure) 
		{
			int noOfVariables = Utilities.BytesToInt32(theStructure.GetFieldBytes(CVARS_COLLECTION_COUNT_ID));
			MStructure childStructure = null;
			for (int i=0; i<noOfVariables; i++)
			{
				childStructure = theStructure.ChildStructures[CVARS_COLLECTION_BASE_ID + i];
				this.AddExisting(new CategoryVariable(childStructure));
			}
		}
		#endregion

		#region Public methods
		
		[MethodImpl(MethodImplOptions.Synchronized)] // this new method is intrinsically synchronized
		public CategoryVariable Add(string name) 
		{
			CategoryVariable newCategoryVariable = new CategoryVariable(name);
			this.AddBase(newCategoryVariable);
			return newCategoryVariable;
		}

		[MethodImpl(MethodImplOptions.Synchronized)] // this new method is intrinsically synchronized
		public CategoryVariable AddExisting(CategoryVariable variable)
		{
			this.AddBase(variable);
			return variable;
		}
		#endregion
		
		/// <summary>
		/// Looks the variable up in the name hashtable; a name that is not there yields null.
		/// </summary>
		public CategoryVariable this[string name] 
		{
			get {return (CategoryVariable)_hashtable[name];}
		}

		public CategoryVariable this[int index] 
		{
			get {return (CategoryVariable)_arrayList[index];}
		}
		[DispIdAttribute(0), EditorBrowsable(EditorBrowsableState.Never)]
		public CategoryVariable COM_ItemNamed(string name)
		{
			return this[name];
		}
		[EditorBrowsable(EditorBrowsableState.Never)]
		public CategoryVariable COM_ItemAt(int index)
		{
			return this[index];
		}
		
		public bool NamesMatch(CategoryVariables variables)
		{
			return NamesMatchBase(variables);
		}

		/// <summary>
		/// Stops at the first variable that fails its own check. The first variable's RealLength is
		/// the reference for the rest. An empty collection passes.
		/// </summary>
		internal bool Check(ref string errorReport)
		{
			foreach (CategoryVariable cv in this)
			{
				if (!cv.Check(ref errorReport))
				{
					return false;
				}
			}

			int theRealLength = -1;
			foreach (CategoryVariable cv in this)
			{
				if (theRealLength == -1)
				{
					theRealLength = cv.RealLength;
				}
				else if (cv.RealLength != theRealLength)
				{
					errorReport = "Category variables have unequal lengths";
					return false;
				}
			}
			return true;
		}
		#region Constants
		private const int CVARS_COLLECTION_COUNT_ID = 1;
		private const int CVARS_COLLECTION_BASE_ID = 1000000000;
		#endregion
	}
}
