/*
 * Decodes run and per-worker progress from a byte buffer read in sequence with a shared offset.
 * ParallelRunStatus reads its status, percent and worker count, then builds each
 * ParallelWorkerStatus from the same buffer and offset, so the field order in both types must
 * match the buffer's layout exactly. It can take a fresh buffer from GetParallelStatusNetH, or
 * continue inside a larger buffer at a caller's offset through the internal constructor.
 */
namespace Galvator.DT.Native
{
	public class ParallelWorkerStatus
	{
		public readonly int Id;
		public readonly int ProcessId;

		public enum State
		{
			StartingExcel,
			InitializingExcel,
			LoadingModel,
			WaitingForWork,
			WorkingOnIters,
			RunFinished,
			Error
		}
		public readonly State Status;
		public readonly int CurrentStartIter, CurrentNumIters;
		public readonly int NumIterationsRun;
		public readonly string ErrorText;      /// Text of error message encountered executing parallel run (empty if state is not Error)

		/// <summary>
		/// A worker whose Id is -1 is the master.
		/// </summary>
		public bool IsMaster
		{
			get { return Id == -1; }
		}



		#region Constructor - from serialized data

		/// <summary>
		/// Advances offset past every field it reads, leaving it at the start of whatever follows
		/// this worker's record.
		/// </summary>
		internal ParallelWorkerStatus(byte[] serializedResults, ref int offset)
		{
			Id = Serializer.deserialize_int(serializedResults, ref offset);
			ProcessId = Serializer.deserialize_int(serializedResults, ref offset);
			Status = (State) Serializer.deserialize_int(serializedResults, ref offset);
			CurrentStartIter = Serializer.deserialize_int(serializedResults, ref offset);
			// The second value is read as an end bound; subtracting CurrentStartIter turns it into
			// a count, e.g. 100 and 150 give 50.
			CurrentNumIters = Serializer.deserialize_int(serializedResults, ref offset) - CurrentStartIter;

			NumIterationsRun = Serializer.deserialize_int(serializedResults, ref offset);

			ErrorText = Serializer.deserialize_string(serializedResults, ref offset);
		}

		#endregion
	}

	public class ParallelRunStatus
	{
		public enum State
		{
			RunNotYetStarted,
			StartingRun,
			AllWorkersStarted,      /// All workers have started, performing initialization
			Simulating,             /// All workers are running simulations
			WaitingForWorkersToFinish,
			RunFinished,
			Error
		}
		public readonly State Status;
		public readonly int PercentDone;

		public readonly ParallelWorkerStatus[] WorkerStatus;

		public readonly string ErrorText;      /// Text of error message encountered executing parallel run (empty if state is not Error)

		#region Constructor - from serialized data

		/// <summary>
		/// Reads the same layout as the public constructor but starts at the caller's offset, and
		/// leaves offset just past ErrorText so the caller can keep reading.
		/// </summary>
		internal ParallelRunStatus(byte[] serializedResults, ref int offset)
		{
			Status = (State) Serializer.deserialize_int(serializedResults, ref offset);
			PercentDone = Serializer.deserialize_int(serializedResults, ref offset);

			int numWorkers = Serializer.deserialize_int(serializedResults, ref offset);
			WorkerStatus = new ParallelWorkerStatus[numWorkers];
			// Each worker consumes its own record in turn, so the loop depends on numWorkers
			// matching the records that follow.
			for(var i = 0; i < numWorkers; i++)
				WorkerStatus[i] = new ParallelWorkerStatus(serializedResults, ref offset);

			ErrorText = Serializer.deserialize_string(serializedResults, ref offset);
		}
		#endregion

		#region Constructor - from native function

		/// <summary>
		/// Fetches a new buffer and decodes it from offset 0 in the same order as the internal
		/// constructor.
		/// </summary>
		public ParallelRunStatus(LibContext libContext)
		{
			byte[] serializedResults = RSKLIB_Funcs.GetParallelStatusNetH(libContext);

			int offset = 0;
			Status = (State) Serializer.deserialize_int(serializedResults, ref offset);
			PercentDone = Serializer.deserialize_int(serializedResults, ref offset);

			int numWorkers = Serializer.deserialize_int(serializedResults, ref offset);
			WorkerStatus = new ParallelWorkerStatus[numWorkers];
			for(var i = 0; i < numWorkers; i++)
				WorkerStatus[i] = new ParallelWorkerStatus(serializedResults, ref offset);

			ErrorText = Serializer.deserialize_string(serializedResults, ref offset);
		}
		#endregion

		public bool RunIsParallel
		{
			// A single worker entry counts as not parallel; zero entries also give false.
			get { return WorkerStatus.Length > 1; }
		}
	}
}
