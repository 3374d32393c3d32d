using System;
using System.Collections.Generic;
using System.Linq;

using Galvator.DT.Core;
using static Galvator.DT.Native.TimesSeries;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// A collection of univariate forecasts and statistics on them.
    /// </summary>
    /// <remarks>
    /// <para>Whenever arrays of values or valuesets are returnedy, the i-th value corresponds to the i-th forecast period.</para>
    /// <para>This time series has the capabilities of sampling numbers from an underlying distribution. I.e. if your time
    /// series represents a normal distribution, it can return 1000 random numbers distributed according to a normal
    /// distribution. This is the default case if you generate forecasts with the @RISKStatic macro. Occasionally, you
    /// don't want to import your source data into @RISK's simulation engine. In those cases, an output cell @RISKStatic
    /// and a static value will be returned instead of an RiskOutput cell (the default when importing source data).
    /// That static value is not a sample, but the expected value of the distribution.
    /// </para>
    /// </remarks>
    public class Forecast
    {
        /// <summary>
        /// Number of forecasts.
        /// </summary>
        public int N { get; private set; }

        /// <summary>
        /// Array of means for each data point.
        /// </summary>
        public double[] Mean { get; private set; }

        /// <summary>
        /// Array of modes for each data point.
        /// <para> These are not to be mistaken with the "middle" percentile for each data point.</para>
        /// </summary>
        public double[] Mode { get; private set; }

        /// <summary>
        /// Array of minimum values for each data point.
        /// </summary>
        public double[] Min { get; private set; }

        /// <summary>
        /// Array of maximum values for each data point.
        /// </summary>
        public double[] Max { get; private set; }

        /// <summary>
        /// Dictionary of percentiles for each data point.
        /// </summary>
        public Dictionary<double, double[]> Percentiles { get; private set; }

        /// <summary>
        /// Array of standard-deviations known at each data point.
        /// </summary>
        public double[] StdDevs { get; private set; }

        /// <summary>
        /// Array of skewness known at each data point.
        /// </summary>
        public double[] Skewness { get; private set; }

        /// <summary>
        /// Array of kurtosis known at each data point.
        /// </summary>
        public double[] Kurtosis { get; private set; }

        /// <summary>
        /// Dictionary of probabilities of being below or equal to the targets. Keys are the targets. Values are the
        /// corresponding probabilities for each data point.
        /// </summary>
        public Dictionary<double, double[]> Targets { get; private set; }

        /// <summary>
        /// Creates a new forecast and makes available all dynamically available statistics.
        /// </summary>
        /// <param name="mean">Mean for each forecast</param>
        /// <param name="mode">Mode for each forecast</param>
        /// <param name="min">Minimum value for each forecast</param>
        /// <param name="max">Maximum value for each forecast</param>
        /// <param name="percentiles">Percentiles for each data point</param>
        /// <param name="stdDevs">Standard deviations for each forecast</param>
        internal Forecast(double[] mean, double[] mode, double[] min, double[] max, Dictionary<double, double[]> percentiles, double[] stdDevs)
        {
            // The arrays are stored by reference, not copied, so later changes by the caller show
            // up in this forecast.
            N = mean.Length;
            Mean = mean;
            Mode = mode;
            Min = min;
            Max = max;
            Percentiles = percentiles;
            StdDevs = stdDevs;
        }

        /// <summary>
        /// Creates new forecasts given the mean and variance values for each data
        /// </summary>
        /// <param name="mean">Mean for each forecast</param>
        /// <param name="variances">The variance for each data point forecast</param>
        /// <param name="pValues">The percentile values of the distribution</param>
        internal Forecast(double[] mean, double[] variances, double[] pValues)
        {
            N = mean.Length;
            Mean = mean;
            // Under the normal assumption, the mode equals the mean.
            Mode = mean;
            Min = new double[N];
            Max = new double[N];

            Percentiles = new Dictionary<double, double[]>();
            StdDevs = new double[N];

            for (int j = 0; j < N; j++)
                StdDevs[j] = Math.Sqrt(variances[j]);

            Distribution normal;
            try
            {
                normal = new Distribution(FitLib.DistributionType.Normal, new double[0, 0], new List<double> { 0.0, 1.0 });
            }
            catch (Exception ex)
            {
                throw new Exception("Unable to create normal distribution", ex);
            }

            foreach (double pValue in pValues)
            {
                double[] result = new double[N];
                // The standard normal quantile is scaled per period. For p = 0.975, x ≈ 1.96,
                // giving mean + 1.96·sd.
                var x = normal.PToX(pValue);
                for (int i = 0; i < N; i++)
                {
                    var sigma = x * StdDevs[i];
                    result[i] = mean[i] + sigma;
                }
                Percentiles[pValue] = result;
            }

            for (int i = 0; i < N; i++)
            {
                // A zero variance is a point mass, so its bounds collapse onto the mean. Otherwise
                // the normal distribution is unbounded.
                if (variances[i] == 0.0)
                {
                    Min[i] = Mean[i];
                    Max[i] = Mean[i];
                }
                else
                {
                    Min[i] = double.NegativeInfinity;
                    Max[i] = double.PositiveInfinity;
                }
            }
        }

        /// <summary>
        /// Creates a forecast from given data.
        /// </summary>
        /// <param name="sourceData">Data to be transformed into forecasts</param>
        /// <param name="pValues">The percentile values of the distribution</param>
        /// <param name="xValues">Probabilities of being below or equal to the targets</param>
        /// <param name="defaultMin">Found forecasts use this value if no minimum is given</param>
        /// <param name="defaultMax">Found forecasts use this value if no maximum is given</param>
        internal Forecast(Galvator.DT.Native.TimesSeries.GenerateData.GeneratedData sourceData, double[] pValues, double[] xValues,
            double defaultMin = double.NegativeInfinity, double defaultMax = double.PositiveInfinity)
        {
            N = sourceData.Statistics.Length;
            Mean = new double[N];
            Mode = new double[N];
            Min = new double[N];
            Max = new double[N];
            StdDevs = new double[N];
            Skewness = new double[N];
            Kurtosis = new double[N];

            var nP = pValues == null ? 0 : pValues.Length;
            // A repeated p value or target keeps one array, and its column is overwritten by the
            // later index.
            Percentiles = new Dictionary<double, double[]>(nP);
            for (int i = 0; i < nP; i++)
                Percentiles[pValues[i]] = new double[N];

            var nTargets = xValues == null ? 0 : xValues.Length;
            Targets = new Dictionary<double, double[]>(nTargets);
            for (int i = 0; i < nTargets; i++)
                Targets[xValues[i]] = new double[N];

            for (int i = 0; i < N; i++)
            {
                var s = sourceData.Statistics[i];
                Mean[i] = bo(s.Mean);
                Mode[i] = bo(s.Mode);

                // Missing min and max fall back to the given defaults. Other statistics flagged as
                // error or N/A become NaN.
                Min[i] = bo(s.Min, defaultMin);
                Max[i] = bo(s.Max, defaultMax);

                StdDevs[i] = Math.Sqrt(bo(s.Variance));
                Skewness[i] = bo(s.Skewness);
                Kurtosis[i] = bo(s.Kurtosis);

                for (int j = 0; j < nP; j++)
                    Percentiles[pValues[j]][i] = bo(s.Percentiles[j]);

                for (int j = 0; j < nTargets; j++)
                    Targets[xValues[j]][i] = bo(s.Targets[j]);
            }
        }

        /// <summary>
        /// Performs an inverse transform on this forecast.
        /// </summary>
        /// <remarks>
        /// <para>If "transformation" is forward transform of the time series that this "Forecast" was created from,
        /// this function transform back to the following results:</para>
        /// <list type="bullet">
        ///   <item><description>The modes are transformed back into "the original data", If the original data was used
        ///       to create the time series with the transform before applying this method.
        ///       Therefore the transfomation was usually changed with TimeSeries.SetRange before this mehtod was applied.
        ///   </description></item>
        ///   <item><description>The means are approximated with a sample based approach. The transform is samples from
        ///       a normal distribution with mean or variance of this time series. Those samples are transformed back to
        ///       the scale of the original data and averaged.
        ///       Contrary to other time series functions, the number of samples can **not** be changed right now.
        ///       It is 1,000.</description></item>
        ///   <item><description>All percentiles in "Percentiles" are transformed back into "the original data".
        ///       As for the mode, the transform must be changed with TimeSeries.SetRange.</description></item>
        /// </list>
        /// <para><see cref="Transformation.InverseTransform(IEnumerable{double}, int)"/>. </para>
        /// </remarks>
        /// <param name="transformation">the transformation to apply an inverse transform with</param>
        /// <param name="offset">number of periods after the first value used to create start values</param>
        /// <param name="numOfStartValues">
        /// number of times we skip the front of an array as they cannot be transformed back
        /// </param>
        /// <param name="startValues">
        /// the initial values we look ahead of to help inform our inverse transformation process
        /// </param>
        public Forecast InverseTransform(Transformation transformation, int offset, int numOfStartValues, IEnumerable<double> startValues)
        {
            // Mode, min, max and the percentiles are mapped pointwise through the inverse
            // transform. This holds for quantiles under monotone steps, but not for mean and
            // spread, which are handled separately.
            double[] mode = InverseTransformArray(Mode, transformation, startValues, numOfStartValues, offset);
            double[] min = InverseTransformArray(Min, transformation, startValues, numOfStartValues, offset);
            double[] max = InverseTransformArray(Max, transformation, startValues, numOfStartValues, offset);

            var percentiles = new Dictionary<double, double[]>();

            var t = InverseTransformStdDevsAndMean(StdDevs, Mean, transformation, offset);
            var mean = t.Item2;
            var stdDevs = t.Item1;

            // Reverse-transform the arrays related to percentiles
            foreach (var p in Percentiles)
            {
                var confidence = p.Key;
                var forecasts = p.Value;
                percentiles[confidence] = InverseTransformArray(forecasts, transformation, startValues, numOfStartValues, offset);
            }

            return new Forecast(mean, mode, min, max, percentiles, stdDevs);
        }

        /// <summary>
        /// Reverse the input transformation on an array throwing out the known periods of numbers
        /// we cannot transform back
        /// </summary>
        private static double[] InverseTransformArray(double[] forecast, Transformation transformation,
            IEnumerable<double> startValues, int numStartValues, int offset)
        {
            return transformation.InverseTransform(forecast, startValues, offset).Skip(numStartValues).ToArray();
        }

        /// <summary>
        /// A table of N standard normal quantiles at the midpoints (2i+1)/2N, so each point stands
        /// for probability 1/N. For N = 4096, the first point is at p ≈ 0.000122. It is built on
        /// first access, without locking.
        /// </summary>
        private static class NormalPercentiles
        {
            public const int N = 4096;
            public static double[] XValues
            {
                get
                {
                    if (s_XValues == null)
                        Initialize();

                    return s_XValues;
                }
            }
            static double[] s_XValues;

            static void Initialize()
            {
                var xValues = new double[N];
                Distribution normal;
                try
                {
                    normal = new Distribution(FitLib.DistributionType.Normal, new double[0, 0], new List<double> { 0.0, 1.0 });
                }
                catch (Exception ex)
                {
                    throw new Exception("Unable to create normal distribution", ex);
                }

                for (int i = 0; i < N; ++i)
                    xValues[i] = normal.PToX((2 * i + 1) / (2.0 * N));

                s_XValues = xValues;
            }
        }

        /// <summary>
        /// Calculate the mean and StdDevs at each data point based on unboundedly transformed versions of these values
        /// at given percentiles by mapping this percentile to the normal quantile, obtaining that value on the transformed data, and retransforming.
        /// </summary>
        /// <param name="stdDevs">Standard deviations for each forecast</param>
        /// <param name="mean">Mean for each forecast</param>
        /// <param name="transformation">The transformation to be applied to given inputs</param>
        /// <param name="offset">number of periods after the first value used to create start values</param>
        /// <remarks>
        /// <para>
        /// If the transform consists of non-trivial steps, we are unfortunately not able to give an analytical approach to
        /// calculating the standardDeviations and means at each point, we therefore create multiple percentile forecasts on the
        /// normal distribution and obtain the standardDeviations and means from that. At this point this is significantly more computationally
        /// expensive, but the approximation is incredibly fine at this point.
        /// </para>
        /// <para>
        /// The total number of percentiles is left solely to the static constant within the private class <see cref="NormalPercentiles"/>,
        /// which represents the number of percentiles at which we analyze the normal distribution to approximate statDevs and means at
        /// each data point. This height resolution seems to always give seems to always give smooth results in all test cases thus far.
        /// </para>
        /// </remarks>
        private Tuple<double[], double[]> InverseTransformStdDevsAndMean(double[] stdDevs, double[] mean, Transformation transformation, int offset)
        {
            // If the transformation consists of only a simple contemporaneous non-stochastic deseasonalization, then we can
            // analytically and deterministically resolve the inverse-transform of the standard deviations. However if there
            // are other steps, we would need to run a monte carlo simulation and approximate which results in standardDeviations
            // and means.
            if (transformation.SingleTransformations.Where((tr) => tr.GetType() != typeof(TransformDeseasonAdditive)).Count() == 0)
                return new Tuple<double[], double[]>(stdDevs.ToArray(), transformation.InverseTransform(mean, offset).ToArray());

            // Each quantile row is inverted independently from offset only, so transforms that
            // need start values cannot be handled here.
            if (transformation.NumberOfStartValues > 0)
                throw new NotSupportedException("Transformations with start values are not supported here.");

            // Get each percentile value on a transformed normal distribution
            int numPercentiles = NormalPercentiles.N;
            double[][] forecastDistribution = new double[numPercentiles][];
            double[] normalX = NormalPercentiles.XValues;

            int n = mean.Length;
            double[] res = new double[n];
            // Builds 4096 quantile paths, mean + sd·z_k, and inverts each one. The cost is 4096
            // inverse transforms.
            for (int k = 0; k < numPercentiles; k++)
            {
                // Scale each point by the standard deviations
                // Offset each point by the means
                for (int i = 0; i < n; i++)
                    res[i] = mean[i] + stdDevs[i] * normalX[k];

                forecastDistribution[k] = transformation.InverseTransform(res, offset).ToArray();
            }

            double[] newMean = new double[n];
            double[] newStdDevs = new double[n];

            // Get the mean and standard deviations of the percentile forecasts of the inverse-normal distributions
            for (int j = 0; j < n; j++)
            {
                double sum = 0.0;
                double sumSq = 0.0;
                for (int i = 0; i < numPercentiles; ++i)
                {
                    double x = forecastDistribution[i][j];
                    sum += x;
                    sumSq += x * x;
                }

                // Since we are using a constant resolution, the mean can simply be the sum divided by the number of points
                // This guarantees we that any irregularities will not be left in as we are literally averaging sums
                // This is also often called the "population mean"
                sum /= numPercentiles;
                sumSq /= numPercentiles;

                newMean[j] = sum;
                // Gives the population moments over equally weighted quantiles. Cancellation can
                // make the value under the square root slightly negative, which gives NaN.
                newStdDevs[j] = Math.Sqrt(sumSq - sum * sum);
            }

            return new Tuple<double[], double[]>(newStdDevs, newMean);
        }

        internal static double bo(Statistics.Statistic s, double defaultValue = double.NaN)
        {
            // A statistic counts only when neither the ERROR nor the N_A flag is set; otherwise
            // the default is used.
            return ((s.Flag & (Statistics.Statistic.FlagValues.Error | Statistics.Statistic.FlagValues.None)) == 0)
                    ? s.Value
                    : defaultValue;
        }
    }
}
