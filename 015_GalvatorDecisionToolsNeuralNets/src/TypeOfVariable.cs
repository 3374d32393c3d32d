namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// The type of data for a dependent variable.
	/// </summary>
	/// <seealso cref="TrainingInput.DependentVariable"/>
	/// <seealso cref="TestingInput.DependentVariable"/>
	public enum TypeOfVariable
	{
		/// <summary>
		/// Chooses the kind of dependent variable when building training or testing inputs.
		/// </summary>
		NumericVariable,
		CategoryVariable,
		TagVariable
	};
}
