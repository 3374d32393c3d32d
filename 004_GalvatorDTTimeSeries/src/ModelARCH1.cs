/*
 * Fits an ARCH(1) model to a transformed series and exposes the fitted parameters for simulation.
 * FitModel stores the series in m_Data and seeds m_A, m_Mu and m_Omega from an AR(1) fit of the
 * squared deviations. It then refines them with a Nelder-Mead search over the conditional
 * log-likelihood and reports the parameters, likelihood statistics and standardized residuals.
 * SetParameters or SetAtRiskParameters can later overwrite the same three fields before data is
 * generated. ConditionalLogLikelihood and Residuals read m_Data, so FitModel must run before
 * either of them.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Galvator.DT.TimeSeries
{
	/// <summary>
	/// Autoregressive Conditional Heteroskedasticity model, ARCH(1):
	/// Y(t) = mu + e(t)
	/// sigma^2(t) = omega + a*(Y(t-1) - mu)^2
	/// where sigma^2 is the noise variance.
	/// <para/>
	/// omega >= 0, a >= 0
	/// </summary>
	public class ModelARCH1 : Model
	{
		/// <summary>
		/// ARCH coefficient on the previous squared deviation; with m_Mu and m_Omega it forms the
		/// whole fitted state used by generation and residuals.
		/// </summary>
		private double m_A;

		private double m_Mu;
		private double m_Omega;

		/// <summary>
		/// Transformed series from the last FitModel call; the likelihood and residual methods
		/// index into it directly.
		/// </summary>
		private double[] m_Data;

		public override string ToString()
		{
			return "ARCH(1)";
		}

		internal override FitResult FitModel(FitInput input, FitDefinition.FitMethod method)
		{
			// A constant series has all squared deviations equal to zero, so there is no variance
			// to fit; every parameter is reported as NaN with dummy AIC and BIC.
			if (input.IsConstantSequence)
			{
				return InvalidFitResult(input, FitResult.FitStatus.ConstantSequence);
			}

			m_Data = input.DataTransformed;

			// The starting point must be set first, because Optimization seeds its simplex from
			// the current field values.
			GetInitialApproximation();

			UIRefresher.RefreshUI();

			Optimization();

			List<Parameter> fitResults = new List<Parameter>()
			{
				new Parameter(c_ParameterNameMu, m_Mu),
				new Parameter(c_ParameterNameOmega, m_Omega),
				new Parameter(c_ParameterNameA, m_A)
			};

			// Evaluated without the stationarity filter, so it scores whatever point the search
			// returned.
			double conditionalLogLikelihood = ConditionalLogLikelihood();
			double[] residuals = Residuals();

			Collection<Statistic> statistics = new Collection<Statistic>();

			statistics.Add(new Statistic(Statistic.StatisticType.CondLogLikelihood, conditionalLogLikelihood));
			// Three free parameters are counted: mu, omega and a.
			statistics.Add(Statistic.StatisticAIC(conditionalLogLikelihood, 3));
			// The first observation only conditions the variance and adds no likelihood term, so T
			// - 1 observations are counted.
			statistics.Add(Statistic.StatisticBIC(conditionalLogLikelihood, 3, m_Data.Length - 1));

			return new FitResult(this, fitResults, statistics, input, residuals, FitResult.FitStatus.OK);
		}

		private FitResult InvalidFitResult(FitInput input, FitResult.FitStatus status)
		{
			List<Parameter> fitResults = new List<Parameter>()
			{
				new Parameter(c_ParameterNameMu, double.NaN),
				new Parameter(c_ParameterNameOmega, double.NaN),
				new Parameter(c_ParameterNameA, double.NaN)
			};

			Collection<Statistic> statistics = new Collection<Statistic>()
			{
				Statistic.Dummy(Statistic.StatisticType.AIC), Statistic.Dummy(Statistic.StatisticType.BIC)
			};

			return new FitResult(this, fitResults, statistics, input, null, status);
		}

		/// <summary>
		/// The clamps keep the starting point inside the region the optimizer's objective accepts;
		/// a start that fails Valid or Stationary would score negative infinity from the first
		/// evaluation.
		/// </summary>
		private void GetInitialApproximation()
		{
			// First using the AR(1) model for the squares of the zero-mean time series
			GetInitialApproximationAR();

			// Different methods now only to avoid infinite-sized numbers or divide-by-zero
			if (m_A < 0)
			{
				m_A = 0;
			}

			// Example: an AR(1) slope of 0.7 gives 3 * 0.49 = 1.47 >= 1, so a becomes about
			// 0.57725, just under the kurtosis bound 1/sqrt(3).
			if (3 * m_A * m_A >= 1)
			{
				// Constant kurtosis criterion
				m_A = 1.0 / Math.Sqrt(3) - 0.0001; // Quick offset to avoid limit and -inf Log-Likelihood
			}

			if (m_Omega <= 0)
			{
				// A tiny positive omega keeps every conditional variance h above zero, so the
				// likelihood stays out of its h == 0 branches.
				m_Omega = 4e-323;
			}
		}

		/// <summary>
		/// For squared deviations z(t), an AR(1) mean mu and slope a map to ARCH terms as omega =
		/// mu * (1 - a) with the same a; for example, mean 2.0 and slope 0.4 give omega 1.2 and a
		/// 0.4.
		/// </summary>
		private void GetInitialApproximationAR()
		{
			int N = m_Data.Count();
			double sum = m_Data.Sum();

			// Assume (m_Data + mu)^2 has the same variance as m_Data
			m_Mu = sum / N;

			FitInput input = new FitInput(m_Data.Select(x => (x - m_Mu) * (x - m_Mu)).ToArray(), null, "");
			ModelAR1 modelARM1 = new ModelAR1();

			// Results are looked up by c_ParameterNameMu and c_ParameterNameA, so these strings
			// must match the names ModelAR1 puts in its result.
			List<Parameter> fitResult = modelARM1.FitModel(input, FitDefinition.FitMethod.MLE).Series.Parameters;

			double mu = Parameter.GetParameter(fitResult, c_ParameterNameMu);
			double a = Parameter.GetParameter(fitResult, c_ParameterNameA);

			m_Omega = mu * (1.0 - a);
			m_A = a;
		}

		/// <summary>
		/// The conditional log-likelihood function for independent variable.
		/// <para/>
		/// Based on the paper T. Bollerslev, "Generalized Autoregressive Conditional Heteroskedasticity",
		/// Journal of Econometrics 31 (1986), 301-327
		/// </summary>
		internal double ConditionalLogLikelihood(double a, double mu, double omega, bool rejectNonStationary = false)
		{
			// Gaussian log-likelihood conditioned on the first value: for t = 1..T-1, h(t) = omega
			// + a * (Y(t-1) - mu)^2, summing log h and (Y(t) - mu)^2 / h. Example: data {1, 3, 2},
			// mu 2, omega 1, a 0.5 give h = 1.5 twice, logHSum ≈ 0.811, YhSum ≈ 0.667, result ≈
			// -0.5 * (3.676 + 1.478) ≈ -2.577.
			if (!Valid(a, mu, omega))
			{
				return double.NegativeInfinity;
			}

			if (rejectNonStationary && !Stationary(a))
			{
				return double.NegativeInfinity;
			}

			int T = m_Data.Length;

			// An empty series scores 0; a single value also ends at 0, because the loop never runs
			// and every sum stays 0.
			if (T < 1)
			{
				return 0.0;
			}

			double logHSum = 0.0; // sum of all the t by of log(h(t))
			double YhSum = 0.0; // sum of all the t-entries of (Y(t) - mu)^2 / h(t)

			for (int t = 1; t < T; t++)
			{
				double h = omega + a * (m_Data[t - 1] - mu) * (m_Data[t - 1] - mu);

				// fail because of little negative numbers from the optimisation
				if (h < 0)
				{
					return double.NegativeInfinity;
				}
				else if (h == 0)
				{
					if (m_Data[t] == mu)
					{
						YhSum = double.PositiveInfinity;
					}
					else
					{
						return double.NegativeInfinity;
					}
				}
				else
				{
					logHSum = logHSum + Math.Log(h);
					YhSum = YhSum + (m_Data[t] - mu) * (m_Data[t] - mu) / h;
				}
			}

			// The (T - 1) factor matches the number of terms the loop added.
			double logLikely = -0.5 * ((T - 1) * Math.Log(2.0 * Math.PI) + logHSum + YhSum);

			// numerical instability means ln(0)=NaN instead of -inf
			if (double.IsNaN(logLikely))
			{
				return double.NegativeInfinity;
			}
			else
			{
				return logLikely;
			}
		}

		internal double ConditionalLogLikelihood(bool rejectNonStationary = false)
		{
			return ConditionalLogLikelihood(m_A, m_Mu, m_Omega, rejectNonStationary);
		}

		private bool Valid()
		{
			return Valid(m_A, m_Mu, m_Omega);
		}

		/// <summary>
		/// The tests are written as !(x &gt;= 0.0) so that a NaN a or omega also fails; mu only has
		/// to be finite.
		/// </summary>
		private bool Valid(double a, double mu, double omega)
		{
			// Although a <= 0 gives another 'stationary' process, we want them to be > 0
			if (!(a >= 0.0))
			{
				return false;
			}

			if (double.IsNaN(mu) || double.IsInfinity(mu))
			{
				return false;
			}

			if (!(omega >= 0.0))
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// The default kurtosis test is the tighter one: it admits a &lt; 1/sqrt(3) ≈ 0.577,
		/// whereas the variance test admits any a &lt; 1.
		/// </summary>
		private bool Stationary(double a, bool stationaryKurtosis = true)
		{
			// 0 <= 3a^2 < 1 - constant kurtosis
			// 0 <= a < 1 - constant variance

			if (stationaryKurtosis)
			{
				if (3 * a * a >= 1)
				{
					return false;
				}
			}
			else
			{
				if (a >= 1)
				{
					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// Standardized residuals (Y(t) - mu) / sqrt(h(t)) use the fitted fields and the same
		/// variance formula as the likelihood; with the data above, t = 1 gives (3 - 2) / sqrt(1.5)
		/// ≈ 0.816.
		/// </summary>
		internal double[] Residuals()
		{
			int T = m_Data.Length;

			double[] res = new double[T];

			if (T >= 1)
			{
				// The first value has no preceding observation to form h from, so it gets NaN.
				res[0] = double.NaN;
			}

			for (int t = 1; t < T; t++)
			{
				double h = m_Omega + m_A * (m_Data[t - 1] - m_Mu) * (m_Data[t - 1] - m_Mu);

				if (h < 0)
				{
					res[t] = double.NaN;
				}
				else if (h == 0)
				{
					// With zero variance, an exact hit gives 0 and any other value gives infinity
					// carrying the sign of the deviation.
					res[t] = m_Data[t] == m_Mu ? 0.0 : (m_Data[t] - m_Mu) * double.PositiveInfinity;
				}
				else
				{
					res[t] = (m_Data[t] - m_Mu) / Math.Sqrt(h);
				}
			}

			return res;
		}

		private void Optimization()
		{
			// The search vector is ordered [a, mu, omega], unlike the parameter list [mu, omega,
			// a]; the read-back below must use the same order.
			double[] args = new double[3];
			args[0] = m_A;
			args[1] = m_Mu;
			args[2] = m_Omega;

			// rejectNonStationary is true, so every point outside the kurtosis-stationary region
			// scores negative infinity and the search stays inside it.
			Func<double[], double> func = (phi) => ConditionalLogLikelihood(phi[0], phi[1], phi[2], true);
			NelderMead NM = new NelderMead(3, func, args);

			Tuple<double[], double> result = NM.Optimize();

			m_A = result.Item1[0];
			m_Mu = result.Item1[1];
			m_Omega = result.Item1[2];
		}

		#region Abstract class implementation

		internal override void SetParameters(List<Parameter> parameters)
		{
			// Values are looked up by name, so the order of the incoming list does not matter.
			m_Mu = Parameter.GetParameter(parameters, c_ParameterNameMu);
			m_Omega = Parameter.GetParameter(parameters, c_ParameterNameOmega);
			m_A = Parameter.GetParameter(parameters, c_ParameterNameA);
		}

		public override int MinimumSyncLength
		{
			// One synchronization value is enough, because the ARCH(1) variance depends only on
			// the immediately preceding value.
			get { return StartUpValuesARCH1.MIN_SYNC_LENGTH; }
		}

		/// <summary>
		/// Every one of the N backward values is the fitted mean m_Mu.
		/// </summary>
		public override double[] GenerateTimeSeriesBackward(double[] input, int N)
		{
			double[] tsFullBack = new double[N];

			for (int i = N - 1; i >= 0; i--)
			{
				tsFullBack[i] = m_Mu;
			}
			return tsFullBack;
		}

		internal override Native.TimesSeries.GenerateData.GeneratedData GenerateData(StartParameters.ModelSpecificStartUpValues startValues, int numPoints, int seed, Native.TimesSeries.DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
		{
			StartUpValuesARCH1 vals = (StartUpValuesARCH1)startValues;
			// The native generator gets mu, omega, a and the last synchronization value, in the
			// same order ParameterListAtRisk lays them out.
			return Native.TimesSeries.GenerateData.ARCH1(m_Mu, m_Omega, m_A, vals.Y_N1, 
				numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
		}

		internal override Native.TimesSeries.GenerateData.GeneratedData GenerateDataWithAtRiskParameters(double[] atRiskParameters,
			int numPoints, int seed, Native.TimesSeries.DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
		{
			// Expects the four-slot layout [mu, omega, a, Y0] produced by ParameterListAtRisk.
			return Native.TimesSeries.GenerateData.ARCH1(atRiskParameters[0], atRiskParameters[1], atRiskParameters[2], atRiskParameters[3],
				numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
		}

		internal override void SetAtRiskParameters(double[] parameters)
		{
			// Only the first three slots are model parameters; slot 3 is the start value and
			// leaves the fields alone.
			m_Mu = parameters[0];
			m_Omega = parameters[1];
			m_A = parameters[2];
		}

		#region Derandom

		internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
		{
			StartUpValuesARCH1 vals = (StartUpValuesARCH1)startValues;
			// This order must match AtRiskParametersInfo and the indexing in
			// GenerateDataWithAtRiskParameters.
			return new double[] { m_Mu, m_Omega, m_A, vals.Y_N1 };
		}

		internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
		{
			StartUpValuesARCH1 vals = (StartUpValuesARCH1)startValues;

			return new double[]
			{
				Parameter.GetParameter(parameters, c_ParameterNameMu),
				Parameter.GetParameter(parameters, c_ParameterNameOmega),
				Parameter.GetParameter(parameters, c_ParameterNameA),
				vals.Y_N1
			};
		}

		internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
		{
			return new StartUpValuesARCH1(synchronizationData, m_Mu, m_Omega, m_A);
		}

		public override ParameterInfo[] AtRiskParametersInfo()
		{
			// One entry per slot of the at-risk array, in the same order; the fourth describes the
			// start value Y0 rather than a model parameter.
			return new ParameterInfo[]
			{
				new ParameterInfo(c_ParameterNameMu, 0, Core.FitLib.DomainLimit.NegativeInfinity(), Core.FitLib.DomainLimit.PositiveInfinity(), true),
				new ParameterInfo(c_ParameterNameOmega, 0.05, new Core.FitLib.DomainLimit(0.0, true), Core.FitLib.DomainLimit.PositiveInfinity(), true),
				new ParameterInfo(c_ParameterNameA, 0.25, Core.FitLib.DomainLimit.NegativeInfinity(), Core.FitLib.DomainLimit.PositiveInfinity(), true),
				new ParameterInfo(c_ParameterNameR0, 0, Core.FitLib.DomainLimit.NegativeInfinity(), Core.FitLib.DomainLimit.PositiveInfinity(), false)
			};
		}

		#region Start-up values

		/// <summary>
		/// Carries the last synchronization value into generation as the previous observation.
		/// </summary>
		private class StartUpValuesARCH1 : StartParameters.ModelSpecificStartUpValues
		{
			public const int MIN_SYNC_LENGTH = 1;

			internal double Y_N1 { get; private set; }

			internal StartUpValuesARCH1(double[] synchronizationData, double mu, double omega, double a)
			{
				int dataLen = synchronizationData.Length;

				// Throws ArgumentException on an empty array; otherwise Y_N1 is the final element.
				if (dataLen < MIN_SYNC_LENGTH)
				{
					throw new ArgumentException("Invalid synchronization data.");
				}
				else
				{
					Y_N1 = synchronizationData[dataLen - 1];
				}
			}
		}

		#endregion

		#endregion

		#endregion

		#region CNST & parameters

		private const string c_FunctionAtRisk = "RiskARCH1";

		/// <summary>
		/// These names are the lookup keys in Parameter lists; ModelGARCH11 reads ARCH(1) fit
		/// results through its own copies of the same strings.
		/// </summary>
		internal const string c_ParameterNameMu = "μ";
		internal const string c_ParameterNameOmega = "ω";
		internal const string c_ParameterNameA = "a1";

		internal const string c_ParameterNameR0 = "Y0";

		public override string FunctionNameAtRisk
		{
			get { return c_FunctionAtRisk; }
		}

		#endregion
	}
}
