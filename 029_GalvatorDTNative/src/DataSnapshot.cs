using System;

namespace Galvator.DT.Native
{
	/// <summary>
	/// Owns one native snapshot through safeHandle. The native delete runs once, when that handle
	/// is released.
	/// </summary>
	public class DataSnapshot
	{
		/// <summary>
		/// Internal function - creates a DataSnapshot object from an existing snapshot handle
		/// </summary>
		protected DataSnapshot(IntPtr handle)
		{
			// Ownership of the handle passes to this object. Its release delegate deletes the
			// native snapshot, so the caller must not delete the same handle again.
			safeHandle = new SafeMemoryHandle(handle, (h) => { RSKLIB_Funcs.RSK8_SimResultsSnapshotDeleteNetH(h); });
		}

		/// <summary>
		/// Creates a DataSnapshot object from a C# array of doubles. Delete() must be called on this object to release it.
		/// </summary>
		public DataSnapshot(LibContext libContext, double[] data, TriBool dataIsDiscrete, bool dataIsFormattedAsDate)
		{
			// The array is passed by ref to the native create call. The flags are narrowed to the
			// native types: dataIsDiscrete becomes a short.
			safeHandle = new SafeMemoryHandle(RSKLIB_Funcs.RSK8_SimResultsSnapshotCreateFromArrayNetH(libContext, ref data, (short) dataIsDiscrete, dataIsFormattedAsDate), (handle) => { RSKLIB_Funcs.RSK8_SimResultsSnapshotDeleteNetH(handle); });
		}

		/// <summary>
		/// Creates a DataSnapshot object from a snapshot object from a back-end object. Delete() must be called on this object to release it.
		/// </summary>
		public DataSnapshot(long sourceHandle) : this(RSKLIB_Funcs.RSK8_SimResultsSnapshotCopyNet(sourceHandle))
		{
		}

		/// <summary>
		/// Returns true of this data is composed of values that represent dates
		/// </summary>
		public bool ValuesAreDates
		{
			// The native call returns nonzero for true.
			get { return RSKLIB_Funcs.RSK8_SimResultsSnapshotIsFormattedAsDateNetH(safeHandle) != 0; }
		}

		/// <summary>
		/// Returns true of this data is discrete data
		/// </summary>
		public bool ValuesAreDiscrete
		{
			get { return RSKLIB_Funcs.RSK8_SimResultsSnapshotIsDiscreteNetH(safeHandle) != 0; }
		}

		/// <summary>
		/// Returns a subset or all the raw data values as an array of doubles. The returned array will include any nonvalid
		/// values (others etc.) that were not filtered out.
		/// </summary>
		/// <param name="startingIter">Starting iteration in the specified range to start returning values (0-based). If less
		/// than 0, 0 is used. If this value and NumIters is greater than the number of values in this snapshot, fewer than
		/// NumIters values will be returned (0 if startingIter is greater than the number of values)</param>
		/// <param name="numIters">Number of iterations to return. If less than 0, returns all values from startingIter
		/// to the end of this snapshot. If this value and the StartingIter is greater than the number of values in this snapshot,
		/// fewer than NumIters values will be returned</param>
		public double[] RawData(int startingIter = 0, int numIters = -1)
		{
			// The native side clamps out-of-range bounds, per the summary. With 12 values,
			// startingIter 5 and numIters 10 return 7 values, and numIters -1 returns the same 7.
			return RSKLIB_Funcs.RSK8_SimResultsSnapshotRawDataNetH(safeHandle, startingIter, numIters);
		}

		/// <summary>
		/// Returns the values in this results snapshot as a C# array of doubles. The returned array will only contain valid values.
		/// They may not be in sorted order.
		/// </summary>
		public double[] Data
		{
			// Each read calls into the native library again, so hold the result in a local when it
			// is used repeatedly.
			get { return RSKLIB_Funcs.RSK8_SimResultsSnapshotDataNetH(safeHandle); }
		}

		/// <summary>
		/// Gets the statistics associated with the values in this results snapshot in the form of a Statistics instance.
		/// </summary>
		public Statistics Statistics
		{
			get
			{
				// Statistics are fetched once and cached. The mode delegate is stored unevaluated,
				// so the mode is only computed when Statistics.Mode is first read.
				if (!have_stats)
				{
					RSKLIB_Funcs.RSK8_SimResultsSnapshotStatisticsNetH(safeHandle, out NativeStatistics stats); 
					this.stats = new Statistics(stats, () => {return RSKLIB_Funcs.RSK8_SimResultsSnapshotModeNetH(safeHandle); } );
					have_stats = true;
				}
				return stats;
			}
		}

		///<summary>
		/// Converts x value to corresponding p value (cumulative probability based on statistical data in this snapshot).
		/// x is the value on the horizontal axis of the density graph; p is the probability on the vertical axis.</summary>
		public double XtoP(double x)
		{
			// The selector picks the direction of the lookup: 0 maps x to cumulative p, and PtoX
			// passes 1 for the inverse. Swapping them inverts the result.
			return RSKLIB_Funcs.RSK8_SimResultsSnapshotTargetNetH(safeHandle, 0, x);
		}

		///<summary>
		/// Converts p value (cumulative probability based on statistical data in this snapshot) to corresponding x value.
		/// </summary>
		public double PtoX(double p)
		{
			return RSKLIB_Funcs.RSK8_SimResultsSnapshotTargetNetH(safeHandle, 1, p);
		}

		///<summary>
		/// Returns the number of values in this snapshot that have a value that is either adjacent to value (== value + or - 1 ULP) or numerically equal to value.
		/// ULP means "Unit in the last place" (see e.g. https://en.wikipedia.org/wiki/Unit_in_the_last_place).
		/// </summary>
		public int CountOccurrences(double value)
		{
			return RSKLIB_Funcs.RSK8_SimResultsSnapshotCountOccurrencesNetH(safeHandle, value);
		}

		///<summary>
		/// Determines the value that occurs most frequently in this snapshot, within the range specified by low and high (both optional, see includeLow and includeHigh parameters).
		/// 
		/// The number that occurs most frequently in the data snapshot is called the "peak". This method returns a tuple -- peak, and the number of times the peak
		/// occurs in the Snapshot's data within the ranges specified.
		/// ULP means "Unit in the last place" (see e.g. https://en.wikipedia.org/wiki/Unit_in_the_last_place).
		/// </summary>
		/// <param name="low">The result is only computed on values in this simulation result that are >= low (or > low if includeLow is set to false)</param>
		/// <param name="includeLow">Whether to include values -- both adjacent values (== low + or - 1 ULP) and numerically equal values, in the computed results -- that are equal to the
		/// value of low. By default values that are equal to low are included. False means that values == low are not included in the computation.</param>
		/// <param name="high">The result is only computed on values in this simulation result that are &lt;= high (or &lt; high if includeHigh is set to false)</param>
		/// <param name="includeHigh">Whether to include values -- both adjacent values (== high + or - 1 ULP) and numerically equal values, in the computed results -- that are equal to the
		/// value of high. By default values that are equal to high are not included. Specifying true means that values == high are included in the computation. Note that
		/// this default is the opposite of the default value for includeLow (but the default in existing versions of the software is to include low but exclude high).</param>
		public Tuple<double, int> HighestOccurrenceInRange(double low, bool includeLow, double high, bool includeHigh)
		{
			// The native argument order is low, high, includeLow, includeHigh, which differs from
			// this method's parameter order. The flags go across as shorts, where 1 includes the
			// bound. The count is the return value and the peak comes back through the out
			// parameter.
			var count = RSKLIB_Funcs.RSK8_SimResultsSnapshotHighestOccurrenceInRangeNetH(safeHandle, low, high, includeLow ? (short) 1 : (short) 0, includeHigh ? (short) 1 : (short) 0, out double peak);
			return new Tuple<double, int>(peak, count);
		}

		protected SafeMemoryHandle safeHandle;

		private bool have_stats = false;
		Statistics stats;
	}
}
