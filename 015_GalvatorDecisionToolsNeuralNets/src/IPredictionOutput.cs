namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to output from a prediction made by a neural net.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("35707251-9523-4C58-B837-95D84E9CB9DF")]
	public interface IPredictionOutput
	{
		/// <summary>
		/// The number of cases for which this prediction was made.
		/// </summary>
		int CasesProcessed
		{
			// Cases a prediction was made for.
			get;
		}

		/// <summary>
		/// How many cases were processed that contained missing data?
		/// </summary>
		int CasesWithMissingData
		{
			get;
		}

		/// <summary>
		/// How many cases were processed in all?
		/// </summary>
		int CasesAll
		{
			get;
		}

		/// <summary>
		/// How many cases were processed that had the tag for the procedure,
		/// i.e. were tagged for training during training, tagged for testing during testing, tagged for prediction during testing?
		/// </summary>
		int CasesWithProcedureTag
		{
			get;
		}

		/// <summary>
		/// How many cases were processed that had the tag for the procedure and also had missing data?
		/// For instance, how many cases were tagged for training during training and also had some missing independent data?
		/// </summary>
		int CasesWithProcedureTagAndMissingData
		{
			get;
		}

		/// <summary>
		/// Return the DependentCategoryVariable for a category predictor.
		/// </summary>
		object DependentVariable
		{
			// Holds either the numeric or the category dependent, depending on the net type.
			get;
		}

		/// <summary>
		/// Return a map of the categories of the dependent variable with a numeric variable for each.
		/// The numeric variable will contain the probability calculated of the given category, for each case.
		/// </summary>
		NumericVariables ProbabilitiesOfCategories
		{
			// Keyed by category name, with one probability per case. It applies only to category
			// predictors.
			get;
		}

		/// <summary>
		/// Return a numeric variable whose length is the number of cases, and whose data is each category's
		/// calculated probability for the predicted category for each case.
		/// </summary>
		NumericVariable ProbabilitiesOfPredictedCategories
		{
			// One probability per case, for the category predicted for that case.
			get;
		}

		/// <summary>
		/// Return the DependentNumericVariable if present
		/// </summary>
		NumericVariable DependentNumericVariable
		{
			// Null for a category predictor.
			get;
		}

		/// <summary>
		/// Return the DependentCategoryVariable if present.
		/// </summary>
		CategoryVariable DependentCategoryVariable
		{
			// Null for a numeric predictor. GetLivePrediction relies on this to tell the net types
			// apart.
			get;
		}
	}
}
