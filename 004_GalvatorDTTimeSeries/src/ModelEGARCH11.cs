/*
 * Fits and simulates an EGARCH(1,1) model, whose log σ² follows log σ²_t = ω + a1(θz + γ(|z| −
 * E|z|)) + b1·log σ²_{t−1}, with z the previous deviation from μ divided by the previous σ.
 * FitModel maps a GARCH(1,1) seed onto these parameters. It passes ConditionalVolatilityFit a
 * closure over Variances, which yields σ² for each point, or null when |b1| ≥ 1. SetParameters or
 * SetAtRiskParameters fill the fields, and ExtractStartValues runs the same recursion over
 * synchronization data. The GenerateData methods then hand the fields, the last observation and
 * its σ to the native EGARCH11 generator.
 */
using System;
using System.Collections.Generic;
using Galvator.DT.Core;
using static Galvator.DT.Core.FitLib;
using Galvator.DT.Native;
using static Galvator.DT.Native.TimesSeries;

namespace Galvator.DT.TimeSeries
{
    public class ModelEGARCH11 : Model
    {

        private const string c_FunctionAtRisk = "RiskEGARCH11";

        private const string c_ParameterNameMu = "μ";
        private const string c_ParameterNameOmega = "ω";
        private const string c_ParameterNameTheta = "θ";
        private const string c_ParameterNameGamma = "γ";
        private const string c_ParameterNameA = "a1";
        private const string c_ParameterNameB = "b1";
        private const string c_ParameterNameR0 = "Y0";
        private const string c_ParameterNameSigma0 = "σ0";

        #region private variables

        /// <summary>
        /// Only SetParameters and SetAtRiskParameters write these six fields; FitModel does not.
        /// </summary>
        private double m_Mu;
        private double m_Omega;
        private double m_Theta;
        private double m_Gamma;
        private double m_A;
        private double m_B;
        #endregion

        public override string ToString()
        {
            return "EGARCH(1,1)";
        }

        /// <summary>
        /// Conditional maximum likelihood, started from a GARCH(1,1) fit: b1 takes its
        /// persistence and ω the matching level of log σ².
        /// </summary>
        internal override FitResult FitModel(FitInput input, FitDefinition.FitMethod method)
        {
            // The names follow the order of p in Variances: p[0] μ, p[1] ω, p[2] θ, p[3] γ, p[4]
            // a1, p[5] b1.
            string[] names = { c_ParameterNameMu, c_ParameterNameOmega, c_ParameterNameTheta, c_ParameterNameGamma, c_ParameterNameA, c_ParameterNameB };
            if (input.IsConstantSequence)
            {
                return ConditionalVolatilityFit.Invalid(this, names, input, FitResult.FitStatus.ConstantSequence);
            }

            double[] data = input.DataTransformed;
            double[] g = ConditionalVolatilityFit.GarchSeed(data);
            // Takes the GARCH persistence a1 + b1 and the unconditional variance ω/(1 − a1 − b1)
            // from the seed.
            double persistence = g[2] + g[3];
            double variance = g[1] / (1 - persistence);
            // A seed with persistence outside (0, 1), or with a variance that is non-positive or
            // NaN, falls back to a persistence of 0.9 and the sample variance.
            if (!(persistence > 0 && persistence < 1 && variance > 0))
            {
                persistence = 0.9;
                variance = ConditionalVolatilityFit.SampleVariance(data);
            }
            // ω is chosen so that the stationary log σ², ω/(1 − b1), equals the log of that
            // variance. Worked example with persistence 0.9 and variance 4: ω = 0.1·ln 4 ≈ 0.139,
            // and 0.139/0.1 ≈ 1.386 = ln 4.
            double[] initial = { g[0], (1 - persistence) * Math.Log(variance), -0.1, 1.0, 0.15, persistence };

            return ConditionalVolatilityFit.Fit(this, names, input, initial, p => Variances(data, p));
        }

        /// <summary>
        /// σ² for each point from the previous ones (index 0 unused), by the same recursion as the
        /// start values, begun at the sample variance; null where |b1| &gt;= 1.
        /// </summary>
        private static double[] Variances(double[] data, double[] p)
        {
            // The log form needs no sign limits on ω, θ, γ or a1, since exp keeps σ² positive;
            // only b1 is bounded.
            if (!(Math.Abs(p[5]) < 1.0)) return null;
            // This is E|z| for a standard normal z, about 0.798, so the γ term averages 0 for
            // normal shocks.
            var eAbsZ = Math.Sqrt(2 / Math.PI);
            double[] h = new double[data.Length];
            double logH = Math.Log(ConditionalVolatilityFit.SampleVariance(data));
            for (int t = 1; t < data.Length; t++)
            {
                // z uses σ from the previous log σ². Worked example with θ = −0.1 and γ = 1: z =
                // −1 adds a1·(0.1 + 0.202) = a1·0.302, while z = 1 adds only a1·0.102, so falls
                // raise σ² more than rises.
                double z = (data[t - 1] - p[0]) / Math.Exp(0.5 * logH);
                logH = p[1] + p[4] * (p[2] * z + p[3] * (Math.Abs(z) - eAbsZ)) + p[5] * logH;
                h[t] = Math.Exp(logH);
            }
            return h;
        }

        internal override void SetParameters(List<Parameter> parameters)
        {
            m_Mu = Parameter.GetParameter(parameters, c_ParameterNameMu);
            m_Omega = Parameter.GetParameter(parameters, c_ParameterNameOmega);
            m_Theta = Parameter.GetParameter(parameters, c_ParameterNameTheta);
            m_Gamma = Parameter.GetParameter(parameters, c_ParameterNameGamma);
            m_A = Parameter.GetParameter(parameters, c_ParameterNameA);
            m_B = Parameter.GetParameter(parameters, c_ParameterNameB);
        }

        public override int MinimumSyncLength
        {
            get
            {
                return StartUpValuesEGARCH11.MIN_SYNC_LENGTH;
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
            // The cast throws InvalidCastException for start values that came from another model.
            var StartValuesEGARCH11 = (StartUpValuesEGARCH11)startValues;
            return Galvator.DT.Native.TimesSeries.GenerateData.EGARCH11(m_Mu, m_Omega, m_Theta, m_Gamma, m_A, m_B,
                StartValuesEGARCH11.Y_N1, StartValuesEGARCH11.Sigma_N1, numPoints, seed, dataTransformations,
                numPathsToGenerate, calculateStats, xValues, pValues);
        }

        internal override GenerateData.GeneratedData GenerateDataWithAtRiskParameters(
            double[] atRiskParameters,
            int numPoints,
            int seed,
            DataTransformations dataTransformations,
            int numPathsToGenerate,
            bool calculateStats,
            double[] xValues,
            double[] pValues)
        {
            // The indices follow ParameterListAtRisk; entries 6 and 7 are Y0 and σ0.
            return Galvator.DT.Native.TimesSeries.GenerateData.EGARCH11(atRiskParameters[0], atRiskParameters[1], atRiskParameters[2], atRiskParameters[3],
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
            m_Theta = parameters[2];
            m_Gamma = parameters[3];
            m_A = parameters[4];
            m_B = parameters[5];
        }

        internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
        {
            var StartValuesEGARCH11 = (StartUpValuesEGARCH11)startValues;
            return new double[] {
                m_Mu,
                m_Omega,
                m_Theta,
                m_Gamma,
                m_A,
                m_B,
                StartValuesEGARCH11.Y_N1,
                StartValuesEGARCH11.Sigma_N1 };
        }

        internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
        {
            var StartValuesEGARCH11 = (StartUpValuesEGARCH11)startValues;
            return new double[] {
                Parameter.GetParameter(parameters, c_ParameterNameMu),
                Parameter.GetParameter(parameters, c_ParameterNameOmega),
                Parameter.GetParameter(parameters, c_ParameterNameTheta),
                Parameter.GetParameter(parameters, c_ParameterNameGamma),
                Parameter.GetParameter(parameters, c_ParameterNameA),
                Parameter.GetParameter(parameters, c_ParameterNameB),
                StartValuesEGARCH11.Y_N1,
                StartValuesEGARCH11.Sigma_N1 };
        }

        internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
        {
            return new StartUpValuesEGARCH11(synchronizationData, m_Mu, m_Omega, m_Theta, m_Gamma, m_A, m_B);
        }

        /// <summary>
        /// ω has no lower limit here, because it sets a log level; only σ0 is limited below at 0.
        /// Y0 and σ0 are passed with limits: false.
        /// </summary>
        public override ParameterInfo[] AtRiskParametersInfo()
        {
            return new[]{
                new ParameterInfo(c_ParameterNameMu, 0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), limits: true),
                new ParameterInfo(c_ParameterNameOmega, 0.05, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), limits: true),
                new ParameterInfo(c_ParameterNameTheta, 0.10, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), limits: true),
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
        /// Stores log σ² and derives σ from it, so the recursion works on the log scale while
        /// callers read σ.
        /// </summary>
        private class StartUpValuesEGARCH11 : StartParameters.ModelSpecificStartUpValues
        {
            public const int MIN_SYNC_LENGTH = 1;

            internal double Y_N1 { get; private set; }
            internal double LogSigmaSquared_N1 { get; private set; }
            /// <summary>
            /// Reading returns exp(½ log σ²) = σ, and writing stores log(σ²), so the two views stay
            /// consistent.
            /// </summary>
            internal double Sigma_N1 { 
                get 
                {
                    return Math.Exp(0.5 * LogSigmaSquared_N1); 
                }
                private set 
                { 
                    LogSigmaSquared_N1 = Math.Log(value * value);
                } 
            }

            internal StartUpValuesEGARCH11(double[] synchronizationData, double mu, double omega, double theta, double gamma, double a, double b)
            {
                var N = synchronizationData.Length;
                if (N < MIN_SYNC_LENGTH) throw new ArgumentException("Invalid synchronization data.");

                // expected value of absolute value of standard normal rv
                var eAbsZ = Math.Sqrt(2 / Math.PI);

                // Starts at log σ² = 0, that is σ = 1, unlike Variances, which starts at the
                // sample variance. With a single point the loop is skipped and Sigma_N1 is 1.
                LogSigmaSquared_N1 = 0;
                for (int n = 1; n < N; ++n)
                {
                    Y_N1 = synchronizationData[n - 1];
                    // z uses the σ from before this update, as Variances does.
                    var z = (Y_N1 - mu) / Sigma_N1;
                    LogSigmaSquared_N1 = omega + a * (theta * z + gamma * (Math.Abs(z) - eAbsZ)) + b * LogSigmaSquared_N1;
                }
                // Y_N1 ends as the last point, paired with the σ computed from the points before
                // it.
                Y_N1 = synchronizationData[N - 1];
            }

        }
    }
}
