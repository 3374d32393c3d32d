/*
 * Picks a chain of transforms that makes a time series stationary: an optional square-root or log
 * function with a shift, an optional first- or second-order difference, and an optional seasonal
 * step at a detected period. The constructor does all the work. It runs
 * DetermineFunctionTransformAndDetrendingMethods, then IdentifySeasonalPeriod on the transformed
 * series, then DetermineDeseasonalizationMethod, and each of these writes the public properties
 * and ORs flags into Status. Stationarity is judged by split-window p-values; seasonality is found
 * from a permutation-thresholded FFT spectrum refined by autocorrelation. GetTransformationObject
 * turns the chosen properties into ordered steps, and StationarityTest runs the split-window check
 * on its own.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using Galvator.DT.TimeSeries;

namespace Galvator.DT.TimeSeries.Transformations_autodetect
{
    /// <summary>
    /// This class performs full data analysis on a time-series for automatic data transformation. 
    /// It applies an extensive set of transforms (transform function, detrending, and deseasonalization transforms)
    /// to the original time-series data to perform a comprehensive analysis of the transformed data, and ultimately to
    /// identify those transforms that best stationarize the data (trend and seasonality in the mean, trend in the variance)
    /// and contain the least amount of leftover noise.
    /// </summary>
    public class AutoTransformer
    {
        /// <summary>
        /// Apart from OK = 0, each value is a distinct power of two, so several can be combined
        /// with |= and tested with &amp;, as setResults and DetermineDataTransformations do.
        /// </summary>
        public enum StationarityStatus
        {
            OK = 0,
            ErrorOccurred = 1,
            NotEnoughData = 2,
            MeanNotStationary = 4,
            VarianceNotStationary = 8
        }
        public enum TransformFunctionEnum
        {
            NoTransform = 0,
            SquareRoot,
            Logarithmic
        }
        public enum DetrendingMethodEnum
        {
            NoDetrending = 0,
            FirstOrderDifferencing,
            SecondOrderDifferencing
        }
        public enum DeseasonalizationMethodEnum
        {
            NoDeseasonalization = 0,
            FirstOrderSeasonalDifferencing,
            SecondOrderSeasonalDifferencing,
            AdditiveCorrection
        }

        /// <summary>
        /// Below this many points the constructor stops at NotEnoughData; the value also sits above
        /// the split-window test's own minimum of 14.
        /// </summary>
        private const int MIN_NUM_DATA_POINTS_FOR_ALL_ANALYSIS = 16;
        /// <summary>
        /// A series counts as stationary only when both split-window p-values exceed this; a
        /// p-value of 0.005 or lower means the two halves differ in mean or spread.
        /// </summary>
        private const double STATIONARITY_PASS_THRESHOLD = 0.005;

        public StationarityStatus Status
        {
            get;
            private set;
        }
        public TransformFunctionEnum TransformFunction
        {
            get;
            private set;
        }
        public double TransformFunctionShift
        {
            get;
            private set;
        }
        public DetrendingMethodEnum DetrendingMethod
        {
            get;
            private set;
        }
        public DeseasonalizationMethodEnum DeseasonalizationMethod
        {
            get;
            private set;
        }
        public int SeasonalPeriod
        {
            get;
            private set;
        }

        /// <summary>
        /// Runs the whole analysis at once, and the result is read from the properties afterwards.
        /// A null array throws on Length inside the try and ends as ErrorOccurred.
        /// </summary>
        public AutoTransformer(double[] p_Data)
        {
            try
            {

                #region Initialize defaults.

                Status = StationarityStatus.OK;
                TransformFunction = TransformFunctionEnum.NoTransform;
                TransformFunctionShift = 0;
                DetrendingMethod = DetrendingMethodEnum.NoDetrending;
                DeseasonalizationMethod = DeseasonalizationMethodEnum.NoDeseasonalization;
                SeasonalPeriod = 0;

                #endregion

                #region Check data size.

                // With 15 or fewer points nothing is analysed, and every property keeps the
                // default just set.
                if (p_Data.Length < MIN_NUM_DATA_POINTS_FOR_ALL_ANALYSIS)
                {
                    Status = StationarityStatus.NotEnoughData;
                    return;
                }

                #endregion
                DetermineDataTransformations(p_Data);
            }
            catch (OperationCanceledException)
            {
                // Cancellation is rethrown unchanged so a caller can stop the analysis; only other
                // exceptions are folded into Status.
                throw;
            }
            catch
            {
                // The flag is ORed in, so flags and properties set before the failure remain, e.g.
                // a chosen TransformFunction alongside ErrorOccurred.
                Status |= StationarityStatus.ErrorOccurred;
            }
        }

        /// <summary>
        /// Seasonality is searched only in data already made mean-stationary, and deseasonalization
        /// is tested only once a period has been found.
        /// </summary>
        private void DetermineDataTransformations(double[] p_Data)
        {
            #region Find best transform function and detrending method based upon split-window test.

            DetermineFunctionTransformAndDetrendingMethods(p_Data);

            // MeanNotStationary is set only when no function/differencing pair passed the mean
            // test, so SeasonalPeriod stays 0 and DeseasonalizationMethod stays
            // NoDeseasonalization.
            if ((Status & StationarityStatus.MeanNotStationary) != 0) return; // Data will never be stationary.

            #endregion

            #region Apply these transforms, and apply three methods of detecting seasonality.

            // Applies the chosen function, shift and differencing. This series feeds the
            // autocorrelation refinement and the deseasonalization tests, while the FFT search
            // inside IdentifySeasonalPeriod uses the raw p_Data.
            var transformedData = Utilities.TransformData(p_Data, TransformFunction, TransformFunctionShift, DetrendingMethod);
            SeasonalPeriod = IdentifySeasonalPeriod(transformedData, p_Data);
            UIRefresher.RefreshUI("AutoDetect_Finalize", 1);

            #endregion

            #region Perform deseasonalization analysis.

            // A period of 0 means no significant seasonality was found, so deseasonalization stays
            // NoDeseasonalization.
            if (SeasonalPeriod > 0)
            {
                DetermineDeseasonalizationMethod(p_Data, transformedData);
            }

            #endregion
        }
        /// <summary>
        /// Tries combinations in a fixed order and stops at the first that passes both split-window
        /// tests. P-values go into 3×3 grids indexed by the two enum values, and the local
        /// functions read the cell for the current pair. setResults copies the current pair into
        /// the properties and flags whichever test that pair fails.
        /// </summary>
        private void DetermineFunctionTransformAndDetrendingMethods(double[] sourceData)
        {
            var meanP = new double[3, 3];
            var stdevP = new double[3, 3];
            // The shift moves the minimum to 1 so that log and square root stay defined. E.g. a
            // minimum of −3 gives a shift of 4, while a minimum of 2.5 gives −1.5, which is
            // clamped to 0 because data already at or above 1 need no shift.
            double shift = 1 - sourceData.Min();
            if (shift < 0) shift = 0;
            TransformFunctionEnum function = TransformFunctionEnum.NoTransform;
            DetrendingMethodEnum detrending = DetrendingMethodEnum.NoDetrending;
            double getMeanP() { return meanP[(int)function, (int)detrending]; }
            double getStdevP() { return stdevP[(int)function, (int)detrending]; }
            bool meanStationary() { return getMeanP() > STATIONARITY_PASS_THRESHOLD; }
            bool varianceStationary() { return getStdevP() > STATIONARITY_PASS_THRESHOLD; }
            bool meanAndVarianceStationary() { return getMeanP() > STATIONARITY_PASS_THRESHOLD && getStdevP() > STATIONARITY_PASS_THRESHOLD; }
            void setResults()
            {
                TransformFunction = function;
                // A shift is reported only when a function is applied, so NoTransform always shows
                // 0.
                TransformFunctionShift = function == TransformFunctionEnum.NoTransform ? 0 : shift;
                DetrendingMethod = detrending;
                if (!meanStationary()) Status |= StationarityStatus.MeanNotStationary;
                if (!varianceStationary()) Status |= StationarityStatus.VarianceNotStationary;
            }
            void calculatePValues()
            {
                // The untransformed, undifferenced case tests the source array directly; every
                // other pair is rebuilt from the original source, never from an earlier result.
                double[] source = function == TransformFunctionEnum.NoTransform && detrending == DetrendingMethodEnum.NoDetrending
                    ? sourceData
                    : Utilities.TransformData(sourceData, function, function == TransformFunctionEnum.NoTransform ? (double)0 : shift, detrending);
                SplitWindowTest.PerformTest(source, out meanP[(int)function, (int)detrending], out stdevP[(int)function, (int)detrending]);
            }



            // The raw series is tested first. If only its mean passes, only differencing is tried;
            // if its mean fails, function transforms are tried as well.
            calculatePValues();
            if (meanAndVarianceStationary())
            {
                setResults();
                return;
            }
            else if (meanStationary())
            {
                // Here the variance is what fails, so differencing is tried without any function
                // transform, first order before second.
                detrending = DetrendingMethodEnum.FirstOrderDifferencing;
                calculatePValues();
                if (meanAndVarianceStationary())
                {
                    setResults();
                    return;
                }
                detrending = DetrendingMethodEnum.SecondOrderDifferencing;
                calculatePValues();
                if (meanAndVarianceStationary())
                {
                    setResults();
                    return;
                }
                // Neither difference fixed both tests, so the raw series is kept; its mean passed,
                // so only VarianceNotStationary gets flagged.
                detrending = DetrendingMethodEnum.NoDetrending;
                setResults();
                return;
            }
            else
            {
                // Six combinations are tried: first-order differencing before second, and within
                // each, none, log, then square root. The first pair to pass both tests wins.
                foreach (var detrendingMethod in new DetrendingMethodEnum[] { DetrendingMethodEnum.FirstOrderDifferencing, DetrendingMethodEnum.SecondOrderDifferencing })
                {
                    detrending = detrendingMethod;
                    foreach (var transformFunction in new TransformFunctionEnum[] {
                    TransformFunctionEnum.NoTransform,
                    TransformFunctionEnum.Logarithmic,
                    TransformFunctionEnum.SquareRoot
                })
                    {
                        function = transformFunction;
                        calculatePValues();
                        if (meanAndVarianceStationary())
                        {
                            setResults();
                            return;
                        }
                    }
                }

                // No pair passed both tests, but all six grid cells are now filled, so this pass
                // only rereads p-values. It takes the first pair whose mean passes and flags
                // VarianceNotStationary.
                foreach (var detrendingMethod in new DetrendingMethodEnum[] { DetrendingMethodEnum.FirstOrderDifferencing, DetrendingMethodEnum.SecondOrderDifferencing })
                {
                    detrending = detrendingMethod;
                    foreach (var transformFunction in new TransformFunctionEnum[] {
                    TransformFunctionEnum.NoTransform,
                    TransformFunctionEnum.Logarithmic,
                    TransformFunctionEnum.SquareRoot
                })
                    {
                        function = transformFunction;
                        if (meanStationary())
                        {
                            setResults();
                            return;
                        }
                    }
                }

                // Nothing made the mean stationary, so the raw series is reported with
                // MeanNotStationary set, which stops the later seasonal analysis.
                detrending = DetrendingMethodEnum.NoDetrending;
                function = TransformFunctionEnum.NoTransform;
                setResults();
                return;
            }

        }
        /// <summary>
        /// Finds the seasonal period in three stages. A permutation threshold is set on spectrum
        /// peaks; the spectrum of the standardized raw data is scanned for runs of bins above it;
        /// and each run's period range is refined by autocorrelation on the transformed data. The
        /// refined period with the largest significant autocorrelation wins, and 0 means none.
        /// </summary>
        private int IdentifySeasonalPeriod(double[] p_Data, double[] p_DataOriginal)
        {
            int bestSeasonalPeriod = 0;
            var maxSoftSeasonalPeriod = 0;

            #region Calculate FFT-related parameters

            // The FFT size is the power of two nearest the data length; e.g. 100 points gives log2
            // ≈ 6.64, which rounds to 7, so the size is 128. Periods are limited to 4 through a
            // quarter of the length, 25 here.
            var spectrumSize = Convert.ToInt32(Math.Pow(2, Math.Round(Math.Log(p_DataOriginal.Length, 2), MidpointRounding.AwayFromZero)));
            var minimumPeriod = 4;
            var maximumPeriod = p_DataOriginal.Length / 4;

            #endregion

            #region Standardize data, and calculate the FFT of the data

            var standardizedData = default(double[]);
            // If standardization fails, the search ends with no seasonal period.
            if (!Utilities.StandardizeData(p_DataOriginal, out standardizedData))
            {
                return 0;
            }
            // Widening by one on each side lets the spectrum cover bins just beyond the allowed
            // periods. With 100 points the spectrum spans periods 3..26, while refinement stays
            // clamped to 4..25.
            var simpleMinimumPeriod = minimumPeriod - 1;
            var simpleMaximumPeriod = maximumPeriod + 1;
            // Significance threshold should be calculated with the "double" periods to compare with FFT spectrum value without any additional calculations.
            var significanceThreshold = GetSeasonalitySignificanceThreshold(standardizedData, spectrumSize, simpleMinimumPeriod, simpleMaximumPeriod, 100, 0.95);
            UIRefresher.RefreshUI("AutoDetect_Phase2IdentifySeasonalPeriod", 0);
            FastFourierTransform.Spectrum(standardizedData, spectrumSize, simpleMinimumPeriod, simpleMaximumPeriod, out var spectrum);

            #endregion

            #region Find the number of unique seasonal period candidates (reference: http://planetmath.org/sites/default/files/texpdf/14987.pdf)

            // Counts runs of consecutive above-threshold bins: bin 0 counts if it is above, and
            // each later bin counts when it rises above after a bin below. The total is used only
            // to scale progress.
            int numberOfCandidates = 0;
            if (spectrum[0] >= significanceThreshold)
            {
                numberOfCandidates++;
            }

            for (int i = 1; i <= spectrumSize; i++)
            {
                var currentSpectrumLevel = spectrum[i];
                if ((currentSpectrumLevel >= significanceThreshold) & (spectrum[i - 1] < significanceThreshold))
                {
                    numberOfCandidates++;
                }
            }

            #endregion

            #region Find the best seasonal period among the candidates

            // This second scan keeps the highest bin of the current run. A run is scored only when
            // the next bin falls below the threshold, so a run still open at the last bin is never
            // scored.
            var maxSeasonPeriodPeakValue = 0.0;
            var currentPeakFrequency = -1;
            var currentPeakValue = 0.0;
            var numberOfCandidatesCopy = 0;
            var isPeakSection = false;
            for (int i = 0; i <= spectrumSize; i++)
            {
                var currentSpectrumLevel = spectrum[i];
                if (currentSpectrumLevel >= significanceThreshold)
                {
                    if (currentSpectrumLevel > currentPeakValue)
                    {
                        currentPeakFrequency = i;
                        currentPeakValue = currentSpectrumLevel;
                    }
                    isPeakSection = true;
                    continue;
                }
                if (isPeakSection)
                {
                    numberOfCandidatesCopy++;
                    // A peak at bin k of the 2·size padded transform matches a period of 2·size/k,
                    // and the neighbouring bins bound it. E.g. with size 128 and k = 10, 256/11
                    // rounds to 23 and 256/9 to 28, so lags 23..28 are searched.
                    var softMinSeasonalPeriod = Convert.ToInt32(((2.0 * spectrumSize) / ((currentPeakFrequency) + 1)));
                    var softMaxSeasonalPeriod = Convert.ToInt32(((2.0 * spectrumSize) / ((currentPeakFrequency) - 1)));
                    maxSoftSeasonalPeriod = Math.Max(maxSoftSeasonalPeriod, softMaxSeasonalPeriod);
                    // These four values only drive progress reporting and do not affect which
                    // period is chosen.
                    double currentRelativePeriodError = 1 - ((double)softMinSeasonalPeriod / maxSoftSeasonalPeriod);
                    double relativePeriodErrorPerCandidate = 1 - ((double)softMaxSeasonalPeriod / maxSoftSeasonalPeriod);
                    double progressValue = numberOfCandidatesCopy / ((double)numberOfCandidates);
                    double currentProgress = (0.5 * (currentRelativePeriodError + progressValue));
                    double maxCurrentProgress = (0.5 * (relativePeriodErrorPerCandidate + progressValue));

                    // Lags are refined on the transformed series, not on the standardized raw data
                    // the spectrum came from. A result of 0 means the run's best autocorrelation
                    // was not significant.
                    int seasonalPeriodValue = RefineSeasonalPeriod(p_Data, softMinSeasonalPeriod, softMaxSeasonalPeriod, minimumPeriod, maximumPeriod, out double acValue, maxCurrentProgress, currentProgress);

                    UIRefresher.RefreshUI("AutoDetect_Phase2IdentifySeasonalPeriod", currentProgress);
                    // Runs compete on autocorrelation, not on spectrum height, so a weaker
                    // spectral peak can win if its lag correlates more strongly.
                    if (seasonalPeriodValue != 0 && acValue > maxSeasonPeriodPeakValue)
                    {
                        maxSeasonPeriodPeakValue = acValue;
                        bestSeasonalPeriod = seasonalPeriodValue;
                    }

                    isPeakSection = false;
                    currentPeakFrequency = -1;
                    currentPeakValue = 0;
                }
            }

            #endregion

            return bestSeasonalPeriod;
        }
        /// <summary>
        /// Estimates how large a normalized spectrum peak can be by chance. It shuffles a copy of
        /// the data repeatedly, records each shuffle's peak share of band power, and returns a high
        /// order statistic of those peaks; spectrum peaks above it are treated as real.
        /// </summary>
        private double GetSeasonalitySignificanceThreshold(double[] p_Data, int p_SpectrumSize, int p_FilterMinPeriod, int p_FilterMaxPeriod, int p_NumPermutations, double p_SignificanceLevel)
        {
            if (p_NumPermutations <= 10)
            {
                throw new ArgumentException("Number of permutations is too low - at least 10 is required.", "NumPermutations");
            }

            if ((p_SignificanceLevel <= 0) || (p_SignificanceLevel > 1))
            {
                throw new ArgumentException("Invalid significance level.", "SignificanceLevel");
            }

            // Shuffling works on a copy, so the caller's standardized data keep their order; each
            // shuffle starts from the previous one.
            int numData = p_Data.Length;
            var data = new double[numData];
            Array.Copy(p_Data, data, numData);

            double[] peaks = new double[p_NumPermutations];
            for (int permIndex = 0; permIndex < p_NumPermutations; permIndex++)
            {
                UIRefresher.RefreshUI("AutoDetect_Phase1SignificanceThreshold", permIndex / (double)p_NumPermutations);
                Utilities.ScrambleData(data);
                // The peak is normalized by total band power the same way Spectrum normalizes its
                // bins, so the threshold compares directly with spectrum values.
                FastFourierTransform.SpectrumPeak(data, p_SpectrumSize, p_FilterMinPeriod, p_FilterMaxPeriod, out int peakIndex, out peaks[permIndex]);
            }

            Array.Sort(peaks);
            // The index is the integer part of level × count, clamped into the array, and the
            // element just below it is returned; 100 permutations at 0.95 give roughly the
            // 95th-smallest peak.
            int cutOffIndex = (int)(p_SignificanceLevel * p_NumPermutations);
            if (cutOffIndex < 0)
            {
                cutOffIndex = 0;
            }

            if (cutOffIndex >= p_NumPermutations)
            {
                cutOffIndex = p_NumPermutations - 1;
            }

            return peaks[cutOffIndex - 1];
        }
        /// <summary>
        /// Finds the lag in the soft range with the highest exact autocorrelation, extends past
        /// either end while autocorrelation keeps rising, then keeps the lag only if it beats an
        /// approximate 95% white-noise bound. p_ACValue stays NaN when 0 is returned.
        /// </summary>
        private int RefineSeasonalPeriod(double[] p_Data, int p_SoftMinPeriod, int p_SoftMaxPeriod, int p_HardMinPeriod, int p_HardMaxPeriod, out double p_ACValue, double p_ProgressMin, double p_ProgressMax)
        {
            var iterCount = 0;
            p_ACValue = double.NaN;
            int result = 0;

            // Adjust period values
            if (p_SoftMinPeriod == p_SoftMaxPeriod)
            {
                // A single-lag range is widened to three lags, e.g. 12..12 becomes 11..13.
                p_SoftMinPeriod--;
                p_SoftMaxPeriod++;
            }

            // Both ends are clamped into the hard range and then put in order; e.g. soft 23..28
            // with hard 4..25 becomes 23..25.
            if (p_SoftMaxPeriod > p_HardMaxPeriod)
            {
                p_SoftMaxPeriod = p_HardMaxPeriod;
            }

            if (p_SoftMaxPeriod < p_HardMinPeriod)
            {
                p_SoftMaxPeriod = p_HardMinPeriod;
            }

            if (p_SoftMinPeriod < p_HardMinPeriod)
            {
                p_SoftMinPeriod = p_HardMinPeriod;
            }

            if (p_SoftMinPeriod > p_HardMaxPeriod)
            {
                p_SoftMinPeriod = p_HardMaxPeriod;
            }

            if (p_SoftMinPeriod > p_SoftMaxPeriod)
            {
                var tempVar = p_SoftMinPeriod;
                p_SoftMinPeriod = p_SoftMaxPeriod;
                p_SoftMaxPeriod = tempVar;
            }

            // Progress is reported on every 20th lag evaluated, mapped linearly between the two
            // progress bounds. During the outward extension NaN is passed through, since the
            // remaining work is unknown there.
            Action<double> refreshUI = (double p_PartialProgress) =>
            {
                if ((++iterCount % 20) == 0) // refresh once per 20 iterations
                {
                    double progressValue = double.IsNaN(p_PartialProgress) ? double.NaN : (1 - p_PartialProgress) * p_ProgressMin + p_PartialProgress * p_ProgressMax;
                    UIRefresher.RefreshUI(null, progressValue);
                }
            };

            // Starting at −1, the lowest value a correlation can take, makes the first lag that
            // beats −1 the initial best; ties keep the smaller lag.
            double acMax = -1;
            for (int i = p_SoftMinPeriod; i <= p_SoftMaxPeriod; i++)
            {
                refreshUI((i - p_SoftMinPeriod) / (double)(p_SoftMaxPeriod - p_SoftMinPeriod + 1));
                double ac = Utilities.AutocorrelationExact(p_Data, i);
                if (ac > acMax)
                {
                    result = i;
                    acMax = ac;
                }
            }

            // Check end-points to see if they are peaks
            if (result == p_SoftMaxPeriod)
            {
                // Check to see if bigger period is greater autocorrelation
                for (int i = result; i < p_HardMaxPeriod; i++)
                {
                    // The best lag sat at the top edge, so the true peak may lie higher. The walk
                    // stops at the first lag that does not improve or at the hard maximum.
                    refreshUI(double.NaN);
                    double ac = Utilities.AutocorrelationExact(p_Data, i + 1);
                    if (ac > acMax) // found candidate:
                    {
                        acMax = ac;
                        result++;
                    }
                    else
                    {
                        break;
                    }
                }
            }
            else if (result == p_SoftMinPeriod)
            {
                // Check to see if smaller period is greater autocorrelation
                for (int i = result; i > p_HardMinPeriod; i--)
                {
                    // Mirror of the top-edge case: the walk moves down from the bottom edge and
                    // stops at the hard minimum.
                    refreshUI(double.NaN);
                    double ac = Utilities.AutocorrelationExact(p_Data, i - 1);
                    if (ac > acMax) // found candidate:
                    {
                        acMax = ac;
                        result--;
                    }
                    else
                    {
                        break;
                    }
                }
            }

            // Test for significance
            double significanceThreshold = 1.96 / Math.Sqrt(p_Data.Length - result);
            // The bound is 1.96/√(n − lag); e.g. 100 points at lag 12 gives 1.96/√88 ≈ 0.209, so
            // an autocorrelation of 0.2 is rejected.
            if (acMax <= significanceThreshold)
            {
                result = 0;
            }

            if (result != 0)
            {
                p_ACValue = acMax;
            }

            return result;
        }
        /// <summary>
        /// Compares each seasonal fix with the detrended series, using autocorrelation at the
        /// seasonal lag and standard deviation. A candidate is accepted only if neither value rises
        /// in magnitude and their sum falls. Later candidates compete against the best so far, so
        /// the last accepted one wins; if none is accepted, the period is dropped.
        /// </summary>
        private void DetermineDeseasonalizationMethod(double[] p_RawData, double[] p_DetrendedData)
        {
            #region Check if seasonality method is possible.

            // This is the number of complete seasons in the raw data; seasonal differencing needs
            // at least 5, and the second seasonal difference needs 6.
            int nOrigStationaryData = p_RawData.Length / SeasonalPeriod;

            #endregion

            #region Prepare test modes, and calculate min correlations.

            int maxNumLBLags = p_DetrendedData.Length / 4;
            double minACValue, minLjungBoxStatistic, minStdDev;

            // Calculate threshhold first with no transformation and no difference.
            GetDeseasonalizationInfo(p_DetrendedData, SeasonalPeriod, maxNumLBLags, out minACValue, out minLjungBoxStatistic, out minStdDev, "Additive Correction");
            // Lowering the baseline spread by 15% forces a candidate to cut the standard deviation
            // by at least that much. E.g. a baseline of 2.0 becomes 1.7, so a candidate at 1.8 is
            // rejected even if its autocorrelation falls.
            minStdDev *= 0.85;

            // 0 - Additive Transform
            var testData = Utilities.RemoveAdditiveSeasonality(p_DetrendedData, SeasonalPeriod);
            {
                // Additive correction is tried whatever the number of seasons.
                GetDeseasonalizationInfo(testData, SeasonalPeriod, maxNumLBLags, out double ACValue, out double LjungBoxStatistic, out double StdDev, "Additive Correction");
                if ((Math.Abs(ACValue) <= Math.Abs(minACValue)) && (StdDev <= minStdDev) && ((Math.Abs(ACValue) + StdDev) < (Math.Abs(minACValue) + minStdDev)))
                {
                    minLjungBoxStatistic = LjungBoxStatistic;
                    minACValue = ACValue;
                    minStdDev = StdDev;
                    DeseasonalizationMethod = DeseasonalizationMethodEnum.AdditiveCorrection;
                }
            }

            // 1 - First seasonal difference, if we have enough data
            if (nOrigStationaryData >= 5)
            {
                testData = Utilities.SeasonalDifferenceData(p_DetrendedData, SeasonalPeriod);
                GetDeseasonalizationInfo(testData, SeasonalPeriod, maxNumLBLags, out double ACValue, out double LjungBoxStatistic, out double StdDev, "Seasonal Difference(1)");
                if ((Math.Abs(ACValue) <= Math.Abs(minACValue)) && (StdDev <= minStdDev) && ((Math.Abs(ACValue) + StdDev) < (Math.Abs(minACValue) + minStdDev)))
                {
                    minLjungBoxStatistic = LjungBoxStatistic;
                    minACValue = ACValue;
                    minStdDev = StdDev;
                    DeseasonalizationMethod = DeseasonalizationMethodEnum.FirstOrderSeasonalDifferencing;
                }
            }

            // 2 - First + second seasonal difference, if we have enough data
            if (nOrigStationaryData >= 6)
            {
                // Applies a second seasonal difference to the first-differenced result. That
                // result is still in testData, because this block needs 6 seasons and the previous
                // one ran from 5.
                var testData2 = Utilities.SeasonalDifferenceData(testData, SeasonalPeriod);
                GetDeseasonalizationInfo(testData2, SeasonalPeriod, maxNumLBLags, out double ACValue, out double LjungBoxStatistic, out double StdDev, "Seasonal Difference(2)");
                if ((Math.Abs(ACValue) <= Math.Abs(minACValue)) && (StdDev <= minStdDev) && ((Math.Abs(ACValue) + StdDev) < (Math.Abs(minACValue) + minStdDev)))
                {
                    minLjungBoxStatistic = LjungBoxStatistic;
                    minACValue = ACValue;
                    minStdDev = StdDev;
                    DeseasonalizationMethod = DeseasonalizationMethodEnum.SecondOrderSeasonalDifferencing;
                }
            }

            // 3 - Normal method failed; try on original data and remove trend from seasonal difference
            if ((DetrendingMethod == DetrendingMethodEnum.FirstOrderDifferencing) && (nOrigStationaryData >= 5) && ((p_RawData.Length - SeasonalPeriod) >= 14))
            {
                // This candidate arises only when first-order differencing was chosen. The raw
                // data get just the function transform and then one seasonal difference in place
                // of the ordinary difference.
                testData = Utilities.TransformData(p_RawData, TransformFunction, TransformFunctionShift, DetrendingMethodEnum.NoDetrending);
                var testData3 = Utilities.SeasonalDifferenceData(testData, SeasonalPeriod);
                // The seasonally differenced series must itself pass both split-window tests; the
                // condition p_RawData.Length − SeasonalPeriod ≥ 14 matches the split-window
                // minimum.
                SplitWindowTest.PerformTest(testData3, out var meanPValue, out var stdDevPValue);
                if ((meanPValue > STATIONARITY_PASS_THRESHOLD) && (stdDevPValue > STATIONARITY_PASS_THRESHOLD))
                {
                    GetDeseasonalizationInfo(testData3, SeasonalPeriod, maxNumLBLags, out double ACValue, out double LjungBoxStatistic, out double StdDev, "Seasonal Difference(1) [Removed Trend]");
                    if ((Math.Abs(ACValue) <= Math.Abs(minACValue)) && (StdDev <= minStdDev) && ((Math.Abs(ACValue) + StdDev) < (Math.Abs(minACValue) + minStdDev)))
                    {
                        minLjungBoxStatistic = LjungBoxStatistic;
                        minACValue = ACValue;
                        minStdDev = StdDev;
                        DeseasonalizationMethod = DeseasonalizationMethodEnum.FirstOrderSeasonalDifferencing;
                        // The seasonal difference takes the place of the ordinary difference, so
                        // DetrendingMethod is cleared and GetTransformationObject does not add
                        // both.
                        DetrendingMethod = DetrendingMethodEnum.NoDetrending;
                    }
                }
            }

            // With no accepted method the period is reset, so callers see 0 rather than a period
            // with no matching step.
            if (DeseasonalizationMethod == DeseasonalizationMethodEnum.NoDeseasonalization)
            {
                SeasonalPeriod = 0;
            }

            #endregion
        }
        /// <summary>
        /// Measures autocorrelation at the seasonal lag and the standard deviation; the Ljung-Box
        /// output is set to NaN.
        /// </summary>
        private void GetDeseasonalizationInfo(double[] p_Data, int p_SeasonalPeriod, int p_MaxLBLags, out double p_ACValue, out double p_LjungBoxStatistic, out double p_StdDev, string p_LogHeaderText)
        {
            p_ACValue = Utilities.AutocorrelationExact(p_Data, p_SeasonalPeriod);
            p_LjungBoxStatistic = double.NaN;
            Utilities.CalculateMoments(p_Data, out double meanValue, out p_StdDev);
        }

        /// <summary>
        /// Checks one series without any transforms. It needs 14 points rather than the
        /// constructor's 16, and any exception yields ErrorOccurred alone.
        /// </summary>
        public static StationarityStatus StationarityTest(double[] p_Data)
        {
            StationarityStatus result = StationarityStatus.OK;
            try
            {
                // Check data size (require at least 3 data points in each window for the split-window test)
                if (p_Data.Length < SplitWindowTest.MIN_NUM_DATA_POINTS_FOR_SPLIT_WINDOW_TEST)
                {
                    return StationarityStatus.NotEnoughData;
                }

                // Do the Split Window test first:
                SplitWindowTest.PerformTest(p_Data, out double meanPValue, out double stdDevPValue);
                // Each failing test adds its own flag, so a series failing both returns
                // MeanNotStationary | VarianceNotStationary.
                if (meanPValue <= STATIONARITY_PASS_THRESHOLD)
                {
                    result |= StationarityStatus.MeanNotStationary;
                }

                if (stdDevPValue <= STATIONARITY_PASS_THRESHOLD)
                {
                    result |= StationarityStatus.VarianceNotStationary;
                }
                return result;
            }
            catch
            {
                return StationarityStatus.ErrorOccurred;
            }
        }

        /// <summary>
        /// The status enum has no [Flags] attribute, so a combined value prints as its number;
        /// MeanNotStationary plus VarianceNotStationary shows as 12.
        /// </summary>
        public override string ToString()
        {
            return
                "Status: " + Status.ToString() + ", " + TransformFunction.ToString() + "(" + TransformFunctionShift.ToString() + "), " + DetrendingMethod.ToString() + ", " + DeseasonalizationMethod.ToString() + "(" + SeasonalPeriod.ToString() + ")";
        }


        /// <summary>
        /// Builds the steps in application order: function, then ordinary differencing, then the
        /// seasonal step. NoTransform, NoDetrending and NoDeseasonalization add nothing.
        /// </summary>
        public Transformation GetTransformationObject()
        {
            // Only a status equal to ErrorOccurred alone gives the empty Transformation; a
            // combination such as ErrorOccurred | MeanNotStationary still builds steps from the
            // properties.
            if (Status == StationarityStatus.ErrorOccurred)
            {
                return new Transformation();
            }
            var transSteps = new Collection<SingleTransformation>();

            switch (TransformFunction)
            {
                case TransformFunctionEnum.SquareRoot:
                    // Square root and log are built as Box-Cox powers 0.5 and 0, and both receive
                    // the stored shift.
                    transSteps.Add(new TransformBoxCox(0.5, TransformFunctionShift, true));
                    break;

                case TransformFunctionEnum.Logarithmic:
                    transSteps.Add(new TransformBoxCox(0.0, TransformFunctionShift, true));
                    break;
            }

            switch (DetrendingMethod)
            {
                case DetrendingMethodEnum.FirstOrderDifferencing:
                    // Each call passes 1 or 2 to match the differencing order, then 1 here or
                    // SeasonalPeriod for the seasonal steps.
                    transSteps.Add(new TransformDiff(1, 1));
                    break;

                case DetrendingMethodEnum.SecondOrderDifferencing:
                    transSteps.Add(new TransformDiff(2, 1));
                    break;
            }

            switch (DeseasonalizationMethod)
            {
                case DeseasonalizationMethodEnum.FirstOrderSeasonalDifferencing:
                    transSteps.Add(new TransformDiff(1, SeasonalPeriod));
                    break;

                case DeseasonalizationMethodEnum.SecondOrderSeasonalDifferencing:
                    transSteps.Add(new TransformDiff(2, SeasonalPeriod));
                    break;

                case DeseasonalizationMethodEnum.AdditiveCorrection:
                    transSteps.Add(new TransformDeseasonAdditive(SeasonalPeriod));
                    break;
            }

            return new Transformation(transSteps);
        }
    }
}
