/*
 * Defines one reversible step over a sequence of values. Transform maps values forward, and the
 * inverse comes in two anchored forms: one rebuilds the series from start values at its front, the
 * other from final values at its end. Each form has an internal overload taking only an offset and
 * a public one taking the anchor values explicitly. Subclasses also report how many start values
 * and internal parameters they use, and render themselves as an AtRisk property-function string.
 */
using System;
using System.Collections.Generic;

namespace Galvator.DT.TimeSeries
{
    public abstract class SingleTransformation
    {
        protected SingleTransformation() {}

        public abstract IEnumerable<double> Transform(IEnumerable<double> input);

        #region Initialization

        internal abstract IEnumerable<double> SetStartValues(IEnumerable<double> input, int offset);

        internal abstract IEnumerable<double> InverseTransform(IEnumerable<double> input, int offset);

        public abstract IEnumerable<double> InverseTransform(IEnumerable<double> input, IEnumerable<double> startValues, int offset = 0);

        #endregion

        #region Final Transformed values

        internal abstract IEnumerable<double> SetFinalValues(IEnumerable<double> input, int offset);

        internal abstract IEnumerable<double> InverseTransformUsingFinalValues(IEnumerable<double> input, int offset);

        public abstract IEnumerable<double> InverseTransformUsingFinalValues(IEnumerable<double> input, IEnumerable<double> finalValues, int offset = 0);

        #endregion

        public abstract int NumberOfStartValues { get; }

        public abstract int NumberOfInternalParameters { get; }

        public abstract IEnumerable<double> InternalParameters { get; set; }

        /// <summary>
        /// The list separator, array braces and number format are supplied by the caller, so the
        /// text can follow a chosen locale's conventions.
        /// </summary>
        internal abstract string PropertyFunctionsAtRisk(IEnumerable<double> startValues, int offset, 
                                                         string listSeparator, string arrayOpenBrace, string arrayCloseBrace, System.IFormatProvider format, bool shortNumbers);
    }
}
