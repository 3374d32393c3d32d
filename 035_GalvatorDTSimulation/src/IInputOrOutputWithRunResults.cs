/*
 * Adds per-simulation sample results, reached through a ResultsIndexer.
 */
namespace Galvator.DT.Simulation
{
    public interface IInputOrOutputWithRunResults : IInputOrOutput
    {
        ResultsIndexer<SampleSimResults> Sims { get; }
    }
}
