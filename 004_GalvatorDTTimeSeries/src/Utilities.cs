using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Galvator.DT.Core;

namespace Galvator.DT.TimeSeries
{
    /// <summary>Helper functions. All public members of this class are of no use outside of DT. 
    /// Their behavior may change at any time without warning.</summary>
    public static class Utilities
    {
        // Internal members are here for internal development only, they are really private.

        internal static double[] TransformData(double[] sourceData, Transformations_autodetect.AutoTransformer.TransformFunctionEnum function, double shift, Transformations_autodetect.AutoTransformer.DetrendingMethodEnum detrending)
        {
            // Power transforms are queued before differencing, so the series is transformed first
            // and differenced afterwards. Any other enum value adds no step, and an empty
            // collection returns the data unchanged through Transformation.
            Collection<SingleTransformation> elems = new Collection<SingleTransformation>();
            switch (function)
            {
                case Transformations_autodetect.AutoTransformer.TransformFunctionEnum.Logarithmic:
                    // Box-Cox with lambda 0 is the logarithm of (value + shift), so the shift must
                    // keep every value above zero.
                    elems.Add(new TransformBoxCox(0.0, shift));
                    break;
                case Transformations_autodetect.AutoTransformer.TransformFunctionEnum.SquareRoot:
                    // Lambda 0.5 gives the square-root member of the Box-Cox family, applied after
                    // adding the shift.
                    elems.Add(new TransformBoxCox(0.5, shift));
                    break;
            }
            switch (detrending)
            {
                // Each differencing order removes that many leading values from the output, so the
                // result is shorter than the source.
                case Transformations_autodetect.AutoTransformer.DetrendingMethodEnum.FirstOrderDifferencing:
                    elems.Add(new TransformDiff(1));
                    break;
                case Transformations_autodetect.AutoTransformer.DetrendingMethodEnum.SecondOrderDifferencing:
                    elems.Add(new TransformDiff(2));
                    break;
            }
            return new Transformation(elems).Transform(sourceData).ToArray();
        }

        internal static double[] RemoveAdditiveSeasonality(double[] p_Data, int p_SeasonalPeriod)
        {
            // The seasonal period is handed on as given; this helper does no range checks of its
            // own.
            return new TransformDeseasonAdditive(p_SeasonalPeriod).Transform(p_Data).ToArray();
        }

        internal static double[] SeasonalDifferenceData(double[] p_Data, int p_SeasonalPeriod)
        {
            // Lag-p differencing with order 1: each output value is y[t] - y[t - p], so the first
            // p values are dropped.
            return new TransformDiff(1, p_SeasonalPeriod).Transform(p_Data).ToArray();
        }

        /// <summary>
        /// Shuffles the array in place from the back, swapping each position with a random index at
        /// or below it, like Fisher-Yates. This assumes MathUtil.RandomInteger includes its upper
        /// bound.
        /// </summary>
        internal static void ScrambleData(double[] p_Data)
        {
            // Stops at x = 1 because the single remaining element at index 0 has nothing left to
            // swap with.
            for (int x = p_Data.Length - 1; x >= 1; x--)
            {
                int i = MathUtil.RandomInteger(0, x);
                double temp = p_Data[x];
                p_Data[x] = p_Data[i];
                p_Data[i] = temp;
            }
        }

        /// <summary>
        /// Returns true when the data was scaled to mean 0 and standard deviation 1. Returns false
        /// for a constant series, which is then only centred. Empty input divides by a zero count
        /// and gives NaN.
        /// </summary>
        internal static bool StandardizeData(double[] p_SourceData, out double[] p_StandardizedData)
        {
            double sumX = 0.0;
            double sumSqrX = 0.0;
            int count = p_SourceData.Length;
            p_StandardizedData = new double[count];
            for (int t = 0; t < count; t++)
            {
                sumX += p_SourceData[t];
                sumSqrX += p_SourceData[t] * p_SourceData[t];
            }
            sumX /= count;
            // Population standard deviation from E[x²] - E[x]². For {1, 2, 3} the mean is 2 and
            // E[x²] = 14/3, so sqrt(14/3 - 4) ≈ 0.816.
            sumSqrX = Math.Sqrt(sumSqrX / count - sumX * sumX);
            // A zero spread would divide by zero, so constant data is only shifted to mean 0.
            if (sumSqrX != 0.0)
            {
                for (int t = 0; t < count; t++)
                    p_StandardizedData[t] = (p_SourceData[t] - sumX) / sumSqrX;
                return true;
            }
            for (int t = 0; t < count; t++)
                p_StandardizedData[t] = p_SourceData[t] - sumX;
            return false;
        }

        /// <summary>Calculates the autocorrelation between the first n values in the source data and the last 
        /// (totalDataLength - numLags). The function returns 0 when not enough data is available or when the
        /// variance of the source data at this lag is 0.</summary>
        /// <param name="p_SourceData">Source data to calculate the autocorrelation for</param>
        /// <param name="p_NumLags">Time shift for calculating the autocorrelation</param>
        /// <returns></returns>
        public static double AutocorrelationExact(double[] p_SourceData, int p_NumLags)
        {
            int count = p_SourceData.Length;
            double corr = 0.0;
            // At least 4 values must overlap so that CalculateMoments has a valid range. For
            // example, count 10 allows lags 0 through 6.
            if (p_NumLags > count - 4)
            {
                return 0.0;
            }
            // The mean and deviation come separately from the leading window [0, count-lag-1] and
            // the trailing window [lag, count-1], which makes this a Pearson correlation of the
            // two windows.
            CalculateMoments(p_SourceData, out double mean1, out double stdev1, 0, count - p_NumLags - 1);
            CalculateMoments(p_SourceData, out double mean2, out double stdev2, p_NumLags, count - 1);
            if (stdev1 == 0 || stdev2 == 0)
            {
                return 0.0;
            }
            for (int t = 0; t < count - p_NumLags; t++)
            {
                corr += (p_SourceData[t] - mean1) * (p_SourceData[p_NumLags + t] - mean2);
            }
            // Divides by the number of overlapping pairs, matching the population moments used
            // above.
            corr /= count - p_NumLags;
            return corr / (stdev1 * stdev2);
        }

        /// <summary>Calculates the autocorrelation between the first n values in the source data and the last
        /// (totalDataLength - numLags). (Uses formula from FitLib.)</summary>
        /// <param name="p_SourceData">Source data to calculate the autocorrelation for</param>
        /// <param name="p_NumLags">Time shift for calculating the autocorrelation</param>
        /// <returns></returns>
        public static double Autocorrelation(double[] p_SourceData, int p_NumLags)
        {
            int count = p_SourceData.Length;
            double m = 0.0, sigma2 = 0.0;
            double mean = p_SourceData.Sum() / count;
            for (int t = 0; t < count - p_NumLags; t++)
            {
                m += (p_SourceData[t] - mean) * (p_SourceData[t + p_NumLags] - mean);
            }
            for (int t = 0; t < count; t++)
            {
                sigma2 += (p_SourceData[t] - mean) * (p_SourceData[t] - mean);
            }
            return sigma2 != 0.0 ? m / sigma2 : 0.0;
        }

        /// <summary> Calculates the partial autocorrelation function (PACF) from the autocorrelation function (ACF) ()</summary>
        /// <param name="p_Autocorrelations">the autocorrelation function (ACF) discretized as an array</param>
        /// <returns>a double array (of the same length as the input) containing the partial autocorrelation.</returns>
        public static double[] CalculatePartialAutocorrelations(double[] p_Autocorrelations)
        {
            int length = p_Autocorrelations.Length;
            double[] pacf = new double[length];
            double[] partialDecorrelations = new double[length];
            double[] lastPartialDecorrelations = new double[length];
            if (length == 0)
            {
                return pacf;
            }
            pacf[0] = 1.0;
            for (int t = 1; t < length; t++)
            {
                //swap
                double[] dummy = lastPartialDecorrelations;
                // Swaps the buffers instead of copying, so the order t-1 coefficients stay
                // readable while order t is being written.
                lastPartialDecorrelations = partialDecorrelations;
                partialDecorrelations = dummy;
                double num = p_Autocorrelations[t];
                double den = 1.0;
                for (int x = 1; x < t; x++)
                {
                    num -= lastPartialDecorrelations[t - x] * p_Autocorrelations[x];
                    den -= lastPartialDecorrelations[x] * p_Autocorrelations[x];
                }
                if (den != 0.0)
                {
                    // The new reflection coefficient is clamped into [-1, 1] to absorb rounding in
                    // the lag values.
                    partialDecorrelations[t] = num / den;
                    if (partialDecorrelations[t] < -1.0)   //Auf [-1,1] korrigieren
                        partialDecorrelations[t] = -1.0;
                    if (partialDecorrelations[t] > 1.0)
                        partialDecorrelations[t] = 1.0;
                }
                else
                {
                    // A zero denominator would divide by zero, so the partial autocorrelation for
                    // this lag is set to 0.
                    partialDecorrelations[t] = 0.0;
                }
                //Berechne Vektor der partiellen Autokorrelationen
                for (int s = 1; s < t; s++)
                {
                    // Updates the lower-order coefficients with the new reflection coefficient,
                    // phi_t,s = phi_t-1,s - phi_t,t * phi_t-1,t-s. This needs the previous buffer
                    // to be unchanged, which is why the buffers are swapped.
                    partialDecorrelations[s] = lastPartialDecorrelations[s] - partialDecorrelations[t] * lastPartialDecorrelations[t - s];
                }

                pacf[t] = partialDecorrelations[t];
            }
            return pacf;
        }

        /// <summary> Returns confidence interval boundaries for autocorrelations in array format
        /// </summary>
        /// <param name="p_NumberOfLags">number of array elements that should be calculated</param>
        /// <param name="p_UpperBoundary"> returns the upper boundary</param>
        /// <param name="p_LowerBoundary"> returns the lower boundary</param>
        /// <param name="p_DataSize"> The size of the underlying data </param>
        public static void GetLaggedStandardErrorBoundaries(int p_NumberOfLags, out double[] p_UpperBoundary, out double[] p_LowerBoundary, int p_DataSize)
        {
            // Both arrays hold p_NumberOfLags + 1 entries, covering lag 0 through the last lag.
            p_UpperBoundary = new double[p_NumberOfLags + 1];
            p_LowerBoundary = new double[p_NumberOfLags + 1];
            for (int i = 0; i <= p_NumberOfLags; i++)
            {
                // This is a 95% bound (z = 1.96) that widens as the lag grows, because fewer
                // values overlap. For size 100 at lag 0 it is 1.96 / sqrt(101) ≈ 0.195. If the lag
                // exceeds the size + 1, the square root is NaN.
                p_UpperBoundary[i] = 1.96 / Math.Sqrt(p_DataSize - i + 1);
                p_LowerBoundary[i] = -p_UpperBoundary[i];
            }
        }

        /// <summary> Returns confidence interval boundaries for autocorrelations
        /// </summary>
        /// <param name="p_NumberOfLags">number of array elements that should be calculated</param>
        /// <param name="p_UpperBoundary"> returns the upper boundary</param>
        /// <param name="p_LowerBoundary"> returns the lower boundary</param>
        /// <param name="p_DataSize"> The size of the underlying data </param>
        public static void GetStandardErrorBoundaries(int p_NumberOfLags, out double[] p_UpperBoundary, out double[] p_LowerBoundary, int p_DataSize)
        {
            p_UpperBoundary = new double[p_NumberOfLags + 1];
            p_LowerBoundary = new double[p_NumberOfLags + 1];
            for (int i = 0; i <= p_NumberOfLags; i++)
            {
                // The same 95% band is used at every lag, 1.96 / sqrt(size + 1); it does not
                // depend on i.
                p_UpperBoundary[i] = 1.96 / Math.Sqrt(p_DataSize + 1);
                p_LowerBoundary[i] = -p_UpperBoundary[i];
            }
        }

        /// <summary>
        /// Negative indices mean "from the first" and "to the last" element. The range is
        /// inclusive, needs at least two points, and uses population moments (dividing by count).
        /// </summary>
        internal static void CalculateMoments(double[] p_Data, out double p_Mean, out double p_StdDev, int p_FirstIndex = -1, int p_LastIndex = -1)
        {
            if (p_FirstIndex < 0)
            {
                p_FirstIndex = 0;
            }
            if (p_LastIndex < 0)
            {
                p_LastIndex = p_Data.Length - 1;
            }
            if (p_LastIndex <= p_FirstIndex)
            {
                throw new ArgumentException("Not enough data to calculate moments.");
            }
            p_Mean = 0.0;
            p_StdDev = 0.0;
            for (int i = p_FirstIndex; i <= p_LastIndex; i++)
            {
                p_Mean += p_Data[i];
                p_StdDev += p_Data[i] * p_Data[i];
            }
            int count = p_LastIndex - p_FirstIndex + 1;
            p_Mean /= count;
            // Rounding can make E[x²] - mean² slightly negative for near-constant data, and
            // Math.Sqrt then returns NaN.
            p_StdDev = Math.Sqrt(p_StdDev / count - p_Mean * p_Mean);
        }

        /// <summary>
        /// Sample an N-dimentional array from a normal distribution.
        /// </summary>
        /// <param name="N">Size of the desired array</param>
        /// <param name="mu">The mean of the normal distribution</param>
        /// <param name="sigma">The standard deviation of the normal distribution</param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        public static double[] NormalSample(int N, double mu, double sigma)
        {
            Distribution normal;
            try
            {
                // The parameter list order is mean, then standard deviation.
                normal = new Distribution(FitLib.DistributionType.Normal, new double[0, 0], new List<double> { mu, sigma });
            } catch (Exception ex)
            {
                throw new Exception("Unable to create normal distribution", ex);
            }

            return DistributionSample(N, normal);
        }

        /// <summary>
        /// Sample an N-dimentional array from a uniform distribution
        /// </summary>
        /// <param name="N">Size of the desired array</param>
        /// <param name="min">Lower bound of the distribution size</param>
        /// <param name="max">Upper bound of the distribution size</param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        public static double[] UniformSample(int N, int min, double max)
        {
            Distribution uniform;
            try
            {
                uniform = new Distribution(FitLib.DistributionType.Uniform, new double[0, 0], new List<double> { min, max });
            }
            catch (Exception ex)
            {
                throw new Exception("Unable to create uniform distribution", ex);
            }

            return DistributionSample(N, uniform);
        }

        /// <summary>
        /// Sample an N-dimentional array from a Poisson distribution
        /// </summary>
        /// <param name="N">Size of the desired array</param>
        /// <param name="lambda">The lambda/rate of the Poisson distribution</param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        public static double[] PoissonSample(int N, double lambda)
        {
            Distribution poisson;
            try
            {
                poisson = new Distribution(FitLib.DistributionType.Poisson, new double[0, 0], new List<double> { lambda });
            }
            catch (Exception ex)
            {
                throw new Exception("Unable to create Poisson distribution", ex);
            }

            return DistributionSample(N, poisson);
        }

        /// <summary>
        /// Sample an N-dimentional array from any arbitrary distribution type
        /// </summary>
        /// <param name="N">Size of the desired array</param>
        /// <param name="dist">Distribution to sample from</param>
        /// <returns></returns>
        public static double[] DistributionSample(int N, Distribution dist)
        {
            double[] res = new double[N];
            // A new Random is seeded from the library RNG on each call, so separate calls give
            // separate streams.
            var rand = new Random(MathUtil.RandomInteger(int.MinValue, int.MaxValue));
            for (int i = 0; i < N; i++)
            {
                // Inverse-transform sampling: uniform values in [0, 1) are mapped through the
                // distribution's quantile function.
                res[i] = dist.PToX(rand.NextDouble());
            }
            return res;
        }


        public static string FormatDouble(double x, IFormatProvider format, bool shortNumbers)
        {
            if (!shortNumbers)
                return format != null ? x.ToString(format) : FormatUtil.FormatSimpleValue(x, false);
            return FormatDoubleShort(x, format);
        }

        /// <summary>Formats the given value such that it preserves 4 significant digits.</summary>
        /// <param name="x">Value to format</param>
        /// <param name="format">Format provider to be used</param>
        /// <returns></returns>
        public static string FormatDoubleShort(double x, IFormatProvider format = null)
        {
            // NaN and infinity are shown as empty text rather than symbols.
            if (double.IsNaN(x) || double.IsInfinity(x)) { return ""; }
            if (x == 0) { return "0"; }
            string formatString;
            // Very large or very small magnitudes use scientific notation with 3 to 5 decimals.
            if (Math.Abs(x) >= 1E9 || Math.Abs(x) < 1E-6)
                formatString = "0.00###E+00";
            else
            {
                // Keeps about four significant digits. If OrderOfMagnitude returns the base-10
                // exponent, then 123.456 has exponent 2, giving 2 decimals and "123.46". Values of
                // 1E4 and above get no decimals.
                var rightDigits = -DoubleUtil.OrderOfMagnitude(x) + 4;
                if (rightDigits > 0)
                    formatString = "0." + new string('#', rightDigits);
                else
                    formatString = "0";
            }
            return format != null ? x.ToString(formatString, format) : FormatUtil.FormatSimpleValue(x, false, Language.English, formatString);
        }

        // internal or no documentation because no public interface defined.
        /// <summary>
        /// Filters a given univariate time series
        /// </summary>
        /// <param name="Y">The data points for the filter</param>
        /// <param name="r">The number of state variables</param>
        /// <param name="Z">Weights for answer</param>
        /// <param name="T">Coefficient matrix. Amount (n*n)the state variables in the filter</param>
        /// <param name="V">Covariance matrix (amount (n*n)) of innovation vector</param>
        /// <param name="A">Initial state vector</param>
        /// <param name="P">Initial covariance matrix</param>
        /// <param name="sumLog">The total error sum</param>
        /// <param name="sumSq">The standard error sum</param>
        /// <param name="residuals">The error in the model</param>
        public static void KalmanFilter(double[] Y, int r, double[] Z, double[,] T, double[,] V, double[] A, double[,] P, 
            out double sumLog, out double sumSq, out double[] residuals)
        {
            var numDataPoints = Y.Length;

            var A_hat = new double[r];
            var P_hat = new double[r, r];
            var P_temp = new double[r, r];
            var K_gain = new double[r];
            sumLog = 0.0;
            sumSq = 0.0;
            residuals = new double[numDataPoints];

            for (int i = 0; i < numDataPoints; i++)
            {
                // predict state vector
                for (int j = 0; j < r; j++)
                {
                    double temp = 0.0;
                    for (int k = 0; k < r; k++)
                        temp += T[j, k] * A[k];
                    A_hat[j] = temp;
                }

                // intermediate step
                for (int j = 0; j < r; j++)
                {
                    // P_temp = T·P; the next loop finishes T·P·Tᵀ + V.
                    for (int k = 0; k < r; k++)
                    {
                        double temp = 0.0;
                        for (int l = 0; l < r; l++)
                            temp += T[j, l] * P[l, k];
                        P_temp[j, k] = temp;
                    }
                }

                // predict state covariance matrix
                for (int j = 0; j < r; j++)
                {
                    for (int k = 0; k < r; k++)
                    {
                        double temp = V[j, k];
                        for (int l = 0; l < r; l++)
                            temp += P_temp[j, l] * T[k, l];
                        P_hat[j, k] = temp;
                    }
                }

                // if missing value, ignore observation
                if (double.IsNaN(Y[i]))
                {
                    for (int j = 0; j < r; j++) A[j] = A_hat[j];
                    for (int j = 0; j < r; j++)
                        for (int k = 0; k < r; k++)
                            P[j, k] = P_hat[j, k];
                    residuals[i] = double.NaN;
                    continue;
                }

                // Innovation: the observation minus its predicted value Z·A_hat.
                var x = Y[i];
                for (int j = 0; j < r; j++)
                    x -= Z[j] * A_hat[j];

                // calculate Kalman gain
                for (int j = 0; j < r; j++)
                {
                    double temp = 0.0;
                    for (int k = 0; k < r; k++)
                        temp += P_hat[j, k] * Z[k];
                    K_gain[j] = temp;
                }

                // Innovation variance Z·P_hat·Zᵀ, with no observation noise term. If it is 0, the
                // update divides by zero.
                var divisor = 0.0;
                for (int j = 0; j < r; j++)
                    divisor += Z[j] * K_gain[j];

                // update state vector
                for (int j = 0; j < r; j++)
                    A[j] = A_hat[j] + K_gain[j] * x / divisor;

                // update state covariance matrix
                for (int j = 0; j < r; j++)
                    for (int k = 0; k < r; k++)
                        P[j, k] = P_hat[j, k] - K_gain[j] * K_gain[k] / divisor;

                // These sums give the Gaussian likelihood terms, sum log F and sum v²/F, for the
                // caller.
                sumLog += Math.Log(divisor);
                sumSq += x * x / divisor;
                // The residual is the innovation standardized by its standard deviation.
                residuals[i] = x / Math.Sqrt(divisor);
            }
        }

        // internal or no documentation because no public interface defined.
        public static void KalmanForecast(int length, int r, double[] Z, double[,] T, double[,] V, double[] A, double[,] P, 
            out double[] pointForecast, out double[] varFactors)
        {
            var PH_temp = new double[r];
            var A_hat = new double[r];
            var P_hat = new double[r, r];
            var P_temp = new double[r, r];
            pointForecast = new double[length];
            varFactors = new double[length];

            for (int i = 0; i < length; i++)
            {
                double yHat, vt;
                // predict state vector
                for (int j = 0; j < r; j++)
                {
                    double temp = 0.0;
                    for (int k = 0; k < r; k++)
                        temp += T[j, k] * A[k];
                    A_hat[j] = temp;
                }

                // intermediate step
                for (int j = 0; j < r; j++)
                {
                    for (int k = 0; k < r; k++)
                    {
                        double temp = 0.0;
                        for (int l = 0; l < r; l++)
                            temp += T[j, l] * P[l, k];
                        P_temp[j, k] = temp;
                    }
                }

                // predict state covariance matrix
                for (int j = 0; j < r; j++)
                    for (int k = 0; k < r; k++)
                    {
                        double temp = V[j, k];
                        for (int l = 0; l < r; l++)
                            temp += P_temp[j, l] * T[k, l];
                        P_hat[j, k] = temp;
                    }

                // calculate point forecast yHat
                yHat = 0.0;
                for (int j = 0; j < r; j++)
                    yHat += Z[j] * A_hat[j];
                pointForecast[i] = yHat;

                // calculate factor of variance
                for (int j = 0; j < r; j++)
                {
                    double temp = 0.0;
                    for (int k = 0; k < r; k++)
                        temp += P_hat[j, k] * Z[k];
                    PH_temp[j] = temp;
                }

                // calculate variance via "sandwich formula":
                vt = 0.0;
                for (int j = 0; j < r; j++)
                    vt += Z[j] * PH_temp[j];
                // Z·P_hat·Zᵀ is the variance factor of the forecast at this horizon. It grows with
                // each step because no observation ever reduces P.
                varFactors[i] = vt;

                // update of state vector
                for (int j = 0; j < r; j++)
                    A[j] = A_hat[j];

                // update of covariance matrix                    
                for (int j = 0; j < r; j++)
                    for (int k = 0; k < r; k++)
                        P[j, k] = P_hat[j, k];
            }
        }
    }
}
