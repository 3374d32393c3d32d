/*
 * Fits, simulates and forecasts a mean-shifted ARMA(1,1) series y_t - μ = a1(y_{t-1} - μ) + ε_t +
 * b1 ε_{t-1}. FitModel stores the transformed data in m_Data and seeds μ, a1 and σ² from sample
 * moments. It then refines a1 and b1 by conditional sum of squares with μ fixed, then a1, b1 and μ
 * together by the chosen method, with the innovation variance solved in closed form rather than
 * searched. The exact likelihood comes from a two-state Kalman filter started at the stationary
 * covariance, and the conditional one from a residual recursion started at zero. The fields m_Mu,
 * m_Var, m_A1 and m_B1 are shared by the fit, forecast, simulation and at-risk members, and
 * at-risk arrays use one six-slot order: μ, σ, a1, b1, last observation, last innovation.
 */
using static Galvator.DT.Core.FitLib;
using static Galvator.DT.Native.TimesSeries;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Holds one set of parameters at a time; Valid and the four likelihood methods read m_Data, so
    /// FitModel must have set it before they are called.
    /// </summary>
    public class ModelAR1MA1 : ModelARMA
    {
        # region Constants
        /// <summary>
        /// Name returned by FunctionNameAtRisk.
        /// </summary>
        private const string c_FunctionAtRisk = "RiskARMA11";
        #endregion

        # region Parameter names
        /// <summary>
        /// Keys for storing and looking up values in Parameter lists and at-risk info; σ is the
        /// square root of the stored variance, and Y0 and ε0 label the last observation and last
        /// innovation used as start values.
        /// </summary>
        internal const string c_ParameterNameMu = "μ";
        internal const string c_ParameterNameSigma = "σ";
        internal const string c_ParameterNameA1 = "a1";
        internal const string c_ParameterNameB1 = "b1";
        internal const string c_ParameterNameR0 = "Y0";
        internal const string c_ParameterNameE0 = "ε0";
        #endregion Parameter names

        #region Variables
        /// <summary>
        /// AR coefficient; fitting rejects values outside the open interval (-1, 1).
        /// </summary>
        private double m_A1;
        /// <summary>
        /// MA coefficient; only the optimizers reject |b1| &gt;= 1, through Invertible.
        /// </summary>
        private double m_B1;
        /// <summary>
        /// Mean μ, subtracted from the data before filtering.
        /// </summary>
        private double m_Mu;
        /// <summary>
        /// Innovation variance σ²; parameter lists carry σ, so it is squared on the way in and
        /// square-rooted on the way out.
        /// </summary>
        private double m_Var;

        /// <summary>
        /// Transformed fit data, set by FitModel and read by Valid, GetInitialApproximation and the
        /// four likelihood methods.
        /// </summary>
        private double[] m_Data;
        #endregion Variables

        #region Model and specification
        public override String ToString()
        {
            return "ARMA(1,1)";
        }
        public override int MinimumSyncLength
        {
            get { return Constants.min_SYNC_LEN; }
        }
        /// <summary>
        /// Innovation variance σ², not the variance of the series itself, which is larger by
        /// VarianceFactor.
        /// </summary>
        protected override double Variance
        {
            get
            {
                return m_Var;
            }
        }
        #endregion Model and specification

        #region Fit algorithm
        internal override FitResult FitModel(FitInput input, FitDefinition.FitMethod method)
        {
            // A constant series has nothing to fit; the result carries NaN parameters, placeholder
            // AIC and BIC, and no residuals.
            if (input.IsConstantSequence)
            {
                return InvalidFitResult(input, FitResult.FitStatus.ConstantSequence);
            }
            m_Data = input.DataTransformed;
            // Sets m_Mu, m_A1 and m_Var and sets m_B1 to 0; both optimizers start from these
            // fields.
            GetInitialApproximation();
            UIRefresher.RefreshUI(null, Double.NaN);
            // The first pass is CSS whatever the requested method, refining only a1 and b1 with μ
            // held at the sample mean; its result seeds the full search.
            OptimizationConstantMu(FitDefinition.FitMethod.CSS);  // mu did not optimize during conditional ll maximization
            // Refines a1, b1 and μ together by the requested method and sets m_Var to the
            // concentrated variance at the optimum.
            Optimization(method);

            List<Parameter> parameters = new List<Parameter>
            {
                new Parameter(c_ParameterNameMu, m_Mu),
                new Parameter(c_ParameterNameSigma, Math.Sqrt(m_Var)),
                new Parameter(c_ParameterNameA1, m_A1),
                new Parameter(c_ParameterNameB1, m_B1)
            };

            // Null state and covariance make RunKalman start from a zero state and the stationary
            // covariance.
            double[] alpha = null;
            double[,] P = null;
            double logLikelihood;
            double[] residuals;
            // The exact log-likelihood and residuals are taken at the fitted parameters for either
            // method, so a CSS fit still reports an exact likelihood.
            RunKalman(out logLikelihood, out residuals, ref alpha, ref P);

            Collection<Statistic> statistics = new Collection<Statistic>();
            statistics.Add(new Statistic(Statistic.StatisticType.LogLikelihood, logLikelihood));
            statistics.Add(new Statistic(Statistic.StatisticType.CondLogLikelihood, ConditionalLogLikelihood()));
            // Four estimated parameters enter the penalty: μ, σ, a1 and b1.
            statistics.Add(Statistic.StatisticAIC(logLikelihood, 4));
            statistics.Add(Statistic.StatisticBIC(logLikelihood, 4, m_Data.Length));

            return new FitResult(this, parameters, statistics, input, residuals, FitResult.FitStatus.OK);
        }
        /// <summary>
        /// Keeps the same four parameter names as a successful fit, so callers see one parameter
        /// layout.
        /// </summary>
        private FitResult InvalidFitResult(FitInput input, FitResult.FitStatus status)
        {
            List<Parameter> parameters = new List<Parameter>
            {
                new Parameter(c_ParameterNameMu, Double.NaN),
                new Parameter(c_ParameterNameSigma, Double.NaN),
                new Parameter(c_ParameterNameA1, Double.NaN),
                new Parameter(c_ParameterNameB1, Double.NaN)
            };
            Collection<Statistic> statistics = new Collection<Statistic>
            {
                Statistic.Dummy(Statistic.StatisticType.AIC),
                Statistic.Dummy(Statistic.StatisticType.BIC)
            };
            return new FitResult(this, parameters, statistics, input, null, status);
        }
        /// <summary>
        /// Filters data with the current fields; A and P are passed by ref, and StartUpValuesAR1MA1
        /// reads both after the call.
        /// </summary>
        private void RunKalman(out double logLikelihood, out double[] residuals, ref double[] A, ref double[,] P, double[] data = null)
        {
            if (data == null)
            {
                // Supplied data are used as given, so a caller passing data must demean it first.
                data = m_Data.Select(x => x - m_Mu).ToArray();
            }
            double[] Z = { 1, m_B1 };
            double[,] H = { { m_A1, 0 }, { 1, 0 } };
            double[,] I = { { 1, 0 }, { 0, 0 } };
            if (A == null)
            {
                // initial state is 0
                A = new double[2];
            }
            if (P == null)
            {
                // Stationary covariance of the state, in units of the innovation variance. It is
                // finite only for |a1| < 1. For example, a1 = 0.5 gives factor 1.333 and crossCovariance
                // 0.667.
                double factor = 1 / (1 - m_A1 * m_A1);
                double crossCovariance = m_A1 * factor;
                P = new double[,]
                {
                    { factor, crossCovariance },
                    { crossCovariance, factor }
                };
            }
            double sum1, sum2;
            Utilities.KalmanFilter(data, 2, Z, H, I, A, P, out sum1, out sum2, out residuals);
            // sum2 is the only term scaled by 1 / var, so one filter pass serves any variance;
            // LogLikelihoodWithBestVariance relies on this.
            logLikelihood = -(data.Length * Math.Log(2 * Math.PI * m_Var) + sum1 + sum2 / m_Var) / 2;
        }
        private bool Valid()
        {
            return Valid(m_A1, m_B1, m_Mu, m_Var);
        }
        /// <summary>
        /// NaN fails every comparison here, so a NaN a1 or var is rejected too; |a1| &lt; 1 keeps
        /// the stationary covariance 1 / (1 - a1²) finite, while an infinite b1 still passes.
        /// </summary>
        private bool Valid(double a1, double b1, double mu, double var)
        {
            if (m_Data.Count() < 1) // more degrees of freedom required
            {
                return false;
            }
            if (!(a1 > -1))
            {
                return false;
            }
            if (!(a1 < 1))
            {
                return false;
            }
            if (Double.IsNaN(b1))
            {
                return false;
            }

            if (Double.IsNaN(mu) || Double.IsInfinity(mu))
            {
                return false;
            }
            if (!(var >= 0)) // var == 0 has to be allowed here because we directly attempt to fit to constant sequence at the beginning and this is not excluded
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Strict |b1| &lt; 1, and NaN fails; checked only when rejectNonInvertible is true, which
        /// both optimizers pass.
        /// </summary>
        private bool Invertible(double b1)
        {
            if (!(b1 < 1))
            {
                return false;
            }
            if (!(b1 > -1))
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Searches over (a1, b1, μ) with σ² concentrated out, so each trial costs one filter or
        /// recursion pass; invalid or non-invertible trial points score negative infinity.
        /// </summary>
        private void Optimization(FitDefinition.FitMethod method)
        {
            double dummyVar;
            double[] initialValues = new double[]
            {
                m_A1,
                m_B1,
                m_Mu
            };
            // dummyVar is overwritten on each call and discarded; only the score guides the
            // search.
            Func<double[], double> LogLikelihoodToMaximize = 
                phi => method == FitDefinition.FitMethod.CSS ?
                    ConditionalLogLikelihoodWithBestVariance(phi[0], phi[1], phi[2], out dummyVar, true) :
                    LogLikelihoodWithBestVariance(phi[0], phi[1], phi[2], out dummyVar, true);
            Optimizer optimizer = new Optimizer(3, LogLikelihoodToMaximize, initialValues, 1e-08, 1e-06, 1e-08, 500, 200000, true);
            var result = optimizer.Optimize();
            // Result components follow the order of initialValues.
            m_A1 = result.Item1[0];
            m_B1 = result.Item1[1];
            m_Mu = result.Item1[2];
            // The objective discards the variance, so it is recomputed at the final point to set
            // m_Var.
            if (method == FitDefinition.FitMethod.CSS)
            {
                ConditionalLogLikelihoodWithBestVariance(m_A1, m_B1, m_Mu, out m_Var);
            }
            else
            {
                LogLikelihoodWithBestVariance(m_A1, m_B1, m_Mu, out m_Var);
            }
        }
        /// <summary>
        /// Same search as Optimization over (a1, b1) only; the closure reads m_Mu, which stays at
        /// its current value.
        /// </summary>
        private void OptimizationConstantMu(FitDefinition.FitMethod method)
        {
            double dummyVar;
            double[] initialValues = new double[]
            {
                m_A1,
                m_B1
            };
            Func<double[], double> LogLikelihoodToMaximize = 
                phi => method == FitDefinition.FitMethod.CSS ?
                    ConditionalLogLikelihoodWithBestVariance(phi[0], phi[1], m_Mu, out dummyVar, true) :
                    LogLikelihoodWithBestVariance(phi[0], phi[1], m_Mu, out dummyVar, true);
            Optimizer optimizer = new Optimizer(2, LogLikelihoodToMaximize, initialValues, 1e-08, 1e-06, 1e-08, 500, 200000, true);
            var result = optimizer.Optimize();
            m_A1 = result.Item1[0];
            m_B1 = result.Item1[1];
            if (method == FitDefinition.FitMethod.CSS)
            {
                ConditionalLogLikelihoodWithBestVariance(m_A1, m_B1, m_Mu, out m_Var);
            }
            else
            {
                LogLikelihoodWithBestVariance(m_A1, m_B1, m_Mu, out m_Var);
            }
        }
        /// <summary>
        /// Exact Gaussian log-likelihood for a given variance, built the same way as RunKalman but
        /// from the arguments instead of the fields.
        /// </summary>
        internal double LogLikelihood(double a1, double b1, double mu, double var, bool rejectNonInvertible = false)
        {
            if (!Valid(a1, b1, mu, var))
            {
                return Double.NegativeInfinity;
            }
            if (rejectNonInvertible && !Invertible(b1))
            {
                return Double.NegativeInfinity;
            }

            double[] data = m_Data.Select(x => x - mu).ToArray();
            double[] Z = { 1, b1 };
            double[,] H = { { a1, 0 }, { 1, 0 } };
            double[,] I = { { 1, 0 }, { 0, 0 } };
            double[] initialAlpha = { 0, 0 };
            // Valid has already excluded |a1| >= 1, so factor is finite.
            double factor = 1 / (1 - a1*a1);
            double stub = a1 * factor;
            double[,] initialP = new double[,] 
            {
                { factor, stub },
                { stub, factor }
            };
            double sum1, sum2;
            double[] residuals;
            Utilities.KalmanFilter(data, 2, Z, H, I, initialAlpha, initialP, out sum1, out sum2, out residuals);
            double LogLikelihood = -(m_Data.Length * Math.Log(2 * Math.PI * var) + sum1 + sum2 / var) / 2;
            return LogLikelihood;
        }
        internal double LogLikelihood(bool rejectNonInvertible = false)
        {
            return LogLikelihood(m_A1, m_B1, m_Mu, m_Var, rejectNonInvertible);
        }
        /// <summary>
        /// Conditions on the first observation and a zero pre-sample innovation, so N - 1 residuals
        /// enter; with N = 1 there are none.
        /// </summary>
        internal double ConditionalLogLikelihood(double a1, double b1, double mu, double var, bool rejectNonInvertible = false)
        {
            if (!Valid(a1, b1, mu, var))
            {
                return Double.NegativeInfinity;
            }
            if (rejectNonInvertible && !Invertible(b1))
            {
                return Double.NegativeInfinity;
            }
            int N = m_Data.Length;
            double a2 = 0;
            double SSE = 0;
            for (int i = 1; i < N; i++)
            {
                // ε_i = (y_i - μ) - a1(y_{i-1} - μ) - b1 ε_{i-1}, with a2 holding the previous ε.
                // For example, data 10, 12, 11 with μ = 10, a1 = 0.5, b1 = 0.3 give ε1 = 2 and ε2
                // = 11 - 6 - 5 - 0.6 = -0.6, so SSE = 4.36.
                a2 = (m_Data[i] - a1 * m_Data[i - 1] - mu * (1 - a1) - b1 * a2);
                SSE += a2 * a2;
            }
            return -0.5 * ((N-1) * Math.Log(2 * Math.PI * var) + SSE / var);
        }
        internal double ConditionalLogLikelihood(bool rejectNonInvertible = false)
        {
            return ConditionalLogLikelihood(m_A1, m_B1, m_Mu, m_Var, rejectNonInvertible);
        }
        /// <summary>
        /// Profiles out the variance: setting the derivative of the exact log-likelihood in var to
        /// zero gives var = sum2 / N, which is returned through var.
        /// </summary>
        internal double LogLikelihoodWithBestVariance(double a1, double b1, double mu, out double var, bool rejectNonInvertible = false)
        {
            var = Double.NaN;
            // The variance is not known yet, so 1 is passed to satisfy that check and only the
            // other checks matter.
            if (!Valid(a1, b1, mu, 1))
            {
                return Double.NegativeInfinity;
            }
            if (rejectNonInvertible && !Invertible(b1))
            {
                return Double.NegativeInfinity;
            }

            double[] data = m_Data.Select(x => x - mu).ToArray();
            double[] Z = { 1, b1 };
            double[,] H = { { a1, 0 }, { 1, 0 } };
            double[,] I = { { 1, 0 }, { 0, 0 } };
            double[] initialAlpha = { 0, 0 };
            double factor = 1 / (1 - a1 * a1);
            double stub = a1 * factor;
            double[,] initialP = new double[,]
            {
                { factor, stub },
                { stub, factor }
            };
            double sum1, sum2;
            double[] residuals;
            Utilities.KalmanFilter(data, 2, Z, H, I, initialAlpha, initialP, out sum1, out sum2, out residuals);
            int N = m_Data.Length;
            if (sum2 < Double.Epsilon)
            {
                // avoid the inevitable numerical error ahead if sum2 is basically zero
                var = 4e-323;
            }
            else
            {
                var = sum2 / N;
            }
            // Substituting sum2 / var = N into the full formula leaves this form.
            double LogLikelihood = -0.5 * (N * (Math.Log(2 * Math.PI * var) + 1) + sum1); // saving some operations
            return LogLikelihood;
        }
        /// <summary>
        /// Conditional counterpart: var = SSE / (N - 1). For the data 10, 12, 11 with μ = 10, a1 =
        /// 0.5, b1 = 0.3, SSE = 4.36 gives var = 2.18.
        /// </summary>
        internal double ConditionalLogLikelihoodWithBestVariance(double a1, double b1, double mu, out double var, bool rejectNonInvertible = false)
        {
            var = Double.NaN;
            if (!Valid(a1, b1, mu, 1))
            {
                return Double.NegativeInfinity;
            }
            if (rejectNonInvertible && !Invertible(b1))
            {
                return Double.NegativeInfinity;
            }
            int N = m_Data.Length;
            double a2 = 0;
            double SSE = 0;
            for (int i = 1; i < N; i++)
            {
                a2 = (m_Data[i] - a1 * m_Data[i - 1] - mu * (1 - a1) - b1 * a2);
                SSE += a2 * a2;
            }
            if (SSE < Double.Epsilon)
            {
                // avoid the inevitable numerical error ahead if SSE is basically zero
                var = 4e-323;
            }
            else
            {
                var = SSE / (N - 1);
            }
            // Substituting SSE / var = N - 1 into the conditional formula; with N = 1 the result
            // is 0 for any parameters.
            return -0.5 * (N - 1) * (Math.Log(2 * Math.PI * var) + 1);
        }
        /// <summary>
        /// Moment estimates: μ is the sample mean, a1 the lag-1 autocorrelation, b1 is 0, and σ² is
        /// the sample variance divided by VarianceFactor, which with b1 = 0 means multiplied by 1 -
        /// a1². For example, data 1, 3, 2 give μ = 2, lag sum -1, squared sum 2, a1 = (-1/2)/(2/3)
        /// = -0.75 and σ² = 1 × 0.4375 = 0.4375.
        /// </summary>
        private void GetInitialApproximation()
        {
            int N = m_Data.Count();
            double sum = m_Data.Sum();
            m_Mu = sum / N;
            m_B1 = 0;
            double sumSquaredDemeaned = m_Data.Sum(x => (x - m_Mu) * (x - m_Mu));
            double sumLagProduct = 0;
            for (int i = 1; i < N; i++)
            {
                sumLagProduct += (m_Data[i] - m_Mu) * (m_Data[i - 1] - m_Mu);
            }
            m_A1 = sumLagProduct / (N - 1) / (sumSquaredDemeaned / N);
            m_Var = (sumSquaredDemeaned / (N - 1)) / VarianceFactor();
            // Falls back to a1 = 0 and σ² = 1 when the estimates fail Valid, such as |a1| >= 1, or
            // a NaN a1 from a single point where 0 / 0 occurs; μ is kept.
            if (!Valid())
            {
                m_A1 = 0;
                m_Var = 1;
            }
        }
        /// <summary>
        /// Ratio of the ARMA(1,1) process variance to the innovation variance, read from the
        /// fields, so m_A1 and m_B1 must be set first.
        /// </summary>
        private double VarianceFactor()
        {
            return (1 + m_B1 * m_B1 + 2 * m_A1 * m_B1) / (1 - m_A1 * m_A1);
        }
        /// <summary>
        /// Reads the four values by name and squares σ into m_Var; no range checks are applied.
        /// </summary>
        internal override void SetParameters(List<Parameter> parameters)
        {
            m_Mu = Parameter.GetParameter(parameters, c_ParameterNameMu);
            double sigma = Parameter.GetParameter(parameters, c_ParameterNameSigma);
            m_Var = sigma * sigma;
            m_A1 = Parameter.GetParameter(parameters, c_ParameterNameA1);
            m_B1 = Parameter.GetParameter(parameters, c_ParameterNameB1);
        }
        #endregion Fit algorithm

        #region Simulation
        /// <summary>
        /// Builds a noise-free history that runs forward into input[0]. With min_SYNC_LEN of 1, μ =
        /// 10, a1 = 0.5, input[0] = 12 and N = 2, result[2] = 12, result[1] = (12 - 10) / 0.5 + 10
        /// = 14 and result[0] = 18, and [18, 14] is returned.
        /// </summary>
        public override double[] GenerateTimeSeriesBackward(double[] input, int N) // to calculate synchronizationData
        {
            double[] result = new double[N + 1];
            if (input.Length < Constants.min_SYNC_LEN)
            {
                throw new ArgumentException("Not enough values for generating time series", "input");
            }
            result[N] = input[0]; // this would normally apply to [N-Constants.min_SYNC_LEN]
                                  // where min_SYNC_LEN == 1, but given how this method
                                  // is used for ARMA, code can be simpler
            if (m_A1 == 0)
            {
                for (int i = N - Constants.min_SYNC_LEN; i >= 0; i--)
                {
                    result[i] = m_Mu;
                }
            }
            else
            {
                // Inverts y_{i+1} - μ = a1(y_i - μ); with a1 = 0 that step cannot be inverted,
                // which is why the other branch fills μ.
                for (int i = N - Constants.min_SYNC_LEN; i >= 0; i--)
                {
                    result[i] = (result[i + 1] - m_Mu) / m_A1 + m_Mu;
                }
            }

            return result.Take(N).ToArray(); // last value corresponds to index N, which is not a part of synchronization data
        }
        /// <summary>
        /// Starts the paths from the last observation and last innovation; the explicit cast throws
        /// InvalidCastException for start values of another type.
        /// </summary>
        internal override Galvator.DT.Native.TimesSeries.GenerateData.GeneratedData GenerateData(StartParameters.ModelSpecificStartUpValues startValues, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
        {
            StartUpValuesAR1MA1 values = (StartUpValuesAR1MA1)startValues;
            return Galvator.DT.Native.TimesSeries.GenerateData.ARMA11(m_Mu, Math.Sqrt(m_Var), m_A1, m_B1, values.Y_N1, values.Z_N1,
                numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
        }
        internal override Galvator.DT.Native.TimesSeries.GenerateData.GeneratedData GenerateDataWithAtRiskParameters(double[] atRiskParameters, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
        {
            // Slots follow ParameterListAtRisk, so σ arrives directly and is not squared.
            return Galvator.DT.Native.TimesSeries.GenerateData.ARMA11(atRiskParameters[0], atRiskParameters[1], atRiskParameters[2], 
                atRiskParameters[3], atRiskParameters[4], atRiskParameters[5], 
                numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
        }
        #endregion Simulation

        #region Forecast
        /// <summary>
        /// The first step carries the last observation through a1 and the last innovation through b1,
        /// and later steps only decay toward μ by a1. For example, μ = 10, a1 = 0.5, b1 = 0.3, last
        /// value 12 and last innovation 2 give 11.6, 10.8, 10.4.
        /// </summary>
        protected override double[] MakePointForecast(int length, StartParameters.ModelSpecificStartUpValues startValues)
        {
            StartUpValuesAR1MA1 values = (StartUpValuesAR1MA1)startValues;

            double[] result = new double[length];
            // length 0 returns an empty array.
            if (length >= 1)
            {
                result[0] = m_Mu + m_A1 * (values.Y_N1 - m_Mu) + m_B1 * values.Z_N1;
            }
            for (int i = 1; i < length; i++)
            {
                result[i] = m_A1 * (result[i - 1] - m_Mu) + m_Mu;
            }
            return result;
        }
        /// <summary>
        /// MA(∞) weights of past innovations: seeds 1 and b1 plus psi[i] += a1 psi[i - 1] give 1,
        /// a1 + b1, a1(a1 + b1), and so on. For a1 = 0.5, b1 = 0.3 and length 4 the result is 1,
        /// 0.8, 0.4, 0.2.
        /// </summary>
        protected override double[] MakePsi(int length)
        {
            // The leading zero slot lets the loop read psi[i - 1] at i = 1 and is dropped by
            // Skip(1); length 0 gives an empty array.
            int effectiveLength = length + 1;
            double[] psi = new double[effectiveLength];
            if (effectiveLength > 1)
            {
                psi[1] = 1;
            }
            if (effectiveLength > 2)
            {
                psi[2] = m_B1;
            }
            for (int i = 1; i < effectiveLength; i++)
            {
                psi[i] += m_A1 * psi[i - 1];
            }
            return psi.Skip(1).ToArray();
        }
        #endregion Forecast

        #region At Risk functions
        /// <summary>
        /// Reads slots 0 to 3 in at-risk order and squares σ; the start-value slots 4 and 5 are not
        /// read.
        /// </summary>
        internal override void SetAtRiskParameters(double[] parameters)
        {
            m_Mu = parameters[0];
            m_Var = parameters[1] * parameters[1];
            m_A1 = parameters[2];
            m_B1 = parameters[3];
        }
        #region RiskARMA11
        public override string FunctionNameAtRisk
        {
            get
            {
                return c_FunctionAtRisk;
            }
        }
        /// <summary>
        /// Order must match AtRiskParametersInfo and GenerateDataWithAtRiskParameters.
        /// </summary>
        internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
        {
            StartUpValuesAR1MA1 values = (StartUpValuesAR1MA1)startValues;
            double[] parameters = new double[]
            {
                m_Mu,
                Math.Sqrt(m_Var),
                m_A1,
                m_B1,
                values.Y_N1,
                values.Z_N1
            };
            return parameters;
        }
        /// <summary>
        /// Same six-slot order as the other overload, with the model values taken by name from a
        /// parameter list.
        /// </summary>
        internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
        {
            StartUpValuesAR1MA1 values = (StartUpValuesAR1MA1)startValues;
            double[] result = new double[]
            {
                Parameter.GetParameter(parameters, c_ParameterNameMu),
                Parameter.GetParameter(parameters, c_ParameterNameSigma),
                Parameter.GetParameter(parameters, c_ParameterNameA1),
                Parameter.GetParameter(parameters, c_ParameterNameB1),
                values.Y_N1,
                values.Z_N1
            };
            return result;
        }
        /// <summary>
        /// Uses the conditional residual recursion, not the Kalman branch, so only Y_N1 and Z_N1
        /// are set.
        /// </summary>
        internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
        {
            return new StartUpValuesAR1MA1(synchronizationData, this, false);
        }
        /// <summary>
        /// Six entries in at-risk slot order; a1 is bounded by -1 and 1, the range Valid accepts,
        /// while b1 is unbounded here.
        /// </summary>
        public override ParameterInfo[] AtRiskParametersInfo()
        {
            return new ParameterInfo[]
            {
                new ParameterInfo(c_ParameterNameMu, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameSigma, 0.05, new DomainLimit(0, true), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameA1, 0.25, new DomainLimit(-1, false), new DomainLimit(1, false), true),
                new ParameterInfo(c_ParameterNameB1, 0.35, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameR0, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), false),
                new ParameterInfo(c_ParameterNameE0, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), false),
            };
        }
        /// <summary>
        /// Holds the last observation Y_N1 and the last innovation Z_N1 that forecasts and
        /// generators start from; the Alpha and VarAlpha values are set only in the Kalman branch
        /// and stay 0 otherwise.
        /// </summary>
        private class StartUpValuesAR1MA1 : StartParameters.ModelSpecificStartUpValues // only used for functions
        {
            public const int MIN_SYNC_LENGTH = Constants.min_SYNC_LEN;
            internal double Alpha_N2 { get; private set; }
            internal double Alpha_N1 { get; private set; }
            internal double VarAlpha_N1 { get; private set; }
            internal double Y_N1 { get; private set; }
            internal double Z_N1 { get; private set; }
            internal StartUpValuesAR1MA1(double[] synchronizationData, ModelAR1MA1 model, bool useKalmanFilter)
            {
                if (useKalmanFilter)
                {
                    double[] A = null;
                    double[,] P = null;
                    double[] transformedSyncData = synchronizationData.Select(x => x - model.m_Mu).ToArray();  // need to demean for kalman filter, but not conditional method
                    double dummyLL;
                    double[] dummyResiduals;
                    
                    // Data go in already demeaned, so RunKalman does not subtract μ again; null A
                    // and P start it from zero and the stationary covariance.
                    model.RunKalman(out dummyLL, out dummyResiduals, ref A, ref P, transformedSyncData);

                    // A[0] is x at the last step and A[1] the step before, so x_t - a1 x_{t-1}
                    // recovers the innovation from the AR state equation.
                    Alpha_N2 = A[1];
                    Alpha_N1 = A[0];
                    // Filter variance of the current state.
                    VarAlpha_N1 = P[0, 0];
                    Y_N1 = synchronizationData.Last();
                    Z_N1 = Alpha_N1 - model.m_A1 * Alpha_N2; // this only works because min_sync_len is 1
                }
                else
                {
                    // Same residual recursion as ConditionalLogLikelihood, started from a zero
                    // innovation, keeping only the last residual: data 10, 12, 11 with μ = 10, a1
                    // = 0.5, b1 = 0.3 give Z_N1 = -0.6, and a single value gives 0.
                    double a2 = 0;
                    for (int i = 1; i < synchronizationData.Length; i++)
                    {
                        a2 = (synchronizationData[i] - model.m_Mu - model.m_A1 * (synchronizationData[i - 1] - model.m_Mu) - model.m_B1 * a2);
                    }
                    Z_N1 = a2;
                    Y_N1 = synchronizationData.Last();
                }
            }
        }
        #endregion RiskARMA11
        #endregion At Risk functions
    }
}
