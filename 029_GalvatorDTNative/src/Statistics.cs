namespace Galvator.DT.Native
{
	/// <summary>
	/// Wraps one NativeStatistics value. Every member except Mode reads straight from it, so only
	/// Mode costs a native call.
	/// </summary>
	public class Statistics
	{
		readonly NativeStatistics nativeStats;

		public int NumTotalValues				/// Total number of raw data values (including non-numbers, filtered, etc.)
		{
			get { return nativeStats.NumTotalData; }
		}
		public int NumValuesUsedForStatistics	/// Number of successfully parse, non-filtered values used for computing statics
		{
			get { return nativeStats.NumUsedData; }
		}
		public int NumErrorValues				/// Number of Excel-style raw data values that were error codes
		{
			get { return nativeStats.NumErrs; }
		}
		public int NumFilteredValues			/// Number of raw data values excluded by filter settings
		{
			get { return nativeStats.NumFiltered; }
		}
		public double Minimum
		{
			get { return nativeStats.Minimum; }
		}
		public double Maximum
		{
			get { return nativeStats.Maximum; }
		}
		public double Mean
		{
			get { return nativeStats.Mean; }
		}
		public double StandardDeviation
		{
			get { return nativeStats.StandardDeviation; }
		}
		public double Variance
		{
			get { return nativeStats.Variance; }
		}
		public double Skewness
		{
			get { return nativeStats.Skewness; }
		}
		public double Kurtosis
		{
			get { return nativeStats.Kurtosis; }
		}
		bool have_mode = false;
		double mode;
		public double Mode
		{
			// The mode is computed by GetModeFunc on the first read only and cached. Later reads
			// never call the function again, even if the data it reads has changed.
			get { if (!have_mode) { mode = GetModeFunc(); have_mode = true; } return mode; }
		}
		public string Asciify()
		{
			// This reads Mode, so the first call to Asciify triggers the mode computation.
			return "NumTotalValues=" + NumTotalValues + ", NumValuesUsedForStatistics=" + NumValuesUsedForStatistics + ", NumErrorValues=" + NumErrorValues + ", NumFilteredValues=" + NumFilteredValues + ", Min=" + Minimum + ", Max=" + Maximum + ", Mean=" + Mean + ", StdDev=" + StandardDeviation + ", Var=" + Variance + ", Skewness=" + Skewness + ", Kurtosis=" + Kurtosis + ", Mode=" + Mode;
		}

		readonly System.Func<double> GetModeFunc;

		public Statistics(NativeStatistics s, System.Func<double> getModeFunc)
		{
			this.GetModeFunc = getModeFunc;
			this.nativeStats = s;
		}
	}
}
