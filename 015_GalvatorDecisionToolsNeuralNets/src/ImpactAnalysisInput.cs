/*
 * Plain holder that pairs the prediction data to analyze with the net it is analyzed against; both
 * properties read and write the internal fields directly.
 */
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class ImpactAnalysisInput : IImpactAnalysisInput
    {
        internal PredictionInput _dataForAnalysis;

        internal NeuralNet _net;

        public PredictionInput DataForAnalysis
        {
            get { return _dataForAnalysis; }
            set { _dataForAnalysis = value; }
        }

        public NeuralNet Net
        {
            get { return _net; }
            set { _net = value; }
        }
    }
}
