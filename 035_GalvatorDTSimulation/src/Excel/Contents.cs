/*
 * Models the workbook, worksheet and cell tree of an Excel simulation model. ExcelObject holds the
 * shared context, channel, index and name. Each Workbook, Worksheet and Cell constructor asks
 * native RSKLIB_Funcs for its own data using its parent's indices, then sets up indexers whose
 * factories build child objects by position or read their names. A cell maps its local lists of
 * inputs, outputs and REF functions to model-wide indices in the owner model. Cell also turns
 * zero-based row and column numbers into Excel addresses and converts between per-type and general
 * positions of its REF functions.
 */
using System;
using Galvator.DT.Native;
using Galvator.DT.ParseExcelFormula;
using rsklibw = Galvator.DT.Simulation;

namespace Galvator.DT.Simulation.Excel
{
    /// <summary>
    /// A object alignes with and excel construct, such as a workbook, sheet, or cell
    /// </summary>
    public abstract class ExcelObject : IIndexedNamedChannelData
    {
        private readonly SimLibContext simLibContext;
        private readonly ChannelType channel;
        /// <summary>
        /// Set by each derived constructor; ExcelObject itself never assigns it.
        /// </summary>
        protected int Index_;
        /// <summary>
        /// Internal so derived constructors can fill it directly as an out argument of the native
        /// calls.
        /// </summary>
        internal string name;
        public SimLibContext SimLibContext { get { return simLibContext; } }
        public ChannelType Channel { get { return channel; } }
        public string Name { get { return name; } }
        public int Index { get { return Index_; } }
        protected ExcelObject(SimLibContext _simLibContext, ChannelType _channel)
        {
            simLibContext = _simLibContext;
            channel = _channel;
        }
    }

    /// <summary>
    /// An Excel Workbook.  Note that there could be differences between the safe which simulated and the current file.
    /// </summary>
    public class Workbook : ExcelObject
    {
        internal readonly ExcelModelData OwnerModelData;
        public readonly string Guid;
        public readonly ModelData.IndexedNamedChannelDataIndexer<Worksheet> Worksheets;

        internal Workbook(ExcelModelData ownerModelData, int workbookIndex) : base(ownerModelData.ExcelSimLibContext, ownerModelData.Channel)
        {
            OwnerModelData = ownerModelData;
            Index_ = workbookIndex;
            RSKLIB_Funcs.GetWorkbookWithInputOrOutputInfoNetH(OwnerModelData.SimLibContext, OwnerModelData.Channel, workbookIndex, out name, out Guid, out int worksheetCount);
            // The name factory builds a whole Worksheet, and so makes a native call, just to read
            // its name.
            Worksheets = new ModelData.IndexedNamedChannelDataIndexer<Worksheet>(OwnerModelData, worksheetCount, (worksheetIndex) => new Worksheet(this, worksheetIndex), (worksheetIndex) => new Worksheet(this, worksheetIndex).Name);
        }
    }

    /// <summary>
    /// Excel Worksheet.
    /// </summary>
    public class Worksheet : ExcelObject
    {
        public Workbook ParentWorkbook { get; }
        public readonly ModelData.IndexedNamedChannelDataIndexer<Cell> Cells;
        public readonly ModelData.IndexedNamedChannelDataIndexer<Cell> CellByAddress;

        internal Worksheet(Workbook parentWorkbook, int worksheetIndex) : base(parentWorkbook.OwnerModelData.ExcelSimLibContext, parentWorkbook.OwnerModelData.Channel)
        {
            ParentWorkbook = parentWorkbook;
            Index_ = worksheetIndex;
            RSKLIB_Funcs.GetSheetWithInputOrOutputInfoNetH(ParentWorkbook.OwnerModelData.ExcelSimLibContext, ParentWorkbook.OwnerModelData.Channel, ParentWorkbook.Index, worksheetIndex, out name, out int cellCount);
            Cells = new ModelData.IndexedNamedChannelDataIndexer<Cell>(ParentWorkbook.OwnerModelData, cellCount, (cellIndex) => new Cell(this, cellIndex), (cellIndex) => new Cell(this, cellIndex).Name);
            // Same cells as Cells but keyed by the plain address such as "B3" instead of the
            // default name.
            CellByAddress = new ModelData.IndexedNamedChannelDataIndexer<Cell>(ParentWorkbook.OwnerModelData, cellCount, (cellIndex) => new Cell(this, cellIndex), (cellIndex) => new Cell(this, cellIndex).Address);
        }
    }

    /// <summary>
    /// An excel cell in which an input may appear
    /// </summary>
    public class Cell : ExcelObject
    {
        private readonly int[] InputIndices;
        private readonly int[] OutputIndices;
        private readonly int[] CellRefFuncIndices;

        public Worksheet ParentWorksheet { get; }
        public readonly int Row;
        public readonly short Col;
        public readonly string FormulaLocal;
        public readonly string DefaultName;
        public readonly bool IsFormattedAsDate;
        public readonly string NumberFormat;

        public readonly ModelData.IndexedNamedChannelDataIndexer<Input> Inputs;
        public readonly ModelData.IndexedNamedChannelDataIndexer<Output> Outputs;
        public readonly ModelData.IndexedNamedChannelDataIndexer<CellRefFunc> CellRefFuncs;

        internal Cell(Worksheet parentWorksheet, int cellIndex) : base(parentWorksheet.ParentWorkbook.OwnerModelData.ExcelSimLibContext, parentWorksheet.ParentWorkbook.OwnerModelData.Channel)
        {
            // Passed to the native lookup as its source-locations flag.
            bool UseSourceLocations = true;
            ParentWorksheet = parentWorksheet;
            Index_ = cellIndex;
            RSKLIB_Funcs.GetCellWithInputOrOutputInfoNetH(ParentWorksheet.ParentWorkbook.OwnerModelData.ExcelSimLibContext, ParentWorksheet.ParentWorkbook.OwnerModelData.Channel, ParentWorksheet.ParentWorkbook.Index, ParentWorksheet.Index, cellIndex, UseSourceLocations, out Row, out Col, out FormulaLocal, out DefaultName, out IsFormattedAsDate, out NumberFormat, out InputIndices, out OutputIndices, out CellRefFuncIndices);
            name = DefaultName;
            // Null arrays from native code become empty arrays so the indexers below get a length
            // of 0.
            if (InputIndices == null) InputIndices = new int[0];
            if (OutputIndices == null) OutputIndices = new int[0];
            if (CellRefFuncIndices == null) CellRefFuncIndices = new int[0];
            // Position in the cell maps through InputIndices to a model-wide input index; for
            // example position 0 with InputIndices {7} gives model input 7.
            Inputs = new ModelData.IndexedNamedChannelDataIndexer<Input>(ParentWorksheet.ParentWorkbook.OwnerModelData, InputIndices.Length, (index) => ParentWorksheet.ParentWorkbook.OwnerModelData.Inputs[InputIndices[index]], (index) => ParentWorksheet.ParentWorkbook.OwnerModelData.Inputs[InputIndices[index]].Name);
            Outputs = new ModelData.IndexedNamedChannelDataIndexer<Output>(ParentWorksheet.ParentWorkbook.OwnerModelData, OutputIndices.Length, (index) => ParentWorksheet.ParentWorkbook.OwnerModelData.Outputs[OutputIndices[index]], (index) => ParentWorksheet.ParentWorkbook.OwnerModelData.Outputs[OutputIndices[index]].Name);
            CellRefFuncs = new ModelData.IndexedNamedChannelDataIndexer<CellRefFunc>(ParentWorksheet.ParentWorkbook.OwnerModelData, CellRefFuncIndices.Length, (index) => ParentWorksheet.ParentWorkbook.OwnerModelData.CellRefFuncs[CellRefFuncIndices[index]], (index) => ParentWorksheet.ParentWorkbook.OwnerModelData.CellRefFuncs[CellRefFuncIndices[index]].Name);
        }

        /// <summary>
        /// Converts the column into an Excel style column address alpha: "A", ..., "Z", "AA", ...
        /// </summary>
        internal static string SingleColChar(int c)
        {
            // Maps 0 to "A" through 25 to "Z" by offsetting from character code 65.
            return char.ConvertFromUtf32(65 + c);
        }
        internal static string NumberToColumnSymbol(int col)
        {
            string ret;
            // Columns are zero-based: 0 to 25 take one letter, 26 to 701 take two letters ("AA" to
            // "ZZ"), and higher columns take three.
            if (col < 26)
                ret = SingleColChar(col);
            else if (col < 26 + 26 * 26)
                ret = SingleColChar((col - 26) / 26) + SingleColChar((col - 26) % 26);
            else
            {
                // Three-letter case, for example col 702: col3 is 0, col becomes 26, col2 is 0,
                // col is 0, giving "AAA"; col 1377 gives "AZZ".
                var col3 = (col - (26 + 26 * 26)) / (26 * 26);
                col -= (col3 + 1) * 26 * 26;
                var col2 = (col - 26) / 26;
                col %= 26;
                ret = SingleColChar(col3) + SingleColChar(col2) + SingleColChar(col);
            }
            return ret;
        }
        /// <summary>
        /// Row is zero-based, so Row 0 and Col 1 give "B1".
        /// </summary>
        public string Address { get { return NumberToColumnSymbol(Col) + (Row + 1).ToString(); } }
        /// <summary>
        /// Produces a form like '[Book.xlsx]Sheet1'!A1, with any single quote in the names doubled
        /// to keep them inside the quoted part.
        /// </summary>
        public string FullyQualifiedAddress { get { return "'[" + DoubleSingleQuotes(ParentWorksheet.ParentWorkbook.Name) + "]" + DoubleSingleQuotes(ParentWorksheet.Name) + "'!" + Address; } }
        private ParsedExcelFormula ParsedFormulaLocal { get { return new ParsedExcelFormula(ParentWorksheet.ParentWorkbook.OwnerModelData.ExcelSimLibContext, true, FormulaLocal); } }
        private string DoubleSingleQuotes(string s)
        {
            int idx = -1;
            // Each found quote gets a second one inserted before it, and idx steps past the pair;
            // for example "a'b" becomes "a''b".
            while ((idx = s.IndexOf("'", idx + 1)) != -1)
            {
                s = s.Substring(0, idx) + "'" + s.Substring(idx);
                ++idx;
            }
            return s;
        }

        /// <summary>
        /// Maps type-specific index to general index
        /// </summary>
        internal int SpecificToGeneralIndex(ParsedExcelFormula.Token.TokenTypes specificFuncType, int specificIndexInCell)
        {
            // Find the N'th function of type TokType
            int instances = 0;
            int i_cellidx = -1;

            // The loop stops once a match is found; -1 is returned when the cell has fewer
            // matching functions than specificIndexInCell + 1.
            for (int i = 0; i < CellRefFuncs.Length && i_cellidx == -1; i++)
            {
                if (CellRefFuncs[i].TokenType == specificFuncType)
                {
                    // Counts matches from zero: with types [S, X, S], specific index 1 of type S
                    // gives general index 2.
                    if (instances++ == specificIndexInCell)
                    {
                        i_cellidx = i;
                    }
                }
            }

            return i_cellidx;
        }

        /// <summary>
        /// Maps general index to type-specific index
        /// </summary>
        internal int GeneralToSpecificIndex(ParsedExcelFormula.Token.TokenTypes specificFuncType, int generalIndexInCell)
        {
            // Find the N'th function of type TokType
            int instances = 0;
            int i_typeidx = -1;

            // Returns how many functions of the same type come before the given position; with [S,
            // X, S] and position 2 of type S the result is 1.
            for (int i = 0; i < CellRefFuncs.Length && i_typeidx == -1; i++)
            {
                if (CellRefFuncs[i].TokenType == specificFuncType)
                {
                    // If the function at generalIndexInCell has a different type, or the position
                    // is out of range, no match occurs and the result stays -1.
                    if (i == generalIndexInCell)
                    {
                        i_typeidx = instances;
                    }
                    instances++;
                }
            }

            return i_typeidx;
        }
    }
}
