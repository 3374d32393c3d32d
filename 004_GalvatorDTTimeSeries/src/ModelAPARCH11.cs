/*
 * Fits and simulates an APARCH(1,1) model, in which a power δ of the conditional standard
 * deviation follows σ^δ_t = ω + a1(|e| − γe)^δ + b1·σ^δ_{t−1}, with e the previous deviation from
 * μ. FitModel seeds the six parameters from a GARCH(1,1) fit. It then gives
 * ConditionalVolatilityFit a closure over Variances, which turns each trial parameter vector into
 * a σ² series, or into null when the vector breaks the constraints. SetParameters or
 * SetAtRiskParameters fill the six fields. ExtractStartValues then runs the same recursion over
 * synchronization data to get the last observation and its σ, and the GenerateData methods pass
 * the fields and those start values to the native APARCH11 generator.
 */
using System;
using System.Collections.Generic;
using Galvator.DT.Core;
using static Galvator.DT.Core.FitLib;
using Galvator.DT.Native;
using static Galvator.DT.Native.TimesSeries;

namespace Galvator.DT.TimeSeries
{
    public class ModelAPARCH11 : Model
    {
        private const string c_FunctionAtRisk = "RiskAPARCH11";

        private const string c_ParameterNameMu = "μ";
        private const string c_ParameterNameOmega = "ω";
        private const string c_ParameterNameDelta = "δ";
        private const string c_ParameterNameGamma = "γ";
        private const string c_ParameterNameA = "a1";
        private const string c_ParameterNameB = "b1";
        private const string c_ParameterNameR0 = "Y0";
        private const string c_ParameterNameSigma0 = "σ0";

        #region private variables

        /// <summary>
        /// Only SetParameters and SetAtRiskParameters write these six fields; FitModel does not.
        /// GenerateData, ParameterListAtRisk and ExtractStartValues read them, so they must be set
        /// before those calls.
        /// </summary>
        private double m_Mu;
        private double m_Omega;
        private double m_Delta;
        private double m_Gamma;
        private double m_A;
        private double m_B;
        #endregion

        public override string ToString()
        {
            return "APARCH(1,1)";
        }

        /// <summary>
        /// Conditional maximum likelihood, started from a GARCH(1,1) fit (APARCH with δ = 2 and
        /// γ = 0 is GARCH).
        /// </summary>
        internal override FitResult FitModel(FitInput input, FitDefinition.FitMethod method)
        {
            // The names follow the order of p in Variances: p[0] μ, p[1] ω, p[2] δ, p[3] γ, p[4]
            // a1, p[5] b1.
            string[] names = { c_ParameterNameMu, c_ParameterNameOmega, c_ParameterNameDelta, c_ParameterNameGamma, c_ParameterNameA, c_ParameterNameB };
            if (input.IsConstantSequence)
            {
                return ConditionalVolatilityFit.Invalid(this, names, input, FitResult.FitStatus.ConstantSequence);
            }

            double[] data = input.DataTransformed;
            double[] g = ConditionalVolatilityFit.GarchSeed(data);
            // g is read as μ, ω, a1, b1, matching the fallback below; δ starts at 2 and γ at 0.1.
            double[] initial = { g[0], g[1], 2.0, 0.1, g[2], g[3] };
            // If the seed breaks the constraints, for example when a1 + b1 ≥ 1, the start falls
            // back to the sample mean, ω at a tenth of the sample variance, a1 = 0.1 and b1 = 0.8.
            // Their sum of 0.9 passes the check.
            if (Variances(data, initial) == null)
            {
                double variance = ConditionalVolatilityFit.SampleVariance(data);
                initial = new[] { System.Linq.Enumerable.Average(data), 0.1 * variance, 2.0, 0.1, 0.1, 0.8 };
            }

            // The lambda captures data, so every trial p is scored against the same transformed
            // series.
            return ConditionalVolatilityFit.Fit(this, names, input, initial, p => Variances(data, p));
        }

        /// <summary>
        /// σ² for each point from the previous ones (index 0 unused), by the same recursion as the
        /// start values, begun at the sample variance. Null outside ω &gt; 0, δ &gt; 0, |γ| &lt; 1,
        /// a1, b1 &gt;= 0 and a1 + b1 &lt; 1.
        /// </summary>
        private static double[] Variances(double[] data, double[] p)
        {
            // |γ| < 1 keeps |e| − γe at or above zero, so Math.Pow never receives a negative base
            // with a fractional δ.
            if (!(p[1] > 0 && p[2] > 0 && Math.Abs(p[3]) < 1 && p[4] >= 0 && p[5] >= 0 && p[4] + p[5] < 1)) return null;
            double[] h = new double[data.Length];
            // The recursion runs on σ^δ, so the sample variance s² becomes s^δ; with δ = 2 it
            // stays s².
            double sigmaDelta = Math.Pow(ConditionalVolatilityFit.SampleVariance(data), p[2] / 2);
            for (int t = 1; t < data.Length; t++)
            {
                // Worked example with γ = 0.5 and δ = 2: e = −2 gives (2 + 1)² = 9, while e = 2
                // gives (2 − 1)² = 1. With γ > 0, negative deviations therefore raise the next σ^δ
                // more than positive ones.
                double e = data[t - 1] - p[0];
                sigmaDelta = p[1] + p[4] * Math.Pow(Math.Abs(e) - p[3] * e, p[2]) + p[5] * sigmaDelta;
                // Raising σ^δ to the power 2/δ gives σ².
                h[t] = Math.Pow(sigmaDelta, 2 / p[2]);
            }
            return h;
        }

        internal override void SetParameters(List<Parameter> parameters)
        {
            m_Mu = Parameter.GetParameter(parameters, c_ParameterNameMu);
            m_Omega = Parameter.GetParameter(parameters, c_ParameterNameOmega);
            m_Delta = Parameter.GetParameter(parameters, c_ParameterNameDelta);
            m_Gamma = Parameter.GetParameter(parameters, c_ParameterNameGamma);
            m_A = Parameter.GetParameter(parameters, c_ParameterNameA);
            m_B = Parameter.GetParameter(parameters, c_ParameterNameB);
        }

        public override int MinimumSyncLength
        {
            get
            {
                return StartUpValuesAPARCH11.MIN_SYNC_LENGTH;
            }
        }

        /// <summary>
        /// Ignores input and returns N copies of μ.
        /// </summary>
        public override double[] GenerateTimeSeriesBackward(double[] input, int N)
        {
            double[] result = new double[N];

            for (int i = N - 1; i >= 0; --i)
            {
                result[i] = m_Mu;
            }

            return result;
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
            // The cast throws InvalidCastException if the start values came from another model's
            // ExtractStartValues.
            var StartValuesAPARCH11 = (StartUpValuesAPARCH11)startValues;
            return Galvator.DT.Native.TimesSeries.GenerateData.APARCH11(m_Mu, m_Omega, m_Delta, m_Gamma, m_A, m_B, 
                StartValuesAPARCH11.Y_N1, StartValuesAPARCH11.Sigma_N1, numPoints, seed, dataTransformations,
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
            // The indices follow ParameterListAtRisk: the six model parameters first, then Y0 and
            // σ0 as the generator's starting point.
            return Galvator.DT.Native.TimesSeries.GenerateData.APARCH11(atRiskParameters[0], atRiskParameters[1], atRiskParameters[2], atRiskParameters[3], 
                atRiskParameters[4], atRiskParameters[5], atRiskParameters[6], atRiskParameters[7], numPoints, seed, dataTransformations, 
                numPathsToGenerate, calculateStats, xValues, pValues);
        }

        /// <summary>
        /// Only the first six entries are read; Y0 and σ0 are not stored on the model.
        /// </summary>
        internal override void SetAtRiskParameters(double[] parameters)
        {
            m_Mu = parameters[0];
            m_Omega = parameters[1];
            m_Delta = parameters[2];
            m_Gamma = parameters[3];
            m_A = parameters[4];
            m_B = parameters[5];
        }

        internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
        {
            var StartValuesAPARCH11 = (StartUpValuesAPARCH11)startValues;
            return new double[] {
                m_Mu,
                m_Omega,
                m_Delta,
                m_Gamma,
                m_A,
                m_B,
                StartValuesAPARCH11.Y_N1,
                StartValuesAPARCH11.Sigma_N1 };
        }

        internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
        {
            var StartValuesAPARCH11 = (StartUpValuesAPARCH11)startValues;
            return new double[] {
                Parameter.GetParameter(parameters, c_ParameterNameMu),
                Parameter.GetParameter(parameters, c_ParameterNameOmega),
                Parameter.GetParameter(parameters, c_ParameterNameDelta),
                Parameter.GetParameter(parameters, c_ParameterNameGamma),
                Parameter.GetParameter(parameters, c_ParameterNameA),
                Parameter.GetParameter(parameters, c_ParameterNameB),
                StartValuesAPARCH11.Y_N1,
                StartValuesAPARCH11.Sigma_N1 };
        }

        internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
        {
            return new StartUpValuesAPARCH11(synchronizationData, m_Mu, m_Omega, m_Delta, m_Gamma, m_A, m_B);
        }

        /// <summary>
        /// The entries line up with the at-risk array. ω, δ and σ0 have a lower domain limit at 0,
        /// and the others are unlimited. Y0 and σ0 are passed with limits: false.
        /// </summary>
        public override ParameterInfo[] AtRiskParametersInfo()
        {
            return new[]{
                new ParameterInfo(c_ParameterNameMu, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), limits: true),
                new ParameterInfo(c_ParameterNameOmega, 0.05, new DomainLimit(0, true), DomainLimit.PositiveInfinity(), limits: true),
                new ParameterInfo(c_ParameterNameDelta, 0.10, new DomainLimit(0, false), DomainLimit.PositiveInfinity(), limits: true),
                new ParameterInfo(c_ParameterNameGamma, 0.20, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), limits: true),
                new ParameterInfo(c_ParameterNameA, 0.25, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), limits: true),
                new ParameterInfo(c_ParameterNameB, 0.35, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), limits: true),
                new ParameterInfo(c_ParameterNameR0, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), limits: false),
                new ParameterInfo(c_ParameterNameSigma0, 0.05, new DomainLimit(0, true), DomainLimit.PositiveInfinity(), limits : false)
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
        /// Holds the last synchronization value, Y_N1, and the conditional σ for that point,
        /// Sigma_N1.
        /// </summary>
        private class StartUpValuesAPARCH11 : StartParameters.ModelSpecificStartUpValues
        {
            public const int MIN_SYNC_LENGTH = 1;

            internal double Y_N1 { get; private set; }
            internal double Sigma_N1 { get; private set; }

            internal StartUpValuesAPARCH11(double[] synchronizationData, double mu, double omega, double delta, double gamma, double a, double b)
            {
                var N = synchronizationData.Length;
                if (N < MIN_SYNC_LENGTH) throw new ArgumentException("Invalid synchronization data.");

                // Unlike Variances, which starts at the sample variance, σ starts at 0 here, so
                // with a single point the loop is skipped and Sigma_N1 stays 0. Worked example
                // with N = 3: points 0 and 1 drive two updates, giving σ for point 2, which
                // becomes Y_N1.
                Sigma_N1 = 0;
                for (int n = 1; n < N; ++n)
                {
                    Y_N1 = synchronizationData[n - 1];
                    // This is the same recursion as in Variances, but it is stored as σ: the sum
                    // is σ^δ, and the 1/δ power takes it back to σ.
                    Sigma_N1 = Math.Pow(omega + a * Math.Pow(Math.Abs(Y_N1 - mu) - gamma * (Y_N1 - mu), delta) + b * Math.Pow(Sigma_N1, delta), 1 / delta);
                }
                Y_N1 = synchronizationData[N - 1];
            }
        }

    }

}
