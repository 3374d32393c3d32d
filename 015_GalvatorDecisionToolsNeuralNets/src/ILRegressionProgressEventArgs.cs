namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface for progress event arguments for calculating linear regression.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("E0DEDB75-97C0-4431-BE7A-9A7DC0B98986")]
	public interface ILRegressionProgressEventArgs
	{
		/// <summary>
		/// Write-only. Setting it to true stops the regression.
		/// </summary>
		bool StopTraining
		{
			set;
		}

		/// <summary>
		/// Progress as a percentage.
		/// </summary>
		double PercentDone
		{
			get;
		}

		/// <param name="hours">The number of hours that training has been taking.</param>
		/// <param name="minutes">The number of minutes (but less than 60) that training has been taking.</param>
		/// <param name="seconds">The number of seconds (but less than 60) that training has been taking.</param>
		void COM_GetElapsedTime(ref int hours, ref int minutes, ref int seconds);
	}
}
