/*
 * Progress passed to impact analysis handlers: percent done, plus a write-only flag that stops the
 * analysis.
 */
using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("ACEF2231-0B24-4348-BBAC-EE967DEE1395")]
    public interface IImpactAnalysisProgressEventArgs
    {
        bool StopAnalysis { set; }
        double PercentDone { get; }
    }

}
