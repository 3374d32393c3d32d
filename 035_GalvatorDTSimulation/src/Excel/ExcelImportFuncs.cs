/*
 * Models four kinds of cell-reference risk functions found in Excel formulas: statistic, six
 * sigma, results graph and theoretical statistic functions. Each class is a CellRefFunc whose base
 * is handed a general index, and each converts between that index and an index specific to its own
 * token type. It does this model-wide through the model data's cellRefFuncIndexConverter and
 * within one cell through the cell's own converter. The WithRunResults classes are built from a
 * RunResults and add an indexer over the run's simulations, keyed by the type-specific index. That
 * indexer is exposed once with its specific result type and once, through
 * IExcelCellRefFuncWithRunResults, as CellRefFuncSimResults.
 */
using System;
using Galvator.DT.Simulation;
using Galvator.DT.Simulation.Excel;

namespace Galvator.DT.Simulation.Excel
{
    #region StatisticFunc Classes

    /// <summary>
    /// RiskStatisticFunction is the key for every conversion in this class; if it were changed in
    /// one member but not the others, Index would disagree with the index the constructors were
    /// given. Both constructors compute the general index in the base initializer, before the base
    /// constructor runs. So ownerModelData must be non-null, and for the cell form the workbook,
    /// worksheet and cell indices must be valid for those lookups.
    /// </summary>
    public class StatisticFunc : CellRefFunc
    {
        #region Constructors

        /// <summary>
        /// Converts the position among statistic functions within one cell to the general position
        /// within that cell, which the base position constructor takes.
        /// </summary>
        internal StatisticFunc(ExcelModelData ownerModelData, int workbookIndex, int worksheetIndex, int cellIndex, int statFuncIndexInCell) :
            base(ownerModelData, workbookIndex, worksheetIndex, cellIndex, ownerModelData.Workbooks[workbookIndex].Worksheets[worksheetIndex].Cells[cellIndex].SpecificToGeneralIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction, statFuncIndexInCell))
        {
        }

        /// <summary>
        /// Converts a position among statistic functions across the whole model into the general
        /// index and passes only that to the base; no workbook, worksheet or cell is given.
        /// </summary>
        internal StatisticFunc(ExcelModelData ownerModelData, int statFuncIndexInModel) :
            base(ownerModelData, ownerModelData.cellRefFuncIndexConverter.SpecificToGeneralIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction, statFuncIndexInModel))
        {
        }

        #endregion

        #region Public Index Properties

        /// <summary>
        /// Index of this StatisticFunc in the Model.
        /// </summary>
        public int Index
        {
            // Hides rather than overrides base.Index. Code holding this object as a CellRefFunc
            // gets the general index, while code holding it as a StatisticFunc gets this
            // statistic-specific one.
            get
            {
                // Round trip: an object built with statFuncIndexInModel 3 returns 3 here only if
                // the converter's two directions invert each other for this token type.
                return OwnerModelData.cellRefFuncIndexConverter.GeneralToSpecificIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction, base.Index);
            }
        }

        /// <summary>
        /// Index (1, 2, ...) of this StatisticFunc in the Excel formula of the Cell it's in.
        /// </summary>
        public int InputOrOutputIndexInCell
        {
            // Hides the base member in the same way as Index.
            get
            {
                // Uses the Cell's converter, not the model-wide one, so Cell must resolve to the
                // cell that holds this function.
                return Cell.GeneralToSpecificIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskStatisticFunction, base.InputOrOutputIndexInCell);
            }
        }

        #endregion
    }

    /// <summary>
    /// The RunResults is passed straight to the StatisticFunc constructors as the owner model data,
    /// so it must be usable as an ExcelModelData.
    /// </summary>
    public sealed class StatisticFuncWithRunResults : StatisticFunc, IExcelCellRefFuncWithRunResults
    {
        #region Private Fields

        /// <summary>
        /// The same object given to the base as model data, kept with its RunResults type so that
        /// its Sims can be read.
        /// </summary>
        private readonly RunResults OwnerRunResults;
        private readonly ResultsIndexer<StatisticFuncSimResults> sims;
        /// <summary>
        /// Covers the same lookup as sims but is typed as CellRefFuncSimResults, backing the
        /// interface property. Both indexers create StatisticFuncSimResults.
        /// </summary>
        private readonly ResultsIndexer<CellRefFuncSimResults> cellRefFuncSims;

        #endregion

        #region Constructors

        /// <summary>
        /// Index is read after the base constructor has run, so it already returns the
        /// statistic-specific index that both indexers are keyed by.
        /// </summary>
        public StatisticFuncWithRunResults(RunResults ownerRunResults, int workbookIndex, int worksheetIndex, int cellIndex, int statFuncIndexInCell) :
            base(ownerRunResults, workbookIndex, worksheetIndex, cellIndex, statFuncIndexInCell)
        {
            OwnerRunResults = ownerRunResults;

            // The factory casts each per-simulation entry to SingleSimResults, so an entry of any
            // other type throws InvalidCastException wherever the indexer invokes the factory.
            sims = new ResultsIndexer<StatisticFuncSimResults>(OwnerRunResults.Sims, Index,
                (singleSimResults, index) => new StatisticFuncSimResults((SingleSimResults)singleSimResults, index));

            // The factory is the same as for sims; its StatisticFuncSimResults is accepted here as
            // a CellRefFuncSimResults.
            cellRefFuncSims = new ResultsIndexer<CellRefFuncSimResults>(OwnerRunResults.Sims, Index,
                (singleSimResults, index) => new StatisticFuncSimResults((SingleSimResults)singleSimResults, index));
        }

        /// <summary>
        /// Model-wide form: statFuncIndex counts statistic functions across the whole model. The
        /// indexers are built exactly as in the cell form.
        /// </summary>
        public StatisticFuncWithRunResults(RunResults ownerRunResults, int statFuncIndex) :
            base(ownerRunResults, statFuncIndex)
        {
            OwnerRunResults = ownerRunResults;

            sims = new ResultsIndexer<StatisticFuncSimResults>(OwnerRunResults.Sims, Index,
                (singleSimResults, index) => new StatisticFuncSimResults((SingleSimResults)singleSimResults, index));

            cellRefFuncSims = new ResultsIndexer<CellRefFuncSimResults>(OwnerRunResults.Sims, Index,
                (singleSimResults, index) => new StatisticFuncSimResults((SingleSimResults)singleSimResults, index));
        }

        #endregion

        #region Public Sims Property

        /// <summary>
        /// Fixed for the object's lifetime, because the field is readonly and set only in the
        /// constructors.
        /// </summary>
        public ResultsIndexer<StatisticFuncSimResults> Sims { get { return sims; } }

        /// <summary>
        /// Implemented explicitly, so callers reach the CellRefFuncSimResults-typed indexer only
        /// through the interface.
        /// </summary>
        ResultsIndexer<CellRefFuncSimResults> IExcelCellRefFuncWithRunResults.Sims
        {
            get { return cellRefFuncSims; }
        }


        #endregion

        #region IExcelInputOrOutput/IInputOrOutput Members

        /// <summary>
        /// Forwards to the statistic-specific position, so callers using this interface on this
        /// class get that value rather than the base's general one.
        /// </summary>
        int IExcelInputOrOutput.InputOrOutputIndexInCell
        {
            get
            {
                return InputOrOutputIndexInCell;
            }
        }

        /// <summary>
        /// Forwards to the statistic-specific model index for the same reason.
        /// </summary>
        int IInputOrOutput.Index
        {
            get
            {
                return Index;
            }
        }

        #endregion
    }

    #endregion

    #region SixSigmaFunc classes

    /// <summary>
    /// Follows the same scheme as StatisticFunc, keyed on RiskSixSigmaFunction.
    /// </summary>
    public class SixSigmaFunc : CellRefFunc
    {
        #region Constructors

        /// <summary>
        /// Here statFuncIndexInCell counts six sigma functions in the cell, not statistic
        /// functions.
        /// </summary>
        internal SixSigmaFunc(ExcelModelData ownerModelData, int workbookIndex, int worksheetIndex, int cellIndex, int statFuncIndexInCell) :
            base(ownerModelData, workbookIndex, worksheetIndex, cellIndex, ownerModelData.Workbooks[workbookIndex].Worksheets[worksheetIndex].Cells[cellIndex].SpecificToGeneralIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskSixSigmaFunction, statFuncIndexInCell))
        {
        }

        /// <summary>
        /// Converts a model-wide six sigma position into the general index before the base sees it.
        /// </summary>
        internal SixSigmaFunc(ExcelModelData ownerModelData, int sixSigmaFuncIndexInModel) :
            base(ownerModelData, ownerModelData.cellRefFuncIndexConverter.SpecificToGeneralIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskSixSigmaFunction, sixSigmaFuncIndexInModel))
        {
        }


        #endregion

        #region Public Index Properties

        /// <summary>
        /// Index of this SixSigmaFunc in the Model.
        /// </summary>
        public int Index
        {
            get
            {
                // Hides base.Index, so the value a caller gets depends on the static type it uses.
                return OwnerModelData.cellRefFuncIndexConverter.GeneralToSpecificIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskSixSigmaFunction, base.Index);
            }
        }

        /// <summary>
        /// Index (1, 2, ...) of this SixSigmaFunc in the Excel formula of the Cell it's in.
        /// </summary>
        public int InputOrOutputIndexInCell
        {
            get
            {
                // Converts through the Cell's own converter, keyed on six sigma tokens.
                return Cell.GeneralToSpecificIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskSixSigmaFunction, base.InputOrOutputIndexInCell);
            }
        }

        #endregion
    }

    /// <summary>
    /// Mirrors StatisticFuncWithRunResults: the indexers are keyed by the six sigma specific Index
    /// and create SixSigmaFuncSimResults.
    /// </summary>
    public sealed class SixSigmaFuncWithRunResults : SixSigmaFunc, IExcelCellRefFuncWithRunResults
    {
        #region Private Fields

        private readonly RunResults OwnerRunResults;
        private readonly ResultsIndexer<SixSigmaFuncSimResults> sims;
        private readonly ResultsIndexer<CellRefFuncSimResults> cellRefFuncSims;

        #endregion

        #region Constructors

        public SixSigmaFuncWithRunResults(RunResults ownerRunResults, int workbookIndex, int worksheetIndex, int cellIndex, int sixSigmaFuncIndexInCell) :
            base(ownerRunResults, workbookIndex, worksheetIndex, cellIndex, sixSigmaFuncIndexInCell)
        {
            OwnerRunResults = ownerRunResults;

            // Each simulation entry must be a SingleSimResults, or the cast in the factory throws.
            sims = new ResultsIndexer<SixSigmaFuncSimResults>(OwnerRunResults.Sims, Index,
                (singleSimResults, index) => new SixSigmaFuncSimResults((SingleSimResults)singleSimResults, index));

            // SixSigmaFuncSimResults is accepted here as a CellRefFuncSimResults for the interface
            // property.
            cellRefFuncSims = new ResultsIndexer<CellRefFuncSimResults>(OwnerRunResults.Sims, Index,
                (singleSimResults, index) => new SixSigmaFuncSimResults((SingleSimResults)singleSimResults, index));
        }

        public SixSigmaFuncWithRunResults(RunResults ownerRunResults, int sixSigmaFuncIndex) :
            base(ownerRunResults, sixSigmaFuncIndex)
        {
            OwnerRunResults = ownerRunResults;

            sims = new ResultsIndexer<SixSigmaFuncSimResults>(OwnerRunResults.Sims, Index,
                (singleSimResults, index) => new SixSigmaFuncSimResults((SingleSimResults)singleSimResults, index));

            cellRefFuncSims = new ResultsIndexer<CellRefFuncSimResults>(OwnerRunResults.Sims, Index,
                (singleSimResults, index) => new SixSigmaFuncSimResults((SingleSimResults)singleSimResults, index));
        }

        #endregion

        #region Public Sims Property

        public ResultsIndexer<SixSigmaFuncSimResults> Sims { get { return sims; } }

        ResultsIndexer<CellRefFuncSimResults> IExcelCellRefFuncWithRunResults.Sims
        {
            get { return cellRefFuncSims; }
        }

        #endregion

        #region IExcelInputOrOutput/IInputOrOutput Members

        /// <summary>
        /// Returns the six sigma specific position, not the base's general one.
        /// </summary>
        int IExcelInputOrOutput.InputOrOutputIndexInCell
        {
            get
            {
                return InputOrOutputIndexInCell;
            }
        }

        int IInputOrOutput.Index
        {
            get
            {
                return Index;
            }
        }

        #endregion
    }

    #endregion

    #region RiskResultsGraphFunc classes

    /// <summary>
    /// Only the index conversions are defined for this type, keyed on RiskResultsGraphFunction;
    /// there is no per-simulation results indexer.
    /// </summary>
    public class RiskResultsGraphFunc : CellRefFunc
    {
        #region Constructors

        /// <summary>
        /// statFuncIndexInCell here counts results graph functions in the cell.
        /// </summary>
        internal RiskResultsGraphFunc(ExcelModelData ownerModelData, int workbookIndex, int worksheetIndex, int cellIndex, int statFuncIndexInCell) :
            base(ownerModelData, workbookIndex, worksheetIndex, cellIndex, ownerModelData.Workbooks[workbookIndex].Worksheets[worksheetIndex].Cells[cellIndex].SpecificToGeneralIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskResultsGraphFunction, statFuncIndexInCell))
        {
        }

        /// <summary>
        /// Converts a model-wide results graph position into the general index.
        /// </summary>
        internal RiskResultsGraphFunc(ExcelModelData ownerModelData, int rrgFuncIndexInModel) :
            base(ownerModelData, ownerModelData.cellRefFuncIndexConverter.SpecificToGeneralIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskResultsGraphFunction, rrgFuncIndexInModel))
        {
        }


        #endregion

        #region Public Index Properties

        /// <summary>
        /// Index of this RiskResultsGraphFunc in the Model.
        /// </summary>
        public int Index
        {
            get
            {
                // Hides base.Index, as in the other classes.
                return OwnerModelData.cellRefFuncIndexConverter.GeneralToSpecificIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskResultsGraphFunction, base.Index);
            }
        }

        /// <summary>
        /// Index (1, 2, ...) of this RiskResultsGraphFunc in the Excel formula of the Cell it's in.
        /// </summary>
        public int InputOrOutputIndexInCell
        {
            get
            {
                // Converts through the cell's own converter, keyed on results graph tokens.
                return Cell.GeneralToSpecificIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskResultsGraphFunction, base.InputOrOutputIndexInCell);
            }
        }

        #endregion
    }

    #endregion

    #region TheoeticStatisticsFunc Classes

    /// <summary>
    /// Uses the same index conversions, keyed on RiskTheoStatisticFunction.
    /// </summary>
    public class TheoStatisticFunc : CellRefFunc
    {
        #region Constructors

        /// <summary>
        /// statFuncIndexInCell here counts theoretical statistic functions in the cell.
        /// </summary>
        internal TheoStatisticFunc(ExcelModelData ownerModelData, int workbookIndex, int worksheetIndex, int cellIndex, int statFuncIndexInCell) :
            base(ownerModelData, workbookIndex, worksheetIndex, cellIndex, ownerModelData.Workbooks[workbookIndex].Worksheets[worksheetIndex].Cells[cellIndex].SpecificToGeneralIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskTheoStatisticFunction, statFuncIndexInCell))
        {
        }

        internal TheoStatisticFunc(ExcelModelData ownerModelData, int theoStatFuncIndexInModel) :
            base(ownerModelData, ownerModelData.cellRefFuncIndexConverter.SpecificToGeneralIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskTheoStatisticFunction, theoStatFuncIndexInModel))
        {
        }

        #endregion

        #region Public Index Properties

        /// <summary>
        /// Index of this TheoStatisticFunc in the Model.
        /// </summary>
        public int Index
        {
            get
            {
                // Hides base.Index; returns 3 for an object built with theoStatFuncIndexInModel 3
                // only if the converter round-trips.
                return OwnerModelData.cellRefFuncIndexConverter.GeneralToSpecificIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskTheoStatisticFunction, base.Index);
            }
        }

        /// <summary>
        /// Index (1, 2, ...) of this TheoStatisticFunc in the Excel formula of the Cell it's in.
        /// </summary>
        public int InputOrOutputIndexInCell
        {
            get
            {
                // Converts through the cell's own converter, keyed on theoretical statistic
                // tokens.
                return Cell.GeneralToSpecificIndex(ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.RiskTheoStatisticFunction, base.InputOrOutputIndexInCell);
            }
        }

        #endregion
    }

    #endregion
}
