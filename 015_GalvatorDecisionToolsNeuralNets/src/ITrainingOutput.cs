namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface for output from training a neural net.
	/// <i>Starting in version 5.7, the training dialog will always appear even if the property
	/// <see cref="TrainingInput.TrainingDialogShow"/> is false.</i> The
	/// progress events can still be used to stop training.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("89172AB3-FB06-425B-9255-3972C282426C")]
	public interface ITrainingOutput
	{
		/// <summary>
		/// The number of cases for which this training was done.
		/// </summary>
		int CasesProcessed
		{
			// Cases the net was trained on.
			get;
		}

		/// <summary>
		/// How many cases were processed that contained missing data?
		/// </summary>
		int CasesWithMissingData
		{
			get;
		}

		/// <summary>
		/// How many cases were processed in all?
		/// </summary>
		int CasesAll
		{
			get;
		}

		/// <summary>
		/// How many cases were processed that had the tag for the procedure,
		/// i.e. were tagged for training during training, tagged for testing during testing, tagged for prediction during testing?
		/// </summary>
		int CasesWithProcedureTag
		{
			get;
		}

		/// <summary>
		/// How many cases were processed that had the tag for the procedure and also had missing data?
		/// For instance, how many cases were tagged for training during training and also had some missing independent data?
		/// </summary>
		int CasesWithProcedureTagAndMissingData
		{
			get;
		}

		/// <summary>
		/// Training may stop too early if a user's net isn't good enough in three seconds.
		/// </summary>
		bool TrainingStoppedTooEarly
		{
			// Training was stopped before the net reached a usable state.
			get;
		}

		/// <summary>
		/// True if training was stopped by the user from an outside process.
		/// </summary>
		bool TrainingStoppedByUser
		{
			// Set when training was stopped from outside the trainer.
			get;
		}

		/// <summary>
		/// The number of training trials that were done.
		/// </summary>
		double TrialCount
		{
			// Declared as a double.
			get;
		}

		/// <param name="hours">The number of hours that training took.</param>
		/// <param name="minutes">The number of minutes (but less than 60) that training took.</param>
		/// <param name="seconds">The number of seconds (but less than 60) that training took.</param>
		void COM_GetTrainingTime(ref int hours, ref int minutes, ref int seconds);

		/// <summary>
		/// True if linear regression failed, else false.
		/// </summary>
		bool LinearRegressionFailed
		{
			// When true, read LinearRegressionFailureMessage. The regression results are then not
			// meaningful.
			get;
		}

		/// <summary>
		/// Linear regression failure message.
		/// </summary>
		string LinearRegressionFailureMessage
		{
			get;
		}
 
		/// <summary>
		/// The result of the linear regression, the calculated R square.
		/// </summary>
		double LinearRegressionRSquare
		{
			// Linear regression nets only.
			get;
		}

		/// <summary>
		/// The result of the linear regression, whether R-Square was calculated with an accelerated method.
		/// </summary>
		bool LinearRegressionAccelerated
		{
			// Whether R-square came from the accelerated method.
			get;
		}
	}
}
