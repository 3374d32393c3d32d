/*
 * Fits a GARCH(1,1) model, in which the conditional variance follows h(t) = omega + a * (Y(t-1) -
 * mu)^2 + b * h(t-1). FitModel stores the series in m_Data and seeds the four fields from an
 * ARMA(1,1) fit of the squared deviations. When that seed breaks the sign rules, it falls back to
 * a full ARCH(1) fit, then refines everything with Nelder-Mead over the conditional
 * log-likelihood. The start-up values replay the variance recursion over the synchronization data,
 * so the native generator receives both the last value and its variance. ConditionalLogLikelihood
 * and Residuals read m_Data and need FitModel to have run first.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Galvator.DT.TimeSeries
{
	public class ModelGARCH11 : Model
	{
		/// <summary>
		/// Weight on the previous squared deviation from the mean.
		/// </summary>
		private double m_A;
		/// <summary>
		/// Weight on the previous conditional variance h(t-1); zero reduces the model to ARCH(1).
		/// </summary>
		private double m_B;
		private double m_Mu;
		private double m_Omega;
		/// <summary>
		/// Transformed series from the last FitModel call.
		/// </summary>
		private double[] m_Data;

		public override string ToString()
		{
			return "GARCH(1,1)";
		}

		internal override FitResult FitModel(FitInput input, FitDefinition.FitMethod method)
		{
			if (input.IsConstantSequence)
			{
				// A constant series leaves no variance to model, so all four parameters come back
				// as NaN.
				return InvalidFitResult(input, FitResult.FitStatus.ConstantSequence);
			}

			m_Data = input.DataTransformed;

			GetInitialApproximation();

			UIRefresher.RefreshUI();

			Optimization();

			List<Parameter> fitResults = new List<Parameter>()
			{
				new Parameter(c_ParameterNameMu, m_Mu),
				new Parameter(c_ParameterNameOmega, m_Omega),
				new Parameter(c_ParameterNameA, m_A),
				new Parameter(c_ParameterNameB, m_B)
			};

			double conditionalLogLikelihood = ConditionalLogLikelihood();
			double[] residuals = Residuals();

			Collection<Statistic> statistics = new Collection<Statistic>();

			statistics.Add(new Statistic(Statistic.StatisticType.CondLogLikelihood, conditionalLogLikelihood));
			// Four free parameters are counted: mu, omega, a and b.
			statistics.Add(Statistic.StatisticAIC(conditionalLogLikelihood, 4));
			// The first observation only starts the recursion, so T - 1 observations are counted.
			statistics.Add(Statistic.StatisticBIC(conditionalLogLikelihood, 4, m_Data.Length - 1));

			return new FitResult(this, fitResults, statistics, input, residuals, FitResult.FitStatus.OK);
		}

		private FitResult InvalidFitResult(FitInput input, FitResult.FitStatus status)
		{
			List<Parameter> fitResults = new List<Parameter>()
			{
				new Parameter(c_ParameterNameMu, double.NaN),
				new Parameter(c_ParameterNameOmega, double.NaN),
				new Parameter(c_ParameterNameA, double.NaN),
				new Parameter(c_ParameterNameB, double.NaN)
			};

			Collection<Statistic> statistics = new Collection<Statistic>()
			{
				Statistic.Dummy(Statistic.StatisticType.AIC), Statistic.Dummy(Statistic.StatisticType.BIC)
			};

			return new FitResult(this, fitResults, statistics, input, null, status);
		}

		/// <summary>
		/// The seed has to satisfy Valid, meaning a, b and omega are all non-negative, or the
		/// likelihood would score negative infinity from the start.
		/// </summary>
		private void GetInitialApproximation()
		{
			// First using the ARMA(m,n) model for the squares of the zero-mean time series
			GetInitialApproximationARMA();

			// Example: an ARMA slope of 0.9 and MA term of -0.6 map to A 0.3 and B 0.6, which
			// pass; an MA term of +0.2 gives B -0.2, which fails and triggers the ARCH fallback.
			if (!Valid())
			{
				// If the approximation is not valid using the ARCH(1) model
				GetInitialApproximationARCH();
			}
		}

		/// <summary>
		/// The squared deviations of a GARCH(1,1) series follow an ARMA(1,1) whose AR slope is a +
		/// b and whose MA term is -b, so the fit is inverted as B = -b and A = slope + MA.
		/// </summary>
		private void GetInitialApproximationARMA()
		{
			int N = m_Data.Count();
			double sum = m_Data.Sum();

			// Assume (m_Data + mu)^2 has the same variance as m_Data
			m_Mu = sum / N;

			FitInput input = new FitInput(m_Data.Select(x => (x - m_Mu) * (x - m_Mu)).ToArray(), null, "");
			ModelAR1MA1 modelAR1MA1 = new ModelAR1MA1();

			// Results are looked up by the names below, so they must match those ModelAR1MA1
			// reports.
			List<Parameter> fitResult = modelAR1MA1.FitModel(input, FitDefinition.FitMethod.MLE).Series.Parameters;

			double mu = Parameter.GetParameter(fitResult, c_ParameterNameMu);
			double a = Parameter.GetParameter(fitResult, c_ParameterNameA);
			double b = Parameter.GetParameter(fitResult, c_ParameterNameB);

			// Uses the ARMA slope a before m_A is replaced; for example, mean 2.0 and slope 0.9
			// give omega 0.2.
			m_Omega = mu * (1 - a);
			m_A = a + b;
			m_B = -b;
		}

		/// <summary>
		/// Refits the raw series as ARCH(1), which also replaces m_Mu; setting B to 0 makes that
		/// fit a valid GARCH(1,1) starting point.
		/// </summary>
		private void GetInitialApproximationARCH()
		{
			FitInput input = new FitInput(m_Data, null, "");
			ModelARCH1 modelArch1 = new ModelARCH1();

			List<Parameter> fitResult = modelArch1.FitModel(input, FitDefinition.FitMethod.MLE).Series.Parameters;

			m_Mu = Parameter.GetParameter(fitResult, c_ParameterNameMu);
			m_Omega = Parameter.GetParameter(fitResult, c_ParameterNameOmega);
			m_A = Parameter.GetParameter(fitResult, c_ParameterNameA);
			m_B = 0.0;
		}

		/// <summary>
		/// The conditional log-likelihood function for independent variable.
		/// <para/>
		/// Based on the paper T. Bollerslev, "Generalized Autoregressive Conditional Heteroskedasticity",
		/// Journal of Econometrics 31 (1986), 301-327
		/// </summary>
		/// <param name="rejectNonStationary">If true, then function returns -inf for non-stationary time series</param>
		internal double ConditionalLogLikelihood(double a, double b, double mu, double omega, bool rejectNonStationary = false)
		{
			// Gaussian log-likelihood conditioned on the first value. Because h starts at 0, the
			// first variance is omega + a * (Y(0) - mu)^2. Example: data {1, 3, 2}, mu 2, omega 1,
			// a 0.5, b 0.4 give h(1) = 1.5 and h(2) = 1 + 0.5 + 0.4 * 1.5 = 2.1.
			if (!Valid(a, b, mu, omega))
			{
				return double.NegativeInfinity;
			}

			if (rejectNonStationary && !Stationary(a, b))
			{
				return double.NegativeInfinity;
			}

			int T = m_Data.Length;

			if (T < 1)
			{
				return 0.0;
			}

			double logHSum = 0.0; // sum of all the t by of log(h(t))
			double YhSum = 0.0; // sum of all the t-entries of (Y(t) - mu)^2 / h(t)
			// Declared outside the loop so that each step can feed the previous variance into the
			// next.
			double h = 0.0;

			for (int t = 1; t < T; t++)
			{
				h = omega + a * (m_Data[t - 1] - mu) * (m_Data[t - 1] - mu) + b * h;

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

			// The (T - 1) factor matches the number of loop terms.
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
			return ConditionalLogLikelihood(m_A, m_B, m_Mu, m_Omega, rejectNonStationary);
		}

		private bool Valid()
		{
			return Valid(m_A, m_B, m_Mu, m_Omega);
		}

		/// <summary>
		/// Every test is written as !(x &gt;= 0.0), so NaN in a, b or omega is rejected as well; mu
		/// only has to be finite.
		/// </summary>
		private bool Valid(double a, double b, double mu, double omega)
		{
			// Although a, b <= 0 gives another 'stationary' process, we want them to be > 0
			if (!(a >= 0.0))
			{
				return false;
			}

			if (!(b >= 0.0))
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
		/// Example: a 0.3 with b 0.6 gives 0.18 + 0.81 = 0.99 and passes, while b 0.65 gives 1.0825
		/// and fails; the variance test a + b &lt; 1 would pass both.
		/// </summary>
		private bool Stationary(double a, double b, bool stationaryKurtosis = true)
		{
			// 2a^2 + (a+b)^2 < 1 - more restrictive, constant kurtosis
			// a + b < 1 - less restrictive, constant variance

			if (stationaryKurtosis)
			{
				if (2 * a * a + (a + b) * (a + b) >= 1)
				{
					return false;
				}
			}
			else
			{
				if (a + b >= 1)
				{
					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// Must repeat the likelihood's recursion exactly, starting from h = 0, or the residuals
		/// would not match the fitted variances.
		/// </summary>
		internal double[] Residuals()
		{
			int T = m_Data.Length;

			double[] res = new double[T];

			if (T >= 1)
			{
				res[0] = double.NaN;
			}

			double h = 0.0;

			for (int t = 1; t < T; t++)
			{
				h = m_Omega + m_A * (m_Data[t - 1] - m_Mu) * (m_Data[t - 1] - m_Mu) + m_B * h;

				if (h < 0)
				{
					res[t] = double.NaN;
				}
				else if (h == 0)
				{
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
			// The search vector is ordered [a, b, mu, omega], unlike the parameter list; the
			// read-back below relies on the same order.
			double[] args = new double[4];
			args[0] = m_A;
			args[1] = m_B;
			args[2] = m_Mu;
			args[3] = m_Omega;

			// Non-stationary points score negative infinity, which keeps the search within the
			// kurtosis bound.
			Func<double[], double> func = (phi) => ConditionalLogLikelihood(phi[0], phi[1], phi[2], phi[3], true);
			NelderMead NM = new NelderMead(4, func, args);

			Tuple<double[], double> result = NM.Optimize();

			m_A = result.Item1[0];
			m_B = result.Item1[1];
			m_Mu = result.Item1[2];
			m_Omega = result.Item1[3];
		}

		#region Abstract class implementation

		internal override void SetParameters(List<Parameter> parameters)
		{
			// Values are looked up by name, so the order of the incoming list does not matter.
			m_Mu = Parameter.GetParameter(parameters, c_ParameterNameMu);
			m_Omega = Parameter.GetParameter(parameters, c_ParameterNameOmega);
			m_A = Parameter.GetParameter(parameters, c_ParameterNameA);
			m_B = Parameter.GetParameter(parameters, c_ParameterNameB);
		}

		public override int MinimumSyncLength
		{
			get { return StartUpValuesGARCH11.MIN_SYNC_LENGTH; }
		}

		public override double[] GenerateTimeSeriesBackward(double[] input, int N)
		{
			// Every one of the N backward values is the fitted mean m_Mu.
			double[] tsFullBack = new double[N];

			for (int i = N - 1; i >= 0; i--)
			{
				tsFullBack[i] = m_Mu;
			}
			return tsFullBack;
		}

		internal override Native.TimesSeries.GenerateData.GeneratedData GenerateData(StartParameters.ModelSpecificStartUpValues startValues, int numPoints, int seed, Native.TimesSeries.DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
		{
			StartUpValuesGARCH11 vals = (StartUpValuesGARCH11)startValues;
			// Besides the four parameters, the generator needs the last synchronization value and
			// the standard deviation derived for it.
			return Native.TimesSeries.GenerateData.GARCH11(m_Mu, m_Omega, m_A, m_B, vals.Y_N1, vals.Sigma_N1,
				numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
		}

		internal override Native.TimesSeries.GenerateData.GeneratedData GenerateDataWithAtRiskParameters(double[] atRiskParameters,
			int numPoints, int seed, Native.TimesSeries.DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
		{
			// Expects the six-slot layout [mu, omega, a, b, Y0, sigma0] produced by
			// ParameterListAtRisk.
			return Native.TimesSeries.GenerateData.GARCH11(atRiskParameters[0], atRiskParameters[1], atRiskParameters[2], atRiskParameters[3],
				atRiskParameters[4], atRiskParameters[5],
				numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
		}

		internal override void SetAtRiskParameters(double[] parameters)
		{
			// Only the first four slots are model parameters; the two start values are passed
			// straight to the generator instead.
			m_Mu = parameters[0];
			m_Omega = parameters[1];
			m_A = parameters[2];
			m_B = parameters[3];
		}

		#region Derandom

		internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
		{
			StartUpValuesGARCH11 vals = (StartUpValuesGARCH11)startValues;
			// This order must match AtRiskParametersInfo and GenerateDataWithAtRiskParameters.
			return new double[] { m_Mu, m_Omega, m_A, m_B, vals.Y_N1, vals.Sigma_N1 };
		}

		internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
		{
			StartUpValuesGARCH11 vals = (StartUpValuesGARCH11)startValues;

			return new double[]
			{
				Parameter.GetParameter(parameters, c_ParameterNameMu),
				Parameter.GetParameter(parameters, c_ParameterNameOmega),
				Parameter.GetParameter(parameters, c_ParameterNameA),
				Parameter.GetParameter(parameters, c_ParameterNameB),
				vals.Y_N1,
				vals.Sigma_N1
			};
		}

		internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
		{
			return new StartUpValuesGARCH11(synchronizationData, m_Mu, m_Omega, m_A, m_B);
		}

		public override ParameterInfo[] AtRiskParametersInfo()
		{
			// Six entries in at-risk array order; the last two describe the start values rather
			// than model parameters.
			return new ParameterInfo[]
			{
				new ParameterInfo(c_ParameterNameMu, 0, Core.FitLib.DomainLimit.NegativeInfinity(), Core.FitLib.DomainLimit.PositiveInfinity(), true),
				new ParameterInfo(c_ParameterNameOmega, 0.05, new Core.FitLib.DomainLimit(0.0, true), Core.FitLib.DomainLimit.PositiveInfinity(), true),
				new ParameterInfo(c_ParameterNameA, 0.25, Core.FitLib.DomainLimit.NegativeInfinity(), Core.FitLib.DomainLimit.PositiveInfinity(), true),
				new ParameterInfo(c_ParameterNameB, 0.35, Core.FitLib.DomainLimit.NegativeInfinity(), Core.FitLib.DomainLimit.PositiveInfinity(), true),
				new ParameterInfo(c_ParameterNameR0, 0, Core.FitLib.DomainLimit.NegativeInfinity(), Core.FitLib.DomainLimit.PositiveInfinity(), false),
				new ParameterInfo(c_ParameterNameSigma0, 0.05, new Core.FitLib.DomainLimit(0.0, true), Core.FitLib.DomainLimit.PositiveInfinity(), false)
			};
		}

		#region Start-up values

		/// <summary>
		/// Replays the variance recursion with the given parameters so that generation can continue
		/// from the end of the synchronization data.
		/// </summary>
		private class StartUpValuesGARCH11 : StartParameters.ModelSpecificStartUpValues
		{
			public const int MIN_SYNC_LENGTH = 1;

			internal double Y_N1 // Last in sync series
			{ get; private set; }

			internal double Var_N1 // Second last variance in sync series
			{ get; private set; }

			internal double Sigma_N1
			{
				get
				{
					// A non-positive variance maps to a zero sigma rather than to the NaN that
					// Math.Sqrt would return for a negative value.
					return Var_N1 > 0 ? Math.Sqrt(Var_N1) : 0;
				}

				private set
				{
					Var_N1 = value * value;
				}
			}

			internal StartUpValuesGARCH11(double[] synchronizationData, double mu, double omega, double a, double b)
			{
				int dataLen = synchronizationData.Length;

				if (dataLen < MIN_SYNC_LENGTH)
				{
					throw new ArgumentException("Invalid synchronization data.");
				}
				else
				{
					Var_N1 = 0;
					// Trace for data {y0, y1, y2}: i = 1 gives omega + a * (y0 - mu)^2, and i = 2
					// adds a * (y1 - mu)^2 + b times that value to omega. Var_N1 ends as the
					// conditional variance of y2. With one element the loop is skipped, so Var_N1
					// and Sigma_N1 stay 0.
					for (int i = 1; i < dataLen; i++)
					{
                        Y_N1 = synchronizationData[i - 1];
						Var_N1 = omega + a * (Y_N1 - mu) * (Y_N1 - mu) + b * Var_N1;
					}

					// Variance Var_N1, derived in the loop above, is not relevant for the next item in the stream
					// Only the last item (Sync_N) in synchronizationData is relevant
					// Only if synchronizationData has a single item then Var_N1 will become relevant
					Y_N1 = synchronizationData[dataLen - 1];
				}
			}
		}

		#endregion

		#endregion

		#endregion

		#region CNST & parameters

		private const string c_FunctionAtRisk = "RiskGARCH11";

		// Model parameters
		private const string c_ParameterNameMu = "μ";
		/// <summary>
		/// These keys must also match the names in the ModelAR1MA1 and ModelARCH1 results read by
		/// the initial approximations.
		/// </summary>
		private const string c_ParameterNameOmega = "ω";
		private const string c_ParameterNameA = "a1";
		private const string c_ParameterNameB = "b1";

		// Initial start-up values
		private const string c_ParameterNameR0 = "Y0";
		/// <summary>
		/// Name of the starting standard deviation slot, paired with the Y0 start value.
		/// </summary>
		private const string c_ParameterNameSigma0 = "σ0";

		public override string FunctionNameAtRisk
		{
			get { return c_FunctionAtRisk; }
		}

		#endregion
	}
}
