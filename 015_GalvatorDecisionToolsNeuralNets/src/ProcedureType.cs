namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// The procedure being performed on a set of cases.
	/// </summary>
	internal enum ProcedureType
	{
		/// <summary>
		/// Selects which tag in a TagVariable picks the cases to process.
		/// </summary>
		Training = 0,
		Testing = 1,
		Prediction = 2
	}
}
