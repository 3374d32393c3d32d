using System;
using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("6F100D8E-28DF-4503-890C-455F10886DF2")]
    public interface IPredictionInput
    {
        IndependentVariables IndependentVariables { get; set; } // both set and get make copies
        /// <summary>
        /// Checks this input against the net's variables before prediction.
        /// </summary>
        CheckingOutput Check(NeuralNet net);
    }

}
