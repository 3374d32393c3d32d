/*
 * Fits and simulates a mean-reverting process sampled at unit steps, handled as an AR(1) with
 * coefficient a1 = e^(−α) and step variance σ²(1 − e^(−2α))/(2α). FitModel stores the transformed
 * data in m_Data and takes moment estimates in GetInitialApproximation. It then lets the Optimizer
 * search α and μ, while the *WithBestVariance methods solve σ² in closed form. Valid, the
 * likelihoods and Residuals all read m_Data, so they depend on a fit having set it. Forecasts, ψ
 * weights and backward generation use a1 and μ directly, and simulation passes μ, σ, α and the
 * last synchronization value to the native BMMR generator.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Galvator.DT.Core;
using static Galvator.DT.Core.FitLib;
using Galvator.DT.Native;
using static Galvator.DT.Native.TimesSeries;

namespace Galvator.DT.TimeSeries
{
    public class ModelBMMR : ModelARMA
    {
        private const string c_FunctionAtRisk = "RiskBMMR";

        internal const string c_ParameterNameMu = "μ";
        internal const string c_ParameterNameSigma = "σ";
        internal const string c_ParameterNameAlpha = "α";
        internal const string c_ParameterNameR0 = "Y0";

        /// <summary>
        /// α is the reversion rate. m_Var is the continuous σ², not the per-step variance; the σ
        /// parameter is its square root.
        /// </summary>
        private double m_Alpha;
        private double m_Mu;
        private double m_Var;
        /// <summary>
        /// Holds the transformed series from the last FitModel call; it is null until then.
        /// </summary>
        private double[] m_Data;

        public override string ToString()
        {
            return "BMMR";
        }

        // methods for parameter to dependent value conversions
        private double AR1_A1(double alpha)
        {
            return Math.Exp(-alpha);
        }

        /// <summary>
        /// Variance of one unit step of the process. With α = ln 2 and var = 1, it is (1 −
        /// 0.25)/1.386 ≈ 0.541. α = 0 would give 0/0; Valid rejects α ≤ 0 during fitting.
        /// </summary>
        private double AR1_Var(double alpha, double var)
        {
            return var * (1 - Math.Exp(-2 * alpha)) / (2 * alpha);
        }

        private double AR1_A1()
        {
            return AR1_A1(m_Alpha);
        }

        private double AR1_Var()
        {
            return AR1_Var(m_Alpha, m_Var);
        }

        /// <summary>
        /// Gives ModelARMA the per-step variance rather than m_Var.
        /// </summary>
        protected override double Variance
        {
            get
            {
                return AR1_Var();
            }
        }

        internal override FitResult FitModel(FitInput input, FitDefinition.FitMethod method)
        {
            // check if the data sequence is good for fitting
            if (input.IsConstantSequence)
            {
                return InvalidFitResult(input, FitResult.FitStatus.ConstantSequence);
            }

            m_Data = input.DataTransformed;
            ResetParameters();
            GetInitialApproximation();
            UIRefresher.RefreshUI(null, double.NaN);
            Optimization(method);

            // α above 10 makes a1 = e^(−10) ≈ 4.5e−5, so successive points are almost unrelated;
            // the result is reported as Divergent.
            if (m_Alpha > 10)
            {
                return InvalidResult(input, FitResult.FitStatus.Divergent);
            }

            // σ is reported as √m_Var, and SetParameters squares it back.
            var fitDefinition = new List<Parameter>
            {
                new Parameter(c_ParameterNameMu, m_Mu),
                new Parameter(c_ParameterNameSigma, Math.Sqrt(m_Var)),
                new Parameter(c_ParameterNameAlpha, m_Alpha)
            };
            
            double[] residuals = Residuals();
            Collection<Statistic> collection = new Collection<Statistic>();
            double logLikelihood = LogLikelihood();
            collection.Add(new Statistic(Statistic.StatisticType.LogLikelihood, logLikelihood));
            collection.Add(new Statistic(Statistic.StatisticType.CondLogLikelihood, ConditionalLogLikelihood()));
            // There are three estimated parameters: μ, σ and α.
            collection.Add(Statistic.StatisticAIC(logLikelihood, 3));
            collection.Add(Statistic.StatisticBIC(logLikelihood, 3, m_Data.Length));
            return new FitResult(this, fitDefinition, collection, input, residuals, FitResult.FitStatus.OK);
        }

        // fitting routines
        private FitResult InvalidFitResult(FitInput input, FitResult.FitStatus status)
        {
            var fitDefinition = new List<Parameter>
            {
                new Parameter(c_ParameterNameMu, double.NaN),
                new Parameter(c_ParameterNameSigma, double.NaN),
                new Parameter(c_ParameterNameAlpha, double.NaN)
            };

            var stats = new Collection<Statistic>
            {
                Statistic.Dummy(Statistic.StatisticType.AIC),
                Statistic.Dummy(Statistic.StatisticType.BIC)
            };

            return new FitResult(this, fitDefinition, stats, input, null, status);
        }

        private void ResetParameters()
        {
            m_Mu = 0.0;
            m_Var = 1.0;
            m_Alpha = 0.0;
        }

        /// <summary>
        /// Same shape as InvalidFitResult; it is returned when α comes out above 10.
        /// </summary>
        private FitResult InvalidResult(FitInput input, FitResult.FitStatus status)
        {
            var fitDefinition = new List<Parameter>
            {
                new Parameter(c_ParameterNameMu, double.NaN),
                new Parameter(c_ParameterNameSigma, double.NaN),
                new Parameter(c_ParameterNameAlpha, double.NaN)
            };

            var stats = new Collection<Statistic>
            {
                Statistic.Dummy(Statistic.StatisticType.AIC),
                Statistic.Dummy(Statistic.StatisticType.BIC)
            };

            return new FitResult(this, fitDefinition, stats, input, null, status);
        }

        /// <summary>
        /// The first residual is scaled by √(1 − a1²), the weight used in the exact likelihood;
        /// later residuals are one-step AR(1) errors.
        /// </summary>
        private double[] Residuals()
        {
            var N = m_Data.Length;
            var residuals = new double[N];
            var a1 = AR1_A1();

            if (N >= 1)
            {
                residuals[0] = (m_Data[0] - m_Mu) * Math.Sqrt(1 - a1 * a1);
            }

            // Each later residual is (y_t − μ) − a1(y_{t−1} − μ); with N = 0 the array is empty.
            for (int t = 1; t < N; ++t)
            {
                residuals[t] = m_Data[t] - m_Mu - a1 * (m_Data[t - 1] - m_Mu);
            }

            return residuals;
        }

        private bool Valid()
        {
            return Valid(m_Alpha, m_Mu, m_Var);
        }

        /// <summary>
        /// Rejects empty data, α not above 0, a non-finite μ and a negative var. The negated
        /// comparisons also reject NaN α and NaN var, since any comparison with NaN is false.
        /// </summary>
        private bool Valid(double alpha, double mu, double var)
        {
            if (m_Data.Count() < 1)
            {
                return false;
            }

            if (!(alpha > 0))
            {
                return false;
            }

            if (Double.IsNaN(mu) || Double.IsInfinity(mu))
            {
                return false;
            }

            if (!(var >= 0))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Only α and μ are searched. For each trial pair, the *WithBestVariance method returns the
        /// likelihood with σ² already at its best value, and var is discarded. Invalid pairs
        /// evaluate to −∞.
        /// </summary>
        private void Optimization(FitDefinition.FitMethod method)
        {
            double var;
            var initialParams = new double[2];
            initialParams[0] = m_Alpha;
            initialParams[1] = m_Mu;
            Func<double[], double> evaluate = phi =>
                method == FitDefinition.FitMethod.CSS ? ConditionalLogLikelihoodWithBestVariance(phi[0], phi[1], out var) :
                                                        LogLikelihoodWithBestVariance(phi[0], phi[1], out var);
            var Optimizer = new Optimizer(2, evaluate, initialParams, 1E-8, 1E-6, 1E-8, 500, 200000, true);
            var result = Optimizer.Optimize();
            m_Alpha = result.Item1[0];
            m_Mu = result.Item1[1];

            // m_Var is recomputed once at the final α and μ, using the same method as the search.
            if (method == FitDefinition.FitMethod.CSS)
            {
                ConditionalLogLikelihoodWithBestVariance(m_Alpha, m_Mu, out m_Var);
            }
            else
            {
                LogLikelihoodWithBestVariance(m_Alpha, m_Mu, out m_Var);
            }
        }

        /// <summary>
        /// Exact Gaussian AR(1) log-likelihood, with the first point drawn from the stationary law
        /// of variance arVar/(1 − a1²), which equals var/(2α). Returns −∞ for invalid input.
        /// </summary>
        internal double LogLikelihood(double alpha, double mu, double var)
        {
            if (!Valid(alpha, mu, var))
            {
                return double.NegativeInfinity;
            }

            var a1 = AR1_A1(alpha);
            var arVar = AR1_Var(alpha, var);

            var N = m_Data.Length;
            var squareSum = 0.0;
            for (int t = 1; t < N; ++t)
            {
                // This equals (y_t − μ) − a1(y_{t−1} − μ).
                var e = m_Data[t] - a1 * m_Data[t - 1] - mu * (1 - a1);
                squareSum += e * e;
            }

            // The terms are the normalising constant for N points, the log(1 − a1²) term and the
            // weighted square from the stationary first point, and then the squared one-step
            // errors.
            double result = -0.5 * N * Math.Log(2 * Math.PI * arVar)
                            + 0.5 * Math.Log(1 - a1 * a1)
                            - 0.5 * (m_Data[0] - mu) * (m_Data[0] - mu) * (1 - a1 * a1) / arVar
                            - 0.5 * squareSum / arVar;
            return result;
        }

        internal double LogLikelihood()
        {
            return LogLikelihood(m_Alpha, m_Mu, m_Var);
        }

        /// <summary>
        /// Drops the first point and its terms, so only the N − 1 one-step errors count. With N = 1
        /// and var &gt; 0, it returns 0.
        /// </summary>
        internal double ConditionalLogLikelihood(double alpha, double mu, double var)
        {
            if (!Valid(alpha, mu, var))
            {
                return double.NegativeInfinity;
            }

            var a1 = AR1_A1(alpha);
            var arVar = AR1_Var(alpha, var);

            var N = m_Data.Length;
            var squareSum = 0.0;
            for (int t = 1; t < N; ++t)
            {
                var e = m_Data[t] - a1 * m_Data[t - 1] - mu * (1 - a1);
                squareSum += e * e;
            }

            double result = -0.5 * (N - 1) * Math.Log(2 * Math.PI * arVar)
                            - 0.5 * squareSum / arVar;
            return result;
        }

        internal double ConditionalLogLikelihood()
        {
            return ConditionalLogLikelihood(m_Alpha, m_Mu, m_Var);
        }

        /// <summary>
        /// Maximises the exact likelihood over σ² analytically. The best step variance is w = S/N,
        /// where S includes the first point weighted by (1 − a1²). Substituting it leaves −½(N(log
        /// 2πw + 1) − log(1 − a1²)), and var receives the matching continuous σ².
        /// </summary>
        internal double LogLikelihoodWithBestVariance(double alpha, double mu, out double var)
        {
            var = double.NaN;

            // A var of 1 passes the variance check, so only the data, α and μ decide the outcome.
            if (!Valid(alpha, mu, 1))
            {
                return double.NegativeInfinity;
            }

            var a1 = AR1_A1(alpha);
            var N = m_Data.Length;
            var squareSum = (1 - a1 * a1) * (m_Data[0] - mu) * (m_Data[0] - mu);
            
            for (int t = 1; t < N; ++t)
            {
                var e = m_Data[t] - a1 * m_Data[t - 1] - mu * (1 - a1);
                squareSum += e * e;
            }

            double v = -Math.Log(1 - a1 * a1);

            double w;
            // A zero sum, such as a series that sits exactly on this μ path, would make log w
            // infinite, so w is floored at a tiny positive value. The same floor bounds var.
            if(squareSum < Double.Epsilon)
            {
                w = 4E-323;
            }
            else
            {
                w = squareSum / N;
            }

            // This inverts AR1_Var: w = var(1 − a1²)/(2α), so var = 2αw/(1 − a1²).
            var = Math.Max(4E-323, w * 2 * alpha / (1 - a1 * a1));
            return -0.5
                   * (N * (Math.Log(2 * Math.PI * w) + 1)
                   + v);
        }

        /// <summary>
        /// The conditional counterpart drops the first point and uses w = S/(N − 1). With N = 1 the
        /// sum is 0, w takes the floor, and the result is 0 because the factor N − 1 is 0.
        /// </summary>
        internal double ConditionalLogLikelihoodWithBestVariance(double alpha, double mu, out double var)
        {
            var = double.NaN;

            if (!Valid(alpha, mu, 1))
            {
                return double.NegativeInfinity;
            }

            var a1 = AR1_A1(alpha);
            var N = m_Data.Length;
            var squareSum = 0.0;
            for (int t = 1; t < N; ++t)
            {
                var e = m_Data[t] - a1 * m_Data[t - 1] - mu * (1 - a1);
                squareSum += e * e;
            }

            double w;
            if(squareSum < Double.Epsilon)
            {
                w = 4E-323;
            }
            else
            {
                w = squareSum / (N - 1);
            }

            var = Math.Max(4E-323, (w * 2 * alpha / (1 - a1 * a1)));
            // The log term uses the step variance w, as the exact version above does; var is only
            // its continuous σ² for the caller.
            return -0.5
                   * (N - 1)
                   * ((Math.Log(2 * Math.PI * w)) + 1);
        }

        /// <summary>
        /// Moment start: μ is the sample mean and a1 the lag-one autocorrelation ρ, so α = −ln ρ;
        /// for example, ρ = 0.5 gives α ≈ 0.693. var is set so that var/(2α) equals the sample
        /// variance, so var = s²·2α.
        /// </summary>
        private void GetInitialApproximation()
        {
            var T = m_Data.Count();
            var something = m_Data.Sum();
            m_Mu = something / T;
            var sumOfSquares = m_Data.Sum(x => (x - m_Mu) * (x - m_Mu));

            var sumOfProducts = 0.0;
            for (int t = 1; t < T; ++t)
            {
                sumOfProducts += (m_Data[t] - m_Mu) * (m_Data[t - 1] - m_Mu);
            }

            // A non-positive ρ is raised to Double.Epsilon so the log stays finite, which gives a
            // very large α. With a single point, 0/0 is NaN, and Math.Max passes the NaN on.
            var xx = Math.Max(sumOfProducts / (T - 1) / (sumOfSquares / T), Double.Epsilon);
            m_Alpha = -Math.Log(xx);
            m_Var = sumOfSquares / (T - 1) * 2 * m_Alpha;

            // ρ ≥ 1 gives α ≤ 0, and a NaN α also fails; both fall back to α = 0.5 and var = 1,
            // with μ kept at the mean.
            if (!Valid())
            {
                m_Alpha = 0.5;
                m_Var = 1.0;
            }
        }

        internal override void SetParameters(List<Parameter> parameters)
        {
            m_Alpha = Parameter.GetParameter(parameters, c_ParameterNameAlpha);
            m_Mu = Parameter.GetParameter(parameters, c_ParameterNameMu);
            // σ is squared into m_Var.
            var sigma = Parameter.GetParameter(parameters, c_ParameterNameSigma);
            m_Var = sigma * sigma;
        }

        public override int MinimumSyncLength
        {
            get
            {
                return StartUpValuesBMMR.MIN_SYNC_LENGTH;
            }
        }

        /// <summary>
        /// Runs the mean recursion backwards from input[0], the point just after the result: y_t =
        /// (y_{t+1} − μ)/a1 + μ. Worked example with μ = 0, a1 = 0.5, input[0] = 1 and N = 2: data
        /// is [4, 2, 1], and [4, 2] is returned.
        /// </summary>
        public override double[] GenerateTimeSeriesBackward(double[] input, int N)
        {
            if (input.Length < 1)
            {
                throw new ArgumentException("Not enough values for generating time series", "input");
            }

            var data = new double[N + 1];
            var a1 = AR1_A1();

            data[N] = input[0];
            // a1 is exactly 0 only when e^(−α) underflows; dividing by it is then impossible, so
            // every earlier point is set to μ.
            if (a1 == 0)
            {
                for (int t = N - 1; t >= 0; --t)
                {
                    data[t] = m_Mu;
                }
            }
            else
            {
                for (int t = N - 1; t >= 0; --t)
                {
                    data[t] = (data[t + 1] - m_Mu) / a1 + m_Mu;
                }
            }

            // Drops data[N], which holds the given input value.
            return data.Take(N).ToArray();
        }

        internal override GenerateData.GeneratedData GenerateData(
            StartParameters.ModelSpecificStartUpValues startValues,
            int numPoints,
            int seed,
            DataTransformations dataTransformations,
            int numPathsToGenerate,
            bool calculateStats,
            double[] xValues,
            double[] pValues)
        {
            var startValuesBMMR = (StartUpValuesBMMR)startValues;
            // The generator takes σ, not σ².
            return Galvator.DT.Native.TimesSeries.GenerateData.BMMR(m_Mu, Math.Sqrt(m_Var), m_Alpha, startValuesBMMR.Y_N1, 
                                     numPoints, seed, dataTransformations,
                                     numPathsToGenerate, calculateStats, xValues, pValues);
        }

        internal override GenerateData.GeneratedData GenerateDataWithAtRiskParameters(double[] atRiskParameters,
            int numPoints,
            int seed,
            DataTransformations dataTransformations,
            int numPathsToGenerate,
            bool calculateStats,
            double[] xValues,
            double[] pValues)
        {
            return Galvator.DT.Native.TimesSeries.GenerateData.BMMR(atRiskParameters[0], 
                                     atRiskParameters[1], 
                                     atRiskParameters[2], 
                                     atRiskParameters[3], 
                                     numPoints, 
                                     seed, 
                                     dataTransformations,
                                     numPathsToGenerate, 
                                     calculateStats, 
                                     xValues, 
                                     pValues);
        }

        /// <summary>
        /// Each step shrinks the deviation from μ by a1: y_n = a1·y_{n−1} + μ(1 − a1). Worked
        /// example with μ = 0, a1 = 0.5, last value 4 and length 3: the result is [2, 1, 0.5].
        /// result[0] holds the start value and is skipped.
        /// </summary>
        protected override double[] MakePointForecast(int length, StartParameters.ModelSpecificStartUpValues startValues)
        {
            var StartValuesBMMR = (StartUpValuesBMMR)startValues;
            var N1 = length + 1;
            var result = new double[N1];
            var a1 = AR1_A1();
            var aMu = m_Mu * (1 - a1);
            result[0] = StartValuesBMMR.Y_N1;
            for (int n = 1; n < N1; ++n)
            {
                result[n] = a1 * result[n - 1] + aMu;
            }

            return result.Skip(1).ToArray();
        }

        /// <summary>
        /// Computes the ψ weights of the AR(1): 1, a1, a1², and so on. A length of 0 gives an empty
        /// array. result[0] stays 0, so the loop leaves result[1] at 1 and multiplies by a1 from
        /// there.
        /// </summary>
        protected override double[] MakePsi(int length)
        {
            var N1 = length + 1;
            var result = new double[N1];
            var a1 = AR1_A1();

            if (N1 > 1)
            {
                result[1] = 1;
            }

            for (int n = 1; n < N1; ++n)
            {
                result[n] += a1 * result[n - 1];
            }

            return result.Skip(1).ToArray();
        }

        /// <summary>
        /// The order is μ, σ, α, as in AtRiskParametersInfo. σ is squared into m_Var, and Y0 stays
        /// with the start values.
        /// </summary>
        internal override void SetAtRiskParameters(double[] parameters)
        {
            m_Mu = parameters[0];
            m_Var = parameters[1] * parameters[1];
            m_Alpha = parameters[2];
        }

        internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
        {
            var startValuesBMMR = (StartUpValuesBMMR)startValues;
            return new double[] {
                m_Mu,
                Math.Sqrt(m_Var),
                m_Alpha,
                startValuesBMMR.Y_N1
            };
        }

        /// <summary>
        /// σ is read from the list as it is, so both overloads return σ, not σ².
        /// </summary>
        internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
        {
            var startValuesBMMR = (StartUpValuesBMMR)startValues;
            return new double[] {
                Parameter.GetParameter(parameters, c_ParameterNameMu),
                Parameter.GetParameter(parameters, c_ParameterNameSigma),
                Parameter.GetParameter(parameters, c_ParameterNameAlpha),
                startValuesBMMR.Y_N1
            };
        }

        internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
        {
            return new StartUpValuesBMMR(synchronizationData, m_Mu, m_Var, m_Alpha);
        }

        /// <summary>
        /// σ and α have a lower domain limit at 0; Y0 is passed with limits: false.
        /// </summary>
        public override ParameterInfo[] AtRiskParametersInfo()
        {
            return new[]{
                new ParameterInfo(c_ParameterNameMu, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), limits: true),
                new ParameterInfo(c_ParameterNameSigma, 0.05, new DomainLimit(0, true), DomainLimit.PositiveInfinity(), limits: true),
                new ParameterInfo(c_ParameterNameAlpha, 0.25, new DomainLimit(0, true), DomainLimit.PositiveInfinity(), limits: true),
                new ParameterInfo(c_ParameterNameR0, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), limits: false)
            };
        }

        public override string FunctionNameAtRisk
        {
            get
            {
                return c_FunctionAtRisk;
            }
        }

        /// <summary>
        /// Keeps only the last synchronization value, which is the state that MakePointForecast and
        /// the generator start from.
        /// </summary>
        private class StartUpValuesBMMR : StartParameters.ModelSpecificStartUpValues
        {
            public const int MIN_SYNC_LENGTH = 1;

            internal double Y_N1 { get; private set; }

            internal StartUpValuesBMMR(double[] synchronizationData, double mu, double var, double alpha)
            {
                var N = synchronizationData.Length;
                if (N < MIN_SYNC_LENGTH) throw new ArgumentException("Invalid synchronization data.");

                Y_N1 = synchronizationData[N - 1];
            }

        }
    }
}
