namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Data output from a search for the best net.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("68163FBF-7458-44AE-8A15-483AC21CA4B3")]
	public interface IBestNetSearchOutput
	{
		/// <summary>
		/// The net found as best, ready for doing predictions.
		/// </summary>
		NeuralNet BestNet
		{
			// The winning net. Its training and testing outputs are the two properties below.
			get;
		}

		/// <summary>
		/// Gets the output from the training of the best net.
		/// </summary>
		TrainingOutput BestNetTrainingOutput
		{
			get;
		}

		/// <summary>
		/// Gets the output from the testing of the best net.
		/// <see cref="ITestingOutput"/>
		/// </summary>
		TestingOutput BestNetTestingOutput
		{
			get;
		}

		/// <summary>
		/// Searching can be stopped by user or some other issue.
		/// </summary>
		bool SearchStoppedTooEarly
		{
			// When true, BestNet comes from only part of the planned search.
			get;
		}
	}
}
