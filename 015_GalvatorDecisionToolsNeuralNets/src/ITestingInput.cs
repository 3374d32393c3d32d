namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface for input for testing a neural net.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("BC8E0A52-B3A3-4F93-8621-ABF195DE28A2")]
	public interface ITestingInput
	{
		/// <summary>
		/// Gets or sets the independent variables for testing a net.
		/// </summary>
		IndependentVariables IndependentVariables
		{
			// The variables must match, by name, the ones the net was trained on.
			get;
			set;
		}

		/// <summary>
		/// Either a NumericVariable or a CategoryVariable containing the values of the dependent variable for test cases.
		/// The only reason to test is to see how well the net can predict the dependent variable.
		/// </summary>
		object DependentVariable
		{
			// Holds a NumericVariable or a CategoryVariable, matching the net's type.
			get;
			set;
		}

		///<summary>
		///Checks the input against the net
		///</summary>
		///<param name="net">the net</param>
		///<returns><seealso cref="CheckingOutput"/> instance </returns>
		CheckingOutput Check(NeuralNet net);

		/// <summary>
		/// Get the numeric dependent variable if there is one.
		/// </summary>
		NumericVariable DependentNumericVariable
		{
			// Null when the dependent variable is a category.
			get;
		}

		/// <summary>
		/// Get the category dependent variable if there is one.
		/// </summary>
		CategoryVariable DependentCategoryVariable
		{
			// Null when the dependent variable is numeric.
			get;
		}
	}
}
