namespace Galvator.DT.TimeSeries
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;

    /// <summary>
    /// Defines a type of box-cox transformation
    /// </summary>
    public class TransformBoxCox : SingleTransformation
    {
        private const string c_FunctionAtRisk = "RiskTSTransform";
        
        private const int c_TypeLog = 1;
        private const int c_TypeSquareRoot = 2;
        
        /// <summary>
        /// Two parameter box-cox transformation : lambda
        /// </summary>
        public double Lambda { get; private set; }

        /// <summary>
        /// Two parameter box-cox transformation: shift
        /// </summary>
        public double Shift { get; private set; }

        /// <summary>
        /// Simplified transformation changes only location and scale on input values as opposed to location and scale on output values
        /// </summary>
        public bool Simplified { get; private set; }

        /// <summary>
        /// Create two parameter box-cox transformation
        /// </summary>
        /// <param name="lambda"></param>
        /// <param name="shift"></param>
        public TransformBoxCox(double lambda, double shift, bool simplified = true)
        {
            Lambda = lambda;
            Shift = shift;
            Simplified = simplified;
        }

        /// <summary>
        /// Apply the transformation
        /// </summary>
        /// <param name="input">Input data</param>
        /// <returns>Transformed data</returns>
        public override IEnumerable<double> Transform(IEnumerable<double> input)
        {
            // Every shifted value must be strictly positive. Because Any enumerates the input
            // here, and Select enumerates it again, a lazy input is read twice.
            if (input.Any(x => ((x + Shift) <= 0)))
            {
                throw new ErrorTransform(ErrorTransform.ErrorType.NegativeValue);
            }

            if (Lambda == 0)
            {
                // Lambda 0 is the log limit of Box-Cox and uses no 'Simplified' branch.
                return input.Select(x=>Math.Log(x + Shift));
            }

            if(Simplified)
            {
                // The simplified form omits the (.-1)/lambda scaling, so InverseOne must use the
                // same form.
                return input.Select(x => Math.Pow(x + Shift, Lambda));
            }

            return input.Select(x => ((Math.Pow(x + Shift, Lambda) -1) / Lambda));
        }

        /// <summary>
        /// Internal interface for 'start values'
        /// </summary>
        /// <param name="input">Input data</param>
        /// <param name="offset">Offset relative to start of data series </param>
        /// <returns>Transformed input</returns>
        internal override IEnumerable<double> SetStartValues(IEnumerable<double> input, int offset = 0)
        {
            return Transform(input);
        }

        /// <summary>
        /// Apply inverted transformation to a series of data
        /// </summary>
        /// <param name="input">Input data</param>
        /// <param name="offset">Start of the input data relative to all data</param>
        /// <returns>Original data</returns>
        internal override IEnumerable<double> InverseTransform(IEnumerable<double> input, int offset = 0)
        {
            if (Lambda == 0)
            {
                // The log case cannot produce NaN, so there is no check here.
                return input.Select(x => Math.Exp(x) - Shift);
            }
            
            var res = input.Select(x => InverseOne(x, Lambda, Shift));
            // Any fractional power of a negative number gives NaN, and that is reported as a
            // negative-value error. This enumerates the result eagerly once.
            if (res.Any(double.IsNaN))
            {
                throw new ErrorTransform(ErrorTransform.ErrorType.NegativeValue);
            }

            return res;
        }

        /// <summary>
        /// Inverse single data point by box-cox transformation
        /// Error is thrown if the value of transformation is negative
        /// </summary>
        /// <param name="x">Input value</param>
        /// <param name="lambda">Lambda parameter</param>
        /// <param name="shift">Shift parameter</param>
        /// <returns>Orignal valuse</returns>
        private double InverseOne(double x, double lambda, double shift)
        {
            // This undoes the scaling of the full form, recovering x + shift raised to lambda.
            double x1 = (Simplified) ? x : ((lambda * x) + 1);
            
            if (x1 >= 0)
            {
                return (Math.Pow(x1, (1 / lambda)) - shift);
            }
            else
            {
                // Negative transformed values lie outside the range of the transformation.
                return double.NaN;
            }
        }

        /// <summary>
        /// Apply inverted transformation to a series of data, input this starts from offset = start_values.Count().
        /// This function is just a wrapper since this transformation does not need start values.
        /// </summary>
        /// <param name="input">Input data</param>
        /// <param name="startValues">Starting values that are needed e.g. for detrending</param>
        /// <param name="offset">Offset: only for being able to match the interface</param>
        /// <returns>Original value</returns>
        public override IEnumerable<double> InverseTransform(IEnumerable<double> input, IEnumerable<double> startValues, int offset = 0)
        {
            return InverseTransform(input, 0);
        }

        // Transformation does not use final values
        internal override IEnumerable<double> SetFinalValues(IEnumerable<double> input, int offset)
        {
            // Box-Cox keeps no final state, so it just transforms forward to pass data on to the
            // next step.
            return Transform(input);
        }

        /// <summary>
        /// Apply inverted transformation to a series of data
        /// </summary>
        /// <param name="input">Input data</param>
        /// <param name="offset">Start of the input data relative to all data</param>
        /// <returns>Original data</returns>
        internal override IEnumerable<double> InverseTransformUsingFinalValues(IEnumerable<double> input, int offset)
        {
            return InverseTransform(input, 0);
        }

        /// <summary>
        /// Apply inverted transformation to a series of data, input this starts from offset = start_values.Count().
        /// This function is just a wrapper since this transformation does not need final values.
        /// </summary>
        /// <param name="input">Input data</param>
        /// <param name="finalValues">Final values, not used by this transformation</param>
        /// <param name="offset">Offset: only for being able to match the interface</param>
        /// <returns>Original value</returns>
        public override IEnumerable<double> InverseTransformUsingFinalValues(IEnumerable<double> input, IEnumerable<double> finalValues, int offset = 0)
        {
            return InverseTransform(input, 0);
        }

        /// <summary>
        /// Zero start values for this transformation
        /// </summary>
        public override int NumberOfStartValues
        {
            get 
            { 
                return 0; 
            }
        }

        /// <summary>
        /// No internal parameters for this transformation
        /// </summary>
        public override int NumberOfInternalParameters
        {
            get 
            {
                return 0; 
            }
        }

        /// <summary>
        /// No internal parameters for this transformation
        /// </summary>
        public override IEnumerable<double> InternalParameters
        {
            get
            {
                return new Collection<double>();
            }

            set
            {
                if (value != null && value.Count() > 0)
                {
                    throw new ArgumentException("TransformDiff class doesn't use internal parameters");
                }
            }
        }

        // See doc for TransformDiff
        internal override string PropertyFunctionsAtRisk(IEnumerable<double> startValues, int offset, string listSeparator, string arrayOpenBrace, string arrayCloseBrace, IFormatProvider format, bool shortNumbers)
        {
            int type;

            string shiftString = Utilities.FormatDouble(Shift, format, shortNumbers);
            
            // Only log and square-root lambdas have an @Risk type code. Any other lambda throws.
            switch (Lambda)
            {
                case 0:
                    type = c_TypeLog;
                    break;

                case 0.5:
                    type = c_TypeSquareRoot;
                    break;

                default:
                    throw new NotImplementedException("Unimplemented Box-Cox transformation");
            }

            // This gives RiskTSTransform(type, shift). For example, with a comma separator, a log
            // transform with shift 2 gives "RiskTSTransform(1,2)".
            return "RiskTSTransform(" + type + listSeparator + shiftString + ")";
        }
    }
}
