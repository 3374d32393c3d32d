/*
 * Short-backed filter modes; None (0) and Off (1) are separate values.
 */
namespace Galvator.DT.Simulation
{
    public enum FilterType : short
    {
        Iteration = 3,
        None = 0,
        Off = 1,
        Standard = 2
    }
}
