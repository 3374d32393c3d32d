using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("7145FAF7-C39D-44BB-B0B4-27F0E7723C30")]
    public interface ITestingOutput
    {
        int CasesProcessed { get; }
        /// <summary>
        /// A case counts here if any independent or dependent value is missing.
        /// </summary>
        int CasesWithMissingData { get; } // one or more missing values in any independent or the dependent variable
        int CasesAll { get; } // data rows in the independent variables categories and the dependent variable
        int CasesWithProcedureTag { get; } // specified procedure tag
        int CasesWithProcedureTagAndMissingData { get; } // specified procedure tag and missing data
        // ITestingOutput
        double RootMeanSquareError { get; }
        double MeanAbsoluteError { get; }
        double StandardDeviationOfAE { get; }
        /// <summary>
        /// Applies to category dependents only.
        /// </summary>
        double IncorrectCategoryPredictionsAsPercent { get; }
        /// <summary>
        /// Null when the dependent variable is numeric.
        /// </summary>
        ClassificationMatrix ClassificationMatrix { get; } // this is non-null for categorical dependent variable
    }

}
