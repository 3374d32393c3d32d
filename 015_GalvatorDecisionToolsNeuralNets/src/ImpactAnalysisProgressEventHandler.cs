namespace Galvator.DecisionTools.NeuralNets
{
	/// <remarks>Could not generate GUID for this interface because COM does not accept events with arguments passed by reference.</remarks>
	[System.Runtime.InteropServices.ComVisible(false)]
	public delegate void ImpactAnalysisProgressEventHandler(object sender, ImpactAnalysisProgressEventArgs e);

	/// <summary>
	/// Events raised by the Impact Analyzer.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("3ECBB68F-D7DE-458B-BFB2-F9CD8D95A551")]
	[System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
	public interface ImpactAnalyzerEvents
	{
		/// <summary>
		/// Raised as the analysis progresses. The handler can stop it through the args.
		/// </summary>
		void ImpactAnalysisProgressEvent(object sender, ImpactAnalysisProgressEventArgs e);
	}
}
