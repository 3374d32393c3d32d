using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Conditional maximum-likelihood fit shared by the EGARCH(1,1) and APARCH(1,1) models:
    /// Y(t) = μ + σ(t)·z(t), z standard normal, with σ(t)² given by the model's recursion over
    /// the past values. Parameter vectors start with μ.
    /// </summary>
    internal static class ConditionalVolatilityFit
    {
        /// <summary>
        /// GARCH(1,1) fit of the data, used as starting point: μ, ω, a1, b1.
        /// </summary>
        internal static double[] GarchSeed(double[] data)
        {
            var parameters = new ModelGARCH11().FitModel(new FitInput(data, null, ""), FitDefinition.FitMethod.MLE).Series.Parameters;
            return new[] { "μ", "ω", "a1", "b1" }.Select(n => Parameter.GetParameter(parameters, n)).ToArray();
        }

        /// <summary>
        /// Conditional log-likelihood of Y(1..T-1) given Y(0); variances(p) gives σ(t)² for
        /// t = 1..T-1 (index 0 unused), or null where p is outside the model's domain.
        /// </summary>
        internal static double ConditionalLogLikelihood(double[] data, double[] p, Func<double[], double[]> variances)
        {
            double[] h = variances(p);
            if (h == null) return double.NegativeInfinity;
            double sum = 0.0;
            for (int t = 1; t < data.Length; t++)
            {
                if (!(h[t] > 0.0) || double.IsInfinity(h[t])) return double.NegativeInfinity;
                sum += Math.Log(2.0 * Math.PI * h[t]) + (data[t] - p[0]) * (data[t] - p[0]) / h[t];
            }
            return double.IsNaN(sum) ? double.NegativeInfinity : -0.5 * sum;
        }

        /// <summary>
        /// Maximizes the conditional likelihood from the initial vector and returns the fit with
        /// its statistics and standardized residuals; the model is left holding the result.
        /// </summary>
        internal static FitResult Fit(Model model, string[] names, FitInput input, double[] initial, Func<double[], double[]> variances)
        {
            double[] data = input.DataTransformed;
            UIRefresher.RefreshUI();
            var best = new NelderMead(initial.Length, p => ConditionalLogLikelihood(data, p, variances), initial, null, 3000, 1e-9).Optimize();
            double[] p0 = best.Item1;
            List<Parameter> parameters = names.Select((n, i) => new Parameter(n, p0[i])).ToList();
            model.SetParameters(parameters);

            double[] h = variances(p0);
            double[] residuals = data.Select((y, t) => t == 0 ? double.NaN : (y - p0[0]) / Math.Sqrt(h[t])).ToArray();
            double logLikelihood = best.Item2;
            Collection<Statistic> statistics = new Collection<Statistic>()
            {
                new Statistic(Statistic.StatisticType.CondLogLikelihood, logLikelihood),
                Statistic.StatisticAIC(logLikelihood, names.Length),
                Statistic.StatisticBIC(logLikelihood, names.Length, data.Length - 1)
            };
            return new FitResult(model, parameters, statistics, input, residuals, FitResult.FitStatus.OK);
        }

        internal static FitResult Invalid(Model model, string[] names, FitInput input, FitResult.FitStatus status)
        {
            return new FitResult(model, names.Select(n => new Parameter(n, double.NaN)).ToList(),
                new Collection<Statistic>() { Statistic.Dummy(Statistic.StatisticType.AIC), Statistic.Dummy(Statistic.StatisticType.BIC) },
                input, null, status);
        }

        internal static double SampleVariance(double[] data)
        {
            double mean = data.Average();
            return data.Sum(x => (x - mean) * (x - mean)) / data.Length;
        }
    }
}
