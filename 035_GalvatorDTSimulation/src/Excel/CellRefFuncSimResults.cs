using System;
using Galvator.DT.Native;
using Galvator.DT.ParseExcelFormula;

namespace Galvator.DT.Simulation.Excel
{
    /// <summary>
    /// Access to the results of an excel simulation
    /// </summary>
    public class CellRefFuncSimResults : ICellRefFuncSimResults
    {
        /// <summary>
        /// The model data to which these results belong
        /// </summary>
        private SingleSimResults singleSimResults;

        /// <summary>
        /// Index of this output according to the model
        /// </summary>
        private int cellRefFuncIndex;

        /// <summary>
        /// Construction
        /// </summary>
        public CellRefFuncSimResults(SingleSimResults _singleSimResults, int _cellRefFuncIndex)
        {
            singleSimResults = _singleSimResults;
            cellRefFuncIndex = _cellRefFuncIndex;
        }

        /// <summary>
        /// Get's the value of the cell ref func
        /// </summary>
        public double Value { get { return RSKLIB_Funcs.GetCellRefFuncValueNetH(singleSimResults.SimLibContext, ChannelType.Run, singleSimResults.SimNum, cellRefFuncIndex); } }

        /// <summary>
        /// Type safe indexer that allows linq
        /// </summary>
        public class Indexer
        {
            internal readonly SingleSimResults OwnerSimResults;
            internal readonly LazyStringToIndexLookupTable IndexFromName;

            // This is where we can index by type, if available.
            internal Indexer(SingleSimResults ownerSimResults, LazyStringToIndexLookupTable indexFromName)
            {
                OwnerSimResults = ownerSimResults;
                IndexFromName = indexFromName;
            }
            /// <summary>
            /// Names are lower-cased before lookup, so the lookup table must be keyed by lower-case
            /// names.
            /// </summary>
            public CellRefFuncSimResults this[string name] { get { return this[IndexFromName[name.ToLower()]]; } }
            /// <summary>
            /// An out-of-range index is sent into an empty array of the right length, so it throws
            /// the standard IndexOutOfRangeException.
            /// </summary>
            public CellRefFuncSimResults this[int index] { get { return (0 <= index && index < Length) ? new CellRefFuncSimResults(OwnerSimResults, index) : (new CellRefFuncSimResults[Length])[index]; } }
            public int Length { get { return OwnerSimResults.NumCellRefFuncs; } }
        }
    }

    /// <summary>
    /// Access to the results of an excel simulation
    /// </summary>
    public class StatisticFuncSimResults : CellRefFuncSimResults
    {
        /// <summary>
        /// Index of this output according to the model
        /// </summary>
        private readonly int statisticFuncIndex;

        /// <summary>
        /// Construction
        /// </summary>
        public StatisticFuncSimResults(SingleSimResults singleSimResults, int _statisticFuncIndex) : base(singleSimResults, singleSimResults.OwnerModelData.cellRefFuncIndexConverter.SpecificToGeneralIndex(ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction, _statisticFuncIndex))
        {
            statisticFuncIndex = _statisticFuncIndex;
        }

        /// <summary>
        /// Type safe indexer that allows linq
        /// </summary>
        public new class Indexer
        {
            internal readonly SingleSimResults OwnerSimResults;
            internal readonly LazyStringToIndexLookupTable IndexFromName;

            // This is where we can index by type, if available.
            internal Indexer(SingleSimResults ownerSimResults, LazyStringToIndexLookupTable indexFromName)
            {
                OwnerSimResults = ownerSimResults;
                IndexFromName = indexFromName;
            }
            public StatisticFuncSimResults this[string name] { get { return this[IndexFromName[name.ToLower()]]; } }
            /// <summary>
            /// Here the index is type-specific, bounded by the statistic count and not the total
            /// number of functions.
            /// </summary>
            public StatisticFuncSimResults this[int index] { get { return (0 <= index && index < Length) ? new StatisticFuncSimResults(OwnerSimResults, index) : (new StatisticFuncSimResults[Length])[index]; } }
            public int Length { get { return OwnerSimResults.NumStatisticFuncs; } }
        }
    }

    /// <summary>
    /// Access to the results of an excel simulation
    /// </summary>
    public class SixSigmaFuncSimResults : CellRefFuncSimResults
    {
        /// <summary>
        /// Index of this output according to the model
        /// </summary>
        private readonly int sixSigmaFuncIndex;

        /// <summary>
        /// Construction
        /// </summary>
        public SixSigmaFuncSimResults(SingleSimResults singleSimResults, int _sixSigmaFuncIndex) : base(singleSimResults, singleSimResults.OwnerModelData.cellRefFuncIndexConverter.SpecificToGeneralIndex(ParsedExcelFormula.Token.TokenTypes.RiskSixSigmaFunction, _sixSigmaFuncIndex))
        {
            sixSigmaFuncIndex = _sixSigmaFuncIndex;
        }

        /// <summary>
        /// Type safe indexer that allows linq
        /// </summary>
        public new class Indexer
        {
            internal readonly SingleSimResults OwnerSimResults;
            internal readonly LazyStringToIndexLookupTable IndexFromName;

            // This is where we can index by type, if available.
            internal Indexer(SingleSimResults ownerSimResults, LazyStringToIndexLookupTable indexFromName)
            {
                OwnerSimResults = ownerSimResults;
                IndexFromName = indexFromName;
            }
            public SixSigmaFuncSimResults this[string name] { get { return this[IndexFromName[name.ToLower()]]; } }
            /// <summary>
            /// Bounded by the six-sigma count; out-of-range indices throw through the empty-array
            /// access.
            /// </summary>
            public SixSigmaFuncSimResults this[int index] { get { return (0 <= index && index < Length) ? new SixSigmaFuncSimResults(OwnerSimResults, index) : (new SixSigmaFuncSimResults[Length])[index]; } }
            public int Length { get { return OwnerSimResults.NumSixSigmaFuncs; } }
        }
    }
}
