/*
 * Progress arguments for an impact analysis. PercentDone starts at 0.0 and is readable by
 * handlers. A handler can set the write-only StopAnalysis, which the analysis reads back through
 * the internal field.
 */
using System;
using System.Runtime.InteropServices;
namespace Galvator.DecisionTools.NeuralNets
{
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class ImpactAnalysisProgressEventArgs : EventArgs, IImpactAnalysisProgressEventArgs
    {
        internal bool _stopAnalysis;
        internal double _percentDone;
        internal ImpactAnalysisProgressEventArgs()
        {
            _stopAnalysis = false;
            _percentDone = 0.0;
        }
        public bool StopAnalysis { set { _stopAnalysis = value; } }
        public double PercentDone { get { return _percentDone; } }
    } // end of class ImpactAnalysisProgressEventArgs
}
