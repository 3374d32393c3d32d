namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// A classification matrix of data for use by testing outputs.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("DBF72BD7-46D8-44BC-B45C-B84E975FB050")]
	public interface IClassificationMatrix
	{
		/// <summary>
		/// Return the categories that constitute the values so far known by this matrix.
		/// </summary>
		VariableCategories ValidCategories
		{
			// Grows as counts are added. Only categories seen so far are included.
			get;
		}

		/// <summary>
		/// Get the number of times that the given category is known to appear based on counts so far.
		/// </summary>
		int GetCountOfCategoryMembers(string categoryName);

		/// <summary>
		/// Get the number of times that the given category was predicted based on counts so far.
		/// </summary>
		int GetCountOfCategoryPredictions(string categoryName);

		/// <summary>
		/// Get the number of times that the given category is known to appear and yet was predicted as something else based on counts so far.
		/// </summary>
		int GetCountOfCategoryPredictionsForCategoryMembers(string actualCategory, string predictedCategory);
	}
}
