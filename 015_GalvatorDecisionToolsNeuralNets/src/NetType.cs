namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// The type of net.
	/// </summary>
	public enum NetType
	{
		/// <summary>
		/// Generalized Regression Neural Network (GRNN) for predicting a number from December 2000 and before.
		/// </summary>
		NumericPredictorGrnn,
		/// <summary>
		/// Multi-layer Funnel Neural Network (MLFN) for predicting a number since December 2000.
		/// </summary>
		NumericPredictorMlfn,
		/// <summary>
		/// Probabilistic Neural Network (PNN) for predicting a category since December 2000.
		/// </summary>
		CategoryPredictorPnn,
		/// <summary>
		/// A 2-layer multi-node neural network, using back propagation learning, capable of predicting a category since February 2005.
		/// </summary>
		CategoryPredictorMlfn,
		/// <summary>
		/// A Linear Regression alternative to the the Multi-layer Funnel Neural Network (MLFN) for predicting a number since November 2005.
		/// </summary>
		NumericPredictorLinearRegression
	}
}
