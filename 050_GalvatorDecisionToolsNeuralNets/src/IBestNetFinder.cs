/*
 * COM contracts for finding the best net. Search turns a BestNetSearchInput into a
 * BestNetSearchOutput, and the progress arguments report error, trial count, time and the net in
 * training.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("847521E7-04FF-4033-967F-BECBEBE8BCC7")]
    public interface IBNSProgressEventArgs
    {
        /// <summary>
        /// Write-only, like StopSearch, so a handler can ask for a stop but cannot read the flag
        /// back.
        /// </summary>
        bool StopTraining { set; }
        bool CanStopAndGetUsableNet { get; }
        double RootMeanSquareError { get; }
        double BestRootMeanSquareError { get; }
        double TrialCount { get; }
        void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds);
        bool StopSearch { set;}
        int NetNumber { get; }
        NeuralNet NetBeingTrained { get; }
    }

    // COM interface
    [Guid("CD6FF7A8-0623-4D00-9AEE-CF8022CEB524")]
    public interface IBestNetFinder
    {
        BestNetSearchOutput Search(BestNetSearchInput theInput);
    }

}
