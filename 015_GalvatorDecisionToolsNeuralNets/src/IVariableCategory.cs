namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to a Variable Category.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("556C5FBB-108D-420D-97B2-E7A2F6624D3A")]
	public interface IVariableCategory
	{
		/// <summary>
		/// The name of this variable, which is used to relate it to
		/// the original either category variable or the original dependent variable.
		/// 
		/// </summary>
		string Name
		{
			// Links the category to its category variable or to the dependent variable.
			get;
		}

		/// <summary>
		/// Result of linear regression training for this category.
		/// </summary>
		double LinearRegressionCoefficient
		{
			get;
		}
	}
}
