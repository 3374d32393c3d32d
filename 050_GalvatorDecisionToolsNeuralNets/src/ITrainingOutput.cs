using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("4E9B4DFB-A367-40A9-84DB-C42C56709EB5")]
    public interface ITrainingOutput
    {
        // ITrainingOutput
        int CasesProcessed { get; }
        int CasesWithMissingData { get; }
        int CasesAll { get; }
        int CasesWithProcedureTag { get; }
        int CasesWithProcedureTagAndMissingData { get; }
        /// <summary>
        /// True when a time or trial limit was hit or resources ran low.
        /// </summary>
        bool TrainingStoppedTooEarly { get; } // time or some other trial limit passed or low resource condition detected
        bool TrainingStoppedByUser { get; }
        double TrialCount { get; }
        void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds);
        bool LinearRegressionFailed { get;}
        string LinearRegressionFailureMessage { get; }
        /// <summary>
        /// Read this only when LinearRegressionFailed is false.
        /// </summary>
        double LinearRegressionRSquare { get; } // get this only if LinearRegressionFailed == false
        bool LinearRegressionAccelerated { get;}
    }

}
