/*
 * Exception for a cell that is not a cell reference function target; the message names the cell.
 */
using System;

namespace Galvator.DT.Simulation {
    public class InvalidCellReferenceFunctionTarget : Exception {
        public InvalidCellReferenceFunctionTarget(string SourceCell)
            : base("The cell \"" + SourceCell + "\" is not a cell reference function target.") { }
    }
}
