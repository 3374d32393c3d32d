/*
 * Turns Risk distribution function text into typed distribution objects and back into text.
 * TryParse finds the function in a formula, splits it with SplitFunction, and separates modifier
 * calls from plain arguments, which ParseValue converts. It builds a subclass from s_Factories and
 * keeps it only if a temporary engine object accepts its EngineFunction text. FromEngine builds
 * the same subclasses from an engine object's type and arguments. ToAtRISKFunction writes the text
 * for the current culture, while EngineFunction and Graph hand invariant text to the engine.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Galvator.DecisionTools.RiskCustomRuntime.RskLib;
using Galvator.DT.Graphing;
using static Galvator.DecisionTools.RiskCustomRuntime.FitLib;
using DTFitLib = Galvator.DT.Core.FitLib;

namespace Galvator.DecisionTools.RiskCustomRuntime
{
    /// <summary>How a distribution argument is used: its own argument, an alternate parameter, a table, or a modifier.</summary>
    public enum RiskDistributionParameterType { Numeric, AlternateParameter, DataArray, Shift, Truncation }

    /// <summary>Alternate-parameter codes (type name, then "_" and the argument name the engine knows).</summary>
    public enum RiskDistributionAltParamParameterType { }

    public enum RiskResampleSamplingMethod { }

    /// <summary>
    /// A parsed Risk distribution function. Each distribution the engine evaluates is a subclass whose public
    /// properties are its arguments in order; the controls read them by reflection.
    /// </summary>
    public abstract class RiskDistribution
    {
        /// <summary>
        /// Only these six types can be built; any other declared ID makes TryParse return false and
        /// FromEngine return null.
        /// </summary>
        private static readonly Dictionary<FitLibDistributionID, Func<double[], RiskDistribution>> s_Factories =
            new Dictionary<FitLibDistributionID, Func<double[], RiskDistribution>>
            {
                { FitLibDistributionID.Normal, a => new RiskNormal(a) },
                { FitLibDistributionID.Uniform, a => new RiskUniform(a) },
                { FitLibDistributionID.Triang, a => new RiskTriang(a) },
                { FitLibDistributionID.Student, a => new RiskStudent(a) },
                { FitLibDistributionID.Expon, a => new RiskExpon(a) },
                { FitLibDistributionID.Binomial, a => new RiskBinomial(a) },
            };

        /// <summary>
        /// The constructor stores the caller's array itself, and the subclass properties read it by
        /// position, e.g. RiskTriang uses indexes 0 to 2.
        /// </summary>
        protected readonly double[] m_Args;
        /// <summary>
        /// The property exposes this instance read-only, so TryParse copies parsed values into its
        /// fields rather than replacing it.
        /// </summary>
        private readonly PdfDistModifiers m_Modifiers = new PdfDistModifiers();

        protected RiskDistribution(double[] p_Args) { m_Args = p_Args; }

        public abstract FitLibDistributionID DistributionType { get; }
        public bool IsDate { get; private set; }
        public PdfDistModifiers Modifiers { get { return m_Modifiers; } }

        /// <summary>
        /// Reads a function such as "=RiskNormal(10,2,RiskShift(5),RiskIsDate(TRUE))" (the first one in the text).
        /// False when the text holds no Risk distribution function or the engine refuses its arguments.
        /// </summary>
        public static bool TryParse(string p_CustomUserSessionID, string p_Function, ref RiskDistribution p_Distribution)
        {
            // Every failure below becomes false, e.g. "RiskTruncate(5)" throws on modArgs[1] and
            // an unreadable argument throws FormatException in ParseValue.
            try
            {
                // The distribution function may stand inside a longer formula, e.g. "=2*RiskNormal(10,2)+1".
                int start, end;
                string name; List<string> args;
                // end is the index of the closing parenthesis itself, hence the +1 in the length.
                if (!Utilities.FindDistributionFunction(p_Function, out start, out end) ||
                    !SplitFunction(p_Function.Substring(start, end - start + 1), out name, out args)) return false;
                FitLibDistributionID id;
                // The name is matched without regard to case, so "risknormal" gives Normal;
                // IsDefined keeps only declared members.
                if (!Enum.TryParse(name, true, out id) || !Enum.IsDefined(typeof(FitLibDistributionID), id)) return false;

                var modifiers = new PdfDistModifiers();
                bool isDate = false;
                var values = new List<double>();
                // An argument that is itself a Risk function is read as a modifier; any name other
                // than the four below fails the whole parse.
                foreach (string arg in args)
                {
                    string modName; List<string> modArgs;
                    if (SplitFunction(arg, out modName, out modArgs))
                    {
                        switch (modName.ToUpperInvariant())
                        {
                            case "SHIFT": modifiers.Shift = ParseValue(modArgs[0]); break;
                            case "TRUNCATE": modifiers.TruncationMinX = ParseValue(modArgs[0]); modifiers.TruncationMaxX = ParseValue(modArgs[1]); break;
                            case "TRUNCATEP": modifiers.TruncationMinP = ParseValue(modArgs[0]); modifiers.TruncationMaxP = ParseValue(modArgs[1]); break;
                            // This continue moves to the next argument, so RiskIsDate alone leaves
                            // m_DefaultsModified false; only "TRUE" in any case or "1" sets the
                            // flag.
                            case "ISDATE": isDate = modArgs[0].Trim().Equals("TRUE", StringComparison.OrdinalIgnoreCase) || modArgs[0].Trim() == "1"; continue;
                            default: return false;
                        }
                        // Set even when the value equals the default, e.g. RiskShift(0).
                        modifiers.m_DefaultsModified = true;
                        continue;
                    }
                    // Plain arguments keep their order with modifiers removed:
                    // "RiskNormal(10,RiskShift(5),2)" gives [10, 2], and an empty argument becomes
                    // NaN.
                    values.Add(ParseValue(arg));
                }

                Func<double[], RiskDistribution> factory;
                if (!s_Factories.TryGetValue(id, out factory)) return false;
                RiskDistribution distribution = factory(values.ToArray());
                // The engine checks the arguments: a function it refuses is no distribution.
                IntPtr ptr = DTFitLib.DistNew();
                try
                {
                    DTFitLib.DistSetRiskFunction(ptr, distribution.EngineFunction(), false);
                    if (DTFitLib.DistCheckArgsDirect(ptr) != 0 || DTFitLib.DistGetID(ptr) != (DTFitLib.DistributionType)id) return false;
                }
                finally
                {
                    // Runs on the early return and on exceptions too, so the engine object is
                    // released on every path.
                    DTFitLib.DistFree(ptr);
                }
                // These assignments happen only after the engine has accepted the arguments.
                distribution.IsDate = isDate;
                distribution.m_Modifiers.Shift = modifiers.Shift;
                distribution.m_Modifiers.TruncationMinX = modifiers.TruncationMinX;
                distribution.m_Modifiers.TruncationMaxX = modifiers.TruncationMaxX;
                distribution.m_Modifiers.TruncationMinP = modifiers.TruncationMinP;
                distribution.m_Modifiers.TruncationMaxP = modifiers.TruncationMaxP;
                distribution.m_Modifiers.m_DefaultsModified = modifiers.m_DefaultsModified;
                p_Distribution = distribution;
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>The distribution of a fit result: the engine's distribution type and arguments.</summary>
        internal static RiskDistribution FromEngine(IntPtr p_DistPtr)
        {
            // The engine's type number is cast directly, relying on both enumerations using the
            // same numbering.
            var id = (FitLibDistributionID)DTFitLib.DistGetID(p_DistPtr);
            Func<double[], RiskDistribution> factory;
            if (!s_Factories.TryGetValue(id, out factory)) return null;
            // The argument count comes from the engine's count for the type; Select is lazy, so
            // ToArray reads the arguments while p_DistPtr is still in use. The pointer is not
            // released here.
            var args = Enumerable.Range(0, DTFitLib.PDFGetArgCount((DTFitLib.DistributionType)id)).Select(i => DTFitLib.DistGetArg(p_DistPtr, i));
            return factory(args.ToArray());
        }

        /// <summary>A graph of the distribution (its density, drawn by the engine).</summary>
        public DistributionGraph Graph()
        {
            // The curve's data source gets EngineFunction, so shift and truncation do not reach
            // it; the date flag only sets the x-axis scaling, and the curve label omits modifiers.
            var graph = new DistributionGraph(GraphUsage.Normal, LanguageID.English, "");
            graph.Curves.AddEx(CurveType.DistributionCurve, CurveClassification.Input, new DistributionDataSource(EngineFunction()), ToAtRISKFunction("G", false));
            graph.XAxis.DateScaling = IsDate;
            return graph;
        }

        /// <summary>The function text with the current list separator; with p_IncludeModifiers the shift, truncation and date flag too.</summary>
        public string ToAtRISKFunction(string p_Format, bool p_IncludeModifiers)
        {
            // With a culture whose list separator is ";" and decimal mark ",", arguments 10.5 and
            // 2 are written as "RiskNormal(10,5;2)".
            string separator = CultureInfo.CurrentCulture.TextInfo.ListSeparator;
            var parts = m_Args.Select(a => a.ToString(p_Format, CultureInfo.CurrentCulture)).ToList();
            if (p_IncludeModifiers)
            {
                // ToString(p_Format) without a culture also uses the current culture.
                if (m_Modifiers.Shift != PdfDistModifiers.DefaultShift()) parts.Add("RiskShift(" + m_Modifiers.Shift.ToString(p_Format) + ")");
                // A side left as NaN is written empty, e.g. minimum 5 and no maximum gives
                // "RiskTruncate(5,)".
                if (!double.IsNaN(m_Modifiers.TruncationMinX) || !double.IsNaN(m_Modifiers.TruncationMaxX))
                    parts.Add("RiskTruncate(" + ValueText(m_Modifiers.TruncationMinX, p_Format) + separator + ValueText(m_Modifiers.TruncationMaxX, p_Format) + ")");
                // Written only when the percentile range is narrower than 0 to 1.
                if (m_Modifiers.TruncationMinP > 0.0 || m_Modifiers.TruncationMaxP < 1.0)
                    parts.Add("RiskTruncateP(" + m_Modifiers.TruncationMinP.ToString(p_Format) + separator + m_Modifiers.TruncationMaxP.ToString(p_Format) + ")");
                if (IsDate) parts.Add("RiskIsDate(TRUE)");
            }
            // The enum member's name supplies the function name, e.g. Normal gives "RiskNormal".
            return "Risk" + DistributionType + "(" + string.Join(separator, parts) + ")";
        }

        public override string ToString() { return ToAtRISKFunction("G", true); }

        /// <summary>The function as the engine reads it: invariant numbers, "," between arguments, no modifiers.</summary>
        internal string EngineFunction()
        {
            // Round-trip format and invariant culture let the engine read exactly the stored
            // doubles, whatever the user's culture.
            return "Risk" + DistributionType + "(" + string.Join(",", m_Args.Select(a => a.ToString("R", CultureInfo.InvariantCulture))) + ")";
        }

        private static string ValueText(double p_Value, string p_Format) { return double.IsNaN(p_Value) ? "" : p_Value.ToString(p_Format); }

        /// <summary>A number in the current or invariant culture, a date (as its OLE date number), or NaN when empty.</summary>
        private static double ParseValue(string p_Text)
        {
            // Empty text becomes NaN rather than an error.
            string text = p_Text.Trim();
            double value;
            if (text.Length == 0) return double.NaN;
            // The current culture is tried first; under a culture with decimal ",", "1.5" fails
            // there because Float does not allow group separators, and the invariant attempt then
            // gives 1.5.
            if (double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out value)) return value;
            if (double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out value)) return value;
            DateTime date;
            // A date becomes its OLE Automation day number, the form numeric arguments take when
            // RiskIsDate is set.
            if (DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, out date) ||
                DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, out date)) return date.ToOADate();
            // Caught by TryParse, which then returns false.
            throw new FormatException("Not a value: " + text);
        }

        /// <summary>Splits "=RiskName(a,b,...)" into its name (without "Risk") and top-level arguments.</summary>
        internal static bool SplitFunction(string p_Text, out string p_Name, out List<string> p_Args)
        {
            p_Name = null; p_Args = null;
            if (p_Text == null) return false;
            // Leading spaces and "=" signs are removed before the "Risk" prefix is checked.
            string text = p_Text.Trim().TrimStart('=').Trim();
            int open = text.IndexOf('(');
            // open < 5 requires at least one character of name after "Risk", and the text must end
            // with the closing parenthesis.
            if (!text.StartsWith("Risk", StringComparison.OrdinalIgnoreCase) || open < 5 || !text.EndsWith(")")) return false;
            p_Name = text.Substring(4, open - 4);
            // A name with spaces or punctuation, such as "Risk Normal", is rejected.
            if (!p_Name.All(char.IsLetterOrDigit)) return false;
            string separator = CultureInfo.CurrentCulture.TextInfo.ListSeparator;
            p_Args = new List<string>();
            // Parentheses and braces both raise the depth, so separators inside nested calls or
            // array constants do not split arguments.
            int depth = 0, start = open + 1;
            // The loop stops before the final ")", so that parenthesis never lowers the depth.
            for (int i = open + 1; i < text.Length - 1; i++)
            {
                char c = text[i];
                // A depth below zero means the final ")" does not close the opening one, e.g.
                // "RiskA(1)+RiskB(2)" fails here.
                if (c == '(' || c == '{') depth++;
                else if (c == ')' || c == '}') { if (--depth < 0) return false; }
                else if (depth == 0 && string.CompareOrdinal(text, i, separator, 0, separator.Length) == 0)
                {
                    p_Args.Add(text.Substring(start, i - start));
                    start = i + separator.Length;
                }
            }
            // Unbalanced brackets between the parentheses also fail.
            if (depth != 0) return false;
            string last = text.Substring(start, text.Length - 1 - start);
            // "RiskNormal()" yields no arguments, while "RiskNormal(,)" yields two empty ones.
            if (last.Trim().Length > 0 || p_Args.Count > 0) p_Args.Add(last);
            return true;
        }
    }

    /// <summary>
    /// Each subclass declares its arguments as properties in the order the function takes them.
    /// </summary>
    public class RiskNormal : RiskDistribution
    {
        internal RiskNormal(double[] a) : base(a) { }
        public override FitLibDistributionID DistributionType { get { return FitLibDistributionID.Normal; } }
        public double Mean { get { return m_Args[0]; } }
        public double StdDev { get { return m_Args[1]; } }
    }

    public class RiskUniform : RiskDistribution
    {
        internal RiskUniform(double[] a) : base(a) { }
        public override FitLibDistributionID DistributionType { get { return FitLibDistributionID.Uniform; } }
        public double Minimum { get { return m_Args[0]; } }
        public double Maximum { get { return m_Args[1]; } }
    }

    public class RiskTriang : RiskDistribution
    {
        internal RiskTriang(double[] a) : base(a) { }
        public override FitLibDistributionID DistributionType { get { return FitLibDistributionID.Triang; } }
        public double Minimum { get { return m_Args[0]; } }
        public double MostLikely { get { return m_Args[1]; } }
        public double Maximum { get { return m_Args[2]; } }
    }

    public class RiskStudent : RiskDistribution
    {
        internal RiskStudent(double[] a) : base(a) { }
        public override FitLibDistributionID DistributionType { get { return FitLibDistributionID.Student; } }
        /// <summary>
        /// The cast truncates, e.g. a stored 10.9 reads as 10.
        /// </summary>
        public int DegreesOfFreedom { get { return (int)m_Args[0]; } }
    }

    public class RiskExpon : RiskDistribution
    {
        internal RiskExpon(double[] a) : base(a) { }
        public override FitLibDistributionID DistributionType { get { return FitLibDistributionID.Expon; } }
        public double Beta { get { return m_Args[0]; } }
    }

    public class RiskBinomial : RiskDistribution
    {
        internal RiskBinomial(double[] a) : base(a) { }
        public override FitLibDistributionID DistributionType { get { return FitLibDistributionID.Binomial; } }
        /// <summary>
        /// Truncated like DegreesOfFreedom; Probability keeps the stored double.
        /// </summary>
        public int Trials { get { return (int)m_Args[0]; } }
        public double Probability { get { return m_Args[1]; } }
    }
}
