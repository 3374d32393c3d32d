/*
 * A serializable, name-keyed collection of VariableCategory objects built on NamedObjectList and
 * exposed to COM only through IVariableCategories. It saves in two ways. .NET serialization writes
 * version info and then the base list. MStructure writes a count field and one child structure per
 * category, and the MStructure constructor reads the count back and fetches each child by the same
 * ID, so categories return in their saved order. Add and AddExisting are synchronized on the
 * instance.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    [ClassInterface(ClassInterfaceType.None)]
    [Serializable()]
    public sealed class VariableCategories : NamedObjectList, IVariableCategories 
    {
        // for MStructure use
        private const int VCATS_COLLECTION_COUNT_ID = 1;
        /// <summary>
        /// Each child's ID is this base plus its index, so three categories are written as base,
        /// base+1 and base+2.
        /// </summary>
        private const int VCATS_COLLECTION_BASE_ID  = 1000000000;
        
        // needed for .NET remoting // ISerializable implementation
        public override void GetObjectData(SerializationInfo info, StreamingContext sc)
        {
            // Writes version info that the deserializing constructor later checks, then lets the
            // base class write the list itself.
            Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK
                (info, Utilities.GetMinimumDeserializingLibraryVersion());
            GetObjectDataNamedObjectList(info, sc);

        } // GetObjectData(..)
        
        // for MStructure use
        internal MStructure GetMStructure(int mStructureID)
        {
            MStructure mStructure = new MStructure(mStructureID);
            // The count is written first so the MStructure constructor knows how many children to
            // fetch.
            mStructure.AddMField(VCATS_COLLECTION_COUNT_ID, Utilities.BytesFromInt32(Count));
            for (int i = 0; i < Count; i++)
            {
                // Each category writes its own fields into a child structure whose ID records its
                // position.
                mStructure.ChildStructures.AddExisting(this[i].GetMStructure(VCATS_COLLECTION_BASE_ID + i));
            }
            return mStructure;

        } // GetMStructure()

        public VariableCategories()
        {
        } // VariableCategories()
        
        /// <summary>
        /// C# runs the base constructor first, so the list is already read from info when the
        /// version check runs.
        /// </summary>
        internal VariableCategories(
            System.Runtime.Serialization.SerializationInfo info, 
            System.Runtime.Serialization.StreamingContext sc) : base(info, sc)
        {
            Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion
                (info, this.GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());

        } // VariableCategories(..)

        // for MStructure use
        internal VariableCategories(MStructure theStructure)
        {
            // Children are fetched by base ID plus index, matching GetMStructure; a count of 0
            // leaves the collection empty.
            Int32 theCount = Utilities.BytesToInt32(theStructure.GetFieldBytes(VCATS_COLLECTION_COUNT_ID));
            MStructure vCatStructure = null;
            for (int i = 0; i < theCount; i++)
            {
                vCatStructure = theStructure.ChildStructures[VCATS_COLLECTION_BASE_ID + i];
                this.AddExisting(new VariableCategory(vCatStructure));
            }
            
        } // VariableCategories(..)

        /// <summary>
        /// Synchronized locks on this instance, so concurrent Add and AddExisting calls on one
        /// collection run one at a time.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public VariableCategory Add(string name)
        {
            // Constructing the category first means an empty name throws before anything reaches
            // the list.
            VariableCategory theNewVCat = new VariableCategory(name);
            this.AddBase(theNewVCat);
            return theNewVCat;
            
        } // Add(..)
        
        [MethodImpl(MethodImplOptions.Synchronized)]
        public VariableCategory AddExisting(VariableCategory variable)
        {
            // The caller's object goes to AddBase as is, and the same reference is returned.
            this.AddBase(variable);
            return variable;

        } // AddExisting(..)

        /// <summary>
        /// Hides the base indexer to return the typed category, looked up by name in the base's
        /// hashtable.
        /// </summary>
        public new VariableCategory this[string name]
        {
            get
            {
                return (VariableCategory)_hashtable[name];
            }
        }

        /// <summary>
        /// Positional lookup in the base's list; the cast assumes every element is a
        /// VariableCategory.
        /// </summary>
        public new VariableCategory this[int index]
        {
            get
            {
                return (VariableCategory)_arrayList[index];
            }
        }

        public bool NamesMatch(VariableCategories categories)
        {
            return this.NamesMatchBase(categories);

        } // NamesMatch(..)

        /// <summary>
        /// DispId 0 makes this the default member for late-bound COM clients, and EditorBrowsable
        /// Never hides it from .NET IntelliSense.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        [DispId(0)]
        public VariableCategory COM_ItemNamed(string name)
        {
            return this[name];

        } // COM_ItemNamed(..)
        
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        public VariableCategory COM_ItemAt(int index)
        {
            return this[index];

        } // COM_ItemAt(..)
        
    } // class VariableCategories
    
} // namespace Galvator.DecisionTools.NeuralNets
