namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Outputs from an impact analysis.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("D4DD29BE-335E-48FB-9BC2-361BD7E8326F")]
	public interface IImpactAnalysisOutput
	{
		/// <summary>
		/// The analysis can be stopped by the user.
		/// </summary>
		bool StoppedBeforeCompleted
		{
			// When true, the impacts reflect only part of the analysis.
			get;
		}

		/// <summary>
		/// Output the impact of the given category variable.
		/// </summary>
		double GetCategoryVariableImpact(string Name);

		/// <summary>
		/// Output the impact of the given numeric variable.
		/// </summary>
		double GetNumericVariableImpact(string Name);
	}
}
