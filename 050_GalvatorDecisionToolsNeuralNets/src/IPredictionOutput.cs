using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;


namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("A1807D8F-BB92-4469-BD9F-C168DF895AA4")]
    public interface IPredictionOutput
    {
        int CasesProcessed { get; }
        int CasesWithMissingData { get; }
        int CasesAll { get; }
        int CasesWithProcedureTag { get; }
        int CasesWithProcedureTagAndMissingData { get; }
        /// <summary>
        /// Check the runtime type, or use the typed aliases below, which are null for the other
        /// type.
        /// </summary>
        object DependentVariable { get; } // could be NumericVariable or CategoryVariable
        /// <summary>
        /// These are null for a categorical prediction net or a numeric net with no probabilities.
        /// </summary>
        NumericVariables ProbabilitiesOfCategories { get; } // private member elements ProbabilitiesOfCategories are numeric variable objects
        // these will be null if the net is (a) a categorical prediction net or (b) a numeric prediction net without probabilities
        NumericVariable ProbabilitiesOfPredictedCategories { get; } // private member elements ProbabilitiesOfPredictedCategories are numeric variable objects
        // ProbabilitiesOfPredictedCategories will be null if (a) categorical prediction net without probabilites
        NumericVariable DependentNumericVariable { get; } //  DependentVariable is the reference to the output, so this currently an alias but may be add'l features in the future
       // these will be null if (a) DependentVariable is CategoryVariable, or (b) for any case with missing data in the DependentVariable
        CategoryVariable DependentCategoryVariable { get; } // DependentVariable is the reference to the output, so this currently an alias but may be add'l features in the future
        // this will be null if (a) DependentVariable is NumericVariable, or (b) for any case with missing data in the DependentVariable
    }

}
