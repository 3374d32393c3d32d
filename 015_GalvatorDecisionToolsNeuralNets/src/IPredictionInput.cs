namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Input for making a prediction based on a neural net.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("1979E468-CDA3-408B-957B-11BAD81A2935")]
	public interface IPredictionInput
	{
		/// <summary>
		/// Gets or sets the independent variables for making a prediction.
		/// </summary>
		IndependentVariables IndependentVariables
		{
			// The variables must match, by name, the ones the net was trained on.
			get;
			set;
		}

		///<summary>
		///Checks the input given a net
		///</summary>
		///<param name="net">the neural net</param>
		///<returns>a <seealso cref="CheckingOutput"/> instance</returns>
		CheckingOutput Check(NeuralNet net);
	}
}
