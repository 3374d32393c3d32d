namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to a numeric variable which includes its data (if given) and its range of indexes in the full set of training, testing and prediction data.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("E3270DFC-CC16-445D-A233-1DDC23401393")]
	public interface INumericVariable
	{
		/// <summary>
		/// The name of the variable.
		/// </summary>
		string Name
		{
			get;
		}

		/// <summary>
		/// First index of this variable's cases within the full data set.
		/// </summary>
		int DataIndexStart
		{
			get;
			set;
		}

		/// <summary>
		/// Last index of this variable's cases within the full data set.
		/// </summary>
		int DataIndexStop
		{
			get;
			set;
		}

		/// <summary>
		/// Get data in a numeric variable from known cases.
		/// Values for other cases not shown in this range are not defined.
		/// </summary>
		void COM_DataGet(ref double []data);

		/// <summary>
		/// Set data in a numeric variable from known cases.
		/// The data is expected to be a 1-dimensional double array whose length is the number of cases.
		/// Values for other cases not shown in this range are not defined.
		/// </summary>
		void COM_DataSet(ref double []data);

		/// <summary>
		/// For advanced users only.
		/// Calculations involving standardization may be set or calculated automatically.
		/// Here it is possible to override the automatic calculation.
		/// </summary>
		bool OverrideFalseStandardizationSetting
		{
			// Advanced setting that overrides the automatic standardization choice.
			get;
			set;
		}

		/// <summary>
		/// The mean of this numeric variable.
		/// This can only be used to verify/compare this variable with a similar one trained with the same net.
		/// </summary>
		double StandardizationMean
		{
			// Use only to compare against a variable trained with the same net.
			get;
			set;
		}

		/// <summary>
		/// The standard deviation of this variable.
		/// This can only be used to verify/compare this variable with a similar one trained with the same net.
		/// </summary>
		double StandardizationStdDeviation
		{
			get;
			set;
		}

		/// <summary>
		/// Statistics of the data of this variable (excluding missing data).
		/// </summary>
		NumericVariableStatistics TrainingStatistics
		{
			// Computed from training data, with missing values excluded.
			get;
		}

		/// <summary>
		/// Result of linear regression training for this variable.
		/// </summary>
		double LinearRegressionCoefficient
		{
			get;
		}
	}
}
