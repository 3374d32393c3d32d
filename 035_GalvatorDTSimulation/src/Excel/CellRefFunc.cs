/*
 * Describes one REF function found inside an Excel formula, reading its details through native
 * RSKLIB_Funcs calls. It can be found either by workbook, worksheet, cell and position within the
 * cell, or by its ordered index in the whole model. Both constructors fill the inherited index,
 * name and date flag, turn native token and target codes into enums, and record where the function
 * sits in the formula text. That span is later cut from the owning cell's formula and parsed again
 * on request. CellRefFuncWithRunResults adds a per-simulation indexer that builds
 * CellRefFuncSimResults from the run's simulations, keyed by this function's model index.
 */
using System;
using Galvator.DT.Native;
using Galvator.DT.ParseExcelFormula;
using rsklibw = Galvator.DT.Simulation;

namespace Galvator.DT.Simulation.Excel
{
    /// <summary>
    /// This class represents numeric input-like and output-like results returned by
    /// supported REF functions in Excel formulae.  These results are as follows:
    /// 
    /// STATISTICS and SIXSIGMA
    /// </summary>
    public class CellRefFunc : rsklibw.CellRefFunc, IExcelCellRefFunc
    {
        protected readonly ExcelModelData OwnerModelData;
        private readonly int workbookIndex;
        private readonly int worksheetIndex;
        private readonly int cellIndex;
        private readonly int cellRefFuncIndexInCell;
        /// <summary>
        /// Start and length of this function's text inside the owning cell's FormulaLocal, used by
        /// FormulaLocal and ParsedFormulaLocal to cut out the substring.
        /// </summary>
        private readonly FormulaLocation locationInFormula;
        private readonly ParsedExcelFormula.Token.TokenTypes tokenType;
        private readonly SampleDataType targetType;
        private readonly int targetIndex;
        /// <summary>
        /// All target types and indices reported by the native call. TargetType and TargetIndex
        /// expose only the first entry of each.
        /// </summary>
        private readonly SampleDataType[] targetTypes;
        private readonly int[] targetIndices;
        public ExcelSimLibContext ExcelSimLibContext { get { return OwnerModelData.ExcelSimLibContext; } }
        public int WorkbookIndex { get { return workbookIndex; } }
        public int WorksheetIndex { get { return worksheetIndex; } }
        public int CellIndex { get { return cellIndex; } }
        public int InputOrOutputIndexInCell { get { return cellRefFuncIndexInCell;} }
        public FormulaLocation LocationInFormula { get { return locationInFormula; } }
        public bool UseDefaultName { get { return false; } }
        public TriBool DiscreteFlag { get { return TriBool.unspecified; } }
        /// <summary>
        /// Builds a new ParsedExcelFormula from the function's substring on every access, so
        /// callers that use it repeatedly should keep the result.
        /// </summary>
        public ParsedExcelFormula ParsedFormulaLocal { get { return new ParsedExcelFormula(OwnerModelData.ExcelSimLibContext, true, Cell.FormulaLocal.Substring(locationInFormula.Start, locationInFormula.Length)); } }
        /// <summary>
        /// Resolved again through the owner's workbook, worksheet and cell indexers on each access
        /// instead of being stored.
        /// </summary>
        public Cell Cell { get { return OwnerModelData.Workbooks[WorkbookIndex].Worksheets[WorksheetIndex].Cells[CellIndex]; } }
        public string FormulaLocal { get { return Cell.FormulaLocal.Substring(LocationInFormula.Start, LocationInFormula.Length); } }
        public string Units { get { return null; } }
        public ParsedExcelFormula.Token.TokenTypes TokenType { get { return tokenType; } }
        public SampleDataType TargetType { get { return targetType; } }
        public int TargetIndex { get { return targetIndex; } }
        public SampleDataType[] TargetTypes { get { return targetTypes; } }
        public int[] TargetIndices { get { return targetIndices; } }

        /// <summary>
        /// Lookup by cell coordinates; the native call fills the model-wide index into the
        /// inherited Index_.
        /// </summary>
        internal CellRefFunc(ExcelModelData ownerModelData, int workbookIndex, int worksheetIndex, int cellIndex, int cellRefFuncIndexInCell) : base (ownerModelData.ExcelSimLibContext, ownerModelData.Channel)
        {
            this.OwnerModelData = ownerModelData;
            this.workbookIndex = workbookIndex;
            this.worksheetIndex = worksheetIndex;
            this.cellIndex = cellIndex;
            this.cellRefFuncIndexInCell = cellRefFuncIndexInCell;
            int location_1_start, location_1_len, tokenType;
            string[] names;
            short[] target_types;
            RSKLIB_Funcs.GetCellRefFuncInfoNetH(OwnerModelData.ExcelSimLibContext, OwnerModelData.Channel, workbookIndex, worksheetIndex, cellIndex, cellRefFuncIndexInCell, out Index_, out location_1_start, out location_1_len, out tokenType, out target_types, out targetIndices, out names);
            this.tokenType = (ParsedExcelFormula.Token.TokenTypes)tokenType;
            locationInFormula = new FormulaLocation(location_1_start, location_1_len);
            // The date flag comes from the cell's formatting, not from the function itself.
            DateFlag_ = this.Cell.IsFormattedAsDate ? TriBool.yes : TriBool.no;
            // Only the first reported name is used; with no names the inherited name is left as it
            // was.
            if (names.Length > 0)
                Name_ = names[0];
            targetTypes = new SampleDataType[target_types.Length];
            for (int ii = 0; ii < target_types.Length; ++ii)
                targetTypes[ii] = (SampleDataType)target_types[ii];
            // An empty target list gives DontCare and -1 rather than an exception.
            targetType = targetTypes.Length == 0 ? SampleDataType.DontCare : targetTypes[0];
            targetIndex = targetIndices.Length == 0 ? -1 : targetIndices[0];
        }

        /// <summary>
        /// Lookup by ordered model-wide index; here the native call returns the workbook,
        /// worksheet, cell and in-cell position instead.
        /// </summary>
        internal CellRefFunc(ExcelModelData ownerModelData, int cellRefFuncIndexInModel) : base(ownerModelData.ExcelSimLibContext, ownerModelData.Channel)
        {
            this.OwnerModelData = ownerModelData;
            this.Index_ = cellRefFuncIndexInModel;
            int location_1_start, location_1_len, tokenType;
            string[] names;
            short[] target_types;
            RSKLIB_Funcs.GetOrderedCellRefFuncInfoNetH(OwnerModelData.ExcelSimLibContext, OwnerModelData.Channel, cellRefFuncIndexInModel, out workbookIndex, out worksheetIndex, out cellIndex, out cellRefFuncIndexInCell, out location_1_start, out location_1_len, out tokenType, out target_types, out targetIndices, out names);
            this.tokenType = (ParsedExcelFormula.Token.TokenTypes)tokenType;
            locationInFormula = new FormulaLocation(location_1_start, location_1_len);
            // Cell resolves through workbookIndex, worksheetIndex and cellIndex, so this line
            // depends on the native call above having filled them.
            DateFlag_ = this.Cell.IsFormattedAsDate ? TriBool.yes : TriBool.no;
            if (names.Length > 0)
                Name_ = names[0];
            targetTypes = new SampleDataType[target_types.Length];
            for (int ii = 0; ii < target_types.Length; ++ii)
                targetTypes[ii] = (SampleDataType)target_types[ii];
            targetType = targetTypes.Length == 0 ? SampleDataType.DontCare : targetTypes[0];
            targetIndex = targetIndices.Length == 0 ? -1 : targetIndices[0];
        }
    }

    /// <summary>
    /// A CellRefFunc that also provides indexers into simulation results
    /// </summary>
    public sealed class CellRefFuncWithRunResults : CellRefFunc, IExcelCellRefFuncWithRunResults
    {
        /// <summary>
        /// The run results also act as the owner model data passed to the base constructor.
        /// </summary>
        private readonly RunResults OwnerRunResults;
        private readonly ResultsIndexer<CellRefFuncSimResults> sims;
        public ResultsIndexer<CellRefFuncSimResults> Sims { get { return sims; } }

        // General index
        public CellRefFuncWithRunResults(RunResults ownerRunResults, int workbookIndex, int sheetIndex, int cellIndex, int cellRefFuncIndexInCell) : base (ownerRunResults, workbookIndex, sheetIndex, cellIndex, cellRefFuncIndexInCell)
        {
            OwnerRunResults = ownerRunResults;
            // Index is already set here because the base constructor has run. The factory wraps
            // each single simulation together with that index into a CellRefFuncSimResults.
            sims = new ResultsIndexer<CellRefFuncSimResults>(OwnerRunResults.Sims, Index, (singleSimResults, index) => new CellRefFuncSimResults((SingleSimResults)singleSimResults, index));
        }

        // Overall index
        public CellRefFuncWithRunResults(RunResults ownerRunResults, int cellRefFuncIndex) : base(ownerRunResults, cellRefFuncIndex)
        {
            OwnerRunResults = ownerRunResults;
            sims = new ResultsIndexer<CellRefFuncSimResults>(OwnerRunResults.Sims, Index, (singleSimResults, index) => new CellRefFuncSimResults((SingleSimResults)singleSimResults, index));
        }
    }
}
