/*
 * Fits a second-order autoregressive model, Y_t − μ = a1(Y_{t−1} − μ) + a2(Y_{t−2} − μ) + ε_t, to
 * the transformed input, and simulates or forecasts from the result. FitModel seeds a1, a2, μ and
 * the variance from sample autocorrelations. It then optimizes a1, a2 and μ with the variance
 * profiled out, using the exact likelihood for MLE or the conditional one for CSS, and reports
 * parameters, standardized residuals and likelihood statistics. The fields m_A1, m_A2, m_Mu and
 * m_Var are shared state read by residuals, generation, forecasting and parameter export, and
 * SetParameters or SetAtRiskParameters can replace them. Start-up values are the last two
 * synchronization points.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using static Galvator.DT.Core.FitLib;
using static Galvator.DT.Native.TimesSeries;
using TimesSeries = Galvator.DT.Native.TimesSeries;

namespace Galvator.DT.TimeSeries
{
    public class ModelAR2 : ModelARMA
    {
        // function names used in @RISK, used in instance method 'FunctionNameAtRisk'
        private const string c_FunctionAtRisk = "RiskAR2";

        private const string c_ParameterNameMu = "μ";
        private const string c_ParameterNameSigma = "σ";
        private const string c_ParameterNameA1 = "a1";
        private const string c_ParameterNameA2 = "a2";
        private const string c_ParameterNameR0 = "Y0";
        private const string c_ParameterNameR1 = "Y-1";

        public override string ToString()
        {
            return "AR(2)";
        }

        #region Fitting

        private double m_A1;
        private double m_A2;
        private double m_Mu;
        private double m_Var;
        /// <summary>
        /// Set from the transformed input by FitModel; Valid, the likelihoods and Residuals all
        /// read it, so they assume a fit has begun.
        /// </summary>
        private double[] m_Data;

        protected override double Variance => m_Var;

        internal override FitResult FitModel(FitInput input, FitDefinition.FitMethod method)
        {
            // A constant series returns a NaN result immediately and leaves the fitted fields
            // unchanged.
            if (input.IsConstantSequence) {
                return InvalidFitResult(input, FitResult.FitStatus.ConstantSequence);
            }

            // m_Data must be assigned before GetInitialApproximation, because the seed and its
            // Valid check both read it.
            m_Data = input.DataTransformed;
            GetInitialApproximation();           
            UIRefresher.RefreshUI();

            Optimization(method);

            List<Parameter> param = new List<Parameter>
            {
                new Parameter(c_ParameterNameMu, m_Mu),
                new Parameter(c_ParameterNameSigma, Math.Sqrt(m_Var)),
                new Parameter(c_ParameterNameA1, m_A1),
                new Parameter(c_ParameterNameA2, m_A2)
            };

            // Residuals reads the optimized fields, so it has to run after Optimization.
            double[] res = Residuals();

            Collection<Statistic> stat = new Collection<Statistic>();
            // The exact likelihood feeds AIC and BIC even when the method is CSS; the conditional
            // value is reported as a separate statistic.
            double maxLogLikelihood = LogLikelihood();
            stat.Add(new Statistic(Statistic.StatisticType.LogLikelihood, maxLogLikelihood));
            stat.Add(new Statistic(Statistic.StatisticType.CondLogLikelihood, ConditionalLogLikelihood()));
            // AIC = 2·4 − 2·logL, so logL = −100 gives 208; BIC replaces 2·4 with ln(n)·4.
            stat.Add(Statistic.StatisticAIC(maxLogLikelihood, 4));   // mu, sigma, a1, a2
            stat.Add(Statistic.StatisticBIC(maxLogLikelihood, 4, m_Data.Length));   // mu, sigma, a1, a2

            return new FitResult(this, param, stat, input, res, FitResult.FitStatus.OK);
        }

        /// <summary>
        /// Builds a result with NaN parameters, NaN AIC and BIC placeholders and no residuals;
        /// Statistic ranks NaN values below every real fit.
        /// </summary>
        private FitResult InvalidFitResult(FitInput input, FitResult.FitStatus status)
        {
            List<Parameter> param = new List<Parameter> { 
                    new Parameter(c_ParameterNameMu, double.NaN), 
                    new Parameter(c_ParameterNameSigma, double.NaN),
                    new Parameter(c_ParameterNameA1, double.NaN), 
                    new Parameter(c_ParameterNameA2, double.NaN),
                };

            Collection<Statistic> stat = new Collection<Statistic> { 
                    Statistic.Dummy(Statistic.StatisticType.AIC),
                    Statistic.Dummy(Statistic.StatisticType.BIC)
                };

            return new FitResult(this, param, stat, input, null, status);
        }

        //The formula for standardized residuals is given in Brockwell, P.J., and Davis, R.A. (1996), "Introduction to Time Series and Forecasting", Springer-Verlag p.256
        private double[] Residuals()
        {
            // All residuals are on the innovation scale, so the first two are scaled to match the
            // raw innovations used from t = 2 on. An empty series returns an empty array.
            int length = m_Data.Length;
            double[] res = new double[length];
            if(length >= 1)
            {
                // The first residual is standardized by the square root of the stationary variance
                // factor instead of a one-step prediction error.
                res[0] = (m_Data[0] - m_Mu) / Math.Sqrt(VarianceFactor());
            }
            if (length >= 2)
            {
                // u2 is the best linear prediction of Y1 from Y0, using the lag-one
                // autocorrelation ρ1 = a1/(1 − a2).
                double u2 = (m_Data[0] - m_Mu) * m_A1 / (1 - m_A2);
                double u3 = m_A1 / (1 - m_A2);
                // 1 + u3 equals the one-step prediction variance of Y1 divided by σ², that is 1/(1
                // − a2²); with a2 = 0 it reduces to 1, as in AR(1).
                u3 = (1 - u3 * u3) * m_A2 * m_A2 * VarianceFactor();
                res[1] = (m_Data[1] - m_Mu - u2) / Math.Sqrt(1 + u3);
            }
            for(int t = 2; t < length; ++t)
            {
                res[t] = m_Data[t] - m_Mu - m_A1 * (m_Data[t - 1] - m_Mu) - m_A2 * (m_Data[t - 2] - m_Mu);
            }
            return res;
        }

        private bool Valid()
        {
            return Valid(m_A1, m_A2, m_Mu, m_Var);
        }

        /// <summary>
        /// Checks that the series has at least two points, that (a1, a2) lies inside the AR(2)
        /// stationarity triangle, that μ is finite and that var ≥ 0. The negated comparisons also
        /// reject NaN. For example, a1 = 0.5 and a2 = 0.4 pass, but a2 = 0.6 fails a2 &lt; 1 − a1.
        /// </summary>
        private bool Valid(double a1, double a2, double mu, double var)
        {
            if (m_Data.Count() < 2)
                return false;
            if (!(a2 > -1))
                return false;
            if (!(a2 < a1 + 1))
                return false;
            if (!(a2 < -a1 + 1))
                return false;
            if (Double.IsNaN(mu) || double.IsInfinity(mu))
                return false;
            if (!(var >= 0))
                return false;
            return true;
        }

        /// <summary>
        /// The optimizer works only on a1, a2 and μ, because the variance is profiled out inside
        /// the objective; points that fail Valid score −∞.
        /// </summary>
        private void Optimization(FitDefinition.FitMethod method)
        {
            double dummyVar; // we don't use the sigma value optimized in ConditionalLogLikelihoodWithBestVariance()

            double[] initialPoint = new double[] { m_A1, m_A2, m_Mu };
            // The method is tested on every evaluation, and any value other than CSS uses the
            // exact likelihood.
            Func<double[], double> function = (double[] phi) => method == FitDefinition.FitMethod.CSS ?
                                                                ConditionalLogLikelihoodWithBestVariance(phi[0], phi[1], phi[2], out dummyVar) :
                                                                LogLikelihoodWithBestVariance(phi[0], phi[1], phi[2], out dummyVar);
            var opt = new Optimizer(3, function, initialPoint);
        
            Tuple<double[], double> values = opt.Optimize();
            m_A1 = values.Item1[0];
            m_A2 = values.Item1[1];
            m_Mu = values.Item1[2];
            // The lambda discards its variance output, so the best variance is recomputed here at
            // the optimum to fill m_Var.
            if (method == FitDefinition.FitMethod.CSS) {
                ConditionalLogLikelihoodWithBestVariance(m_A1, m_A2, m_Mu, out m_Var);
            }
            else { 
                LogLikelihoodWithBestVariance(m_A1, m_A2, m_Mu, out m_Var);
            }
        }

        // Log-likelihood, formula from the last pages in Brockwell, P.J., and Davis, R.A. (1991), "Time Series: Theory and Methods", Springer
        internal double LogLikelihood(double a1, double a2, double mu, double var)
        {
            if (!Valid(a1, a2, mu, var)) { 
                return Double.NegativeInfinity;
            }

            int n = m_Data.Length;
            double s = 0;
            for (int i = 2; i < n; ++i)
            {
                double cur = m_Data[i] - a1 * m_Data[i - 1] - a2 * m_Data[i - 2] - mu * (1 - a1 - a2);
                s += cur * cur;
            }
            return -0.5 * n * Math.Log(2 * Math.PI * var) + 0.5 * Math.Log((1 + a2) * (1 + a2) * ((1 - a2) * (1 - a2) - a1 * a1))
                    - 0.5 * (1 + a2) * ((1 - a2) * ((m_Data[0] - mu) * (m_Data[0] - mu) + (m_Data[1] - mu) * (m_Data[1] - mu)) - 2 * a1 * (m_Data[0] - mu) * (m_Data[1] - mu)) / var
                    - 0.5 * s / var;
        }

        internal double LogLikelihood()
        {
            return LogLikelihood(m_A1, m_A2, m_Mu, m_Var);
        }


        // conditional LogLikelihood
        internal double ConditionalLogLikelihood(double a1, double a2, double mu, double var)
        {
            if (!Valid(a1, a2, mu, var)) { 
                return Double.NegativeInfinity;
            }

            int n = m_Data.Length;
            double s = 0;
            for (int i = 2; i < n; ++i)
            {
                double cur = m_Data[i] - a1 * m_Data[i - 1] - a2 * m_Data[i - 2] - mu * (1 - a1 - a2);
                s += cur * cur;
            }
            return -0.5 * (n - 2) * Math.Log(2 * Math.PI * var) - 0.5 * s / var;
        }

        internal double ConditionalLogLikelihood()
        {
            return ConditionalLogLikelihood(m_A1, m_A2, m_Mu, m_Var);
        }


        /// <summary>
        /// s adds the stationary quadratic form of the first two points to the innovation sum.
        /// Maximizing over the variance gives var = s/n, and substituting it back yields the closed
        /// form returned. Valid is called with var = 1, so only a1, a2, μ and the length are
        /// checked.
        /// </summary>
        internal double LogLikelihoodWithBestVariance(double a1, double a2, double mu, out double var)
        {
            var = Double.NaN;
            if (!Valid(a1, a2, mu, 1)) { 
                return Double.NegativeInfinity;
            }

            int n = m_Data.Length;
            double s = (1 + a2) * ((1 - a2) * ((m_Data[0] - mu) * (m_Data[0] - mu) + (m_Data[1] - mu) * (m_Data[1] - mu)) - 2 * a1 * (m_Data[0] - mu) * (m_Data[1] - mu));
            for (int i = 2; i < n; ++i)
            {
                double cur = m_Data[i] - a1 * m_Data[i - 1] - a2 * m_Data[i - 2] - mu * (1 - a1 - a2);
                s += cur * cur;
            }
            double logdet = -Math.Log((1 + a2) * (1 + a2) * ((1 - a2) * (1 - a2) - a1 * a1));  //log det of covariance matrix
            // A near-zero s is clamped to a tiny subnormal variance so that the logarithm stays
            // finite instead of reaching −∞.
            var = (s < double.Epsilon) ? 4e-323 : s / n;
            return -0.5 * (n * (Math.Log(2 * Math.PI * var) + 1) + logdet);
        }

        internal double ConditionalLogLikelihoodWithBestVariance(double a1, double a2, double mu, out double var)
        {
            var = Double.NaN;
            if (!Valid(a1, a2, mu, 1)) { 
                return Double.NegativeInfinity;
            }

            int n = m_Data.Length;
            double s = 0;
            for (int i = 2; i < n; ++i)
            {
                double cur = m_Data[i] - a1 * m_Data[i - 1] - a2 * m_Data[i - 2] - mu * (1 - a1 - a2);
                s += cur * cur;
            }
            // The divisor n − 2 matches the number of innovations summed; with n = 2, s is 0 and
            // the clamp applies, so no division by zero occurs.
            var = (s < double.Epsilon) ? 4e-323 : s / (n - 2);
            return -0.5 * (n - 2) * (Math.Log(2 * Math.PI * var) + 1);
        }

        /// <summary>
        /// Yule–Walker seed: r1 and r2 are the lag-1 and lag-2 sample autocorrelations, each
        /// averaged over its own count (n − 1, n − 2) and divided by the sample variance d/n. For
        /// example, r1 = 0.5 and r2 = 0.1 give a1 = 0.5·0.9/0.75 = 0.6 and a2 = (0.1 − 0.25)/0.75 =
        /// −0.2.
        /// </summary>
        private void GetInitialApproximation()
        {
            //Approximating the process with an AR(2) process
            int n = m_Data.Count();
            double sum = m_Data.Sum();
            m_Mu = sum / n;

            double d = m_Data.Sum((double x) => (x - m_Mu) * (x - m_Mu)); //S(0) where S(i) = sum(x[0..i]*x[i..n-1])

            double si1 = (n >= 2) ? (m_Data[1] - m_Mu) * (m_Data[0] - m_Mu) : 0;
            double si2 = 0;
            for (int i = 2; i < n; ++i)
            {
                si1 += (m_Data[i] - m_Mu) * (m_Data[i - 1] - m_Mu);
                si2 += (m_Data[i] - m_Mu) * (m_Data[i - 2] - m_Mu);
            }
            double r1 = si1 / (n - 1) / (d / n);
            double r2 = si2 / (n - 2) / (d / n);
            m_A1 = r1 * (1 - r2) / (1 - r1 * r1);
            m_A2 = (r2 - r1 * r1) / (1 - r1 * r1);
            // VarianceFactor reads the new m_A1 and m_A2, so it must follow them. With a1 = 0.6
            // and a2 = −0.2 the factor is 1.2/(0.8·1.08) ≈ 1.389, so σ² is the sample variance
            // divided by about 1.389.
            m_Var = d / (n - 1) / VarianceFactor();
            if(m_Var <= 0)
            {
                m_Var = 0.0001; 
            }

            // An unusable seed falls back to white noise with μ kept. This covers a non-stationary
            // pair and also NaN, which n = 2 produces by dividing si2 = 0 by zero.
            if (!Valid())
            {
                m_A1 = 0;
                m_A2 = 0;
                m_Var = 1;
            }
        }

        /// <summary>
        /// Ratio γ(0)/σ² of the stationary AR(2) variance to the innovation variance, using the
        /// current fields; it is positive inside the triangle that Valid checks.
        /// </summary>
        private double VarianceFactor()
        {
            return (1 - m_A2) / ((1 + m_A2) * ((1 - m_A2) * (1 - m_A2) - m_A1 * m_A1));
        }

        #endregion

        #region Parameters

        /// <summary>
        /// Parameters are looked up by name, and σ is squared into m_Var; m_Data is not touched.
        /// </summary>
        internal override void SetParameters(List<Parameter> parameters)
        {
            m_A1 = Parameter.GetParameter(parameters, c_ParameterNameA1);
            m_A2 = Parameter.GetParameter(parameters, c_ParameterNameA2);
            m_Mu = Parameter.GetParameter(parameters, c_ParameterNameMu);
            double sigma = Parameter.GetParameter(parameters, c_ParameterNameSigma);
            m_Var = sigma * sigma;
        }

        #endregion

        #region Generation

        public override int MinimumSyncLength { get { return ModelAR2.StartUpValuesAR2.MIN_SYNC_LENGTH; } }

        /// <summary>
        /// Inverts the recursion to produce N values that precede input[0] and input[1], earliest
        /// first, solving each step for the older term. Only the first two inputs are used, and N =
        /// 0 returns an empty array.
        /// </summary>
        public override double[] GenerateTimeSeriesBackward(double[] input, int N)
        {
            double[] res = new double[N + 2];
            if (input.Length < 2) {
                throw new ArgumentException("Not enough values for generating time series", "input");
            }

            res[N + 1] = input[1];
            res[N] = input[0];

            // When a2 is 0 the step reduces to AR(1) inversion. For example, a1 = 0.5, μ = 0 and
            // input[0] = 1 give 2, then 4, moving backward. When a1 is also 0, every earlier value
            // is μ.
            if (m_A2 == 0) {
                if (m_A1 == 0) {
                    for (int i = N - 1; i >= 0; i--) {
                        res[i] = m_Mu;
                    }
                }
                else {
                    for (int i = N - 1; i >= 0; i--) {
                        res[i] = (res[i + 1] - m_Mu) / m_A1 + m_Mu;
                    }
                }
            }
            else {
                for (int i = N - 1; i >= 0; i--) {
                    res[i] = (res[i + 2] - m_Mu - m_A1 * (res[i + 1] - m_Mu)) / m_A2 + m_Mu;
                }
            }
            return res.Take(N).ToArray(); 
        }

        internal override TimesSeries.GenerateData.GeneratedData GenerateData(StartParameters.ModelSpecificStartUpValues startValues, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
        {
            // The cast throws if the start-up values come from a different model type.
            ModelAR2.StartUpValuesAR2 startUps = (ModelAR2.StartUpValuesAR2)startValues;

            return TimesSeries.GenerateData.AR2(m_Mu, Math.Sqrt(m_Var), m_A1, m_A2, startUps.Y_N1, startUps.Y_N2, 
                                                numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
        }

        internal override TimesSeries.GenerateData.GeneratedData GenerateDataWithAtRiskParameters(double[] atRiskParameters, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
        {
            // The flat array order is μ, σ, a1, a2, Y_N1, Y_N2, which is the same order that
            // ParameterListAtRisk returns and AtRiskParametersInfo lists.
            return TimesSeries.GenerateData.AR2(atRiskParameters[0], atRiskParameters[1], atRiskParameters[2], atRiskParameters[3],
                                        atRiskParameters[4], atRiskParameters[5], numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
        }

        /// <summary>
        /// Runs the recursion with zero innovations from the last two synchronization values, using
        /// u = μ(1 − a1 − a2) as the intercept. For example, μ = 10, a1 = 0.5, a2 = 0.2, Y_N2 = 9
        /// and Y_N1 = 11 give u = 3 and a first forecast of 5.5 + 1.8 + 3 = 10.3.
        /// </summary>
        protected override double[] MakePointForecast(int length, StartParameters.ModelSpecificStartUpValues startValues)
        {
            ModelAR2.StartUpValuesAR2 startUps = (ModelAR2.StartUpValuesAR2)startValues;

            int totalLength = length + 2;
            double[] sequence = new double[totalLength];
            double u = m_Mu * (1 - m_A1 - m_A2);
            sequence[0] = startUps.Y_N2;
            sequence[1] = startUps.Y_N1;
            for (int i = 2; i < totalLength; i++)
            {
                sequence[i] = m_A1 * sequence[i - 1] + m_A2 * sequence[i - 2] + u;
            }
            return sequence.Skip(2).ToArray();
        }

        /// <summary>
        /// Computes the ψ weights of the moving-average form: ψ0 = 1 and ψj = a1·ψ(j−1) +
        /// a2·ψ(j−2), with the two leading zeros serving as the earlier terms. For example, a1 =
        /// 0.5 and a2 = 0.2 give 1, 0.5, 0.45.
        /// </summary>
        protected override double[] MakePsi(int length)
        {
            int totalLength = length + 2;
            double[] sequence = new double[totalLength];
            if(totalLength > 2)
            {
                sequence[2] = 1;
            }
            for(int i = 2; i < totalLength; i++)
            {
                // The += keeps the seeded 1 at index 2, because both earlier slots are zero there.
                sequence[i] += m_A1 * sequence[i - 1] + m_A2 * sequence[i - 2];
            }
            return sequence.Skip(2).ToArray();
        }

        #endregion

        #region AtRisk functions

        internal override void SetAtRiskParameters(double[] parameters)
        {
            m_Mu = parameters[0];
            // The second element is σ and is stored squared as the variance.
            m_Var = parameters[1] * parameters[1];
            m_A1 = parameters[2];
            m_A2 = parameters[3];
        }

        internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
        {
            ModelAR2.StartUpValuesAR2 startUps = (ModelAR2.StartUpValuesAR2)startValues;
            // Y_N1, the last value, comes before Y_N2, matching the Y0 then Y-1 order in
            // AtRiskParametersInfo.
            return new double[]{ m_Mu, Math.Sqrt(m_Var), m_A1, m_A2, startUps.Y_N1, startUps.Y_N2};
        }

        internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
        {
            ModelAR2.StartUpValuesAR2 startUps = (ModelAR2.StartUpValuesAR2)startValues;
            return new double[] { Parameter.GetParameter(parameters, c_ParameterNameMu),
                                   Parameter.GetParameter(parameters, c_ParameterNameSigma),
                                   Parameter.GetParameter(parameters, c_ParameterNameA1), 
                                   Parameter.GetParameter(parameters, c_ParameterNameA2), startUps.Y_N1, startUps.Y_N2};
        }
        
        internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
        {
            return new ModelAR2.StartUpValuesAR2(synchronizationData);
        }

        #endregion

        #region AtRisk References

        public override ParameterInfo[] AtRiskParametersInfo()
        {
            // Entries follow the flat parameter order; the a1 and a2 ranges enclose the
            // stationarity triangle that Valid checks, but not every pair inside them is
            // stationary.
            return new ParameterInfo[]
                        { new ParameterInfo(c_ParameterNameMu, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), true), 
                          new ParameterInfo(c_ParameterNameSigma, 0.05, new DomainLimit(0, true), DomainLimit.PositiveInfinity(), true),
                          new ParameterInfo(c_ParameterNameA1, 0.25, new DomainLimit(-2, false), new DomainLimit(2, false), true),
                          new ParameterInfo(c_ParameterNameA2, 0.35, new DomainLimit(-1, false), new DomainLimit(1, false), true),
                          new ParameterInfo(c_ParameterNameR0, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), false),
                          new ParameterInfo(c_ParameterNameR1, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), false)
                        };
        }

        public override string FunctionNameAtRisk
        {
            get { return c_FunctionAtRisk; }
        }

        #endregion

        #region Start up Values type

        /// <summary>
        /// Stores the last two synchronization values; MIN_SYNC_LENGTH matches the length check in
        /// the constructor.
        /// </summary>
        class StartUpValuesAR2 : StartParameters.ModelSpecificStartUpValues
        {
            public const int MIN_SYNC_LENGTH = 2;

            internal double Y_N1 { get; private set; }
            internal double Y_N2 { get; private set; }

            //Constructor
            internal StartUpValuesAR2(double[] synchronizationData)
            {
                int n = synchronizationData.Length;

                if (n < 2) {
                    throw new ArgumentException("Invalid synchronization data.");
                }

                // Y_N1 is the most recent value and Y_N2 the one before it; earlier
                // synchronization values are ignored.
                Y_N1 = synchronizationData[n - 1];
                Y_N2 = synchronizationData[n - 2];
            }
        }

        #endregion
    }
}
