/*
 * Fits geometric Brownian motion to log-returns treated as independent normal draws. FitModel
 * computes their mean and variance in closed form, and the reported drift is mu = mean + variance
 * / 2, with sigma the square root of the variance. SetParameters and SetAtRiskParameters apply the
 * inverse conversion. The Variance, MakePointForecast and MakePsi overrides let the ModelARMA base
 * class treat the model as pure noise around a constant mean. No start-up state is kept, so
 * generation depends only on the drift and sigma.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Galvator.DT.TimeSeries
{
	/// <summary>
	/// Geometric Brownian motion model, GBM:
	/// Interpreted as a simplified ARMA model:
	/// Y(t) = mu' + e(t), where
	/// mu' = mu - 1/2*var, mu the drift of the GBM and var the noise variance 
	/// </summary>
	public class ModelGBM : ModelARMA
	{
		/// <summary>
		/// Mean of the log-returns, which equals the GBM drift minus half the variance.
		/// </summary>
		private double m_MuARMA;
		/// <summary>
		/// Log-return variance, computed with divisor N.
		/// </summary>
		private double m_Var;
		private double[] m_Data;

		public override string ToString()
		{
			return "GBM";
		}

		private double MuGBM
		{
			get
			{
				// Example: mean 0.01 and variance 0.0004 give a drift of 0.0102.
				return m_MuARMA + 0.5 * m_Var;
			}
		}

		protected override double Variance
		{
			get
			{
				return m_Var;
			}
		}

		internal override FitResult FitModel(FitInput input, FitDefinition.FitMethod method)
		{
			// The conversion between drift and log-return mean is only meaningful for log returns,
			// so other transformations return NaN parameters.
			if (!input.Transformation.LogReturn)
			{
				return InvalidFitResult(input, FitResult.FitStatus.RequiresLogReturn);
			}

			if (input.IsConstantSequence)
			{
				// A constant series would have zero variance, which LogLikelihood divides by.
				return InvalidFitResult(input, FitResult.FitStatus.ConstantSequence);
			}
			
			m_Data = input.DataTransformed;
			int N = m_Data.Count();

			// ARMA(0,0) models with only a noise term; formulas obtained by hand calculation
			m_MuARMA = m_Data.Sum() / N;
			// Dividing by N, not N - 1, gives the maximum-likelihood variance that LogLikelihood
			// expects.
			m_Var = m_Data.Sum(x => (x - m_MuARMA) * (x - m_MuARMA)) / N;

			List<Parameter> fitResults = new List<Parameter>()
			{
				new Parameter(c_ParameterNameMu, MuGBM), new Parameter(c_ParameterNameSigma, Math.Sqrt(m_Var))
			};

			// Residuals are raw deviations from the mean, not scaled by sigma.
			double[] residuals = Residuals();

			UIRefresher.RefreshUI();

			Collection<Statistic> statistics = new Collection<Statistic>();

			var loglikelihood = LogLikelihood();

			statistics.Add(new Statistic(Statistic.StatisticType.LogLikelihood, loglikelihood));
			statistics.Add(Statistic.StatisticAIC(loglikelihood, 2));
			// Unlike the GARCH-type models, all N observations count and two parameters are used.
			statistics.Add(Statistic.StatisticBIC(loglikelihood, 2, m_Data.Length));

			return new FitResult(this, fitResults, statistics, input, residuals, FitResult.FitStatus.OK);
		}

		private FitResult InvalidFitResult(FitInput input, FitResult.FitStatus status)
		{
			List<Parameter> fitResults = new List<Parameter>()
			{
				new Parameter(c_ParameterNameMu, double.NaN), new Parameter(c_ParameterNameSigma, double.NaN)
			};

			Collection<Statistic> statistics = new Collection<Statistic>()
			{
				Statistic.Dummy(Statistic.StatisticType.AIC), Statistic.Dummy(Statistic.StatisticType.BIC)
			};

			return new FitResult(this, fitResults, statistics, input, null, status);
		}

		/// <summary>
		/// Full Gaussian log-likelihood; var must be positive. Example: data {0, 0.02} with mean
		/// 0.01 and var 0.0001 gives -0.5 * (2 * ln(2π * 0.0001) + 2) ≈ 6.372.
		/// </summary>
		internal double LogLikelihood(double muARMA, double var)
		{
			int T = m_Data.Length;
			double sumError = m_Data.Sum(x => (x - muARMA) * (x - muARMA));

			return -0.5 * (T * Math.Log(2.0 * Math.PI * var) + sumError / var);
		}

		internal double LogLikelihood()
		{
			return LogLikelihood(m_MuARMA, m_Var);
		}

		private double[] Residuals()
		{
			return m_Data.Select(x => x - m_MuARMA).ToArray();

		}

		#region Abstract class implementation

		internal override void SetParameters(List<Parameter> parameters)
		{
			// Inverts the conversion: sigma is squared first, because the log-return mean is the
			// drift minus half that variance.
			double sigma = Parameter.GetParameter(parameters, c_ParameterNameSigma);
			m_Var = sigma * sigma;
			m_MuARMA = Parameter.GetParameter(parameters, c_ParameterNameMu) - m_Var / 2;
		}

		public override int MinimumSyncLength
		{
			// No synchronization data is needed, since there is no start-up state.
			get { return 0; }
		}

		public override double[] GenerateTimeSeriesBackward(double[] input, int N)
		{
			double[] tsFullBack = new double[N];

			for (int i = N - 1; i >= 0; i--)
			{
				tsFullBack[i] = m_MuARMA;
			}
			return tsFullBack;
		}

		internal override Native.TimesSeries.GenerateData.GeneratedData GenerateData(StartParameters.ModelSpecificStartUpValues startValues, int numPoints, int seed, Native.TimesSeries.DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
		{
			// The native GBM generator receives the drift and sigma, not the log-return mean.
			return Native.TimesSeries.GenerateData.GBM(MuGBM, Math.Sqrt(m_Var), numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
		}

		internal override Native.TimesSeries.GenerateData.GeneratedData GenerateDataWithAtRiskParameters(double[] atRiskParameters,
			int numPoints, int seed, Native.TimesSeries.DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
		{
			// Expects the two-slot layout [drift, sigma] from ParameterListAtRisk.
			return Native.TimesSeries.GenerateData.GBM(atRiskParameters[0], atRiskParameters[1], numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
		}

        protected override double[] MakePointForecast(int length, StartParameters.ModelSpecificStartUpValues startValues)
        {
            double[] result = new double[length];

            for (int i = 0; i < length; i++)
            {
                // Every forecast step is the constant log-return mean.
                result[i] = m_MuARMA;
            }

            return result;
        }

        /// <summary>
        /// Moving-average weights of pure noise: 1 at lag 0 and 0 at every later lag.
        /// </summary>
        protected override double[] MakePsi(int length)
        {
            double[] result = new double[length];

            if (length > 0)
            {
                result[0] = 1.0;
            }

            return result;
        }

        internal override void SetAtRiskParameters(double[] parameters)
		{
			// Slot 0 is the drift and slot 1 is sigma; the variance must be set first because the
			// mean is derived from it.
			m_Var = parameters[1] * parameters[1];
			m_MuARMA = parameters[0] - 0.5 * m_Var;
		}

		#region Derandom

		internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
		{
			return new double[] { MuGBM, Math.Sqrt(m_Var) };
		}

		internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
		{
			return new double[] { Parameter.GetParameter(parameters, c_ParameterNameMu), Parameter.GetParameter(parameters, c_ParameterNameSigma) };
		}

		internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
		{
			// Returns null because no start-up state exists; GenerateData does not read
			// startValues.
			return null;
		}

		public override ParameterInfo[] AtRiskParametersInfo()
		{
			// Two entries in at-risk array order; sigma's lower limit is 0.
			return new ParameterInfo[]
			{
				new ParameterInfo(c_ParameterNameMu, 0, Core.FitLib.DomainLimit.NegativeInfinity(), Core.FitLib.DomainLimit.PositiveInfinity(), true),
				new ParameterInfo(c_ParameterNameSigma, 0.05, new Core.FitLib.DomainLimit(0.0, true), Core.FitLib.DomainLimit.PositiveInfinity(), true)
			};
		}

		#endregion

		#endregion

		#region CNST & parameters

		private const string c_FunctionAtRisk = "RiskGBM";

		private const string c_ParameterNameMu = "μ";
		private const string c_ParameterNameSigma = "σ";

		public override string FunctionNameAtRisk
		{
			get { return c_FunctionAtRisk; }
		}

		#endregion
	}
}
