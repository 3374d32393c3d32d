using System.Collections.Generic;
using Galvator.DT.ParseExcelFormula;

namespace Galvator.DT.Simulation.Excel
{
    /// <summary>
    /// Maps between type-specific and general indices for functions, dropdowns, and parameters on Excel cells
    /// </summary>
    public class CellRefFuncIndexMap
    {
        /// <summary>
        /// Lookup from specific index to general index by function token type
        /// </summary>
        private Dictionary<ParsedExcelFormula.Token.TokenTypes, List<int>> specificToGeneralTable;

        /// <summary>
        /// Lookup from general index to specific index by function token type
        /// </summary>
        private Dictionary<ParsedExcelFormula.Token.TokenTypes, Dictionary<int, int>> generalToSpecificTable;

        /// <summary>
        /// Construction
        /// </summary>
        internal CellRefFuncIndexMap(ExcelModelData ownerModelData)
        {
            // Create hash tables
            specificToGeneralTable = new Dictionary<ParsedExcelFormula.Token.TokenTypes, List<int>>();
            generalToSpecificTable = new Dictionary<ParsedExcelFormula.Token.TokenTypes, Dictionary<int, int>>();

            // Populate tables
            for (int iCell = 0; iCell < ownerModelData.CellRefFuncs.Length; ++iCell)
            {
                // Takes the token type from the first REF function in the parsed formula span, so
                // each span must parse to at least one function.
                ParsedExcelFormula.Token.TokenTypes tokType = ((ParsedExcelFormula.Function)ownerModelData.CellRefFuncs[iCell].ParsedFormulaLocal.RiskFunctions[0]).Token.Types;

                if (!(specificToGeneralTable.ContainsKey(tokType)))
                    specificToGeneralTable.Add(tokType, new List<int>());
                if (!(generalToSpecificTable.ContainsKey(tokType)))
                    generalToSpecificTable.Add(tokType, new Dictionary<int, int>());

                // The position in each type's list is the type-specific index, and the value
                // stored there is the model-wide index.
                specificToGeneralTable[tokType].Add(iCell);
                // The count is read before the entry is added, so a first entry maps to 0; for
                // example general index 4 as the first of its type gives 0.
                generalToSpecificTable[tokType][iCell] = generalToSpecificTable[tokType].Count;
            }
        }

        /// <summary>
        /// Converts the specific index into a general index
        /// </summary>
        internal int SpecificToGeneralIndex(ParsedExcelFormula.Token.TokenTypes funcType, int funcIndex)
        {
            // Throws KeyNotFoundException for a type that never occurs and
            // ArgumentOutOfRangeException when the index is past that type's count.
            return specificToGeneralTable[funcType][funcIndex];
        }

        /// <summary>
        /// Converts the general index into a specific index
        /// </summary>
        internal int GeneralToSpecificIndex(ParsedExcelFormula.Token.TokenTypes funcType, int funcIndex)
        {
            // Throws KeyNotFoundException for a general index that is not of the given type.
            return generalToSpecificTable[funcType][funcIndex];
        }

        /// <summary>
        /// Counts the number of a particular func, dropdown, or parameter type
        /// </summary>
        internal int Count(ParsedExcelFormula.Token.TokenTypes funcType)
        {
            // A type with no functions gives zero instead of throwing like the lookups do.
            if (!(specificToGeneralTable.ContainsKey(funcType)))
                return 0;

            return specificToGeneralTable[funcType].Count;
        }
    }
}
