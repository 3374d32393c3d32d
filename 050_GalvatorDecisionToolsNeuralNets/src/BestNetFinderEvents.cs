/*
 * Declares the progress callback for a best-net search in two forms with the same signature. One
 * is an IDispatch interface that COM clients sink, and the other is a delegate hidden from COM for
 * .NET handlers.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
    // COM interface
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("44142CE4-F7F0-4727-8314-FB94F7036440")]
    public interface BestNetFinderEvents
    {
        void BNSProgressEvent(object sender, BNSProgressEventArgs e);
    }
    
    // non-COM interface
    [ComVisible(false)]
    public delegate void BNSProgressEventHandler (object sender, BNSProgressEventArgs e);
    
} // namespace Galvator.DecisionTools.NeuralNets
