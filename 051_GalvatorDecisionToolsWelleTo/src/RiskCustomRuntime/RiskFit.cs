using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Galvator.DT.Graphing;
using static Galvator.DecisionTools.RiskCustomRuntime.FitLib;
using DTFitLib = Galvator.DT.Core.FitLib;

namespace Galvator.DecisionTools.RiskCustomRuntime
{
    /// <summary>The kind of data fitted: samples, or (value, count) pairs of discrete samples.</summary>
    public enum RiskFitDataType { ContinuousSamples = 0, DiscreteSamples = 1, CountedDiscreteSamples = 2 }

    /// <summary>Goodness-of-fit statistics, numbered as the engine numbers them; smaller is better for each.</summary>
    public enum RiskFitStatistic
    {
        RiskFitStatisticChiSquared = 0, RiskFitStatisticKolmogorovSmirnov = 1, RiskFitStatisticAndersonDarling = 2,
        RiskFitStatisticRSq = 3, RiskFitStatisticInformationCriterionAkaike = 4, RiskFitStatisticBayesianInformationCriterion = 5
    }

    /// <summary>Passed to a fit definition for each bootstrap resample.</summary>
    public class RiskBootstrapResampleHandlerArgs : EventArgs { }

    /// <summary>The engine's input object of a fit.</summary>
    public class RiskFitInput : IDisposable
    {
        internal IntPtr m_InputPtr;
        internal bool m_InputIsDiscrete;
        internal InputDataType m_InputDataType;

        internal RiskFitInput(double[] p_Samples, bool p_Discrete)
        {
            if (p_Samples.Length < DTFitLib.MIN_NUM_SAMPLE_POINTS)
                throw new RiskExceptionOther("At least " + DTFitLib.MIN_NUM_SAMPLE_POINTS + " values are needed for a fit.");
            m_InputIsDiscrete = p_Discrete;
            m_InputDataType = InputDataType.kISample;
            m_InputPtr = DTFitLib.InputDefine(DTFitLib.InputDataType.Samples, p_Discrete, false, p_Samples.Length, p_Samples);
        }

        public void Dispose()
        {
            if (m_InputPtr != IntPtr.Zero) DTFitLib.InputFree(m_InputPtr);
            m_InputPtr = IntPtr.Zero;
        }
    }

    /// <summary>
    /// Data to fit and the fits of every distribution the engine can fit to it, ranked by a statistic.
    /// </summary>
    public abstract class RiskFitDefinition
    {
        private readonly bool m_Discrete;

        protected RiskFitDefinition(string p_Name, RiskFitDataType p_DataType, double[] p_Data, bool p_ValuesAreDates)
        {
            if (p_DataType == RiskFitDataType.CountedDiscreteSamples)
                throw new RiskExceptionOther("Counted samples are given as (value, count) pairs.");
            Name = p_Name;
            ValuesAreDates = p_ValuesAreDates;
            m_Discrete = p_DataType == RiskFitDataType.DiscreteSamples;
            FitInput = new RiskFitInput(p_Data, m_Discrete);
        }

        /// <summary>Counted discrete samples: row i holds a value and how often it occurs.</summary>
        protected RiskFitDefinition(string p_Name, RiskFitDataType p_DataType, double[,] p_PairedData, bool p_ValuesAreDates)
        {
            if (p_DataType != RiskFitDataType.CountedDiscreteSamples || p_PairedData.GetLength(1) != 2)
                throw new RiskExceptionOther("Paired data must be counted discrete samples: (value, count) rows.");
            Name = p_Name;
            ValuesAreDates = p_ValuesAreDates;
            var samples = new List<double>();
            for (int i = 0; i < p_PairedData.GetLength(0); i++)
                samples.AddRange(Enumerable.Repeat(p_PairedData[i, 0], (int)p_PairedData[i, 1]));
            m_Discrete = true;
            FitInput = new RiskFitInput(samples.ToArray(), m_Discrete);
        }

        public string Name { get; private set; }
        public bool ValuesAreDates { get; private set; }
        public RiskFitInput FitInput { get; private set; }
        public RiskFitResults FitResults { get; private set; }

        /// <summary>The statistic that picks the best fit: Akaike's criterion for continuous data, chi-squared for discrete.</summary>
        public RiskFitStatistic BestFitSelectorStatistic { get; set; }

        /// <summary>Fits each distribution the engine allows for this data (the input made with the definition).</summary>
        public void PerformFit()
        {
            BestFitSelectorStatistic = m_Discrete ? RiskFitStatistic.RiskFitStatisticChiSquared : RiskFitStatistic.RiskFitStatisticInformationCriterionAkaike;
            var results = new RiskFitResults();
            double[] noFixedParameters = Enumerable.Repeat(DTFitLib.FITLIB_NO_VALUE, DTFitLib.MAX_NUM_STANDARD_DISTRIBUTION_ARGS).ToArray();
            foreach (FitLibDistributionID id in Enum.GetValues(typeof(FitLibDistributionID)))
            {
                var type = (DTFitLib.DistributionType)id;
                if (id == FitLibDistributionID.UnknownContinuous || PDFIsExperimentalWrapper(id) ||
                    !DTFitLib.FitDistAllowed(type, m_Discrete, DTFitLib.LimitType.Unsure, DTFitLib.LimitType.Unsure, ValuesAreDates)) continue;
                IntPtr resultPtr = IntPtr.Zero;
                short rc = DTFitLib.FitDistribution2(FitInput.m_InputPtr, type, noFixedParameters, ref resultPtr, false);
                if (resultPtr != IntPtr.Zero) results.Add(new RiskFitResult(this, id.ToString(), resultPtr, rc));
            }
            FitResults = results;
        }

        public abstract void BootstrapResampleHandler(RiskBootstrapResampleHandlerArgs args);
    }

    /// <summary>A goodness-of-fit value of one fit.</summary>
    public class RiskFitTestStatistic
    {
        internal RiskFitTestStatistic(RiskFitStatistic p_Statistic, double p_Value) { Statistic = p_Statistic; TestValue = p_Value; }
        public RiskFitStatistic Statistic { get; private set; }
        public double TestValue { get; private set; }
    }

    /// <summary>One fitted distribution: its parameters, statistics and graphs against the data.</summary>
    public class RiskFitResult
    {
        private readonly RiskFitDefinition m_Definition;
        internal readonly IntPtr m_ResultPtr;

        internal RiskFitResult(RiskFitDefinition p_Definition, string p_FitName, IntPtr p_ResultPtr, short p_FitRC)
        {
            m_Definition = p_Definition;
            m_ResultPtr = p_ResultPtr;
            FitName = p_FitName;
            ValidFit = p_FitRC == 0 && DTFitLib.ResultIsValid(p_ResultPtr);
            if (ValidFit) ProbabilityDistribution = RiskDistribution.FromEngine(p_ResultPtr);
        }

        public string FitName { get; private set; }
        public bool ValidFit { get; private set; }
        public RiskDistribution ProbabilityDistribution { get; private set; }

        public RiskFitTestStatistic TestStatistic(RiskFitStatistic p_Statistic)
        {
            double value = ValidFit ? DTFitLib.ResultGetTestValue(m_ResultPtr, (DTFitLib.FitTestStatistic)p_Statistic) : double.NaN;
            return new RiskFitTestStatistic(p_Statistic, value);
        }

        /// <summary>
        /// 1 when this fit ranks after p_Other under the statistic (a larger value), -1 when before, 0 when level.
        /// Invalid fits rank first, so a sort gathers them at the front where the caller takes them off.
        /// </summary>
        public short CompareTo(RiskFitResult p_Other, RiskFitStatistic p_Statistic)
        {
            if (ValidFit != p_Other.ValidFit) return (short)(ValidFit ? 1 : -1);
            if (!ValidFit) return 0;
            return (short)TestStatistic(p_Statistic).TestValue.CompareTo(p_Other.TestStatistic(p_Statistic).TestValue);
        }

        /// <summary>The data (curve 0) with this fit (curve 1) and the other fits given.</summary>
        public Graph GraphFitComparison(RiskFitResult[] p_OtherFits)
        {
            var graph = new DistributionGraph(GraphUsage.FitComparison, LanguageID.English, "");
            graph.Curves.AddEx(CurveType.FitInputCurve, CurveClassification.Input, new FitInputDataSource(m_Definition.FitInput.m_InputPtr), m_Definition.Name);
            foreach (RiskFitResult fit in new[] { this }.Concat(p_OtherFits ?? new RiskFitResult[0]).Where(f => f.ValidFit))
                graph.Curves.AddEx(CurveType.DistributionCurve, CurveClassification.Defined, new DistributionDataSource(fit.m_ResultPtr), fit.FitName);
            graph.Title.DescriptionText = FitName;
            graph.XAxis.DateScaling = m_Definition.ValuesAreDates;
            return graph;
        }

        public Graph GraphPP(RiskFitResult[] p_OtherFits) { return ProbabilityPlot(p_OtherFits, true); }

        public Graph GraphQQ(RiskFitResult[] p_OtherFits) { return ProbabilityPlot(p_OtherFits, false); }

        /// <summary>A reference line (curve 0), then the P-P or Q-Q points of this fit and of the other fits given.</summary>
        private Graph ProbabilityPlot(RiskFitResult[] p_OtherFits, bool p_PP)
        {
            var graph = new LineGraph(GraphUsage.Normal, LanguageID.English, "");
            var fits = new[] { this }.Concat(p_OtherFits ?? new RiskFitResult[0]).Where(f => f.ValidFit).ToList();
            var points = fits.Select(f => p_PP ? DTFitLib.InputGetPPData(m_Definition.FitInput.m_InputPtr, f.m_ResultPtr)
                                                : DTFitLib.InputGetQQData(m_Definition.FitInput.m_InputPtr, f.m_ResultPtr)).ToList();
            double low = p_PP ? 0 : points.SelectMany(Row).Min(), high = p_PP ? 1 : points.SelectMany(Row).Max();
            graph.Curves.Add(CurveType.LineCurve, new LineDataSource(new double[,] { { low, high }, { low, high } }), "Reference");
            for (int i = 0; i < fits.Count; i++)
                graph.Curves.Add(CurveType.LineCurve, new LineDataSource(points[i]), fits[i].FitName);
            graph.Title.DescriptionText = FitName;
            return graph;
        }

        private static IEnumerable<double> Row(double[,] p_Points)
        {
            for (int i = 0; i < p_Points.GetLength(1); i++) yield return p_Points[0, i];
        }
    }

    /// <summary>The fits of a definition, by position or by name.</summary>
    public class RiskFitResults : IEnumerable<RiskFitResult>
    {
        private readonly List<RiskFitResult> m_Results = new List<RiskFitResult>();

        internal void Add(RiskFitResult p_Result) { m_Results.Add(p_Result); }

        public int Count { get { return m_Results.Count; } }
        public RiskFitResult this[int p_Index] { get { return m_Results[p_Index]; } }
        public RiskFitResult this[string p_FitName] { get { return m_Results.First(r => r.FitName == p_FitName); } }

        /// <summary>The valid fit ranked first by the statistic; null when no fit is valid.</summary>
        public RiskFitResult BestFit(RiskFitStatistic p_Statistic)
        {
            return m_Results.Where(r => r.ValidFit).OrderBy(r => r.TestStatistic(p_Statistic).TestValue).FirstOrDefault();
        }

        public IEnumerator<RiskFitResult> GetEnumerator() { return m_Results.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
