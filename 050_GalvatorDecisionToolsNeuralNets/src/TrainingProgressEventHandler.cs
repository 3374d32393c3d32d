using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    // non-COM interface
    [ComVisible(false)]
    public delegate void TrainingProgressEventHandler 
        (object sender, TrainingProgressEventArgs e);
}
