namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Output from checking that the input data is valid
	/// for training a net, testing a net or predicting from a net.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("10A9727F-9DE0-42F5-9493-392BB47E26F6")]
	public interface ICheckingOutput
	{
		/// <summary>
		/// Do the tests pass?
		/// </summary>
		bool Checks
		{
			// False when ErrorReport describes at least one problem.
			get;
		}

		/// <summary>
		/// What's the error report?
		/// </summary>
		string ErrorReport
		{
			get;
		}

		/// <summary>
		/// How many cases were checked that contained missing data?
		/// </summary>
		int CasesWithMissingData
		{
			// Counts all checked cases, whether or not they carry the procedure's tag.
			get;
		}

		/// <summary>
		/// How many cases were checked in all?
		/// </summary>
		int CasesAll
		{
			get;
		}

		/// <summary>
		/// How many cases were checked that had the tag for the procedure,
		/// i.e. were tagged for training during training, tagged for testing during testing, tagged for prediction during prediction?
		/// </summary>
		int CasesWithProcedureTag
		{
			// Only cases carrying the procedure's tag are used by the procedure.
			get;
		}

		/// <summary>
		/// How many cases were checked that had the tag for the procedure and also had missing data?
		/// For instance, how many cases were tagged for training during training and also had some missing independent data?
		/// </summary>
		int CasesWithProcedureTagAndMissingData
		{
			get;
		}
	}
}
