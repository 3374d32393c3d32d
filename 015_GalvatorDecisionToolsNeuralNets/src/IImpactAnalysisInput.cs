namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to input for an impact analysis.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("7A7CB089-E6FE-4035-931A-7F2AE3145CDD")]
	public interface IImpactAnalysisInput
	{
		/// <summary>
		/// Gets or sets the data for which an impact analysis will be run.
		/// This indicates all the independent variables of the net, each of which should have a valid number of cases
		/// representative of the full range of possible values.
		/// </summary>
		PredictionInput DataForAnalysis
		{
			// The cases should span the range of values each variable can take, or the impacts
			// show only part of it.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the net for which an impact analysis will be run,
		/// </summary>
		NeuralNet Net
		{
			// The net the analysis is run against. DataForAnalysis must hold all of its
			// independent variables.
			get;
			set;
		}
	}
}
