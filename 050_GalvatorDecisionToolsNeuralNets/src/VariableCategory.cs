/*
 * One named category of a category variable, holding a prior probability parameter, a linear
 * regression coefficient and two counters. It can be built from a name, from .NET serialization
 * info or from an MStructure, and all three paths go through InitializeVariableCategory. That
 * method fills in -1 for the prior and NaN for the coefficient whenever a value is not supplied.
 * GetObjectData and GetMStructure both write only the name, the prior and the coefficient. The two
 * counters are never persisted, so they start at zero after any construction.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using Galvator.DecisionTools.NeuralNets;
using Microsoft.Win32;
using Microsoft.Win32.SafeHandles;


namespace Galvator.DecisionTools.NeuralNets
{
    [ClassInterface(ClassInterfaceType.None)]
    [Serializable()]
    public sealed class VariableCategory : INamedObject, IVariableCategory, ISerializable
    {
        // for MStructure use
        private const int _name_id = 1;
        /// <summary>
        /// These field IDs are shared by GetMStructure and the MStructure read path, so changing
        /// one breaks reading structures already written.
        /// </summary>
        private const int _priorProbabilityParam_id = 2;
        private const int _linearRegressionCoefficient_id = 3;

        internal string _name;
        /// <summary>
        /// -1 marks the prior as undefined in every default path below.
        /// </summary>
        private double _priorProbabilityParam;
        /// <summary>
        /// Stays NaN until a value is loaded or assigned.
        /// </summary>
        internal double _linearRegressionCoefficient;
        /// <summary>
        /// Neither save path writes this field, so it is zero after construction and carries over
        /// only through Copy.
        /// </summary>
        internal int _numTrainingCasesWithNoMissingData;

        // this value is updated during testing to record the number of times used for test outputs
        internal int _testingOutputCounter;
        
        // no error checking because too slow and such usage unlikely
        internal void IncrementTestingOutputCounter()
        {
            _testingOutputCounter++;
            
        } // IncrementTestingOutputCounter()

        /// <summary>
        /// Compares the exact runtime type, then the name, prior and coefficient. The two counters
        /// are ignored, so categories that differ only in their counts are equal.
        /// </summary>
        public bool IsEqual(INamedObject namedObject)
        {
            if (namedObject == null)
			{
				return false;
			}
			if (this.GetType().Equals(namedObject.GetType()) == false)
			{
				return false;
			}
			VariableCategory vcat = (VariableCategory)namedObject;
			// String.Equals is ordinal and case-sensitive, so "Red" and "red" are not equal.
			if (this._name.Equals(vcat._name) == false)
			{
				return false;
			}
			if (this._priorProbabilityParam.Equals(vcat._priorProbabilityParam) == false)
			{
				return false;
			}
			// Unlike ==, double.Equals treats NaN as equal to NaN, so two categories whose
			// coefficient was never set still pass this check.
			if (this._linearRegressionCoefficient.Equals(vcat._linearRegressionCoefficient) == false)
			{
				return false;
			}
			return true;
        }

        // needed for .NET remoting and file save // ISerializable implementation
        public void GetObjectData(SerializationInfo info, StreamingContext sc)
        {
            // The regression coefficient is written here too; streams written without it read
            // back as NaN.
            Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK
                (info, Utilities.GetMinimumDeserializingLibraryVersion());
            // These keys must match the names InitializeVariableCategory looks up; any key it does
            // not find falls back to a default.
            info.AddValue("_name", this._name);
            info.AddValue("_priorProbabilityParam", this._priorProbabilityParam);
            info.AddValue("_linearRegressionCoefficient", this._linearRegressionCoefficient);

        } // GetObjectData(..)
        
        // for MStructure use
        internal MStructure GetMStructure(int mStructureID)
        {
            MStructure mStructure = new MStructure(mStructureID);
            // Holds the same three values as GetObjectData, keyed by numeric field ID instead of
            // by name.
            mStructure.AddMField(_name_id, Utilities.BytesFromString(this._name));
            mStructure.AddMField(_priorProbabilityParam_id, Utilities.BytesFromDouble(this._priorProbabilityParam));
            mStructure.AddMField(_linearRegressionCoefficient_id, Utilities.BytesFromDouble(this._linearRegressionCoefficient));
            return mStructure;
            
        } // GetMStructure()
        
        public VariableCategory(string name)
        {
            // Throws before anything is assigned when Utilities.StringIsEmpty reports the name
            // empty.
            if (Utilities.StringIsEmpty(name) == true)
            {
                throw new Exception("Category name cannot be empty");
            }
            this._name = name;
            // Passing null for both sources selects the default branch, which sets the prior to -1
            // and the coefficient to NaN.
            InitializeVariableCategory(null, null);

        } // VariableCategory(..)

        internal VariableCategory(
            SerializationInfo info, 
            StreamingContext sc)
        {
            // Checks the stream's version before any field is read.
            Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion
                (info, this.GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());

            InitializeVariableCategory(info, null);

        } // VariableCategory(..)
        
        // for MStructure use
        internal VariableCategory(MStructure theStructure)
        {
            InitializeVariableCategory(null, theStructure);

        } // VariableCategory(..)
        
        private void InitializeVariableCategory(
            SerializationInfo info, 
            MStructure theStructure)
        {
            // With neither source given, the category was built from a name, so only defaults are
            // set and the name assigned by the caller is kept.
            if ((info == null) && (theStructure == null))
            {
                this._priorProbabilityParam = -1;  // undefined
                // The square root of -1 is NaN, which marks the coefficient as unset.
                this._linearRegressionCoefficient = Math.Sqrt(-1);
                return;
            }

            if (info != null)
            {
                // Each key is checked before it is read, so a stream lacking a value still loads;
                // a stream without _name gets the fixed name "variable category".
                if (Utilities.NameExists(info, "_name") == true)
                {
                    this._name = info.GetString("_name");
                }
                else
                {
                    this._name = "variable category";
                }
                if (Utilities.NameExists(info, "_priorProbabilityParam") == true)
                {
                    this._priorProbabilityParam = info.GetDouble("_priorProbabilityParam");
                }
                else
                {
                    this._priorProbabilityParam = -1;  // undefined
                }
                if (Utilities.NameExists(info, "_linearRegressionCoefficient") == true)
                {
                    this._linearRegressionCoefficient = info.GetDouble("_linearRegressionCoefficient");
                }
                else
                {
                    this._linearRegressionCoefficient = Math.Sqrt(-1);
                }
            }
            else
            {
                // Only the coefficient is guarded with FieldExists; the name and prior are read
                // directly from their fields.
                this._name = Utilities.BytesToString(theStructure.GetFieldBytes(_name_id));
                this._priorProbabilityParam = Utilities.BytesToDouble(theStructure.GetFieldBytes(_priorProbabilityParam_id));
                if (theStructure.FieldExists(_linearRegressionCoefficient_id))
                {
                    this._linearRegressionCoefficient  = Utilities.BytesToDouble(theStructure.GetFieldBytes(_linearRegressionCoefficient_id));
                }
                else
                {
                    this._linearRegressionCoefficient  = Math.Sqrt(-1);
                }
            }

        } // InitializeVariableCategory(..)
        
        public string Name
        {
            get
            {
                return _name;
            }
        }

        // notice lack of corresponding set method (read-only)
        public double LinearRegressionCoefficient
        {
            get
            {
                return this._linearRegressionCoefficient;
            }
        }

        // shallow copy method
        public object Copy()
        {
            // MemberwiseClone copies every field, and all of them are strings or numbers, so the
            // copy shares nothing mutable and keeps the counters' current values.
            return this.MemberwiseClone();
        }

    } // class VariableCategory

} //namespace Galvator.DecisionTools.NeuralNets
