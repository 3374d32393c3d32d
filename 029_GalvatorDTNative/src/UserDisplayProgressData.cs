using System;

namespace Galvator.DT.Native
{
	public class UserDisplayProgressData
	{
		/// <summary>
		/// Progress state of the simulation when the status was taken.
		/// (Note - corresponds to a State enum in libRSKernel, must match</summary>
		public readonly State Status;
		private readonly int NumSims;        /// <summary>Used only for progress estimation, function is NumberOfSimulations
											 /// <para>This is -1 for "stop on convergence"</para>
		private readonly int ItersPerSim;    /// <summary>Used only for progress estimation, function is IterationsPerSimulation
											 /// <para>This is negative if the user selected "stop on convergence" - it is then the maximum number of simulations</para>
		private readonly int ItersDone;      /// <summary>Used only for progress estimation
		/// <summary>This is estimated time based on profiling the model. It may be -1 if profiling isn't complete or wasn't possible</summary>
		public readonly double EstimatedRunTime;
		/// <summary>This is current time based on profiling the model. It may be -1 if profiling isn't complete or wasn't possible</summary>
		public readonly double CurrentRunTime;
		/// <summary>This is estimated time needed to finish the current part of the run (e.g. the iterations portion) based on profiling the model, or 0 if this information is not available</summary>
		public readonly double EstimatedStateTime;
		/// <summary>This is current time elapsed in the current part of the run (e.g. the iterations portion) based on profiling the model, or 0 if this information is not available</summary>
		public readonly double CurrentStateTime;
		private readonly double FinalDoingItersTime;   /// <summary>This is time spent only in the Doing Iterations portion of the run</summary>

		public readonly ParallelRunStatus ParallelRunStatus;

		public UserDisplayProgressData(LibContext libContext)
		{
			var serializedResults = RSKLIB_Funcs.GetUserDisplayProgressDataNetH(libContext);

			/** Deserialize opaque data returned by C function, which contains information about the current phase 
			    of the run and an estimation of how much progress has been been made in the current phase (if applicable).
				This data is possibly accurate for the current limited part of a simulation run, but may be inaccurate
				or completely wrong for long-term estimation purposes because:

				- First, the profile data isn't necessarily an accurate reflection of the time it will take to simulate
				  the model, since current profiling implementation is quite simple.
				- On the Macintosh in particular, the performance of the machine (estimated or what is calculated in
				  the current run section) is somewhat variable and unpredictable for the user.
				- On startup, the system ramps up to fully usage of all CPUs within a few seconds or tens of seconds,
				  so early data is skewed and trending towards a steady state.
			 
				Note - corresponds to a State enum in libRSKernel, must match
			*/
			///State of the simulation when the status was taken
			int offset   = 0;
			// Status is one byte, while the fields after it are ints and doubles. The reads must
			// keep this order and these widths to stay aligned with the buffer.
			Status        = (State) Serializer.deserialize_byte(serializedResults, ref offset);
			NumSims       = Serializer.deserialize_int(serializedResults, ref offset);
			ItersPerSim   = Serializer.deserialize_int(serializedResults, ref offset);
			ItersDone     = Serializer.deserialize_int(serializedResults, ref offset);
			EstimatedRunTime    = Serializer.deserialize_double(serializedResults, ref offset);
			CurrentRunTime      = Serializer.deserialize_double(serializedResults, ref offset);
			EstimatedStateTime = Serializer.deserialize_double(serializedResults, ref offset);
			CurrentStateTime = Serializer.deserialize_double(serializedResults, ref offset);
			FinalDoingItersTime = Serializer.deserialize_double(serializedResults, ref offset);

			// The parallel status follows directly in the same buffer, so it continues from the
			// current offset.
			this.ParallelRunStatus = new ParallelRunStatus (serializedResults, ref offset);
		}

		public bool RunIsStopOnConvergence
		{
			// A negative ItersPerSim marks stop on convergence. IterationsPerSimulation reports
			// its magnitude.
			get { return ItersPerSim < 0; }
		}

		public int NumberOfSimulations
		{
			get { return NumSims; }
		}

		public int IterationsPerSimulation
		{
			get { return Math.Abs(ItersPerSim); }
		}

		public int CurrentSimulation
		{
			get
			{   // No simulations have started yet
				// Once ItersDone equals the full total, division would point one past the last
				// simulation, so the last 0-based index is returned instead. For 3 simulations of
				// 100 iterations, ItersDone 250 gives simulation 2, iteration 50, and ItersDone
				// 300 gives simulation 2, iteration 99.
				if (Status < State.DoingIters)
					return -1;
				else if (ItersDone != NumSims * Math.Abs(ItersPerSim))
					return ItersDone / Math.Abs(ItersPerSim);
				else
					return Math.Abs(NumSims - 1);		// Convert number to 0-based
			}
		}

		public int CurrentIteration
		{
			get
			{   // No simulations have started yet
				// This mirrors CurrentSimulation: the remainder within the current simulation, or
				// the last iteration once all are done.
				if (Status < State.DoingIters)
					return -1;
				else if (ItersDone != NumSims * Math.Abs(ItersPerSim))
					return ItersDone % Math.Abs(ItersPerSim);
				else
					return Math.Abs(ItersPerSim) - 1;	// Convert number to 0-based
			}
		}

		public double IterationsPerSecond
		{
			get
			{
				double iterationsPerSecond = double.NaN;
				// After the iteration phase, the rate uses the time spent only doing iterations.
				// During the phase, a rate is shown only after more than 10 iterations or more
				// than half a second.
				if (Status > State.DoingIters)
					iterationsPerSecond = ItersDone / FinalDoingItersTime;
				else if (Status == State.DoingIters && (CurrentStateTime > .5 || ItersDone > 10))
				{
					bool completeIgnoringErrors = ItersDone > 10;
					if (!completeIgnoringErrors && CurrentStateTime > .5)
					{	// Ignore 0 time iterations (only when they occur at the beginning of the simulation) because they can be
						// indicative of exceptions (therefore orders of magnitude faster than a real iteration) - for display purposes only
						double rate = ItersDone / CurrentStateTime;
						// This reduces to (ItersDone + 1) / ItersDone < 1.25, so it passes from 5
						// iterations on: 4 gives 1.25 and fails, while 5 gives 1.2. ItersDone 0
						// divides by a zero rate, giving infinity, which fails.
						completeIgnoringErrors = (ItersDone + 1) / CurrentStateTime / rate < 1.25;
					}
					if (completeIgnoringErrors)
						iterationsPerSecond = ItersDone / CurrentStateTime;
				}

				return iterationsPerSecond;
			}
		}

		public double FractionDoneRun
		{
			// Before Initializing the result is NaN. A -1 from profiling reports 0 rather than a
			// negative fraction.
			get { return Status < State.Initializing ? double.NaN : (CurrentRunTime == -1 || EstimatedRunTime == -1) ? 0 : CurrentRunTime / EstimatedRunTime; }
		}

		public double FractionDoneState
		{
			// During iterations this is ItersDone over NumSims * ItersPerSim: 150 done of 3
			// simulations by 100 gives 0.5. Other phases use the profiled state times.
			get { return Status < State.Initializing ? double.NaN : Status == State.DoingIters && ItersDone != -1 ?
					(double) ItersDone / (NumSims * ItersPerSim) : CurrentStateTime / EstimatedStateTime; }
		}

		/// <summary>
		/// The getters compare states with &lt; and &gt;, so these members must stay in run order.
		/// The byte values must match the native State enum.
		/// </summary>
		public enum State : byte
		{
			Invalid,
			PreInitializing,
			Initializing,
			DoingIters,
			Finalizing,
			Done
		}
	}
}
