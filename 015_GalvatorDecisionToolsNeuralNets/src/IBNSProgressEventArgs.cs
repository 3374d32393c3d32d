namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface for progress event arguments for finding the best neural net within a range of node counts.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("E5687100-7FD1-419F-9324-E447D0F97B20")]
	public interface IBNSProgressEventArgs
	{
		/// <summary>
		/// Write-only. Setting it asks the trainer to stop the net currently being trained.
		/// </summary>
		bool StopTraining
		{
			set;
		}

		/// <summary>
		/// Whether stopping now would still leave a net that can be used.
		/// </summary>
		bool CanStopAndGetUsableNet
		{
			get;
		}

		double RootMeanSquareError
		{
			get;
		}

		double BestRootMeanSquareError
		{
			get;
		}

		/// <summary>
		/// Declared as a double, like TrialCount in the other progress and output interfaces.
		/// </summary>
		double TrialCount
		{
			get;
		}

		/// <param name="hours">The number of hours that training has been taking.</param>
		/// <param name="minutes">The number of minutes (but less than 60) that training has been taking.</param>
		/// <param name="seconds">The number of seconds (but less than 60) that training has been taking.</param>
		void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds);

		/// <summary>
		/// Write-only. Setting it ends the whole search, not only the current net.
		/// </summary>
		bool StopSearch
		{
			set;
		}

		/// <summary>
		/// Identifies the net currently being trained in the search.
		/// </summary>
		int NetNumber
		{
			get;
		}

		NeuralNet NetBeingTrained
		{
			get;
		}
	}
}
