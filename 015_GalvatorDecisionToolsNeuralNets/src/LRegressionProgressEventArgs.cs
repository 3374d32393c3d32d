namespace Galvator.DecisionTools.NeuralNets
{
	using System;
	using System.Runtime.InteropServices;

	/// <summary>
	/// Arguments passed to the user defined event handler for progress events raised by <see cref="LRegression"/>.
	/// This event gets raised and passes back information about the progress of an analysis performed on a <see cref="LRegression"/> object.
	/// The user-defined handler may set a structure member value which terminates the operation at the earliest possible opportunity.
	/// </summary>
	[ClassInterface (ClassInterfaceType.None)]
	public sealed class LRegressionProgressEventArgs : System.EventArgs, Galvator.DecisionTools.NeuralNets.ILRegressionProgressEventArgs
	{
		/// <summary>
		/// Defaults mean no stop request, 0 percent and zero elapsed time until the raiser sets
		/// them.
		/// </summary>
		internal bool _stopTraining;
		internal double _percentDone;
		internal System.TimeSpan _elapsedTime;
		internal LRegressionProgressEventArgs()
		{
			_stopTraining = false;
			_percentDone = 0;
			_elapsedTime = new System.TimeSpan (0, 0, 0);
		}

		/// <summary>
		/// Set this field to tell LRegression to stop analysis when the next interrupt opportunity comes.
		/// </summary>
		public bool StopTraining
		{
			// Write-only: handlers can request a stop but cannot read the flag back.
			set
			{
				_stopTraining = value;
			}
		}

		/// <summary>
		/// To be used by the user-defined event handler to tell how far the analysis is when the event is raised.
		/// Percentage in [0-100] range.
		/// </summary>
		public double PercentDone
		{
			get
			{
				return _percentDone;
			}
		}

		/// <summary>
		/// To be used by the user-defined event handler to tell how long has the analysis lasted.  Note that
		/// DateTime is not convertible to COM type.
		/// </summary>
		public System.TimeSpan ElapsedTime
		{
			get
			{
				return _elapsedTime;
			}
		}

		/// <summary>
		/// To be used by the COM clients of the library for retrieving elapsed time, in an easier format than <see cref="System.TimeSpan"/>.
		/// </summary>
		/// <param name="hours"></param>
		/// <param name="minutes"></param>
		/// <param name="seconds"></param>
		public void COM_GetElapsedTime(ref int hours, ref int minutes, ref int seconds)
		{
			// Whole days are folded into hours; e.g. 1 day 2 hours gives 26.
			hours = (24 * _elapsedTime.Days) + _elapsedTime.Hours;
			minutes = _elapsedTime.Minutes;
			seconds = _elapsedTime.Seconds;
		}
	}
}
