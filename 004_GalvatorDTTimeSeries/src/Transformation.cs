namespace Galvator.DT.TimeSeries
{
    using static Galvator.DT.Native.TimesSeries;

    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;

    /// <summary>
    /// Class that collects all transformations
    /// </summary>
    public class Transformation : SingleTransformation
    {
        /// <summary>
        /// Collection containing individual transformations
        /// </summary>
        public Collection<SingleTransformation> SingleTransformations { get; private set; }

        /// <summary>
        /// Create an empty object
        /// </summary>
        public Transformation()
        {
            SingleTransformations = new Collection<SingleTransformation>();
        }
        
        /// <summary>
        /// Create a new object
        /// </summary>
        /// <param name="singleTransformations">A list of transformations</param>
        public Transformation(Collection<SingleTransformation> singleTransformations)
        {
            // A null collection becomes an empty one, so SingleTransformations is never null and
            // IsTrivial is true.
            if (singleTransformations == null)
            {
                singleTransformations = new Collection<SingleTransformation>();
            }

            SingleTransformations = singleTransformations;
        }

        /// <summary>
        /// Create a typical transformation; both 'detrending' and 'deseasonalize' transformations are differencings
        /// </summary>
        /// <param name="detrendDiffOrder">Order of initial differecning (detrending)</param>
        /// <param name="deseasonDiffOrder">Order of 'deseasonalize' differencing. If set to 0 there is no 'deseasonalize' differencing</param>
        /// <param name="period">Period of seasonal difference</param>
        /// <param name="lambda">Parameter of Box-Cox transformation</param>
        /// <param name="shift">Parameter of Box-Cox transformation</param>
        public Transformation(int detrendDiffOrder, int deseasonDiffOrder, int period, double lambda, double shift)
        {
            // Box-Cox is always added, even for lambda 0 with shift 0, so this instance is never
            // trivial.
            SingleTransformations = new Collection<SingleTransformation>();

            SingleTransformations.Add(new TransformBoxCox(lambda, shift));

            // The order is Box-Cox, then period-1 differencing, then seasonal differencing.
            // GetTransformationsForAtRisk accepts only this order.
            if (detrendDiffOrder > 0)
            {
                SingleTransformations.Add(new TransformDiff(detrendDiffOrder, 1));
            }

            if (deseasonDiffOrder > 0)
            {
                // A non-positive deseasonDiffOrder adds no seasonal step; 'period' is not checked
                // here.
                SingleTransformations.Add(new TransformDiff(deseasonDiffOrder, period));
            }
        }

        /// <summary>
        /// Create a typical transformation; both 'detrending' and 'deseasonalize' transformations are differencings
        /// </summary>
        /// <param name="detrendDiffOrder">Order of initial differecning (detrending)</param>
        /// <param name="deseasonDiffOrder">Order of 'deseasonalize' differencing. If set to 0 there is no 'deseasonalize' differencing</param>
        /// <param name="period">Period of seasonal difference</param>
        public Transformation(int detrendDiffOrder, int deseasonDiffOrder, int period)
        {
            SingleTransformations = new Collection<SingleTransformation>();

            if (detrendDiffOrder > 0)
            {
                SingleTransformations.Add(new TransformDiff(detrendDiffOrder, 1));
            }

            if (deseasonDiffOrder > 0)
            {
                SingleTransformations.Add(new TransformDiff(deseasonDiffOrder, period));
            }
        }

        /// <summary>
        /// Convert from native 'transformation' structure into C# class.
        /// </summary>
        /// <param name="trNative">Transformation in native form</param>
        public Transformation(DataTransformations trNative, bool setStartValues = false)
        {
            SingleTransformations = new Collection<SingleTransformation>();

            // Functional transformation: nofunction, log (Box-Cox with lambdag =0) or square root Box-Cox lambda=1/2
            switch (trNative.FunctionalType)
            {
                // The native "shift" type means the log transform, so it maps to lambda 0. The
                // no-function type adds no Box-Cox step.
                case FunctionalType.ln:
                    SingleTransformations.Add(new TransformBoxCox(0, trNative.FunctionalShift));
                    break;
                case FunctionalType.sqrt:
                    SingleTransformations.Add(new TransformBoxCox(0.5, trNative.FunctionalShift));
                    break;
            }

            // Detrend
            if (trNative.YValues.Length > 0)
            {
                // The number of differencing start values is the differencing order. For example,
                // two YValues mean second-order differencing.
                TransformDiff differencing = new TransformDiff(trNative.YValues.Length, 1);
                SingleTransformations.Add(differencing);
            }

            // Deseasonalize: Non Additive - differencing, additive - deseasonalize
            switch (trNative.SeasonalityType)
            {
                case SeasonalityType.differenced:
                    // For non-additive seasonality, the adjustments array holds one period of
                    // start values, so its length is the period.
                    SingleTransformations.Add(
                        new TransformDiff(1, trNative.SeasonalityAdjustments.Length));
                    break;
                case SeasonalityType.doubly_differenced:
                    SingleTransformations.Add(
                        new TransformDiff(2, trNative.SeasonalityAdjustments.Length / 2));
                    break;

                case SeasonalityType.additive:

                    int seasonalityPeriod = trNative.SeasonalityAdjustments.Length;
                    // For additive seasonality, the adjustments are the seasonal effects
                    // themselves, one per season, so their count is the period.
                    TransformDeseasonAdditive deseasonalize = new TransformDeseasonAdditive(seasonalityPeriod);

                    // Internal parameters are Y(0)...Y(Period-1), but order need to be corrected, as 'startIndex' is seasonality of the first '_Y' value transformed by this transformation - same as in Native!
                    // 'start_index' is an offset, and in this object it points to seasonality of X(-1)
                    
                    int rotation = trNative.SeasonalityStartIndex - 1 + trNative.YValues.Length;

                    // C# '%' keeps the sign of the dividend, so a negative index is first lifted
                    // by whole periods. For example, with rotation -5 and period 4, it adds 4*(1+1)=8
                    // to get 3.
                    if (rotation < 0)
                    {
                        rotation += seasonalityPeriod * ((-rotation / seasonalityPeriod) + 1);
                    }
                    rotation = rotation % seasonalityPeriod;

                    // This rotates the adjustments left by 'rotation'. For example, with [a,b,c,d] and
                    // rotation 1, the result is [b,c,d,a].
                    var balancedInternalParameters = trNative.SeasonalityAdjustments.Skip(rotation).Concat(trNative.SeasonalityAdjustments.Take(rotation));

                    deseasonalize.InternalParameters = balancedInternalParameters.ToArray();
                    
                    SingleTransformations.Add(deseasonalize);
                    break;
            }

            if (setStartValues)
            {
                // Seasonal start values come first, then the differencing values, matching the
                // order in which SetStartValues consumes them. Additive adjustments are seasonal
                // effects, not start values, so only the differencing values are passed.
                SetStartValues(trNative.SeasonalityType == SeasonalityType.additive
                    ? trNative.YValues.AsEnumerable()
                    : trNative.SeasonalityAdjustments.Concat(trNative.YValues), 0);
            }
        }

        /// <summary>
        /// True if there are no transformations - e.g. contains empty collection
        /// </summary>
        public bool IsTrivial
        {
            get
            {
                return (SingleTransformations.Count == 0);
            }
        }

        /// <summary>
        /// Apply transformation to a series of data
        /// This transformation is a composition of individual transformations
        /// </summary>
        /// <param name="input">Input data</param>
        /// <returns>Transformed data</returns>
        public override IEnumerable<double> Transform(IEnumerable<double> input)
        {
            // The steps are applied in list order, each one consuming the previous step's output.
            // The result is lazy.
            return SingleTransformations.Aggregate(input, (xs, tr) => (tr.Transform(xs)));
        }

        #region Setting start values

        /// <summary>
        /// Internal interface - set 'start values' of all single transformations.
        /// </summary>
        /// <param name="input">Input data to apply a transformation</param>
        /// <param name="offset">A place where the 'start values' start relative to data start (0)</param>
        /// <returns>Transformed series of input</returns>
        internal override IEnumerable<double> SetStartValues(IEnumerable<double> input, int offset)
        {
            // Each step sets its start values from the output of the step before it. The same
            // offset is passed to every step.
            return SingleTransformations.Aggregate(input, (xs, tr) => tr.SetStartValues(xs, offset));
        }

        /// <summary>
        /// Apply inverted transformation to a series of data.
        /// Detrending and deseasonalization use 'start values'
        /// </summary>
        /// <param name="input">Input data</param>
        /// <param name="offset">Offset of the input data - 0 is start of the data series</param>
        /// <returns>Original data</returns>
        internal override IEnumerable<double> InverseTransform(IEnumerable<double> input, int offset)
        {
            // Inversion runs the steps in reverse order. Reverse() is LINQ's, so the collection
            // itself is not changed.
            return SingleTransformations.Reverse().Aggregate(input, (xs, tr) => tr.InverseTransform(xs, offset));
        }

        /// <summary>
        /// Apply inverted transformation to a series of data, input this starts from offset = start_values.Count()
        /// </summary>
        /// <param name="input">Input data</param>
        /// <param name="startValues">Starting values that are needed e.g. for detrending</param>
        /// <param name="offset">Offset: points to where 'startValues' end/start - relative to 'first element of 'input'</param>
        /// <returns>Original data</returns>
        public override IEnumerable<double> InverseTransform(IEnumerable<double> input, IEnumerable<double> startValues, int offset)
        {
            // First an array 'startValues' are passed to this function; this data is 'history' preceding 'input'.
            SetStartValues(startValues, offset);
            
            // Now the 'input' array is processed, offset does not need to be modified.
            return this.InverseTransform(input, offset);
        }

        #endregion

        #region 'Final' functions - used in synchronization

        // Having 'final' set of values allows to unify logic in 'synchronization' module. Some transformations
        // (e.g. Box-Cox or deseason) do not have any dependency on future values, and as a result 'transformation'
        // in forward order does not need synchronization and 'transformation' in backward order needs synchronization.
        // On the other hand the TransformDiff, that uses "seed" values, need synchronzation in forward order and 
        // not synchronization is needed for transformation in backward order.
        // 
        // All transformations need to have functions that set 'final' values (to be used for backward transformation)
        // and functions that do transformation using 'final' values. Each tranformation needs either of those functions
        // empty.

        /// <summary>
        /// Fill the delayed operations with final values to use with further functions
        /// </summary>
        /// <param name="input">Input data</param>
        /// <param name="offset">Position where input begin in relation to 'finalization values'</param>
        /// <returns>Model data as-is</returns>
        internal override IEnumerable<double> SetFinalValues(IEnumerable<double> input, int offset)
        {
            // As with start values, each step receives the previous step's transformed output.
            return SingleTransformations.Aggregate(input, (xs, tr) => tr.SetFinalValues(xs, offset));
        }

        /// <summary>
        /// Apply inverted transformation to a series of data.
        /// The 'delayed' values are filled with 'final' values
        /// </summary>
        /// <param name="input">Input data</param>
        /// <param name="offset">Offset of the input data - 0 is start of the data series</param>
        /// <returns>Original data</returns>
        internal override IEnumerable<double> InverseTransformUsingFinalValues(IEnumerable<double> input, int offset)
        {
            // Steps are undone in reverse order, each using the final values stored by
            // SetFinalValues.
            return SingleTransformations.Reverse().Aggregate(input, (xs, tr) => tr.InverseTransformUsingFinalValues(xs, offset));
        }

        /// <summary>
        /// Apply inverted transformation to a series of data; input this starts from offset = start_values.Count().
        /// The 'delayed' values are filled with 'final' values
        /// </summary>
        /// <param name="input">Input data</param>
        /// <param name="finalValues">Final values</param>
        /// <param name="offset">Offset: points to where 'finalValues' end/start - relative to 'first element of 'input'</param>
        /// <returns>Original data</returns>
        public override IEnumerable<double> InverseTransformUsingFinalValues(IEnumerable<double> input, IEnumerable<double> finalValues, int offset)
        {
            // First an array 'finalValues' are passed to this function; this data is 'history' preceding 'input'.
            SetFinalValues(finalValues, offset);
            
            // Now the 'input' array is processed, offset does not need to be modified. 'acutal' data is reconstructed.
            return this.InverseTransformUsingFinalValues(input, offset);
        }

        #endregion

        #region Number of parameters and transformation strings for @Risk

        /// <summary>
        /// Count of parameters (e.g. initial values for differencings) in this tranformation
        /// </summary>
        public override int NumberOfStartValues
        {
            get
            {
                return SingleTransformations.Sum(tr => tr.NumberOfStartValues);
            }
        }

        /// <summary>
        /// Each transformation may contain internal parameters, for instance transformations
        /// of type "Non-additive". 
        /// This function returns list of all internal parameters of the transformation
        /// </summary>
        public override int NumberOfInternalParameters
        {
            get
            {
                return SingleTransformations.Sum(tr => tr.NumberOfInternalParameters);
            }
        }

        /// <summary>
        /// Each transformation may contain internal parameters, that are defined in a model. 
        /// These parameters are used by different models, for instance in 'non-additive
        /// model' - differencing of yearly period
        /// This function returns list of all internal parameters of the transformation
        /// </summary>
        public override IEnumerable<double> InternalParameters
        {
            get
            {
                return SingleTransformations.SelectMany(tr => tr.InternalParameters);
            }

            set
            {
                IEnumerable<double> modifiedValues = value;

                foreach (var tr in SingleTransformations)
                {
                    int count = tr.NumberOfInternalParameters;

                    // Count() re-enumerates the Skip chain each time. An error is thrown as soon
                    // as any step needs more values than remain.
                    if (count > modifiedValues.Count())
                    {
                        throw new ArgumentException("Not enough internal parameters specified");
                    }

                    // Each step receives the next 'count' values, consumed left to right in list
                    // order.
                    tr.InternalParameters = modifiedValues.Take(count);

                    modifiedValues = modifiedValues.Skip(count);
                }

                // All supplied values must be used, and a leftover value is an error.
                if (modifiedValues.Count() > 0)
                {
                    throw new ArgumentException("Too many internal parameters specified");
                }
            }
        }

        /// <summary>
        /// Create a property function for At Risk in a string (comma separated parameters in an array)
        /// </summary>
        /// <param name="startValues">Start values that are used by a transformation</param>
        /// <param name="offset">Offset for those external parameters</param>
        /// <param name="listSeparator">Parameter separator</param>
        /// <param name="arrayOpenBrace">String opening the parameter list</param>
        /// <param name="arrayCloseBrace">String closing the parameter list</param>
        /// <param name="format">Floating point format</param>
        /// <param name="shortNumbers">Use short nubmers in Risk Editor</param>
        /// <returns>A string with property function to be edited in Risk editor</returns>
        internal override string PropertyFunctionsAtRisk(IEnumerable<double> startValues, int offset, string listSeparator, string arrayOpenBrace, string arrayCloseBrace, IFormatProvider format, bool shortNumbers)
        {
            TransformBoxCox tBoxCox;
            TransformDiff tDiff, tSeasonDiff;
            TransformDeseasonAdditive tSeasonAdd;

            // All returned values will be null and will not be used if any exception occurs
            GetTransformationsForAtRisk(out tBoxCox, out tDiff, out tSeasonDiff, out tSeasonAdd, true);

            int startValuesDiff = (tDiff == null) ? 0 : tDiff.NumberOfStartValues;
            int startValuesSeason = (tSeasonDiff == null) ? 0 : tSeasonDiff.NumberOfStartValues;

            // The start values are laid out as seasonal values first, then differencing values,
            // and the total must match exactly.
            if ( startValues.Count() != (startValuesDiff + startValuesSeason) )
            {
                throw new Exception("Incorrect number of start values");
            }

            string resultString = "";

            if (tBoxCox != null)
            {
                resultString += tBoxCox.PropertyFunctionsAtRisk(new double[0], offset, 
                    listSeparator, arrayOpenBrace, arrayCloseBrace, format, shortNumbers) + listSeparator;
            }

            if (tDiff != null)
            {
                // Differencing uses the values after the seasonal block.
                resultString += tDiff.PropertyFunctionsAtRisk(
                    startValues.Skip(startValuesSeason), offset,
                    listSeparator, arrayOpenBrace, arrayCloseBrace, format, shortNumbers) + listSeparator;
            }

            if (tSeasonDiff != null)
            {
                resultString += tSeasonDiff.PropertyFunctionsAtRisk(
                    startValues.Take(startValuesSeason), offset,
                    listSeparator, arrayOpenBrace, arrayCloseBrace, format, shortNumbers) + listSeparator;
            }

            if (tSeasonAdd != null)
            {
                resultString += tSeasonAdd.PropertyFunctionsAtRisk(
                    new double[0], offset,
                    listSeparator, arrayOpenBrace, arrayCloseBrace, format, shortNumbers) + listSeparator;
            }

            // With no transformations, an empty string is returned rather than trying to strip a
            // separator that was never added.
            if (resultString == "")
            {
                return "";
            }

            // This strips the separator added after the last part.
            return resultString.Substring(0, (resultString.Length - listSeparator.Length));
        }

        /// <summary>
        /// Enumeration of property functions existing in this transformation.
        /// </summary>
        /// <param name="start">Start parameters</param>
        /// <param name="listSeparator">List separator to be used in parameter arrays</param>
        /// <param name="arrayOpenBrace">String opening the array of parameters</param>
        /// <param name="arrayCloseBrace">String closing the array of parameters</param>
        /// <param name="format">Floating point format</param>
        /// <param name="shortNumbers">Use short numbers in Risk Editor</param>
        /// <returns></returns>
        public string PropertyFunctionsAtRisk(StartParameters start, string listSeparator, string arrayOpenBrace, string arrayCloseBrace, IFormatProvider format = null, bool shortNumbers = false)
        {
            return PropertyFunctionsAtRisk(start.StartValuesForTransform, start.Offset, listSeparator, arrayOpenBrace, arrayCloseBrace, format, shortNumbers);
        }

        #endregion

        #region Helper functions

        /// <summary>
        /// Fill in specific single transformations
        /// </summary>
        /// <param name="trBoxCox">Box-Cox transformation</param>
        /// <param name="trDiff">Differencing transformation</param>
        /// <param name="trSeasonDiff">Seasonal differencing transformation</param>
        /// <param name="trSeasonAdd">Seasonal deseasonalization</param>
        /// <param name="validate">Throw an exception if a transformation is not supported</param>
        public void GetTransformationsForAtRisk(out TransformBoxCox trBoxCox, out TransformDiff trDiff, out TransformDiff trSeasonDiff, out TransformDeseasonAdditive trSeasonAdd, bool validate)
        {
            // The list is matched by position, in the only order accepted: Box-Cox, up to two
            // differencings, then additive deseasonalization. Anything left over is rejected.
            int i = 0, j = SingleTransformations.Count() - 1;

            trBoxCox = null;
            trDiff = null;
            trSeasonDiff = null;
            trSeasonAdd = null;

            if (i <= j && SingleTransformations[i].GetType() == typeof(TransformBoxCox))
            {
                trBoxCox = (TransformBoxCox)SingleTransformations[i];
                i++;
            }

            // At most two differencings are read, one of period 1 and one seasonal, in either
            // order. Two of the same kind throw an exception.
            for (int k = 0; k < 2; k++)
            {
                if (i <= j && SingleTransformations[i].GetType() == typeof(TransformDiff))
                {
                    TransformDiff df = (TransformDiff)SingleTransformations[i];

                    if (df.Period == 1)
                    {
                        if (trDiff == null)
                        {
                            trDiff = df;
                        }
                        else
                        {
                            throw new Exception(@"Two differencings on the list.");
                        }
                    }
                    else
                    {
                        if (trSeasonDiff == null)
                        {
                            trSeasonDiff = df;
                        }
                        else
                        {
                            throw new Exception(@"Two seasonal differencings on the list.");
                        }
                    }

                    i++;
                }
            }

            if (i <= j && SingleTransformations[i].GetType() == typeof(TransformDeseasonAdditive))
            {
                // Additive deseasonalization cannot be combined with seasonal differencing.
                if (trSeasonDiff == null)
                {
                    trSeasonAdd = (TransformDeseasonAdditive)SingleTransformations[i];
                    i++;
                }
                else
                {
                    throw new Exception(@"Two deseasonalizations on the list.");
                }
            }

            if (i <= j)
            {
                throw new Exception(@"Unsupported transformation type.");
            }

            if (validate)
            {
                // Only log (lambda 0) and square root (lambda 0.5) have native counterparts.
                if (trBoxCox != null && trBoxCox.Lambda != 0 && trBoxCox.Lambda != 0.5)
                {
                    throw new Exception(@"Unsupported Box-Cox transformation with lambda=" + trBoxCox.Lambda);
                }

                if (trDiff != null)
                {
                    // Only orders 1 and 2 are accepted, because the native side has only single
                    // and double differencing types.
                    if (trDiff.Order > 2 || trDiff.Order < 1)
                    {
                        throw new Exception(@"Unsupported differencing of order=" + trDiff.Order);
                    }
                }

                if (trSeasonDiff != null)
                {
                    if (trSeasonDiff.Order > 2 || trSeasonDiff.Order < 1)
                    {
                        throw new Exception(@"Unsupported differencing of order=" + trSeasonDiff.Order);
                    }

                    if (trSeasonDiff.Period < 2)
                    {
                        throw new Exception(@"Unsupported seasonal differencing with period=" + trSeasonDiff.Period);
                    }
                }

                if (trSeasonAdd != null)
                {
                    if (trSeasonAdd.Period < 2)
                    {
                        throw new Exception(@"Unsupported additive deseasonalization with period=" + trSeasonAdd.Period);
                    }
                }
            }
        }

        // Function used by ExplainTransformations - not everything here is supported in GetTransformationsForAtRisk.
        internal void SplitIntoDiffAndBoxCox(out Transformation diffPart, out Transformation BoxCoxPart, out Transformation onlyDiff)
        {
            Collection<SingleTransformation> diffList = new Collection<SingleTransformation>();
            Collection<SingleTransformation> BoxCoxList = new Collection<SingleTransformation>();
            Collection<SingleTransformation> onlyDiffList = new Collection<SingleTransformation>();

            bool isDiff = false;
            
            foreach (var tr in SingleTransformations)
            {
                if (tr.GetType() == typeof(TransformDeseasonAdditive))
                {
                    if (isDiff)
                    {
                        diffList.Add(tr);
                    }
                    else
                    {
                        BoxCoxList.Add(tr);
                    }
                }
                else if (tr.GetType() == typeof(TransformDiff))
                {
                    isDiff = true;
                    diffList.Add(tr);
                    onlyDiffList.Add(tr);
                }
                else if (tr.GetType() == typeof(TransformBoxCox))
                {
                    if (isDiff)
                    {
                        throw new Exception("Improper sequence of transformations");
                    }
                    else
                    {
                        BoxCoxList.Add(tr);
                    }
                }
                else
                {
                    throw new Exception("Unsupported type of transformation");
                }
            }

            diffPart = new Transformation(diffList);
            BoxCoxPart = new Transformation(BoxCoxList);
            onlyDiff = new Transformation(onlyDiffList);
        }

        /// <summary>
        /// Create 'native' object that describe the transformation
        /// </summary>
        /// <param name="p_StartParameters">Start parameters of the transformation</param>
        /// <returns>Transformation in form digestible by native code</returns>
        public DataTransformations GetTransformationNativeObject(StartParameters p_StartParameters)
        {
            return GetTransformationNativeObject(p_StartParameters.StartValuesForTransform, p_StartParameters.Offset);
        }

        /// <summary>
        /// Create 'native' object that describe the transformation
        /// </summary>
        /// <param name="startValues">Vector of start values for transformation itself (not for model)</param>
        /// <param name="offset">Offset where start values belong</param>
        /// <returns>'native' object</returns>
        internal DataTransformations GetTransformationNativeObject(double[] startValues, int offset)
        {
            // Validate at allowed transformations
            TransformBoxCox trBoxCox;
            TransformDiff trDiff, trDiffSeason;
            TransformDeseasonAdditive trDeseasonAdd;
            GetTransformationsForAtRisk(out trBoxCox, out trDiff, out trDiffSeason, out trDeseasonAdd, true);
            // The seasonal start values come first in 'startValues', so differencing values begin
            // after them.
            int startOffsetDiff = (trDiffSeason == null) ? 0 : trDiffSeason.NumberOfStartValues;

            // Box-Cox transformation type and shift
            FunctionalType functionalType;
            double functionalShift;
            if (trBoxCox != null)
            {
                if (trBoxCox.Lambda == 0)
                {
                    functionalType = FunctionalType.ln;
                }
                else
                {
                    // Validation has already limited lambda to 0 or 0.5, so any nonzero value
                    // means square root.
                    functionalType = FunctionalType.sqrt;
                }

                functionalShift = trBoxCox.Shift;
            }
            else
            {
                // No Box-Cox transformation
                functionalType = FunctionalType.none;
                functionalShift = 0;
            }

            // Differencing 'Y' values
            double[] yValues;
            if (trDiff != null)
            {
                yValues = startValues.Skip(startOffsetDiff).ToArray();
            }
            else
            {
                yValues = new double[0];
            }

            // Seasonality transformation type, seasonality start index and array of adjustments
            SeasonalityType seasonalityType;
            int seasonalityStartIndex;
            double[] seasonalityAdjustments;
            if (trDiffSeason != null)
            {
                // The offset is reduced into the range 0 to period-1. The native index is 1-based,
                // so it is stored as offset + 1.
                if(offset < 0)
                {
                    offset += trDiffSeason.Period * (-offset / trDiffSeason.Period + 1);
                }
                offset = offset % trDiffSeason.Period;

                seasonalityType = (trDiffSeason.Order == 1) ? SeasonalityType.differenced : SeasonalityType.doubly_differenced;
                seasonalityStartIndex = offset + 1;
                seasonalityAdjustments = startValues.Take(startOffsetDiff).ToArray();
            }
            else if (trDeseasonAdd != null)
            {
                if (offset < 0)
                {
                    offset += trDeseasonAdd.Period * (-offset / trDeseasonAdd.Period + 1);
                }
                offset = offset % trDeseasonAdd.Period;

                seasonalityType = SeasonalityType.additive;
                seasonalityStartIndex = offset + 1;
                // Additive seasonality passes its fitted effects, not the start values.
                seasonalityAdjustments = trDeseasonAdd.InternalParameters.ToArray();
            }
            else
            {
                seasonalityType = SeasonalityType.none;
                // With no seasonality, the index is 1, matching the dummy object.
                seasonalityStartIndex = 1;
                seasonalityAdjustments = new double[0];
            }

            return new DataTransformations(functionalType, functionalShift, yValues, seasonalityType, seasonalityStartIndex, seasonalityAdjustments);
        }

        /// <summary>
        /// Create a dummy 'native' object that describe the transformation - means - no transformation at all
        /// </summary>
        /// <returns></returns>
        internal static DataTransformations GetTransformationNativeDummyObject()
        {
            return new DataTransformations(FunctionalType.none,
                    0,
                    new double[0],
                    SeasonalityType.none,
                    1,
                    new double[0]
                    );
        }

        /// <summary>
        /// Interpretation of time-series as log-return (as opposed simple-return or value)
        /// </summary>
        internal bool LogReturn
        {
            get
            {
                // Find single transformations
                TransformBoxCox trBoxCox;
                TransformDiff trDiff, trDiffSeason;
                TransformDeseasonAdditive trDeseasonAdd;
                GetTransformationsForAtRisk(out trBoxCox, out trDiff, out trDiffSeason, out trDeseasonAdd, true);

                // The series counts as log-returns only for a log transform followed by
                // first-order, period-1 differencing. This throws for unsupported lists.
                if (trBoxCox != null && trBoxCox.Lambda == 0 &&
                    trDiff != null && trDiff.Order == 1)
                {
                    return true;
                }

                return false;
            }
        }
        #endregion
    }
}
