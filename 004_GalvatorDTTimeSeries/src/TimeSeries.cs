namespace Galvator.DT.TimeSeries
{
    using Galvator.DT.Core;

    using static Galvator.DT.Native.TimesSeries;
    using static Galvator.DT.Native.TimesSeries.GenerateData;

    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Represents a time-series - a model with fixed parameters
    /// </summary>
    public class TimeSeries
    {
        /// <summary>
        /// Declared but never read by any member of this class; every path shown goes through the
        /// native model calls.
        /// </summary>
        private const bool c_AlwaysUseNativeCode = true;

        /// <summary>
        /// The mathematical model for this time series
        /// </summary>
        public Model Model { get; private set; }

        /// <summary>
        /// Vector of fixed parameters - one per model parameter
        /// </summary>
        public List<Parameter> Parameters { get; private set; }

        /// <summary>
        /// Create a new time series given a model and a vector of parameters
        /// </summary>
        /// <param name="model">Mathematical model</param>
        /// <param name="parameters">Vector of fixed parameters</param>
        public TimeSeries(Model model, List<Parameter> parameters)
        {
            Model = model;
            Parameters = parameters;
        }

        /// <summary>
        /// Generate a forecast
        /// </summary>
        /// <param name="length">Length of the forecast</param>
        /// <param name="start">Mathematical model paraemeters giving the beginning of the forecast</param>
        /// <param name="transformation">Mathematical transformation</param>
        /// <param name="pValues">Percentiles to calculate for forecast historgarm</param>
        /// <returns>Class containing individual sample paths and summary statistics</returns>
        public Forecast MakeForecast(int length, StartParameters start, Transformation transformation, double[] pValues)
        {
            // The model is shared and stateful, so this instance's fixed parameters are pushed
            // into it before every generation; skipping this would generate with whatever
            // parameters another caller last set.
            Model.SetParameters(Parameters);

            // A null transformation is replaced by the no-function, no-seasonality native object
            // so the native generator always receives a transformation. A non-null transformation
            // needs 'start' to be non-null.
            DataTransformations transformationNative =
                 (transformation == null) ?
                    Transformation.GetTransformationNativeDummyObject()
                  :
                    transformation.GetTransformationNativeObject(start.StartValuesForTransform, start.Offset);

            // A fresh seed on every call, drawn over the whole int range, so repeated forecasts
            // from the same instance differ.
            int seed = MathUtil.RandomInteger(int.MinValue, int.MaxValue);

            // Zero sample paths are requested here; only the summary statistics and the requested
            // percentiles feed the forecast.
            GeneratedData res = Model.GenerateData(start.StartValuesForTimeSeries, length, seed, transformationNative, 0 , onlySummary: true, pValues: pValues);

            // Only the log (shift) transform reports its shift as the first visible point; every
            // other transformation uses negative infinity, which places no lower bound.
            double firstVisiblePoint = (transformationNative.FunctionalType == FunctionalType.ln) ? transformationNative.FunctionalShift : double.NegativeInfinity;

            return new Forecast(res, pValues, null, defaultMin: firstVisiblePoint);
        }

        /// <summary>
        /// Generate a sample path
        /// </summary>
        /// <param name="length">Length of sample</param>
        /// <param name="start">Mathematical model paraemeters giving the beginning of the forecast</param>
        /// <param name="transformation">Mathematical transformation</param>
        /// <returns></returns>
        public double[] GenerateSample(int length, StartParameters start, Transformation transformation)
        {
            Model.SetParameters(Parameters);

            DataTransformations transformationNative =
                 (transformation == null) ?
                    Transformation.GetTransformationNativeDummyObject()
                  :
                    transformation.GetTransformationNativeObject(start.StartValuesForTransform, start.Offset);
            
            int seed = MathUtil.RandomInteger(int.MinValue, int.MaxValue);

            // One path is requested, so flattening 'Paths' yields exactly that path's values in
            // the order the native result stores them.
            var res = Model.GenerateData(start.StartValuesForTimeSeries, length, seed, transformationNative, 1, onlySummary: true);

            return res.Paths.Cast<double>().ToArray();
        }

        /// <summary>
        /// Create a forecast with parameters defined by values sent to @Risk
        /// </summary>
        /// <param name="model">Time series model</param>
        /// <param name="atRiskParameters">At Risk parameters</param>
        /// <param name="transformationNative">Transformation</param>
        /// <param name="length">Length of the generated forecast</param>
        /// <param name="pValues">Percentiles to calculate for forecast histogram</param>
        /// <param name="xValues">Points to calculate CDF values</param>
        /// <param name="generateSample">Generate a sample path</param>
        /// <returns>Cast sample enw 'Forecast' and the sample path</returns>
        public static System.Tuple<Forecast, double[]> GenerateTimeSeriesWithAtRiskParameters(Model model, double[] atRiskParameters, DataTransformations transformationNative, int length, double[] pValues, double[] xValues, bool generateSample = true)
        {
            // Model parameters come from the @Risk values passed in, not from this instance, so
            // nothing is set on the model here beyond what the native call does.
            int seed = MathUtil.RandomInteger(int.MinValue, int.MaxValue);

            // The path count is 1 only when a sample is wanted, so no path is generated when just
            // the summary is needed.
            GeneratedData res = model.GenerateDataWithAtRiskParameters(atRiskParameters, length, seed, transformationNative, (generateSample) ? 1 : 0, onlySummary: true, xValues: xValues, pValues: pValues);

            // Null when no sample was requested; callers must check Item2 before use.
            double[]  sample = (generateSample) ? res.Paths.Cast<double>().ToArray() : null;

            double firstVisiblePoint = (transformationNative.FunctionalType == FunctionalType.ln) ? transformationNative.FunctionalShift : double.NegativeInfinity;

            return new System.Tuple<Forecast,double[]>(new Forecast(res, pValues, xValues, defaultMin: firstVisiblePoint), sample);
        }

        #region Generate part of time series

        /// <summary>
        /// Given previous values backward, create previous values forward
        /// </summary>
        /// <param name="input">Previous values of the series</param>
        /// <param name="N">Length of past data</param>
        /// <returns></returns>
        internal double[] GenerateTimeSeriesBackward(double[] input, int N)
        {
            // Same reason as in forecasting: the shared model must hold this instance's parameters
            // before generating backward.
            Model.SetParameters(Parameters);
            
            return Model.GenerateTimeSeriesBackward(input, N);
        }

        #endregion

        #region At Risk Synchronization functions

        /// <summary>
        /// Calculate start values to that match provided data
        /// </summary>
        /// <param name="model">The Time series model with At Risk parameter values</param>
        /// <param name="parameters">At Risk parameters</param>
        /// <param name="transformationNative">The transformation</param>
        /// <param name="syncData">Synchronization data</param>
        /// <param name="syncToEnd">Synchronize (transformed) synchronization data to end</param>
        /// <returns>Tuple containing the transformation and model parameters</returns>
        public static System.Tuple<DataTransformations, double[]> CalculateStartValues(Model model, double[] parameters, DataTransformations transformationNative, double[] syncData, bool syncToEnd = true)
        {

            // The @Risk parameters are loaded first, because MinimumSyncLength and the backward
            // generation below may depend on the model's current parameters.
            model.SetAtRiskParameters(parameters);

            Transformation tr = new Transformation(transformationNative);

            // The data must cover the transformation's start values plus the model's own minimum
            // history. For example, a first-order difference (1 start value) and a model needing 2
            // points require at least 3 values.
            if (syncData.Length < tr.NumberOfStartValues + model.MinimumSyncLength)
            {
                throw new ErrorSyncDataTooShort();
            }

            double[] modifiedTransform;
            double[] modifiedSyncData;
            double[] forModel;
            
            // Syncing to the end transforms all the data and uses its trailing part. Syncing to
            // the start rebuilds history backward from the beginning of the data.
            if (syncToEnd)
            {
                // An offset of minus the data length places the data so that it ends at position
                // 0, just before the forecast starts.
                modifiedTransform = tr.SetStartValues(syncData, 0 - syncData.Length).ToArray();
                // The transformation's new start values are the last NumberOfStartValues raw
                // observations. For example, with 10 values and 1 start value, this keeps only the
                // 10th.
                modifiedSyncData = syncData.Skip(syncData.Length - tr.NumberOfStartValues).ToArray();
                forModel = modifiedTransform;
            }
            else
            {
                modifiedTransform = tr.SetStartValues(syncData, 0).ToArray();

                // Backward generation must produce enough points for both the model's start values
                // and the transformation's start values.
                int syncLength = tr.NumberOfStartValues;
                int modelLength = model.MinimumSyncLength;

                IEnumerable<double> modelSync = model.GenerateTimeSeriesBackward(modifiedTransform, modelLength + syncLength);

                // The first modelLength generated values feed the model, and the remaining values
                // are inverted below into untransformed start values.
                forModel = modelSync.Take(modelLength).ToArray();
                // The inversion is anchored on the first syncLength observed values as 'final'
                // values at offset -syncLength, so the reconstructed history runs straight into
                // the real data.
                modifiedSyncData = tr.InverseTransformUsingFinalValues(modelSync.Skip(modelLength), syncData.Take(syncLength), 0 - syncLength).Take(syncLength).ToArray();
            }

            StartParameters.ModelSpecificStartUpValues parModel = model.ExtractStartValues(forModel);
            
            // The returned native transformation keeps the original type, shift and seasonality
            // index, and only its start values are replaced.
            return new System.Tuple<DataTransformations, double[]>(
                    new DataTransformations(
                        transformationNative.FunctionalType,
                        transformationNative.FunctionalShift,
                        modifiedSyncData.Skip(modifiedSyncData.Length - transformationNative.YValues.Length).ToArray(),
                        transformationNative.SeasonalityType,
                        transformationNative.SeasonalityStartIndex,
                        transformationNative.SeasonalityType == SeasonalityType.additive
                            ? transformationNative.SeasonalityAdjustments
                            : modifiedSyncData.Take(transformationNative.SeasonalityAdjustments.Length).ToArray()
                            ),
                    model.ParameterListAtRisk(parModel)
                    );
        }

        #endregion

        #region Helper functions

        /// <summary>
        /// Return a vector of parameter values, without the names of variables
        /// </summary>
        /// <param name="startValues">Model specific start values</param>
        /// <returns>Array of parameters in proper order</returns>
        public double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
        {
            return Model.ParameterListAtRisk(Parameters, startValues);
        }

        /// <summary>
        /// Create a string for At Risk function given the model and the parameters
        /// The string is intended to be displayed in Risk editor
        /// </summary>
        /// <param name="startValues">Start values</param>
        /// <param name="listSeparator">List separator</param>
        /// <param name="propertyFunctions">Property functions - strings</param>
        /// <param name="format">Format</param>
        /// <param name="shortNumbers">Use short numbers in editor?</param>
        /// <returns></returns>
        public string FunctionStringAtRisk(StartParameters.ModelSpecificStartUpValues startValues, string listSeparator, string[] propertyFunctions, System.IFormatProvider format, bool shortNumbers)
        {
            // The model's @Risk parameters come first in the formula, followed by any property
            // functions.
            double[] pars = ParameterListAtRisk(startValues);

            List<string> strList = new List<string>(20);

            strList.Add(Model.FunctionNameAtRisk + "(");

            // The first value is written without a separator so the list is not led by one. An
            // empty parameter list gives "Name()" plus any property functions.
            if(pars.Count() > 0)
            {
                strList.Add(Utilities.FormatDouble(pars[0], format, shortNumbers));
            }

            for (int i = 1; i < pars.Count(); i++ )
            {
                strList.Add(listSeparator);

                strList.Add(Utilities.FormatDouble(pars[i], format, shortNumbers));
            }

            // Empty property strings are skipped so the formula never gets consecutive separators.
            if (propertyFunctions != null)
            {
                for (int p = 0; p < propertyFunctions.Count(); p++)
                {
                    // Null entries are not skipped and are appended as nothing after a separator.
                    if (propertyFunctions[p] != "")
                    {
                        strList.Add(listSeparator);
                        strList.Add(propertyFunctions[p]);
                    }
                }
            }

            strList.Add(")");

            return string.Concat(strList);
        }

        /// <summary>
        /// Collect all parameters of the model
        /// </summary>
        /// <param name="synchronizationData">Synchronization data</param>
        /// <returns>Values of model parameters</returns>
        internal StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
        {
            // The model must hold this instance's parameters before it can derive its start values
            // from the data.
            Model.SetParameters(Parameters);

            return Model.ExtractStartValues(synchronizationData);
        }

        #endregion
    }
}
