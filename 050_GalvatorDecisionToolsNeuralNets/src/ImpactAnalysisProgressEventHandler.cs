using System.Runtime.InteropServices;
using Galvator.DecisionTools.NeuralNets;

namespace Galvator.DecisionTools.NeuralNets
{
    // non-COM interface
    [ComVisible(false)]
    public delegate void ImpactAnalysisProgressEventHandler
        (object sender, ImpactAnalysisProgressEventArgs e);
    
}
