/*
 * Progress passed to training handlers: the current and best root mean square error, the trial
 * count, training time as hours, minutes and seconds, and a write-only stop flag.
 */
using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("170AD002-D4D5-478E-BAB8-0ACCA2B9F4B2")]
    public interface ITrainingProgressEventArgs
    {
        bool StopTraining { set; }
        bool CanStopAndGetUsableNet { get; }
        double RootMeanSquareError { get; }
        double BestRootMeanSquareError { get; }
        double TrialCount { get; }
        void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds);
    }

}
