namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface for progress event arguments for training a neural net.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("90B9FF86-58B6-4A34-AC8C-F3740AC74825")]
	public interface ITrainingProgressEventArgs
	{
		/// <summary>
		/// Write-only. Setting it to true stops training.
		/// </summary>
		bool StopTraining
		{
			set;
		}

		/// <summary>
		/// Whether stopping now still leaves a usable net.
		/// </summary>
		bool CanStopAndGetUsableNet
		{
			get;
		}

		double RootMeanSquareError
		{
			get;
		}

		/// <summary>
		/// The lowest error reached so far. RootMeanSquareError is the value at this point.
		/// </summary>
		double BestRootMeanSquareError
		{
			get;
		}

		double TrialCount
		{
			get;
		}

		/// <param name="hours">The number of hours that training has been taking.</param>
		/// <param name="minutes">The number of minutes (but less than 60) that training has been taking.</param>
		/// <param name="seconds">The number of seconds (but less than 60) that training has been taking.</param>
		void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds);
	}
}
