using System;
using System.Runtime.CompilerServices;
using System.Collections;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// A variant collection of NumericVariable objects.
	/// 
	/// </summary>
	[Serializable]
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class NumericVariables: NamedObjectList, INumericVariables
	{
		private const int NVARS_COLLECTION_COUNT_ID = 1;
		private const int NVARS_COLLECTION_BASE_ID = 1000000000;


		/// <summary>
		/// For use by the marshaler only.
		/// </summary>
		public override void GetObjectData(
			SerializationInfo info,
			StreamingContext sc)
		{
			//Set minimum DESERIALIZING library version value and check that it is <= the library version value of this minimum version
			Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, 
				Utilities.GetMinimumDeserializingLibraryVersion());

			//Collection-object-specific member serialization 
			GetObjectDataNamedObjectList(info, sc);
		}

		internal MStructure GetMStructure(int mStructureID)
		{
			MStructure theStructure = new MStructure(mStructureID);

			theStructure.AddMField(NVARS_COLLECTION_COUNT_ID, Utilities.BytesFromInt32(Count));

			//Each NumericVariable child
			for(int i=0; i<Count; i++)	//ArrayList[] syntax (NOT hashtable regardless of new or delete)
			{
				theStructure.ChildStructures.AddExisting(
					this[i].GetMStructure(NVARS_COLLECTION_BASE_ID + i));
			}
			return theStructure;
		}

		/// <summary>
		/// Constructor for internal use only.
		/// User-level access can be gained through methods in TrainingInput.
		/// </summary>
		public NumericVariables() {}
		
		/// <summary>
		/// For use by the Deserializer only.  
		/// </summary>
		internal NumericVariables( 
			SerializationInfo info,
			StreamingContext sc) : base(info, sc) 
		{
			//Above will only throw an exception in very unlikely situations that cannot be recovered from
			//in code below, which is mostly insurance in case we need to read back a file from an earlier or 
			//later version of NTDK or NeuralTools
						
			Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), 
				Utilities.GetMinimumSerializingLibraryVersion());
		}

		/// <summary>
		/// Internal use only.
		/// </summary>
		internal NumericVariables(MStructure theStructure)
		{
			int count = Utilities.BytesToInt32(theStructure.GetFieldBytes(NVARS_COLLECTION_COUNT_ID));

			MStructure aChildStructure = null;

			for (int i=0; i<count; i++)
			{
				aChildStructure = theStructure.ChildStructures[NVARS_COLLECTION_BASE_ID + i];
				
				AddExisting(new NumericVariable(aChildStructure));
			}
		}

		/// <summary>
		/// Creates a new NumericVariable with the given name and adds it to this collection.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public NumericVariable Add(string name)
		{
			NumericVariable theVariable = new NumericVariable(name);
			AddBase(theVariable);
			return theVariable;
		}

		/// <summary>
		/// Inserts an existing numeric variable into the collection.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public NumericVariable AddExisting(NumericVariable variable)
		{
			AddBase(variable);
			return variable;
		}

		/// <summary>
		/// Gets the NumericVariable object with the specified name, or null if
		/// does not exist.
		/// 
		/// </summary>
		public NumericVariable this[string name] /* Indexer allows users call numericVariables["Age"] */
		{
			get { return (NumericVariable) _hashtable[name]; }
		}

		/// <summary>
		/// Gets the NumericVariable object with the specified index, a subscript
		/// from 0 to N-1, where N = .Count, the number of variables.
		/// 
		/// </summary>
		public NumericVariable this[int index] /* Indexer allows users call numericVariables[3] */
		{
			get { return (NumericVariable) _arrayList[index]; }
		}

		/// <summary>
		/// Returns True iff the variables have the same names in the same order as this collection.
		/// </summary>
		public bool NamesMatch(NumericVariables variables)
		{
			return NamesMatchBase(variables);
		}

		/// <summary>
		/// Checks all variables, and that all are of the same length.
		/// </summary>
		internal bool Check(ref String errorReport)
		{
			foreach (NumericVariable nv in this)
			{
				if (!nv.Check(ref errorReport))
				{
					return false;
				}
			}

			int realLengthOfFirstVariable = -1;
			
			foreach (NumericVariable nv in this)
			{
				if (realLengthOfFirstVariable == -1)
				{
					realLengthOfFirstVariable = nv.RealLength;
				}
				else
				{
					if (nv.RealLength != realLengthOfFirstVariable)
					{
						errorReport = "Numeric variables have unequal lengths";
						return false;
					}
				}
			}

			return true;
		}


		//NEVER DOCUMENTED:

		[DispId(0)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public NumericVariable COM_ItemNamed (string name) 
		{ return this[name]; }

		[EditorBrowsable(EditorBrowsableState.Never)]
		public NumericVariable COM_ItemAt(int index) 
		{ return this[index]; }
	}
}
