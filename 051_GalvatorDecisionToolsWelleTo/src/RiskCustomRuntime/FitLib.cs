using System;
using System.Linq;
using DTFitLib = Galvator.DT.Core.FitLib;

namespace Galvator.DecisionTools.RiskCustomRuntime
{
    /// <summary>
    /// The runtime's view of the distribution engine: its enumerations and the wrappers the controls call, on top of
    /// DT Core's FitLib. The wrappers return the engine's codes instead of throwing, as the controls expect.
    /// </summary>
    public static class FitLib
    {
        /// <summary>Distribution IDs, numbered as the engine numbers them; each name is the Risk function's name.</summary>
        public enum FitLibDistributionID : short
        {
            UnknownContinuous = 0,
            Beta = 1, BetaGeneral, BetaSubj, Binomial, ChiSq, Cumul, Discrete, DUniform, Erf, Erlang, Expon, ExtValue,
            Gamma, General, Geomet, Histogrm, Hypergeo, IntUniform, InvGauss, Logistic, Loglogistic, Lognorm, Lognorm2,
            NegBin, Normal, Pareto, Pareto2, Pearson5, Pearson6, PERT, Poisson, Rayleigh, Student, Triang, Trigen, Uniform,
            Weibull, Vary, CumulD, F, Compound, Splice, Resample, JohnsonSB, JohnsonSU, JohnsonMoments, Bernoulli,
            DoubleTriang, ExtValueMin, Laplace, Levy, HypSecant, Dagum, Burr12, Kumaraswamy, Cauchy, Frechet, Reciprocal,
            FatigueLife
        }

        public enum FitLibAltParameterMode { Standard, Alternate, AlternateWithStdDev }

        /// <summary>How an argument reads when the distribution holds dates (the engine's codes).</summary>
        public enum FitLibArgumentDateUsage { Date = 0, Duration = 1, Standard = 3 }

        public enum InputDataType : short { kISample = 0 }

        public static short PDFDistIsDiscreteWrapper(FitLibDistributionID p_DistID)
        {
            return (short)(DTFitLib.PDFDistIsDiscrete((DTFitLib.DistributionType)p_DistID) ? 1 : 0);
        }

        /// <summary>An ID past the engine's last published distribution is an experimental one.</summary>
        public static bool PDFIsExperimentalWrapper(FitLibDistributionID p_DistID)
        {
            return (short)p_DistID > (short)DTFitLib.DistributionType.Last || !Enum.IsDefined(typeof(FitLibDistributionID), p_DistID);
        }

        /// <summary>The name (or symbol) of an argument; 0 when the engine has one, else a nonzero code.</summary>
        public static int PDFGetArgNameVBWrapper(FitLibDistributionID p_DistID, short p_ArgIndex, bool p_SymbolFormat, out string p_ArgName)
        {
            p_ArgName = null;
            if (p_ArgIndex < 0) return -1;
            try
            {
                p_ArgName = DTFitLib.PDFGetArgName((DTFitLib.DistributionType)p_DistID, p_ArgIndex, p_SymbolFormat);
                return string.IsNullOrEmpty(p_ArgName) ? -1 : 0;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        public static int PDFGetArgIndexWrapper(FitLibDistributionID p_DistID, string p_ArgName, ref short p_ArgIndex)
        {
            try
            {
                p_ArgIndex = (short)DTFitLib.PDFGetArgIndex((DTFitLib.DistributionType)p_DistID, p_ArgName);
                return 0;
            }
            catch (Exception)
            {
                p_ArgIndex = -2;
                return -1;
            }
        }

        public static int DistNewWrapper(ref IntPtr p_DistPtr)
        {
            p_DistPtr = DTFitLib.DistNew();
            return p_DistPtr == IntPtr.Zero ? -1 : 0;
        }

        public static int DistFreeWrapper(IntPtr p_DistPtr)
        {
            return DTFitLib.DistFree(p_DistPtr);
        }
    }
}

namespace Galvator.DecisionTools.RiskCustomRuntime.RskLib
{
    /// <summary>The modifiers of a distribution function: RiskShift, RiskTruncate and RiskTruncateP.</summary>
    public class PdfDistModifiers
    {
        internal bool m_DefaultsModified;
        public double Shift { get; internal set; } = DefaultShift();
        public double TruncationMinX { get; internal set; } = double.NaN;
        public double TruncationMaxX { get; internal set; } = double.NaN;
        public double TruncationMinP { get; internal set; } = 0.0;
        public double TruncationMaxP { get; internal set; } = 1.0;

        public static double DefaultShift() { return 0.0; }
    }
}
