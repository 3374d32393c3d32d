/*
 * Result of impact analysis: each variable's impact, looked up by name, and whether the analysis
 * stopped before finishing.
 */
using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("9024284B-F45D-47E3-9BED-DE4934581DF4")]
    public interface IImpactAnalysisOutput
    {
        bool StoppedBeforeCompleted { get; }
        double GetCategoryVariableImpact(string Name);
        double GetNumericVariableImpact(string Name);
    }

}
