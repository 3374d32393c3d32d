/*
 * Carries progress data from one net's training during a best net search to the search's
 * listeners, and carries back the listener's choice to stop. BestNetFinder builds a new instance
 * for each training progress event, fills the internal fields from the net's own progress
 * arguments, and raises it. After the handlers return, it reads the two stop flags. Handlers can
 * only read the statistics and can only write the flags.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets 
{
	/// <summary>
	/// Implements the IBNSProgressEventArgs interface. Documentation on the object and its members: see interface file and/or docs.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class BNSProgressEventArgs : EventArgs, IBNSProgressEventArgs
	{
		#region Private/internal fields
		/// <summary>
		/// Write-only for handlers; when set, only the net now being trained is stopped.
		/// </summary>
		internal bool _stopTraining;
		internal bool _canStopAndGetUsableNet;

		internal double _rootMeanSquareError;
		internal double _bestRootMeanSquareError;
		internal double _trialCount;
		internal TimeSpan _trainingTime;
		/// <summary>
		/// Write-only for handlers; when set, the current net stops and BestNetFinder also marks it
		/// so no further nets are trained.
		/// </summary>
		internal bool _stopSearch;
		internal NeuralNet _netBeingTrained;
		internal int _netNumber;
		#endregion

		#region Public interface		
		
		internal BNSProgressEventArgs()
		{
			_stopTraining = false;
			_canStopAndGetUsableNet = false;
			// NaN until BestNetFinder copies real values in, so a default instance shows no error
			// figure.
			_rootMeanSquareError = Double.NaN;
			_bestRootMeanSquareError = Double.NaN;
			_trialCount = 0.0;
			_trainingTime = new TimeSpan(0,0,0);
			_stopSearch = false;
			_netBeingTrained = null;
			// Default of 1; BestNetFinder overwrites it with the net's position in the search.
			_netNumber = 1;
		}
		
		public bool StopTraining 
		{
			set {_stopTraining = value;} 
		}

		public bool CanStopAndGetUsableNet 
		{
			get {return _canStopAndGetUsableNet;}
		}

		public double RootMeanSquareError
		{
			get {return _rootMeanSquareError;}
		}
		
		public double BestRootMeanSquareError
		{
			get {return _bestRootMeanSquareError;}
		}
		
		public double TrialCount
		{
			get {return _trialCount;}
		}

		public TimeSpan TrainingTime
		{
			get {return _trainingTime;}
		}

		public void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds)
		{
			// Days are folded into hours because the three out values have no day part, e.g. 1 day
			// 2:03:04 gives hours 26, minutes 3, seconds 4.
			hours = 24 * _trainingTime.Days + _trainingTime.Hours;
			minutes = _trainingTime.Minutes;
			seconds = _trainingTime.Seconds;
		}

		public bool StopSearch
		{
			set {_stopSearch = value;}
		}
		
		public NeuralNet NetBeingTrained 
		{
			get {return _netBeingTrained;} 
		}
		
		public int NetNumber 
		{
			get {return _netNumber;} 
		}
		#endregion
	}
}
