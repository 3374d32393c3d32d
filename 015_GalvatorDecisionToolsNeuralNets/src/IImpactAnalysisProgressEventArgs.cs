namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to progress event arguments for an impact analysis.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("3EA6B466-175E-49B8-8448-10B28D307549")]
	public interface IImpactAnalysisProgressEventArgs
	{
		/// <summary>
		/// Write-only. Setting it to true ends the analysis early.
		/// </summary>
		bool StopAnalysis
		{
			set;
		}

		/// <summary>
		/// Progress of the analysis as a percentage.
		/// </summary>
		double PercentDone
		{
			get;
		}
	}
}
