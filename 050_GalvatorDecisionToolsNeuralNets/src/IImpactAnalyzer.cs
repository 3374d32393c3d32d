/*
 * COM contract for impact analysis: Analyze turns an ImpactAnalysisInput into an
 * ImpactAnalysisOutput.
 */
using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("6EA1CBB6-F69B-4604-8616-D16B55982D10")]
    public interface IImpactAnalyzer
    {
        ImpactAnalysisOutput Analyze(ImpactAnalysisInput input);
    }

}
