/*
 * Read-only summary of a numeric variable's data: its minimum, maximum, mean and standard
 * deviation.
 */
using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("2DC86180-A56A-45FB-AE57-DB353A98D8F0")]
    public interface INumericVariableStatistics
    {
        double Minimum { get; }
        double Maximum { get; }
        double Mean { get; }
        double StandardDeviation { get; }
    }

}
