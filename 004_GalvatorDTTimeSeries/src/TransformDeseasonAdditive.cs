/*
 * Removes an additive seasonal pattern from a series and adds it back. Transform estimates one
 * term per phase of the period from the data it receives, stores the terms, and subtracts them.
 * The other subtract and add methods reuse the stored terms, shifted by an offset, so Transform or
 * the InternalParameters setter must run before them. PropertyFunctionsAtRisk writes the same
 * terms out as a formula-call string.
 */
using System.Collections.Generic;
using System.Linq;
using System;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Additive deseasonalization.
    /// Seasonal terms are calculated on raw data.
    /// </summary> 
    public class TransformDeseasonAdditive : SingleTransformation
    {
        const string c_FunctionSeasonalityAtRisk = "RiskTSSeasonality";
        const int c_SeasonalityTypeAdditive = 3;

        public int Period { get; private set; }
        /// <summary>
        /// One term per phase, indexed by position modulo Period; null until Transform or the
        /// InternalParameters setter fills it.
        /// </summary>
        private double[] SeasonalTerms { get; set; }

        public TransformDeseasonAdditive(int period)
        {
            Period = period;
        }

        /// <summary>
        /// Each term is the mean, over every index k of phase i whose full centred window fits in
        /// the data, of x[k] minus the centred moving average at k. leftSum ends as the sum of
        /// those touching windows, with window ends halved for an even Period, so it equals Period
        /// times the sum of the averages.
        /// </summary>
        private void GetSeasonalTerms(double[] input)
        {
            int half = Period / 2;
            int length = input.Length;
            var sum = input.Sum();
            SeasonalTerms = new double[Period];
            for (int i = 0; i < Period; i++)
            {
                int firstIndex = i;
                // Moves the first index up one period when its window would start before index 0.
                // Example: Period 4 gives half 2, so phase 0 starts at 4 with window 2..6.
                if (firstIndex < half)
                {
                    firstIndex += Period;
                }
                // Phases that have no full window get a zero term.
                if (firstIndex + half >= length)
                {
                    SeasonalTerms[i] = 0;
                    continue;
                }
                var termsSum = 0.0;
                int count = 0;
                var leftSum = sum;
                if (Period % 2 == 0)
                {
                    leftSum -= input[firstIndex - half] / 2;
                }
                // Drops every value before the first window from the running total.
                for (var j = firstIndex - half - 1; j >= 0; j--)
                {
                    leftSum -= input[j];
                }
                while (firstIndex + half < length)
                {
                    termsSum += input[firstIndex];
                    count++;
                    firstIndex += Period;
                }
                // Steps back to the last index that passed the loop condition, where the last
                // window is centred.
                firstIndex -= Period;
                if (Period % 2 == 0)
                {
                    leftSum -= input[firstIndex + half] / 2;
                }
                for (var j = firstIndex + half + 1; j < length; j++)
                {
                    leftSum -= input[j];
                }
                // Example: Period 4, length 12, phase 0 uses k = 4 and 8, so count is 2. leftSum
                // covers indices 2..10 with 2 and 10 halved, so leftSum/4 is the sum of both
                // averages.
                SeasonalTerms[i] = (termsSum - leftSum / Period) / count;
            }
        }

        public override IEnumerable<double> Transform(IEnumerable<double> input)
        {
            var sample = input.ToArray();
            // Terms are re-estimated from this sample and replace any stored ones.
            GetSeasonalTerms(sample);
            for (var i = 0; i < sample.Length; i++)
            {
                sample[i] -= SeasonalTerms[i % Period];
            }
            return sample;
        }

        internal override IEnumerable<double> SetStartValues(IEnumerable<double> input, int offset)
        {
            var sample = input.ToArray();
            if (offset < 0)
            {
                // Raises a negative offset by whole periods so the modulo index cannot be
                // negative; offset -5 with Period 4 becomes 3.
                offset += Period * (-offset / Period + 1);
            }
            for (var i = 0; i < sample.Length; i++)
            {
                sample[i] -= SeasonalTerms[(i + offset) % Period];
            }
            return sample;
        }

        /// <summary>
        /// Adds the stored terms back and reverses SetStartValues at the same offset.
        /// </summary>
        internal override IEnumerable<double> InverseTransform(IEnumerable<double> input, int offset = 0)
        {
            var sample = input.ToArray();
            if (offset < 0)
            {
                offset += Period * (-offset / Period + 1);
            }
            for (var i = 0; i < sample.Length; i++)
            {
                sample[i] += SeasonalTerms[(i + offset) % Period];
            }
            return sample;
        }

        /// <summary>
        /// Seasonal terms need no start or final values, so those arguments are ignored here and in
        /// the final-value overload.
        /// </summary>
        public override IEnumerable<double> InverseTransform(IEnumerable<double> input, IEnumerable<double> startValues, int offset)
        {
            return InverseTransform(input, offset);
        }

        internal override IEnumerable<double> SetFinalValues(IEnumerable<double> input, int offset)
        {
            return SetStartValues(input, offset);
        }

        internal override IEnumerable<double> InverseTransformUsingFinalValues(IEnumerable<double> input, int offset = 0)
        {
            return InverseTransform(input, offset);
        }

        public override IEnumerable<double> InverseTransformUsingFinalValues(IEnumerable<double> input, IEnumerable<double> finalValues, int offset = 0)
        {
            return InverseTransform(input, offset);
        }

        public override int NumberOfStartValues
        {
            get { return 0; }
        }

        public override int NumberOfInternalParameters
        {
            get { return Period; }
        }

        /// <summary>
        /// The getter returns the stored array itself. The setter requires exactly Period values
        /// and stores a copy.
        /// </summary>
        public override IEnumerable<double> InternalParameters
        {
            get { return SeasonalTerms; }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException();
                }

                if (value.Count() != Period)
                {
                    throw new ArgumentException("Wrong number of seasonal terms.");
                }

                SeasonalTerms = value.ToArray();
            }
        }

        /// <summary>
        /// Produces RiskTSSeasonality(3, Period, {t0, ..., tn}, phase) with the given separator and
        /// braces. The phase is the offset reduced to 0..Period-1 and written 1-based; Period 12
        /// with offset -1 becomes 11 and is written as 12.
        /// </summary>
        internal override string PropertyFunctionsAtRisk(IEnumerable<double> startValues, int offset, string listSeparator, string arrayOpenBrace, string arrayCloseBrace, IFormatProvider format, bool shortNumbers)
        {
            if (offset < 0)
            {
                offset += Period * (-offset / Period + 1);
            }
            offset %= Period;
            var sb = new List<String>();
            sb.Add(c_FunctionSeasonalityAtRisk + "(");
            sb.Add(c_SeasonalityTypeAdditive + listSeparator);
            sb.Add(Period + listSeparator + arrayOpenBrace);
            foreach (var term in SeasonalTerms)
            {
                sb.Add(Utilities.FormatDouble(term, format, shortNumbers));
                sb.Add(listSeparator);
            }
            // Replaces the separator after the last term with the closing brace.
            sb[sb.Count - 1] = arrayCloseBrace + listSeparator;
            sb.Add((offset + 1).ToString()); //Year begins with period 1!
            sb.Add(")");
            return String.Concat(sb);
        }
    }
}
