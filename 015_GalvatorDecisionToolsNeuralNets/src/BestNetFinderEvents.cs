/*
 * Declares the progress callback for best-net searches twice: as a .NET delegate hidden from COM,
 * and as an IDispatch event interface that COM clients can sink.
 */
namespace Galvator.DecisionTools.NeuralNets
{
	[System.Runtime.InteropServices.ComVisible(false)]
	public delegate void BNSProgressEventHandler(object sender, BNSProgressEventArgs e);

	/// <summary>
	/// Events raised by the BestNetFinder.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("F1D511F3-D5C0-4F2B-ABE4-E5B640A7EF0A")]
	[System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
	public interface BestNetFinderEvents
	{
		void BNSProgressEvent(object sender, BNSProgressEventArgs e);
	}
}
