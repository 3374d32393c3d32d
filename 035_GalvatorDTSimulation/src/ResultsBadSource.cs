/*
 * Exception type that carries only the message supplied when it is thrown.
 */
using System;

namespace Galvator.DT.Simulation {
    public class ResultsBadSource : Exception {
        public ResultsBadSource(string message) : base(message) { }
    }
}
