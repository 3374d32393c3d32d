namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface for data output from testing a neural net.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("CF55AD98-C38D-425A-9EEE-43D4FD6E1A2D")]
	public interface ITestingOutput
	{
		/// <summary>
		/// The number of cases for which this training was done.
		/// </summary>
		int CasesProcessed
		{
			// Cases the test was run on.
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
		/// For numeric predictors only: return the Root Mean Square Error of the net, based on tagged cases.
		/// The root mean square error of all the residual errors of a linear regression is exactly equal to the "standard error of the regression" or "standard error of the estimate" reported by linear regression calculators.
		/// </summary>
		double RootMeanSquareError
		{
			// Numeric predictors only. Computed over tagged testing cases.
			get;
		}

		/// <summary>
		/// For numeric predictors only: return the Mean Absolute Error of the neural net, based on tagged cases.
		/// </summary>
		double MeanAbsoluteError
		{
			// Numeric predictors only.
			get;
		}

		/// <summary>
		/// For numeric predictors only: return the Standard Deviation of the Absolute Error of the neural net, based on tagged cases.
		/// </summary>
		double StandardDeviationOfAE
		{
			// Numeric predictors only. It describes how much the absolute errors vary.
			get;
		}

		/// <summary>
		/// For category predictors only: return the percent of test case predictions that were incorrect.
		/// </summary>
		double IncorrectCategoryPredictionsAsPercent
		{
			// Category predictors only. The value is a percentage, so 5 wrong out of 50 gives 10.
			get;
		}

		/// <summary>
		/// For category predictors only: return a classification matrix of data for use by testing outputs.
		/// </summary>
		ClassificationMatrix ClassificationMatrix
		{
			// Category predictors only. It gives per-category counts of correct and incorrect
			// predictions.
			get;
		}
	}
}
