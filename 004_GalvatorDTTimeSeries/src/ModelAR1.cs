using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using static Galvator.DT.Core.FitLib;
using static Galvator.DT.Native.TimesSeries;


namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// AR(1) model fitted by exact (MLE) or conditional (CSS) likelihood; the optimizer searches
    /// only a1 and mu, and the variance always follows from them in closed form.
    /// </summary>
    public class ModelAR1: ModelARMA
    {
        #region Constants

        // Constants for AtRisk function used in InterProcExchange
        private const string c_FunctionAtRisk = "RiskAR1";
        /// <summary>
        /// These names are the lookup keys used by Parameter.GetParameter, so renaming one breaks
        /// SetParameters and ParameterListAtRisk.
        /// </summary>
        internal const string c_ParameterNameMu = "μ";
        internal const string c_ParameterNameSigma = "σ";
        internal const string c_ParameterNameA1 = "a1";
        internal const string c_ParameterNameR0 = "Y0";

        #endregion

        #region Fields

        // Parameters of the AR(1)
        private double m_A1; // Parameter a_1
        private double m_Mu; // Mean

        // Variance
        private double m_Var;

        // A field for keeping the transformed data
        private double[] m_Data;

        #endregion


        /*
         * -- AR(1) model --
         *
         * Data Y[t]:
         *     (Y[t] − μ) = a_1(Y[t−1] − μ) + E[t]
         *
         * where E[t] is 'white noise':
         *     E[t] ~ NIID(0, V)
         *
         * Log-likelihood function:
         *     ln(L) = 0.5*[−(1−a_1^2)/V*(Y[1] − μ)^2 − ln(2π) − ln(V) + ln(1−a_1^2)]
         *             + sum(−0.5*[ln(2π) + ln(V) + (Y[t]−μ−a_1(Y[t−1]−μ))^2/V], t=2..N)
         *
         * This model can be also expressed as:
         *     Y[t] = μ + e[t] + a_1*e[t−1] + a_1^2*e[t−2] + ...
         */

        // Initial display in UI
        public override string ToString()
        {
            return "AR(1)";
        }


        #region Estimation

        // Variance
        protected override double Variance => m_Var;

        // Fit the model
        internal override FitResult FitModel(FitInput input, FitDefinition.FitMethod method)
        {
            // FitInput includes: Y[t] (t=1..N), transformation

            // Check for constant data
            if (input.IsConstantSequence)
            {
                // Constant data gives a zero denominator for the a1 estimate, so no fit is
                // attempted and NaN parameters are reported.
                return InvalidFitResult(input, FitResult.FitStatus.ConstantSequence);
            }

            // Get Data
            m_Data = input.DataTransformed;

            // Initial approximation of parameters
            GetInitialApproximation();
            // Called before the long optimization so the UI stays responsive.
            UIRefresher.RefreshUI();

            // Local optimization
            Optimization(method);

            // Fit result
            // 3 parameters
            List<Parameter> parameters = new List<Parameter>() {
                new Parameter(c_ParameterNameMu, m_Mu),
                new Parameter(c_ParameterNameSigma, Math.Sqrt(m_Var)),
                new Parameter(c_ParameterNameA1, m_A1)
            };

            // Residuals
            double[] residuals = Residuals();

            // Model fit statistics
            // AIC, BIC and log-likelihood
            Collection<Statistic> statistics = new Collection<Statistic>();
            // Exact log-likelihood is reported even for a CSS fit, so statistics of both methods
            // stay comparable.
            double logLikelihood = LogLikelihood();
            statistics.Add(new Statistic(Statistic.StatisticType.LogLikelihood, logLikelihood));
            statistics.Add(new Statistic(Statistic.StatisticType.CondLogLikelihood, ConditionalLogLikelihood()));
            // AIC and BIC count 3 parameters: mu, sigma and a1.
            statistics.Add(Statistic.StatisticAIC(logLikelihood, 3));
            statistics.Add(Statistic.StatisticBIC(logLikelihood, 3, m_Data.Length));

            // Result
            return new FitResult(this, parameters, statistics, input, residuals, FitResult.FitStatus.OK);
        }

        // Invalid FitResult
        private FitResult InvalidFitResult(FitInput input, FitResult.FitStatus status)
        {
            // 3 parameters
            List<Parameter> parameters = new List<Parameter>() {
                new Parameter(c_ParameterNameMu, double.NaN),
                new Parameter(c_ParameterNameSigma, double.NaN),
                new Parameter(c_ParameterNameA1, double.NaN)
            };

            // Statistics

            // AIC, BIC
            Collection<Statistic> statistics = new Collection<Statistic>()
            {
                Statistic.Dummy(Statistic.StatisticType.AIC),
                Statistic.Dummy(Statistic.StatisticType.BIC)
            };

            // Result
            return new FitResult(this, parameters, statistics, input, null, status);
        }

        // Calculate residuals e[t]
        private double[] Residuals()
        {
            int N = m_Data.Length;
            double[] residuals = new double[N];

            // The first residual is scaled by the square root of 1/(1−a1^2), the stationary variance
            // factor, because it has no predecessor; an empty series yields an empty array.
            if (N >= 1)
                residuals[0] = (m_Data[0] - m_Mu) / Math.Sqrt(VarianceFactor());

            for (int t = 1; t < N; t++)
                residuals[t] = m_Data[t] - m_Mu - m_A1 * (m_Data[t - 1] - m_Mu);

            return residuals;
        }

        // Check whether parameters are in the valid range
        private bool Valid()
        {
            return Valid(m_A1, m_Mu, m_Var);
        }

        private bool Valid(double a1, double mu, double var)
        {
            // Applies the data check to every candidate, so an empty series makes every likelihood
            // negative infinity.
            if (m_Data.Count() < 1)
                return false;

            // Parameters a1 must fit to stable interval (-1,1)
            if (!(a1 > -1))
                return false;
            // Bounds are strict: at |a1| = 1 the terms ln(1−a1^2) and 1/(1−a1^2) are undefined.
            if (!(a1 < 1))
                return false;

            // Parameter mu must be a number
            if (double.IsNaN(mu) || double.IsInfinity(mu))
                return false;

            // Variance must be positive
            if (!(var >= 0))
                return false;

            return true;
        }

        // Optimization
        private void Optimization(FitDefinition.FitMethod method)
        {
            // Optimized parameters
            double[] initialValues = { m_A1, m_Mu };

            // Function to optimize
            Func<double[], double> functionOptimized = null;
            // The best variance is recomputed after optimization, so the value written here by
            // each evaluation is discarded.
            double dummyVar; // Dumm variance

            // Log-likelihood with the best variance
            functionOptimized = (phi) =>
            {
                // The method is read inside the lambda, so each evaluation of the objective picks
                // the CSS or MLE likelihood.
                if (method == FitDefinition.FitMethod.CSS)
                {
                    // CSS method
                    return ConditionalLogLikelihoodWithBestVariance(phi[0], phi[1], out dummyVar);
                }
                // MLE method
                return LogLikelihoodWithBestVariance(phi[0], phi[1], out dummyVar);
            };

            // Optimizing class
            Optimizer opt = new Optimizer(2, functionOptimized, initialValues);

            // Optimize
            Tuple<double[], double> xy = opt.Optimize();

            // Set optimized parameters
            m_A1 = xy.Item1[0];
            // The parameter order matches initialValues, { a1, mu }.
            m_Mu = xy.Item1[1];

            // Set variance
            if (method == FitDefinition.FitMethod.CSS)
            {
                // CSS method
                ConditionalLogLikelihoodWithBestVariance(m_A1, m_Mu, out m_Var);
            }
            else
            {
                // MLE method
                LogLikelihoodWithBestVariance(m_A1, m_Mu, out m_Var);
            }
        }

        // Exact log-likelihood function of the AR(1) model
        internal double LogLikelihood(double a1, double mu, double var)
        {
            if (!Valid(a1, mu, var))
                return double.NegativeInfinity;

            int N = m_Data.Length;

            double Sum = 0;
            for (int t = 1; t < N; t++)
            {
                // Same as Y[t]−mu−a1(Y[t−1]−mu), written as Y[t]−a1*Y[t−1]−mu(1−a1).
                double cekane = m_Data[t] - a1 * m_Data[t - 1] - mu * (1 - a1);
                Sum += cekane * cekane;
            }

            // ln(L) = 0.5*[−(1−a_1^2)/V*(Y[1] − μ)^2 − ln(2π) - ln(V) + ln(1−a_1^2)]
            //         + sum(−0.5*[ln(2π) + ln(V) + (Y[t]−μ−a_1(Y[t−1]−μ))^2/V], t=2..N)
            return -0.5 * N * Math.Log(2 * Math.PI * var) + 0.5 * Math.Log(1 - a1 * a1) - 0.5 * (m_Data[0] - mu) * (m_Data[0] - mu) * (1 - a1 * a1) / var
                    - 0.5 * Sum / var;
        }

        // Exact log-likelihood function
        internal double LogLikelihood()
        {
            return LogLikelihood(m_A1, m_Mu, m_Var);
        }

        // Conditional log-likelihood function of the AR(1) model
        internal double ConditionalLogLikelihood(double a1, double mu, double var)
        {
            if (!Valid(a1, mu, var))
                return double.NegativeInfinity;

            int N = m_Data.Length;

            double Sum = 0;
            for (int t = 1; t < N; t++)
            {
                double cekane = m_Data[t] - a1 * m_Data[t - 1] - mu * (1 - a1);
                Sum += cekane * cekane;
            }

            // Conditions on Y[1], so only N−1 terms contribute and the stationary term for the
            // first value is dropped.
            return -0.5 * (N - 1) * Math.Log(2 * Math.PI * var) - 0.5 * Sum / var;
        }

        // Conditional log-likelihood function
        internal double ConditionalLogLikelihood()
        {
            return ConditionalLogLikelihood(m_A1, m_Mu, m_Var);
        }

        // Exact log-likelihood function with best variance
        internal double LogLikelihoodWithBestVariance(double a1, double mu, out double var)
        {
            // NaN is left in var when the parameters are rejected.
            var = double.NaN;

            // A variance of 1 only passes the variance check; the real variance is derived below.
            if (!Valid(a1, mu, 1))
                return double.NegativeInfinity;

            int N = m_Data.Length;

            // Compute sum of e^2
            double Sum = (1 - a1 * a1) * (m_Data[0] - mu) * (m_Data[0] - mu);
            for (int t = 1; t < N; t++)
            {
                double residual = m_Data[t] - a1 * m_Data[t - 1] - mu * (1 - a1);
                Sum += residual * residual;
            }

            // This term adds ln(1−a1^2) to the likelihood through the minus sign in the return.
            double Lnva1 = -Math.Log(1 - a1 * a1);
            // A perfect fit would give ln(0); a tiny positive variance keeps the likelihood finite
            // and very large.
            if (Sum < Double.Epsilon)
            {
                var = 4e-323;
            }
            else
            {
                // Variance
                var = Sum / N;
            }

            // ln(L) = -0.5*[N(ln(2π) + ln(V) + 1) - ln(1 - a_1^2)]
            return -0.5 * (N * (Math.Log(2 * Math.PI * var) + 1) + Lnva1);
        }

        // Conditional log-likelihood function with best variance
        internal double ConditionalLogLikelihoodWithBestVariance(double a1, double mu, out double var)
        {
            var = double.NaN;

            if (!Valid(a1, mu, 1))
                return double.NegativeInfinity;

            int N = m_Data.Length;

            // Compute sum of e^2
            double Sum = 0;
            for (int t = 1; t < N; t++)
            {
                double residual = m_Data[t] - a1 * m_Data[t - 1] - mu * (1 - a1);
                Sum += residual * residual;
            }

            if (Sum < Double.Epsilon)
            {
                var = 4e-323;
            }
            else
            {
                // Variance
                var = Sum / (N - 1);
            }

            // ln(L) = -0.5(N−1)ln(2π) − 0.5(N−1)ln(V) − 0.5(Sum(ek)^2, k=2..N)/V
            return -0.5 * (N - 1) * (Math.Log(2 * Math.PI * var) + 1);
        }

        // Initial approximation of the parameters
        private void GetInitialApproximation()
        {
            // Moment estimates: the sample mean for mu and the lag-1 autocorrelation for a1.
            int N = m_Data.Count();

            // Mu
            double Sum_Y = m_Data.Sum();
            m_Mu = Sum_Y / N;

            // a1
            double denominator = m_Data.Sum(x => (x - m_Mu) * (x - m_Mu));

            double numerator = 0;
            for (int t = 1; t < N; t++)
                numerator += (m_Data[t] - m_Mu) * (m_Data[t - 1] - m_Mu);

            // Example: data 1,2,3 gives mu 2, denominator 2, numerator 0, so a1 = 0.
            m_A1 = (numerator / (N - 1)) / (denominator / N);

            // Variance using approximated parameters
            m_Var = denominator / (N - 1) / VarianceFactor();

            // Ensure that parameters are valid
            if (!Valid())
            {
                // An a1 outside (−1,1) would make the likelihood negative infinity at the start,
                // so the search begins from white noise.
                m_A1 = 0;
                m_Var = 1;
            }
        }

        // Factor multiplicating the variance denominator/N (inverse ACF(0))
        private double VarianceFactor()
        {
            // Example: a1 = 0.5 gives 1/0.75 ≈ 1.333; undefined at |a1| = 1.
            return 1 / (1 - m_A1 * m_A1);
        }

        // Set fitted parameters
        internal override void SetParameters(List<Parameter> parameters)
        {
            m_A1 = Parameter.GetParameter(parameters, c_ParameterNameA1);
            // Sigma is stored as a standard deviation and squared here, so m_Var stays a variance.
            m_Mu = Parameter.GetParameter(parameters, c_ParameterNameMu); ;

            double sigma = Parameter.GetParameter(parameters, c_ParameterNameSigma);
            m_Var = sigma * sigma;
        }
        #endregion

        /* 
           AR(1) Model
            
           Estimated Model:

              Y[t] − Mu = A1*(Y[t−1] − Mu) + e[t]
              var(e[t]) = Sigma^2

           How to generate a future path Y[t] for t =N + 1, N + 2, N + 3, N + 4 ... (forward generation):

              Y[N + 1] = Mu + A1*(Y[N] − Mu) + e[N + 1]

              Y[N + 2] = Mu + A1*(Y[N + 1] − Mu) + e[N + 2]

              For the general case where t ≥ N + 1 we have:
                 Y[t] = Mu + A1*(Y[t − 1] − Mu) + e[t]

           How to generate a history path Y[t] for t = N, N − 1, N − 2 ... (backward generation):

              Y[N - 1] = Mu + (Y[N] − Mu)/A1

              Y[N - 2] = Mu + (Y[N - 1] − Mu)/A1

              For the general case where t ≤ N - 1 we have:
                 Y[t] = Mu + (Y[t + 1] − Mu)/A1

              If A1 = 0, then Y[t] = Mu.
        */

        public override int MinimumSyncLength
        {
            get
            {
                return StartUpValuesAR1.MIN_SYNC_LENGTH;
            }
        }

        public override double[] GenerateTimeSeriesBackward(double[] input, int N)
        {
            // N+1 slots; Y[N] holds the given value and is removed by Take(N).
            double[] Y = new double[N + 1];

            if (input.Length < 1)
                throw new ArgumentException("Not enough values for generating time series", "input");

            Y[N] = input[0];

            // Dividing by a1 is impossible here, so the history is flat at mu.
            if (m_A1 == 0)
            {
                for (int t = N - 1; t >= 0; --t)
                    Y[t] = m_Mu;
            }
            else
            {
                for (int t = N - 1; t >= 0; --t)
                {
                    // Inverts the recursion without noise; for |a1| < 1 the values move away from
                    // mu geometrically.
                    Y[t] = (Y[t + 1] - m_Mu) / m_A1 + m_Mu;
                }
            }

            // Returns the N earlier values, oldest first.
            return Y.Take(N).ToArray();
        }

        // Generated data
        internal override GenerateData.GeneratedData GenerateData(StartParameters.ModelSpecificStartUpValues startValues, int numPoints, int seed, DataTransformations dataTransformations,
                                                                  int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
        {
            var startUpValuesAR1 = (StartUpValuesAR1)startValues;

            // The native generator takes sigma, not variance, and starts from the last
            // synchronization value.
            return Galvator.DT.Native.TimesSeries.GenerateData.AR1(m_Mu, Math.Sqrt(m_Var), m_A1, startUpValuesAR1.Y_N1,
                                    numPoints, seed, dataTransformations,
                                    numPathsToGenerate, calculateStats, xValues, pValues);
        }

        // Generate data using specified parameters
        internal override GenerateData.GeneratedData GenerateDataWithAtRiskParameters(double[] atRiskParameters, int numPoints, int seed, DataTransformations dataTransformations,
                                                                                      int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
        {
            // Order is fixed: mu, sigma, a1, start value, as written by ParameterListAtRisk.
            return Galvator.DT.Native.TimesSeries.GenerateData.AR1(atRiskParameters[0], atRiskParameters[1], atRiskParameters[2],
                                    atRiskParameters[3], // Start value Y_N1
                                    numPoints, seed, dataTransformations,
                                    numPathsToGenerate, calculateStats, xValues, pValues);
        }

        #region Prediction

        // Make point forecast from R0 on
        protected override double[] MakePointForecast(int length, StartParameters.ModelSpecificStartUpValues startValues)
        {
            // Synchronization data
            StartUpValuesAR1 startUpValuesAR1 = (StartUpValuesAR1)startValues;

            // point forecast
            int L_ = length + 1;
            double[] Y_ = new double[L_]; // point prediction

            // Constant term of the recursion: Y[i] = a1*Y[i−1] + mu(1−a1).
            double m_A1_M1 = m_Mu * (1 - m_A1);

            Y_[0] = startUpValuesAR1.Y_N1;
            for (int i = 1; i < L_; i++)
            {
                // Example: mu 10, a1 0.5, start 14 gives 12, 11, 10.5.
                Y_[i] = m_A1 * Y_[i - 1] + m_A1_M1;
            }

            // The start value is dropped, so the result has exactly length forecasts.
            return Y_.Skip(1).ToArray<double>();
        }

        protected override double[] MakePsi(int length)
        {
            int L_ = length + 1;
            double[] Psi = new double[L_]; // psi weights

            // Psi[0] stays 0 and Psi[1] = 1, so the returned weights are 1, a1, a1^2, …
            if (L_ > 1)
                Psi[1] = 1;
            for (int i = 1; i < L_; i++)
            {
                // Psi_j = A1*Psi_j-1
                Psi[i] += m_A1 * Psi[i - 1];
            }

            return Psi.Skip(1).ToArray<double>();
        }
        #endregion

        /// <summary>
        /// The start value at index 3 is not stored; it comes from the synchronization data.
        /// </summary>
        internal override void SetAtRiskParameters(double[] parameters)
        {
            // 0 = Mu; 1 = Sigma; 2 = a1; 3 = start value
            m_Mu = parameters[0];
            m_Var = parameters[1] * parameters[1];
            m_A1 = parameters[2];
        }

        // Serializer of the model (N0XML) - for initial values that will be used in VBA functions so they are fixed
        internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
        {
            // Sigma goes out as sqrt(m_Var), matching how SetAtRiskParameters squares it back.
            StartUpValuesAR1 startUpValues = (StartUpValuesAR1)startValues;

            return new double[]
            {
                m_Mu,
                Math.Sqrt(m_Var),
                m_A1,
                startUpValues.Y_N1
            };
        }

        // Serializer of the model (XMLN0) - refit flag is true
        internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
        {
            StartUpValuesAR1 startUpValues = (StartUpValuesAR1)startValues;

            return new double[]
            {
                Parameter.GetParameter(parameters, c_ParameterNameMu),
                Parameter.GetParameter(parameters, c_ParameterNameSigma),
                Parameter.GetParameter(parameters, c_ParameterNameA1),
                startUpValues.Y_N1
            };
        }

        // Synchronization data
        private class StartUpValuesAR1 : StartParameters.ModelSpecificStartUpValues
        {
            public const int MIN_SYNC_LENGTH = 1;

            internal double Y_N1 { get; private set; }

            internal StartUpValuesAR1(double[] synchronizationData)
            {
                int N = synchronizationData.Length;
                if (N < 1)
                    throw new ArgumentException("Invalid synchronization data.");
                // Only the last observed value is needed to start an AR(1).
                Y_N1 = synchronizationData[N - 1];
            }
        }

        internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
        {
            return new StartUpValuesAR1(synchronizationData);
        }

        // AtRisk function info - used in InterProcExchange
        public override ParameterInfo[] AtRiskParametersInfo()
        {
            // The order here must match the array layout used in ParameterListAtRisk and
            // SetAtRiskParameters.
            return new ParameterInfo[]
            {
                // name, initial value,  leftBoundary, rightBoundary, discrete (for UI only - no functional impact)
                new ParameterInfo(c_ParameterNameMu, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameSigma, 0.05,new DomainLimit(0, true), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameA1, 0.25, new DomainLimit(-1, false), new DomainLimit(1, false), true),
                new ParameterInfo(c_ParameterNameR0, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), false)
            };
        }

        public override string FunctionNameAtRisk
        {
            get
            {
                return c_FunctionAtRisk;
            }
        }
    }
}
