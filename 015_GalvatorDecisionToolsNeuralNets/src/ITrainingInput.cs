namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to input for training a neural net.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("3352D87D-D1A1-4289-AD48-4EF21050C677")]
	public interface ITrainingInput
	{
		/// <summary>
		/// Gets or sets the independent variables for training a net.
		/// </summary>
		IndependentVariables IndependentVariables
		{
			// The set of variable names here is what later testing and prediction inputs must
			// match.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a NumericVariable or a CategoryVariable defining the dependent variable for training a net.
		/// </summary>
		object DependentVariable
		{
			// Holds a NumericVariable or a CategoryVariable, matching the TypeOfVariable used to
			// construct the input.
			get;
			set;
		}

		/// <summary>
		/// Check the input. If anything is not ready to use it for training indicate this in the result.
		/// </summary>
		///<param name="net">the net</param>
		///<returns><seealso cref="CheckingOutput"/> instance </returns>
		CheckingOutput Check(NeuralNet net);

		/// <summary>
		/// For advanced use only!
		/// For neural nets for predicting continuous variables (MLFN or GRNN type),
		/// whether to use the StandardizationLists to calculate the neural net.
		/// The difference is whether the net treats "$1,000,000" the same as "1,000,000" or
		/// considers the former a million times to be more significant than the latter.
		/// </summary>
		bool StandardizeNumericVariables
		{
			// Advanced. Applies only to MLFN and GRNN nets.
			get;
			set;
		}

		/// <summary>
		/// Set or get whether the training dialog will show or not when training is done with this input.
		/// <p />
		/// Starting in version 5.7, the training dialog will always appear because it now contains more information.
		/// The training progress events can still be used to stop training.
		/// </summary>
		bool TrainingDialogShow
		{
			// The training dialog always shows, whatever this is set to.
			get;
			set;
		}

		/// <summary>
		/// Stopping conditions for when to stop training.
		/// </summary>
		TrainingStoppingConditions StoppingConditions
		{
			// Limits on how long training runs.
			get;
			set;
		}

		/// <summary>
		/// Get the numeric dependent variable if there is one.
		/// </summary>
		NumericVariable DependentNumericVariable
		{
			get;
		}

		/// <summary>
		/// Get the category dependent variable if there is one.
		/// </summary>
		CategoryVariable DependentCategoryVariable
		{
			get;
		}

		/// <summary>
		/// Result of the linear regression, the calculated intercept.
		/// </summary>
		double LinearRegressionIntercept
		{
			// Intercept from linear regression training.
			get;
		}
	}
}
