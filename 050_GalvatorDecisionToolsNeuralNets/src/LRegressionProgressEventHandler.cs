using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    // non-COM interface
    [ComVisible(false)]
    public delegate void LRegressionProgressEventHandler
        (object sender, LRegressionProgressEventArgs e);
}
