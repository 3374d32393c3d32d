using System;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;
using System.Text;
using System.Runtime.CompilerServices;

namespace Galvator.DecisionTools.NeuralNets
{
    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************
    // *****
    // *****
    // *****  class Variable
    // *****
    // *****
    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************


    /// <summary>
    /// Base class from which all variables are derived.
    /// </summary>
    [Serializable()]
    [ComVisible(false)]    
    public abstract class Variable : INamedObject, System.Runtime.Serialization.ISerializable
    {
        /// <summary>
        /// These IDs are shared with subclasses that add their own fields to the same MStructure,
        /// so subclass IDs have to avoid 1 to 3.
        /// </summary>
        const int _name_id           = 1;
        const int _dataIndexStart_id = 2;
        const int _dataIndexStop_id  = 3;

    // ******************************* begin declaration section ************************************
    internal string               _name;
    internal int                  _dataIndexStart;
    internal int                  _dataIndexStop;

    internal Array                _data;

    // ******************************* end declaration section ************************************


        // ------ abstract methods
        /// <summary>
        /// Determines whether the specified System.Object is equal to the current variable
        /// </summary>
        public abstract bool IsEqual(INamedObject namedObject);

        /// <summary>
        /// Populates a System.Runtime.Serialization.SerializationInfo with the data needed to serialize the target object.
        /// </summary>   
        public abstract void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext sc);         

        // ------- internal methods
        /// <summary>
        /// Returns an MStructure object used to communicate with M
        /// </summary>
        internal abstract 
        MStructure 
        GetMStructure(int mStructureID);
        
        /// <summary>
        /// Checks the variable for internal consistency.
        /// </summary>
        internal abstract bool Check(ref string errorReport);           
        
        /// <summary>
        /// Copies a variable
        /// </summary>
        public abstract object Copy();

        /// <summary>
        /// Passes true if value at i is missing.
        /// </summary>
        internal abstract bool MissingDataValueAt(int i);

        /// <summary>
        /// Returns the type of the variable.
        /// </summary>
        internal abstract TypeOfVariable GetVariableType();        

        /// <summary>
        /// Returns true for Variable classes which are invariant with the number of submit variables; don't care about the length of VariableValue lists because such lists are empty.
        /// </summary>  
        internal bool InvariantVariable() {return true;}

        /// <summary>
        /// Checks equality of a variable and the current variable
        /// </summary>
        internal
        bool IsEqualVariable(Variable theVariable)
        {
             // Names are compared with culture-sensitive comparison and are case-sensitive.
             if (String.Compare(_name, theVariable._name) != 0) return false;
             if (_dataIndexStart != theVariable._dataIndexStart) return false;
             if (_dataIndexStop != theVariable._dataIndexStop ) return false;
             

            // XOR is true when exactly one of the two arrays is null; two null arrays count as
            // equal.
            if (_data == null ^ theVariable._data == null) return false; // one null while one isn't
            if (_data != null && theVariable._data != null)
            {
                Array thisData = _data;
                Array otherData = theVariable._data;
                // Both arrays must have the same bounds; elements are then compared with Equals,
                // after boxing, and a null element throws.
                if (thisData.GetLowerBound(0) != otherData.GetLowerBound(0)) return false;
                if (thisData.GetUpperBound(0) != otherData.GetUpperBound(0)) return false;
                for (int i = thisData.GetLowerBound(0); i <= thisData.GetUpperBound(0); i++)
                    if (!thisData.GetValue(i).Equals(otherData.GetValue(i))) return false;                
            }

            return true;
        }

        /// <summary>
        /// Populates a System.Runtime.Serialization.SerializationInfo with the data needed to serialize the target object.
        /// </summary>
        /// <remarks>
        /// <para>A choice was to have a uniform mechanism in all serialized variable objects, even though manageable and unmanageable variable properties are not exposed to M. Compared to an implementation that uses custom serialization techniques, this design has several incovenients: </para>
        /// <para>The following incovenients arise with this design.</para>
        /// <para>(3) By default i.e. not exposed to native clients, properties of variables are separated into manageable and unmanageable categories. On the downside, this leads to book-keeping AND synchronization difficulties when variables are serialized. To deal with this, properties of the manageable and unmanageable type are serialized on a one-by-one basis using separate techniques.</para>        
       /// </remarks>
        internal 
        void
        GetObjectDataVariable(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext sc)
        {
            info.AddValue("_name", _name);            
            info.AddValue("_dataIndexStart", _dataIndexStart); 
            info.AddValue("_dataIndexStop", _dataIndexStop);            

    // ------------------- data
            info.AddValue("_data", _data);            
        }
        

        /// <summary>
        /// Create an M structure from base class
        /// </summary>
        internal void AddToMStructureFromBase(MStructure theStructure)
        {
            theStructure.AddMField(_name_id, Utilities.BytesFromString(_name));            
            theStructure.AddMField(_dataIndexStart_id, Utilities.BytesFromInt32(_dataIndexStart));
            theStructure.AddMField(_dataIndexStop_id, Utilities.BytesFromInt32(_dataIndexStop));            
        }

    // ------ constructors
        /// <summary>
        /// Constructs a varible.
        /// </summary>
        internal Variable()
        {  
            // The internal constructor gives the fixed name "variable", the same fallback used
            // when a stream has no name.
            _name = "variable";
            InitializeVariable(null, null);            
        }

        /// <summary>
        /// Constructs a variable with a given name.
        /// </summary>
        public Variable(string name) 
        {
            if (Utilities.StringIsEmpty(name)) throw new Exception("Variable name cannot be empty");
            _name = name;            
            InitializeVariable(null, null);
        }

        /// <summary>
        /// Default constructor used in deserialization: required by ISerializable.
        /// </summary>
        internal 
        Variable(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext sc)
        {            
            InitializeVariable(info, null);
        }

        /// <summary>
        /// Constructor used for creation of an object from MStructure
        /// </summary>
        internal Variable(MStructure theStructure)
        {
            InitializeVariable(null, theStructure);
        }

        /// <summary>
        /// Initializes variable
        /// </summary>
        private void InitializeVariable(SerializationInfo info, MStructure theStructure)
        {
            // ------ assign defaults           
            if (info == null && theStructure == null)
            {              
                // Start and stop both at -1 mean the whole data array is used, with its bounds
                // found through RealIndexStart and RealIndexStop.
                _dataIndexStart = -1;
                _dataIndexStop = -1;
                return;
            }

            // ------ assign variables from serialized or marshaled info
            if (info != null) // called in deserialization
            {                
                if (Utilities.NameExists(info, "_name"))
                    _name = info.GetString("_name");
                else
                    _name = "variable";

                if (Utilities.NameExists(info, "_dataIndexStart"))
                    _dataIndexStart = info.GetInt32("_dataIndexStart");
                else
                    _dataIndexStart = -1;
            
                
                if (Utilities.NameExists(info, "_dataIndexStop"))
                    _dataIndexStop = info.GetInt32("_dataIndexStop");
                else
                    _dataIndexStop = -1;
            
                // data
                if (Utilities.NameExists(info, "_data"))
                    _data = (Array) info.GetValue("_data", typeof(Array));
                else
                    _data = null;                            
            }
            else // called in MStructure creation
            {
                _name = Utilities.BytesToString(theStructure.GetFieldBytes(_name_id));
                _dataIndexStart = Utilities.BytesToInt32(theStructure.GetFieldBytes(_dataIndexStart_id));
                _dataIndexStop  = Utilities.BytesToInt32(theStructure.GetFieldBytes(_dataIndexStop_id));                
                // The data array never travels through MStructure, so it has to be set again with
                // DataSetVariable.
                _data = null;
            }
        }      
        
        // ------ properties accessible to managed code: get only
        /// <summary>Name of this variable.</summary> 
        public
        string
        Name
        {
            get
            {
                return _name;
            }
        }

        /// <summary>First index of the data vector. Must be within the valid range of the Data array.</summary> 
        public int DataIndexStart
        {
            get
            {                
                return _dataIndexStart;
            }
            set
            {     
                _dataIndexStart = value;
            }
        }


        /// <summary>Last index of the data vector. Must be within the valid range of the Data array.</summary>   
        public int DataIndexStop
        {
            get
            {                
                return _dataIndexStop;
            }
            set
            {     
                _dataIndexStop = value;
            }
        }

        /// <summary>
        /// As _dataIndexStart if _dataIndexStart >= 0; lower bound of _data if _dataIndexStart < 0
        /// </summary>
        internal int
        RealIndexStart
        {
            get
            {
                // The array bounds are used only when both indices are negative; if only one is
                // negative, the raw values are returned as they are.
                if (_dataIndexStart < 0 && _dataIndexStop < 0)
                    return _data.GetLowerBound(0);
                else
                    return _dataIndexStart;
            }
        }

        /// <summary>
        /// As _dataIndexStop if _dataIndexStop >= 0; upper bound of _data if _dataIndexStop < 0
        /// </summary>
        internal int
        RealIndexStop
        {
            get
            {
                // When both indices are negative, _data must not be null here, or GetUpperBound
                // throws.
                if (_dataIndexStart < 0 && _dataIndexStop < 0)
                    return _data.GetUpperBound(0);
                else
                    return _dataIndexStop;
            }
        }

        /// <summary>
        /// = RealIndexStop - RealIndexStart + 1
        /// </summary>
        internal int
        RealLength
        {
            get
            {
                // Example: indices 2 to 5 give a length of 4.
                return RealIndexStop - RealIndexStart + 1;
            }
        }

        /// <summary>
        /// Sets data in realm of common code
        /// </summary>
        internal void
        DataSetVariable(Array data)
        {
            // Null is accepted and clears the data, but an empty array throws.
            if (data != null && data.Length == 0 ) throw new Exception("Zero-length array passed for data in variable " + _name);
            _data = data;                        
        }

        /// <summary>
        /// Passes true if data array is not null
        /// </summary>
        internal
        bool
        CheckDataArrayNotNull(ref string errorReport)
        {
            if (_data == null)
            {
                errorReport = "Data array null in variable " + _name;
                return false;
            }
            return true;
        }

        /// <summary>
        /// Passes true if data indices are valid
        /// </summary>
        internal
        bool
        CheckIndices(ref string errorReport)
        {
            // When both indices are negative, the range check is skipped, and the whole array is
            // in use.
            if (_dataIndexStart < 0 && _dataIndexStop < 0)
                return true;

            // Start has to be at or above the lower bound, stop at or below the upper bound, and
            // start no greater than stop. This assumes _data is not null, so CheckDataArrayNotNull
            // has to be called first.
            if (_dataIndexStart < _data.GetLowerBound(0) ||
                _dataIndexStop > _data.GetUpperBound(0)  ||
                _dataIndexStart > _dataIndexStop)
            {
                errorReport = "Invalid index settings in variable " + _name;
                return false;
            }            
            
            return true;
        }
    }    

    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************
    // *****
    // *****
    // *****  class VariableCategories
    // *****
    // *****
    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************
    /// <summary>An indexable collection of variable categories. An object of this class is accessed via the <see cref="CategoryVariable.ValidCategories"/> property of the <see cref="CategoryVariable"/> object. A variable category is accessed by the <see cref=" this"/> property.</summary>
    /// <remarks>
    /// <para>There are two properties associated with each category which are important in training: Name and Prior probability.</para>
    /// <para>Prior Probability is Used by the training algorithm to adjust the random weight initialization probabilities of network connections. When prior probabilities are not specified (set ProbabilityValidationTests = False), all layers get the same probabilities as if the prior probability for each class was one over the number of classes.</para>
    /// <para>If any category has a prior probability set by the user (is not -1), each layer gets probabilities proportional to the number of cases in each class times its user-specified weight (the default weight is 1).</para>
    /// <para>To solve numerical issues the initial probability for each case is guaranteed to be greater than zero. The minimum value of the initial probabilities of the classes enters as a parameter in the convergence test in training. Classes with initial probabilities smaller than the parameter are ignored in training. To allow rare occurrences to be properly represented in the postdiction neural nets this parameter is set automatically and cannot be overridden.</para>
    ///  <para>Note that parameter optimizers such as CG overwrite convergence tests and attempt multiple stages of training. The weights of the neural nets will not come out as function a of the initial probabilites (they are randomized every stage) though the number of stages and training time will be a function of initial probabilities.</para>
    /// </remarks>
    [Serializable]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class VariableCategories : NamedObjectList, IVariableCategories
    {
        const int VCATS_COLLECTION_COUNT_ID = 1;
        /// <summary>
        /// Each child category uses this base plus its position as its ID. Example: the third
        /// category gets 1000000002, which keeps the child IDs clear of the count field, ID 1.
        /// </summary>
        const int VCATS_COLLECTION_BASE_ID = 1000000000;

        /// <summary>
        /// Populates a System.Runtime.Serialization.SerializationInfo with the data needed to serialize the target object.
        /// </summary>
        public
        override
        void
        GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext sc) 
        {
            Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());            
            // Version information is written before the list contents, the same order the other
            // serializable classes here use.
            GetObjectDataNamedObjectList(info, sc);
        }

        /// <summary>
        /// Returns an MStructure object used to communicate with M
        /// </summary>
        internal MStructure GetMStructure(int mStructureID)
        {
            MStructure theStructure = new MStructure(mStructureID);
            theStructure.AddMField(VCATS_COLLECTION_COUNT_ID, Utilities.BytesFromInt32(Count));
            for (int i = 0; i < Count; i++)
                theStructure.ChildStructures.AddExisting(this[i].GetMStructure(VCATS_COLLECTION_BASE_ID + i));
            return theStructure;
        }

        // ------ constructors
        /// <summary>
        /// Constructs an empty category object.
        /// </summary>
        public 
        VariableCategories()
        {
        }

        /// <summary>
        /// Default constructor used in deserialization: required by ISerializable.
        /// </summary>
        internal
        VariableCategories(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext sc) 
        : base (info, sc)
        {
            // The compatibility check runs after the base has read the list, because base
            // constructors run first in C#.
            Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
        }

        /// <summary>
        /// Constructor used for creation of an object from MStructure
        /// </summary>
        internal VariableCategories(MStructure theStructure)
        {            
            // A count of zero gives an empty collection and no child lookups.
            int collectionCount = Utilities.BytesToInt32(theStructure.GetFieldBytes(VCATS_COLLECTION_COUNT_ID)); // for some data collections below are empty
            MStructure categoryStructure = null;
            for (int i = 0; i < collectionCount; i++)
            {             
                categoryStructure = theStructure.ChildStructures[VCATS_COLLECTION_BASE_ID + i];                              
                AddExisting(new VariableCategory(categoryStructure));
            }
        }        

        /// <summary>
        /// Creates a new category with the specified name, but fails if a category with that name already exists.
        /// </summary>
        /// <param name="name">Name of the new category to create.</param>
        /// <returns>A variable category with the specified name</returns>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public VariableCategory Add(string name)
        {
            VariableCategory variable = new VariableCategory(name);       
            // AddBase rejects a name that is already in the collection, so category names stay
            // unique.
            AddBase(variable);
            return variable;
        }

        /// <summary>
        /// Adds the given to the collection of valid categories, but fails if it is already there.
        /// </summary>
        /// <param name="variable">Passing an exiting category is allowed.</param>
        /// <returns>A category variable with the specified name</returns>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public VariableCategory AddExisting(VariableCategory variable)
        {
             AddBase(variable);
            return variable;
        }


        /// <summary>
        /// Gets a named valid variable category 
        /// </summary>
        public VariableCategory this[string name]
        {
            get
            {
                // A name that is not in the hashtable gives null rather than throwing.
                return ((VariableCategory) _hashtable[name]);
            }
        }

        /// <summary>
        /// Gets a valid variable category with a given index 
        /// </summary>
        public VariableCategory this[int index]
        {
            get
            {
                // An index out of range throws from the ArrayList.
                return ((VariableCategory) _arrayList[index]);
            }
        }

        /// <summary>
        /// Passes true if categories have the same names, in order.
        /// </summary>
        public bool NamesMatch(VariableCategories categories)
        {
            return NamesMatchBase(categories);
        }


        /// <summary>
        /// Gets a specific variable category. This member supports native clients (<i>COM_</i>). Use the string or index overloads in C# and other managed-code languages.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [DispId(0)]
        public VariableCategory COM_ItemNamed(string name)
        {
            return this[name];
        }

        /// <summary>
        /// Gets a specific variable category. This member supports native clients (<i>COM_</i>). Use the string or index overloads in C# and other managed-code languages.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public VariableCategory COM_ItemAt(int index)
        {
            return this[index];
        }
    }

    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************
    // *****
    // *****
    // *****  class VariableCategory
    // *****
    // *****
    // ***************************************************************************
    // ***************************************************************************
    // ***************************************************************************
    /// <summary>A category for a  <see cref="CategoryVariable"/>.</summary>
    /// <remarks>
    /// <para>Variable categories are not to be created by the user directly, but rather are handled by the <see cref="CategoryVariable"/> object. The member <see cref="CategoryVariable.ValidCategories"/> of the <see cref="CategoryVariable"/> object allows the user to access and modify the categories of independent or dependent variables.</para> 
    /// <para>Each category has a <see cref="Name"/> and a prior probability parameter. <see cref="Name"/> is as specified when the category is created. The prior probability parameter is explained below.</para>
    /// <para> Prior Probability is Used by the training algorithm to adjust the random weight initialization probabilities of network connections. When prior probabilities are not specified (set ProbabilityValidationTests = False), all layers get the same probabilities as if the prior probability for each class was one over the number of classes.</para>
    /// <para>If any category has a prior probability set (the parameter is not negative), each layer gets probabilities proportional to the number of cases in each class times its weight (the default weight for each category is 1).</para>
    /// <para>To solve numerical issues the initial probability for each case is guaranteed to be greater than zero. The minimum value of the initial probabilities of the classes enters as a parameter in the convergence test in training. Classes with initial probabilities smaller than the parameter are ignored in training. To allow rare occurrences to be properly represented in the postdiction neural nets this parameter is set automatically and cannot be overridden.</para>
    /// <para>Note that parameter optimizers such as CG overwrite convergence tests and attempt multiple stages of training. The weights of the neural nets will not come out as function a of the initial probabilites (they are randomized every stage) though the number of stages and training time will be a function of initial probabilities.</para>
    /// </remarks>
    [Serializable()]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class VariableCategory : INamedObject, IVariableCategory, System.Runtime.Serialization.ISerializable
    {
        const int _name_id = 1;
        const int _priorProbabilityParam_id = 2;
        const int _linearRegressionCoefficient_id = 3;

    // ******************************* begin declaration section ************************************    
    internal string           _name;    
    /// <summary>
    /// The prior probability parameter is -1 when no prior is set; a negative value means none is
    /// set.
    /// </summary>
    private double            _priorProbabilityParam;
    internal double           _linearRegressionCoefficient;

    // predicted data distribution used in training by doing some book-keeping unknown to T
    internal int              _numTrainingCasesWithNoMissingData;         
    // ******************************* end declaration section ************************************    

    // we don't expose handling of this through the the interface object because
    // it is an internal mechanism of training to start training
    internal int              _testingOutputCounter; // counts how many times we are asking for predictions


        /// <summary>
        /// Every time a testing case is processed, this counter is increased by one. Using the counter we know when all test outputs are serviced properly.
        /// </summary>
        internal
        void
        IncrementTestingOutputCounter()
        {
            // This counter is not serialized, copied into an MStructure or compared in IsEqual.
            _testingOutputCounter++;
        }
        // ------ methods

        /// <summary>
        /// Determines whether the specified System.Object is equal to the current variable
        /// </summary>
        public
        bool
        IsEqual(INamedObject namedObject)
        {             
            if (namedObject == null) return false;
            // The types must match exactly; the cast below is only reached once they do.
            if (!GetType().Equals(namedObject.GetType())) return false;

            VariableCategory otherCVC = (VariableCategory) namedObject;

            // The training case count and the testing counter are left out, so categories with
            // different bookkeeping can still compare equal.
            if (!_name.Equals(otherCVC._name)) return false;                        
            if (!_priorProbabilityParam.Equals(otherCVC._priorProbabilityParam)) return false;
            if (!_linearRegressionCoefficient.Equals(otherCVC._linearRegressionCoefficient)) return false;
            return true;
        }
        

        /// <summary>
        /// Populates a System.Runtime.Serialization.SerializationInfo with the data needed to serialize the target object.
        /// </summary>
        public
        void
        GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext sc) 
        {
            Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());

            info.AddValue("_name", _name);
            // The regression coefficient is serialized too; a stream without it reads back as NaN.
            info.AddValue("_linearRegressionCoefficient", _linearRegressionCoefficient);
            info.AddValue("_priorProbabilityParam", _priorProbabilityParam);            
        }

        /// <summary>
        /// Returns an MStructure object used to communicate with M
        /// </summary>
        internal MStructure GetMStructure(int mStructureID)
        {
            MStructure theStructure = new MStructure(mStructureID);
            theStructure.AddMField(_name_id, Utilities.BytesFromString(_name));
            theStructure.AddMField(_priorProbabilityParam_id, Utilities.BytesFromDouble(_priorProbabilityParam));
            // The coefficient is sent through MStructure; the reading side treats a missing field
            // as NaN.
            theStructure.AddMField(_linearRegressionCoefficient_id, Utilities.BytesFromDouble(_linearRegressionCoefficient));
            return theStructure;
        }
        // ------ constructors
        /// <summary>
        /// Constructs a variable category with a given name.
        /// </summary>
        public VariableCategory(string name)            
        {
            // The name is checked before anything else, so no category with an empty name is ever
            // created.
            if (Utilities.StringIsEmpty(name)) throw new Exception("Category name cannot be empty");
            _name = name;            
            InitializeVariableCategory(null, null);
        }

        /// <summary>
        /// Default constructor used in deserialization: required by ISerializable.
        /// </summary>
        internal
        VariableCategory(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext sc)     
        {
            Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());
            InitializeVariableCategory(info, null);
        }

        /// <summary>
        /// Constructor used for creation of an object from MStructure
        /// </summary>
        internal VariableCategory(MStructure theStructure)
        {            
            InitializeVariableCategory(null, theStructure);            
        }    

        /// <summary>
        /// Initializes variable category
        /// </summary>
        private void InitializeVariableCategory(SerializationInfo info, MStructure theStructure)
        {  
            // ------ assign defaults           
            if (info == null && theStructure == null)
            {  
                // ----- called on new object construction            
          _priorProbabilityParam = -1;
          // NaN means no regression coefficient has been assigned yet.
          _linearRegressionCoefficient = double.NaN;
                return;
            }

            
            
            // ------ assign variables from serialized or marshaled info
            if (info != null) // called in deserialization
            {
                if (Utilities.NameExists(info, "_name"))
                    _name = info.GetString("_name");
                else
                    _name = "variable category";

                if (Utilities.NameExists(info, "_priorProbabilityParam"))
                    _priorProbabilityParam = info.GetDouble("_priorProbabilityParam");
                else
                    _priorProbabilityParam = -1;

                if (Utilities.NameExists(info, "_linearRegressionCoefficient"))
                    _linearRegressionCoefficient = info.GetDouble("_linearRegressionCoefficient");
                else
                    _linearRegressionCoefficient = double.NaN;
            }
            else // called in MStructure creation
            {
                _name = Utilities.BytesToString(theStructure.GetFieldBytes(_name_id));
                _priorProbabilityParam = Utilities.BytesToDouble(theStructure.GetFieldBytes(_priorProbabilityParam_id));
                if (theStructure.FieldExists(_linearRegressionCoefficient_id))
                    _linearRegressionCoefficient = Utilities.BytesToDouble(theStructure.GetFieldBytes(_linearRegressionCoefficient_id));
                else
                    _linearRegressionCoefficient = double.NaN;
            }
        } // end of InitializeVariableCategory

                
        // ------ properties accessible to managed code: get only
        /// <summary>
        /// Category name.
        /// </summary>
        public string Name
        {
            get
            {
                return _name;
            }
        }
	
	/// <summary>
        /// Slope of the linear regression fit of the output of the hope template for this category. Available only for hope templates with just one slab.
        /// </summary>
        public double LinearRegressionCoefficient
        {
            get
            {
                return _linearRegressionCoefficient;
            }
        }

        /// <summary>
        /// Returns a copy of this VariableCategory. Used internally. Redundent, don't use. 
        /// </summary>
        /// <returns>A copy of this VariableCategory.</returns>
        public object Copy()
        {
            // MemberwiseClone is shallow, but every field is a string or a value type, so the copy
            // shares only immutable data.
            return (MemberwiseClone());
        }        
    }
}
