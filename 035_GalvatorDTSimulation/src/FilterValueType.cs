/*
 * Whether a filter bound is read as an actual value or as a percentile.
 */
namespace Galvator.DT.Simulation
{
    public enum FilterValueType : short
    {
        ActualValue = 0,
        Percentile = 1
    }
}
