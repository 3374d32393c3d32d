/*
 * Keeps an ordered list of NumericVariable objects that can also be looked up by name, using
 * NamedObjectList's hashtable and list. In structure form the count is stored as a field, and each
 * variable as a child whose id is a large base plus its index. The structure constructor rebuilds
 * the list in that order. Check runs each variable's own check and then requires them all to have
 * the same RealLength.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace Galvator.DecisionTools.NeuralNets
{
	[Serializable]
	[ClassInterface(ClassInterfaceType.None)] 
	public sealed class NumericVariables : NamedObjectList, INumericVariables
	{
		public override void GetObjectData(SerializationInfo info, StreamingContext sc)
		{
			// The version stamp goes first, then the base list data.
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());
			GetObjectDataNamedObjectList(info, sc);
		}


		const int NVARS_COLLECTION_COUNT_ID = 1;
		/// <summary>
		/// Children get ids 1000000000 + i, so three variables use 1000000000, 1000000001 and
		/// 1000000002.
		/// </summary>
		const int NVARS_COLLECTION_BASE_ID = 1000000000;

		internal MStructure GetMStructure(int mStructureID)
		{      
			MStructure theMStructure = new MStructure(mStructureID);
			theMStructure.AddMField(NVARS_COLLECTION_COUNT_ID, Utilities.BytesFromInt32(Count));
			for (int i=0; i<Count; i++)
			{
				theMStructure.ChildStructures.AddExisting(((NumericVariable)this[i]).GetMStructure(NVARS_COLLECTION_BASE_ID + i));
			}
			return theMStructure;
		}

		public NumericVariables()
		{
		}

		internal NumericVariables(SerializationInfo info, StreamingContext sc)
			: base(info, sc)
		{
			// The base constructor has already read the list when this version check runs.
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
		}

		internal NumericVariables(MStructure theStructure)
		{
			int numConditions = Utilities.BytesToInt32(theStructure.GetFieldBytes(NVARS_COLLECTION_COUNT_ID));
			MStructure nVarStructure = null;
			// Variables are added back in index order, so the list keeps the order it had when
			// written.
			for (int i=0; i<numConditions; i++)
			{
				nVarStructure = theStructure.ChildStructures[NVARS_COLLECTION_BASE_ID + i];
				this.AddExisting(new NumericVariable(nVarStructure));
			}
		}

		/// <summary>
		/// Synchronized locks on the list, so concurrent adds to one list run one at a time.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public NumericVariable Add(string name)
		{
			NumericVariable v = new NumericVariable(name);
			AddBase(v);
			return v;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		public NumericVariable AddExisting(NumericVariable variable)
		{
			AddBase(variable);
			return variable;
		}

		public NumericVariable this[string name]   
		{
			get
			{
				// A Hashtable returns null for a name that is not present, so an unknown name
				// gives null, not an exception.
				return (NumericVariable)_hashtable[name];
			}
		}

		public NumericVariable this[int index]   
		{
			get
			{
				return (NumericVariable)_arrayList[index];
			}
		}

		public bool NamesMatch(NumericVariables variables)
		{

			return NamesMatchBase(variables);
		}

		internal bool Check(ref string errorReport)
		{
			foreach (NumericVariable e in this)
				if (!e.Check(ref errorReport))
					return false;
			// Check equal lengths
			int realLength = -1;
			foreach (NumericVariable e in this)
			{
				// The first variable sets the expected length, and any later one that differs
				// fails the check. An empty list passes.
				if (realLength==-1)
					realLength = e.RealLength;
				else
				{
					if (e.RealLength != realLength)
					{
						errorReport = "Numeric variables have unequal lengths";
						return false;
					}
				}
			}
			return true;
		}

		#region COM Methods Not For General Use
		/// <summary>
		/// DispId 0 makes this the default member for COM clients.
		/// </summary>
		[DispId(0)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public NumericVariable COM_ItemNamed(string name)
		{
			return this[name];
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public NumericVariable COM_ItemAt(int index)
		{
			return this[index];
		}

		#endregion
	}
}
