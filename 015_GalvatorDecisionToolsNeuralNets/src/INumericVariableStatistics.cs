namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to statistics for the data in a numeric variable, excluding missing data.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("0204CC0E-68F9-4923-99B1-270422AF55AB")]
	public interface INumericVariableStatistics
	{
		/// <summary>
		/// Statistics from non-missing data only.
		/// </summary>
		double Minimum
		{
			get;
		}

		double Maximum
		{
			get;
		}

		double Mean
		{
			get;
		}

		double StandardDeviation
		{
			get;
		}
	}
}
