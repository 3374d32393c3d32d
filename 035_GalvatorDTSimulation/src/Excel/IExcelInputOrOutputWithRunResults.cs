namespace Galvator.DT.Simulation.Excel
{
    /// <summary>
    /// An Excel input or output that also carries the per-simulation results of the current run.
    /// </summary>
    public interface IExcelInputOrOutputWithRunResults : IExcelInputOrOutput, IInputOrOutputWithRunResults
    {
    }
}
