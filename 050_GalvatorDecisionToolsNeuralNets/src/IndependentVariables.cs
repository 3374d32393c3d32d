/*
 * Holds a net's inputs as a collection of numeric variables, a collection of category variables
 * and one tag variable, and keeps all three non-null. Instances are built empty, from .NET
 * serialization data, or from an MStructure whose children are found by fixed IDs; GetObjectData
 * and GetMStructure write the matching forms. Check validates each part and their lengths against
 * each other, Copy makes a deep copy, and FreeData drops the held data.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace Galvator.DecisionTools.NeuralNets
{
    [Serializable]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IndependentVariables : IIndependentVariables, ISerializable
    {
        /// <summary>
        /// These IDs key the child structures both when GetMStructure writes them and when the
        /// MStructure constructor reads them, so a change must be made in both places consistently.
        /// </summary>
        private const int _independentNumericVariables_id = 1001;
        private const int _independentCategoryVariables_id = 1002;
        private const int _tagVariable_id = 1003;

        internal NumericVariables _independentNumericVariables;
        internal CategoryVariables _independentCategoryVariables;
        internal TagVariable _tagVariable;

        /// <summary>
        /// Compares numeric, category and tag variables in that order, and returns false at the
        /// first part that differs.
        /// </summary>
        public bool IsEqual(IndependentVariables variables)
        {
            if (!(this.NumericVariables.IsEqual(variables.NumericVariables)))
            { return false; }
            if (!(this.CategoryVariables.IsEqual(variables.CategoryVariables)))
            { return false; }
            if (!(this.TagVariable.IsEqual(variables.TagVariable)))
            { return false; }

            return true;
        }

        public void GetObjectData(SerializationInfo info, StreamingContext sc)
        {
            // Version information is written before the fields, so the deserializing constructor
            // can check compatibility before reading anything.
            Utilities.SerializeVersionInfo_PassMinimumDeserializingLibraryVersion_ErrorIfNTDK(info, Utilities.GetMinimumDeserializingLibraryVersion());

            info.AddValue("_independentNumericVariables", _independentNumericVariables);
            info.AddValue("_independentCategoryVariables", _independentCategoryVariables);
            info.AddValue("_tagVariable", _tagVariable);
        }

        internal MStructure GetMStructure(int mStructureID)
        {
            MStructure returnStructure = new MStructure(mStructureID);

            returnStructure._childStructures.AddExisting(_independentNumericVariables.GetMStructure(_independentNumericVariables_id));
            returnStructure._childStructures.AddExisting(_independentCategoryVariables.GetMStructure(_independentCategoryVariables_id));

            returnStructure._childStructures.AddExisting(_tagVariable.GetMStructure(_tagVariable_id));

            return returnStructure;
        }

        public IndependentVariables()
        {
            InitializeIndependentVariables(null, null);
        }

        internal IndependentVariables(SerializationInfo info, StreamingContext sc)
        {
            // The compatibility check runs before any field is read, so an incompatible stream
            // fails at this point.
            Utilities.CheckBackwardForwardSerializationCompatibility_PassMinimumSerializingLibraryVersion(info, this.GetType().ToString(), Utilities.GetMinimumSerializingLibraryVersion());

            InitializeIndependentVariables(info, null);
        }

        internal IndependentVariables(MStructure theStructure)
        {
            InitializeIndependentVariables(null, theStructure);
        }

        /// <summary>
        /// If serialization info is given, it is used even when a structure is also passed. With
        /// neither, all three members start empty.
        /// </summary>
        private void InitializeIndependentVariables(SerializationInfo info, MStructure theStructure)
        {
            if (info == null && theStructure == null)
            {
                this._independentNumericVariables = new NumericVariables();
                this._independentCategoryVariables = new CategoryVariables();
                this._tagVariable = new TagVariable();
            }
            else if (info != null)
            {
                // A missing entry falls back to an empty collection, so a stream without one of
                // these names still produces a usable object with non-null members.
                if (Utilities.NameExists(info, "_independentNumericVariables"))
                { this._independentNumericVariables = (NumericVariables)(info.GetValue("_independentNumericVariables", typeof(NumericVariables))); }
                else
                { this._independentNumericVariables = new NumericVariables(); }
                if (Utilities.NameExists(info, "_independentCategoryVariables"))
                { this._independentCategoryVariables = (CategoryVariables)(info.GetValue("_independentCategoryVariables", typeof(CategoryVariables))); }
                else
                { this._independentCategoryVariables = new CategoryVariables(); }

                if (Utilities.NameExists(info, "_tagVariable"))
                { this._tagVariable = (TagVariable)(info.GetValue("_tagVariable", typeof(TagVariable))); }
                else
                { this._tagVariable = new TagVariable(); }
            }
            else
            {
                this._independentNumericVariables = new NumericVariables(theStructure.ChildStructures[_independentNumericVariables_id]);
                this._independentCategoryVariables = new CategoryVariables(theStructure.ChildStructures[_independentCategoryVariables_id]);

                this._tagVariable = new TagVariable(theStructure.ChildStructures[_tagVariable_id]);
            }
        }

        public NumericVariables NumericVariables
        {
            get { return _independentNumericVariables; }
            // The setters reject null, which keeps the rule that Check, Copy, IsEqual and FreeData
            // can dereference all three members without testing them.
            set { if (value == null) throw new Exception("Null passed for NumericVariables of IndependentVariables object"); _independentNumericVariables = value; }
        }

        public CategoryVariables CategoryVariables
        {
            get { return _independentCategoryVariables; }
            set { if (value == null) throw new Exception("Null passed for CategoryVariables of IndependentVariables object"); _independentCategoryVariables = value; }
        }

        public TagVariable TagVariable
        {
            get { return _tagVariable; }
            set { if (value == null) throw new Exception("Null passed for TheTagVariable of IndependentVariables object"); _tagVariable = value; }
        }

        /// <summary>
        /// Each part's own check runs first and fills errorReport on failure. After that, lengths
        /// are compared using only the first variable of each kind. For example, a numeric
        /// RealLength of 100 against a category RealLength of 90 fails.
        /// </summary>
        internal bool Check(ref string errorReport)
        {
            if (!_independentNumericVariables.Check(ref errorReport)) return false;
            if (!_independentCategoryVariables.Check(ref errorReport)) return false;
            if (!_tagVariable.Check(ref errorReport)) return false;

            if ((_independentNumericVariables.Count + _independentCategoryVariables.Count) == 0)
            { errorReport = "There are no numeric independent variables and no category independent variables"; return false; }

            if ((_independentNumericVariables.Count > 0) && (_independentCategoryVariables.Count > 0))
            {
                if (_independentNumericVariables[0].RealLength != _independentCategoryVariables[0].RealLength)
                { errorReport = "Numeric variables are different in length from category variables"; return false; }
            }

            // The tag variable is compared only when it holds data, so an empty tag never causes a
            // length error.
            if ((_independentNumericVariables.Count > 0) && (_tagVariable._data != null))
            {
                if (_independentNumericVariables[0].RealLength != _tagVariable.RealLength)
                { errorReport = "The tag variable is different in length from numeric variables"; return false; }
            }

            if ((_independentCategoryVariables.Count > 0) && (_tagVariable._data != null))
            {
                if (_independentCategoryVariables[0].RealLength != _tagVariable.RealLength)
                { errorReport = "The tag variable is different in length from category variables"; return false; }
            }

            return true;
        }

        /// <summary>
        /// MemberwiseClone alone would share the three collections with the original, so each is
        /// replaced by its own copy and changes to the clone cannot reach the source.
        /// </summary>
        public IndependentVariables Copy()
        {
            IndependentVariables newVariables = (IndependentVariables)this.MemberwiseClone();

            newVariables._independentNumericVariables = (NumericVariables)(_independentNumericVariables.Copy());
            newVariables._independentCategoryVariables = (CategoryVariables)(_independentCategoryVariables.Copy());
            newVariables._tagVariable = (TagVariable)(_tagVariable.Copy());

            return newVariables;
        }


        /// <summary>
        /// Frees the data of both collections and clears the tag's data, but keeps the collections
        /// themselves, so the object still satisfies the non-null rule.
        /// </summary>
        internal void FreeData()
        {
            _independentNumericVariables.FreeData();
            _independentCategoryVariables.FreeData();

            if (_tagVariable.Data != null)
            { _tagVariable.Data = null; }
        }
    }
}
