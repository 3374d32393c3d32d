/*
 * Read-only result of a search: the best net found, its training and testing outputs, and whether
 * the search stopped too early.
 */
using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("A2998432-7616-4890-818C-26F4A3D1C9CA")]
    public interface IBestNetSearchOutput
    {
        NeuralNet BestNet { get; }
        TrainingOutput BestNetTrainingOutput { get; }
        TestingOutput BestNetTestingOutput { get; }
        bool SearchStoppedTooEarly { get; }
    }

}
