/*
 * Adds an output-typed Sims that hides the inherited Sims, so implementers must supply both.
 */
namespace Galvator.DT.Simulation
{
    public interface IOutputWithRunResults : IInputOrOutputWithRunResults, IInputOrOutput
    {
        ResultsIndexer<OutputSimResults> Sims { get; }
    }
}
