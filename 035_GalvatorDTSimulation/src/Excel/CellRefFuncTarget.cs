/*
 * Wraps a cell that a REF function points at, looked up by its ordered index through a native call
 * that returns the cell's workbook, worksheet and cell coordinates. The cell is resolved once and
 * stored, and it supplies the name and date flag. The run-results subclass exposes per-simulation
 * results through two indexers: one typed, one through the interface.
 */
using System;
using Galvator.DT.Native;
using rsklibw = Galvator.DT.Simulation;

namespace Galvator.DT.Simulation.Excel
{
    /// <summary>
    /// Target ref cell in excel formula (utilized via REF function)
    /// </summary>
    public class CellRefFuncTarget : rsklibw.CellRefFuncTarget
    {
        private readonly ExcelModelData OwnerModelData;
        public readonly Cell Cell;
        public ExcelSimLibContext ExcelSimLibContext { get { return OwnerModelData.ExcelSimLibContext; } }
       
        internal CellRefFuncTarget(ExcelModelData ownerModelData, int index) : base(ownerModelData.SimLibContext, ownerModelData.Channel)
        {
            OwnerModelData = ownerModelData;
            Index_ = index;
            // Only the coordinates come back from native code; the Cell object itself is taken
            // from the owner model's indexers.
            RSKLIB_Funcs.GetOrderedCellRefFuncTargetInfoNetH(OwnerModelData.ExcelSimLibContext, OwnerModelData.Channel, index, out int workbook_index, out int worksheet_index, out int cell_index);
            Cell = OwnerModelData.Workbooks[workbook_index].Worksheets[worksheet_index].Cells[cell_index];
            // A target gets the cell's default name, so its name follows the cell.
            Name_ = Cell.DefaultName;
            DateFlag_ = Cell.IsFormattedAsDate ? TriBool.yes : TriBool.no;
        }

        public string CellAddress { get { return Cell.FullyQualifiedAddress; } }
    }

    /// <summary>
    /// Target cell that has results
    /// </summary>
    public sealed class CellRefFuncTargetWithRunResults : CellRefFuncTarget, IInputOrOutputWithRunResults
    {
        private readonly RunResults OwnerRunResults;
        private readonly ResultsIndexer<CellRefFuncTargetSimResults> sims;
        private readonly ResultsIndexer<SampleSimResults> inputOrOutputSims;
        public ResultsIndexer<CellRefFuncTargetSimResults> Sims { get { return sims; } }
        /// <summary>
        /// Explicit interface member so generic input/output code can read the same results typed
        /// as SampleSimResults.
        /// </summary>
        ResultsIndexer<SampleSimResults> IInputOrOutputWithRunResults.Sims { get { return inputOrOutputSims; } }
        public CellRefFuncTargetWithRunResults(RunResults ownerRunResults, int cellRefFuncTargetIndex) : base(ownerRunResults, cellRefFuncTargetIndex)
        {
            OwnerRunResults = ownerRunResults;
            sims = new ResultsIndexer<CellRefFuncTargetSimResults>(OwnerRunResults.Sims, Index, (singleSimResults, index) => new CellRefFuncTargetSimResults((SingleSimResults)singleSimResults, index));
            // Builds the same CellRefFuncTargetSimResults objects as sims, upcast to
            // SampleSimResults.
            inputOrOutputSims = new ResultsIndexer<SampleSimResults>(OwnerRunResults.Sims, Index, (singleSimResults, index) => new CellRefFuncTargetSimResults((SingleSimResults)singleSimResults, index));
        }
    }
}
