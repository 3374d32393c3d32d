/*
 * Progress event data: PercentDone starts at 0 and can only be read from outside, while
 * StopAnalysis can only be written, letting a handler set the internal _stopAnalysis flag.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{

    [ClassInterface(ClassInterfaceType.None)]
    public sealed class ImpactAnalysisProgressEventArgs : EventArgs, IImpactAnalysisProgressEventArgs
    {
        internal ImpactAnalysisProgressEventArgs()
        {
            _stopAnalysis = false;
            _percentDone = 0;
        }

        internal bool _stopAnalysis;
        public bool StopAnalysis
        {
            set { _stopAnalysis = value;  }
        }

        internal double _percentDone;
        public double PercentDone
        {
            get { return _percentDone;  }
        }
    }
}
