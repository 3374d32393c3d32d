/*
 * Adds an input-typed Sims that hides the inherited Sims, so implementers must supply both.
 */
namespace Galvator.DT.Simulation
{
    public interface IInputWithRunResults : IInputOrOutputWithRunResults, IInputOrOutput
    {
        ResultsIndexer<InputSimResults> Sims { get; }
    }
}
