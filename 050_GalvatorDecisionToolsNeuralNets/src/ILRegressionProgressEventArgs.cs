/*
 * Progress passed to linear regression handlers: percent done, elapsed time split into hours,
 * minutes and seconds, and a write-only stop flag.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("E229B56B-2836-409D-9653-C102692F36D1")]
    public interface ILRegressionProgressEventArgs
    {
        bool StopTraining { set; }
        double PercentDone { get; }
        void COM_GetElapsedTime(ref int hours, ref int minutes, ref int seconds);
    }

}
