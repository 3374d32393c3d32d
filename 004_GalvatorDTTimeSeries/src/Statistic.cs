using System;

namespace Galvator.DT.TimeSeries
{
    public class Statistic
    {
        public StatisticType Type { get; private set; }

        public double Value { get; private set; }

        /// <summary>
        /// True when a smaller value is better (AIC, BIC); false for likelihoods, where larger is
        /// better.
        /// </summary>
        private bool Inverse { get; set; }

        /// <summary>
        /// This is the value that is used to sort FitResults.
        /// For some types of Statistic, smaller Value means the FitResults is better, for other types, larger Value is better.
        /// At the same type, Statistic.Value may be NaN, if the computation failed,
        /// in that case FitResult is always considered worse than the rest.
        /// </summary>
        public double ValueForRanking
        {
            get
            {
                // NaN ranks as positive infinity so a failed statistic always sorts last.
                if (Double.IsNaN(Value)) { 
                    return Double.PositiveInfinity;
                }
                if (Inverse) { 
                    return Value;
                }
                // Likelihoods are negated so that ranking is always "smaller is better".
                return -Value;
            }
        }

        public Statistic(StatisticType type, double value)
        {
            Type = type;
            Value = value;
            switch (type)
            {
                case StatisticType.LogLikelihood: { Inverse = false; break; }
                case StatisticType.CondLogLikelihood: { Inverse = false; break; }
                default: { Inverse = true; break; }
            }
        }

		public static Statistic Dummy(StatisticType t)
		{
			return new Statistic(t, Double.NaN);
		}

		static public StatisticType[] g_AllTypes = new StatisticType[4] {StatisticType.AIC,
                StatisticType.BIC,
                StatisticType.CondLogLikelihood,
                StatisticType.LogLikelihood};

        public enum StatisticType { LogLikelihood, CondLogLikelihood, AIC, BIC }

        public static string TypeToString(StatisticType t)
        {
            switch (t)
            {
                case StatisticType.LogLikelihood: { return "log likelihood"; }
                case StatisticType.CondLogLikelihood: { return "conditional log likelihood"; }
                case StatisticType.AIC: { return "AIC"; }
                case StatisticType.BIC: { return "BIC"; }
                default: { return t.ToString(); }
            }
        }

        public override string ToString()
        {
            return Statistic.TypeToString(Type).PadRight(30, ' ') + Value.ToString();
        }

        internal static Statistic StatisticAIC(double logLikelihood, int numParam) 
        {
            // AIC = 2k - 2 lnL; e.g. k = 4, lnL = -100 gives 208.
            return new Statistic(StatisticType.AIC, 2*numParam - 2*logLikelihood);
        }

        internal static Statistic StatisticBIC(double logLikelihood, int numParam, int sampleSize)
        {
            // BIC = k ln(n) - 2 lnL; with n = 100, k = 4, lnL = -100 it is about 218.4.
            return new Statistic(StatisticType.BIC, Math.Log(sampleSize)*numParam - 2*logLikelihood);
        }
    }
}
