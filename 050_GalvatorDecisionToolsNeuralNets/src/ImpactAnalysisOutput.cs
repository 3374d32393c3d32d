/*
 * Collects one impact value per variable from an impact analysis, with numeric and category
 * variables in separate tables. Both tables look up names case-insensitively under the comparison
 * culture in effect when the object is built. Later changes to GlobalItems.StringComparisonCulture
 * do not affect an existing instance. StoppedBeforeCompleted starts false.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
namespace Galvator.DecisionTools.NeuralNets
{
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class ImpactAnalysisOutput : IImpactAnalysisOutput
    {
        internal bool _stoppedBeforeCompleted;
        internal Hashtable _numericVariableImpactValues;
        internal Hashtable _categoryVariableImpactValues;
        public bool StoppedBeforeCompleted { get { return _stoppedBeforeCompleted; } }
        internal ImpactAnalysisOutput()
        {
            _stoppedBeforeCompleted = false;
            _categoryVariableImpactValues = new Hashtable(StringComparer.Create(GlobalItems.StringComparisonCulture, true));
            _numericVariableImpactValues = new Hashtable(StringComparer.Create(GlobalItems.StringComparisonCulture, true));
        }
        /// <summary>
        /// Hashtable.Add throws on a duplicate name, and this includes names that differ only in
        /// letter case.
        /// </summary>
        internal void AddCategoryVariableImpact(String Name, double impactValue)
        {
            _categoryVariableImpactValues.Add(Name, impactValue);
        }
        /// <summary>
        /// An unknown name yields null from the table, and the double cast then throws instead of
        /// returning zero.
        /// </summary>
        public double GetCategoryVariableImpact(String Name)
        {
            return (double)_categoryVariableImpactValues[Name];
        }
        internal void AddNumericVariableImpact(String Name, double impactValue)
        {
            _numericVariableImpactValues.Add(Name, impactValue);
        }
        public double GetNumericVariableImpact(String Name)
        {
            return (double)_numericVariableImpactValues[Name];
        }
    } // end of class ImpactAnalysisOutput
}
