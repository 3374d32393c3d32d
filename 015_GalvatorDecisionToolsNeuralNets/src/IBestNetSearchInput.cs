namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Input to search for the best neural net.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("F9CF31E7-153B-46BC-BA19-08DF99A701C6")]
	public interface IBestNetSearchInput
	{
		/// <summary>
		/// Checks the input.
		/// </summary>
		CheckingOutput Check();

		/// <summary>
		/// Gets or sets the training input.
		/// </summary>
		TrainingInput TrainingInput
		{
			// The cases the candidate nets are trained on.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets whether a PNN (category predictor) or GRNN (numeric predictor)
		/// shoud be trained.
		/// </summary>
		bool TrainPnnOrGrnn
		{
			// Whether a PNN or GRNN is trained in addition to the MLFN node-count range.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the lower bound on the number of nodes to try in the first layer of an MLFN net.
		/// </summary>
		int MlfnMinNodeCount
		{
			// Lower end of the layer-1 node count range. It is expected to be no greater than
			// MlfnMaxNodeCount.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the upper bound on the number of nodes to try in the first layer of an MLFN net.
		/// </summary>
		int MlfnMaxNodeCount
		{
			get;
			set;
		}
	}
}
