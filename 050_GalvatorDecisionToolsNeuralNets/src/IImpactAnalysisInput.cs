/*
 * Pairs the data to analyze with the net whose variable impacts are measured.
 */
using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("679359B9-4E16-4321-ACED-48075BE7619C")]
    public interface IImpactAnalysisInput
    {
        PredictionInput DataForAnalysis { get; set; }
        NeuralNet Net { get; set; }
    }

}
