/*
 * Applies differencing of a given Order at lag Period and reverses it. The regular path keeps the
 * first Order*Period values as start values and returns the differenced rest. The final-values
 * path stores forward differences at the earlier index and keeps the last Order*Period values
 * instead. Each path saves its kept block in differenced form, so the matching inverse can rebuild
 * the whole series; the overloads that take explicit start or final values difference them first
 * and then invert. PropertyFunctionsAtRisk renders the operation as an integration or seasonal
 * formula-call string.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Galvator.DT.TimeSeries
{
    /// <summary>
    /// Put results into AtRisk property functions
    /// </summary>
    public class TransformDiff : SingleTransformation
    {
        const string c_FunctionIntegrateAtRisk = "RiskTSIntegrate";
        const string c_FunctionSeasonalityAtRisk = "RiskTSSeasonality";

        private double[] m_StartValues;
        /// <summary>
        /// Leading block of the series after all passes; InverseTransform puts it in front of the
        /// input to rebuild.
        /// </summary>
        private double[] m_StartValuesTransformed;
        private double[] m_FinalValues;
        /// <summary>
        /// Trailing block after all final-value passes; InverseTransformUsingFinalValues appends it
        /// to the input.
        /// </summary>
        private double[] m_FinalValuesTransformed;

        public int Order { get; private set; }
        public int Period { get; private set; }

        public TransformDiff(int order, int period = 1)
        {
            Order = order;
            Period = period;
        }

        #region Regular differentiation

        /// <summary>
        /// Runs backwards so x[i - p] is still undifferenced when it is subtracted; indices below a
        /// + p stay unchanged.
        /// </summary>
        private static void Diff(double[] x, int a, int b, int p)
        {
            for (int i = b - 1; i >= a + p; i--)
            {
                x[i] -= x[i - p];
            }
        }

        /// <summary>
        /// Runs forwards so x[i - p] has already been restored when it is added.
        /// </summary>
        private static void InverseDiff(double[] x, int a, int b, int p)
        {
            for (int i = a + p; i < b; i++)
            {
                x[i] += x[i - p];
            }
        }

        #endregion Regular differentiation

        #region Differentiation using final values

        /// <summary>
        /// Runs forwards so x[i + p] still holds its original value; the last p entries of the
        /// range stay unchanged.
        /// </summary>
        private static void DiffUsingFinalValues(double[] x, int a, int b, int p)
        {
            for (int i = a; i < b - p; i++)
            {
                x[i] = x[i+p] - x[i];
            }
        }

        /// <summary>
        /// Runs backwards so x[i + p] has already been restored.
        /// </summary>
        private static void InverseDiffUsingFinalValues(double[] x, int a, int b, int p)
        {
            for (int i = b - p - 1; i >= a; i--)
            {
                x[i] = x[i + p] - x[i];
            }
        }

        #endregion Differentiation using final values

        public override IEnumerable<double> Transform(IEnumerable<double> input)
        {
            if (input.Count() < Order * Period)
            {
                // Fewer than Order*Period values leave no room for start values.
                throw new ErrorTransform(ErrorTransform.ErrorType.TooShortData);
            }
            m_StartValues = input.Take(Order * Period).ToArray();

            var x = input.ToArray();
            // Pass i starts at i*Period, which keeps the leading values left by earlier passes.
            // Example: Order 2, Period 1, [5,7,10] becomes [5,2,3] after pass 0 and [5,2,1] after
            // pass 1. The start block is [5,2] and the method returns [1].
            for (int i = 0; i < Order; i++)
            {
                Diff(x, i * Period, x.Length, Period);
            }

            m_StartValuesTransformed = new double[Order * Period];
            Array.Copy(x, m_StartValuesTransformed, Order * Period);
            return x.Skip(Order * Period);
        }
        
        /// <summary>
        /// Ignores the offset, reruns Transform on this input and replaces the stored start values.
        /// </summary>
        internal override IEnumerable<double> SetStartValues(IEnumerable<double> input, int offset = 0)
        {
            return Transform(input);
        }

        internal override IEnumerable<double> InverseTransform(IEnumerable<double> input, int offset = 0)
        {
            if (m_StartValuesTransformed == null || m_StartValuesTransformed.Count() != Order * Period)
            {
                throw new ErrorTransform(ErrorTransform.ErrorType.StartValues);
            }
            var startValues = m_StartValuesTransformed.Concat(input);
            var x = startValues.ToArray();
            // Undoes the passes in reverse order. For [5,2,1], pass 1 gives [5,2,3] and pass 0
            // gives [5,7,10]. The output is Order*Period values longer than the input.
            for (int i = Order - 1; i >= 0; i--)
            {
                InverseDiff(x, i * Period, x.Length, Period);
            }
            return x;
        }

        public override IEnumerable<double> InverseTransform(IEnumerable<double> input, IEnumerable<double> startValues, int offset = 0)
        {
            if (startValues == null || startValues.Count() != Order * Period)
            {
                throw new ErrorTransform(ErrorTransform.ErrorType.StartValues);
            }

            m_StartValues = startValues.ToArray();
            m_StartValuesTransformed = startValues.ToArray();
            // The same passes limited to the start values give the block Transform would keep for
            // a series beginning with them.
            for (int i = 0; i < Order; i++)
            {
                Diff(m_StartValuesTransformed, i * Period, m_StartValuesTransformed.Length, Period);
            }

            return InverseTransform(input);
        }

        internal override IEnumerable<double> SetFinalValues(IEnumerable<double> input, int offset)
        {
            if (input.Count() < Order * Period)
            {
                throw new ErrorTransform(ErrorTransform.ErrorType.TooShortData);
            }
            m_FinalValues = input.Skip(input.Count() - Order * Period).ToArray();

            var x = input.ToArray();
            // Pass i ends i*Period before the array end, which keeps the trailing values. Example:
            // Order 1, Period 1, [5,7,10] becomes [2,3,10]; the block [10] is kept and [2,3] is
            // returned.
            for (int i = 0; i < Order; i++)
            {
                DiffUsingFinalValues(x, 0, x.Length - i * Period, Period);
            }

            m_FinalValuesTransformed = new double[Order * Period];
            Array.Copy(x, x.Length - Order * Period, m_FinalValuesTransformed, 0, Order * Period);
            return x.Take(x.Length - Order * Period);
        }

        internal override IEnumerable<double> InverseTransformUsingFinalValues(IEnumerable<double> input, int offset = 0)
        {
            if (m_FinalValuesTransformed == null || m_FinalValuesTransformed.Count() != Order * Period)
            {
                throw new ErrorTransform(ErrorTransform.ErrorType.StartValues);
            }
            var finalValues = input.Concat(m_FinalValuesTransformed);
            var x = finalValues.ToArray();
            // Reverses SetFinalValues pass by pass. For [2,3,10], x1 = 10 - 3 = 7 and then x0 = 7
            // - 2 = 5.
            for (int i = Order - 1; i >= 0; i--)
            {
                InverseDiffUsingFinalValues(x, 0, x.Length - i * Period, Period);
            }
            return x;
        }

        public override IEnumerable<double> InverseTransformUsingFinalValues(IEnumerable<double> input, IEnumerable<double> finalValues, int offset = 0)
        {
            if (finalValues == null || finalValues.Count() != Order * Period)
            {
                throw new ErrorTransform(ErrorTransform.ErrorType.StartValues);
            }

            m_FinalValues = finalValues.ToArray();
            m_FinalValuesTransformed = finalValues.ToArray();
            // Brings the given final values into the differenced form SetFinalValues would store.
            for (int i = 0; i < Order; i++)
            {
                DiffUsingFinalValues(m_FinalValuesTransformed, 0, m_FinalValuesTransformed.Length - i * Period, Period);
            }

            return InverseTransformUsingFinalValues(input);
        }

        public override int NumberOfStartValues
        {
            get { return Order * Period; }
        }

        public override int NumberOfInternalParameters
        {
            get { return 0; }
        }

        public override IEnumerable<double> InternalParameters
        {
            get { return new Collection<double>(); }
            // The transform has no parameters, so the setter accepts only null or an empty
            // sequence.
            set
            {
                if ((value != null) && (value.Count() > 0))
                {
                    throw new ArgumentException("TransformDiff class doesn't use internal parameters");
                }
            }
        }

        /// <summary>
        /// Throws for Order above 2. Period 1 gives RiskTSIntegrate(Order, v1, v2, ...) with a
        /// separator before each start value. Other periods give RiskTSSeasonality(Order, Period,
        /// {values}, phase), with the offset reduced to 0..Period-1 and written 1-based.
        /// </summary>
        internal override string PropertyFunctionsAtRisk(IEnumerable<double> startValues, int offset, string listSeparator, string arrayOpenBrace, string arrayCloseBrace, IFormatProvider format, bool shortNumbers)
        {
            if (Order > 2)
            {
                throw new NotImplementedException("Unimplemented differencing of order greater than 2");
            }
            if (Period == 1)
            {
                var startValuesString = String.Concat(startValues.Select(x => listSeparator + Utilities.FormatDouble(x, format, shortNumbers)));

                return c_FunctionIntegrateAtRisk + "(" + Order + startValuesString + ")";
            }
            if (offset < 0)
            {
                offset += Period * (-offset / Period + 1);
            }
            offset %= Period;
            var sb = new List<String>();
            sb.Add(c_FunctionSeasonalityAtRisk + "(");
            sb.Add(Order + listSeparator);
            sb.Add(Period + listSeparator + arrayOpenBrace);
            foreach (var term in startValues)
            {
                sb.Add(Utilities.FormatDouble(term, format, shortNumbers));
                sb.Add(listSeparator);
            }
            // Replaces the separator after the last start value with the closing brace.
            sb[sb.Count - 1] = arrayCloseBrace + listSeparator;
            sb.Add((offset + 1).ToString()); //Year begins with period 1!
            sb.Add(")");
            return String.Concat(sb);
        }
    }
}
