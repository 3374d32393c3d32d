namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to data describing a tag variable.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("D99F9DBE-2D79-4DB2-86BA-941D17D64E53")]
	public interface ITagVariable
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
		/// Get data in a tag variable from known cases.
		/// Values for other cases not shown in this range are not defined.
		/// </summary>
		void COM_DataGet(ref string []data);

		/// <summary>
		/// Set data in a tag variable from known cases.
		/// The data is expected to be a 1-dimensional string array whose length is the number of cases.
		/// Values for other cases not shown in this range are not defined.
		/// </summary>
		void COM_DataSet(ref string []data);

		/// <summary>
		/// Changes the variable's name.
		/// </summary>
		void Rename(string newName);

		/// <summary>
		/// The tag (the name of a tag variable) to use when identifying rows to process during training.
		/// A value of TagVariable.NullTag (null or empty string) indicates that all cases are to be used for training.
		/// </summary>
		string TagTraining
		{
			// A null or empty tag means every case is used for training.
			get;
			set;
		}

		/// <summary>
		/// The tag (the name of a tag variable) to use when identifying rows to process during testing.
		/// A value of TagVariable.NullTag (null or empty string) indicates that all cases are to be used for testing.
		/// </summary>
		string TagTesting
		{
			// A null or empty tag means every case is used for testing.
			get;
			set;
		}

		/// <summary>
		/// The tag (the name of a tag variable) to use when identifying rows to process during prediction.
		/// A value of TagVariable.NullTag (null or empty string) indicates that all cases are to be used for prediction.
		/// </summary>
		string TagPrediction
		{
			// A null or empty tag means every case is used for prediction.
			get;
			set;
		}

		/// <summary>
		/// Automatically create properly tagged training and testing cases in a random fashion.
		/// </summary>
		/// <param name="caseCount">The number of cases available in all.</param>
		/// <param name="percentTestingCases">The percent desired for the testing cases.</param>
		void MakeRandomTrainingAndTestingTags(int caseCount, double percentTestingCases);
	}
}
