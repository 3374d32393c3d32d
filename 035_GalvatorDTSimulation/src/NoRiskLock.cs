/*
 * Exception type that carries only the message passed by the thrower.
 */
using System;

namespace Galvator.DT.Simulation {
    public class NoRiskLock : Exception {
        public NoRiskLock(string message) : base(message) { }
    }
}
