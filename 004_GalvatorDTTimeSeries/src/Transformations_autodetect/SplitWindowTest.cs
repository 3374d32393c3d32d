/*
 * Checks a series for a change in mean or spread. It compares the first and last halves with a
 * Welch t-test and an F-test, then repeats the comparison with both windows shortened toward the
 * ends. PerformTest merges the two rounds into one p-value per test, and AutoTransformer treats
 * values above 0.005 as stationary.
 */
using System;
using Galvator.DT.Core;
using static Galvator.DT.Core.FitLib;
using System.Collections.Generic;

namespace Galvator.DT.TimeSeries.Transformations_autodetect
{
    /// <summary>
    /// This class tests for Anti-stationarity (i.e. trends) using the Split-Window process (i.e. Chow-Test).
    /// </summary>
    static class SplitWindowTest
    {
        #region Constants

        /// <summary>
        /// With 14 points the windows hold 7 each, and 6 after the second round trims 14/10 = 1.
        /// </summary>
        internal const int MIN_NUM_DATA_POINTS_FOR_SPLIT_WINDOW_TEST = 14;

        #endregion

        #region Methods

        /// <summary>
        /// Both rounds use equal-size windows, so an odd-length series leaves its middle point out
        /// of both.
        /// </summary>
        internal static void PerformTest(double[] p_Data, out double p_PValueForMean, out double p_PValueForStdDev)
        {
            var numData = p_Data.Length;
            if (numData < MIN_NUM_DATA_POINTS_FOR_SPLIT_WINDOW_TEST)
            {
                throw new ArgumentException("Not enough data for the split-window test.", "Data");
            }
            // E.g. with 20 points the windows are 0..9 and 10..19 at first; trimming by 20/10 = 2
            // gives 0..7 and 12..19, dropping the middle.
            var winSize = numData / 2;
            var numDataMinusOne = numData - 1;
            var winIdxBeginning1 = 0;
            var winIdxEnd1 = winSize - 1;
            var winIdxBeginning2 = numData - winSize;
            var winIdxEnd2 = numDataMinusOne;
            var mean1 = double.NaN;
            var stdDev1 = double.NaN;
            Utilities.CalculateMoments(p_Data, out mean1, out stdDev1, winIdxBeginning1, winIdxEnd1);
            double mean2;
            double stdDev2;
            Utilities.CalculateMoments(p_Data, out mean2, out stdDev2, winIdxBeginning2, winIdxEnd2);
            // These flags record whether the second window's mean and spread exceed the first's,
            // and they are compared across the two rounds below.
            var downwardMeanTrend = mean2 > mean1;
            var upwardStdDevTrend = stdDev2 > stdDev1;
            var pValueForMean = EquivalentMeansTest(mean1, stdDev1, winSize, mean2, stdDev2, winSize);
            var pValueForStdDev = EquivalentVariancesTest(stdDev1, stdDev2, winSize, winSize);
            winSize -= numData / 10;
            winIdxEnd1 -= numData / 10;
            winIdxBeginning2 += numData / 10;
            Utilities.CalculateMoments(p_Data, out mean1, out stdDev1, winIdxBeginning1, winIdxEnd1);
            Utilities.CalculateMoments(p_Data, out mean2, out stdDev2, winIdxBeginning2, winIdxEnd2);
            var newDownwardMeanTrend = mean2 > mean1;
            var newUpwardStdDevTrend = stdDev2 > stdDev1;
            var newPValueForMean = EquivalentMeansTest(mean1, stdDev1, winSize, mean2, stdDev2, winSize);
            var newPValueForStdDev = EquivalentVariancesTest(stdDev1, stdDev2, winSize, winSize);
            // If the direction of the mean change flips between rounds, the difference is treated
            // as noise and the test passes with p = 1. Otherwise the larger, more lenient p-value
            // of the two rounds is kept.
            if (downwardMeanTrend ^ newDownwardMeanTrend)
            {
                p_PValueForMean = 1;
            }
            else
            {
                p_PValueForMean = Math.Max(pValueForMean, newPValueForMean);
            }
            // The spread follows the same rule: a flip in direction gives p = 1, otherwise the
            // larger p-value is kept.
            if (upwardStdDevTrend ^ newUpwardStdDevTrend)
            {
                p_PValueForStdDev = 1;
            }
            else
            {
                p_PValueForStdDev = Math.Max(pValueForStdDev, newPValueForStdDev);
            }
        }

        /// <summary>
        /// This method performs the t-test for equivalent means.
        /// </summary>
        private static double EquivalentMeansTest(double m1, double s1, int n1, double m2, double s2, int n2)
        {
            if (n1 <= 0)
            {
                throw new ArgumentException("Invalid number of cases in first window.", "n1");
            }

            if (n2 <= 0)
            {
                throw new ArgumentException("Invalid number of cases in second window.", "n2");
            }

            // Equal means pass outright, and two constant windows with different means fail
            // outright, which avoids a zero denominator below.
            if (m1 == m2)
            {
                return 1;
            }

            if ((s1 == 0) && (s2 == 0))
            {
                return 0;
            }

            // Welch's t-test
            var d = Math.Sqrt(s1 * s1 / n1 + s2 * s2 / n2);
            var t = Math.Abs(m1 - m2) / d;

            // Welch–Satterthwaite degrees of freedom, rounded to an integer for the Student
            // distribution.
            var numerator = (s1 * s1) / n1 + (s2 * s2) / n2;
            var numeratorSquared = numerator * numerator;
            var denominator = (Math.Pow(s1, 4) / Math.Pow(n1, 3)) + (Math.Pow(s2, 4) / Math.Pow(n2, 3));
            var numDegreesOfFreedom = (int)Math.Round(numeratorSquared / denominator);
            Distribution tDistribution;
            try
            {
                tDistribution = new Distribution(DistributionType.Student, new double[0, 0], new List<double>() { numDegreesOfFreedom });
            }
            catch (Exception ex)
            {
                throw new Exception("Unable to create t-distribution", ex);
            }
            // t is taken from |m1 − m2|, and 1 − XToP(t) is doubled so that differences in either
            // direction count.
            var pValue = tDistribution.XToP(t);
            return 2 * (1 - pValue);
        }

        /// <summary>
        /// This method performs the F-test for equivalent variances.
        /// </summary>
        private static double EquivalentVariancesTest(double s1, double s2, int n1, int n2)
        {
            if (n1 <= 0)
            {
                throw new ArgumentException("Invalid degree of freedom for standard deviation of first window.", "n1");
            }

            if (n2 <= 0)
            {
                throw new ArgumentException("Invalid degree of freedom for standard deviation of second window.", "n2");
            }

            // Equal spreads pass outright, and a zero spread in only one window fails outright,
            // since the ratio below would be 0 or infinite.
            if (s1 == s2)
            {
                return 1;
            }

            if (s1 == 0 || s2 == 0)
            {
                return 0;
            }

            // The F statistic is the variance ratio (s1/s2)², with n − 1 degrees of freedom for
            // each window.
            var pratio = s1 / s2;
            pratio *= pratio;
            var fDist = default(Distribution);
            try
            {
                fDist = new Distribution(DistributionType.F, new double[0, 0], new List<double>() { (n1 - 1), (n2 - 1) });
            }
            catch (Exception ex)
            {
                throw new Exception("Unable to create F-distribution", ex);
            }
            // The expression equals 2·min(q, 1 − q) with q = 1 − XToP(ratio), a two-tailed
            // p-value; e.g. XToP = 0.9 gives q = 0.1 and p = 0.2.
            var pValue = 2 * ((double)0.5 - Math.Abs((double)0.5 - (1 - fDist.XToP(pratio))));
            return pValue;
        }

        #endregion
    }
}
