namespace Galvator.DecisionTools.NeuralNets
{
	using System;
	using System.Collections;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using System.Windows.Forms;

	/// <summary>
	/// Provides ability to analyze the <see cref="NeuralNet"/> (sensitivity) to its independent variables
	/// by way of reporting relative impact of each independent variable on the net's estimate of its
	/// dependent variable.
	/// </summary>
	/// 
	[ClassInterface (ClassInterfaceType.None)]
	[ComSourceInterfaces ("Galvator.DecisionTools.NeuralNets.ImpactAnalyzerEvents")]
	public sealed class ImpactAnalyzer : Galvator.DecisionTools.NeuralNets.IImpactAnalyzer
	{
		public event ImpactAnalysisProgressEventHandler ImpactAnalysisProgressEvent;

		/// <summary>
		/// Constructor for the <see cref="ImpactAnalyzer"/> object.
		/// </summary>
		public ImpactAnalyzer ()
		{
		}

		/// <summary>
		/// Performs impact analysis of a trained neural net.
		/// </summary>
		/// <param name="input">The data used to train the net in <see cref="ImpactAnalysisInput.Net"/> and a test set
		/// to run the analysis on.</param>
		/// <returns>The results of the analysis.</returns>
		/// <exception cref="System.Exception"> If a run-time error occurred.  For exceptions due to bad passed input,
		/// This is a soft exception, the text of which implies how to fix the illegal input.</exception>
		public ImpactAnalysisOutput Analyze (ImpactAnalysisInput input)
		{
			NeuralGate.CheckPermission ();
			return Analyze_Internal (input, null);
		}

		/// <inheritdoc cref="Analyze(ImpactAnalysisInput)"/>
		/// <param name="customUserSessionID">String to use for inter-process communications (for developer purposes).</param>
		public ImpactAnalysisOutput Analyze (ImpactAnalysisInput input, string customUserSessionID)
		{
			NeuralGate.CheckPermission ();
			return Analyze_Internal (input, customUserSessionID);
		}

		// This method of classes accessible by COM must be protected by the security permission
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal ImpactAnalysisOutput Analyze_Internal (ImpactAnalysisInput input, string customUserSessionID)
		{
			// The permission check (in Analyze) runs before any input is touched, so an unauthorized caller
			// gets no prediction work done.
			ImpactAnalysisOutput impactAnalysisOutput = null;

			// Input is validated against the net before any prediction; on failure the check's
			// error report becomes the exception text, which is what makes it readable as a fix
			// hint.
			CheckingOutput checkingOutput = input.DataForAnalysis.Check (input.Net);
			if (!checkingOutput.Checks)
				throw new System.Exception (checkingOutput.ErrorReport);

			// See which cases are usable and get all predictions for
			// the base numbers (any variable passed through the net)
			Galvator.DecisionTools.NeuralNets.PredictionOutput basePredictionOutput =
				input.Net.PredictInternal (input.DataForAnalysis, customUserSessionID);
			// Cases the net cannot predict are not counted here, so this limit applies to usable
			// cases, not to all supplied rows.
			if (basePredictionOutput.CasesProcessed < 2)
				throw new System.Exception ("At least 2 cases required for Relative Variable Impact analysis");
			// Every per-case array below is sized by this count, so it must equal the number of
			// cases the filtered copy keeps.
			int casesConsidered = basePredictionOutput.CasesProcessed;
			

			// Separate delta max-min values for each variable.  However,
			// the total sum of these deltas as a proportion of all cases from all variables	is the relative
			// impact relevant to that variable.
			Hashtable deltasForCategoricalVariables = new Hashtable (StringComparer.Create (GlobalItems.StringComparisonCulture, true));
			// Keys are case-insensitive under the library's comparison culture, so two variable
			// names differing only in case would make Add throw below.
			Hashtable deltasForNumericVariables = new Hashtable (StringComparer.Create (GlobalItems.StringComparisonCulture, true));
			
			// We will send this modified object (with only usable cases) for
			// sensitivity analysis to the private methods below.
			Galvator.DecisionTools.NeuralNets.PredictionInput usablePredictionInput =
				CopyWhileRetainingOnlyUsablePredictionCases (input.DataForAnalysis, input.Net, customUserSessionID);

			// Each array is allocated once and shared by every variable of its kind; each sweep
			// overwrites all entries before assigning it as data.
			double[] reusableDoubleArray = null;
			string[] reusableStringArray = null;
			if (usablePredictionInput.IndependentVariables.NumericVariables.Count > 0)
				reusableDoubleArray = new double[casesConsidered];
			if (usablePredictionInput.IndependentVariables.CategoryVariables.Count > 0)
				reusableStringArray = new string[casesConsidered];

			// We need to accumulate extreme input-output (dependent) variable
			// information for the temporary predictions that help to gauge sensitivity,
			// and this data is different for each situation.
			double[,] minNumericOutputs_forCategoryPrediction = null;
			double[,] maxNumericOutputs_forCategoryPrediction = null;
			double[] minPredictions_forNumericPrediction = null;
			double[] maxPredictions_forNumericPrediction = null;
			// Category nets return one probability output per category for each case, so their
			// extremes need a case-by-category table; numeric nets need one extreme per case.
			if (Galvator.DecisionTools.NeuralNets.Utilities.IsCategoryPredictor (input.Net.Information.NetType))
			{
				// This count must match the number of probability outputs PredictInternal returns,
				// because it sizes the columns those outputs are written into.
				int numCategories = ((CategoryVariable)input.Net.Information.GetCopyOfOriginalTrainingInput ().
					DependentVariable).ValidCategories.Count;
				minNumericOutputs_forCategoryPrediction = new double[casesConsidered, numCategories];
				maxNumericOutputs_forCategoryPrediction = new double[casesConsidered, numCategories];
			}
			else
			{
				minPredictions_forNumericPrediction = new double[casesConsidered];
				maxPredictions_forNumericPrediction = new double[casesConsidered];
			}

			double delta = double.NaN;
			int countOfVariables = usablePredictionInput.IndependentVariables.CategoryVariables.Count +
				usablePredictionInput.IndependentVariables.NumericVariables.Count;
			int done = 0;
			double percentDone = 0;

			// Max-Min and store the delta for each category variable
			foreach (CategoryVariable variable in usablePredictionInput.IndependentVariables.CategoryVariables)
			{
				// Progress counts only variables already finished; e.g. with 3 variables, the
				// second one reports 33.3.
				percentDone = 100.0 * ((double)(done) / (double)(countOfVariables));
				if (Galvator.DecisionTools.NeuralNets.Utilities.IsCategoryPredictor (input.Net.Information.NetType))
					delta = GetDeltaForCategoryPredictionForCategoryVariable (variable.Name,
						usablePredictionInput, casesConsidered, input.Net, reusableStringArray,
						minNumericOutputs_forCategoryPrediction, maxNumericOutputs_forCategoryPrediction, percentDone, customUserSessionID);
				else
					delta = GetDeltaForNumericPredictionForCategoryVariable (variable.Name,
						usablePredictionInput, casesConsidered, input.Net, reusableStringArray,
						minPredictions_forNumericPrediction, maxPredictions_forNumericPrediction, percentDone, customUserSessionID);
				// -1 is the stop sentinel. A real delta is an average of max minus min and cannot
				// be negative, so the two never collide. The returned output carries no impacts.
				if (delta == -1)
				{
					impactAnalysisOutput = new ImpactAnalysisOutput ();
					impactAnalysisOutput._stoppedBeforeCompleted = true;
					return impactAnalysisOutput;
				}
				// Add throws if the same name (ignoring case) was already stored.
				deltasForCategoricalVariables.Add (variable.Name, delta);
				done++;
			}

			// Max-Min and store the delta for each numeric variable
			foreach (NumericVariable variable in usablePredictionInput.IndependentVariables.NumericVariables)
			{
				// Numeric variables continue the count after the category variables, so progress
				// keeps rising across both loops.
				percentDone = 100.0 * ((double)(done) / (double)(countOfVariables));
				if (Galvator.DecisionTools.NeuralNets.Utilities.IsCategoryPredictor (input.Net.Information.NetType))
					delta = GetDeltaForCategoryPredictionForNumericVariable (variable.Name,
						usablePredictionInput, casesConsidered, input.Net, reusableDoubleArray,
						minNumericOutputs_forCategoryPrediction, maxNumericOutputs_forCategoryPrediction, percentDone, customUserSessionID);
				else
					delta = GetDeltaForNumericPredictionForNumericVariable (variable.Name,
						usablePredictionInput, casesConsidered, input.Net, reusableDoubleArray,
						minPredictions_forNumericPrediction, maxPredictions_forNumericPrediction, percentDone, customUserSessionID);
				if (delta == -1)
				{
					impactAnalysisOutput = new ImpactAnalysisOutput ();
					impactAnalysisOutput._stoppedBeforeCompleted = true;
					return impactAnalysisOutput;
				}
				deltasForNumericVariables.Add (variable.Name, delta);
				done++;
			}

			// Statistical compilation of the network sensitivity results by normalizing the
			// deltas to contribution value.
			double totalDelta = 0;
			foreach (CategoryVariable variable in usablePredictionInput.IndependentVariables.CategoryVariables)
				totalDelta += (double)(deltasForCategoricalVariables [variable.Name]);
			foreach (NumericVariable variable in usablePredictionInput.IndependentVariables.NumericVariables)
				totalDelta += (double)(deltasForNumericVariables [variable.Name]);
			impactAnalysisOutput = new ImpactAnalysisOutput ();
			double impactValue = double.NaN;
			// When no variable moves the output at all, impact is split evenly; e.g. 4 variables
			// each get 0.25.
			if (totalDelta == 0)
			{
				foreach (CategoryVariable variable in usablePredictionInput.IndependentVariables.CategoryVariables)
				{
					impactValue = 1.0 / countOfVariables;
					impactAnalysisOutput.AddCategoryVariableImpact (variable.Name, impactValue);
				}
				foreach (NumericVariable variable in usablePredictionInput.IndependentVariables.NumericVariables)
				{
					impactValue = 1.0 / countOfVariables;
					impactAnalysisOutput.AddNumericVariableImpact (variable.Name, impactValue);
				}
			}
			else
			{
				// Shares sum to 1; e.g. deltas 0.2 and 0.6 give impacts 0.25 and 0.75.
				foreach (CategoryVariable variable in usablePredictionInput.IndependentVariables.CategoryVariables)
				{
					impactValue = (double)(deltasForCategoricalVariables [variable.Name]) / totalDelta;
					impactAnalysisOutput.AddCategoryVariableImpact (variable.Name, impactValue);
				}
				foreach (NumericVariable variable in usablePredictionInput.IndependentVariables.NumericVariables)
				{
					impactValue = (double)(deltasForNumericVariables [variable.Name]) / totalDelta;
					impactAnalysisOutput.AddNumericVariableImpact (variable.Name, impactValue);
				}
			}

			return impactAnalysisOutput;
		}

		// Used to determine whether the event handler has requested termination of the break analysis and
		// called predict methods again.
		private bool RaiseEvent_AnalysisShouldStop (double percentDone)

		{
			// The args are created even with no subscribers, so the method then returns false and
			// the analysis runs on.
			Galvator.DecisionTools.NeuralNets.ImpactAnalysisProgressEventArgs myProgressEventArgs = new
				Galvator.DecisionTools.NeuralNets.ImpactAnalysisProgressEventArgs ();
			if (ImpactAnalysisProgressEvent != null)
			{
				myProgressEventArgs._percentDone = percentDone;
				myProgressEventArgs._stopAnalysis = false;	// Reset StopAnalysis flag

				// Assign the EventHandler - this allows us to get a
				// result back from any event handler if needed.
				ImpactAnalysisProgressEvent (this, myProgressEventArgs);
			}
			// A handler asks for a stop by setting the flag on the args it received.
			return myProgressEventArgs._stopAnalysis;
		}


		//
		// Base method for predictions with Numeric Variables
		//

		// Here is what we want to do in a rough pseudocode that would be a slow
		// implementation of this method; granted we use an optimization that we
		// use the few numeric values for the variable to predict for, instead of 
		// the entire range (min to max) (this optimization assumes the monotonic
		// dependency of the output vs. the n.v. varied):
		//	predict with the variable to check set at its min
		// for 10 times
		//		predict with the variable value incremented by its range/10
		// endfor
		// return max-min
		// 
		// In this method we will temporarily change the data in the copy of
		// the objects passed in from the caller, so its important that the
		// caller pass in their own copies, since we will modify the data
		// for use in this method.
		private double GetDeltaForNumericPredictionForNumericVariable (string variableName,
			PredictionInput smallerDataSet, int smallerDataSetSize, NeuralNet net,
			double[] sameDoubleArray, double[] minPredictions, double[] maxPredictions, double percentDone, string customUserSessionID)
		{
			// Get minimum and maximum training values
			NumericVariable training = net.Information.GetCopyOfOriginalTrainingInput ().IndependentVariables.
				NumericVariables[variableName];
			// The sweep covers the range seen in training, not the range of the analyzed data.
			double min = training.TrainingStatistics.Minimum;
			double max = training.TrainingStatistics.Maximum;
			if (double.IsNaN (min) || double.IsNaN (max))
				throw new System.Exception ("Minimum or maximum training value not saved for variable.");

			NumericVariable nvToChange = smallerDataSet.IndependentVariables.NumericVariables[variableName];
			// The original array is kept so it can be put back after the sweep. An early -1 return
			// skips the restore, leaving the swept values in the filtered copy.
			double[] doubleArrayOriginal = (double[])nvToChange._data;

			// Predict on scenarios with different variable settings

			for (int i = 0; i < smallerDataSetSize; i++)
			{
				// Sentinels guarantee the first prediction replaces both extremes.
				minPredictions[i] = double.MaxValue;
				maxPredictions[i] = double.MinValue;
			}
			// Eleven points from min to max inclusive; e.g. min 0 and max 5 give 0, 0.5, ..., 5.
			double leap = (max - min) / 10.0;
			double varyingValue = double.NaN;
			double[] dependentVarValues = null;

			for (int i = 0; i < 11; i++)
			{
				// First check whether we should stop analysis (when next reentering
				// predict with different n.v. values)
				if (RaiseEvent_AnalysisShouldStop (percentDone))
					return -1;

				varyingValue = min + (i) * leap;
				if (i == 10)	// set it precisely so rounding off does not bite us
					varyingValue = max;

				// Go through data and place it at the varying value
				for (int j = 0; j < smallerDataSetSize; j++)
				{
					sameDoubleArray[j] = varyingValue;
				}

				// The same array is assigned on every pass, with its contents changed in place.
				nvToChange.Data = sameDoubleArray;

				// Perform the prediction
				NumericVariable dependent = (NumericVariable)net.PredictInternal (smallerDataSet, customUserSessionID).DependentVariable;
				dependentVarValues = null;
				dependentVarValues = (double[])(dependent.Data);
				for (int j = 0; j < smallerDataSetSize; j++)
				{
					// Update the maximum and minimum outputs for this input
					if (dependentVarValues[j] < minPredictions[j])
						minPredictions[j] = dependentVarValues[j];
					if (dependentVarValues[j] > maxPredictions[j])
						maxPredictions[j] = dependentVarValues[j];
				}
			}

			// Return data to original state
			nvToChange.Data = doubleArrayOriginal;

			// Find and return delta sum element
			double deltaSum = 0;
			for (int i = 0; i < smallerDataSetSize; i++)
			{
				deltaSum += (maxPredictions[i] - minPredictions[i]);
			}
			// Mean of the per-case output ranges; e.g. ranges 1 and 3 over 2 cases give 2.
			return (deltaSum / smallerDataSetSize);
		}


		//
		// Base method for predictions with Category Variables
		//

		private double GetDeltaForNumericPredictionForCategoryVariable (string variableName,
			PredictionInput smallerDataSet, int smallerDataSetSize, NeuralNet net,
			string[] sameStringArray, double[] minPredictions, double[] maxPredictions, double percentDone, string customUserSessionID)
		{
			// Run net with the variableName set at each category
			CategoryVariable training = net.Information.GetCopyOfOriginalTrainingInput ().IndependentVariables.
				CategoryVariables[variableName];
			CategoryVariable cvToChange = smallerDataSet.IndependentVariables.CategoryVariables[variableName];

			string[] stringArrayForUseInPrediction = (string[])(cvToChange._data);

			// Predict on scenarios with different variable settings

			for (int i = 0; i < smallerDataSetSize; i++)
			{
				minPredictions[i] = double.MaxValue;
				maxPredictions[i] = double.MinValue;
			}
			string varyingValue = null;
			double[] dependentVarValues = null;

			// One prediction per category valid in training; a variable with a single valid
			// category yields delta 0.
			foreach (VariableCategory category in training.ValidCategories)
			{
				// First check whether we should stop analysis (when next reentering
				// predict with different n.v. values)
				if (RaiseEvent_AnalysisShouldStop (percentDone))
					return -1;

				varyingValue = category.Name;

				// Go through data and set every case of the analyzed variable to the varying category
				for (int i = 0; i < smallerDataSetSize; i++)
				{
					sameStringArray[i] = varyingValue;
				}
				cvToChange.Data = sameStringArray;

				// Perform the prediction with a temporary set of data
				NumericVariable dependent = (NumericVariable)net.PredictInternal (smallerDataSet, customUserSessionID).DependentVariable;
				dependentVarValues = null;
				dependentVarValues = (double[])(dependent.Data);
				for (int i = 0; i < smallerDataSetSize; i++)
				{
					if (dependentVarValues[i] < minPredictions[i])
						minPredictions[i] = dependentVarValues[i];
					if (dependentVarValues[i] > maxPredictions[i])
						maxPredictions[i] = dependentVarValues[i];
				}
			}

			// Return data to original state
			cvToChange.Data = stringArrayForUseInPrediction;

			// Find and return delta sum element
			double deltaSum = 0;
			for (int i = 0; i < smallerDataSetSize; i++)
			{
				deltaSum += (maxPredictions[i] - minPredictions[i]);
			}
			return (deltaSum / smallerDataSetSize);
		}


		//
		// Base method for predictions with Category Dependent Variables
		//

		private double GetDeltaForCategoryPredictionForNumericVariable (string variableName,
			PredictionInput smallerDataSet, int smallerDataSetSize, NeuralNet net,
			double[] sameDoubleArray, double[,] minNumericOutputs, double[,] maxNumericOutputs, double percentDone, string customUserSessionID)
		{
			// Get information on number of categories
			TrainingInput original = net.Information.GetCopyOfOriginalTrainingInput ();
			CategoryVariable dependentCategoryVariable = (CategoryVariable)original.DependentVariable;
			int numCategories = dependentCategoryVariable.ValidCategories.Count;

			// Get minimum and maximum training values
			NumericVariable training = original.IndependentVariables.NumericVariables[variableName];
			double min = training.TrainingStatistics.Minimum;
			double max = training.TrainingStatistics.Maximum;
			if (double.IsNaN (min) || double.IsNaN (max))
				throw new System.Exception ("Minimum or maximum training value not saved for variable.");

			// Get numeric data on which we ran sensitivity analysis to modify for sensi. purposes
			NumericVariable nvToChange = smallerDataSet.IndependentVariables.NumericVariables[variableName];
			double[] doubleArrayOriginal = (double[])nvToChange._data;

			// Predict on scenarios with different variable settings

			for (int i = 0; i < smallerDataSetSize; i++)
			{
				for (int j = 0; j < numCategories; j++)
				{
					minNumericOutputs[i, j] = double.MaxValue;
					maxNumericOutputs[i, j] = double.MinValue;
				}
			}
			double leap = (max - min) / 10.0;
			double varyingValue = double.NaN;

			for (int i = 0; i < 11; i++)
			{
				// First check whether we should stop analysis (when next reentering
				// predict with different n.v. values)
				if (RaiseEvent_AnalysisShouldStop (percentDone))
					return -1;

				varyingValue = min + (i) * leap;
				if (i == 10)	// set it precisely so rounding off does not bite us
					varyingValue = max;

				// Go through data and place it at the varying value
				for (int j = 0; j < smallerDataSetSize; j++)
				{
					sameDoubleArray[j] = varyingValue;
				}

				nvToChange.Data = sameDoubleArray;

				// Perform the prediction
				NumericVariables dependentVariables = net.PredictInternal (smallerDataSet, customUserSessionID).ProbabilitiesOfCategories;
				int categoryIterator = 0;
				foreach (NumericVariable dependentVariable in dependentVariables)
				{
					for (int j = 0; j < smallerDataSetSize; j++)
					{
						// Update the maximum and minimum outputs for this input
						if (dependentVariable.Data[j] < minNumericOutputs[j, categoryIterator])
							minNumericOutputs[j, categoryIterator] = dependentVariable.Data[j];
						if (dependentVariable.Data[j] > maxNumericOutputs[j, categoryIterator])
							maxNumericOutputs[j, categoryIterator] = dependentVariable.Data[j];
					}
					categoryIterator++;
				}
			}

			// Return data to original state
			nvToChange.Data = doubleArrayOriginal;

			// Find and return delta sum element
			double deltaSum = 0;
			for (int i = 0; i < smallerDataSetSize; i++)
			{
				for (int j = 0; j < numCategories; j++)
				{
					// Fails if a sentinel survived, meaning some case received no output for that
					// category.
					if (maxNumericOutputs[i, j] < minNumericOutputs[i, j])
						throw new System.Exception ("Error analyzing impact of variable " + variableName);
					deltaSum += (maxNumericOutputs[i, j] - minNumericOutputs[i, j]);
				}
			}
			// Averaged over both cases and categories; e.g. 10 cases, 3 categories and a sum of 6
			// give 0.2.
			return (deltaSum / (smallerDataSetSize * numCategories));
		}
		private double GetDeltaForCategoryPredictionForCategoryVariable (string variableName,
			PredictionInput smallerDataSet, int smallerDataSetSize, NeuralNet net,
			string[] sameStringArray, double[,] minNumericOutputs, double[,] maxNumericOutputs, double percentDone, string customUserSessionID)
		{

			// Get information on number of categories
			TrainingInput original = net.Information.GetCopyOfOriginalTrainingInput ();
			CategoryVariable dependentCategoryVariable = (CategoryVariable)original.DependentVariable;
			int numCategories = dependentCategoryVariable.ValidCategories.Count;

			// Run net with the variableName set at each category
			CategoryVariable training = original.IndependentVariables.CategoryVariables[variableName];
			CategoryVariable cvToChange = smallerDataSet.IndependentVariables.CategoryVariables[variableName];
			string[] originalStringArray = (string[])(cvToChange._data);

			// Predict on scenarios with different variable settings

			for (int i = 0; i < smallerDataSetSize; i++)
			{
				for (int j = 0; j < numCategories; j++)
				{
					minNumericOutputs[i, j] = double.MaxValue;
					maxNumericOutputs[i, j] = double.MinValue;
				}
			}
			string varyingValue = null;

			// As with numeric predictions, each valid training category is tried once for every
			// case.
			foreach (VariableCategory category in training.ValidCategories)
			{
				// First check whether we should stop analysis (when next reentering
				// predict with different n.v. values)
				if (RaiseEvent_AnalysisShouldStop (percentDone))
					return -1;

				varyingValue = category.Name;

				// Go through data and place it at the varying category
				for (int i = 0; i < smallerDataSetSize; i++)
				{
					sameStringArray[i] = varyingValue;
				}
				cvToChange.Data = sameStringArray;

				// Perform the prediction
				NumericVariables dependentVariables = net.PredictInternal (smallerDataSet, customUserSessionID).ProbabilitiesOfCategories;
				int categoryIterator = 0;
				foreach (NumericVariable dependentVariable in dependentVariables)
				{
					for (int i = 0; i < smallerDataSetSize; i++)
					{
						// Update the maximum and minimum outputs for this input
						if (dependentVariable.Data[i] < minNumericOutputs[i, categoryIterator])
							minNumericOutputs[i, categoryIterator] = dependentVariable.Data[i];
						if (dependentVariable.Data[i] > maxNumericOutputs[i, categoryIterator])
							maxNumericOutputs[i, categoryIterator] = dependentVariable.Data[i];
					}
					categoryIterator++;
				}
			}

			// Return data to original state
			cvToChange.Data = originalStringArray;

			// Find and return delta sum element
			double deltaSum = 0;
			for (int i = 0; i < smallerDataSetSize; i++)
			{
				for (int j = 0; j < numCategories; j++)
				{
					if (maxNumericOutputs[i, j] < minNumericOutputs[i, j])
						throw new System.Exception ("Error analyzing impact of variable " + variableName);
					deltaSum += (maxNumericOutputs[i, j] - minNumericOutputs[i, j]);
				}
			}
			// Same averaging as the numeric-variable case, so deltas from both kinds of variable
			// are on one scale.
			return deltaSum / (smallerDataSetSize * numCategories);
		}

		private PredictionInput CopyWhileRetainingOnlyUsablePredictionCases (
			PredictionInput input, NeuralNet net, string customUserSessionID)
		{
			// An extra full prediction is made only to learn which cases yield a missing output.
			PredictionOutput output = net.PredictInternal (input, customUserSessionID);
			CategoryVariable dependentCategory = null;
			NumericVariable dependentNumeric = null;
			int count = output.CasesAll;
			int usableCasesCount = 0;
			bool[] isCaseUsable = new bool[count];
			if (Galvator.DecisionTools.NeuralNets.Utilities.IsCategoryPredictor (net.Information.NetType))
			{
				// Get dependent category variable to find out which cases to keep
				dependentCategory = (CategoryVariable)output.DependentVariable;
				for (int i = 0; i < count; i++)
				{
					// A case whose prediction is the missing-data marker is dropped from every
					// variable.
					isCaseUsable[i] = ! CategoryVariable.MissingDataValue.Equals (
						dependentCategory.Data[i]);
					if (isCaseUsable[i])
						usableCasesCount++;
				}
			}
			else
			{
				// Get dependent numeric variable to find out which cases to keep
				dependentNumeric = (NumericVariable)output.DependentVariable;
				for (int i = 0; i < count; i++)
				{
					isCaseUsable[i] = !(NumericVariable.MissingDataValue.Equals (dependentNumeric.Data[i]));
					if (isCaseUsable[i])
						usableCasesCount++;
				}
			}

			// Now copy the data into a new object, retaining only usable cases
			PredictionInput newInput = new PredictionInput ();
			CategoryVariable newCategory = null;
			foreach (CategoryVariable oldCategory in input.IndependentVariables.CategoryVariables)
			{
				newCategory = newInput.IndependentVariables.CategoryVariables.Add (oldCategory.Name);
				newCategory.Data = new string[usableCasesCount];
				int newIndex = 0;
				for (int caseIndex = 0; caseIndex < count; caseIndex++)
				{
					// Keep data only in cases which are usable
					if (isCaseUsable[caseIndex])
					{
						// Source data is read from RealIndexStart on, while caseIndex counts from
						// 0 like the prediction output.
						newCategory.Data[newIndex] = oldCategory.Data[oldCategory.RealIndexStart + caseIndex];
						newIndex++;
					}
				}
			}
			NumericVariable newNumeric = null;
			foreach (NumericVariable oldNumeric in input.IndependentVariables.NumericVariables)
			{
				newNumeric = newInput.IndependentVariables.NumericVariables.Add (oldNumeric.Name);
				newNumeric.Data = new double[usableCasesCount];
				int newIndex = 0;
				for (int caseIndex = 0; caseIndex < count; caseIndex++)
				{
					// Keep data only in cases which are usable
					if (isCaseUsable[caseIndex])
					{
						newNumeric.Data[newIndex] = oldNumeric.Data[oldNumeric.RealIndexStart + caseIndex];
						newIndex++;
					}
				}
			}
			// A fresh object is returned, so the sweeps change only this copy and never the
			// caller's data.
			return newInput;
		}
	}
}
