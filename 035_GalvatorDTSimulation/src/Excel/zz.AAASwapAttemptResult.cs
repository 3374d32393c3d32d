using Galvator.DT.Native;

namespace Galvator.DT.Simulation.Excel
{
    /// <summary>
    /// Stored as short; callers read NothingToDo as no cells changed, distinct from Cancelled.
    /// </summary>
    public enum SwapAttemptResult : short
    {
        SwappedOk = 0, // OK
        ThrewException = 1, // (exception was consumed)
        Cancelled = 2, // (user interface said no)
        NothingToDo = 3 // either all values in A and B matched, or no cells to swap
    }
}
