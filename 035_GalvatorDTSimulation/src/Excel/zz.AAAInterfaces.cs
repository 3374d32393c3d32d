using Galvator.DT.Native;

namespace Galvator.DT.Simulation.Excel
{
    /// <summary>
    /// Single simulation result of a cell ref function.
    /// </summary>
    public interface ICellRefFuncSimResults
    {
        /// <summary>
        /// Result value.
        /// </summary>
        double Value { get; }
    }

    /// <summary>
    /// Cell ref function is just an input-output.
    /// </summary>
    public interface IExcelCellRefFunc : IExcelInputOrOutput
    {
        /// <summary>
        /// Token type of the function.
        /// </summary>
        ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes TokenType { get; }

        /// <summary>
        /// Type of target for PToX mode function type.
        /// </summary>
        SampleDataType TargetType { get; }

        /// <summary>
        /// Index of target for PToX mode function type.
        /// </summary>
        int TargetIndex { get; }
    }

    /// <inheritdoc />
    /// <summary>
    /// A cell ref function with results for access by user.
    /// </summary>
    public interface IExcelCellRefFuncWithRunResults : IExcelCellRefFunc
    {
        /// <summary>
        /// Single simulation results for this cell ref function.
        /// </summary>
        ResultsIndexer<CellRefFuncSimResults> Sims { get; }
    }

    /// <inheritdoc />
    /// <summary>
    /// Excel Simulation specific input/output interface.
    /// 
    /// In addition to Native library interface, also has workbook index, worksheet index,
    /// cell index, and input/output index in cell.
    /// 
    /// Also has access to the binding, as well as fields Cell, FormulaLocal, Units.
    /// </summary>
    public interface IExcelInputOrOutput : IInputOrOutput
    {
        /// <summary>
        /// Binding for this structure.
        /// </summary>
        ExcelSimLibContext ExcelSimLibContext { get; }

        /// <summary>
        /// Index in Workbook set for this input.
        /// </summary>
        int WorkbookIndex { get; }

        /// <summary>
        /// Index of the worksheet for this input.
        /// </summary>
        int WorksheetIndex { get; }

        /// <summary>
        /// Index of the cell for this input.
        /// </summary>
        int CellIndex { get; }

        /// <summary>
        /// Index in cell input list.
        /// </summary>
        int InputOrOutputIndexInCell { get; }

        /// <summary>
        /// Formula string location
        /// </summary>
        FormulaLocation LocationInFormula { get; }

        /// <summary>
        /// Whether the default name is used.
        /// </summary>
        bool UseDefaultName { get; }

        /// <summary>
        /// Set Input/Output to Discrete if TriTrue, Continuous if TriFalse, and use detected discrete/continous if TriUnset
        /// </summary>
        TriBool DiscreteFlag { get; }

        /// <summary>
        /// The Formula.
        /// </summary>
        ParseExcelFormula.ParsedExcelFormula ParsedFormulaLocal { get; }

        /// <summary>
        /// Cell reference
        /// </summary>
        Cell Cell { get; }

        /// <summary>
        /// Formula in Excel local language. 
        /// </summary>
        string FormulaLocal { get; }

        /// <summary>
        /// Units.
        /// </summary>
        string Units { get; }
    }
}
