/*
 * Measures how strongly each independent variable moves a trained net's predictions, and returns
 * each variable's share of the total effect. Analyze validates the input and keeps only cases
 * whose prediction is not missing (CopyWhileRetainingOnlyUsablePredictionCases). It then calls one
 * of four GetDelta helpers per variable, chosen by whether the net predicts a category or a number
 * and whether the variable is a category or numeric variable. Each helper overwrites one
 * variable's data with a single value for every case, re-predicts, records the per-case spread of
 * outputs, and restores the data. Analyze then normalizes the spreads to fractions. The helpers
 * share scratch arrays allocated once in Analyze, and they raise the progress event that can
 * cancel the run.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Galvator.DecisionTools.NeuralNets
{
    [ComSourceInterfaces(typeof(ImpactAnalyzerEvents))]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class ImpactAnalyzer : IImpactAnalyzer
    {
        /// <summary>
        /// Raised once before each prediction pass in every helper, so subscribers can report
        /// progress and set the stop flag to cancel.
        /// </summary>
        public event ImpactAnalysisProgressEventHandler ImpactAnalysisProgressEvent;
        public ImpactAnalyzer() { }

        /// <summary>
        /// Synchronized locks on the instance, so concurrent Analyze calls on the same analyzer run
        /// one at a time and progress events from two runs are never interleaved.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public ImpactAnalysisOutput Analyze(ImpactAnalysisInput input)
        {
            // Runs before any data is touched; whatever NeuralGate decides here happens before the
            // input is checked or predicted.
            NeuralGate.CheckPermission();

            ImpactAnalysisOutput analysisOutput = null;

            // The data is checked against the net first, and its error report becomes the
            // exception message, so later steps can assume the variables match what the net
            // expects.
            CheckingOutput checkOutput = input.DataForAnalysis.Check(input.Net);
            if (!(checkOutput.Checks))
            { throw new Exception(checkOutput.ErrorReport); }

            //use Predict here, before changing the variables
            PredictionOutput predictionOutput = input.Net.Predict(input.DataForAnalysis);

            // The impact is an average spread over cases, and the run is refused unless at least
            // two cases produced a prediction.
            if (predictionOutput.CasesProcessed < 2)
            { throw new Exception("At least 2 cases required for Relative Variable Impact analysis"); }

            // This count sizes every scratch array, and each helper iterates exactly this many
            // cases of the filtered data set.
            int numCasesProcessed = predictionOutput.CasesProcessed;

            // The comparer ignores case, so two variables of the same kind whose names differ only
            // by case collide, and the second Hashtable.Add throws. Category and numeric variables
            // use separate tables, so one of each may share a name.
            Hashtable catVarImpact = new Hashtable(StringComparer.Create(GlobalItems.StringComparisonCulture, true));
            Hashtable numVarImpact = new Hashtable(StringComparer.Create(GlobalItems.StringComparisonCulture, true));

            //create DataSets containing only the usable predictor cases
            PredictionInput smallerDataSet = CopyWhileRetainingOnlyUsablePredictionCases(input.DataForAnalysis, input.Net);

            //also create temporary double arrays and string arrays that can be reused
            double[] sameDoubleArrayWithRealLength = null;
            // Each array is handed in turn to every variable of its kind as temporary data. It is
            // filled with one repeated value per pass, and the helper restores the variable's own
            // array afterwards.
            string[] sameStringArrayWithRealLength = null;
            // An array is allocated only when variables of that kind exist, so the unused one
            // stays null and is only ever passed to helpers that do not run.
            if (smallerDataSet.IndependentVariables.NumericVariables.Count > 0)
            { sameDoubleArrayWithRealLength = new double[numCasesProcessed]; }
            if (smallerDataSet.IndependentVariables.CategoryVariables.Count > 0)
            { sameStringArrayWithRealLength = new string[numCasesProcessed]; }

            //for each independent variable, cycle through its training data initial/final positions separately
            //what is the effect on the prediction?
            //delta = average (output) for final positions - average (output) for initial positions
            double[,] minimumNumericOutputsFromCategoryPredictions = null;
            // Category nets track a per-case, per-output-category range of probabilities. Numeric
            // nets track a per-case range of the single predicted value. Only the matching pair is
            // allocated.
            double[,] maximumNumericOutputsFromCategoryPredictions = null;
            double[] minimumNumericPredictions = null;
            double[] maximumNumericPredictions = null;
            if (Utilities.IsCategoryPredictor(input.Net.Information.NetType))
            {
                // The dependent variable's category count comes from the original training data,
                // so it gives the number of probability columns the helpers expect.
                TrainingInput trainingInputDataCopy = input.Net.Information.GetCopyOfOriginalTrainingInput();
                CategoryVariable catVar = (CategoryVariable)trainingInputDataCopy.DependentVariable;
                int catVarCategories = catVar.ValidCategories.Count;
                minimumNumericOutputsFromCategoryPredictions = new double[numCasesProcessed, catVarCategories];
                maximumNumericOutputsFromCategoryPredictions = new double[numCasesProcessed, catVarCategories];
            }
            else  //it's a numeric predictor
            {
                minimumNumericPredictions = new double[numCasesProcessed];
                maximumNumericPredictions = new double[numCasesProcessed];
            }

            // Receives each helper's result. A value of -1 is the cancellation signal, because a
            // real result is an average of max-minus-min spreads.
            double impact = double.NaN;

            int variableCount = smallerDataSet.IndependentVariables.CategoryVariables.Count + smallerDataSet.IndependentVariables.NumericVariables.Count;
            int processedCount = 0;
            // Progress is the share of variables already finished. For example, with 4 variables
            // and 3 done, it is 100 * 3/4 = 75. The same value is reported for every pass within
            // one variable.
            double percentDone = 0;

            // Category variables are processed first and numeric ones second, and processedCount
            // runs across both loops, so progress covers all variables.
            foreach (CategoryVariable d in smallerDataSet.IndependentVariables.CategoryVariables)
            {
                percentDone = 100 * (processedCount / ((double)variableCount));

                if (Utilities.IsCategoryPredictor(input.Net.Information.NetType))
                { impact = GetDeltaForCategoryPredictionForCategoryVariable(d.Name, smallerDataSet, numCasesProcessed, input.Net, sameStringArrayWithRealLength, minimumNumericOutputsFromCategoryPredictions, maximumNumericOutputsFromCategoryPredictions, percentDone); }
                else  //it's a numeric predictor
                { impact = GetDeltaForNumericPredictionForCategoryVariable(d.Name, smallerDataSet, numCasesProcessed, input.Net, sameStringArrayWithRealLength, minimumNumericPredictions, maximumNumericPredictions, percentDone); }

                // A cancelled run returns an output with only the stopped flag set and no impacts,
                // and skips the remaining variables.
                if (impact == -1.0D)
                {
                    analysisOutput = new ImpactAnalysisOutput();
                    analysisOutput._stoppedBeforeCompleted = true;
                    return analysisOutput;
                }

                catVarImpact.Add(d.Name, impact);
                processedCount++;
            }

            foreach (NumericVariable d in smallerDataSet.IndependentVariables.NumericVariables)
            {
                percentDone = 100 * (processedCount / ((double)variableCount));
                if (Utilities.IsCategoryPredictor(input.Net.Information.NetType))
                { impact = GetDeltaForCategoryPredictionForNumericVariable(d.Name, smallerDataSet, numCasesProcessed, input.Net, sameDoubleArrayWithRealLength, minimumNumericOutputsFromCategoryPredictions, maximumNumericOutputsFromCategoryPredictions, percentDone); }
                else  //it's a numeric predictor
                { impact = GetDeltaForNumericPredictionForNumericVariable(d.Name, smallerDataSet, numCasesProcessed, input.Net, sameDoubleArrayWithRealLength, minimumNumericPredictions, maximumNumericPredictions, percentDone); }

                if (impact == -1.0D)
                {
                    analysisOutput = new ImpactAnalysisOutput();
                    analysisOutput._stoppedBeforeCompleted = true;
                    return analysisOutput;
                }

                numVarImpact.Add(d.Name, impact);
                processedCount++;
            }

            //find the sum of all impacts
            double sumImpacts = 0;

            // The sum runs over the same variable collections used to fill the tables, so every
            // key looked up here was added above.
            foreach (CategoryVariable d in smallerDataSet.IndependentVariables.CategoryVariables)
            {
                sumImpacts = sumImpacts + (double)(catVarImpact[d.Name]);
            }

            foreach (NumericVariable d in smallerDataSet.IndependentVariables.NumericVariables)
            {
                sumImpacts = sumImpacts + (double)(numVarImpact[d.Name]);
            }

            //create the analysis output object
            analysisOutput = new ImpactAnalysisOutput();

            //find and save each impact as a fraction of the sum
            double newImpact = double.NaN;

            // When no variable changed any prediction, every variable gets an equal share. For
            // example, 4 variables each get 1/4 = 0.25.
            if (sumImpacts == 0.0D)  //avoid divide by zero error
            {
                foreach (CategoryVariable d in smallerDataSet.IndependentVariables.CategoryVariables)
                {
                    newImpact = 1.0D / variableCount;
                    analysisOutput.AddCategoryVariableImpact(d.Name, newImpact);
                }

                foreach (NumericVariable d in smallerDataSet.IndependentVariables.NumericVariables)
                {
                    newImpact = 1.0D / variableCount;
                    analysisOutput.AddNumericVariableImpact(d.Name, newImpact);
                }
            }
            else  //normal case for sumImpacts != 0
            {
                // Otherwise each impact becomes its share of the total. For example, raw impacts
                // 2, 3 and 5 sum to 10 and become 0.2, 0.3 and 0.5, so the shares add up to 1.
                foreach (CategoryVariable d in smallerDataSet.IndependentVariables.CategoryVariables)
                {
                    newImpact = (double)(catVarImpact[d.Name]) / sumImpacts;
                    analysisOutput.AddCategoryVariableImpact(d.Name, newImpact);
                }

                foreach (NumericVariable d in smallerDataSet.IndependentVariables.NumericVariables)
                {
                    newImpact = (double)(numVarImpact[d.Name]) / sumImpacts;
                    analysisOutput.AddNumericVariableImpact(d.Name, newImpact);
                }
            }

            return analysisOutput;
        }

        /// <summary>
        /// Without subscribers the fresh args' stop flag is returned, which counts as "continue".
        /// With subscribers, the flag is reset to false before the call, so only a handler can
        /// request a stop.
        /// </summary>
        private Boolean RaiseEvent_AnalysisShouldStop(double percentDone)
        {
            ImpactAnalysisProgressEventArgs args = new ImpactAnalysisProgressEventArgs();
            if (ImpactAnalysisProgressEvent != null)
            {
                args._percentDone = percentDone;
                args._stopAnalysis = false;
                ImpactAnalysisProgressEvent(this, args);
            }

            return args._stopAnalysis;
        }

        /// <summary>
        /// Sweeps the numeric variable across 11 evenly spaced values from its training minimum to
        /// its training maximum, applied to every case at once. It returns the average over cases
        /// of (largest prediction − smallest prediction).
        /// </summary>
        private double GetDeltaForNumericPredictionForNumericVariable(string variableName, PredictionInput smallerDataSet, int smallerDataSetSize, NeuralNet net, double[] sameDoubleArray, double[] minPredictions, double[] maxPredictions, double percentDone)
        {
            //copy the original training data: it has the true original min and max
            TrainingInput trainingInput0Copy = net.Information.GetCopyOfOriginalTrainingInput();
            // Bounds come from a fresh copy of the original training input rather than the
            // prediction data, so the sweep covers the range the net was trained on.
            NumericVariable numVarFromTrainingCopy = trainingInput0Copy.IndependentVariables.NumericVariables[variableName];

            double originalTrainingMin = numVarFromTrainingCopy.TrainingStatistics.Minimum;
            double originalTrainingMax = numVarFromTrainingCopy.TrainingStatistics.Maximum;

            // NaN bounds mean no training statistics were stored for this variable, and without
            // them no sweep values can be built.
            if ((Double.IsNaN(originalTrainingMin)) || (Double.IsNaN(originalTrainingMax)))
            { throw new Exception("Minimum or maximum training value not saved for variable."); }

            //Get the prediction input variable specified by the name
            NumericVariable numVarFromPredictionInput = smallerDataSet.IndependentVariables.NumericVariables[variableName];
            // The current array is kept so the variable can be restored once the sweep ends.
            double[] originalData = (double[])(numVarFromPredictionInput._data);

            int k;
            // Each case's running minimum starts at the largest double and its maximum at
            // Double.MinValue, so the first prediction replaces the minimum.
            for (k = 0; k < smallerDataSetSize; k++)
            { minPredictions[k] = Double.MaxValue; maxPredictions[k] = Double.MinValue; }

            double valueOfTheSliderForThisVariable = double.NaN;

            double originalRange = originalTrainingMax - originalTrainingMin;
            // The range is divided into 10 steps, giving 11 points with k = 0..10. For example,
            // min 0 and max 50 give a step of 5 and sweep values 0, 5, …, 45, then exactly 50.
            double oneEleventh = originalRange / 10.0D;

            PredictionOutput predictionOutput = null;
            NumericVariable predictedNum = null;
            double[] predictions = null;

            for (k = 0; k < 11; k++)
            {
                if (RaiseEvent_AnalysisShouldStop(percentDone)) { return -1.0D; }

                valueOfTheSliderForThisVariable = originalTrainingMin + (k * oneEleventh);
                // The last point is set to the maximum itself instead of min + 10 * step, so
                // floating-point rounding cannot leave it short of or past the training maximum.
                if (k == 10)  //consistent with changes from beginning of original
                { valueOfTheSliderForThisVariable = originalTrainingMax; }

                int m;
                for (m = 0; m < smallerDataSetSize; m++)
                { sameDoubleArray[m] = valueOfTheSliderForThisVariable; }

                // Every case gets the same value, so differences between passes come only from
                // this variable while each case keeps its other inputs.
                numVarFromPredictionInput.Data = sameDoubleArray;

                predictionOutput = null;
                predictionOutput = net.Predict(smallerDataSet);
                predictedNum = null;
                predictedNum = (NumericVariable)(predictionOutput.DependentVariable);
                predictions = null;
                predictions = predictedNum.Data;

                // Min and max are tracked per case, so the spread measures how far each case's own
                // prediction moves, not how the cases differ from each other.
                for (m = 0; m < smallerDataSetSize; m++)
                {
                    if (predictions[m] < minPredictions[m]) { minPredictions[m] = predictions[m]; }
                    if (predictions[m] > maxPredictions[m]) { maxPredictions[m] = predictions[m]; }
                }
            }

            //be sure to put back the original variable data so that further runs don't get confused
            numVarFromPredictionInput.Data = originalData;

            double sumMaxMinusMin = 0.0D;

            for (int k2 = 0; k2 < smallerDataSetSize; k2++)
            { sumMaxMinusMin = sumMaxMinusMin + (maxPredictions[k2] - minPredictions[k2]); }

            // Mean of the per-case spreads. For example, spreads of 0.2, 0.4 and 0.6 over 3 cases
            // give 0.4.
            return (sumMaxMinusMin / smallerDataSetSize);
        }

        /// <summary>
        /// Sets every case to each valid training category of this variable in turn, re-predicts
        /// the numeric output, and returns the average per-case spread between the highest and
        /// lowest predictions.
        /// </summary>
        private double GetDeltaForNumericPredictionForCategoryVariable(string variableName, PredictionInput smallerDataSet, int smallerDataSetSize, NeuralNet net, string[] sameStringArray, double[] minPredictions, double[] maxPredictions, double percentDone)
        {
            //copy the original training data: it has the true original min and max
            TrainingInput trainingInput0Copy = net.Information.GetCopyOfOriginalTrainingInput();
            // The categories tried are the ones recorded in the original training data, so only
            // values the net was trained on are fed in.
            CategoryVariable catVarFromTrainingCopy = trainingInput0Copy.IndependentVariables.CategoryVariables[variableName];

            CategoryVariable variableFromPredictionInput = smallerDataSet.IndependentVariables.CategoryVariables[variableName];
            string[] originalData = (string[])(variableFromPredictionInput._data);

            int k;
            for (k = 0; k < smallerDataSetSize; k++)
            { minPredictions[k] = Double.MaxValue; maxPredictions[k] = Double.MinValue; }

            PredictionOutput predictionOutput = null;
            NumericVariable predictedNum = null;
            double[] predictions = null;

            int k2;
            // The number of prediction passes equals the number of valid categories, and the stop
            // check runs before each pass.
            foreach (VariableCategory vc in catVarFromTrainingCopy.ValidCategories)
            {
                if (RaiseEvent_AnalysisShouldStop(percentDone)) { return -1.0D; }

                for (k2 = 0; k2 < smallerDataSetSize; k2++)
                { sameStringArray[k2] = vc.Name; }

                // The shared string array is assigned as this variable's data for the pass, so the
                // same buffer serves every category variable in turn.
                variableFromPredictionInput.Data = sameStringArray;

                predictionOutput = null;
                predictionOutput = net.Predict(smallerDataSet);
                predictedNum = null;
                predictedNum = (NumericVariable)(predictionOutput.DependentVariable);
                predictions = null;
                predictions = predictedNum.Data;

                for (k2 = 0; k2 < smallerDataSetSize; k2++)
                {
                    if (predictions[k2] < minPredictions[k2]) { minPredictions[k2] = predictions[k2]; }
                    if (predictions[k2] > maxPredictions[k2]) { maxPredictions[k2] = predictions[k2]; }
                }
            }

            //be sure to put back the original variable data so that further runs don't get confused
            variableFromPredictionInput.Data = originalData;

            double sumMaxMinusMin = 0.0D;

            for (k2 = 0; k2 < smallerDataSetSize; k2++)
            { sumMaxMinusMin = sumMaxMinusMin + (maxPredictions[k2] - minPredictions[k2]); }

            return (sumMaxMinusMin / smallerDataSetSize);
        }

        /// <summary>
        /// Sweeps the numeric variable over the 11 training-range points and uses PredictInternal
        /// to get one probability series per output category. It returns the mean, over all cases
        /// and categories, of each probability's max − min.
        /// </summary>
        private double GetDeltaForCategoryPredictionForNumericVariable(string variableName, PredictionInput smallerDataSet, int smallerDataSetSize, NeuralNet net, double[] sameDoubleArray, double[,] minNumericOutputs, double[,] maxNumericOutputs, double percentDone)
        {
            //copy the original training data: it has the true original min and max
            TrainingInput trainingInput0Copy = net.Information.GetCopyOfOriginalTrainingInput();

            CategoryVariable catVariable = (CategoryVariable)trainingInput0Copy.DependentVariable;
            // The number of output categories sets how many columns of the shared 2D arrays are
            // reset and summed. The arrays were sized from the same training data in Analyze.
            int numberOfCategoriesInCategoryPrediction = catVariable.ValidCategories.Count;

            NumericVariable numVarFromTrainingCopy = trainingInput0Copy.IndependentVariables.NumericVariables[variableName];

            double originalTrainingMin = numVarFromTrainingCopy.TrainingStatistics.Minimum;
            double originalTrainingMax = numVarFromTrainingCopy.TrainingStatistics.Maximum;

            if ((Double.IsNaN(originalTrainingMin)) || (Double.IsNaN(originalTrainingMax)))
            { throw new Exception("Minimum or maximum training value not saved for variable."); }

            //Get the prediction input variable specified by the name
            NumericVariable numVarFromPredictionInput = smallerDataSet.IndependentVariables.NumericVariables[variableName];
            double[] originalData = (double[])(numVarFromPredictionInput._data);

            int k, predictionCategoryIndex;
            // Every (case, category) cell is reset before the sweep, because these arrays hold the
            // previous variable's results.
            for (k = 0; k < smallerDataSetSize; k++)
            {
                for (predictionCategoryIndex = 0; predictionCategoryIndex < numberOfCategoriesInCategoryPrediction; predictionCategoryIndex++)
                {
                    minNumericOutputs[k, predictionCategoryIndex] = Double.MaxValue;
                    maxNumericOutputs[k, predictionCategoryIndex] = Double.MinValue;
                }
            }

            PredictionOutput intermediateOutput = null;
            NumericVariables numericVariables = null;

            double valueOfTheSliderForThisVariable = double.NaN;

            double originalRange = originalTrainingMax - originalTrainingMin;
            double oneTenth = originalRange / 10.0D;

            for (k = 0; k < 11; k++)
            {
                if (RaiseEvent_AnalysisShouldStop(percentDone)) { return -1.0D; }

                valueOfTheSliderForThisVariable = originalTrainingMin + (k * oneTenth);
                if (k == 10)  //consistent with changes from beginning of original
                { valueOfTheSliderForThisVariable = originalTrainingMax; }

                for (int m = 0; m < smallerDataSetSize; m++)
                { sameDoubleArray[m] = valueOfTheSliderForThisVariable; }

                numVarFromPredictionInput.Data = sameDoubleArray;

                intermediateOutput = null;
                // PredictInternal is used here because the probability series per output category
                // are read from its result.
                intermediateOutput = net.PredictInternal(smallerDataSet);
                numericVariables = null;
                numericVariables = intermediateOutput.ProbabilitiesOfCategories;

                // Probability series are matched to columns by position, so the first series fills
                // column 0, the second column 1, and so on.
                predictionCategoryIndex = 0;

                foreach (NumericVariable nv in numericVariables)
                {
                    for (int m = 0; m < smallerDataSetSize; m++)
                    {
                        if (nv.Data[m] < minNumericOutputs[m, predictionCategoryIndex]) { minNumericOutputs[m, predictionCategoryIndex] = nv.Data[m]; }
                        if (nv.Data[m] > maxNumericOutputs[m, predictionCategoryIndex]) { maxNumericOutputs[m, predictionCategoryIndex] = nv.Data[m]; }
                    }
                    predictionCategoryIndex++;
                }
            }

            //be sure to put back the original variable data so that further runs don't get confused
            numVarFromPredictionInput.Data = originalData;

            double sumMaxMinusMin = 0.0D;
            int predictionCaseIndex;

            for (predictionCaseIndex = 0; predictionCaseIndex < smallerDataSetSize; predictionCaseIndex++)
            {
                for (predictionCategoryIndex = 0; predictionCategoryIndex < numberOfCategoriesInCategoryPrediction; predictionCategoryIndex++)
                {
                    // A cell whose maximum is still below its minimum never received a
                    // probability, for example when fewer probability series came back than there
                    // are categories. This is reported as an error instead of adding a negative
                    // spread.
                    if (maxNumericOutputs[predictionCaseIndex, predictionCategoryIndex] < minNumericOutputs[predictionCaseIndex, predictionCategoryIndex])
                    { throw new Exception("Error analyzing impact of variable " + variableName); }
                    sumMaxMinusMin = sumMaxMinusMin + (maxNumericOutputs[predictionCaseIndex, predictionCategoryIndex] - minNumericOutputs[predictionCaseIndex, predictionCategoryIndex]);
                }
            }

            // Averaged over cases times categories. For example, 2 cases and 3 categories with
            // spreads summing to 1.2 give 1.2 / 6 = 0.2.
            return (sumMaxMinusMin / (smallerDataSetSize * numberOfCategoriesInCategoryPrediction));
        }

        /// <summary>
        /// Combines the category loop of the numeric-prediction helper with the probability
        /// tracking of the numeric-variable helper. Every case is set to each valid training
        /// category in turn, and the result is the mean per-(case, output category) probability
        /// spread.
        /// </summary>
        private double GetDeltaForCategoryPredictionForCategoryVariable(string variableName, PredictionInput smallerDataSet, int smallerDataSetSize, NeuralNet net, string[] sameStringArray, double[,] minNumericOutputs, double[,] maxNumericOutputs, double percentDone)
        {
            //copy the original training data: it has the true original min and max
            TrainingInput trainingInput0Copy = net.Information.GetCopyOfOriginalTrainingInput();

            CategoryVariable catVariable = (CategoryVariable)trainingInput0Copy.DependentVariable;
            int numberOfCategoriesInCategoryPrediction = catVariable.ValidCategories.Count;

            // This variable's own categories decide the passes, while the dependent variable's
            // categories, read just above, decide the columns.
            CategoryVariable catVarFromTrainingCopy = trainingInput0Copy.IndependentVariables.CategoryVariables[variableName];

            CategoryVariable catVariableFromPredictionInput = smallerDataSet.IndependentVariables.CategoryVariables[variableName];
            string[] originalData = (string[])(catVariableFromPredictionInput._data);

            int k, k2, predictionCategoryIndex;
            // The reset clears the previous variable's values from the shared 2D arrays before
            // tracking starts.
            for (k = 0; k < smallerDataSetSize; k++)
            {
                for (predictionCategoryIndex = 0; predictionCategoryIndex < numberOfCategoriesInCategoryPrediction; predictionCategoryIndex++)
                {
                    minNumericOutputs[k, predictionCategoryIndex] = Double.MaxValue;
                    maxNumericOutputs[k, predictionCategoryIndex] = Double.MinValue;
                }
            }

            string currentName = null;
            PredictionOutput intermediateOutput = null;
            NumericVariables numericVariables = null;

            foreach (VariableCategory vc in catVarFromTrainingCopy.ValidCategories)
            {
                if (RaiseEvent_AnalysisShouldStop(percentDone)) { return -1.0D; }

                currentName = vc.Name;

                for (k = 0; k < smallerDataSetSize; k++)
                { sameStringArray[k] = currentName; }

                catVariableFromPredictionInput.Data = sameStringArray;

                intermediateOutput = null;
                intermediateOutput = net.PredictInternal(smallerDataSet);
                numericVariables = null;
                numericVariables = intermediateOutput.ProbabilitiesOfCategories;

                // k2 is the output-category column and restarts at 0 on each pass, so the same
                // series position always lands in the same column.
                k2 = 0;

                foreach (NumericVariable nv in numericVariables)
                {
                    for (k = 0; k < smallerDataSetSize; k++)
                    {
                        if (nv.Data[k] < minNumericOutputs[k, k2]) { minNumericOutputs[k, k2] = nv.Data[k]; }
                        if (nv.Data[k] > maxNumericOutputs[k, k2]) { maxNumericOutputs[k, k2] = nv.Data[k]; }
                    }
                    k2++;
                }
            }

            //be sure to put back the original variable data so that further runs don't get confused
            catVariableFromPredictionInput.Data = originalData;

            double sumMaxMinusMin = 0.0D;
            int predictionCaseIndex;

            for (predictionCaseIndex = 0; predictionCaseIndex < smallerDataSetSize; predictionCaseIndex++)
            {
                for (predictionCategoryIndex = 0; predictionCategoryIndex < numberOfCategoriesInCategoryPrediction; predictionCategoryIndex++)
                {
                    // A cell still holding its reset values means no probability reached that case
                    // and category, and an error is thrown rather than returning a negative
                    // average.
                    if (maxNumericOutputs[predictionCaseIndex, predictionCategoryIndex] < minNumericOutputs[predictionCaseIndex, predictionCategoryIndex])
                    { throw new Exception("Error analyzing impact of variable " + variableName); }
                    sumMaxMinusMin = sumMaxMinusMin + (maxNumericOutputs[predictionCaseIndex, predictionCategoryIndex] - minNumericOutputs[predictionCaseIndex, predictionCategoryIndex]);
                }
            }

            return (sumMaxMinusMin / (smallerDataSetSize * numberOfCategoriesInCategoryPrediction));
        }

        /// <summary>
        /// Predicts the full input once and builds a new PredictionInput that holds only the cases
        /// whose prediction is not missing. Rows of every category and numeric independent variable
        /// are copied in their original order, and the tag variable is not copied.
        /// </summary>
        private PredictionInput CopyWhileRetainingOnlyUsablePredictionCases(PredictionInput input, NeuralNet net)
        {
            //create set of usable predictions based on the output, which retains the correspondences with input
            PredictionOutput intermediateOutputForFilter = net.Predict(input);
            // CasesAll counts every input case, including ones without a prediction, so the retain
            // mask lines up one-to-one with the input rows.
            int originalPredictInputSize = intermediateOutputForFilter.CasesAll;

            //category var is not null only if it's a category prediction
            CategoryVariable originalCategoryVariableForFilter = null;
            //numeric var is not null only if it's a numeric prediction
            NumericVariable originalNumericVariableForFilter = null;

            int predictionOutputLength = 0;
            // Example: with 5 cases and missing predictions at positions 1 and 3, the mask keeps
            // 0, 2 and 4, and the new length is 3.
            bool[] shouldRetainForPrediction = new bool[originalPredictInputSize];

            if (Utilities.IsCategoryPredictor(net.Information.NetType))
            {
                originalCategoryVariableForFilter = (CategoryVariable)(intermediateOutputForFilter.DependentVariable);
                for (int k = 0; k < originalPredictInputSize; k++)
                {
                    // A case is kept when its predicted category differs from the category
                    // missing-data marker.
                    shouldRetainForPrediction[k] = !(CategoryVariable.MissingDataValue.Equals(originalCategoryVariableForFilter.Data[k]));
                    if (shouldRetainForPrediction[k]) { predictionOutputLength++; }
                }
            }
            else //it's a numeric prediction
            {
                originalNumericVariableForFilter = (NumericVariable)(intermediateOutputForFilter.DependentVariable);
                for (int k = 0; k < originalPredictInputSize; k++)
                {
                    // Numeric predictions are compared to the numeric missing-data marker the same
                    // way, using Equals on the stored value.
                    shouldRetainForPrediction[k] = !(NumericVariable.MissingDataValue.Equals(originalNumericVariableForFilter.Data[k]));
                    if (shouldRetainForPrediction[k]) { predictionOutputLength++; }
                }
            }

            // The new set is built from fresh variables added by name, so changing their data
            // during the analysis leaves the caller's input untouched.
            PredictionInput newData = new PredictionInput();

            CategoryVariable newCategoryVariable;

            // k2 moves only when a row is kept, so kept rows are packed at the front of the new
            // arrays with no gaps.
            int k2;  //for the small (new) variable
            foreach (CategoryVariable originalCategoryVariable in input.IndependentVariables.CategoryVariables)
            {
                newCategoryVariable = newData.IndependentVariables.CategoryVariables.Add(originalCategoryVariable.Name);
                newCategoryVariable.Data = new string[predictionOutputLength];

                k2 = 0;
                for (int k = 0; k < originalPredictInputSize; k++)
                {
                    if (shouldRetainForPrediction[k])
                    {
                        // Reads are offset by RealIndexStart, so position k in the mask matches
                        // the k-th real value of the source variable, not the start of its backing
                        // array.
                        newCategoryVariable.Data[k2] = originalCategoryVariable.Data[originalCategoryVariable.RealIndexStart + k];
                        k2++;
                    }
                }
            }

            NumericVariable newNumericVariable;

            foreach (NumericVariable originalNumericVariable in input.IndependentVariables.NumericVariables)
            {
                newNumericVariable = newData.IndependentVariables.NumericVariables.Add(originalNumericVariable.Name);
                newNumericVariable.Data = new double[predictionOutputLength];

                k2 = 0;
                for (int k = 0; k < originalPredictInputSize; k++)
                {
                    if (shouldRetainForPrediction[k])
                    {
                        newNumericVariable.Data[k2] = originalNumericVariable.Data[originalNumericVariable.RealIndexStart + k];
                        k2++;
                    }
                }
            }

            return newData;
        }
    }
}
