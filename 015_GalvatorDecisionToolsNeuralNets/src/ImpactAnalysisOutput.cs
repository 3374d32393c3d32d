/*
 * Collects one impact value per variable name, with numeric and category variables kept in
 * separate tables that callers query by name.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class ImpactAnalysisOutput : IImpactAnalysisOutput
    {
        internal ImpactAnalysisOutput()
        {
            _stoppedBeforeCompleted = false;
            // Keys compare without regard to case under the StringComparisonCulture in effect when
            // this object is built, so "Price" and "PRICE" are the same key.
            _categoryVariableImpactValues =
                new Hashtable(StringComparer.Create(GlobalItems.StringComparisonCulture, true));
            _numericVariableImpactValues = new Hashtable(StringComparer.Create(GlobalItems.StringComparisonCulture, true));
        }

        internal bool _stoppedBeforeCompleted;
        public bool StoppedBeforeCompleted
        {
            get { return _stoppedBeforeCompleted; }
        }

        internal Hashtable _numericVariableImpactValues;
        internal Hashtable _categoryVariableImpactValues;

        internal void AddCategoryVariableImpact(String Name, Double impactValue)
        {
            // Hashtable.Add throws if this name is already in the table.
            _categoryVariableImpactValues.Add(Name, impactValue);
        }

        public Double GetCategoryVariableImpact(String Name)
        {
            // For a name that was never added, the table returns null, and unboxing null to Double
            // throws NullReferenceException.
            return (Double)_categoryVariableImpactValues[Name];
        }

        internal void AddNumericVariableImpact(String Name, Double impactValue)
        {
            _numericVariableImpactValues.Add(Name, impactValue);
        }

        public Double GetNumericVariableImpact(String Name)
        {
            return (Double)_numericVariableImpactValues[Name];
        }

    }
}
