/*
 * Each stopping rule is a bool switch with its settings beside it: elapsed hours, trial count, or
 * error change over a window of minutes or trials with a percent threshold.
 */
namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to stopping conditions for training a neural net.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("2D06C8DD-E968-4E03-A19E-D17A0DE99DDB")]
	public interface ITrainingStoppingConditions
	{
		bool DoNotAutoStopBeforeNetUsable
		{
			get;
			set;
		}

		bool StopAfterHours
		{
			get;
			set;
		}

		double StopAfterHoursNumber
		{
			get;
			set;
		}

		bool StopAfterTrials
		{
			get;
			set;
		}

		double StopAfterTrialsNumber
		{
			get;
			set;
		}

		bool StopOnErrorChangeAfterMinutes
		{
			get;
			set;
		}

		double StopOnErrorChangeAfterMinutesNumber
		{
			get;
			set;
		}

		double StopOnErrorChangeAfterMinutesPercent
		{
			get;
			set;
		}

		bool StopOnErrorChangeAfterTrials
		{
			get;
			set;
		}

		/// <summary>
		/// Unlike StopAfterTrialsNumber, which is a double, this trial window is an int.
		/// </summary>
		int StopOnErrorChangeAfterTrialsNumber
		{
			get;
			set;
		}

		double StopOnErrorChangeAfterTrialsPercent
		{
			get;
			set;
		}
	}
}
