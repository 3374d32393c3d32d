using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("B47F0E13-1031-40FF-8872-812D17B6C9B8")]
    public interface ITestingInput
    {
        IndependentVariables IndependentVariables { get; set; } // both set and get make copies
        /// <summary>
        /// Set this to a NumericVariable or a CategoryVariable; the typed getters below follow it.
        /// </summary>
        object DependentVariable { get; set; } // both set and get make copies // can be NumericVariable or CategoryVariable
        /// <summary>
        /// Call this before Test for standard use.
        /// </summary>
        CheckingOutput Check(NeuralNet net); // for safe or standard use must call FIRST
        // these will be null if DependentVariable is *not* a NumericVariable
        NumericVariable DependentNumericVariable { get; } //  DependentVariable is the reference to the output, so this currently an alias but may be add'l features in the future
        // these will be null if DependentVariable is not CategoryVariable
        CategoryVariable DependentCategoryVariable { get; } // DependentVariable is the reference to the output, so this currently an alias but may be add'l features in the future
    }

}
