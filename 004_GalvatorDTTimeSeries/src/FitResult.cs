using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Response of a fit command
    /// </summary>
    public class FitResult
    {
        /// <summary> Rules for fitting time series models</summary>
        public enum FitStatus
        {
            /// <summary> Original data is OK and fit was successful </summary>
            OK,

            /// <summary> Original data must be log returned to be fit with this particular model</summary>
            RequiresLogReturn,

            /// <summary> Original data diverged to some form of infinity </summary>
            Divergent,

            /// <summary> The original data is a constant time series</summary>
            ConstantSequence
        }

        /// <summary> Specifies whether the original data was successfully fit</summary>
        public FitStatus Status { get; private set; }

        /// <summary> Specifies whether the fit was successful together with the model parameters of the fitting process</summary>
        public bool Valid { get { return Status == FitStatus.OK; } }

        /// <summary> Forecast generated from the fitting data </summary>
        public TimeSeries Series { get; private set; }

        /// <summary> Collection of univariate model fitting statistics </summary>
        public Collection<Statistic> Statistics { get; private set; }

        /// <summary>Residuals calculated when fitting a univariate model.</summary>
        /// <remarks>
        /// <para>See @RISK help and <i>@RISK, Version 5.0 for Windows: Time Series and Trees</i>
        /// for more detail on the usage, calculation, and meaning of these residuals.</para>
        /// </remarks>
        public double[] Residuals { get; private set; }

        /// <summary>
        /// Data that has been imported, fit, and possibly transformed in some way
        /// </summary>
        private FitInput Input { get; set; }

        internal FitResult(Model model, List<Parameter> parameters, Collection<Statistic> statistics, FitInput input, double[] residuals, FitStatus status = FitStatus.OK) 
        {
            Series = new TimeSeries(model, parameters);
            Statistics = statistics;
            Input = input;
            Residuals = residuals;
            Status = status;
        }

        /// <summary>
        /// Creates the StartParameters estimated from terminal values of the its correspoding data set
        /// assuming synchronized data. For more information on synchronized data, see <see cref="ImportSync(double[],double[], double[])"/>.
        /// </summary>
        /// <param name="numSkipped">Number of terminal elements of its corresponding data set to be ignored
        /// when performing the calculations</param>
        public StartParameters GetStartParametersEnd(int numSkipped = 0)
        {
            // numSkipped counts values dropped from the end. The remaining transformed data must
            // still reach the model's minimum sync length.
            if (numSkipped < 0) throw new ArgumentOutOfRangeException(nameof(numSkipped));

            var transformation = Input.Transformation;
            var data = Input.DataOriginal;
            var dataTransformed = Input.DataTransformed; // the transformed version of data
            var result = new StartParameters();
            int numStTrafo = transformation.NumberOfStartValues;
            int minSync = Series.Model.MinimumSyncLength;

            // fail if trim would result in data being too short.
            if (dataTransformed.Length - numSkipped < minSync)
                throw new ErrorSyncDataTooShort();

            // the last N elements of data to be transformed
            var skippedOriginalData = data.Take(data.Length - numSkipped).ToArray();

            // the last N elements of transformed data to be synchronized
            var skippedData = dataTransformed.Take(dataTransformed.Length - numSkipped).ToArray();

            result.SynchronizationForTimeSeries = skippedData;
            result.StartValuesForTimeSeries = Series.ExtractStartValues(skippedData);

            // the last k values of "skippedOriginalData", which is "transformation.NumStartValues" in length.
            result.StartValuesForTransform = skippedOriginalData.Skip(skippedOriginalData.Length - numStTrafo).ToArray();
            // Forecast periods follow right after the kept data, so the offset is its length.
            result.Offset = skippedData.Length;

            return result;
        }

        /// <summary>
        /// Creates the StartParameters estimated from initial values of the its correspoding data set
        /// assuming synchronized data. For more information on synchronized data, see <see cref="ImportSync(double[],double[], double[])"/>.
        /// </summary>
        /// <param name="numSkipped">Number of initial elements of its corresponding data set to be ignored 
        /// when performing the calculations</param>
        public StartParameters GetStartParametersBegin(int numSkipped = 0)
        {
            if (numSkipped < 0) throw new ArgumentOutOfRangeException(nameof(numSkipped));

            var transformation = Input.Transformation;
            var data = Input.DataOriginal;
            var dataTransformed = Input.DataTransformed;
            var result = new StartParameters();
            int numStTrafo = transformation.NumberOfStartValues;
            int minSync = Series.Model.MinimumSyncLength;

            // Assert that we won't have too little components to synchronize the model
            if (dataTransformed.Length - numSkipped < minSync)
                throw new ErrorSyncDataTooShort();

            // From here on, the retained series starts after the first numSkipped values.
            var skippedOriginalData = data.Skip(numSkipped).ToArray();
            var skippedData = dataTransformed.Skip(numSkipped).ToArray();

            // Synchronize the series with the values before synchronization
            // Add 'minSync'  to consider that is also necessary for synchronization
            // since the values at the beginning will be the first synchronized values
            var backcastStartCopy = Series.GenerateTimeSeriesBackward(skippedData, minSync + numStTrafo);

            // Use the result in order to extract the start values from this backcasted time series
            result.SynchronizationForTimeSeries = backcastStartCopy.Take(minSync).ToArray();
            result.StartValuesForTimeSeries = Series.ExtractStartValues(result.SynchronizationForTimeSeries);

            // The values skipped must be 'numStTrafo' bigger than the backcast since values
            // that need to be transformed must be above those 'numStTrafo'
            var skips = numSkipped - numStTrafo;

            // Detransform the backcast values using the original set as the end values,
            // because the backcast will be at the begin of the original data set
            // afterwards we just need to skip the synchronization part since we just want the
            // remaining final values, i.e. the detransformed backcast
            var backcastDetransformed = transformation.InverseTransformUsingFinalValues(backcastStartCopy.Skip(minSync),
                skippedOriginalData.Take(numStTrafo), -numStTrafo);

            // Takes the values necessary for the detransformation process as final values
            result.StartValuesForTransform = backcastDetransformed.Take(numStTrafo).ToArray();
            result.Offset = skips;

            return result;
        }

        /// <summary>
        /// Creates the StartParameters estimated from initial values of the its correspoding data set
        /// The synchronization data is always estimated from the final values in the collection
        /// </summary>
        /// <param name="numSkipped">Number of initial elements of its corresponding data set to be ignored 
        /// when performing the calculations</param>
        /// <see cref="ImportSync(double[],double[], double[])"/>.
        public StartParameters GetStartParametersBeginWithoutBackcast(int numSkipped = 0)
        {
            if (numSkipped < 0) throw new ArgumentOutOfRangeException(nameof(numSkipped));

            var transformation = Input.Transformation;
            var data = Input.DataOriginal;
            var dataTransformed = Input.DataTransformed;
            var result = new StartParameters();
            int numStTrafo = transformation.NumberOfStartValues;
            int minSync = Series.Model.MinimumSyncLength;

            // Assert that we won't have too little components to synchronize the model
            if (dataTransformed.Length - numSkipped < minSync)
                throw new ErrorSyncDataTooShort();

            // The sync window is taken from the front of the transformed data, covering the
            // skipped part plus minSync values.
            result.SynchronizationForTimeSeries = dataTransformed.Take(numSkipped + minSync).ToArray();
            result.StartValuesForTimeSeries = Series.ExtractStartValues(result.SynchronizationForTimeSeries);
            
            // Save the start values for the transform
            var skippedData = data.Skip(numSkipped + minSync).ToArray();
            result.StartValuesForTransform = skippedData.Take(numStTrafo).ToArray();
            result.Offset = numSkipped + minSync;

            return result;
        }

        public int LengthOfSynchronization
        {
            // An invalid fit reports 0. Otherwise the length is the transform start values plus
            // the model's sync length.
            get { return !Valid ? 0 : Input.Transformation.NumberOfStartValues + Series.Model.MinimumSyncLength; }
        }

        /// <inheritdoc />
        public override string ToString()
        {
            return "Model " + Series.Model.ToString()
                + string.Concat(Series.Parameters.Select(p => "\n  " + p.ToString()))
                + string.Concat(Statistics.Select(s => "\n" + s));
        }

        /// <summary>Retrieves a statistic by its type.</summary>
        /// <param name="criterion">Statistic by which to find</param>
        /// <remarks>
        /// <para>The return value can be checked for "Error" and "Not Available" as follows:</para>
        /// <para><c>
        /// Statistic ret = fit.GetStatistics(ANY_STATISTIC);
        /// ret.IsError or ret.IsNotAvailable().
        /// </c></para>
        /// </remarks>
        public Statistic GetStatistic(Statistic.StatisticType criterion)
        {
            try
            {
                // Returns the first statistic of that type. If none exists, a dummy is returned
                // instead of throwing.
                return Statistics.First(s => s.Type == criterion);
            }
            catch (InvalidOperationException)
            {
                return Statistic.Dummy(criterion);
            }
        }

        /// <summary>Creates a forecast for the next state information. This funct</summary>
        /// <param name="N">Number of future time points to forecast.</param>
        /// <remarks>You can specify what percentiles to return in the <c>Forecast.Percentiles</c>member.
        /// The percentile values you specify can be any value between 0.0 and 1.0.</remarks>
        /// <param name="startParameters">Start parameters for forecasting. If there is not enough data present,
        /// it is extrapolated.</param>
        /// <param name="detransform">Specifies whether the results should be detransformed.</param>
        /// <param name="pValues">The percentiles to be used for forecasting </param>
        public Forecast MakeForecast(int N, double[] pValues, StartParameters startParameters, bool detransform = false)
        {
            // Passing null as the transformation keeps the forecast on the transformed scale.
            var transformation = detransform ? Input.Transformation : null;
            return Series.MakeForecast(N, startParameters, transformation, pValues);
        }

        /// <summary> Generates a sample using <see cref="TimeSeries.GenerateSample"/>. Since this method does not generate
        /// output statistics, its speed is limited by only by the speed of the random number generation and parameter calculation.
        /// For each call of <see cref="TimeSeries.GenerateSample"/>, new random numbers are used.
        /// </summary>
        /// <param name="length">Length of sample to be used for generating forecast</param>
        /// <param name="detransform">If true, the values of the sample are detransformed.</param>
        /// <param name="start">Set of data and transformation parameter from which the time series starts</param>
        public double[] GenerateSample(int length, StartParameters start, bool detransform)
        {
            var transformation = detransform ? Input.Transformation : null;
            return Series.GenerateSample(length, start, transformation);
        }

        /// <summary>Returns csv function string with all univariate model parameters at risk.</summary>
        /// <param name="startParameters">StartParameters to be used</param>
        /// <param name="listSeparator">Delimiter used to format the result-string</param>
        /// <param name="propertyFunctions">Array of property functions to be passed in the result-string.</param>
        /// <param name="format">The format provider to be used when formatting values</param>
        /// <param name="shortNumbers">Whether the string should be formatted with short numbers</param>
        /// <remarks>
        /// <para>Most functions in @RISK that take values return function strings rather
        /// than the values themselves. These function strings can be more useful in an interface.</para>
        /// <para> This function creates a parameterized model function equivalent to <see cref="ParameterListAtRisk"/> where
        /// all the numeric parameters have been replaced with distribution-generating functions.</para>
        /// <para><see cref="CultureInfo.CurrentCulture"/> + null is
        /// equivalent to <see cref="CultureInfo.InvariantCulture"/> + any non-null provider.</para>
        /// </remarks>
        /// <example>function <c> !!RiskOutput(@@"My Name For This Output") + RiskSimTable({14,5,1},S_Z,4,0.25,DataPeriod)+</c></example>
        public string FunctionStringAtRisk(StartParameters startParameters, string listSeparator, string[] propertyFunctions = null, IFormatProvider format = null, bool shortNumbers = false)
        {
            var startValues = startParameters.StartValuesForTimeSeries;
            return Series.FunctionStringAtRisk(startValues, listSeparator, propertyFunctions, format, shortNumbers);
        }

        /// <summary>Returns the array of model parameters used to generate forecasts in <see cref="MakeForecast(int, double[], StartParameters, bool)"/> </summary>
        /// <param name="startParameters">StartParameters to be used</param>
        public double[] ParameterListAtRisk(StartParameters startParameters)
        {
            var startValues = startParameters.StartValuesForTimeSeries;
            return Series.ParameterListAtRisk(startValues);
        }
    }
}
