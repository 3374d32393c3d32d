using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("E1FF3A7D-5500-4570-A97E-C15088F5C35E")]
    public interface ITrainingInput
    {
        IndependentVariables IndependentVariables { get; set; } // both set and get make copies
        /// <summary>
        /// The value is copied on set and on get.
        /// </summary>
        object DependentVariable { get; set; } // both set and get make copies  // set makes copy
        CheckingOutput Check(NeuralNet net); // for safe or standard use must call FIRST
        /// <summary>
        /// When true, numeric inputs are standardized before training.
        /// </summary>
        bool StandardizeNumericVariables { get; set; }
        /// <summary>
        /// True opens the .NET dialog, which edits this object in place before Train.
        /// </summary>
        bool TrainingDialogShow { get; set; }  // set = true to initialize editing of training input on .NET user interface prior to calling INeuralNet.Train(..)
        // user interface updates in place this ITrainingInput object accordingly
        TrainingStoppingConditions StoppingConditions { get; set; } // both set and get make copies
        // these will be null if DependentVariable is not a NumericVariable
        NumericVariable DependentNumericVariable { get; } //  DependentVariable is the reference to the output, so this currently an alias but may be add'l features in the future
        // these will be null if DependentVariable is not CategoryVariable
        CategoryVariable DependentCategoryVariable { get; } // DependentVariable is the reference to the output, so this currently an alias but may be add'l features in the future
        // Output// you may get these after making a call to train
        double LinearRegressionIntercept { get; } // if lin reg applied
    }

}
