/*
 * Exception for an invalid Excel formula, carrying the caller's message unchanged.
 */
using System;

namespace Galvator.DT.Simulation {
    public class InvalidExcelFormula : Exception {
        public InvalidExcelFormula(string message) : base(message) { }
    }
}
