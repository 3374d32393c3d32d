/*
 * Stores a confusion matrix over the dependent variable's categories. It keeps per-category counts
 * of actual members and of predictions, and for each actual category a full set of counters for
 * the predicted categories. Each query first checks that the category names are valid and then
 * reads the _testingOutputCounter of the matching entry.
 */
using System;
using System.Runtime.InteropServices;

namespace Galvator.DecisionTools.NeuralNets
{ 
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class ClassificationMatrix : IClassificationMatrix
	{
		#region Private/internal fields
		internal VariableCategories _validCategories;
		internal VariableCategories _countsForActualCategories;
		
		internal VariableCategories _countsForPredictedCategories;
		
		internal System.Collections.Hashtable _countsForActualPredictedCombinations; // [key] = category name (string); [value] = VariableCategories object.
		#endregion Private/internal fields

		#region Initializing methods (internal)
		/// <summary>
		/// Each count set is its own copy of validCategories, and each actual category gets a
		/// separate copy for its predicted-category counters, so the counters never share entries.
		/// </summary>
		internal ClassificationMatrix(VariableCategories validCategories)
		{
			_validCategories = (VariableCategories)validCategories.Copy();
			_countsForActualCategories = (VariableCategories)validCategories.Copy();
			_countsForPredictedCategories = (VariableCategories)validCategories.Copy();
			
			// Keys are compared case-insensitively under the library's string culture, so "Yes"
			// and "yes" find the same row.
			_countsForActualPredictedCombinations = new System.Collections.Hashtable(StringComparer.Create(GlobalItems.StringComparisonCulture, true));
			foreach (VariableCategory variableCategory in _validCategories)
			{
				_countsForActualPredictedCombinations.Add(variableCategory.Name, validCategories.Copy());
			}
		}
		#endregion IC methods

		#region Public interface

		public VariableCategories ValidCategories
		{
			get {return _validCategories;}
		}

		public int GetCountOfCategoryMembers(string categoryName)
		{
			if (!_validCategories.Contains(categoryName))
			{
				throw new Exception(categoryName + " is not a valid dependent variable category");
			}
			return _countsForActualCategories[categoryName]._testingOutputCounter;
		}

		public int GetCountOfCategoryPredictions(string categoryName)
		{
			if (!_validCategories.Contains(categoryName))
			{
				throw new Exception(categoryName + " is not a valid dependent variable category");
			}
			return _countsForPredictedCategories[categoryName]._testingOutputCounter;
		}

		public int GetCountOfCategoryPredictionsForCategoryMembers(string actualCategory, string predictedCategory)
		{
			if (!_validCategories.Contains(actualCategory))
			{
				throw new Exception(actualCategory + " is not a valid dependent variable category");
			}
			if (!_validCategories.Contains(predictedCategory))
			{
				throw new Exception(predictedCategory + " is not a valid dependent variable category");
			}
			// Row by actual category, then column by predicted category within that row's copy.
			return ((VariableCategories)_countsForActualPredictedCombinations[actualCategory])[predictedCategory]._testingOutputCounter;
		}

		#endregion Public interface
	}
}
