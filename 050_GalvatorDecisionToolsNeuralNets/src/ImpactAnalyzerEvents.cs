/*
 * IDispatch event interface through which COM clients receive impact analysis progress.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [Guid("4C65E22E-B09D-4F35-94B5-8060168CF2DB")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ImpactAnalyzerEvents
    {
        void ImpactAnalysisProgressEvent(object sender, ImpactAnalysisProgressEventArgs e);
    }

}
