/*
 * IDispatch event interface for a net, with one callback for training progress and one for linear
 * regression progress. The file also declares the internal procedure kinds: training, testing and
 * prediction.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("5EF05F5C-B96F-40D7-8B86-40F30D4C4904")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface NeuralNetEvents
    {
        void TrainingProgressEvent(object sender, TrainingProgressEventArgs e);
        void LRegressionProgressEvent(object sender, LRegressionProgressEventArgs e);
    }

    internal enum ProcedureType : int { Training, Testing, Prediction }

} // namespace Galvator.DecisionTools.NeuralNets
