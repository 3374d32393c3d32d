/*
 * Fits and simulates a mean-reverting process with Poisson-driven normal jumps, in which each step
 * pulls the value toward μ at rate α, adds normal noise and adds a random number of jumps.
 * FitModel drives the fit. It first takes μ, σ and α from a plain ModelBMMR fit, then seeds the
 * jump mean, jump variance and λ from steps flagged as outliers, and then refines all six values
 * with Nelder–Mead on a truncated mixture log-likelihood. The fields hold the current estimates
 * and the data, and every fitting helper reads or writes them. The at-risk and generation members
 * move the same six values, plus the last observed value, to and from the native generator as
 * standard deviations.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using static Galvator.DT.Core.FitLib;
using static Galvator.DT.Native.TimesSeries;

namespace Galvator.DT.TimeSeries
{
  public class ModelBMMRJD : Model
  {
    private const string c_FunctionAtRisk = "RiskBMMRJD";
    private const string c_ParameterNameMu = "\u03BC";
    private const string c_ParameterNameSigma = "\u03C3";
    private const string c_ParameterNameAlpha = "\u03B1";
    private const string c_ParameterNameLambda = "\u03BB";
    private const string c_ParameterNameJumpMu = "\u03BC Jump";
    private const string c_ParameterNameJumpSigma = "\u03C3 Jump";
    private const string c_ParameterNameR0 = "Y0";
    /// <summary>
    /// Below this variance the no-jump mixture term has a near-zero denominator, so FitModel
    /// reports the log-likelihood as NaN.
    /// </summary>
    private const double VARIANCE_SINGULARITY_THRESHOLD = 1e-20;
    /// <summary>
    /// m_Var and m_JumpVar hold variances, while every Parameter and at-risk array exposes their
    /// square roots as σ and σ Jump.
    /// </summary>
    private double m_Mu, m_Var, m_Alpha, m_Lambda;
    private double m_JumpMu, m_JumpVar;
    /// <summary>
    /// These are NaN until GetInitialJumpParameters sets them. Comparisons with NaN are false, so
    /// NaN bounds never reject a λ in Valid.
    /// </summary>
    private double m_LambdaMin, m_LambdaMax;
    /// <summary>
    /// The data series being fitted, set by FitModel; the likelihood, residual and initial-value
    /// helpers all read it.
    /// </summary>
    private double[] m_Data;

    public override string ToString()
    {
      return "BMMRJD";
    }

    internal override FitResult FitModel(FitInput input, FitDefinition.FitMethod method)
    {
      if (input.IsConstantSequence)
      {
        return InvalidFitResult(input, FitResult.FitStatus.ConstantSequence);
      }

      // Initialize values
      m_Data = input.DataTransformed;
      // ResetParameters must run before the BMMR initialisation, because that step checks Valid
      // with λ = 0, zero jump values and NaN λ bounds, so only μ, σ² and α can fail the check.
      ResetParameters();

      UIRefresher.RefreshUI(null, double.NaN);

      GetInitialApproximationBMMR();

      UIRefresher.RefreshUI(null, double.NaN);
      // This runs after the diffusion estimates and before Optimization. It supplies the jump
      // starting values and the λ bounds that restrict the simplex search.
      GetInitialJumpParameters();
      
      UIRefresher.RefreshUI(null, double.NaN);

      // Nelder–Mead starts from the combined initial values and overwrites all six fields.
      Optimization();

      // Validate approximation
      if (m_Alpha > 10)
      {
        // Divergence detected
        return InvalidResult(input, FitResult.FitStatus.Divergent);
      }

      // Calculate residuals
      var parameters = new List<Parameter>
          {
            new Parameter(c_ParameterNameMu, m_Mu),
            new Parameter(c_ParameterNameSigma, Math.Sqrt(m_Var)),
            new Parameter(c_ParameterNameAlpha, m_Alpha),
            new Parameter(c_ParameterNameLambda, m_Lambda),
            new Parameter(c_ParameterNameJumpMu, m_JumpMu),
            new Parameter(c_ParameterNameJumpSigma, Math.Sqrt(m_JumpVar)),
          };
      // Residuals use the optimised fields, so they must be computed after Optimization.
      double[] residuals = Residuals();
      
      // Calculate statistics
      var statistics = new Collection<Statistic>();
      // Uses up to 10 jumps and no λ bounds, so the reported likelihood is not limited by the
      // search window.
      double cll = IsSingular() ? double.NaN : ApproximateCondLogLikelihood(10, false);
      // Six is the number of estimated parameters, namely μ, σ, α, λ, jump μ and jump σ.
      statistics.Add(Statistic.StatisticAIC(cll, 6));
      statistics.Add(Statistic.StatisticBIC(cll, 6, m_Data.Length));

      // Package result
      return new FitResult(this, parameters, statistics, input, residuals, FitResult.FitStatus.OK);
    }

    /// <summary>
    /// Returned for constant input. All six parameters are NaN, AIC and BIC are placeholder
    /// statistics, and there are no residuals.
    /// </summary>
    private FitResult InvalidFitResult(FitInput input, FitResult.FitStatus status)
    {
      var parameters = new List<Parameter>
          {
            new Parameter(c_ParameterNameMu, double.NaN),
            new Parameter(c_ParameterNameSigma, double.NaN),
            new Parameter(c_ParameterNameAlpha, double.NaN),
            new Parameter(c_ParameterNameLambda, double.NaN),
            new Parameter(c_ParameterNameJumpMu, double.NaN),
            new Parameter(c_ParameterNameJumpSigma, double.NaN)
          };
      var statistics = new Collection<Statistic>
          {
            Statistic.Dummy(Statistic.StatisticType.AIC),
            Statistic.Dummy(Statistic.StatisticType.BIC)
          };
      return new FitResult(this, parameters, statistics, input, null, status);
    }

    /// <summary>
    /// Checked before the final likelihood, because Vf[0] = var·avf2 feeds a 1/√(2πV) factor.
    /// </summary>
    private bool IsSingular()
    {
      return m_Var < VARIANCE_SINGULARITY_THRESHOLD;
    }

    private void ResetParameters()
    {
      m_Mu = 0;
      m_Var = 1;
      m_Alpha = 0;
      m_Lambda = 0;
      m_JumpMu = 0;
      m_JumpVar = 0;
      m_LambdaMin = double.NaN;
      m_LambdaMax = double.NaN;
    }

    #region "Private methods"

    /// <summary>
    /// Returned when the optimised α exceeds 10, with the same NaN parameters and placeholder
    /// statistics as the constant-sequence case.
    /// </summary>
    private FitResult InvalidResult(FitInput input, FitResult.FitStatus status)
    {
      var parameters = new List<Parameter>
          {
            new Parameter(c_ParameterNameMu, double.NaN),
            new Parameter(c_ParameterNameSigma, double.NaN),
            new Parameter(c_ParameterNameAlpha, double.NaN),
            new Parameter(c_ParameterNameLambda, double.NaN),
            new Parameter(c_ParameterNameJumpMu, double.NaN),
            new Parameter(c_ParameterNameJumpSigma, double.NaN)
          };
      var statistics = new Collection<Statistic>
          {
            Statistic.Dummy(Statistic.StatisticType.AIC),
            Statistic.Dummy(Statistic.StatisticType.BIC)
          };
      return new FitResult(this, parameters, statistics, input, null, status);
    }
    /// <summary>
    /// Returns (1 − e^(−α))/α, the average of e^(−αt) over one step. For example, α = 1 gives about
    /// 0.632. When 0.001·α is too small to change 1.0 in double precision, it uses the series value
    /// 1 − α/2 to avoid 0/0 near zero.
    /// </summary>
    private double AvgVanishingFactor(double alpha)
    {
      double epsilon = 0.001;

      if ((1.0 - epsilon * alpha) != 1.0)
        return (1 - Math.Exp(-alpha)) / alpha;
      return 1 - 0.5 * alpha;
    }

    #endregion

    /// <summary>
    /// Computes the log-likelihood of each step given the previous value. The jump count per step
    /// is taken as Poisson(λ) and truncated at maxNumJumps terms, and the first observation is not
    /// scored. Invalid parameters give NegativeInfinity, which lets the optimiser treat them as the
    /// worst point.
    /// </summary>
    internal double ApproximateCondLogLikelihood(
      double mu,
      double var,
      double alpha,
      double lambda,
      double jumpMu,
      double jumpVar,
      int maxNumJumps = 10,
      bool useLambdaThresholds = true)
    {
      if (!Valid(mu, var, alpha, lambda, jumpMu, jumpVar, useLambdaThresholds))
      {
        return double.NegativeInfinity;
      }

      int N = m_Data.Length;
      double cll = 0.0;

      double rho = Math.Exp(-alpha);
      double avf1 = AvgVanishingFactor(alpha);
      double avf2 = AvgVanishingFactor(2 * alpha);
      double jmu1 = jumpMu * avf1;
      // This is the per-step variance added by one jump, built from the jump's second moment
      // scaled by avf2 minus the square of its scaled mean.
      double jvar = (jumpVar + jumpMu * jumpMu) * avf2 - jmu1 * jmu1;

      // For efficiency we will precompute the exponential series coefficients.
      var Af = new double[maxNumJumps];
      var Bf = new double[maxNumJumps];
      var Vf = new double[maxNumJumps];
      var Sf = new double[maxNumJumps];
      // Af[j] is the Poisson probability of j jumps, e^(−λ)·λ^j/j!, built up one term at a time.
      // For example, λ = 0.1 gives about 0.905, 0.0905 and 0.0045.
      Af[0] = Math.Exp(-lambda);
      Bf[0] = 0.0;
      Vf[0] = var * avf2;
      Sf[0] = 1.0 / Math.Sqrt(2 * Math.PI * Vf[0]);
      for (int j = 1; j < maxNumJumps; j++)
      {
        Af[j] = Af[j - 1] * lambda / j;
        Bf[j] = Bf[j - 1] + jmu1;
        // Each extra jump shifts the mean by jmu1 and adds jvar to the variance, so term j is
        // normal with mean j·jmu1 and variance var·avf2 + j·jvar.
        Vf[j] = (Vf[j - 1] + jvar);
        Sf[j] = 1.0 / Math.Sqrt(2 * Math.PI * Vf[j]);
      }

      // Estimating cll
      for (int n = 1; n < N; n++)
      {
        double prob = 0.0;
        for (int j = 0; j < maxNumJumps; j++)
        {
          // This is the one-step mean-reversion error, y[n] − ρ·y[n−1] − μ(1−ρ), less the mean
          // shift for j jumps.
          double err = m_Data[n] - rho * m_Data[n - 1] - mu * (1 - rho) - Bf[j];
          prob += Af[j] * Sf[j] * Math.Exp(-0.5 * err * err / Vf[j]);
        }
        // The log of the mixture density. If every term underflows to 0, this adds −∞.
        cll += Math.Log(prob);
      }
      return cll;
    }

    /// <summary>
    /// Evaluates the likelihood at the current fields. Its default of 3 jumps is smaller than the
    /// 10 used by the explicit overload.
    /// </summary>
    internal double ApproximateCondLogLikelihood(int maxNumJumps = 3, bool useLambdaThresholds = true)
    {
      return ApproximateCondLogLikelihood(m_Mu, m_Var, m_Alpha, m_Lambda, m_JumpMu, m_JumpVar, maxNumJumps, useLambdaThresholds);
    }

    /// <summary>
    /// The `!(x &gt;= 0)` form also rejects NaN. α must be strictly positive, so the α = 0 fallback
    /// from GetInitialApproximationBMMR fails this check.
    /// </summary>
    private bool Valid(double mu, double var, double alpha, double lambda, double jumpMu,
        double jumpVar, bool useLambdaThresholds = true)
    {
      if (Double.IsNaN(mu) || Double.IsInfinity(mu))
        return false;
      if (!(var >= 0.0))
        return false;
      if (!(alpha > 0.0))
        return false;
      if (!(lambda >= 0.0))
        return false;
      if (Double.IsNaN(jumpMu) || Double.IsInfinity(jumpMu))
        return false;
      if (!(jumpVar >= 0.0))
        return false;

      if (useLambdaThresholds)
      {
        if (lambda < m_LambdaMin)
          return false;
        if (lambda > m_LambdaMax)
          return false;
      }

      return true;
    }

    /// <summary>
    /// Each residual is the observation minus the one-step expected value, which includes the mean
    /// jump contribution λ·jumpMu·avf1. Empty data gives an empty array.
    /// </summary>
    private double[] Residuals()
    {
      int count = m_Data.Length;
      double[] residuals = new double[count];

      double rho = Math.Exp(-m_Alpha);
      double epsilon = 0.001;
      double avf1 = (1.0 - epsilon * m_Alpha) != 1.0 ? (1 - Math.Exp(-m_Alpha)) / m_Alpha : 1 - 0.5 * m_Alpha;
      double bf = m_Mu * (1 - rho) + m_Lambda * m_JumpMu * avf1;

      if (count >= 1)
      {
        // The first point has no predecessor, so it is compared with the long-run level bf/(1−ρ).
        // With λ = 0 this level reduces to μ.
        residuals[0] = m_Data[0] - bf / (1.0 - rho);
      }
      for (int n = 1; n < count; n++)
      {
        residuals[n] = m_Data[n] - rho * m_Data[n - 1] - bf;
      }

      return residuals;
    }

    private void Optimization()
    {
      // The slot order μ, σ², α, λ, jump μ, jump σ² must match both the objective's unpacking and
      // the read-back of result.Item1.
      var opt_input = new double[6];
      opt_input[0] = m_Mu;
      opt_input[1] = m_Var;
      opt_input[2] = m_Alpha;
      opt_input[3] = m_Lambda;
      opt_input[4] = m_JumpMu;
      opt_input[5] = m_JumpVar;

      // Uses the explicit overload's defaults, which are 10 jumps and λ restricted to
      // [m_LambdaMin, m_LambdaMax].
      Func<double[], double> opt_func = phi => ApproximateCondLogLikelihood(phi[0], phi[1], phi[2], phi[3], phi[4], phi[5]);

      NelderMead nm = new NelderMead(6, opt_func, opt_input, null, 1500, 1e-7);
      var result = nm.Optimize();

      m_Mu = result.Item1[0];
      m_Var = result.Item1[1];
      m_Alpha = result.Item1[2];
      m_Lambda = result.Item1[3];
      m_JumpMu = result.Item1[4];
      m_JumpVar = result.Item1[5];
    }

    private void GetInitialApproximationBMMR()
    {
      // Fits the simpler model without jumps by MLE on the same data and reuses its μ, σ and α,
      // which share the same symbol names.
      FitInput tempInput = new FitInput(m_Data, null, "", 0);
      ModelBMMR bmmrModel = new ModelBMMR();
      var results = bmmrModel.FitModel(tempInput, FitDefinition.FitMethod.MLE);
      var bmmrParameters = results.Series.Parameters;

      m_Mu = Parameter.GetParameter(bmmrParameters, c_ParameterNameMu);
      double bmmrSigma = Parameter.GetParameter(bmmrParameters, c_ParameterNameSigma);
      m_Var = bmmrSigma * bmmrSigma;
      m_Alpha = Parameter.GetParameter(bmmrParameters, c_ParameterNameAlpha);

      // If those values are unusable, the fallback is the sample mean and the N−1 sample variance
      // with α = 0.
      if (!Valid(m_Mu, m_Var, m_Alpha, m_Lambda, m_JumpMu, m_JumpVar))
      {
        int N = m_Data.Count();
        double sum1 = m_Data.Sum();

        m_Mu = sum1 / N;
        double sum2 = m_Data.Sum(x => (x - m_Mu) * (x - m_Mu));
        m_Var = sum2 / (N - 1);

        m_Alpha = 0.0;
      }
    }

    /// <summary>
    /// Seeds the jump mean, jump variance and λ from the steps that GetJumpAndNoJump flags as
    /// jumps, then sets the λ search window around the estimate.
    /// </summary>
    private void GetInitialJumpParameters()
    {
      // The solution is derived by comparing consecutive observations.
      int N = m_Data.Count();
      int[] jumpOrNot = GetJumpAndNoJump();

      // Jump mean and variance.
      int countJumps = 0;
      double sumAvgJumpMu = 0.0;

      for (int n = 1; n < N; n++)
      {
        if (jumpOrNot[n] != 0)
        {
          countJumps++;
          sumAvgJumpMu += (m_Data[n] - m_Data[n - 1]);
        }
      }

      m_JumpMu = countJumps == 0 ? 0.0 : sumAvgJumpMu / countJumps;

      double sigma = 0.0;

      for (int n = 1; n < N; n++)
      {
        if (jumpOrNot[n] != 0)
        {
          double err = m_Data[n] - m_Data[n - 1] - m_JumpMu;
          sigma += err * err;
        }
      }

      // The jump variance divides by countJumps rather than countJumps−1. With no flagged jumps,
      // both jump moments are 0.
      m_JumpVar = countJumps == 0 ? 0.0 : sigma / countJumps;

      // lambda is derived simply from jump probability which is the ratio of jumps up to number of observations
      m_Lambda = (double)countJumps / (double)(N - 1);

      // make lambda optimization bounds
      double lambdaBoundsSigma = 1.96 * Math.Sqrt(m_Lambda * (1 - m_Lambda) / (N - 1)) + 0.5 / (N - 1);
      m_LambdaMin = m_Lambda - lambdaBoundsSigma;
      m_LambdaMax = m_Lambda + lambdaBoundsSigma;
    }

    /// <summary>
    /// Marks step n as a jump (1) when the difference y[n]−y[n−1] lies outside (mean − 3σ, mean +
    /// 3σ). output[0] is always 0. Both the mean and σ of the N−1 differences are divided by N.
    /// </summary>
    private int[] GetJumpAndNoJump()
    {
      int N = m_Data.Length;
      var output = new int[N];

      // Calculate one time difference series
      var diff = new double[N - 1];
      for (int n = 1; n < N; n++)
      {
        diff[n - 1] = m_Data[n] - m_Data[n - 1];
      }

      double mean = diff.Sum() / N;
      double sigma = Math.Sqrt(diff.Sum(x => (x - mean) * (x - mean)) / N);

      double UpperTriSig = mean - 3 * sigma;
      double LowerTriSig = mean + 3 * sigma;

      for (int n = 1; n < N; n++)
      {
        // UpperTriSig holds mean − 3σ and LowerTriSig holds mean + 3σ. Only differences strictly
        // between them count as no-jump.
        if (diff[n - 1] > UpperTriSig && diff[n - 1] < LowerTriSig)
          output[n] = 0;
        else
          output[n] = 1;
      }
      return output;
    }

    internal override void SetParameters(List<Parameter> parameters)
    {
      // Named σ values are squared back into the variance fields.
      m_Mu = Parameter.GetParameter(parameters, c_ParameterNameMu);
      double sigma = Parameter.GetParameter(parameters, c_ParameterNameSigma);
      m_Var = sigma * sigma;
      m_Alpha = Parameter.GetParameter(parameters, c_ParameterNameAlpha);
      m_Lambda = Parameter.GetParameter(parameters, c_ParameterNameLambda);
      m_JumpMu = Parameter.GetParameter(parameters, c_ParameterNameJumpMu);
      double jumpSigma = Parameter.GetParameter(parameters, c_ParameterNameJumpSigma);
      m_JumpVar = jumpSigma * jumpSigma;
    }

    public override int MinimumSyncLength
    {
      get
      {
        return StartUpValuesBMMRJD.MIN_SYNC_LENGTH;
      }
    }

    /// <summary>
    /// Inverts the deterministic recursion from input[0] at position N, using the mean jump drift
    /// λ·jumpMu. For example, μ = 0, λ = 0, e^(−α) = 0.5, input[0] = 1 and N = 2 give [4, 2].
    /// </summary>
    public override double[] GenerateTimeSeriesBackward(double[] input, int N)
    {
      if (input.Length < 1)
        throw new System.ArgumentException("Not enough values for generating time series", "input");

      double jumpAvgSigma = m_Lambda * m_JumpMu;
      double[] res = new double[N + 1];

      double expAlpha = Math.Exp(-m_Alpha);

      res[N] = input[0];
      for (int i = N - 1; i >= 0; i--)
        res[i] = (res[i + 1] - m_Mu - jumpAvgSigma) / expAlpha + m_Mu;

      // The anchor at index N is dropped, so only the N generated earlier values are returned.
      return res.Take(N).ToArray();
    }

    /// <summary>
    /// Holds only the last synchronization value Y_N1, which the generator uses as its starting
    /// point.
    /// </summary>
    private class StartUpValuesBMMRJD : StartParameters.ModelSpecificStartUpValues
    {
      public const int MIN_SYNC_LENGTH = 1;
      internal double Y_N1 { get; private set; }

      internal StartUpValuesBMMRJD(double[] synchronizationData, double mu, double var, double alpha, double lambda, double jumpMu, double jumpVar)
      {
        var syncDataLength = synchronizationData.Length;
        if (syncDataLength < MIN_SYNC_LENGTH)
          throw new System.ArgumentException("Invalid synchronization data.");
        Y_N1 = synchronizationData[syncDataLength - 1];
      }
    }

    internal override Galvator.DT.Native.TimesSeries.GenerateData.GeneratedData GenerateData(StartParameters.ModelSpecificStartUpValues startValues, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
    {
      var v = (StartUpValuesBMMRJD)startValues;
      // Passes standard deviations, not variances, followed by the last observed value.
      return Galvator.DT.Native.TimesSeries.GenerateData.BMMRJD(m_Mu, Math.Sqrt(m_Var), m_Alpha, m_Lambda, m_JumpMu, Math.Sqrt(m_JumpVar), v.Y_N1, numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
    }

    internal override Galvator.DT.Native.TimesSeries.GenerateData.GeneratedData GenerateDataWithAtRiskParameters(double[] atRiskParameters, int numPoints, int seed, DataTransformations dataTransformations, int numPathsToGenerate, bool calculateStats, double[] xValues, double[] pValues)
    {
      // The array order follows AtRiskParametersInfo, with σ values and Y0 as the seventh entry.
      return Galvator.DT.Native.TimesSeries.GenerateData.BMMRJD(atRiskParameters[0], atRiskParameters[1], atRiskParameters[2], atRiskParameters[3], atRiskParameters[4], atRiskParameters[5],
        atRiskParameters[6], numPoints, seed, dataTransformations, numPathsToGenerate, calculateStats, xValues, pValues);
    }

    internal override void SetAtRiskParameters(double[] parameters)
    {
      m_Mu = parameters[0];
      // At-risk arrays carry σ values, so they are squared into the variance fields.
      m_Var = parameters[1] * parameters[1];
      m_Alpha = parameters[2];
      m_Lambda = parameters[3];
      m_JumpMu = parameters[4];
      m_JumpVar = parameters[5] * parameters[5];
    }

    internal override double[] ParameterListAtRisk(StartParameters.ModelSpecificStartUpValues startValues)
    {
      var v = (StartUpValuesBMMRJD)startValues;
      // Gives the same seven-entry order that GenerateDataWithAtRiskParameters unpacks.
      return new double[] { m_Mu, Math.Sqrt(m_Var), m_Alpha, m_Lambda, m_JumpMu, Math.Sqrt(m_JumpVar), v.Y_N1 };
    }

    internal override double[] ParameterListAtRisk(List<Parameter> parameters, StartParameters.ModelSpecificStartUpValues startValues)
    {
      var v = (StartUpValuesBMMRJD)startValues;
      // σ values are taken as-is from the list, so this matches the field-based overload.
      return new double[] { Parameter.GetParameter(parameters, c_ParameterNameMu), Parameter.GetParameter(parameters, c_ParameterNameSigma),
      Parameter.GetParameter(parameters, c_ParameterNameAlpha), Parameter.GetParameter(parameters, c_ParameterNameLambda),
      Parameter.GetParameter(parameters, c_ParameterNameJumpMu), Parameter.GetParameter(parameters, c_ParameterNameJumpSigma), v.Y_N1 };
    }

    internal override StartParameters.ModelSpecificStartUpValues ExtractStartValues(double[] synchronizationData)
    {
      return new StartUpValuesBMMRJD(synchronizationData, m_Mu, m_Var, m_Alpha, m_Lambda, m_JumpMu, m_JumpVar);
    }

    public override ParameterInfo[] AtRiskParametersInfo()
    {
      // The entry order defines the at-risk array layout: six model parameters followed by the
      // starting value Y0.
      return new ParameterInfo[]
        {
          new ParameterInfo(c_ParameterNameMu, 0.0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), true),
          new ParameterInfo(c_ParameterNameSigma, 0.05, new DomainLimit(0.0, true), DomainLimit.PositiveInfinity(), true),
          new ParameterInfo(c_ParameterNameAlpha, 0.25, new DomainLimit(0.0, true), DomainLimit.PositiveInfinity(), true),
          new ParameterInfo(c_ParameterNameLambda, 0.001, new DomainLimit(0.0, true), DomainLimit.PositiveInfinity(), true),
          new ParameterInfo(c_ParameterNameJumpMu, 0.1, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), true),
          new ParameterInfo(c_ParameterNameJumpSigma, 0.05, new DomainLimit(0.0, true), DomainLimit.PositiveInfinity(), true),
          new ParameterInfo(c_ParameterNameR0, 0.0, DomainLimit.NegativeInfinity(), DomainLimit.PositiveInfinity(), false)
        };
    }

    public override string FunctionNameAtRisk
    {
      get { return c_FunctionAtRisk; }
    }
  }
}
