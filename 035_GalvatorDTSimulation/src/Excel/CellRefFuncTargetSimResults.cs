using System;

namespace Galvator.DT.Simulation.Excel
{
    /// <summary>
    /// Access to a cell ref target's results for a single simulation (aka iteration).
    /// </summary>
    public sealed class CellRefFuncTargetSimResults : SampleSimResults
    {
        /// <summary>
        /// Construction
        /// </summary>
        public CellRefFuncTargetSimResults(SingleSimResults singleSimResults, int cellRefFuncTargetIndex) : base(singleSimResults, SampleDataType.CellRefFuncTarget, cellRefFuncTargetIndex)
        {
        }

        /// <summary>
        /// Type safe indexer that allows linq
        /// </summary>
        public new class Indexer
        {
            private readonly SingleSimResults OwnerSimResults;
            private readonly LazyStringToIndexLookupTable IndexFromName;

            // This is where we can index by type, if available.
            internal Indexer(SingleSimResults ownerSimResults, LazyStringToIndexLookupTable indexFromName)
            {
                OwnerSimResults = ownerSimResults;
                IndexFromName = indexFromName;
            }
            /// <summary>
            /// Lower-cases the name, so lookups ignore case only if the table holds lower-case
            /// keys.
            /// </summary>
            public CellRefFuncTargetSimResults this[string name] { get { return this[IndexFromName[name.ToLower()]]; } }
            /// <summary>
            /// Out-of-range indices throw IndexOutOfRangeException through the empty-array access.
            /// </summary>
            public CellRefFuncTargetSimResults this[int index] { get { return (0 <= index && index < Length) ? new CellRefFuncTargetSimResults(OwnerSimResults, index) : (new CellRefFuncTargetSimResults[Length])[index]; } }
            public int Length { get { return OwnerSimResults.NumCellRefFuncTargets; } }
        }
    }
}
