/*
 * A plain holder, exposed to COM without a generated class interface, that pairs the prediction
 * data to analyze with the net being analyzed.
 */
using System.Runtime.InteropServices;
namespace Galvator.DecisionTools.NeuralNets
{
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class ImpactAnalysisInput : IImpactAnalysisInput
    {
        internal PredictionInput _dataForAnalysis;
        internal NeuralNet _net;
        public ImpactAnalysisInput()
        {
        }
        public PredictionInput DataForAnalysis { get { return _dataForAnalysis; } set { _dataForAnalysis = value; } }
        public NeuralNet Net { get { return _net; } set { _net = value; } }
    } // end of class ImpactAnalysisInput
}
