using System;
using System.Globalization;
using System.Linq;
using static Galvator.DecisionTools.RiskCustomRuntime.FitLib;
using DTFitLib = Galvator.DT.Core.FitLib;

namespace Galvator.DecisionTools.RiskCustomRuntime
{
    /// <summary>Helpers of the custom runtime for distribution text, dates and arrays.</summary>
    public static class Utilities
    {
        /// <summary>
        /// How an argument of a date distribution reads: the engine's usage for its own arguments, a date for the
        /// shift, the truncation limits and the value table, a plain number otherwise.
        /// </summary>
        public static FitLibArgumentDateUsage DetermineDateUsage(FitLibDistributionID p_DistID, FitLibAltParameterMode p_Mode,
            RiskDistributionParameterType p_ParameterType, short p_Index)
        {
            switch (p_ParameterType)
            {
                case RiskDistributionParameterType.Shift:
                case RiskDistributionParameterType.Truncation:
                    return FitLibArgumentDateUsage.Date;
                case RiskDistributionParameterType.DataArray:
                    return p_Index == 0 ? FitLibArgumentDateUsage.Date : FitLibArgumentDateUsage.Standard;
                default:
                    if (p_Index < 0) return FitLibArgumentDateUsage.Standard;
                    try
                    {
                        return (FitLibArgumentDateUsage)(int)DTFitLib.PDFGetArgDateUsage((DTFitLib.DistributionType)p_DistID, p_Index);
                    }
                    catch (Exception)
                    {
                        return FitLibArgumentDateUsage.Standard;
                    }
            }
        }

        /// <summary>A date as distribution text: the given format in the invariant (US) culture, so any locale reads it back.</summary>
        public static string ConvertToDateFormat(this DateTime p_Date, string p_Format)
        {
            return p_Date.ToString(p_Format, CultureInfo.InvariantCulture);
        }

        /// <summary>An OLE date number as distribution text.</summary>
        public static string ConvertToDateFormat(this double p_OADate, string p_Format)
        {
            return DateTime.FromOADate(p_OADate).ConvertToDateFormat(p_Format);
        }

        /// <summary>
        /// Puts p_NewDistribution in place of the first Risk distribution function in p_Text (keeping what surrounds
        /// it); when p_Text holds none, the new function is the whole text. p_SessionID is not used for the text.
        /// </summary>
        public static string UpdateAtRiskDistribution(string p_Text, string p_NewDistribution, string p_SessionID = null)
        {
            int start, end;
            if (!FindDistributionFunction(p_Text, out start, out end)) return p_NewDistribution;
            return p_Text.Substring(0, start) + p_NewDistribution.Trim().TrimStart('=') + p_Text.Substring(end + 1);
        }

        /// <summary>Where the first call of a Risk distribution function ("Risk" + a distribution's name) lies in p_Text.</summary>
        internal static bool FindDistributionFunction(string p_Text, out int p_Start, out int p_End)
        {
            p_Start = p_End = 0;
            if (string.IsNullOrWhiteSpace(p_Text)) return false;
            while ((p_Start = p_Text.IndexOf("Risk", p_Start, StringComparison.OrdinalIgnoreCase)) >= 0)
            {
                int open = p_Text.IndexOf('(', p_Start);
                if (open < 0) return false;
                string name = p_Text.Substring(p_Start + 4, open - p_Start - 4);
                FitLibDistributionID id;
                if (name.Length > 0 && name.All(char.IsLetterOrDigit) && Enum.TryParse(name, true, out id))
                {
                    int depth = 0;
                    for (p_End = open; p_End < p_Text.Length; p_End++)
                    {
                        if (p_Text[p_End] == '(') depth++;
                        else if (p_Text[p_End] == ')' && --depth == 0) return true;
                    }
                    return false;
                }
                p_Start = open;
            }
            return false;
        }

        public static string VectorToString(this double[] p_Values, string p_Separator)
        {
            return string.Join(p_Separator, p_Values.Select(v => v.ToString(CultureInfo.CurrentCulture)));
        }

        public static string VectorToString(this string[] p_Values, string p_Separator)
        {
            return string.Join(p_Separator, p_Values);
        }

        public static T[] SubArray<T>(this T[] p_Array, int p_Index, int p_Length)
        {
            T[] result = new T[p_Length];
            Array.Copy(p_Array, p_Index, result, 0, p_Length);
            return result;
        }

        /// <summary>Whether a value is a whole number, within a relative tolerance of 1e-9.</summary>
        public static bool IsIntegral(this double p_Value)
        {
            double diff = Math.Abs(Math.Floor(p_Value + 0.5) - p_Value);
            return p_Value == 0 || diff / Math.Abs(p_Value) < 1e-9;
        }
    }
}
