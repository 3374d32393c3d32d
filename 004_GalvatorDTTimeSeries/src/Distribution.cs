using System;
using System.Collections.Generic;
using Galvator.DT.Core;
using MathNet.Numerics.Distributions;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// A standard distribution given by its FitLib type and arguments, used for its quantile
    /// and distribution functions (sampling, normal percentiles, test p-values). Normal(μ, σ),
    /// Uniform(min, max), Poisson(λ), Student(ν) and F(ν1, ν2) are the types the time-series
    /// code asks for.
    /// </summary>
    public class Distribution
    {
        private readonly FitLib.DistributionType m_Type;
        private readonly double[] m_Args;

        /// <param name="table">X/P table of table-based types; the supported types take none.</param>
        public Distribution(FitLib.DistributionType type, double[,] table, List<double> args)
        {
            m_Type = type;
            m_Args = args.ToArray();
            bool valid;
            switch (type)
            {
                case FitLib.DistributionType.Normal: valid = m_Args.Length == 2 && Normal.IsValidParameterSet(m_Args[0], m_Args[1]); break;
                case FitLib.DistributionType.Uniform: valid = m_Args.Length == 2 && m_Args[0] <= m_Args[1]; break;
                case FitLib.DistributionType.Poisson: valid = m_Args.Length == 1 && Poisson.IsValidParameterSet(m_Args[0]); break;
                case FitLib.DistributionType.Student: valid = m_Args.Length == 1 && m_Args[0] > 0; break;
                case FitLib.DistributionType.F: valid = m_Args.Length == 2 && FisherSnedecor.IsValidParameterSet(m_Args[0], m_Args[1]); break;
                default: throw new ArgumentException("Unsupported distribution type: " + type);
            }
            if (!valid) throw new ArgumentException("Invalid arguments for " + type);
        }

        /// <summary>Cumulative probability P(X &lt;= x).</summary>
        public double XToP(double x)
        {
            switch (m_Type)
            {
                case FitLib.DistributionType.Normal: return Normal.CDF(m_Args[0], m_Args[1], x);
                case FitLib.DistributionType.Uniform: return Math.Min(1.0, Math.Max(0.0, (x - m_Args[0]) / (m_Args[1] - m_Args[0])));
                case FitLib.DistributionType.Poisson: return Poisson.CDF(m_Args[0], x);
                case FitLib.DistributionType.Student: return StudentT.CDF(0.0, 1.0, m_Args[0], x);
                default: return FisherSnedecor.CDF(m_Args[0], m_Args[1], x);
            }
        }

        /// <summary>Quantile: the smallest x with P(X &lt;= x) &gt;= p.</summary>
        public double PToX(double p)
        {
            switch (m_Type)
            {
                case FitLib.DistributionType.Normal:
                    return Normal.InvCDF(m_Args[0], m_Args[1], p);
                case FitLib.DistributionType.Uniform:
                    return m_Args[0] + p * (m_Args[1] - m_Args[0]);
                case FitLib.DistributionType.Student:
                    return StudentT.InvCDF(0.0, 1.0, m_Args[0], p);
                case FitLib.DistributionType.F:
                    return FisherSnedecor.InvCDF(m_Args[0], m_Args[1], p);
                default:
                    int k = 0;
                    while (Poisson.CDF(m_Args[0], k) < p) k++;
                    return k;
            }
        }
    }
}
