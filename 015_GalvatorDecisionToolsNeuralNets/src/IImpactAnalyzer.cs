namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to impact analyzer.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("035F4C66-8B8C-4F55-90E3-3AAC873B313B")]
	public interface IImpactAnalyzer
	{
		/// <summary>
		/// Perform an analysis on the given data.
		/// </summary>
		/// <param name="input">Input for analysis</param>
		ImpactAnalysisOutput Analyze(ImpactAnalysisInput input);
	}
}
