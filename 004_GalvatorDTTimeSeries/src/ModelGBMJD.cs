/*
 * Fits and simulates two return models. The first treats each log return as a normal diffusion
 * step plus a Poisson number of normal jumps, fitted with Nelder–Mead on a mixture likelihood. The
 * second is an MA(1) model, fitted by conditional sums of squares and by an exact Kalman-filter
 * likelihood. In both classes FitModel rejects unusable input, stores the transformed series in
 * m_Data, seeds the parameter fields from sample moments, optimizes, then packs parameters,
 * likelihood, AIC/BIC and residuals into a FitResult. Every likelihood, residual and seeding
 * method reads m_Data, so FitModel must run before them. Simulation goes to the native
 * GenerateData routines, and at-risk arrays map one-to-one onto the parameter fields.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using static Galvator.DT.Core.FitLib;
using static Galvator.DT.Native.TimesSeries;
using static Galvator.DT.TimeSeries.Statistic;
using static Galvator.DT.TimeSeries.FitResult;
using static Galvator.DT.TimeSeries.FitDefinition;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Jump-diffusion model: a return is normal with mean m_MuARMA and variance m_Var, plus k jumps
    /// where k is Poisson(m_Lambda) and each jump is normal with mean m_JumpMu and variance
    /// m_JumpVar. The fields carry state between FitModel, SetParameters, SetAtRiskParameters and
    /// data generation.
    /// </summary>
    public class ModelGBMJD : Model
    {
        private const string c_FunctionAtRisk = "RiskGBMJD";

        /// <summary>
        /// These names are also the lookup keys in SetParameters and ParameterListAtRisk, so
        /// renaming one changes which Parameter is found.
        /// </summary>
        private const string c_ParameterNameMu = "μ";
        private const string c_ParameterNameSigma = "σ";
        private const string c_ParameterNameLambda = "λ";
        private const string c_ParameterNameJumpMu = "μ Jump";
        private const string c_ParameterNameJumpSigma = "σ Jump";

        /// <summary>
        /// Below this diffusion variance, FitModel reports a NaN log-likelihood instead of
        /// evaluating the mixture.
        /// </summary>
        private const double VARIANCE_SINGULARITY_THRESHOLD = 1.0E-20;

        /// <summary>
        /// Mean of a no-jump log return; it differs from the reported μ by half the variance (see
        /// MuGBM).
        /// </summary>
        private double m_MuARMA;
        private double m_Var;
        private double m_Lambda;
        private double m_JumpMu;
        private double m_JumpVar;
        /// <summary>
        /// λ bounds are set by GetInitialApproximation and are NaN after ResetParameters. Every
        /// comparison with NaN is false, so Valid rejects nothing by λ range until they are set.
        /// </summary>
        private double m_LambdaMin;
        private double m_LambdaMax;

        private double[] m_Data;

        public override string ToString()
        {
            return "GBMJD";
        }

        /// <summary>
        /// Converts the log-return drift to the reported drift: μ = m_MuARMA + σ²/2, e.g. m_MuARMA
        /// = 0.01 and m_Var = 0.04 give μ = 0.03. SetParameters and SetAtRiskParameters apply the
        /// inverse.
        /// </summary>
        private double MuGBM
        {
            get
            {
                return m_MuARMA + 0.5 * m_Var;
            }
        }

        internal override FitResult FitModel(FitInput input, FitMethod method)
        {

            // The model is defined on log returns only; any other transformation gets NaN
            // parameters and the RequiresLogReturn status.
            if (!input.Transformation.LogReturn)
            {
                return InvalidFitResult(input, FitStatus.RequiresLogReturn);
            }
            // A constant series gives zero sample variance, so it is turned away before any
            // fitting.
            if (input.IsConstantSequence)
            {
                return InvalidFitResult(input, FitStatus.ConstantSequence);
            }

            m_Data = input.DataTransformed;
            // Order matters: reset, then moment seeds (which also fix the λ bounds the optimizer
            // relies on), then Nelder–Mead starting from those seeds.
            ResetParameters();
            GetInitialApproximation();
            UIRefresher.RefreshUI();
            // Overwrites all five parameter fields with the optimizer's best point.
            Optimization();
            
            // Standard deviations are reported as square roots of the fitted variances, and μ is
            // reported through MuGBM rather than m_MuARMA.
            List<Parameter> parameters = new List<Parameter>()
            {
                new Parameter(c_ParameterNameMu, MuGBM),
                new Parameter(c_ParameterNameSigma, Math.Sqrt(m_Var)),
                new Parameter(c_ParameterNameLambda, m_Lambda),
                new Parameter(c_ParameterNameJumpMu, m_JumpMu),
                new Parameter(c_ParameterNameJumpSigma, Math.Sqrt(m_JumpVar)),
            };

            double[] residuals = Residuals();
            Collection<Statistic> statistics = new Collection<Statistic>();
            // λ thresholds are turned off here, so the reported value depends only on the basic
            // validity checks.
            double logLikelihood = IsSingular() ? double.NaN : LogLikelihood(false);
            statistics.Add(new Statistic(Statistic.StatisticType.LogLikelihood, logLikelihood));
            // 5 is the count of fitted parameters used in the penalty.
            statistics.Add(Statistic.StatisticAIC(logLikelihood, 5));
            statistics.Add(Statistic.StatisticBIC(logLikelihood, 5, m_Data.Length));
            
            return new FitResult(this, parameters, statistics, input, residuals, FitStatus.OK);
        }

        private bool IsSingular()
        {
            return m_Var < VARIANCE_SINGULARITY_THRESHOLD;
        }

        private void ResetParameters()
        {
            m_MuARMA = 0;
            m_Var = 1;
            m_Lambda = 0;
            m_JumpMu = 0;
            m_JumpVar = 0;
            m_LambdaMin = double.NaN;
            m_LambdaMax = double.NaN;
        }

        /// <summary>
        /// Builds a failure result with all five parameters NaN, placeholder AIC/BIC, null
        /// residuals and the given status; no field is changed.
        /// </summary>
        private FitResult InvalidFitResult(FitInput input, FitStatus status)
        {
            List<Parameter> parameters = new List<Parameter>()
            {
                new Parameter(c_ParameterNameMu, double.NaN),
                new Parameter(c_ParameterNameSigma, double.NaN),
                new Parameter(c_ParameterNameLambda, double.NaN),
                new Parameter(c_ParameterNameJumpMu, double.NaN),
                new Parameter(c_ParameterNameJumpSigma, double.NaN),
            };

            Collection<Statistic> statistics = new Collection<Statistic>()
            { Statistic.Dummy(Statistic.StatisticType.AIC),
              Statistic.Dummy(Statistic.StatisticType.BIC) };

            return new FitResult(this, parameters, statistics, input, null, status);
        }

        /// <summary>
        /// Mixture log-likelihood truncated to 0..9 jumps. The k-jump component has weight
        /// e^-λ·λ^k/k!, mean muARMA + k·jumpMu and variance var + k·jumpVar. For each point the
        /// weighted normal densities are summed, and the logs of those sums are added up. Weight
        /// left beyond nine jumps is dropped, and more is dropped as λ grows. Does not change the
        /// fields.
        /// </summary>
        internal double LogLikelihood(double muARMA, double var, double lambda, double jumpMu, double jumpVar, bool useLambdaThresholds = true)
        {
            // An invalid point returns negative infinity, so it scores below any finite
            // likelihood.
            if (!Valid(muARMA, var, lambda, jumpMu, jumpVar, useLambdaThresholds)) return double.NegativeInfinity;

            int dataPoints = m_Data.Length;

            double logLikelihood = 0.0;

            int n = 10;
            double[] prob = new double[n];
            double[] mu = new double[n];
            double[] sigma2 = new double[n];
            double[] factor = new double[n];

            prob[0] = Math.Exp(-lambda);
            mu[0] = muARMA;
            sigma2[0] = var;
            // factor holds the normal density's normalising constant for each component.
            factor[0] = 1.0 / Math.Sqrt(2 * Math.PI * var);

            for (int i = 1; i < n; i++)
            {
                // The recurrence gives Poisson probabilities without factorials; e.g. λ = 0.1
                // gives 0.904837, 0.0904837, 0.00452419. Each extra jump adds one jumpMu and one
                // jumpVar.
                prob[i] = prob[i - 1] * lambda / i;
                mu[i] = mu[i - 1] + jumpMu;
                sigma2[i] = sigma2[i - 1] + jumpVar;
                factor[i] = 1.0 / Math.Sqrt(2 * Math.PI * sigma2[i]);
            }

            for (int t = 0; t < dataPoints; t++)
            {
                double probTotal = 0.0;
                for (int i = 0; i < n; i++)
                {
                    double probTmp = m_Data[t] - mu[i];
                    probTotal += prob[i] * factor[i] * Math.Exp(-0.5 * probTmp * probTmp / sigma2[i]);
                }
                // If every component density underflows to zero, Math.Log returns negative
                // infinity for the whole sum.
                logLikelihood += Math.Log(probTotal);
            }

            return logLikelihood;
        }

        internal double LogLikelihood(bool useLambdaThresholds = true)
        {
            return LogLikelihood(m_MuARMA, m_Var, m_Lambda, m_JumpMu, m_JumpVar, useLambdaThresholds);
        }

        /// <summary>
        /// The !(x &gt;= 0.0) form rejects NaN as well as negatives; the means must be finite. The
        /// λ bounds apply only when useLambdaThresholds is true.
        /// </summary>
        private bool Valid(double muARMA, double var, double lambda, double jumpMu, double jumpVar, bool useLambdaThresholds = true)
        {
            if (double.IsNaN(muARMA) || double.IsInfinity(muARMA)) return false;
            if (!(var >= 0.0)) return false;
            if (!(lambda >= 0.0)) return false;
            if (double.IsNaN(jumpMu) || double.IsInfinity(jumpMu)) return false;
            if (!(jumpVar >= 0.0)) return false;

            if (useLambdaThresholds)
            {
                if (lambda < m_LambdaMin) return false;
                if (lambda > m_LambdaMax) return false;
            }
            return true;
        }
        
        /// <summary>
        /// Residuals are returns minus the mixture mean m_MuARMA + λ·jumpMu, not standardized.
        /// </summary>
        private double[] Residuals()
        {
            double mean = m_MuARMA + m_Lambda * m_JumpMu;
            return m_Data.Select(x => x - mean).ToArray(); ;
        }

        /// <summary>
        /// Searches all five parameters at once, with λ thresholds on, so candidate λ values
        /// outside [m_LambdaMin, m_LambdaMax] score negative infinity. Item1 of the result is the
        /// best point found.
        /// </summary>
        private void Optimization()
        {
            double[] initial = new double[5];
            {
                initial[0] = m_MuARMA;
                initial[1] = m_Var;
                initial[2] = m_Lambda;
                initial[3] = m_JumpMu;
                initial[4] = m_JumpVar;
            }

            Func<double[], double> loglik = (phi) => { return LogLikelihood(phi[0], phi[1], phi[2], phi[3], phi[4], true); };
            NelderMead n = new NelderMead(5, loglik, initial, null, 1500, 1E-07);
            var result = n.Optimize();
            double[] minimum = result.Item1;
            {
                m_MuARMA = minimum[0];
                m_Var = minimum[1];
                m_Lambda = minimum[2];
                m_JumpMu = minimum[3];
                m_JumpVar = minimum[4];
            }
        }

        /// <summary>
        /// Seeds the parameters from moments. Points flagged as jumps by the 3σ rule form one group
        /// and the rest the other. The diffusion mean and variance come from the non-jump points,
        /// and jump mean and variance are the jump group's excess over them. λ is the flagged
        /// fraction, bounded by a normal-approximation 95% interval.
        /// </summary>
        private void GetInitialApproximation()
        {
            int N = m_Data.Count();
            int[] jump = GetJumpAndNoJump();

            int noOfJumps = 0;
            double sumJumps = 0, sumNoJumps = 0; 
            for (int i = 0; i < N; i++)
            {
                if (jump[i] == 1)
                {
                    noOfJumps += 1;
                    sumJumps += m_Data[i];
                }
                else
                {
                    sumNoJumps += m_Data[i];
                }
            }
            
            m_MuARMA = sumNoJumps / (N - noOfJumps);
            // A jump return is diffusion plus jump, so the jump mean is the jump-group mean minus
            // the diffusion mean; with no jumps it is 0.
            m_JumpMu = noOfJumps == 0 ? 0.0 : sumJumps / noOfJumps - m_MuARMA;

            double jumpSquare = 0, noJumpSquare = 0;
            for (int i = 0; i < N; i++)
            {
                double value;
                if (jump[i] == 1)
                {
                    value = m_Data[i] - m_MuARMA - m_JumpMu;
                    jumpSquare += value * value;
                }
                else
                {
                    value = m_Data[i] - m_MuARMA;
                    noJumpSquare += value * value;
                }
            }

            m_Var = noJumpSquare / (N - noOfJumps);
            m_JumpVar = noOfJumps == 0 ? 0.0 : jumpSquare / noOfJumps - m_Var;
            // The excess variance can come out negative (or NaN); the !(>= 0) test clamps both
            // cases to 0.
            if (!(m_JumpVar >= 0)) m_JumpVar = 0.0;

            m_Lambda = (double)noOfJumps / (double)N;
            // Binomial 1.96·standard-error half-width plus 0.5/N. Example: N = 100 with 2 jumps
            // gives λ = 0.02, width = 1.96·0.014 + 0.005 = 0.03244, bounds [-0.01244, 0.05244];
            // the negative lower bound is harmless because Valid also requires λ ≥ 0.
            double width = 1.96 * Math.Sqrt(m_Lambda * (1.0 - m_Lambda) / N) + 0.5 / N;
            m_LambdaMin = m_Lambda - width;
            m_LambdaMax = m_Lambda + width;            
        }

        /// <summary>
        /// Flags 1 for points outside the open interval mean ± 3σ, using the population σ (divided
        /// by N). A point exactly on a boundary counts as a jump.
        /// </summary>
        private int[] GetJumpAndNoJump()
        {
            int N = m_Data.Length;
            int[] jump = new int[N];
            double mean = m_Data.Sum() / N;
            double sigma = Math.Sqrt(m_Data.Sum(x => (x - mean) * (x - mean)) / N);
            double left = mean - 3.0 * sigma, right = mean + 3.0 * sigma;

            for (int i = 0; i < N; i++)
            {
                if (m_Data[i] > left && m_Data[i] < right) jump[i] = 0;
                else jump[i] = 1;
            }

            return jump;
        }      
 
        /// <summary>
        /// Inverts the reported parameters: var = σ², m_MuARMA = μ − σ²/2, jump variance = jump σ².
        /// The λ bounds and m_Data are left alone.
        /// </summary>
        internal override void SetParameters(List<Parameter> parameters)
        {
            double sigma = Parameter.GetParameter(parameters, c_ParameterNameSigma);
            m_Var = sigma * sigma;
            m_MuARMA = Parameter.GetParameter(parameters, c_ParameterNameMu) - m_Var / 2.0;
            m_Lambda = Parameter.GetParameter(parameters, c_ParameterNameLambda);
            m_JumpMu = Parameter.GetParameter(parameters, c_ParameterNameJumpMu);
            double jumpSigma = Parameter.GetParameter(parameters, c_ParameterNameJumpSigma);
            m_JumpVar = jumpSigma * jumpSigma;
        }

        /// <summary>
        /// No synchronization data is needed; ExtractStartValues returns null for this model.
        /// </summary>
        public override int MinimumSyncLength
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Ignores input and fills all N entries with the mixture mean m_MuARMA + λ·jumpMu.
        /// </summary>
        public override double[] GenerateTimeSeriesBackward(double[] input, int N)
        {
            double x = m_MuARMA + m_Lambda * m_JumpMu;
            double[] result = new double[N];
            for (int i = N - 1 ; i >= 0; i--)
                result[i] = x;

            return result;
        }

        /// <summary>
        /// startValues is not used. The generator receives the reported drift MuGBM and standard
        /// deviations, not variances.
        /// </summary>
        internal override GenerateData.GeneratedData GenerateData(StartParameters.ModelSpecificStartUpValues startValues,
            int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats,
            double[] xValues, double[] pValues)
        {
            return Galvator.DT.Native.TimesSeries.GenerateData.GBMJD(MuGBM, Math.Sqrt(m_Var), m_Lambda, m_JumpMu, Math.Sqrt(m_JumpVar), numPoints, seed,
                dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
        }

        /// <summary>
        /// Array order is μ, σ, λ, jump μ, jump σ, matching ParameterListAtRisk and
        /// SetAtRiskParameters.
        /// </summary>
        internal override GenerateData.GeneratedData GenerateDataWithAtRiskParameters(double[] atRiskParameters, int numPoints, int seed, DataTransformations dataTransformations,
            int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
        {
            return Galvator.DT.Native.TimesSeries.GenerateData.GBMJD(atRiskParameters[0], atRiskParameters[1], atRiskParameters[2],
                atRiskParameters[3], atRiskParameters[4], numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
        }

        /// <summary>
        /// Same conversion as SetParameters, reading the at-risk array order.
        /// </summary>
        internal override void SetAtRiskParameters(double[] parameters)
        {
            m_Var = parameters[1] * parameters[1];
            m_MuARMA = parameters[0] - 0.5 * m_Var;
            m_Lambda = parameters[2];
            m_JumpMu = parameters[3];
            m_JumpVar = parameters[4] * parameters[4];
        }

        internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
        {
            return new double[] { MuGBM, Math.Sqrt(m_Var), m_Lambda, m_JumpMu, Math.Sqrt(m_JumpVar) };
        }

        /// <summary>
        /// Reads by name from the list, in the same five-entry order as the field-based overload.
        /// </summary>
        internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
        {
            return new double[] { Parameter.GetParameter(parameters, c_ParameterNameMu), Parameter.GetParameter(parameters, c_ParameterNameSigma),
                                  Parameter.GetParameter(parameters, c_ParameterNameLambda), Parameter.GetParameter(parameters, c_ParameterNameJumpMu), Parameter.GetParameter(parameters, c_ParameterNameJumpSigma) };
        }

        internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
        {
            return null;
        }

        /// <summary>
        /// Entries follow the at-risk array order; σ, λ and jump σ get a lower domain limit at 0.
        /// </summary>
        public override ParameterInfo[] AtRiskParametersInfo()
        {
            return new ParameterInfo[]
            {
                new ParameterInfo(c_ParameterNameMu, 0.0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameSigma, 0.05, new DomainLimit(0.0, true), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameLambda, 0.05, new DomainLimit(0.0, true), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameJumpMu, 0.02, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameJumpSigma, 0.001, new DomainLimit(0.0, true), DomainLimit.PositiveInfinity(), true),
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

    /// <summary>
    /// MA(1) model x_t = μ + ε_t + b1·ε_{t−1}, matching the residual recursion, the one-step
    /// forecast and psi[1] = b1. The variance is never searched directly; it is profiled out and
    /// set after each optimization.
    /// </summary>
    public class ModelMA1 : ModelARMA
    {
        private const string c_FunctionAtRisk = "RiskMA1";

        private const string c_ParameterNameMu = "μ";
        private const string c_ParameterNameSigma = "σ";
        private const string c_ParameterNameB1 = "b1";
        private const string c_ParameterNameE0 = "ε0";

        private double m_B1;
        private double m_Mu;
        private double m_Var;

        private double[] m_Data;

        /// <summary>
        /// Holds the filtered last innovation Z_N1 and its variance, taken from a Kalman pass over
        /// the synchronization data. Its result depends on the model's current m_Mu and m_B1, so
        /// build it after fitting or setting parameters.
        /// </summary>
        private class StartUpValuesMA1 : StartParameters.ModelSpecificStartUpValues
        {
            public const int MIN_SYNC_LENGTH = 0;

            internal double Z_N1 { get; private set; }
            internal double VarZ_N1 { get; private set; }

            internal StartUpValuesMA1(double[] synchronizationData, ModelMA1 model)
            {
                double[] A = null;
                double[,] P = null;

                double[] demeanedSyncData = synchronizationData.Select(x => x - model.m_Mu).ToArray();
                // A and P start null, so RunKalman supplies a zero state and identity covariance.
                // Only the filtered state is kept; the likelihood and residuals are discarded.
                model.RunKalman(out double unused1, out double[] unused2, ref A, ref P, demeanedSyncData);

                Z_N1 = A[0];
                VarZ_N1 = P[0, 0];
            }
        }

        public override string ToString()
        {
            return "MA(1)";
        }

        protected override double Variance => m_Var;

        /// <summary>
        /// Seeds μ with the sample mean, optimizes b1 alone by CSS with μ fixed, then optimizes b1
        /// and μ together with the requested method, so the second search starts from a better b1.
        /// </summary>
        internal override FitResult FitModel(FitInput input, FitMethod method)
        {
            if (input.IsConstantSequence)
            {
                return InvalidFitResult(input, FitStatus.ConstantSequence);
            }

            m_Data = input.DataTransformed;
            GetInitialApproximation();
            UIRefresher.RefreshUI();
            OptimizationConstantMu(FitMethod.CSS);
            UIRefresher.RefreshUI();
            Optimization(method);

            List<Parameter> parameters = new List<Parameter>()
            {
                new Parameter(c_ParameterNameMu, m_Mu),
                new Parameter(c_ParameterNameSigma, Math.Sqrt(m_Var)),
                new Parameter(c_ParameterNameB1, m_B1),
            };

            // One final Kalman pass at the fitted values gives the exact log-likelihood and
            // residuals; the conditional likelihood is reported beside it, and 3 is the parameter
            // count.
            double[] A = null;
            double[,] P = null;
            RunKalman(out double logLikelihood, out double[] residuals, ref A, ref P);
            Collection<Statistic> statistics = new Collection<Statistic>();
            statistics.Add(new Statistic(Statistic.StatisticType.LogLikelihood, logLikelihood));
            statistics.Add(new Statistic(Statistic.StatisticType.CondLogLikelihood, ConditionalLogLikelihood()));
            statistics.Add(Statistic.StatisticAIC(logLikelihood, 3));
            statistics.Add(Statistic.StatisticBIC(logLikelihood, 3, m_Data.Length));

            return new FitResult(this, parameters, statistics, input, residuals, FitStatus.OK);
        }

        private FitResult InvalidFitResult(FitInput input, FitStatus status)
        {
            List<Parameter> parameters = new List<Parameter>()
            {
                new Parameter(c_ParameterNameMu, double.NaN),
                new Parameter(c_ParameterNameSigma, double.NaN),
                new Parameter(c_ParameterNameB1, double.NaN),
            };

            Collection<Statistic> statistics = new Collection<Statistic>()
            { Statistic.Dummy(Statistic.StatisticType.AIC),
              Statistic.Dummy(Statistic.StatisticType.BIC) };

            return new FitResult(this, parameters, statistics, input, null, status);
        }

        /// <summary>
        /// State-space form with state [ε_t, ε_{t−1}]: F maps the state to the observation, G
        /// shifts ε_t into the lag slot, and Q puts unit noise on ε_t only. Null A and P get the
        /// default start; otherwise filtering starts from the supplied state. StartUpValuesMA1
        /// reads A and P after this call as the end state. Null data means the demeaned fitted
        /// series.
        /// </summary>
        private void RunKalman(out double logLikelihood, out double[] residuals, ref double[] A, ref double[,] P, double[] data = null)
        {
            if (data == null)
            {
                data = m_Data.Select(x => x - m_Mu).ToArray();
            }

            double[] F = new double[] { 1.0, m_B1 };
            double[,] G = new double[,] { { 0.0, 0.0 }, { 1.0, 0.0 } };

            double[,] Q = new double[,] { { 1.0, 0.0 }, { 0.0, 0.0 } };

            if (A == null)
            {
                A = new double[2] { 0.0, 0.0 };
            }
            if (P == null)
            {
                P = new double[,] { { 1.0, 0.0 },
                                { 0.0, 1.0 } };
            }

            Utilities.KalmanFilter(data, 2, F, G, Q, A, P, out double sumOfLogDenominators, out double sumOfRatios, out residuals);

            // Gaussian log-likelihood with m_Var factored out of the filter's sums: −½[N·ln(2πσ²)
            // + Σ ln f + Σ ratio / σ²].
            logLikelihood = -(data.Length * Math.Log(2.0 * Math.PI * m_Var) + sumOfLogDenominators + sumOfRatios / m_Var) / 2.0;
        }

        private bool Valid()
        {
            return Valid(m_B1, m_Mu, m_Var);
        }

        /// <summary>
        /// b1 may be infinite but not NaN, μ must be finite, and var must be non-negative and not
        /// NaN.
        /// </summary>
        private bool Valid(double b1, double mu, double var)
        {
            if (double.IsNaN(b1)) return false;
            if (double.IsNaN(mu) || double.IsInfinity(mu)) return false;
            if (!(var >= 0.0)) return false;
            
            return true;
        }

        /// <summary>
        /// Strict bounds: b1 = ±1 counts as non-invertible.
        /// </summary>
        private bool Invertible(double b1)
        {
            return b1 < 1.0 && b1 > -1.0;
        }
        /// <summary>
        /// Each candidate's variance is profiled out and discarded through dummyVar. Non-invertible
        /// b1 scores negative infinity. After the search, m_Var is recomputed at the optimum with
        /// the same method, so the three fields agree.
        /// </summary>
        private void Optimization(FitMethod method)
        {
            double dummyVar;
            double[] initial = new double[2] { m_B1, m_Mu };
            Func<double[], double> loglik = (phi) => { return method == FitMethod.CSS ? ConditionalLogLikelihoodWithBestVariance(phi[0], phi[1], out dummyVar, true) : LogLikelihoodWithBestVariance(phi[0], phi[1], out dummyVar, true); };
            Optimizer o = new Optimizer(2, loglik, initial, 1E-08, 1E-06, 1E-08, 500, 200000, true);

            var result = o.Optimize();
            double[] minimum = result.Item1;
            m_B1 = minimum[0];
            m_Mu = minimum[1];
            if (method == FitMethod.CSS) ConditionalLogLikelihoodWithBestVariance(m_B1, m_Mu, out m_Var);
            else LogLikelihoodWithBestVariance(m_B1, m_Mu, out m_Var);
        }

        /// <summary>
        /// Same as Optimization but searches b1 only, with m_Mu held at its current value.
        /// </summary>
        private void OptimizationConstantMu(FitMethod method)
        {
            double dummyVar;
            double[] initial = new double[1] { m_B1 };
            Func<double[], double> loglik = (phi) => { return method == FitMethod.CSS ? ConditionalLogLikelihoodWithBestVariance(phi[0], m_Mu, out dummyVar, true) : LogLikelihoodWithBestVariance(phi[0], m_Mu, out dummyVar, true); };
            Optimizer o = new Optimizer(1, loglik, initial, 1E-08, 1E-06, 1E-08, 500, 200000, true);

            var result = o.Optimize();
            double[] minimum = result.Item1;
            m_B1 = minimum[0];
            if (method == FitMethod.CSS) ConditionalLogLikelihoodWithBestVariance(m_B1, m_Mu, out m_Var);
            else LogLikelihoodWithBestVariance(m_B1, m_Mu, out m_Var);
        }

        /// <summary>
        /// Exact likelihood at the given parameters via a fresh Kalman pass from the default start
        /// state; no field is changed.
        /// </summary>
        internal double LogLikelihood(double b1, double mu, double var, bool rejectNonInvertible = false)
        {
            if (!Valid(b1, mu, var)) return double.NegativeInfinity;
            if (rejectNonInvertible && !Invertible(b1)) return double.NegativeInfinity;

            double[] data = m_Data.Select(x => x - mu).ToArray();

            double[] F = new double[] { 1.0, b1 };
            double[,] G = new double[,] { { 0.0, 0.0 }, { 1.0, 0.0 } };

            double[,] Q = new double[,] { { 1.0, 0.0 },
                                { 0.0, 0.0 } };

            double[] A = new double[] { 0.0, 0.0 };
            double[,] P = new double[,] { { 1.0, 0.0 },
                                { 0.0, 1.0 } };

            Utilities.KalmanFilter(data, 2, F, G, Q, A, P, out double sumOfLogDenominators, out double sumOfRatios, out double[] unused);

            return -(data.Length * Math.Log(2.0 * Math.PI * var) + sumOfLogDenominators + sumOfRatios / var) / 2.0;
        }
               
        internal double LogLikelihood(bool rejectNonInvertible = false)
        {
            return LogLikelihood(m_B1, m_Mu, m_Var, rejectNonInvertible);
        }

        /// <summary>
        /// Conditional likelihood with presample ε = 0. Example: data [1, 2], μ = 1, b1 = 0.5 gives
        /// ε = 0, then 2 − 1 − 0.5·0 = 1, so the sum of squares is 1.
        /// </summary>
        internal double ConditionalLogLikelihood(double b1, double mu, double var, bool rejectNonInvertible = false)
        {
            if (!Valid(b1, mu, var)) return double.NegativeInfinity;
            if (rejectNonInvertible && !Invertible(b1)) return double.NegativeInfinity;

            int N = m_Data.Length;
            double eps = 0.0;
            double sumOfSquares = 0.0;
            for (int i = 0; i < N; i++)
            {
                eps = m_Data[i] - mu - b1 * eps;
                sumOfSquares += eps * eps;
            }
            return -0.5 * (N * Math.Log(2.0 * Math.PI * var) + sumOfSquares / var);
        }

        internal double ConditionalLogLikelihood(bool rejectNonInvertible = false)
        {
            return ConditionalLogLikelihood(m_B1, m_Mu, m_Var, rejectNonInvertible);
        }

        /// <summary>
        /// Plugs in the variance that maximizes the exact likelihood, σ² = sumOfRatios/N, which
        /// reduces the likelihood to −½[N(ln 2πσ² + 1) + Σ ln f]. Valid is called with var = 1 so
        /// only b1 and μ are checked. A near-zero ratio sum gets a tiny positive floor so the log
        /// stays finite.
        /// </summary>
        internal double LogLikelihoodWithBestVariance(double b1, double mu, out double var, bool rejectNonInvertible = false)
        {
            var = double.NaN;

            if (!Valid(b1, mu, 1)) return double.NegativeInfinity;
            if (rejectNonInvertible && !Invertible(b1)) return double.NegativeInfinity;

            double[] data = m_Data.Select(x => x - mu).ToArray();

            double[] F = new double[] { 1.0, b1 };
            double[,] G = new double[,] { { 0.0, 0.0 }, { 1.0, 0.0 } };

            double[,] Q = new double[,] { { 1.0, 0.0 },
                                { 0.0, 0.0 } };

            double[] A = new double[] { 0.0, 0.0 };
            double[,] P = new double[,] { { 1.0, 0.0 },
                                { 0.0, 1.0 } };

            Utilities.KalmanFilter(data, 2, F, G, Q, A, P, out double sumOfLogDenominators, out double sumOfRatios, out double[] unused);

            int N = m_Data.Length;
            if (sumOfRatios < double.Epsilon)
            {
                var = 4E-323;
            }
            else
            {
                var = sumOfRatios / N;
            }
          
            return -0.5 * (N * (Math.Log(2.0 * Math.PI * var) + 1.0) + sumOfLogDenominators);
        }

        /// <summary>
        /// Conditional counterpart: σ² = sumOfSquares/N, with the same floor for a near-zero sum of
        /// squares.
        /// </summary>
        internal double ConditionalLogLikelihoodWithBestVariance(double b1, double mu, out double var, bool rejectNonInvertible = false)
        {
            var = double.NaN;

            if (!Valid(b1, mu, 1)) return double.NegativeInfinity;
            if (rejectNonInvertible && !Invertible(b1)) return double.NegativeInfinity;

            int N = m_Data.Length;
            double eps = 0.0;
            double sumOfSquares = 0.0;
            for (int i = 0; i < N; i++)
            {
                eps = m_Data[i] - mu - b1 * eps;
                sumOfSquares += eps * eps;
            }
            if (sumOfSquares < double.Epsilon)
            {
                var = 4E-323;
            }
            else
            {
                var = sumOfSquares / N;
            }

            return -0.5 * N * (Math.Log(2.0 * Math.PI * var) + 1.0);
        }

        /// <summary>
        /// Sample mean for μ, b1 = 0, and variance from Var(x) = σ²(1 + b1²), where the factor is 1
        /// because b1 was just zeroed. A non-positive result is floored to 0.0001. With N = 1 the
        /// (N − 1) divisor gives NaN, which escapes the floor, fails Valid, and is reset to 1. The
        /// Valid fallback does not reset m_Mu.
        /// </summary>
        private void GetInitialApproximation()
        {
            int N = m_Data.Count();
            double sum = m_Data.Sum();
            m_Mu = sum / N;
            m_B1 = 0.0;
            double varSum = m_Data.Sum(x => (x - m_Mu) * (x - m_Mu));
            m_Var = varSum / (N - 1) / VarianceFactor();
            if (m_Var <= 0.0) m_Var = 0.0001;
            if (!Valid())
            {
                m_B1 = 0.0;
                m_Var = 1.0;
            }
        }

        /// <summary>
        /// Ratio of an MA(1) series' variance to its innovation variance.
        /// </summary>
        private double VarianceFactor()
        {
            return 1.0 + m_B1 * m_B1;
        }

        /// <summary>
        /// Direct mapping, except that σ is squared into m_Var.
        /// </summary>
        internal override void SetParameters(List<Parameter> parameters)
        {
            m_Mu = Parameter.GetParameter(parameters, c_ParameterNameMu);
            double sigma = Parameter.GetParameter(parameters, c_ParameterNameSigma);
            m_Var = sigma * sigma;
            m_B1 = Parameter.GetParameter(parameters, c_ParameterNameB1);
        }

        public override int MinimumSyncLength
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Ignores input and fills N entries with the mean μ.
        /// </summary>
        public override double[] GenerateTimeSeriesBackward(double[] input, int N)
        {
            double[] result = new double[N];
            for (int i = N - 1; i >= 0; i--)
                result[i] = m_Mu;
            return result;
        }
        
        /// <summary>
        /// startValues must be the StartUpValuesMA1 made by ExtractStartValues, because Z_N1 seeds
        /// the first step.
        /// </summary>
        internal override GenerateData.GeneratedData GenerateData(StartParameters.ModelSpecificStartUpValues startValues,
            int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats,
            double[] xValues, double[] pValues)
        {
            var startUpValuesMA1 = (StartUpValuesMA1)startValues;
            return Galvator.DT.Native.TimesSeries.GenerateData.MA1(m_Mu, Math.Sqrt(m_Var), m_B1, startUpValuesMA1.Z_N1, numPoints, seed,
                dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
        }

        /// <summary>
        /// Array order is μ, σ, b1, ε0, with ε0 playing the role of Z_N1.
        /// </summary>
        internal override GenerateData.GeneratedData GenerateDataWithAtRiskParameters(double[] atRiskParameters, int numPoints, int seed, DataTransformations dataTransformations,
            int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
        {
            return Galvator.DT.Native.TimesSeries.GenerateData.MA1(atRiskParameters[0], atRiskParameters[1], atRiskParameters[2], atRiskParameters[3],
                numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
        }

        /// <summary>
        /// Only the first step feels the last innovation, because MA(1) memory is one step.
        /// Example: μ = 0.1, b1 = 0.5, Z_N1 = 0.2 gives [0.2, 0.1, 0.1, …].
        /// </summary>
        protected override double[] MakePointForecast(int length, StartParameters.ModelSpecificStartUpValues startValues)
        {
            double z_N1 = ((StartUpValuesMA1)startValues).Z_N1;
            double[] unconditionalForecast = new double[length];
            if (length >= 1) unconditionalForecast[0] = m_Mu + m_B1 * z_N1;
            for (int i = 1; i < length; ++i)
                unconditionalForecast[i] = m_Mu;
            return unconditionalForecast;
        }

        /// <summary>
        /// MA(1) psi weights are 1, b1, then zeros for every later lag.
        /// </summary>
        protected override double[] MakePsi(int length)
        {
            double[] psi = new double[length];
            if (length > 0) psi[0] = 1.0;
            if (length > 1) psi[1] = m_B1;
            return psi;
        }

        /// <summary>
        /// Only the first three entries are read; the fourth, ε0, is not stored.
        /// </summary>
        internal override void SetAtRiskParameters(double[] parameters)
        {
            m_Mu = parameters[0];
            m_Var = parameters[1] * parameters[1];
            m_B1 = parameters[2];           
        }

        /// <summary>
        /// Appends the filtered Z_N1 as the fourth entry, so this needs the model's start values.
        /// </summary>
        internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
        {
            var startUpValuesMA1 = (StartUpValuesMA1)startValues;
            return new double[] { m_Mu, Math.Sqrt(m_Var), m_B1, startUpValuesMA1.Z_N1 };
        }

        internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
        {
            var startUpValuesMA1 = (StartUpValuesMA1)startValues;
            return new double[] { Parameter.GetParameter(parameters, c_ParameterNameMu), Parameter.GetParameter(parameters, c_ParameterNameSigma),
                                  Parameter.GetParameter(parameters, c_ParameterNameB1), startUpValuesMA1.Z_N1 };
        }
        
        internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
        {
            return new StartUpValuesMA1(synchronizationData, this);
        }
        
        /// <summary>
        /// The ε0 entry passes false as its last argument, unlike the three fitted parameters.
        /// </summary>
        public override ParameterInfo[] AtRiskParametersInfo()
        {
            return new ParameterInfo[]
            {
                new ParameterInfo(c_ParameterNameMu, 0.0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameSigma, 0.05, new DomainLimit(0.0, true), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameB1, 0.25, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), true),
                new ParameterInfo(c_ParameterNameE0, 0.0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), false),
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
