using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{
	//===============================================================================================*
	/// <summary>
	/// Inputs to training (accessible in COM)
	/// </summary>
	//-----------------------------------------------------------------------------------------------*
	[System.Runtime.InteropServices.InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[System.Runtime.InteropServices.Guid("D31725B1-3251-4387-AB4C-2E7D518D9D0D")]
	public interface ITrainingInput
	{
		/// <summary>
		/// Typed as object so COM clients can pass either a NumericVariable or a CategoryVariable.
		/// The setter rejects any other type.
		/// </summary>
		object DependentVariable
		{
			get;
			set;
		}

		/// <summary>
		/// Returns null when the dependent variable is a category.
		/// </summary>
		NumericVariable DependentNumericVariable
		{
			get;
		}

		/// <summary>
		/// Returns null when the dependent variable is numeric.
		/// </summary>
		CategoryVariable DependentCategoryVariable
		{
			get;
		}

		TrainingStoppingConditions StoppingConditions
		{
			get;
			set;
		}

		bool StandardizeNumericVariables { get; set; }

		bool TrainingDialogShow { get; set; }

		/// <summary>
		/// The report in the returned object describes the first check that failed.
		/// </summary>
		CheckingOutput Check(NeuralNet netForCompatibilityTest);

	} // ITrainingInput interface

	//===============================================================================================*
	/// <summary>
	/// Outputs from training (accessible in COM)
	/// </summary>
	//-----------------------------------------------------------------------------------------------*
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[System.Runtime.InteropServices.Guid("540C509F-CD26-4c78-AB82-79FCA56BB632")]
	public interface ITrainingOutput
	{
		bool TrainingStoppedByUser { get; }

		bool TrainingStoppedTooEarly { get; }

		/// <summary>
		/// Output: the trial count of fitting the chosen NN topology (set of network parameters).
		/// </summary>
		double TrialCount { get; }

		/// <summary>
		/// Returns the training time as plain ints because COM clients receive ints rather than a
		/// TimeSpan. Hours include whole days.
		/// </summary>
		void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds);

		bool LinearRegressionFailed { get; }

		string LinearRegressionFailureMessage { get; }

		double LinearRegressionRSquare { get; }

		bool LinearRegressionAccelerated { get; }

	} // ITrainingOutput interface

	//===============================================================================================*
	/// <summary>
	/// Monitoring progress of a training session (accesible in COM). Report structure for use in a training graphic user interface (GUI).
	/// </summary>
	//-----------------------------------------------------------------------------------------------*
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[System.Runtime.InteropServices.Guid("35B62929-55E7-40ca-8AC9-53F55D979EA7")]
	public interface ITrainingProgressEventArgs
	{
		/// <summary>
		/// Write-only: the client can request a stop but cannot read the flag back.
		/// </summary>
		bool StopTraining { set; }

		bool CanStopAndGetUsableNet { get; }

		/// <summary>
		/// NaN until the first error value is reported.
		/// </summary>
		double RootMeanSquareError { get; }

		double BestRootMeanSquareError { get; }

		double TrialCount { get; }

		System.TimeSpan TrainingTime { get; }

		/// <summary>
		/// Hours include whole days, so the value can exceed 23.
		/// </summary>
		void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds);

	} // ITrainingProgressEventArgs interface
}
