namespace Galvator.DecisionTools.NeuralNets
{
	/// <summary>
	/// Interface to a category variable which includes its data (if given) and its range of indexes in the full set of training, testing and prediction data.
	/// </summary>
	[System.Runtime.InteropServices.GuidAttribute("81708329-6470-413A-8BDD-7084DDB161D6")]
	public interface ICategoryVariable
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
		/// Get data in a category variable from known cases.
		/// Values for other cases not shown in this range are not defined.
		/// </summary>
		/// <param name="data">The returned array of data.</param>
		void COM_DataGet(ref string []data);

		/// <summary>
		/// Set data in a category variable from known cases.
		/// The data is expected to be a 1-dimensional string array whose length is the number of cases.
		/// Values for other cases not shown in this range are not defined.
		/// </summary>
		/// <param name="data">The given array of data.</param>
		void COM_DataSet(ref string []data);

		/// <summary>
		/// Categories which are allowed in the variable
		/// </summary>
		VariableCategories ValidCategories
		{
			// The allowed categories. A value outside this set is not a valid category.
			get;
			set;
		}
	}
}
