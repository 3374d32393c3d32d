using System;

namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to a neural network.
	/// This interface doesn't implement IDisposable.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("3F4A64A3-347A-436D-B5F2-4833719E65CF")]
	public interface INeuralNet
	{
		/// <summary>
		/// Gets the information describing the net.
		/// </summary>
		NeuralNetInformation Information
		{
			// Describes the net, including what it was trained on.
			get;
		}

		/// <summary>
		/// Train a category predictor, also called a Probabilistic Neural Net (PNN)
		/// or a numeric predictor either with the Generalized Regression Neural Net (GRNN)
		/// or with a multi-layer feedforward net (MLFN) trained with conjugate gradient algorithm.
		/// </summary>
		/// <param name="input">The input for training this neural net.</param>
		TrainingOutput Train(TrainingInput input);

		/// <summary>
		/// Test the neuralnet.
		/// </summary>
		/// <param name="input">The input for testing this neural net.</param>
		TestingOutput Test(TestingInput input);

		/// <summary>
		/// Get a prediction from this neural net.
		/// </summary>
		/// <param name="input">The input for making a prediction from this neural net.</param>
		PredictionOutput Predict(PredictionInput input);

		/// <summary>
		/// For releasing memory explicitly
		/// </summary>
		void Dispose();

		///<summary>
		///Saves the neural net to a file
		///</summary>
		///<param name="fileName">Fully qualified file name</param>
		void Save(string fileName);

		///<summary>
		///Checks if the net is equal to the passed net
		///</summary>
		///<param name="net">the net object</param>
		///<returns>true if equal, false otherwise</returns>
		bool IsEqual(NeuralNet net);
	}
}
